''' <summary>
''' A form that shows the DataTable in Tbl in a DataGrid, lets the user move to a row, and hands the
''' chosen row index back through ReturnRow. The caller sets public fields before the form loads:
''' Tbl and StartRow, plus one of three layout inputs (DisplayMember and ValueMember,
''' allDictionaryColumns with ChildFields, or DGColumns with the DG appearance fields). Load uses
''' these to build the grid's single table style, size the form, place the buttons and select
''' StartRow. A label tracks the current row. OK stores the current row, while Cancel and Escape
''' restore StartRow, and each then closes the form. The two buttons swap between plain and hover
''' images decoded from in-memory byte strings.
''' </summary>
Public Class frmDG

    ''' <summary>
    ''' The table shown in the grid. It must be set before the form loads: Load binds it, uses its
    ''' TableName as the table style's mapping name, and the position label counts its rows.
    ''' </summary>
    Public Tbl As DataTable
    ''' <summary>
    ''' These two column names are read only in the lookup layout, which is used when DGColumns is
    ''' Nothing and allDictionaryColumns is 0 or less. When the two names are equal, only one column
    ''' is shown.
    ''' </summary>
    Public DisplayMember As String
    Public ValueMember As String
    ''' <summary>
    ''' The row selected once the grid is loaded. ReturnRow is reset to this value on Cancel or
    ''' Escape, so a cancelled form reports the starting row unchanged.
    ''' </summary>
    Public StartRow As Integer = 0
    ''' <summary>
    ''' The caller reads this after the form closes. OK stores the grid's current row index, and
    ''' Cancel or Escape store StartRow. Closing the form any other way leaves it at whatever value
    ''' it already held.
    ''' </summary>
    Public ReturnRow As Integer = 0
    ''' <summary>
    ''' A layout switch, read only when DGColumns is Nothing. A value of 0 or less gives the lookup
    ''' layout from ValueMember and DisplayMember. Any positive value shows every column of Tbl, and
    ''' exactly 2 also hides the columns named in ChildFields.
    ''' </summary>
    Public allDictionaryColumns As Integer = 0
    ''' <summary>
    ''' Column names to hide when allDictionaryColumns is 2. The array has 257 slots (0 to 256).
    ''' Scanning stops at the first entry equal to "" (an unset Nothing entry compares equal too),
    ''' so names must be packed from index 0. An empty first entry switches the exclusion off.
    ''' </summary>
    Public ChildFields(256) As String
    ''' <summary>
    ''' The one table style this form uses. Load rebuilds its columns and then adds it to the grid.
    ''' </summary>
    Dim gridTableStyle As DataGridTableStyle = New DataGridTableStyle
    Dim ds As Data.DataSet = New Data.DataSet
    ''' <summary>
    ''' When this is set, Load skips both built-in layouts. It adds these column styles as given and
    ''' applies the DG appearance fields below to the grid and its table style.
    ''' </summary>
    Public DGColumns As GridColumnStylesCollection   'columns
    ''' <summary>
    ''' The form size in the caller-styled layout. A value of 0 or less means the width is derived
    ''' from the column widths and the height is left as designed.
    ''' </summary>
    Public DGWidth As Integer
    Public DGHeight As Integer
    ''' <summary>
    ''' These appearance fields are read only when DGColumns is set. The caption colors and font,
    ''' selection colors, header font and grid font are applied only when set (not Color.Empty or
    ''' Nothing). BorderStyle and GridLineStyle are applied only when not None. Everything else is
    ''' copied as it stands, including the Booleans, parent-row colors, row colors, header colors,
    ''' grid-line color and row header width. So DGEnabled, DGCaptionVisible and
    ''' DGColumnHeadersVisible must be set to True explicitly, or those features are off.
    ''' </summary>
    Public DGBackgroundColor As Color
    Public DGForeColor As Color
    Public DGCaptionVisible As Boolean
    Public DGCaptionText As String
    Public DGCaptionBackColor As Color
    Public DGCaptionFont As Font
    Public DGCaptionForeColor As Color
    Public DGAllowSorting As Boolean
    Public DGBorderStyle As BorderStyle
    Public DGColumnHeadersVisible As Boolean
    Public DGRowHeadersVisible As Boolean
    Public DGGridLineStyle As DataGridLineStyle
    Public DGHeaderFont As Font
    Public DGFont As Font
    Public DGEnabled As Boolean
    Public DGReadOnly As Boolean
    Public DGSelectionBackColor As Color
    Public DGSelectionForeColor As Color
    Public DGParentRowsBackColor As Color
    Public DGParentRowsForeColor As Color
    Public DGRowsBackColor As Color
    Public DGRowsForeColor As Color
    Public DGGridLineColor As Color
    Public DGColumnsHeaderBackColor As Color
    Public DGColumnsHeaderForeColor As Color
    Public DGAlternatingBackColor As Color
    Public DGRowHeaderWidth As Integer
    ''' <summary>
    ''' These shared pieces are spliced into the four image strings below. The strings carry raw
    ''' byte values as characters, which getImg converts back into bytes. Any edit must keep every
    ''' character code within 0 to 255 and must keep the pieces in their current order.
    ''' </summary>
    Dim plainGifHeader As String = Chr(0) & Chr(13) & Chr(0) & Chr(145) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(255) & Chr(255) & Chr(255)
    Dim hoverGifHeader As String = Chr(0) & Chr(13) & Chr(0) & Chr(179) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(255) & Chr(255) & Chr(255)
    Dim plainGifImageHeader As String = Chr(255) & Chr(255) & Chr(255) & Chr(33) & Chr(249) & Chr(4) & Chr(1) & Chr(0) & Chr(0) & Chr(3) & Chr(0) & Chr(44) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(32) & Chr(0) & Chr(13) & Chr(0) & Chr(0) & Chr(2)
    Dim gifTrailer As String = Chr(0) & Chr(59)

    ''' <summary>
    ''' Each button has a plain image and a hover image. The plain ones are loaded in Load and on
    ''' MouseLeave, and the hover ones on MouseEnter.
    ''' </summary>
    Dim cancelGif As String = "GIF89a " & plainGifHeader & Chr(255) & Chr(0) & Chr(0) & plainGifImageHeader & " " & Chr(156) & Chr(143) & Chr(169) & Chr(203) & Chr(237) & Chr(15) & Chr(163) & Chr(156) & Chr(20) & Chr(9) & Chr(97) & Chr(113) & Chr(93) & Chr(215) & Chr(244) & Chr(205) & Chr(92) & Chr(31) & Chr(24) & Chr(106) & Chr(36) & Chr(39) & Chr(158) & Chr(202) & Chr(55) & Chr(170) & Chr(109) & Chr(171) & Chr(198) & Chr(242) & Chr(81) & Chr(0) & gifTrailer
    Dim cancelHoverGif As String = "GIF89a " & hoverGifHeader & Chr(226) & Chr(4) & Chr(27) & Chr(225) & Chr(4) & Chr(28) & Chr(224) & Chr(4) & Chr(29) & Chr(223) & Chr(4) & Chr(30) & Chr(222) & Chr(5) & Chr(31) & Chr(222) & Chr(5) & Chr(32) & Chr(206) & Chr(7) & Chr(46) & Chr(203) & Chr(7) & Chr(49) & Chr(122) & Chr(138) & Chr(166) & Chr(168) & Chr(184) & Chr(212) & Chr(166) & Chr(182) & Chr(210) & Chr(167) & Chr(183) & Chr(210) & Chr(168) & Chr(184) & Chr(210) & Chr(0) & Chr(128) & Chr(255) & Chr(44) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(32) & Chr(0) & Chr(13) & Chr(0) & Chr(0) & Chr(4) & Chr(93) & Chr(240) & Chr(201) & Chr(73) & Chr(171) & Chr(189) & Chr(213) & Chr(233) & Chr(173) & Chr(153) & Chr(255) & Chr(160) & Chr(215) & Chr(112) & Chr(164) & Chr(68) & Chr(110) & Chr(204) & Chr(49) & Chr(128) & Chr(130) & Chr(0) & Chr(158) & Chr(155) & Chr(9) & Chr(123) & Chr(132) & Chr(203) & Chr(180) & Chr(203) & Chr(194) & Chr(192) & Chr(156) & Chr(124) & Chr(126) & Chr(45) & Chr(220) & Chr(66) & Chr(161) & Chr(224) & Chr(197) & Chr(30) & Chr(60) & Chr(150) & Chr(32) & Chr(71) & Chr(220) & Chr(25) & Chr(29) & Chr(62) & Chr(18) & Chr(48) & Chr(216) & Chr(116) & Chr(26) & Chr(163) & Chr(28) & Chr(143) & Chr(129) & Chr(144) & Chr(107) & Chr(125) & Chr(158) & Chr(80) & Chr(228) & Chr(44) & Chr(129) & Chr(96) & Chr(42) & Chr(6) & Chr(5) & Chr(29) & Chr(24) & Chr(139) & Chr(98) & Chr(152) & Chr(221) & Chr(205) & Chr(181) & Chr(248) & Chr(231) & Chr(169) & Chr(214) & Chr(139) & Chr(79) & Chr(118) & Chr(199) & Chr(10) & Chr(62) & Chr(97) & Chr(254) & Chr(128) & Chr(22) & Chr(17) & Chr(0) & Chr(59)
    Dim okGif As String = "GIF89a " & plainGifHeader & Chr(0) & Chr(0) & Chr(255) & plainGifImageHeader & "%" & Chr(156) & Chr(143) & Chr(169) & Chr(203) & Chr(237) & Chr(15) & Chr(163) & Chr(156) & Chr(20) & Chr(137) & Chr(123) & Chr(68) & Chr(93) & Chr(218) & Chr(244) & Chr(190) & Chr(89) & Chr(153) & Chr(71) & Chr(134) & Chr(3) & Chr(248) & Chr(157) & Chr(102) & Chr(169) & Chr(158) & Chr(216) & Chr(138) & Chr(150) & Chr(96) & Chr(120) & Chr(197) & Chr(237) & Chr(138) & Chr(231) & Chr(74) & Chr(1) & gifTrailer
    Dim okHoverGif As String = "GIF89a " & hoverGifHeader & Chr(21) & Chr(23) & Chr(249) & Chr(50) & Chr(55) & Chr(241) & Chr(122) & Chr(138) & Chr(164) & Chr(168) & Chr(184) & Chr(210) & Chr(169) & Chr(185) & Chr(211) & Chr(172) & Chr(184) & Chr(203) & Chr(171) & Chr(183) & Chr(202) & Chr(0) & Chr(128) & Chr(255) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(44) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(32) & Chr(0) & Chr(13) & Chr(0) & Chr(0) & Chr(4) & Chr(100) & Chr(48) & Chr(201) & Chr(73) & Chr(171) & Chr(189) & Chr(213) & Chr(232) & Chr(205) & Chr(187) & Chr(255) & Chr(154) & Chr(4) & Chr(26) & Chr(67) & Chr(185) & Chr(9) & Chr(99) & Chr(39) & Chr(126) & Chr(67) & Chr(97) & Chr(20) & Chr(131) & Chr(134) & Chr(166) & Chr(219) & Chr(234) & Chr(197) & Chr(6) & Chr(49) & Chr(16) & Chr(6) & Chr(74) & Chr(204) & Chr(7) & Chr(196) & Chr(199) & Chr(214) & Chr(137) & Chr(241) & Chr(140) & Chr(168) & Chr(153) & Chr(33) & Chr(56) & Chr(76) & Chr(128) & Chr(140) & Chr(164) & Chr(156) & Chr(96) & Chr(186) & Chr(97) & Chr(122) & Chr(136) & Chr(156) & Chr(22) & Chr(1) & Chr(38) & Chr(237) & Chr(18) & Chr(172) & Chr(42) & Chr(231) & Chr(211) & Chr(228) & Chr(21) & Chr(240) & Chr(192) & Chr(28) & Chr(108) & Chr(135) & Chr(167) & Chr(97) & Chr(111) & Chr(11) & Chr(95) & Chr(225) & Chr(85) & Chr(60) & Chr(34) & Chr(216) & Chr(55) & Chr(110) & Chr(116) & Chr(141) & Chr(254) & Chr(65) & Chr(32) & Chr(14) & Chr(128) & Chr(129) & Chr(130) & Chr(114) & Chr(97) & Chr(24) & Chr(134) & Chr(135) & Chr(20) & Chr(17) & Chr(0) & Chr(59)

    Dim angleInfo As DoubleInfo = New DoubleInfo(19.09 * CInt(4 * Math.Atan(1)))
    ''' <summary>
    ''' Refreshed from the grid on every Enter and every current-cell change. Only its Text, the
    ''' bound DataTable, is read back, to count rows for the position label.
    ''' </summary>
    Dim gridInfo As TableInfo = New TableInfo("SYSTEM")
    Dim lastCell As DataGridCell

    Private Structure NumberInfo
        Public Text As Integer
        Public BackColor As Color
        Public ForeColor As Color
        Public Enabled As Boolean
        Public Width As Integer
        Public Height As Integer
        Public Visible As Boolean
        Public Sub New(ByVal String1 As Integer)
            Text = String1
        End Sub
    End Structure
    Private Structure TextInfo
        Public Text As String
        Public BackColor As Color
        Public ForeColor As Color
        Public Enabled As Boolean
        Public Width As Integer
        Public Height As Integer
        Public Visible As Boolean
        Public Sub New(ByVal String1 As String)
            Text = String1
        End Sub
    End Structure
    ''' <summary>
    ''' The type of gridInfo. Its Text receives the grid's DataSource, so the grid must stay bound
    ''' to a DataTable for that assignment to succeed.
    ''' </summary>
    Private Structure TableInfo
        Public Text As DataTable
        Public BackColor As Color
        Public ForeColor As Color
        Public Enabled As Boolean
        Public Width As Integer
        Public Height As Integer
        Public Visible As Boolean
        Public Sub New(ByVal String1 As String)
        End Sub
    End Structure
    Private Structure DoubleInfo
        Public Text As Double
        Public BackColor As Color
        Public ForeColor As Color
        Public Enabled As Boolean
        Public Width As Integer
        Public Height As Integer
        Public Visible As Boolean
        Public Sub New(ByVal String1 As Double)
            Text = String1
        End Sub
    End Structure
    Private Structure RegistryInfo
        Public Text As Microsoft.Win32.RegistryKey
        Public BackColor As Color
        Public ForeColor As Color
        Public Enabled As Boolean
        Public Width As Integer
        Public Height As Integer
        Public Visible As Boolean
    End Structure

    Private Structure CellInfo
        Public Text As XPButton.Pilot
        Public BackColor As Color
        Public ForeColor As Color
        Public Enabled As Boolean
        Public Width As Integer
        Public Height As Integer
        Public Visible As Boolean
    End Structure

    ''' <summary>
    ''' Builds the grid's table style in one of three layouts, chosen by DGColumns and
    ''' allDictionaryColumns. It then sizes the form, places the buttons, registers the style and
    ''' selects StartRow. The outer Try swallows every error, so a failure at any step silently
    ''' skips everything after it, including adding the table style and setting the starting row.
    ''' </summary>
    Private Sub frmDG_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim currManager As CurrencyManager
        Try
            btnCancel.Image = getImg(cancelGif)
            btnOk.Image = getImg(okGif)

            With DataGrid1
                .DataSource = Tbl
                .BackgroundColor = Color.Lavender
                .CaptionVisible = False
                .ParentRowsBackColor = Color.Lavender
                .ParentRowsForeColor = Color.SlateBlue

                'clear any columns added previously
                Try
                    ' Removing the style and clearing its columns first means a repeated load
                    ' rebuilds the columns from scratch rather than appending to the earlier set.
                    ' Any error here is ignored.
                    .TableStyles.Remove(gridTableStyle)
                    gridTableStyle.GridColumnStyles.Clear()
                Catch ex As Exception

                End Try

                ' This currency manager supplies a PropertyDescriptor for each column by name, and
                ' every DataGridTextBoxColumn below is built from one. A name that is not a column
                ' of Tbl therefore gives no descriptor for the new column.
                currManager = CType(Me.BindingContext(Tbl), CurrencyManager)
                If DGColumns Is Nothing Then 'if columns not declared
                    ' All-columns layout: one text column per DataColumn of Tbl. Each column is
                    ' headed with its column name, keeps its default width, and shows null values
                    ' as empty text.
                    If allDictionaryColumns > 0 Then  'if columns not declared but determined as ds.
                        With gridTableStyle
                            .MappingName = Tbl.TableName
                            .BackColor = Color.White
                            .ForeColor = Color.DarkSlateBlue
                            .GridLineColor = Color.MediumSlateBlue
                            .HeaderBackColor = Color.Lavender
                            .HeaderForeColor = Color.MediumSlateBlue
                            .AlternatingBackColor = Color.LightGray
                            .RowHeaderWidth = 10

                            Dim AvailWidth As Integer = (Me.Width - .RowHeaderWidth - SystemInformation.BorderSize.Width - SystemInformation.VerticalScrollBarWidth - SystemInformation.Border3DSize.Width - 10)
                            If AvailWidth <= 0 Then AvailWidth = 35
                            Dim style As GridColumnStylesCollection = .GridColumnStyles
                            Dim idx As Integer = 0
                            Dim findAllow As Boolean
                            ' idx counts only the columns actually added, so style(idx) is always
                            ' the style just appended, even when some DataColumns were skipped.
                            ' For example, if the second of three columns is excluded, the third
                            ' becomes style(1).
                            For Each c As DataColumn In Tbl.Columns
                                findAllow = True
                                ' Each ChildFields entry overwrites findAllow, and the loop stops
                                ' at the first match or the first empty entry. With ChildFields =
                                ' {"ParentID", "Code", ""}, the column "Code" gives True and then
                                ' False, so it exits and is hidden. The column "Name" gives True,
                                ' True, then reaches "" and is kept.
                                If allDictionaryColumns = 2 And ChildFields(0) <> "" Then
                                    For childIndex As Integer = 0 To ChildFields.Length - 1
                                        If ChildFields(childIndex) = "" Then Exit For
                                        findAllow = (ChildFields(childIndex) <> c.ColumnName)
                                        If findAllow = False Then Exit For   'find matching column - exclude
                                    Next
                                End If
                                If findAllow = True Then    'if column does not excluded
                                    style.Add(New DataGridTextBoxColumn(currManager.GetItemProperties.Item(c.ColumnName)))
                                    style(idx).MappingName = c.ColumnName
                                    style(idx).HeaderText = c.ColumnName
                                    style(idx).NullText = String.Empty
                                    idx += 1
                                End If
                            Next
                        End With
                        ' The form is sized to the grid's width plus the frame, the scroll bar and
                        ' a 10-pixel margin. The buttons are pinned 70 and 36 pixels from the
                        ' form's right edge.
                        Me.Width = DataGrid1.Width + SystemInformation.BorderSize.Width + SystemInformation.VerticalScrollBarWidth + SystemInformation.Border3DSize.Width + 10
                        btnCancel.Left = Me.Width - 70
                        btnOk.Left = Me.Width - 36
                        'Here we change so buttons aligns left on not enough space
                        Dim screen As Rectangle = SystemInformation.VirtualScreen
                        'check, if space enough for buttons
                        If screen.Right - Me.Left <= Me.Width Then
                            ' Reached when the form's right edge touches or passes the virtual
                            ' screen's right edge, for example Left 1500 and Width 450 against a
                            ' right edge of 1920 (1920 - 1500 = 420, and 420 <= 450). The buttons
                            ' then move to the left side, and the label is undocked and placed 5
                            ' pixels after the OK button.
                            btnCancel.Left = 2
                            btnOk.Left = 36
                            lbl.Dock = DockStyle.None
                            lbl.Left = btnOk.Left + btnOk.Width + 5
                        End If
                    Else
                        ' Lookup layout. When ValueMember differs from DisplayMember, a 30-pixel
                        ' ValueMember column comes first, and the DisplayMember column fills the
                        ' rest of the width.
                        With gridTableStyle
                            .MappingName = Tbl.TableName
                            .BackColor = Color.White
                            .ForeColor = Color.DarkSlateBlue
                            .GridLineColor = Color.MediumSlateBlue
                            .HeaderBackColor = Color.Lavender
                            .HeaderForeColor = Color.MediumSlateBlue
                            .AlternatingBackColor = Color.LightGray
                            .RowHeaderWidth = 10
                            ' The space left for columns after the row header, the frame, the
                            ' vertical scroll bar and a 10-pixel margin. For example, a 300-pixel
                            ' form with a 1-pixel border, a 17-pixel scroll bar and a 2-pixel 3D
                            ' border leaves 300 - 10 - 1 - 17 - 2 - 10 = 260. Any result of 0 or
                            ' less is raised to 35.
                            Dim AvailWidth As Integer = (Me.Width - .RowHeaderWidth - SystemInformation.BorderSize.Width - SystemInformation.VerticalScrollBarWidth - SystemInformation.Border3DSize.Width - 10)
                            If AvailWidth <= 0 Then AvailWidth = 35
                            Dim style As GridColumnStylesCollection = .GridColumnStyles


                            If DisplayMember <> ValueMember Then
                                style.Add(New DataGridTextBoxColumn(currManager.GetItemProperties.Item(ValueMember)))

                                With style(0)
                                    .MappingName = ValueMember
                                    .HeaderText = ValueMember
                                    .Width = 30
                                    .NullText = String.Empty
                                End With
                            End If
                            style.Add(New DataGridTextBoxColumn(currManager.GetItemProperties.Item(DisplayMember)))
                            ' The DisplayMember column sits at index 0 when it is alone and at
                            ' index 1 after the value column. With the 260 above, it gets either
                            ' 260 or 260 - 30 = 230 pixels.
                            With style.Item(IIf(DisplayMember = ValueMember, 0, 1))
                                .MappingName = DisplayMember
                                .HeaderText = DisplayMember
                                .Width = AvailWidth - IIf(DisplayMember = ValueMember, 0, 30)
                                .NullText = String.Empty
                            End With

                        End With
                        ' This layout keeps the designed form width and pins the buttons without
                        ' the screen-edge check used by the other two layouts.
                        btnCancel.Left = Me.Width - 70
                        btnOk.Left = Me.Width - 36
                    End If
                Else
                    ' Caller-styled layout. The DG fields replace the fixed Lavender scheme
                    ' applied above.
                    .BackgroundColor = DGBackgroundColor
                    .ForeColor = DGForeColor
                    .CaptionVisible = DGCaptionVisible
                    .CaptionText = DGCaptionText
                    .AllowSorting = DGAllowSorting
                    .ColumnHeadersVisible = DGColumnHeadersVisible
                    .RowHeadersVisible = DGRowHeadersVisible
                    ' These optional settings share one Try. The first one that throws leaves the
                    ' remaining optional settings unapplied, while the rest of Load carries on.
                    Try
                        'optional properties
                        If Not DGCaptionBackColor.Equals(Color.Empty) Then .CaptionBackColor = DGCaptionBackColor
                        If Not DGCaptionFont Is Nothing Then .CaptionFont = DGCaptionFont
                        If Not DGCaptionForeColor.Equals(Color.Empty) Then .CaptionForeColor = DGCaptionForeColor

                        If DGBorderStyle <> BorderStyle.None Then .BorderStyle = DGBorderStyle
                        If DGGridLineStyle <> DataGridLineStyle.None Then .GridLineStyle = DGGridLineStyle
                        If Not DGHeaderFont Is Nothing Then .HeaderFont = DGHeaderFont
                        If Not DGFont Is Nothing Then .Font = DGFont
                        If Not DGSelectionBackColor.Equals(Color.Empty) Then .SelectionBackColor = DGSelectionBackColor
                        If Not DGSelectionForeColor.Equals(Color.Empty) Then .SelectionForeColor = DGSelectionForeColor
                    Catch ex As Exception

                    End Try
                    .Enabled = DGEnabled
                    .ReadOnly = DGReadOnly
                    .ParentRowsBackColor = DGParentRowsBackColor
                    .ParentRowsForeColor = DGParentRowsForeColor

                    ' The form width starts at the frame, the scroll bar and a 20-pixel margin,
                    ' and each supplied column's width is added to it. For example, 1 + 17 + 2 +
                    ' 20 = 40, plus columns of 100 and 150, gives a 290-pixel form when DGWidth is
                    ' not set.
                    Dim AvailWidth As Integer = SystemInformation.BorderSize.Width + SystemInformation.VerticalScrollBarWidth + SystemInformation.Border3DSize.Width + 20

                    With gridTableStyle
                        .MappingName = Tbl.TableName
                        .BackColor = DGRowsBackColor
                        .ForeColor = DGRowsForeColor
                        .GridLineColor = DGGridLineColor
                        .HeaderBackColor = DGColumnsHeaderBackColor
                        .HeaderForeColor = DGColumnsHeaderForeColor
                        .AlternatingBackColor = DGAlternatingBackColor
                        .RowHeaderWidth = DGRowHeaderWidth

                        Dim style As GridColumnStylesCollection = .GridColumnStyles

                        Dim df As DataGridColumnStyle
                        ' The supplied styles are added in DGColumns order. Each style's
                        ' MappingName must name a column of Tbl for that column to show data.
                        For Each df In DGColumns
                            style.Add(df)
                            AvailWidth += df.Width
                        Next
                    End With

                    'recalculate column widths

                    Dim wcolumns As Integer

                    wcolumns = (Me.Width - gridTableStyle.RowHeaderWidth - SystemInformation.BorderSize.Width - SystemInformation.VerticalScrollBarWidth - SystemInformation.Border3DSize.Width - 10)
                    If wcolumns <= 0 Then wcolumns = 35

                    ' A DGWidth or DGHeight above 0 overrides the computed width or the designed
                    ' height. IIf returns Object, and the result is converted to Integer on
                    ' assignment.
                    Me.Width = IIf(DGWidth > 0, DGWidth, AvailWidth)
                    Me.Height = IIf(DGHeight > 0, DGHeight, Me.Height)

                    btnCancel.Left = Me.Width - 70
                    btnOk.Left = Me.Width - 36
                    'Here we change so buttons aligns left on not enough space
                    Dim screen As Rectangle = SystemInformation.VirtualScreen
                    'check, if space enough for buttons
                    If screen.Right - Me.Left <= Me.Width Then
                        ' The same screen-edge rule as in the all-columns layout.
                        btnCancel.Left = 2
                        btnOk.Left = 36
                        lbl.Dock = DockStyle.None
                        lbl.Left = btnOk.Left + btnOk.Width + 5
                    End If
                End If

                ' The style's MappingName is Tbl.TableName, so it takes effect only while the grid
                ' is bound to that table. Otherwise the grid shows the columns it generates by
                ' itself.
                .TableStyles.Add(gridTableStyle)

                ' The grid is kept 20 pixels shorter than the form. The starting row is selected
                ' only after the table style is in place.
                .Height = Me.Height - 20
                .CurrentRowIndex = StartRow

            End With
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Shows the 1-based position of the current row against the table's row count, for example "1
    ''' of 12" when CurrentRowIndex is 0 in a 12-row table. The handler below repeats this on every
    ''' current-cell change, so the label follows navigation.
    ''' </summary>
    Private Sub DataGrid1_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGrid1.Enter
        gridInfo.Text = DataGrid1.DataSource
        gridInfo.BackColor = DataGrid1.BackColor
        gridInfo.ForeColor = DataGrid1.ForeColor
        gridInfo.Enabled = True
        gridInfo.Width = DataGrid1.Width
        gridInfo.Height = DataGrid1.Height
        gridInfo.Visible = True
        lbl.Text = ((DataGrid1.CurrentRowIndex + 1).ToString & " of " & gridInfo.Text.Rows.Count.ToString)
        lbl.Refresh()
    End Sub

    ''' <summary>
    ''' The same update as on Enter, wrapped in a Try so any error while reading the grid is
    ''' ignored.
    ''' </summary>
    Private Sub DataGrid1_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGrid1.CurrentCellChanged
        Try
            gridInfo.Text = DataGrid1.DataSource
            gridInfo.BackColor = DataGrid1.BackColor
            gridInfo.ForeColor = DataGrid1.ForeColor
            gridInfo.Enabled = True
            gridInfo.Width = DataGrid1.Width
            gridInfo.Height = DataGrid1.Height
            gridInfo.Visible = True
            lbl.Text = ((DataGrid1.CurrentRowIndex + 1).ToString & " of " & gridInfo.Text.Rows.Count.ToString)
            lbl.Refresh()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Escape cancels the same way the Cancel button does: ReturnRow goes back to StartRow before
    ''' the form closes.
    ''' </summary>
    Private Sub frmDG_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            ReturnRow = StartRow
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Handles Escape again at the grid, so the key cancels while the grid has focus too.
    ''' </summary>
    Private Sub DataGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGrid1.KeyDown
        If e.KeyCode = Keys.Escape Then
            ReturnRow = StartRow
            Me.Close()
        End If
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' v is read before the current cell is moved. This makes ReturnRow the row the user was
        ' on, not the neighbouring row moved to below.
        Dim v As Integer = DataGrid1.CurrentRowIndex
        Try
            DataGrid1.Update()
            ' Moving to another row makes the grid leave the current row, which ends any cell edit
            ' in progress and writes its value to the table. The target is row 1 when v is 0 and v
            ' - 1 otherwise, so row 5 moves to row 4. If the move fails, for instance when there
            ' is no other row, the error is ignored and v is still returned.
            DataGrid1.CurrentCell = New DataGridCell(v + IIf(v = 0, 1, -1), DataGrid1.CurrentCell.ColumnNumber)
        Catch ex As Exception
        End Try
        ReturnRow = v
        Me.Close()
    End Sub

    Private Function BuildCellInfo(ByVal cell As DataGridCell) As CellInfo
        BuildCellInfo.Text.Length = cell
        BuildCellInfo.BackColor = BackColor
        BuildCellInfo.ForeColor = Me.ForeColor
        BuildCellInfo.Enabled = True
        BuildCellInfo.Width = Width
        BuildCellInfo.Height = Height
        BuildCellInfo.Visible = True
    End Function

    ''' <summary>
    ''' Restores StartRow as the result. Edits already written to the table are left as they are.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ReturnRow = StartRow
        Me.Close()
    End Sub

    ''' <summary>
    ''' Each hover handler swaps the button image through showImage, which disposes the image it
    ''' replaces, so repeated hovers do not pile up Image objects.
    ''' </summary>
    Private Sub btnOk_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.MouseEnter
        showImage(btnOk, okHoverGif)
    End Sub

    Private Sub btnOk_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.MouseLeave
        showImage(btnOk, okGif)
    End Sub

    Private Sub btnCancel_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.MouseEnter
        showImage(btnCancel, cancelHoverGif)
    End Sub

    Private Sub btnCancel_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.MouseLeave
        showImage(btnCancel, cancelGif)
    End Sub

    ''' <summary>
    ''' Shows the image read from Pict on the button and releases the one it replaces.
    ''' </summary>
    Private Sub showImage(ByVal button As PictureBox, ByVal Pict As String)
        Dim shown As Image = button.Image
        button.Image = getImg(Pict)
        ' Disposing only after the new image is assigned means the button never holds a disposed
        ' image. When the button had no image, there is nothing to dispose.
        If shown IsNot Nothing Then shown.Dispose()
    End Sub

    Private Function getImg(ByVal Pict As String) As Image
        ' The string was built with Chr(), which maps codes through the ANSI code page, so it is
        ' turned back into bytes through that code page (as Encoding.Default is on Windows) and
        ' read as an image. A new Image is made on every call.
        Dim ansi As System.Text.Encoding = System.Text.Encoding.GetEncoding(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage)
        Dim bytImg() As Byte = ansi.GetBytes(Pict)

        ' The MemoryStream is left open, because an Image read from a stream needs that stream to
        ' stay open for as long as the image is in use.
        getImg = Image.FromStream(New System.IO.MemoryStream(bytImg))
    End Function

End Class
