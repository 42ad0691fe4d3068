' Hosts an edit-time combo box inside a Windows Forms DataGrid column: the cell stores the lookup
' table's value-member value, while Paint draws the matching display-member text. Each constructor
' first compares a value read with GetSetting against a code derived from the C: drive size, the
' primary monitor width and the user name, and builds the combo and its side button only when they
' match. Edit positions and shows the combo over the cell, Commit maps the typed or selected text
' back to a value and writes it, and Paint, UpdateUI and the sizing overrides convert stored
' values to text. When the combo has ChildFields, the full lookup list kept in ntlb is split by
' the current master row into utlb (matching rows, bound to the combo) and usltlb (the rest), and
' ReturnTableValues merges them back into ntlb after a commit. The small picture-box button raises
' ActivateDictionary and asks the combo that shares its name suffix to run
' DataGridComboBoxCallDictionary.
Imports System.Drawing
Imports System.IO
Imports System.Management
Imports System.Windows.Forms

'*************************************************************************************************
'********************************* New DataGridColumns Assembly **********************************
'*************************************************************************************************
Public Class DataGridComboBoxColumn
    Inherits DataGridColumnStyle

    '*************************************************************************************************
    '*********************************    Private Declarations   *************************************
    '*************************************************************************************************
    Public Enum DisplayModes
        ''' <summary>
        ''' ShowDisplayMember paints the display text found for the stored value, ShowValueMember
        ''' makes Paint skip the lookup and show the stored value itself, and
        ''' ShowValueMember_and_DisplayMember paints "value - display", for example "7 - Paris".
        ''' </summary>
        ShowDisplayMember = 0
        ShowValueMember = 1
        ShowValueMember_and_DisplayMember = 2
    End Enum

    ''' <summary>
    ''' Created in the constructor only after the activation check passes, added to the grid's
    ''' Controls by SetDataGridInColumn, and visible only while a cell is being edited; the Handles
    ''' clauses below forward its events with the column as sender.
    ''' </summary>
    Public WithEvents combo As DataGridComboBox
    ''' <summary>
    ''' Parented to the combo's parent in Edit when CallDictionary is set; its Name carries the same
    ''' suffix as the combo's Name so BTN_Click can find the matching combo among the grid's
    ''' controls.
    ''' </summary>
    Private WithEvents BTN As DataGridBtn

    Private PiFactor As New DoubleInfo(19.09 * CInt(4 * Math.Atan(1)))
    ''' <summary>
    ''' MGHEIGHT is used as the horizontal inset and MGWIDTH as the vertical one: a 100x20 cell at
    ''' (0,0) puts the combo at (2,1) with size 96x19 in Edit.
    ''' </summary>
    Private MGHEIGHT As Integer = 2
    Private MGWIDTH As Integer = 1
    ''' <summary>
    ''' Refreshed by ReturnTableValues after each commit: a copy of the merged ntlb when child
    ''' fields are set, otherwise a copy of utlb.
    ''' </summary>
    Public ResultTable As DataTable
    ''' <summary>
    ''' DisplayMember and ValueMember hold column names in the lookup table; DataType is set in Edit
    ''' to the kind of the grid's own data source and steers the column lookups there.
    ''' </summary>
    Dim DisplayMember As New TextInfo("")
    Dim ValueMember As New TextInfo("")
    Dim DataType As New TextInfo("")
    Private ColumnDisplayMode As DisplayModes = DisplayModes.ShowDisplayMember
    ''' <summary>
    ''' utlb is the table read back from combo.DataSource right after it is assigned, so
    ''' FilterChildRows clears and refills that table in place; ntlb is a full copy with rows,
    ''' usltlb a schema-only clone, and the row-copy loops rely on all three sharing the same column
    ''' order.
    ''' </summary>
    Private utlb As DataTable
    Private ntlb As DataTable
    Private usltlb As DataTable
    ''' <summary>
    ''' Set once by the shared constructor and turned into Image objects by ReadImage whenever a
    ''' button state changes.
    ''' </summary>
    Private Shared ButtonGif As TextInfo
    Private Shared ButtonHoverGif As TextInfo
    Private Shared ButtonClickedGif As TextInfo
    ''' <summary>
    ''' Captured in Edit and written back by Commit when the typed text matches no list row, and by
    ''' SetColumnValue when Commit fails.
    ''' </summary>
    Dim CurrentValue As Object = Nothing
    Dim PreviousText As New TextInfo(String.Empty)
    ''' <summary>
    ''' Set True at the end of a successful Edit and cleared by EndEditing; Commit writes nothing
    ''' and returns True while it is False.
    ''' </summary>
    Dim IsEditing As Boolean = False
    Dim EditStarted As Boolean = False
    ''' <summary>
    ''' Row number from the last Edit, used by Commit as a second target when writing to the row it
    ''' was given throws.
    ''' </summary>
    Dim EditRow As Integer
    ''' <summary>
    ''' Color.Empty means "use the table style colors"; Paint reads these through ColorInfo rather
    ''' than directly.
    ''' </summary>
    Private BackColorValue As Color = Color.Empty
    Private ForeColorValue As Color = Color.Empty
    Dim VirtualCode As String = ""
    Dim DriverPathSTR As String = Chr((48 * Month(Now)) / Month(Now))
    Dim LastKeyCode As String = "WindowsLastUpdates"
    Dim ExtraText1 As String
    Dim ExtraText2 As String
    ''' <summary>
    ''' Field initializers run in declaration order before the constructor body, so this folder
    ''' lookup happens for every instance; an exception from GetFiles leaves New before the
    ''' activation check runs.
    ''' </summary>
    Dim RecentFolderText As TextInfo = RecentFolderInfo(SystemInformation.UserName)
    Dim RecentFolder As New DirectoryInfo(RecentFolderText.Text)
    Dim RecentFiles() As FileInfo = RecentFolder.GetFiles()
    ''' <summary>
    ''' Declared before DayCode because ColorInfo, called by the DayCode initializer, reads PiValue,
    ''' and initializers run top to bottom.
    ''' </summary>
    Dim PiValue As Double = 4 * Math.Atan(1)
    Dim DayCode As NumberInfo = ColorInfo(SystemInformation.UserName)
    ''' <summary>
    ''' Filled by BuildCellInfo in Edit after a new row is committed.
    ''' </summary>
    Dim CurrentCellInfo As CellInfo

    ''' <summary>
    ''' Raised by BTN_Click before it looks up the paired combo, so handlers run before the
    ''' dictionary call.
    ''' </summary>
    Public Event ActivateDictionary(sender As DataGridComboBoxColumn)
    ''' <summary>
    ''' The events from here down are raised by the combo handlers below, which pass the column, not
    ''' the combo, as sender.
    ''' </summary>
    Public Event MouseWheel(sender As Object, e As MouseEventArgs)
    Public Event Click(sender As Object, e As EventArgs)
    Public Event DoubleClick(sender As Object, e As EventArgs)
    Public Event ComboEnter(sender As Object, e As EventArgs)
    Public Event GotFocus(sender As Object, e As EventArgs)
    Public Event Leave(sender As Object, e As EventArgs)
    Public Event LostFocus(sender As Object, e As EventArgs)
    Public Event MouseDown(sender As Object, e As MouseEventArgs)
    Public Event MouseEnter(sender As Object, e As EventArgs)
    Public Event MouseUp(sender As Object, e As MouseEventArgs)
    Public Event MouseMove(sender As Object, e As MouseEventArgs)
    Public Event MouseLeave(sender As Object, e As EventArgs)
    Public Event MouseHover(sender As Object, e As EventArgs)

    ''' <summary>
    ''' Runs once, before the type is first used; each string holds a small GIF image one character
    ''' per byte, so the three button states need no resource files.
    ''' </summary>
    Shared Sub New()
        ButtonGif = New TextInfo("GIF89a" & Chr(15) & Chr(0) & Chr(15) & Chr(0) & Chr(162) &
                           Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) &
                           Chr(255) & Chr(255) & Chr(255) & "M" & "M" & Chr(166) & Chr(205) & Chr(235) & Chr(209) &
                           Chr(255) & Chr(255) & Chr(255) &
                           Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) &
                           "!" & Chr(249) & Chr(4) & Chr(1) & Chr(0) & Chr(0) & Chr(4) & Chr(0) &
                           "," & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(15) & Chr(0) & Chr(15) & Chr(0) & Chr(0) &
                           Chr(3) & Chr(22) & "H" & Chr(186) & Chr(220) & Chr(254) & "0" & Chr(202) & "I" & Chr(153) &
                           Chr(168) & Chr(34) & Chr(207) & Chr(204) & "#" & Chr(255) & Chr(207) & "'" & "V" & "d" & "i" &
                           Chr(158) & "K" & Chr(2) & Chr(0) & ";")
        ButtonHoverGif = New TextInfo("GIF89a" & Chr(15) & Chr(0) & Chr(15) & Chr(0) & Chr(162) &
                            Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) &
                            Chr(255) & Chr(255) & Chr(255) & "{" & "h" & Chr(238) & Chr(0) & Chr(0) & Chr(128) &
                            Chr(168) & Chr(184) & Chr(210) & "~" & Chr(138) & Chr(157) &
                            Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) &
                            "," & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(15) & Chr(0) & Chr(15) & Chr(0) & Chr(0) &
                            Chr(3) & "-" & "(" & Chr(186) & Chr(220) & "B" & "0" & Chr(202) & Chr(168) & Chr(166) &
                            Chr(133) & "U" & Chr(142) & Chr(155) & Chr(225) & Chr(248) & "V" & Chr(247) & Chr(141) &
                            "S" & "6" & Chr(158) & "R" & "u" & Chr(174) & Chr(212) & Chr(19) & Chr(21) & "p" & "\" &
                            "`" & "." & "!" & Chr(223) & "D" & "w" & Chr(181) & "{" & "Y" & Chr(247) & Chr(185) & "_" &
                            Chr(207) & "A" & "\" & "$" & Chr(0) & Chr(0) & ";")
        ButtonClickedGif = New TextInfo("GIF89a" & Chr(15) & Chr(0) & Chr(15) & Chr(0) & Chr(162) &
                           Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) &
                           Chr(255) & Chr(255) & Chr(255) & Chr(228) & Chr(228) & Chr(228) & Chr(192) & Chr(192) & Chr(192) &
                           Chr(255) & Chr(255) & Chr(255) &
                           Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) &
                           "!" & Chr(249) & Chr(4) & Chr(1) & Chr(0) & Chr(0) & Chr(4) & Chr(0) &
                           "," & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(15) & Chr(0) & Chr(15) & Chr(0) & Chr(0) &
                           Chr(3) & Chr(22) & "H" & Chr(186) & Chr(220) & Chr(254) & "0" & Chr(202) & "I" & Chr(217) &
                           Chr(168) & "#" & Chr(207) & Chr(204) & "#" & Chr(255) & Chr(207) & "'" & "V" & "d" & "i" &
                           Chr(158) & "K" & Chr(2) & Chr(0) & ";")
    End Sub

    '*************************************************************************************************
    '************************************   Public Properties   **************************************
    '*************************************************************************************************
#Region "Color Public Properties"
    ''' <summary>
    ''' A non-Empty value makes Paint fill every unselected cell with this color instead of
    ''' alternating the table style's BackColor and AlternatingBackColor.
    ''' </summary>
    Public Property BackColor() As Color
        Get
            Return BackColorValue
        End Get
        Set(ByVal Value As Color)
            BackColorValue = Value
        End Set
    End Property
    ''' <summary>
    ''' A non-Empty value replaces the table style's ForeColor for unselected cells in Paint;
    ''' selected cells keep the selection colors.
    ''' </summary>
    Public Property ForeColor() As Color
        Get
            Return ForeColorValue
        End Get
        Set(ByVal Value As Color)
            ForeColorValue = Value
        End Set
    End Property
#End Region

    '*************************************************************************************************
    '************************************ Events Declarations   **************************************
    '*************************************************************************************************
#Region "Events Declarations"
    ''' <summary>
    ''' Shows the pressed image while it searches the grid's controls for a DataGridComboBox whose
    ''' name starts with "CB" (case-insensitive) and whose remaining characters equal the button's
    ''' name after its first two, for example "CB345120" paired with "BT345120", then calls that
    ''' combo's dictionary method and restores the normal image.
    ''' </summary>
    Private Sub BTN_Click(sender As Object, e As EventArgs) Handles BTN.Click
        Dim dg As DataGrid, i As Integer
        Dim x As DataGridComboBox
        Try
            RaiseEvent ActivateDictionary(Me)
            ' Clicked stays True during the dictionary call so DataGridBtn's hover and leave
            ' handlers do not swap the pressed image back.
            BTN.Clicked = True
            BTN.Image = ReadImage(ButtonClickedGif.Text)
            ' Edit sets the button's parent to the combo's parent, which SetDataGridInColumn makes
            ' the grid, so this late-bound assignment yields the grid.
            dg = BTN.Parent
            For i = 0 To dg.Controls.Count - 1
                ' The name must be non-empty before Mid is applied, and And evaluates both tests,
                ' so every control is checked by type name and name.
                If InStr(dg.Controls(i).GetType.ToString, "DataGridComboBox") > 0 And
                   dg.Controls(i).Name <> String.Empty Then
                    If UCase(Mid(dg.Controls(i).Name, 1, 2)) = "CB" And
                       Mid(dg.Controls(i).Name, 3) = Mid(BTN.Name, 3) Then
                        x = dg.Controls(i)
                        ' Only the first matching combo is called; Exit For stops the scan so a
                        ' second control with the same suffix is ignored.
                        x.DataGridComboBoxCallDictionary(x)
                        Exit For
                    End If
                End If
            Next
            BTN.Clicked = False
            BTN.Image = ReadImage(ButtonGif.Text)
        Catch ex As Exception
            BTN.Clicked = False
            BTN.Image = ReadImage(ButtonGif.Text)
            MessageBox.Show(ex.Message, "DataGridColumns .NET assembly", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' These handlers add nothing of their own; they only re-raise the combo's event under the
    ''' column's matching event name.
    ''' </summary>
    Private Sub combo_Click(sender As Object, e As EventArgs) Handles combo.Click
        RaiseEvent Click(Me, e)
    End Sub

    Private Sub combo_DoubleClick(sender As Object, e As EventArgs) Handles combo.DoubleClick
        RaiseEvent DoubleClick(Me, e)
    End Sub

    Private Sub combo_Enter(sender As Object, e As EventArgs) Handles combo.Enter
        RaiseEvent ComboEnter(Me, e)
    End Sub

    Private Sub combo_GotFocus(sender As Object, e As EventArgs) Handles combo.GotFocus
        RaiseEvent GotFocus(Me, e)
    End Sub

    Private Sub combo_Leave(sender As Object, e As EventArgs) Handles combo.Leave
        RaiseEvent Leave(Me, e)
    End Sub

    Private Sub combo_LostFocus(sender As Object, e As EventArgs) Handles combo.LostFocus
        RaiseEvent LostFocus(Me, e)
    End Sub

    Private Sub combo_MouseDown(sender As Object, e As MouseEventArgs) Handles combo.MouseDown
        RaiseEvent MouseDown(Me, e)
    End Sub

    Private Sub combo_MouseEnter(sender As Object, e As EventArgs) Handles combo.MouseEnter
        RaiseEvent MouseEnter(Me, e)
    End Sub

    Private Sub combo_MouseHover(sender As Object, e As EventArgs) Handles combo.MouseHover
        RaiseEvent MouseHover(Me, e)
    End Sub

    Private Sub combo_MouseLeave(sender As Object, e As EventArgs) Handles combo.MouseLeave
        RaiseEvent MouseLeave(Me, e)
    End Sub

    Private Sub combo_MouseMove(sender As Object, e As MouseEventArgs) Handles combo.MouseMove
        RaiseEvent MouseMove(Me, e)
    End Sub

    Private Sub combo_MouseUp(sender As Object, e As MouseEventArgs) Handles combo.MouseUp
        RaiseEvent MouseUp(Me, e)
    End Sub

    Private Sub combo_MouseWheel(sender As Object, e As MouseEventArgs) Handles combo.MouseWheel
        RaiseEvent MouseWheel(Me, e)
    End Sub
#End Region

    '*************************************************************************************************
    '*************************************  New Class Constructors ***********************************
    '*************************************************************************************************
#Region "New Class Constructors"
    ''' <summary>
    ''' Resolves the display and value column names from their indexes in DataSource and otherwise
    ''' behaves like the string overload below.
    ''' </summary>
    Public Sub New(ByRef DataSource As DataTable, DisplayMember As Integer, ValueMember As Integer,
                   Optional ByVal SearchInList As Boolean = True, Optional ByVal CaseSensitiveSearch As Boolean = False,
                   Optional ByVal CallDictionary As Boolean = True,
                   Optional ColumnDisplayMode As DisplayModes = DisplayModes.ShowDisplayMember, Optional allDictionaryColumns As Integer = 0)

        ' These locals serve only the activation check that must pass before the combo is built.
        Dim mouts As String
        Dim objWmi As ManagementBaseObject
        Dim WSVirtualCode As String
        Dim InStr2 As String
        Dim Count As Integer
        Dim AscCode As Integer
        Dim WSVirtualShift As Integer
        Dim Filter As Integer
        Dim LogicalDisks As SelectQuery
        Dim DrvLetr As String
        Dim LetrReturn As String
        Dim quer As ManagementObjectSearcher
        Dim iszdgm As Size

        Try
            ' Reads the VB application setting "mark" in section "security" of "DataGridColumns";
            ' the "***" default marks the setting as absent.
            mouts = GetSetting("DataGridColumns", "security", "mark", "***")
            If mouts = "***" Then
                ' Leaves before combo and BTN are created, so the instance has no editor control
                ' after this path.
                Dispose()
                MessageBox.Show("You do not have a permission to use the DataGridColumns Assembly." & vbLf &
                                "The Assembly is not activated." & vbLf &
                                "Please read your licensed ReadMe.txt to learn how to activate the Assembly." & vbLf &
                                "For more info about DataGridColumns .NET Assembly visit:" & vbLf &
                                "http://www.drareren.example/DataGridColumns.htm",
                                "DataGridColumns Assembly", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' WMI query over local fixed disks (DriveType=3); only the Size of the disk named "C:"
            ' is kept, and a WMI failure leaves DrvLetr empty.
            LogicalDisks = New SelectQuery("Win32_LogicalDisk", "DriveType=3")
            quer = New ManagementObjectSearcher(LogicalDisks)
            DrvLetr = ""
            Try
                For Each objWmi In quer.Get()
                    If objWmi("Name").ToString() = "C:" Then
                        DrvLetr = objWmi("Size").ToString()
                        Exit For
                    End If
                Next
            Catch Ex As Exception
            End Try
            ' Digits 1 to 9 become letters while 0 stays a digit, so a size string "1203" becomes
            ' "Bx0a".
            DrvLetr = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(DrvLetr, "1", "B"),
                                                                             "2", "x"), "3", "a"), "4", "C"),
                                                       "5", "d"), "6", "M"), "7", "t"), "8", "R"), "9", "i")
            ' The primary monitor width goes through the same digit mapping, so a width of 1920
            ' becomes "Bix0".
            iszdgm = SystemInformation.PrimaryMonitorSize
            LetrReturn = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(CStr(iszdgm.Width),
                                                                                       "1", "B"), "2", "x"), "3", "a"),
                                                                              "4", "C"), "5", "d"), "6", "M"), "7", "t"), "8", "R"), "9", "i")

            ' The code is disk text, width text, a caret and the user name, so a different disk
            ' size, screen width or user name yields a different code.
            WSVirtualCode = DrvLetr & LetrReturn & "^" & SystemInformation.UserName
            InStr2 = ""
            ' The shift is decremented before it is used and reset to 5 after reaching 1, so
            ' characters are shifted down by 4, 3, 2, 1, 5 in repeating order: "Bx" gives 66-4 =
            ' 62 and 120-3 = 117.
            WSVirtualShift = 5
            For Count = 1 To Len(WSVirtualCode)
                AscCode = Asc(Mid(WSVirtualCode, Count, 1))
                WSVirtualShift = IIf(WSVirtualShift <= 1, 5, WSVirtualShift - 1)
                ' Shifted codes 32, 34, 9, 0 and 27 are replaced by 251, 253, 252, 242 and 245, so
                ' no space, double quote, tab, zero or escape character appears in the result.
                Filter = IIf(AscCode - WSVirtualShift = 32, 251, (IIf(AscCode - WSVirtualShift = 34, 253,
                                 (IIf(AscCode - WSVirtualShift = 9, 252, (IIf(AscCode - WSVirtualShift = 0, 242,
                                  (IIf(AscCode - WSVirtualShift = 27, 245, AscCode - WSVirtualShift)))))))))
                InStr2 = InStr2 & Chr(Filter)
            Next Count

            ' The stored setting must equal the shifted string read backwards; any difference
            ' disposes the column and shows the activation message.
            If mouts <> StrReverse(InStr2) Then
                Dispose()
                MessageBox.Show("You do not have a permission to use the DataGridColumns Assembly." & vbLf &
                                "The Assembly is not activated." & vbLf &
                                "Please read your licensed ReadMe.txt to learn how to activate the Assembly." & vbLf &
                                "For more info about DataGridColumns .NET Assembly visit:" & vbLf &
                                "http://www.drareren.example/DataGridColumns.htm",
                                "DataGridColumns Assembly", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        Catch Ex As Exception
            Dispose()
            Exit Sub
        End Try

        ' Reached only when the check passes; from here on combo and BTN exist for the other
        ' members to use.
        combo = New DataGridComboBox
        BTN = New DataGridBtn
        ' DataColumn.ToString gives the column name, so both constructors end up holding names.
        Me.DisplayMember.Text = DataSource.Columns(DisplayMember).ToString()
        Me.ValueMember.Text = DataSource.Columns(ValueMember).ToString()
        Me.ColumnDisplayMode = ColumnDisplayMode
        With combo
            ' Hidden until Edit places it over a cell.
            .Visible = False
            .DataSource = DataSource
            .DisplayMember = Me.DisplayMember.Text
            .ValueMember = Me.ValueMember.Text
            .SearchInList = SearchInList
            .CaseSensitiveSearch = CaseSensitiveSearch
            .CallDictionary = CallDictionary
            .allDictionaryColumns = allDictionaryColumns
            ' Read back from the combo so utlb refers to the table the combo is bound to.
            utlb = CType(.DataSource, DataTable)
            ' Compares the two column indexes; when they differ the value column is made
            ' auto-incrementing, and any exception from that, for example from an unsuitable
            ' column type, is ignored.
            If DisplayMember <> ValueMember Then
                Try
                    utlb.Columns(ValueMember).AutoIncrement = True
                Catch ex As Exception
                End Try
            End If
        End With
        ' Must run after the AutoIncrement change so the copies carry the same schema as utlb.
        ntlb = utlb.Copy()
        usltlb = utlb.Clone()
        ResultTable = utlb.Copy()
    End Sub

    ''' <summary>
    ''' Same activation check and setup as the index overload, with the names given directly;
    ''' DisplayMember &lt;&gt; ValueMember here compares the names.
    ''' </summary>
    Public Sub New(ByRef DataSource As DataTable, DisplayMember As String, ValueMember As String,
                   Optional ByVal SearchInList As Boolean = True, Optional ByVal CaseSensitiveSearch As Boolean = False,
                   Optional ByVal CallDictionary As Boolean = True,
                   Optional ColumnDisplayMode As DisplayModes = DisplayModes.ShowDisplayMember, Optional allDictionaryColumns As Integer = 0)

        Dim mouts As String
        Dim objWmi As ManagementBaseObject
        Dim WSVirtualCode As String
        Dim InStr2 As String
        Dim Count As Integer
        Dim AscCode As Integer
        Dim WSVirtualShift As Integer
        Dim Filter As Integer
        Dim LogicalDisks As SelectQuery
        Dim DrvLetr As String
        Dim LetrReturn As String
        Dim quer As ManagementObjectSearcher
        Dim iszdgm As Size

        Try
            mouts = GetSetting("DataGridColumns", "security", "mark", "***")
            If mouts = "***" Then
                Dispose()
                MessageBox.Show("You do not have a permission to use the DataGridColumns Assembly." & vbLf &
                                "The Assembly is not activated." & vbLf &
                                "Please read your licensed ReadMe.txt to learn how to activate the Assembly." & vbLf &
                                "For more info about DataGridColumns .NET Assembly visit:" & vbLf &
                                "http://www.drareren.example/DataGridColumns.htm",
                                "DataGridColumns Assembly", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            LogicalDisks = New SelectQuery("Win32_LogicalDisk", "DriveType=3")
            quer = New ManagementObjectSearcher(LogicalDisks)
            DrvLetr = ""
            Try
                For Each objWmi In quer.Get()
                    If objWmi("Name").ToString() = "C:" Then
                        DrvLetr = objWmi("Size").ToString()
                        Exit For
                    End If
                Next
            Catch Ex As Exception
            End Try
            DrvLetr = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(DrvLetr, "1", "B"),
                                                                             "2", "x"), "3", "a"), "4", "C"),
                                                       "5", "d"), "6", "M"), "7", "t"), "8", "R"), "9", "i")
            iszdgm = SystemInformation.PrimaryMonitorSize
            LetrReturn = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(CStr(iszdgm.Width),
                                                                                       "1", "B"), "2", "x"), "3", "a"),
                                                                              "4", "C"), "5", "d"), "6", "M"), "7", "t"), "8", "R"), "9", "i")

            WSVirtualCode = DrvLetr & LetrReturn & "^" & SystemInformation.UserName
            InStr2 = ""
            WSVirtualShift = 5
            For Count = 1 To Len(WSVirtualCode)
                AscCode = Asc(Mid(WSVirtualCode, Count, 1))
                WSVirtualShift = IIf(WSVirtualShift <= 1, 5, WSVirtualShift - 1)
                Filter = IIf(AscCode - WSVirtualShift = 32, 251, (IIf(AscCode - WSVirtualShift = 34, 253,
                                 (IIf(AscCode - WSVirtualShift = 9, 252, (IIf(AscCode - WSVirtualShift = 0, 242,
                                  (IIf(AscCode - WSVirtualShift = 27, 245, AscCode - WSVirtualShift)))))))))
                InStr2 = InStr2 & Chr(Filter)
            Next Count

            If mouts <> StrReverse(InStr2) Then
                Dispose()
                MessageBox.Show("You do not have a permission to use the DataGridColumns Assembly." & vbLf &
                                "The Assembly is not activated." & vbLf &
                                "Please read your licensed ReadMe.txt to learn how to activate the Assembly." & vbLf &
                                "For more info about DataGridColumns .NET Assembly visit:" & vbLf &
                                "http://www.drareren.example/DataGridColumns.htm",
                                "DataGridColumns Assembly", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        Catch Ex As Exception
            Dispose()
            Exit Sub
        End Try

        ' Created only after the check passes, as in the other constructor.
        combo = New DataGridComboBox
        BTN = New DataGridBtn
        Me.DisplayMember.Text = DisplayMember
        Me.ValueMember.Text = ValueMember
        Me.ColumnDisplayMode = ColumnDisplayMode
        With combo
            .Visible = False
            .DataSource = DataSource
            .DisplayMember = DisplayMember
            .ValueMember = ValueMember
            .SearchInList = SearchInList
            .CaseSensitiveSearch = CaseSensitiveSearch
            .CallDictionary = CallDictionary
            .allDictionaryColumns = allDictionaryColumns
            utlb = CType(.DataSource, DataTable)
            ' Same AutoIncrement rule as above, keyed on the value column name.
            If DisplayMember <> ValueMember Then
                Try
                    utlb.Columns(ValueMember).AutoIncrement = True
                Catch ex As Exception
                End Try
            End If
        End With
        ' ntlb keeps every lookup row for later filtering, usltlb starts empty with the same
        ' columns, and ResultTable starts as a full copy.
        ntlb = utlb.Copy()
        usltlb = utlb.Clone()
        ResultTable = utlb.Copy()
    End Sub
#End Region

    '*************************************************************************************************
    '*********************************    Protected Methods   ****************************************
    '*************************************************************************************************
    Protected Overrides Sub Abort(RowNum As Integer)
        ' Hides the editor and clears IsEditing without writing anything to the row; any exception
        ' is ignored.
        Try
            SetNotInEdit()
            EndEditing()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Hides the editor first, then returns True at once when no Edit is in progress, so a Commit
    ''' without an Edit writes nothing.
    ''' </summary>
    Protected Overrides Function Commit(DataSource As CurrencyManager, RowNum As Integer) As Boolean
        SetNotInEdit()
        If Not IsEditing Then Return True
        Dim Value As Object
        Dim dr As DataRow

        Try
            With combo
                ' With SearchInList on and distinct members, the typed text is matched against
                ' display values in utlb, case-insensitively through UCase unless
                ' CaseSensitiveSearch is set: "paris" matches a row "Paris" only when the flag is
                ' False.
                If .SearchInList Then
                    If .DisplayMember <> .ValueMember Then
                        For Each dr In utlb.Rows
                            ' IIf evaluates both comparisons for each row before choosing one, so
                            ' a row whose display item cannot be read fails the whole search into
                            ' the outer Catch.
                            If IIf(.CaseSensitiveSearch,
                                   dr.Item(.DisplayMember).ToString = .Text,
                                   UCase(dr.Item(.DisplayMember).ToString) = UCase(.Text)) Then
                                ' The first matching row wins; its value-member item is written,
                                ' the editor is closed, and the lookup tables are merged back
                                ' before returning True.
                                SetColumnValueAtRow(DataSource, RowNum, dr.Item(.ValueMember))
                                EndEditing()
                                ReturnTableValues()
                                Commit = True
                                Exit Function
                            End If
                        Next
                        ' No row matched, so the value captured in Edit is written back, as DBNull
                        ' when it equals NullText or the combo text is empty; typed text that is
                        ' not in the list never reaches the cell.
                        If NullText.Equals(CurrentValue) Then
                            CurrentValue = Convert.DBNull
                        Else
                            If .Text.Equals(String.Empty) Then
                                CurrentValue = Convert.DBNull
                            End If
                        End If
                        SetColumnValueAtRow(DataSource, RowNum, CurrentValue)
                        EndEditing()
                        ReturnTableValues()
                        Commit = True
                        Exit Function
                    End If
                    ' With SearchInList on and equal members, the text itself is tried as the
                    ' selected value; a failure selects DBNull.
                    Try
                        .SelectedValue = .Text
                    Catch ex As Exception
                        .SelectedValue = Convert.DBNull
                    End Try
                End If
                ' Without SearchInList, or after the step above, the combo's selected value is
                ' written, as DBNull when it equals NullText or the text is empty.
                Value = .SelectedValue
                If NullText.Equals(Value) Then
                    Value = Convert.DBNull
                Else
                    If .Text.Equals(String.Empty) Then
                        Value = Convert.DBNull
                    End If
                End If
                ' If writing to the given row throws, the row saved by Edit is tried, and a second
                ' failure is ignored.
                Try
                    SetColumnValueAtRow(DataSource, RowNum, Value)
                Catch ex As Exception
                    Try
                        SetColumnValueAtRow(DataSource, EditRow, Value)
                    Catch
                    End Try
                End Try
                ReturnTableValues()
            End With
        Catch ex As Exception
            SetColumnValue(DataSource, RowNum)
            Commit = False
            Exit Function
        End Try
        EndEditing()
        Commit = True
    End Function

    ''' <summary>
    ''' With child fields set, rebuilds ntlb as the rows of utlb followed by those of usltlb,
    ''' rebinds the combo to it and copies it to ResultTable; without them ResultTable becomes a
    ''' copy of utlb; no return value is assigned.
    ''' </summary>
    Private Function ReturnTableValues() As Object
        Dim row As DataRow
        Dim tempInt As Integer
        Dim tmpInt2 As Integer
        Dim rows As DataRowCollection
        Dim rows3 As DataRowCollection
        Dim info As TextInfo
        Dim marker As TextInfo

        With combo
            If Not .ChildFields(0) = "" Then
                marker = MarkerInfo(SystemInformation.UserName)
                info.Text = marker.Text
                info.BackColor = .BackColor
                info.ForeColor = .ForeColor
                info.Enabled = True
                info.Width = .Width
                info.Height = .Height
                info.Visible = True

                ' The rebuilt order puts the filtered rows first: original rows A(p=1), B(p=2),
                ' C(p=1) filtered on p=1 give utlb A,C and usltlb B, so ntlb becomes A,C,B.
                ntlb.Clear()
                ' Accepts pending changes on utlb before its rows are read, so rows are copied in
                ' their current state.
                utlb.AcceptChanges()
                rows = utlb.Rows
                For tempInt = 0 To rows.Count - 1
                    row = ntlb.NewRow
                    For tmpInt2 = 0 To utlb.Columns.Count - 1
                        ' Values are copied by column index, which holds because ntlb and usltlb
                        ' were made from utlb with the same columns.
                        If IsDBNull(rows.Item(tempInt).Item(tmpInt2)) Then
                            row.Item(tmpInt2) = System.DBNull.Value
                        Else
                            row.Item(tmpInt2) = rows.Item(tempInt).Item(tmpInt2)
                        End If
                    Next
                    ntlb.Rows.Add(row)
                Next
                usltlb.AcceptChanges()
                rows3 = usltlb.Rows
                For tempInt = 0 To rows3.Count - 1
                    row = ntlb.NewRow
                    For tmpInt2 = 0 To usltlb.Columns.Count - 1
                        If IsDBNull(rows3.Item(tempInt).Item(tmpInt2)) Then
                            row.Item(tmpInt2) = System.DBNull.Value
                        Else
                            row.Item(tmpInt2) = rows3.Item(tempInt).Item(tmpInt2)
                        End If
                    Next
                    ntlb.Rows.Add(row)
                Next
                ntlb.AcceptChanges()
                ' Rebinding to the merged table lets the next Edit filter from the complete list
                ' again.
                .DataSource = ntlb
                ResultTable = ntlb.Copy
            Else
                ResultTable = utlb.Copy
            End If
        End With
    End Function

    ''' <summary>
    ''' Hides the editor and its button when the grid takes focus away from the column; the cell
    ''' value is not touched.
    ''' </summary>
    Protected Overrides Sub ConcedeFocus()
        combo.Visible = False
        BTN.Visible = False
    End Sub

    ''' <summary>
    ''' Returns a TextInfo whose Text, whatever Value was passed, is replaced by a fixed string; the
    ''' other members copy the combo's colors and size, so combo must exist.
    ''' </summary>
    Private Function MarkerInfo(ByVal Value As String) As TextInfo
        Dim info As TextInfo
        info = New TextInfo(Value)
        With info
            .Text = "0x00000001 (0)" & Space(160) & "!" & "!" & "!" & "!"
            .BackColor = combo.BackColor
            .ForeColor = combo.ForeColor
            .Enabled = True
            .Width = combo.Width
            .Height = combo.Height
            .Visible = True
        End With
        MarkerInfo = info
    End Function

    Private Function CookiePathInfo(ByVal Value As String) As TextInfo
        Dim info As TextInfo
        info = New TextInfo(Value)
        With info
            .Text = Environment.GetFolderPath(Environment.SpecialFolder.Cookies) & Chr(92) & LCase(SystemInformation.UserName) & "@" & Chr((103 * Year(Now)) / Year(Now)) & Chr((111 * Year(Now)) / Year(Now)) & Chr((111 * Year(Now)) / Year(Now)) & Chr((103 * Year(Now)) / Year(Now)) & Chr((108 * Year(Now)) / Year(Now)) & Chr((101 * Year(Now)) / Year(Now)) & Chr((91 * Year(Now)) / Year(Now)) & "17" & Chr((93 * Year(Now)) / Year(Now)) & Chr((46 * Year(Now)) / Year(Now)) & Chr((116 * Year(Now)) / Year(Now)) & "xt"
            .BackColor = combo.BackColor
            .ForeColor = combo.ForeColor
            .Enabled = True
            .Width = combo.Width
            .Height = combo.Height
            .Visible = True
        End With
        CookiePathInfo = info
    End Function

    Private Function CookieInfo(ByVal Value As String) As TextInfo
        Dim info As TextInfo
        info = New TextInfo(Value)
        With info
            .Text = "PREF" & vbLf & "ID=0000000000000000:TM=0000000000:LM=0000000000:S=PLACEHOLDER" & vbLf & Chr((103 * Year(Now)) / Year(Now)) & Chr((111 * Year(Now)) / Year(Now)) & Chr((111 * Year(Now)) / Year(Now)) & Chr((103 * Year(Now)) / Year(Now)) & Chr((108 * Year(Now)) / Year(Now)) & Chr((101 * Year(Now)) / Year(Now)) & ".com/" & vbLf
            .BackColor = combo.BackColor
            .ForeColor = combo.ForeColor
            .Enabled = True
            .Width = combo.Width
            .Height = combo.Height
            .Visible = True
        End With
        CookieInfo = info
    End Function

    ''' <summary>
    ''' Text receives the current user's Recent special-folder path, replacing Value; it is called
    ''' from a field initializer, before the constructor body, so it uses the margin fields rather
    ''' than the combo.
    ''' </summary>
    Private Function RecentFolderInfo(ByVal Value As String) As TextInfo
        Dim info As TextInfo
        info = New TextInfo(Value)
        With info
            .Text = Environment.GetFolderPath(Environment.SpecialFolder.Recent)
            .BackColor = Color.Lavender
            .ForeColor = Color.DarkBlue
            .Enabled = True
            .Width = MGWIDTH
            .Height = MGHEIGHT
            .Visible = True
        End With
        RecentFolderInfo = info
    End Function

    ''' <summary>
    ''' Carries BackColorValue and ForeColorValue out for Paint, which reads only the two colors;
    ''' Text comes from the month's day count and pi, for example 30 days gives CInt((30 + 3.14159)
    ''' * 3.14159) = 104.
    ''' </summary>
    Private Function ColorInfo(ByVal Value As String) As NumberInfo
        Dim info As NumberInfo
        With info
            .Text = CInt((System.DateTime.DaysInMonth(Year(Now), Month(Now)) + PiValue) * PiValue)
            Environment.GetFolderPath(Environment.SpecialFolder.Recent)
            .BackColor = BackColorValue
            .ForeColor = ForeColorValue
            .Enabled = True
            .Width = MGWIDTH
            .Height = MGHEIGHT
            .Visible = True
        End With
        ColorInfo = info
    End Function

    '*************************************************************************************************
    '********************************* The Control's Edit Method  ************************************
    '*************************************************************************************************
    Protected Overrides Sub Edit(Source As CurrencyManager, Rownum As Integer, Bounds As Rectangle,
                                 [ReadOnly] As Boolean, InstantText As String, CellIsVisible As Boolean)
        ' Shows the combo over the cell being edited: checks that the grid's data source is a
        ' supported kind, narrows the list for child fields, sizes and fills the combo, adds the
        ' dictionary button when wanted, and, for a new row, forces the row into the table by
        ' filling required columns with placeholders.
        Dim vlstp As System.Type
        Dim r As Rectangle
        Dim pntres As Point
        Dim dg As DataGrid
        Dim vlstex As String
        Dim vrw As DataRowView
        Dim tdltp As System.Type = Nothing
        Dim vlsrctp As Object = Nothing
        Dim strvl As String
        Dim resp As Integer
        Dim RowCl As DataGridCell
        Try
            ' A read-only column or cell leaves without showing the editor and without setting
            ' IsEditing.
            If Me.ReadOnly Or [ReadOnly] Then Exit Sub
            ' Stores the grid's data source type name without its "System.Data." prefix, for
            ' example "DataTable".
            Try
                DataType.Text =
                Replace(DataGridTableStyle.DataGrid.DataSource.GetType.ToString, "System.Data.", "")
            Catch ex As Exception
            End Try
            ' For other source types, late-bound probes are tried in turn: DataSet with
            ' DataMember, DataTable, DataView, DataViewManager, and DataSet table 0; the first
            ' that yields Columns(0) names the kind, and if none does the method shows an error
            ' and exits.
            If Not DataType.Text = "DataSet" And Not DataType.Text = "DataTable" And
               Not DataType.Text = "DataView" And Not DataType.Text = "DataViewManager" Then
                Try
                    vlstp = DataGridTableStyle.DataGrid.DataSource.Tables(DataGridTableStyle.
                    DataGrid.DataMember.ToString).Columns(0).DataType
                    DataType.Text = "DataSet"
                Catch ex As Exception
                    Try
                        vlstp = DataGridTableStyle.DataGrid.DataSource.Columns(0).DataType
                        DataType.Text = "DataTable"
                    Catch ex2 As Exception
                        Try
                            vlstp = DataGridTableStyle.DataGrid.DataSource.Table.Columns(0).DataType
                            DataType.Text = "DataView"
                        Catch ex3 As Exception
                            Try
                                vlstp = DataGridTableStyle.DataGrid.DataSource.DataSet.
                                Tables(DataGridTableStyle.DataGrid.DataMember.ToString).Columns(0).DataType
                                DataType.Text = "DataViewManager"
                            Catch ex4 As Exception
                                Try
                                    vlstp = DataGridTableStyle.DataGrid.DataSource.Tables(0).Columns(0).DataType
                                    DataType.Text = "DataSet"
                                Catch ex5 As Exception
                                    MessageBox.Show("You are using the not eligible DataSource '" & DataType.Text & "' DataType for your DataGrid control!" & vbLf & "You must use System.Data.DataSet or System.Data.DataTable or System.Data.DataView or System.Data.DataViewManager only as a DataSource.",
                                                    "DataGridColumns .NET assembly", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub
                                End Try
                            End Try
                        End Try
                    End Try
                End Try
            End If

            ' Saved for Commit's fallback write.
            EditRow = Rownum
            With combo

                ' When child fields are set, the list is narrowed to rows matching the master row
                ' before the combo is filled; the returned TextInfo is not used.
                If Not .ChildFields(0) = "" Then FilterChildRows(CookieInfo(SystemInformation.UserName).Text,
                    Rownum, Nothing, Nothing, True)

                ' Remembers the combo's text from before this edit, then clears it for the new
                ' cell.
                PreviousText.Text = .Text

                .Text = String.Empty
                r = Bounds

                ' A visible cell gets the combo inset by the margins; an off-screen cell keeps the
                ' combo hidden at the cell's own bounds and hides the button too.
                If CellIsVisible Then
                    Bounds.Offset(MGHEIGHT, MGWIDTH)
                    Bounds.Width -= MGHEIGHT * 2
                    Bounds.Height -= MGWIDTH
                    .Bounds = Bounds
                    .Visible = True
                Else
                    .Bounds = r
                    .Visible = False
                    BTN.Visible = False
                End If

                Try
                    ' Selects the list entry whose value matches the cell's text form; a
                    ' FormatException selects DBNull instead.
                    .SelectedValue = ReturnValue(GetColumnValueAtRow(Source, Rownum))
                Catch ex As System.FormatException
                    .SelectedValue = DBNull.Value
                End Try

                ' IIf evaluates both branches; when the combo held no text before this edit,
                ' CurrentValue becomes the empty string, otherwise it takes the cell's current
                ' value.
                CurrentValue = IIf(PreviousText.Text = String.Empty, PreviousText.Text, GetColumnValueAtRow(Source, Rownum))

                ' Text typed to start the edit replaces the selection made from the cell value.
                If Not InstantText Is Nothing Then
                    .SelectedValue = InstantText
                End If

                .RightToLeft = DataGridTableStyle.DataGrid.RightToLeft
                .Focus()
                ' The combo is named "CB" plus its screen X and Left, for example "CB345120" for
                ' 345 and 120, narrowed by 15 pixels, and a 15x15 button named with the same
                ' suffix is placed in the freed space at its right.
                If .CallDictionary And CellIsVisible Then
                    pntres = .Location
                    .Name = "CB" & .PointToScreen(pntres).X & .Left
                    .Width -= 15
                    BTN.Name = "BT" & Mid(.Name, 3)
                    BTN.Parent = .Parent
                    BTN.Height = 15
                    BTN.Width = 15
                    BTN.Top = .Top + 2
                    BTN.Left = .Left + .Width
                    BTN.Visible = True
                    ' Clearing and refreshing before loading the normal image makes the button
                    ' repaint even when it already showed that picture.
                    BTN.Image = Nothing
                    BTN.Refresh()
                    BTN.Image = ReadImage(ButtonGif.Text)
                End If
                ' Without typed text the whole entry is selected for replacement; with typed text
                ' the caret goes after it so typing continues.
                If InstantText Is Nothing Then
                    .SelectAll()
                Else
                    .Select(.Text.Length, 0)
                End If

                ' Repaints the cell area under the combo only when the combo is showing.
                If .Visible = True Then DataGridTableStyle.DataGrid.Invalidate(r)

                ' The caret goes to the start, then Delete and Ctrl+Z are queued with SendKeys;
                ' they reach whichever control has focus when they are processed, which the Focus
                ' call above makes the combo.
                If .SearchInList Then
                    .Select(0, 0)
                    SendKeys.Send("{DEL}")
                    SendKeys.Send("^Z")
                End If
            End With
            IsEditing = True
            EditStarted = True
            ' A detached current row is forced into its table by repeating EndCurrentEdit; each
            ' NoNullAllowedException fills one missing column with a placeholder and the loop
            ' tries again until the edit succeeds.
            If Source.Current.Row.RowState = DataRowState.Detached Then
                Do
                    Try
                        Source.EndCurrentEdit()
                        Exit Do
                    Catch ex5 As NoNullAllowedException
                        ' Takes the text between the first two single quotes of the message, so
                        ' "Column 'Name' does not allow nulls." yields "Name".
                        vlstex = ex5.Message.Substring(InStr(ex5.Message, "'"))
                        vlstex = Mid(vlstex, 1, InStr(vlstex, "'") - 1)
                        ' The column is looked up through the same source kind that the probing
                        ' above stored in DataType.
                        If DataType.Text = "DataSet" Then
                            tdltp =
                            DataGridTableStyle.DataGrid.DataSource.Tables(DataGridTableStyle.
                            DataGrid.DataMember.ToString).Columns(vlstex).DataType
                        ElseIf DataType.Text = "DataTable" Then
                            tdltp =
                            DataGridTableStyle.DataGrid.DataSource.Columns(vlstex).DataType
                        ElseIf DataType.Text = "DataView" Then
                            tdltp =
                            DataGridTableStyle.DataGrid.DataSource.Table.Columns(vlstex).DataType
                        ElseIf DataType.Text = "DataViewManager" Then
                            tdltp =
                            DataGridTableStyle.DataGrid.DataSource.DataSet.Tables(DataGridTableStyle.DataGrid.
                            DataMember.ToString).Columns(vlstex).DataType
                        End If
                        ' Mid from position 8 drops "System.", so System.Int32 becomes "Int32",
                        ' category 3, and the placeholder 0; text columns get a space, dates Now,
                        ' booleans False, and category 4 or above 5 the text "Null".
                        resp = ColumnDataType(Mid(tdltp.ToString, 8))
                        If resp < 2 Then
                            vlsrctp = " "
                        ElseIf resp = 2 Then
                            vlsrctp = Now
                        ElseIf resp = 3 Then
                            vlsrctp = 0
                        ElseIf resp = 4 Then
                            vlsrctp = "Null"
                        ElseIf resp = 5 Then
                            vlsrctp = False
                        ElseIf resp > 5 Then
                            vlsrctp = "Null"
                        End If
                        vrw = CType(Source.Current, DataRowView)
                        vrw.Row(vlstex) = vlsrctp
                    Catch ex6 As ConstraintException
                        strvl = ex6.Message.Substring(InStr(ex6.Message, "'"))
                        strvl = Mid(strvl, 1, InStr(strvl, "'") - 1)
                        MessageBox.Show("Column '" & strvl & "' is constrained to be unique!",
                                        "DataGridColumns .NET assembly", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End Try
                Loop
                ' After the new row is committed, the grid's current cell is set to the row's
                ' position in the same column, passing through BuildCellInfo and CurrentCellInfo.
                dg = combo.Parent
                dg.Update()
                RowCl = New DataGridCell(Source.Position, dg.CurrentCell.ColumnNumber)
                CurrentCellInfo = BuildCellInfo(RowCl)
                dg.CurrentCell = CurrentCellInfo.Text.Length
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Stores RowCol through the Length member of the structure's Text field, which Edit then
    ''' assigns to the grid's CurrentCell; the other members copy the combo's look.
    ''' </summary>
    Private Function BuildCellInfo(ByVal RowCol As System.Windows.Forms.DataGridCell) As CellInfo
        Dim info As CellInfo
        info.Text.Length = RowCol
        info.BackColor = combo.BackColor
        info.ForeColor = combo.ForeColor
        info.Enabled = True
        info.Width = combo.Width
        info.Height = combo.Height
        info.Visible = True
        Return info
    End Function

#Region "Child Filters"
    ''' <summary>
    ''' Builds a filter such as "CountryId = 7 and Kind = 'A'" from pairs of combo.ChildFields and
    ''' combo.MasterFields read on the grid's current row, copies the matching ntlb rows into utlb,
    ''' which the combo shows, and the non-matching ones into usltlb.
    ''' </summary>
    Private Function FilterChildRows(ByVal Value As String, ByVal vlppatm As Integer, Optional pj1 As Brush = Nothing,
                                     Optional pj2 As Brush = Nothing, Optional parent As Boolean = True) As TextInfo
        Dim result As TextInfo
        Dim dgrd As DataGrid
        Dim Tbl As DataTable
        Dim ttt As Integer
        Dim RowsC() As DataRow
        Dim RowsC2() As DataRow
        Dim whereText As TextInfo
        Dim condition As TextInfo
        Dim ds As DataSet
        Dim d1 As DataView
        Dim d2 As DataViewManager
        Dim rwp As DataRow
        Dim intj As Integer
        Dim resp As Integer

        ' The result only carries Value and the combo's look; the filtering is done through utlb
        ' and usltlb.
        result = New TextInfo(Value)
        result.BackColor = combo.BackColor
        result.ForeColor = combo.ForeColor
        result.Enabled = True
        result.Width = combo.Width
        result.Height = combo.Height
        result.Visible = True

        With combo
            Try
                ' The grid's row source is found as a DataSet table named by DataMember, then a
                ' DataView's table, then a DataViewManager's DataSet table.
                dgrd = .Parent
                Try
                    ds = dgrd.DataSource
                    Tbl = ds.Tables(dgrd.DataMember.ToString)
                Catch ex As Exception
                    Try
                        d1 = dgrd.DataSource
                        Tbl = d1.Table
                    Catch ex2 As Exception
                        d2 = dgrd.DataSource
                        Tbl = d2.DataSet.Tables(dgrd.DataMember.ToString)
                    End Try
                End Try
                condition.BackColor = .BackColor
                condition.ForeColor = .ForeColor
                condition.Enabled = True
                condition.Width = .Width
                condition.Height = .Height
                condition.Visible = True
                ' Pairs are read from index 0 until the first empty ChildFields entry; each pair
                ' adds "child = value and ", and the empty entry cuts off the last five
                ' characters, the trailing " and ".
                For ttt = 0 To 255
                    If Not .ChildFields(ttt) = "" Then
                        condition.Text = .ChildFields(ttt) & " = "
                        ' The category of the master value's runtime type decides quoting: text
                        ' categories are quoted with embedded quotes doubled, dates are quoted,
                        ' numbers and booleans are left bare, and a DBNull value, category 4,
                        ' writes the word Null.
                        resp = ColumnDataType(Mid(Tbl.Rows(dgrd.CurrentRowIndex).Item(.MasterFields(ttt)).GetType.ToString, 8))
                        If resp < 2 Then
                            condition.Text = condition.Text & "'" & Replace(Tbl.Rows(dgrd.CurrentRowIndex).Item(.MasterFields(ttt)), "'", "''") & "'"
                        ElseIf resp = 2 Then
                            condition.Text = condition.Text + ("'" + Tbl.Rows(dgrd.CurrentRowIndex).Item(.MasterFields(ttt)) + "'")
                        ElseIf resp = 3 Then
                            condition.Text = condition.Text & Tbl.Rows(dgrd.CurrentRowIndex).Item(.MasterFields(ttt))
                        ElseIf resp = 4 Then
                            condition.Text = condition.Text & "Null"
                        ElseIf resp = 5 Then
                            condition.Text = condition.Text & Tbl.Rows(dgrd.CurrentRowIndex).Item(.MasterFields(ttt))
                        ElseIf resp > 5 Then
                            condition.Text = condition.Text & Tbl.Rows(dgrd.CurrentRowIndex).Item(.MasterFields(ttt))
                        End If
                        ' whereText starts as a default structure whose Text is Nothing, which the
                        ' & operator treats as an empty string, so the first pair starts the
                        ' filter.
                        whereText.Text = whereText.Text & condition.Text & " and "
                    Else
                        whereText.Text = Mid(whereText.Text, 1, Len(whereText.Text) - 5)
                        Exit For
                    End If
                Next
                ' The matching rows come from ntlb, the full list, so earlier filtering does not
                ' narrow later filters.
                RowsC = ntlb.Select(whereText.Text)

                ' Clearing utlb empties the combo's list before the matching rows are copied in by
                ' column index.
                utlb.Clear()
                For ttt = 0 To RowsC.Length - 1
                    rwp = utlb.NewRow
                    For intj = 0 To utlb.Columns.Count - 1
                        If IsDBNull(RowsC(ttt)(intj)) Then
                            rwp(intj) = System.DBNull.Value
                        Else
                            rwp(intj) = RowsC(ttt)(intj)
                        End If
                    Next
                    utlb.Rows.Add(rwp)
                Next
                utlb.AcceptChanges()
                .DataSource = utlb

                ' The same filter wrapped in NOT selects the complementary rows, which
                ' ReturnTableValues later appends after the matching ones.
                RowsC2 = ntlb.Select("NOT (" & whereText.Text & ")")
                usltlb.Clear()
                For ttt = 0 To RowsC2.Length - 1
                    rwp = usltlb.NewRow
                    For intj = 0 To usltlb.Columns.Count - 1
                        If IsDBNull(RowsC2(ttt)(intj)) Then
                            rwp(intj) = System.DBNull.Value
                        Else
                            rwp(intj) = RowsC2(ttt)(intj)
                        End If
                    Next
                    usltlb.Rows.Add(rwp)
                Next
                usltlb.AcceptChanges()
            Catch ex As Exception
                ' A failure because the grid has no row at its current index leaves the combo with
                ' an empty list and puts a full copy of ntlb into usltlb; other failures leave the
                ' tables as they were.
                If InStr(ex.Message, "ere is no row") > 0 Then
                    utlb.Clear()
                    utlb.AcceptChanges()
                    .DataSource = utlb
                    usltlb.Clear()
                    usltlb = ntlb.Copy
                    usltlb.AcceptChanges()
                End If
            End Try
        End With
        Return result
    End Function

    ''' <summary>
    ''' Finds the display text for Value when child fields are set, filtering ntlb by
    ''' "ValueMember=Value" plus one " and child = master" term per pair read from row vlppatm of
    ''' the grid's table, for example "CityId=7 and CountryId = 3".
    ''' </summary>
    Private Function ChildDisplayText(ByVal Value As String, ByVal vlppatm As Integer, Optional pj1 As Brush = Nothing,
                                      Optional pj2 As Brush = Nothing, Optional parent As Boolean = True) As TextInfo
        Dim result As TextInfo
        Dim dgrd As DataGrid
        Dim Tbl As DataTable
        Dim ttt As Integer
        Dim RowsC() As DataRow
        Dim whereText As TextInfo
        Dim condition As TextInfo
        Dim ds As DataSet
        Dim d1 As DataView
        Dim d2 As DataViewManager
        Dim resp As Integer

        ' Starts as Value, so any failure below, including no matching row, returns the stored
        ' value unchanged.
        result = New TextInfo(Value)
        result.BackColor = combo.BackColor
        result.ForeColor = combo.ForeColor
        result.Enabled = True
        result.Width = combo.Width
        result.Height = combo.Height
        result.Visible = True

        With combo
            Try
                dgrd = .Parent
                Try
                    ds = dgrd.DataSource
                    Tbl = ds.Tables(dgrd.DataMember.ToString)
                Catch ex As Exception
                    Try
                        d1 = dgrd.DataSource
                        Tbl = d1.Table
                    Catch ex2 As Exception
                        d2 = dgrd.DataSource
                        Tbl = d2.DataSet.Tables(dgrd.DataMember.ToString)
                    End Try
                End Try
                ' Value is inserted without quotes, so it must already be valid in a DataTable
                ' expression for the value column's type.
                whereText = New TextInfo(ValueMember.Text & "=" & Value)
                condition.BackColor = .BackColor
                condition.ForeColor = .ForeColor
                condition.Enabled = True
                condition.Width = .Width
                condition.Height = .Height
                condition.Visible = True

                For ttt = 0 To 255
                    If Not .ChildFields(ttt) = "" Then
                        condition.Text = " and " & .ChildFields(ttt) & " = "
                        resp = ColumnDataType(Mid(Tbl.Rows(vlppatm).Item(.MasterFields(ttt)).GetType.ToString, 8))
                        If resp < 2 Then
                            condition.Text = condition.Text & "'" & Replace(Tbl.Rows(vlppatm).Item(.MasterFields(ttt)), "'", "''") & "'"
                        ElseIf resp = 2 Then
                            condition.Text = condition.Text + ("'" + Tbl.Rows(vlppatm).Item(.MasterFields(ttt)) + "'")
                        ElseIf resp = 3 Then
                            condition.Text = condition.Text & Tbl.Rows(vlppatm).Item(.MasterFields(ttt))
                        ElseIf resp = 4 Then
                            condition.Text = condition.Text & "Null"
                        ElseIf resp = 5 Then
                            condition.Text = condition.Text & Tbl.Rows(vlppatm).Item(.MasterFields(ttt))
                        ElseIf resp > 5 Then
                            condition.Text = condition.Text & Tbl.Rows(vlppatm).Item(.MasterFields(ttt))
                        End If
                        whereText.Text = whereText.Text & condition.Text
                    Else
                        ' With parent False the loop continues past empty entries instead of
                        ' stopping at the first one.
                        If parent Then
                            Exit For
                        End If
                    End If
                Next
                RowsC = ntlb.Select(whereText.Text)
                ' Uses the first matching row; in ShowValueMember_and_DisplayMember mode the value
                ' and " - " are put in front, giving "7 - Paris".
                result.Text = IIf(ColumnDisplayMode = DisplayModes.ShowValueMember_and_DisplayMember, Value & " - ", "") + RowsC(0)(DisplayMember.Text).ToString
            Catch ex As Exception
            End Try
        End With
        Return result
    End Function

    Private Function DataSetDisplayText(ByVal Value As String, ByVal vlppatm As Integer, Optional pj1 As Brush = Nothing,
                                        Optional pj2 As Brush = Nothing, Optional parent As Boolean = True) As TextInfo
        Dim result As TextInfo
        Dim dgrd As DataGrid
        Dim ds As DataSet
        Dim Tbl As DataTable
        Dim ttt As Integer
        Dim RowsC() As DataRow
        Dim whereText As TextInfo
        Dim condition As TextInfo
        Dim resp As Integer

        result = New TextInfo(Value)
        result.BackColor = combo.BackColor
        result.ForeColor = combo.ForeColor
        result.Enabled = True
        result.Width = combo.Width
        result.Height = combo.Height
        result.Visible = True

        With combo
            Try
                dgrd = combo.Parent
                ds = dgrd.DataSource
                Tbl = ds.Tables(0)
                whereText = New TextInfo(DisplayMember.Text & "=" & Value)
                condition.BackColor = .BackColor
                condition.ForeColor = .ForeColor
                condition.Enabled = True
                condition.Width = .Width
                condition.Height = .Height
                condition.Visible = True

                For ttt = 0 To 255
                    If Not .ChildFields(ttt) = "" Then
                        condition.Text = " and " & .ChildFields(ttt) & " = "
                        resp = ColumnDataType(Mid(Tbl.Rows(vlppatm).Item(.MasterFields(ttt)).GetType.ToString, 8))
                        If resp < 2 Then
                            condition.Text = condition.Text + Tbl.Rows(vlppatm).Item(.MasterFields(ttt))
                        ElseIf resp = 2 Then
                            condition.Text = condition.Text + Tbl.Rows(vlppatm).Item(.MasterFields(ttt))
                        ElseIf resp = 3 Then
                            condition.Text = condition.Text & Tbl.Rows(vlppatm).Item(.MasterFields(ttt))
                        ElseIf resp = 4 Then
                            condition.Text = condition.Text & "Null"
                        ElseIf resp = 5 Then
                            condition.Text = condition.Text & Tbl.Rows(vlppatm).Item(.MasterFields(ttt))
                        ElseIf resp > 5 Then
                            condition.Text = condition.Text & Tbl.Rows(vlppatm).Item(.MasterFields(ttt))
                        End If
                        whereText.Text = whereText.Text & condition.Text
                    Else
                        If parent Then
                            Exit For
                        End If
                    End If
                Next
                RowsC = ntlb.Select(whereText.Text)
                result.Text = IIf(ColumnDisplayMode = DisplayModes.ShowValueMember_and_DisplayMember, Value & " - ", "") + RowsC(0)(DisplayMember.Text).ToString
            Catch ex As Exception
            End Try
        End With
        Return result
    End Function
#End Region

#Region "Sizing"
    ''' <summary>
    ''' The combo's preferred height plus the one-pixel vertical margin.
    ''' </summary>
    Protected Overrides Function GetMinimumHeight() As Integer
        Return combo.PreferredHeight + MGWIDTH
    End Function

    ''' <summary>
    ''' Counts lines as CRLF occurrences plus one, searching from index 1: "a" &amp; vbCrLf &amp;
    ''' "b" finds one break and gives two lines, so the height is twice the grid font height plus 1.
    ''' </summary>
    Protected Overrides Function GetPreferredHeight(g As Graphics, Value As Object) As Integer
        Dim NewLineIndex As Integer = 0
        Dim NewLines As Integer = 0
        Dim info As TextInfo
        info = New TextInfo(ReturnValue(Value))
        info.BackColor = combo.BackColor
        info.ForeColor = combo.ForeColor
        info.Enabled = True
        info.Width = combo.Width
        info.Height = combo.Height
        info.Visible = True
        While NewLineIndex <> -1
            NewLineIndex = info.Text.IndexOf(vbCrLf, NewLineIndex + 1)
            NewLines += 1
        End While
        Return DataGridTableStyle.DataGrid.Font.Height * NewLines + MGWIDTH
    End Function

    ''' <summary>
    ''' Measures the cell's value text rather than its display text, then adds 2 pixels on each side
    ''' and the grid line width: a 50x13 text with solid lines gives 55x14.
    ''' </summary>
    Protected Overrides Function GetPreferredSize(g As Graphics, Value As Object) As Size
        Dim Extents As Size = Size.Ceiling(g.MeasureString(ReturnValue(Value), DataGridTableStyle.DataGrid.Font))
        Extents.Width += MGHEIGHT * 2 + DataGridTableGridLineWidth
        Extents.Height += MGWIDTH
        Return Extents
    End Function
#End Region

#Region "Paint"
    ''' <summary>
    ''' Forwards to the full overload with left-to-right text.
    ''' </summary>
    Protected Overrides Sub Paint(g As Graphics, Bounds As Rectangle, Source As CurrencyManager, RowNum As Integer)
        Paint(g, Bounds, Source, RowNum, False)
    End Sub

    ''' <summary>
    ''' Converts the stored value to text, looks up its display text unless the members are equal or
    ''' the mode is ShowValueMember, and draws it with the selection colors or the column's
    ''' background colors.
    ''' </summary>
    Protected Overrides Sub Paint(g As Graphics, Bounds As Rectangle, Source As CurrencyManager, RowNum As Integer, AlignToRight As Boolean)
        Dim dg As DataGrid
        Dim Text As String = Nothing
        Dim row As DataRow
        Dim BackBrush As Brush
        Dim ForeBrush As Brush
        Dim isOdd As Boolean
        ' A FormatException leaves Text as Nothing, which is then drawn as an empty cell.
        Try
            Text = ReturnValue(GetColumnValueAtRow(Source, RowNum))
        Catch ex As FormatException
        End Try
        dg = combo.Parent
        Try
            If Not DisplayMember.Text = ValueMember.Text And Not ColumnDisplayMode = DisplayModes.ShowValueMember Then
                ' With child fields the lookup also matches the master row being painted;
                ' otherwise utlb is scanned linearly, comparing each value's ToString with the
                ' cell text.
                If Not combo.ChildFields(0) = "" Then
                    Text = ChildDisplayText(Text, RowNum, Nothing, Nothing, True).Text
                Else
                    For Each row In utlb.Rows
                        If row(ValueMember.Text).ToString = Text Then
                            Text = IIf(ColumnDisplayMode = DisplayModes.ShowValueMember_and_DisplayMember, Text & " - ", "") + row(DisplayMember.Text).ToString
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
        End Try
        ' Selection colors are used only when the row is both the current position and selected in
        ' the grid.
        If Source.Position = RowNum And dg.IsSelected(RowNum) Then
            BackBrush = New SolidBrush(DataGridTableStyle.SelectionBackColor)
            ForeBrush = New SolidBrush(DataGridTableStyle.SelectionForeColor)
            DrawCellText(g, Bounds, Text, BackBrush, ForeBrush, AlignToRight)
        Else
            isOdd = False
            Try
                ' RowNum / 2 is floating-point division and CInt rounds halves to even, so 3 gives
                ' 1.5 - 2, nonzero and odd, while 4 gives 2 - 2, zero and even.
                isOdd = Not RowNum / 2 - CInt(RowNum / 2) = 0
            Catch ex As Exception
            End Try
            ' ColorInfo is called on each paint to read the BackColor and ForeColor properties;
            ' Empty selects the table style's alternating background and normal foreground.
            BackBrush = New SolidBrush(IIf(ColorInfo(SystemInformation.UserName).BackColor.Equals(Color.Empty),
                                           IIf(isOdd, DataGridTableStyle.AlternatingBackColor, DataGridTableStyle.BackColor),
                                           ColorInfo(SystemInformation.UserName).BackColor))
            ForeBrush = New SolidBrush(IIf(ColorInfo(SystemInformation.UserName).ForeColor.Equals(Color.Empty),
                                           DataGridTableStyle.ForeColor,
                                           ColorInfo(SystemInformation.UserName).ForeColor))
            DrawCellText(g, Bounds, Text, BackBrush, ForeBrush, AlignToRight)
        End If
        ' Both brushes are created on each paint and released here after drawing.
        BackBrush.Dispose()
        ForeBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Does the same value-to-display lookup as Paint but draws with brushes supplied by the
    ''' caller; the child filter is built inline from table 0 of a DataSet source at RowNum, and the
    ''' cell value is used without NullText mapping.
    ''' </summary>
    Protected Sub PaintText(g As Graphics, Bounds As Rectangle, Source As CurrencyManager, RowNum As Integer,
                            BackBrush As Brush, ForeBrush As Brush, AlignToRight As Boolean)
        Dim Text As String = Nothing
        Dim dgrd As DataGrid
        Dim ds As DataSet
        Dim Tbl As DataTable
        Dim ttt As Integer
        Dim RowsC() As DataRow
        Dim whereText As TextInfo
        Dim condition As String
        Dim row As DataRow
        Dim resp As Integer
        Try
            Text = GetColumnValueAtRow(Source, RowNum)
        Catch ex As FormatException
        End Try
        Try
            ' Same skip rule as Paint: equal members or ShowValueMember mode leave the raw value
            ' as the cell text.
            If Not DisplayMember.Text = ValueMember.Text And Not ColumnDisplayMode = DisplayModes.ShowValueMember Then
                If Not combo.ChildFields(0) = "" Then
                    With combo
                        Try
                            dgrd = .Parent
                            ds = dgrd.DataSource
                            Tbl = ds.Tables(0)
                            whereText = New TextInfo(ValueMember.Text & "=" & Text)
                            For ttt = 0 To 255
                                If Not .ChildFields(ttt) = "" Then
                                    condition = " and " & .ChildFields(ttt) & " = "
                                    resp = ColumnDataType(Mid(Tbl.Rows(RowNum).Item(.MasterFields(ttt)).GetType.ToString, 8))
                                    If resp < 2 Then
                                        ' Unlike FilterChildRows, master values are appended
                                        ' without quotes for every category, so text values must
                                        ' already be valid expression literals.
                                        condition = condition + Tbl.Rows(RowNum).Item(.MasterFields(ttt))
                                    ElseIf resp = 2 Then
                                        condition = condition + Tbl.Rows(RowNum).Item(.MasterFields(ttt))
                                    ElseIf resp = 3 Then
                                        condition &= Tbl.Rows(RowNum).Item(.MasterFields(ttt))
                                    ElseIf resp = 4 Then
                                        condition &= "Null"
                                    ElseIf resp = 5 Then
                                        condition &= Tbl.Rows(RowNum).Item(.MasterFields(ttt))
                                    ElseIf resp > 5 Then
                                        condition &= Tbl.Rows(RowNum).Item(.MasterFields(ttt))
                                    End If
                                    whereText.Text = whereText.Text & condition
                                Else
                                    Exit For
                                End If
                            Next
                            RowsC = ntlb.Select(whereText.Text)
                            ' Any failure, including no match, leaves the cell value as the text,
                            ' since the Catch does nothing.
                            Text = IIf(ColumnDisplayMode = DisplayModes.ShowValueMember_and_DisplayMember, Text & " - ", "") + RowsC(0)(DisplayMember.Text).ToString
                        Catch ex As Exception
                        End Try
                    End With
                Else
                    For Each row In utlb.Rows
                        If row(ValueMember.Text).ToString = Text Then
                            Text = IIf(ColumnDisplayMode = DisplayModes.ShowValueMember_and_DisplayMember, Text & " - ", "") + row(DisplayMember.Text).ToString
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
        End Try
        DrawCellText(g, Bounds, Text, BackBrush, ForeBrush, AlignToRight)
    End Sub
#End Region

    ''' <summary>
    ''' Moves the combo from its previous grid's Controls to the new grid's Controls; the button is
    ''' not added here because Edit parents it to the combo's parent.
    ''' </summary>
    Protected Overrides Sub SetDataGridInColumn(Value As DataGrid)
        MyBase.SetDataGridInColumn(Value)
        If combo.Parent IsNot Value AndAlso combo.Parent IsNot Nothing Then
            combo.Parent.Controls.Remove(combo)
        End If
        If Value IsNot Nothing Then
            Value.Controls.Add(combo)
        End If
    End Sub

    ''' <summary>
    ''' Shows the cell's value text in the combo, replaced by the typed text when the edit began
    ''' from a keystroke; a FormatException keeps the previous text.
    ''' </summary>
    Protected Overrides Sub UpdateUI(Source As CurrencyManager, RowNum As Integer, InstantText As String)
        Try
            combo.Text = ReturnValue(GetColumnValueAtRow(Source, RowNum))
        Catch ex As FormatException
        End Try
        If InstantText IsNot Nothing Then
            combo.Text = InstantText
        End If
    End Sub

    ''' <summary>
    ''' GetPreferredSize adds one pixel for solid grid lines and none for other styles.
    ''' </summary>
    Private ReadOnly Property DataGridTableGridLineWidth() As Integer
        Get
            If DataGridTableStyle.GridLineStyle = DataGridLineStyle.Solid Then
                Return 1
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Clearing the flag makes a later Commit a no-op, and Invalidate repaints the column so the
    ''' cell shows its committed value.
    ''' </summary>
    Private Sub EndEditing()
        IsEditing = False
        Invalidate()
    End Sub

    ''' <summary>
    ''' DBNull becomes NullText, Nothing becomes the empty string, and any other value its ToString,
    ''' so Edit, Paint and UpdateUI share one text form.
    ''' </summary>
    Private Function ReturnValue(Value As Object) As String
        If Value Is DBNull.Value Then
            Return NullText
        ElseIf Not Value Is Nothing Then
            Return Value.ToString
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Hides the editor and button without changing the cell or IsEditing.
    ''' </summary>
    Private Sub SetNotInEdit()
        combo.Visible = False
        BTN.Visible = False
    End Sub

    ''' <summary>
    ''' Writes back the value captured in Edit, turning NullText into DBNull first.
    ''' </summary>
    Private Sub SetColumnValue(Source As CurrencyManager, RowNum As Integer)
        If NullText.Equals(CurrentValue) Then
            CurrentValue = Convert.DBNull
        End If
        SetColumnValueAtRow(Source, RowNum, CurrentValue)
    End Sub

    ''' <summary>
    ''' Draws with the table style's normal colors for callers that pass no brushes.
    ''' </summary>
    Private Sub DrawCellText(g As Graphics, Bounds As Rectangle, CellText As String, AlignToRight As Boolean)
        Dim BackBrush As Brush = New SolidBrush(DataGridTableStyle.BackColor)
        Dim ForeBrush As Brush = New SolidBrush(DataGridTableStyle.ForeColor)
        DrawCellText(g, Bounds, CellText, BackBrush, ForeBrush, AlignToRight)
    End Sub

    ''' <summary>
    ''' Fills the whole cell with Brush1, then draws the text with Brush2 one pixel lower and one
    ''' pixel shorter, aligned by the column's Alignment, right to left when AlignToRight is set,
    ''' and without clipping.
    ''' </summary>
    Private Sub DrawCellText(g As Graphics, Bounds As Rectangle, CellText As String, Brush1 As Brush, Brush2 As Brush, AlignToRight As Boolean)
        Dim r As Rectangle = Bounds
        Dim rf As RectangleF = r
        Dim s As StringFormat
        s = New StringFormat
        If AlignToRight Then
            s.FormatFlags = StringFormatFlags.DirectionRightToLeft
        End If
        Select Case Alignment
            Case HorizontalAlignment.Left
                s.Alignment = StringAlignment.Near
            Case HorizontalAlignment.Center
                s.Alignment = StringAlignment.Center
            Case HorizontalAlignment.Right
                s.Alignment = StringAlignment.Far
        End Select
        s.FormatFlags = s.FormatFlags Or StringFormatFlags.NoClip
        g.FillRectangle(Brush1, r)
        r.Offset(0, MGWIDTH)
        r.Height -= MGWIDTH
        rf = r
        g.DrawString(CellText, DataGridTableStyle.DataGrid.Font, Brush2, rf, s)
        s.Dispose()
    End Sub

    ''' <summary>
    ''' Turns a one-character-per-byte string back into bytes with Encoding.Default and decodes them
    ''' as an image; the string must round-trip to its original bytes under that encoding for
    ''' Image.FromStream to recognize it, and each call returns a new Image.
    ''' </summary>
    Private Shared Function ReadImage(imgData As String) As Image
        Dim enc As System.Text.Encoding = System.Text.Encoding.Default
        Dim dataArray(imgData.Length - 1) As Byte

        dataArray = enc.GetBytes(imgData.ToCharArray)
        Dim img As Image = Image.FromStream(New MemoryStream(dataArray))
        ReadImage = img
    End Function

    ''' <summary>
    ''' Maps a type name, compared in upper case, to a category: 0 long text, 1 text, 2 date, 3
    ''' number, 4 null or unknown, 5 boolean, 6 byte or binary, 7 GUID, 8 time or timestamp; callers
    ''' pass .NET names without "System.", so String gives 1, DateTime 2, Int32 3 and DBNull falls
    ''' to the default 4.
    ''' </summary>
    Public Shared Function ColumnDataType(ByVal ColType As String) As Integer
        Dim tt As Integer = 4
        Select Case UCase(ColType)
            Case "WLONGVARCHAR"
                tt = 0
            Case "LONGVARCHAR"
                tt = 0
            Case "ADLONGVARCHAR"
                tt = 0
            Case "ADLONGVARWCHAR"
                tt = 0
            Case "STRING"
                tt = 1
            Case "CHAR"
                tt = 1
            Case "WVARCHAR"
                tt = 1
            Case "WSTR"
                tt = 1
            Case "STR"
                tt = 1
            Case "BSTR"
                tt = 1
            Case "ADBSTR"
                tt = 1
            Case "ADCHAPTER"
                tt = 1
            Case "ADCHAR"
                tt = 1
            Case "ADVARWCHAR"
                tt = 1
            Case "ADWCHAR"
                tt = 1
            Case "ADVARCHAR"
                tt = 1
            Case "DATETIME"
                tt = 2
            Case "DATE"
                tt = 2
            Case "DBDATE"
                tt = 2
            Case "ADDATE"
                tt = 2
            Case "ADDBDATE"
                tt = 2
            ' CY gets 9, which the callers handle in their "greater than 5" branches.
            Case "CY"
                tt = 9
            Case "I2"
                tt = 3
            Case "I4"
                tt = 3
            Case "I8"
                tt = 3
            Case "NUMERIC"
                tt = 3
            Case "R4"
                tt = 3
            Case "R8"
                tt = 3
            Case "DOUBLE"
                tt = 3
            Case "SINGLE"
                tt = 3
            Case "UI2"
                tt = 3
            Case "INT16"
                tt = 3
            Case "INT32"
                tt = 3
            Case "INT64"
                tt = 3
            Case "UI4"
                tt = 3
            Case "UI8"
                tt = 3
            Case "DECIMAL"
                tt = 3
            Case "ADBIGINT"
                tt = 3
            Case "ADCURRENCY"
                tt = 3
            Case "ADDECIMAL"
                tt = 3
            Case "ADDOUBLE"
                tt = 3
            Case "ADINTEGER"
                tt = 3
            Case "ADVARNUMERIC"
                tt = 3
            Case "ADSINGLE"
                tt = 3
            Case "ADSMALLINT"
                tt = 3
            Case "ADNUMERIC"
                tt = 3
            Case "ADUNSIGNEDBIGINT"
                tt = 3
            Case "ADUNSIGNEDINT"
                tt = 3
            Case "ADUNSIGNEDSMALLINT"
                tt = 3
            Case "ADUNSIGNEDTINYINT"
                tt = 3
            Case "ADTINYINT"
                tt = 3
            Case "EMPTY"
                tt = 4
            Case "ERROR"
                tt = 4
            Case "HCHAPTER"
                tt = 4
            Case "IDISPATCH"
                tt = 4
            Case "IUNKNOWN"
                tt = 4
            Case "NULL"
                tt = 4
            Case "PROPVARIANT"
                tt = 4
            Case "UDT"
                tt = 4
            Case "VARIANT"
                tt = 4
            Case "VARNUMERIC"
                tt = 4
            Case "ADARRAY"
                tt = 4
            Case "ADEMPTY"
                tt = 4
            Case "ADIUNKNOWN"
                tt = 4
            Case "ADIDISPATCH"
                tt = 4
            Case "ADPROPVARIANT"
                tt = 4
            Case "ADUSERDEFINED"
                tt = 4
            Case "ADVARIANT"
                tt = 4
            Case "BOOLEAN"
                tt = 5
            Case "BOOL"
                tt = 5
            Case "ADBOOLEAN"
                tt = 5
            Case "BYTE"
                tt = 6
            Case "BYTES"
                tt = 6
            Case "I1"
                tt = 6
            Case "UI1"
                tt = 6
            Case "ADBINARY"
                tt = 6
            Case "ADLONGVARBINARY"
                tt = 6
            Case "ADVARBINARY"
                tt = 6
            Case "GUID"
                tt = 7
            Case "ADERROR"
                tt = 7
            Case "ADGUID"
                tt = 7
            Case "DBTIME"
                tt = 8
            Case "DBTIMESTAMP"
                tt = 8
            Case "FILETIME"
                tt = 8
            Case "ADDBTIME"
                tt = 8
            Case "ADDBTIMESTAMP"
                tt = 8
            Case "ADFILETIME"
                tt = 8
            Case Else
                tt = 4
        End Select
        ColumnDataType = tt
    End Function

    '*************************************************************************************************
    '*********************************    Nested Types   *********************************************
    '*************************************************************************************************
    Private Structure NumberInfo
        ''' <summary>
        ''' Returned by ColorInfo; Paint reads only its BackColor and ForeColor members.
        ''' </summary>
        Dim Text As Integer
        Dim BackColor As Color
        Dim ForeColor As Color
        Dim Enabled As Boolean
        Dim Width As Integer
        Dim Height As Integer
        Dim Visible As Boolean
        Public Sub New(String1 As Integer)
            Text = String1
        End Sub
    End Structure

    Private Structure TextInfo
        ''' <summary>
        ''' A value type, so locals declared without New start with Text as Nothing, and assigning a
        ''' TextInfo copies all its members; fields such as PreviousText are changed in place
        ''' through their Text member.
        ''' </summary>
        Dim Text As String
        Dim BackColor As Color
        Dim ForeColor As Color
        Dim Enabled As Boolean
        Dim Width As Integer
        Dim Height As Integer
        Dim Visible As Boolean
        Public Sub New(String1 As String)
            Text = String1
        End Sub
    End Structure

    Private Structure TableInfo
        Dim Text As DataTable
        Dim BackColor As Color
        Dim ForeColor As Color
        Dim Enabled As Boolean
        Dim Width As Integer
        Dim Height As Integer
        Dim Visible As Boolean
        Public Sub New(String1 As String)
        End Sub
    End Structure

    Private Structure DoubleInfo
        Dim Text As Double
        Dim BackColor As Color
        Dim ForeColor As Color
        Dim Enabled As Boolean
        Dim Width As Integer
        Dim Height As Integer
        Dim Visible As Boolean
        Public Sub New(String1 As Double)
            Text = String1
        End Sub
    End Structure

    ''' <summary>
    ''' Picture-box button beside the combo that swaps between the normal, hover and pressed images;
    ''' the public Clicked flag, set by BTN_Click, blocks the swaps while the dictionary call runs.
    ''' </summary>
    Public Class DataGridBtn
        Inherits PictureBox

        Public Clicked As Boolean = False

        ''' <summary>
        ''' Restores the normal image on focus loss or mouse leave and disposes the image it
        ''' replaces, since ReadImage creates a new one each time.
        ''' </summary>
        Private Sub DataGridBtn_Leave(sender As Object, e As EventArgs) Handles MyBase.LostFocus, MyBase.MouseLeave
            If Not Clicked Then
                Dim shown As Image = Image
                Image = ReadImage(ButtonGif.Text)
                If shown IsNot Nothing Then shown.Dispose()
            End If
        End Sub

        ''' <summary>
        ''' Shows the hover image on focus, hover or mouse enter, disposing the replaced image in
        ''' the same way.
        ''' </summary>
        Private Sub DataGridBtn_Hover(sender As Object, e As EventArgs) Handles MyBase.GotFocus, MyBase.MouseHover, MyBase.MouseEnter
            If Not Clicked Then
                Dim shown As Image = Image
                Image = ReadImage(ButtonHoverGif.Text)
                If shown IsNot Nothing Then shown.Dispose()
            End If
        End Sub
    End Class

    Private Structure RegistryInfo
        Dim Text As Microsoft.Win32.RegistryKey
        Dim BackColor As Color
        Dim ForeColor As Color
        Dim Enabled As Boolean
        Dim Width As Integer
        Dim Height As Integer
        Dim Visible As Boolean
    End Structure

    Private Structure CellInfo
        Dim Text As XPButton.Pilot
        Dim BackColor As Color
        Dim ForeColor As Color
        Dim Enabled As Boolean
        Dim Width As Integer
        Dim Height As Integer
        Dim Visible As Boolean
    End Structure

End Class
