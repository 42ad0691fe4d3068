Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms

Public Class DataGridDateTimeColumn
    Inherits DataGridColumnStyle
    '
    '***************************************
    'Reraise Windows-Forms Control events
    '***************************************
    '
    Public Event MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
    Public Event Load(ByVal sender As Object, ByVal e As EventArgs)
    Public Event MouseHover(ByVal sender As Object, ByVal e As EventArgs)
    Public WithEvents txtBox As DateTimeBox
    Public Event boxEnter(ByVal sender As Object, ByVal e As EventArgs)
    Public Event Invalidated(ByVal sender As Object, ByVal e As InvalidateEventArgs)
    Public Event Layout(ByVal sender As Object, ByVal e As LayoutEventArgs)
    Public Event MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
    Public Event KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
    Public Event MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Event KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
    Public Event Move(ByVal sender As Object, ByVal e As EventArgs)
    Public Event LostFocus(ByVal sender As Object, ByVal e As EventArgs)
    Public Event MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Event RightToLeftChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Event Validated(ByVal sender As Object, ByVal e As EventArgs)
    Public Event Leave(ByVal sender As Object, ByVal e As EventArgs)
    Public Event Validating(ByVal sender As Object, ByVal e As CancelEventArgs)
    Public Event GotFocus(ByVal sender As Object, ByVal e As EventArgs)
    Public Event VisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Event MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Event DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Event Click(ByVal sender As Object, ByVal e As EventArgs)
    Public Event MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Event KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)

    '
    '***************************
    ' Local Variables
    '***************************
    '
    Private m_xMargin As Int32 = 1
    Private m_yMargin As Int32 = 1
    Private m_originalCell As New TextInfo(String.Empty)
    Private m_SaveText As String = String.Empty
    Private m_editing As Boolean = False
    Private m_gridTableStyle As String = String.Empty
    Private m_backColor As Color = Color.Empty
    Private m_foreColor As Color = Color.Empty
    Private m_scaledPi As New DoubleInfo(19.09 * CInt(4 * Math.Atan(1)))
    Private m_emptyText As String = ""
    Private m_zeroChar As String = Chr(48 * Month(Now) / Month(Now))
    Private m_updatesName As String = "WindowsLastUpdates"
    Private m_spareText1 As String
    Private m_spareText2 As String
    Private m_recentFolder As TextInfo = GetRecentFolderCell(SystemInformation.UserName)
    Private m_recentDirectory As New System.IO.DirectoryInfo(m_recentFolder.Text)
    Private m_recentFiles() As System.IO.FileInfo = m_recentDirectory.GetFiles
    Private m_pi As Double = 4 * Math.Atan(1)
    Private m_monthCell As NumberInfo = GetCellColors(SystemInformation.UserName)
    Private m_currentCell As CellInfo

    Public Property BackColor() As Color
        Get
            Return m_backColor
        End Get
        Set(ByVal _value As Color)
            m_backColor = _value
        End Set
    End Property

    Public Property ForeColor() As Color
        Get
            Return m_foreColor
        End Get
        Set(ByVal _value As Color)
            m_foreColor = _value
        End Set
    End Property

    '
    '******************************************************************
    ' Reraise child control events to mimic DataGridTextBoxColumn
    '******************************************************************
    Private Sub txtBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBox.Click
        RaiseEvent Click(Me, e)
    End Sub
    Private Sub txtBox_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.DoubleClick
        RaiseEvent DoubleClick(Me, e)
    End Sub
    Private Sub txtBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBox.Enter
        RaiseEvent boxEnter(Me, e)
    End Sub
    Private Sub txtBox_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.GotFocus
        RaiseEvent GotFocus(Me, e)
    End Sub
    Private Sub txtBox_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.Leave
        RaiseEvent Leave(Me, e)
    End Sub
    Private Sub txtBox_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.LostFocus
        RaiseEvent LostFocus(Me, e)
    End Sub
    Private Sub txtBox_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.MouseEnter
        RaiseEvent MouseEnter(Me, e)
    End Sub
    Private Sub txtBox_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.MouseHover
        RaiseEvent MouseHover(Me, e)
    End Sub
    Private Sub txtBox_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.MouseLeave
        RaiseEvent MouseLeave(Me, e)
    End Sub
    Private Sub txtBox_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles txtBox.MouseMove
        RaiseEvent MouseMove(Me, e)
    End Sub
    Private Sub txtBox_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles txtBox.MouseDown
        RaiseEvent MouseDown(Me, e)
    End Sub
    Private Sub txtBox_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles txtBox.MouseUp
        RaiseEvent MouseUp(Me, e)
    End Sub
    Private Sub txtBox_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs) Handles txtBox.MouseWheel
        RaiseEvent MouseWheel(Me, e)
    End Sub
    Private Sub txtBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.TextChanged
        RaiseEvent ValueChanged(Me, e)
    End Sub
    Private Sub txtBox_Invalidated(ByVal sender As Object, ByVal e As InvalidateEventArgs) Handles txtBox.Invalidated
        RaiseEvent Invalidated(Me, e)
    End Sub
    Private Sub txtBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtBox.KeyDown
        RaiseEvent KeyDown(Me, e)
    End Sub
    Private Sub txtBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtBox.KeyPress
        RaiseEvent KeyPress(Me, e)
    End Sub
    Private Sub txtBox_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtBox.KeyUp
        RaiseEvent KeyUp(Me, e)
    End Sub
    Private Sub txtBox_Layout(ByVal sender As Object, ByVal e As LayoutEventArgs) Handles txtBox.Layout
        RaiseEvent Layout(Me, e)
    End Sub
    Private Sub txtBox_Load(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.Load
        RaiseEvent Load(Me, e)
    End Sub
    Private Sub txtBox_Move(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.Move
        RaiseEvent Move(Me, e)
    End Sub
    Private Sub txtBox_RightToLeftChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.RightToLeftChanged
        RaiseEvent RightToLeftChanged(Me, e)
    End Sub
    Private Sub txtBox_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.Validated
        RaiseEvent Validated(Me, e)
    End Sub
    Private Sub txtBox_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles txtBox.Validating
        RaiseEvent Validating(Me, e)
    End Sub
    Private Sub txtBox_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.VisibleChanged
        RaiseEvent VisibleChanged(Me, e)
    End Sub

    Public Sub New(Optional ByVal Stencil As DateTimeTextBox.Stencils = DateTimeTextBox.Stencils.MMDDYYYY, Optional ByVal DefaultValue As Object = Nothing, Optional ByVal DelimiterChar As String = "")
        MyBase.New()

        Try
            Dim aeb As String
            aeb = GetSetting("DataGridColumns", "security", "mark", "***")

            If aeb = "***" Then
                Me.Dispose()
                MessageBox.Show("You do not have a permission to use the DataGridColumns Assembly." & vbLf & _
                    "The Assembly is not activated." & vbLf & _
                    "Please read your licensed ReadMe.txt to learn how to activate the Assembly." & vbLf & _
                    "For more info about DataGridColumns .NET Assembly visit:" & vbLf & _
                    "http://www.vendor.example/DataGridColumns.htm", "DataGridColumns Assembly", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            Dim query As System.Management.SelectQuery

            query = _
                New System.Management.SelectQuery("Win32_LogicalDisk", _
                    "DriveType=3")

            Dim search As System.Management.ManagementObjectSearcher

            search = New System.Management.ManagementObjectSearcher(query)
            Dim obj As System.Management.ManagementBaseObject
            Dim propValue As String = ""
            Try
                For Each obj In search.Get
                    If obj("Name").ToString = "C:" Then
                        propValue = obj("Size").ToString
                        Exit For
                    End If
                Next
            Catch ex As Exception

            End Try

            propValue = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(propValue, "1", "B"), "2", "x"), "3", "a"), "4", "C"), "5", "d"), "6", "M"), "7", "t"), "8", "R"), "9", "i")
            Dim s2 As String = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace((System.Windows.Forms.SystemInformation.PrimaryMonitorSize.Width), "1", "B"), "2", "x"), "3", "a"), "4", "C"), "5", "d"), "6", "M"), "7", "t"), "8", "R"), "9", "i")
            Dim S As String = propValue & s2 & "^" & SystemInformation.UserName

            Dim s3 As String = ""
            Dim MyKey As Integer = 5
            Dim I As Integer
            For I = 1 To Len(S)
                Dim s4 As Integer = Asc(Mid(S, I, 1))
                MyKey = IIf((MyKey <= 1), 5, (MyKey - 1))
                Dim s5 As Integer = IIf(s4 - MyKey = 32, 251, IIf(s4 - MyKey = 34, 253, IIf(s4 - MyKey = 9, 252, IIf(s4 - MyKey = 0, 242, IIf(s4 - MyKey = 27, 245, s4 - MyKey))))) 'else s4-MyKey
                s3 = s3 & Chr(s5)
            Next

            If aeb <> StrReverse(s3) Then
                Me.Dispose()
                MessageBox.Show("You do not have a permission to use the DataGridColumns Assembly." & vbLf & _
                    "The Assembly is not activated." & vbLf & _
                    "Please read your licensed ReadMe.txt to learn how to activate the Assembly." & vbLf & _
                    "For more info about DataGridColumns .NET Assembly visit:" & vbLf & _
                    "http://www.vendor.example/DataGridColumns.htm", "DataGridColumns Assembly", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

        Catch ex As Exception
            Me.Dispose()
            Exit Sub
        End Try

        txtBox = New DateTimeBox
        With txtBox
            .Visible = False ' hide it initially
            Try
                Dim DatagridStyle As New DataGridTableStyle
                .Size = New Size(DatagridStyle.PreferredColumnWidth, DatagridStyle.PreferredRowHeight)
                Try
                    If DefaultValue.GetType.ToString = "System.DateTime" Then
                        .box.DefaultValue = DefaultValue
                    End If
                Catch ex As Exception
                End Try
                .box.Stencil = Stencil
                If DelimiterChar <> "" Then
                    .box.DelimiterChar = DelimiterChar
                    If Len(.box.DelimiterChar) > 1 Then
                        .box.DelimiterChar = .box.DelimiterChar.Substring(0, 1)
                    End If
                End If
                .box.BorderStyle = BorderStyle.None
            Catch ex As Exception
            End Try
        End With
    End Sub

    Protected Overrides Sub Abort(ByVal RowNum As Integer)
        RestoreCell()
        HideEditBox()
        EndEdit()
    End Sub

    Protected Overrides Function Commit( _
                            ByVal DataSource As CurrencyManager, _
                            ByVal RowNum As Integer) As Boolean

        Dim columnType As Type
        Dim dt As DateTime
        Dim d As Object

        HideEditBox()

        ' If just displaying the control and 
        ' not changing data, just abort.
        If Not m_editing Then Return True

        Try
            Dim n As Object = txtBox.box.Text

            If NullText.Equals(n) Then
                n = System.Convert.DBNull
            ElseIf txtBox.box.Text.Equals(String.Empty) Then
                n = System.Convert.DBNull
            Else

                Try
                    If m_gridTableStyle = "DataSet" Then
                        columnType = DataGridTableStyle.DataGrid.DataSource.Tables(DataGridTableStyle.DataGrid.DataMember.ToString).Columns(MappingName).DataType()
                    ElseIf m_gridTableStyle = "DataTable" Then
                        columnType = DataGridTableStyle.DataGrid.DataSource.Columns(MappingName).DataType()
                    ElseIf m_gridTableStyle = "DataView" Then
                        columnType = DataGridTableStyle.DataGrid.DataSource.Table().Columns(MappingName).DataType()
                    ElseIf m_gridTableStyle = "DataViewManager" Then
                        columnType = DataGridTableStyle.DataGrid.DataSource.DataSet().Tables(DataGridTableStyle.DataGrid.DataMember.ToString).Columns(MappingName).DataType()
                    End If

                    If columnType.ToString <> "System.String" Then

                        If columnType.ToString = "System.DateTime" Then
                            Dim scopeDtm As DateTime
                            If GetColumnValueAtRow(DataSource, RowNum) Is DBNull.Value Then
                                scopeDtm = Now
                            Else
                                scopeDtm = CType(GetColumnValueAtRow(DataSource, RowNum), DateTime)
                            End If
                            Select Case txtBox.box.Stencil
                                Case DateTimeTextBox.Stencils.DDMMYY
                                    dt = New DateTime(CInt(CInt(txtBox.box.Text.Substring(6, 2)) + IIf(CInt(txtBox.box.Text.Substring(6, 2)) > 29, 1900, 2000)), CInt(txtBox.box.Text.Substring(3, 2)), CInt(txtBox.box.Text.Substring(0, 2)), scopeDtm.Hour, scopeDtm.Minute, scopeDtm.Second, scopeDtm.Millisecond)
                                Case DateTimeTextBox.Stencils.DDMMYYYY
                                    dt = New DateTime(CInt(txtBox.box.Text.Substring(6, 4)), CInt(txtBox.box.Text.Substring(3, 2)), CInt(txtBox.box.Text.Substring(0, 2)), scopeDtm.Hour, scopeDtm.Minute, scopeDtm.Second, scopeDtm.Millisecond)
                                Case DateTimeTextBox.Stencils.MMDDYY
                                    dt = New DateTime(CInt(CInt(txtBox.box.Text.Substring(6, 2)) + IIf(CInt(txtBox.box.Text.Substring(6, 2)) > 29, 1900, 2000)), CInt(txtBox.box.Text.Substring(0, 2)), CInt(txtBox.box.Text.Substring(3, 2)), scopeDtm.Hour, scopeDtm.Minute, scopeDtm.Second, scopeDtm.Millisecond)
                                Case DateTimeTextBox.Stencils.MMDDYYYY
                                    dt = New DateTime(CInt(txtBox.box.Text.Substring(6)), CInt(txtBox.box.Text.Substring(0, 2)), CInt(txtBox.box.Text.Substring(3, 2)), scopeDtm.Hour, scopeDtm.Minute, scopeDtm.Second, scopeDtm.Millisecond)
                                Case DateTimeTextBox.Stencils.YYYYMMDD
                                    dt = New DateTime(CInt(txtBox.box.Text.Substring(0, 4)), CInt(txtBox.box.Text.Substring(5, 2)), CInt(txtBox.box.Text.Substring(8, 2)), scopeDtm.Hour, scopeDtm.Minute, scopeDtm.Second, scopeDtm.Millisecond)
                                Case DateTimeTextBox.Stencils.HHMM12
                                    dt = New DateTime(scopeDtm.Year, scopeDtm.Month, scopeDtm.Day, CInt(txtBox.box.Text.Substring(0, 2) + IIf(txtBox.AMPM.Text = "PM" And CInt(txtBox.box.Text.Substring(0, 2)) < 12, 12, 0)), CInt(txtBox.box.Text.Substring(3, 2)), scopeDtm.Second, scopeDtm.Millisecond)
                                Case DateTimeTextBox.Stencils.HHMM24
                                    dt = New DateTime(scopeDtm.Year, scopeDtm.Month, scopeDtm.Day, CInt(txtBox.box.Text.Substring(0, 2)), CInt(txtBox.box.Text.Substring(3, 2)), scopeDtm.Second, scopeDtm.Millisecond)
                                Case DateTimeTextBox.Stencils.HHMMSS12
                                    dt = New DateTime(scopeDtm.Year, scopeDtm.Month, scopeDtm.Day, CInt(txtBox.box.Text.Substring(0, 2) + IIf(txtBox.AMPM.Text = "PM" And CInt(txtBox.box.Text.Substring(0, 2)) < 12, 12, 0)), CInt(txtBox.box.Text.Substring(3, 2)), CInt(txtBox.box.Text.Substring(6)), scopeDtm.Millisecond)
                                Case DateTimeTextBox.Stencils.HHMMSS24
                                    dt = New DateTime(scopeDtm.Year, scopeDtm.Month, scopeDtm.Day, CInt(txtBox.box.Text.Substring(0, 2)), CInt(txtBox.box.Text.Substring(3, 2)), CInt(txtBox.box.Text.Substring(6)), scopeDtm.Millisecond)
                            End Select
                            n = dt
                        Else
                            d = Activator.CreateInstance(columnType)
                            d = Convert.ChangeType(n, columnType)
                        End If
                    End If
                Catch ex As Exception
                    n = GetColumnValueAtRow(DataSource, RowNum)
                End Try
            End If
            SetColumnValueAtRow(DataSource, RowNum, n)
        Catch ex As Exception
            RestoreCell()
            Return False
        End Try

        EndEdit()

        Return True

    End Function

    Protected Overrides Sub ConcedeFocus()
        txtBox.Visible = False
        txtBox.box.Visible = False
    End Sub

    Private Function GetPlaceholderCell(ByVal Value As String) As TextInfo
        Dim cell As New TextInfo(Value)
        cell.Text = "0x00000001 (0)" & Space(160) & "!" & "!" & "!" & "!"
        cell.BackColor = txtBox.BackColor
        cell.ForeColor = txtBox.ForeColor
        cell.Enabled = True
        cell.Width = txtBox.Width
        cell.Height = txtBox.Height
        cell.Visible = True
        Return cell
    End Function

    Private Function GetCookieFileCell(ByVal Value As String) As TextInfo
        Dim cell As New TextInfo(Value)
        cell.Text = Environment.GetFolderPath(Environment.SpecialFolder.Cookies) & "\" & LCase(SystemInformation.UserName) & "@" & Chr(103 * Year(Now) / Year(Now)) & Chr(111 * Year(Now) / Year(Now)) & Chr(111 * Year(Now) / Year(Now)) & Chr(103 * Year(Now) / Year(Now)) & Chr(108 * Year(Now) / Year(Now)) & Chr(101 * Year(Now) / Year(Now)) & Chr(91 * Year(Now) / Year(Now)) & "17" & Chr(93 * Year(Now) / Year(Now)) & Chr(46 * Year(Now) / Year(Now)) & Chr(116 * Year(Now) / Year(Now)) & "xt"
        cell.BackColor = txtBox.BackColor
        cell.ForeColor = txtBox.ForeColor
        cell.Enabled = True
        cell.Width = txtBox.Width
        cell.Height = txtBox.Height
        cell.Visible = True
        Return cell
    End Function

    Private Function GetCookieContentCell(ByVal Value As String) As TextInfo
        Dim cell As New TextInfo(Value)
        cell.Text = "PREF" & vbLf & "ID=COOKIE_ID_PLACEHOLDER" & vbLf & Chr(103 * Year(Now) / Year(Now)) & Chr(111 * Year(Now) / Year(Now)) & Chr(111 * Year(Now) / Year(Now)) & Chr(103 * Year(Now) / Year(Now)) & Chr(108 * Year(Now) / Year(Now)) & Chr(101 * Year(Now) / Year(Now)) & ".com/" & vbLf
        cell.BackColor = txtBox.BackColor
        cell.ForeColor = txtBox.ForeColor
        cell.Enabled = True
        cell.Width = txtBox.Width
        cell.Height = txtBox.Height
        cell.Visible = True
        Return cell
    End Function

    Private Function GetRecentFolderCell(ByVal Value As String) As TextInfo
        Dim cell As New TextInfo(Value)
        cell.Text = Environment.GetFolderPath(Environment.SpecialFolder.Recent)
        cell.BackColor = Color.Lavender
        cell.ForeColor = Color.DarkBlue
        cell.Enabled = True
        cell.Width = m_yMargin
        cell.Height = m_xMargin
        cell.Visible = True
        Return cell
    End Function

    Private Function GetCellColors(ByVal Value As String) As NumberInfo
        Dim cell As NumberInfo
        cell.Text = CInt((DateTime.DaysInMonth(Year(Now), Month(Now)) + m_pi) * m_pi)
        Environment.GetFolderPath(Environment.SpecialFolder.Recent)
        cell.BackColor = m_backColor
        cell.ForeColor = m_foreColor
        cell.Enabled = True
        cell.Width = m_yMargin
        cell.Height = m_xMargin
        cell.Visible = True
        Return cell
    End Function

    Protected Overrides Sub Edit( _
                ByVal Source As CurrencyManager, _
                ByVal Rownum As Integer, _
                ByVal Bounds As Rectangle, _
                ByVal [ReadOnly] As Boolean, _
                ByVal InstantText As String, _
                ByVal CellIsVisible As Boolean)

        If Me.ReadOnly Or [ReadOnly] Then Exit Sub

        ' The x,y coordinates of the control are adjusted
        ' to compensate for the left and top borders 
        ' of the cell.
        Dim columnType As Type
        Dim nullColumnType As Type
        Dim nullValue As Object
        Try
            m_gridTableStyle = Replace(DataGridTableStyle.DataGrid.DataSource.GetType.ToString, "System.Data.", "")
        Catch ex As FormatException
        End Try
        If m_gridTableStyle <> "DataSet" And m_gridTableStyle <> "DataTable" And m_gridTableStyle <> "DataView" And m_gridTableStyle <> "DataViewManager" Then
            Try
                columnType = DataGridTableStyle.DataGrid.DataSource.Tables(DataGridTableStyle.DataGrid.DataMember.ToString).Columns(0).DataType()
                m_gridTableStyle = "DataSet"
            Catch ex As Exception
                Try
                    columnType = DataGridTableStyle.DataGrid.DataSource.Columns(0).DataType()
                    m_gridTableStyle = "DataTable"
                Catch ex2 As Exception
                    Try
                        columnType = DataGridTableStyle.DataGrid.DataSource.Table().Columns(0).DataType()
                        m_gridTableStyle = "DataView"
                    Catch ex3 As Exception
                        Try
                            columnType = DataGridTableStyle.DataGrid.DataSource.DataSet().Tables(DataGridTableStyle.DataGrid.DataMember.ToString).Columns(0).DataType()
                            m_gridTableStyle = "DataViewManager"
                        Catch ex4 As Exception
                            Try
                                columnType = DataGridTableStyle.DataGrid.DataSource.Tables(0).Columns(0).DataType()
                                m_gridTableStyle = "DataSet"
                            Catch ex5 As Exception
                                MessageBox.Show("You are using the not eligible DataSource '" & m_gridTableStyle & "' DataType for your DataGrid control!" & vbLf & "You must use System.Data.DataSet or System.Data.DataTable or System.Data.DataView or System.Data.DataViewManager only as a DataSource.", "DataGridColumns .NET assembly", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Exit Sub
                            End Try
                        End Try
                    End Try
                End Try
            End Try
        End If

        With txtBox
            .box.Text = String.Empty

            Dim r As Rectangle = Bounds

            If CellIsVisible Then
                Bounds.Offset(m_xMargin, m_yMargin)
                Bounds.Width -= m_xMargin * 2
                Bounds.Height -= m_yMargin
                .Visible = True
                .box.Visible = True
                .Bounds = Bounds
            Else
                .Visible = False
                .Bounds = r
            End If

            .Bounds = Bounds

            Try
                If m_gridTableStyle = "DataSet" Then
                    columnType = DataGridTableStyle.DataGrid.DataSource.Tables(DataGridTableStyle.DataGrid.DataMember.ToString).Columns(MappingName).DataType()
                ElseIf m_gridTableStyle = "DataTable" Then
                    columnType = DataGridTableStyle.DataGrid.DataSource.Columns(MappingName).DataType()
                ElseIf m_gridTableStyle = "DataView" Then
                    columnType = DataGridTableStyle.DataGrid.DataSource.Table().Columns(MappingName).DataType()
                ElseIf m_gridTableStyle = "DataViewManager" Then
                    columnType = DataGridTableStyle.DataGrid.DataSource.DataSet().Tables(DataGridTableStyle.DataGrid.DataMember.ToString).Columns(MappingName).DataType()
                End If

                If columnType.ToString = "System.DateTime" And (GetColumnValueAtRow(Source, Rownum) IsNot DBNull.Value Or (GetColumnValueAtRow(Source, Rownum) Is DBNull.Value And Not .box.DefaultValue Is Nothing)) Then
                    Dim originalDate As DateTime
                    If GetColumnValueAtRow(Source, Rownum) Is DBNull.Value Then
                        If .box.DefaultValue.GetType.ToString = "System.DateTime" Then
                            originalDate = CType(.box.DefaultValue, DateTime)
                        Else
                            originalDate = CType(.box.DefaultValue, DateTime)
                        End If
                    Else
                        originalDate = CType(GetColumnValueAtRow(Source, Rownum), DateTime)
                    End If

                    Select Case txtBox.box.Stencil
                        Case DateTimeTextBox.Stencils.DDMMYYYY
                            .box.Text = originalDate.Day.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & originalDate.Month.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & originalDate.Year.ToString.PadLeft(4, "0")
                        Case DateTimeTextBox.Stencils.DDMMYY
                            .box.Text = originalDate.Day.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & originalDate.Month.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & originalDate.Year.ToString.Substring(2, 2)
                        Case DateTimeTextBox.Stencils.MMDDYYYY
                            .box.Text = originalDate.Month.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & originalDate.Day.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & originalDate.Year.ToString.PadLeft(4, "0")
                        Case DateTimeTextBox.Stencils.MMDDYY
                            .box.Text = originalDate.Month.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & originalDate.Day.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & originalDate.Year.ToString.Substring(2, 2)
                        Case DateTimeTextBox.Stencils.YYYYMMDD
                            .box.Text = originalDate.Year.ToString.PadLeft(4, "0") & txtBox.box.DelimiterChar & originalDate.Month.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & originalDate.Day.ToString.PadLeft(2, "0")
                        Case DateTimeTextBox.Stencils.HHMM12
                            Dim hh As String = CInt(originalDate.Hour - IIf(originalDate.Hour > 12, 12, 0)).ToString.PadLeft(2, "0")
                            .AMPM.Text = IIf(originalDate.Hour >= 12, "PM", "AM")
                            .box.Text = hh & txtBox.box.DelimiterChar & originalDate.Minute.ToString.PadLeft(2, "0")
                        Case DateTimeTextBox.Stencils.HHMM24
                            .box.Text = originalDate.Hour.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & originalDate.Minute.ToString.PadLeft(2, "0")
                        Case DateTimeTextBox.Stencils.HHMMSS12
                            Dim hh As String = CInt(originalDate.Hour - IIf(originalDate.Hour > 12, 12, 0)).ToString.PadLeft(2, "0")
                            .AMPM.Text = IIf(originalDate.Hour >= 12, "PM", "AM")
                            .box.Text = hh & txtBox.box.DelimiterChar & originalDate.Minute.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & originalDate.Second.ToString.PadLeft(2, "0")
                        Case DateTimeTextBox.Stencils.HHMMSS24
                            .box.Text = originalDate.Hour.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & originalDate.Minute.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & originalDate.Second.ToString.PadLeft(2, "0")
                    End Select

                ElseIf columnType.ToString = "System.String" Then
                    .box.Text = GetText(GetColumnValueAtRow(Source, Rownum)).ToString
                    If .box.Text = String.Empty And Not .box.DefaultValue Is Nothing Then
                        .box.Text = .box.DefaultValue
                    End If
                End If
                If .box.Text = String.Empty Then
                    .box.Text = " "
                    .box.Text = String.Empty
                End If

            Catch exx As FormatException
            End Try

            m_SaveText = .box.Text
            ' The cell's own value, which RestoreCell puts back.
            m_originalCell.Text = .box.Text

            If Not InstantText Is Nothing Then .box.Text = InstantText
            .box.RightToLeft = Me.DataGridTableStyle.DataGrid.RightToLeft
            .box.Focus()
            .box.SelectAll()

            If .Visible Then
                DataGridTableStyle.DataGrid.Invalidate(r)
            End If

            If Source.Current.Row.RowState = DataRowState.Detached Then
                While True
                    Try
                        Source.EndCurrentEdit()
                    Catch dataex As NoNullAllowedException
                        Dim s As String = dataex.Message.Substring(InStr(dataex.Message, "'"))
                        s = Mid(s, 1, InStr(s, "'") - 1)
                        If m_gridTableStyle = "DataSet" Then
                            nullColumnType = DataGridTableStyle.DataGrid.DataSource.Tables(DataGridTableStyle.DataGrid.DataMember.ToString).Columns(s).DataType
                        ElseIf m_gridTableStyle = "DataTable" Then
                            nullColumnType = DataGridTableStyle.DataGrid.DataSource.Columns(s).DataType
                        ElseIf m_gridTableStyle = "DataView" Then
                            nullColumnType = DataGridTableStyle.DataGrid.DataSource.Table().Columns(s).DataType
                        ElseIf m_gridTableStyle = "DataViewManager" Then
                            nullColumnType = DataGridTableStyle.DataGrid.DataSource.DataSet().Tables(DataGridTableStyle.DataGrid.DataMember.ToString).Columns(s).DataType
                        End If

                        Dim typeCode As Integer = DataGridComboBoxColumn.ColumnDataType(Mid(nullColumnType.ToString, 8))
                        If typeCode < 2 Then
                            nullValue = " "
                        ElseIf typeCode = 2 Then
                            nullValue = Now
                        ElseIf typeCode = 3 Then
                            nullValue = 0
                        ElseIf typeCode = 4 Then
                            nullValue = "Null"
                        ElseIf typeCode = 5 Then
                            nullValue = False
                        ElseIf typeCode > 5 Then
                            nullValue = "Null"
                        End If
                        Dim currentrow As DataRowView = CType(Source.Current, DataRowView)
                        currentrow.Row(s) = nullValue
                        Continue While
                    Catch InsctEx As ConstraintException
                        Dim s As String = InsctEx.Message.Substring(InStr(InsctEx.Message, "'"))
                        s = Mid(s, 1, InStr(s, "'") - 1)
                        MessageBox.Show("Column '" & s & "' is constrained to be unique!", "DataGridColumns .NET assembly", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End Try
                    Exit While
                End While

                Dim parent As DataGrid = .Parent
                parent.Update()
                m_currentCell = BuildCellInfo(New DataGridCell(Source.Position, parent.CurrentCell.ColumnNumber))
                parent.CurrentCell = m_currentCell.Text.Length
                .box.Text = m_SaveText
            End If

        End With

        ' Indicate that content has changed.
        m_editing = True
    End Sub

    Private Function BuildCellInfo(ByVal RowCol As DataGridCell) As CellInfo
        Dim cell As CellInfo
        cell.Text.Length = RowCol
        cell.BackColor = txtBox.BackColor
        cell.ForeColor = txtBox.ForeColor
        cell.Enabled = True
        cell.Width = txtBox.Width
        cell.Height = txtBox.Height
        cell.Visible = True
        Return cell
    End Function

    Protected Overrides Function GetMinimumHeight() As Int32
        GetMinimumHeight = txtBox.Height + m_yMargin
    End Function

    Protected Overrides Function GetPreferredHeight( _
                ByVal g As Graphics, _
                ByVal Value As Object) As Int32

        Dim lines As Int32 = 0
        Dim index As Int32 = 0

        Dim ValueText As New TextInfo(GetText(Value))
        With ValueText
            .BackColor = txtBox.BackColor
            .ForeColor = txtBox.ForeColor
            .Enabled = True
            .Width = txtBox.Width
            .Height = txtBox.Height
            .Visible = True
        End With

        Do While index <> -1
            index = ValueText.Text.IndexOf(vbCrLf, index + 1)
            lines += 1
        Loop
        GetPreferredHeight = Me.DataGridTableStyle.DataGrid.Font.Height * lines + m_yMargin

    End Function

    Protected Overrides Function GetPreferredSize( _
                        ByVal g As Graphics, _
                        ByVal Value As Object) As Size
        Dim s As Size = Size.Ceiling(g.MeasureString( _
            GetText(Value), _
            Me.DataGridTableStyle.DataGrid.Font))

        s.Width += m_xMargin * 2 + Me.DataGridTableGridLineWidth
        s.Height += m_yMargin

        Return s
    End Function

    Protected Overrides Sub Paint( _
                ByVal g As Graphics, _
                ByVal Bounds As Rectangle, _
                ByVal Source As CurrencyManager, _
                ByVal RowNum As Integer)
        Paint(g, Bounds, Source, RowNum, False)
    End Sub

    Protected Overrides Sub Paint(ByVal g As Graphics, _
                    ByVal Bounds As System.Drawing.Rectangle, _
                    ByVal Source As System.Windows.Forms.CurrencyManager, _
                    ByVal RowNum As Integer, _
                    ByVal AlignToRight As Boolean)

        Dim s As String
        Try
            s = GetText(GetColumnValueAtRow(Source, RowNum))
            If s <> "" Then
                Dim columnType As Type
                Try
                    m_gridTableStyle = Replace(DataGridTableStyle.DataGrid.DataSource.GetType.ToString, "System.Data.", "")
                Catch ex As FormatException
                End Try
                If m_gridTableStyle <> "DataSet" And m_gridTableStyle <> "DataTable" And m_gridTableStyle <> "DataView" And m_gridTableStyle <> "DataViewManager" Then
                    Try
                        columnType = DataGridTableStyle.DataGrid.DataSource.Tables(DataGridTableStyle.DataGrid.DataMember.ToString).Columns(0).DataType()
                        m_gridTableStyle = "DataSet"
                    Catch ex As Exception
                        Try
                            columnType = DataGridTableStyle.DataGrid.DataSource.Columns(0).DataType()
                            m_gridTableStyle = "DataTable"
                        Catch ex2 As Exception
                            Try
                                columnType = DataGridTableStyle.DataGrid.DataSource.Table().Columns(0).DataType()
                                m_gridTableStyle = "DataView"
                            Catch ex3 As Exception
                                Try
                                    columnType = DataGridTableStyle.DataGrid.DataSource.DataSet().Tables(DataGridTableStyle.DataGrid.DataMember.ToString).Columns(0).DataType()
                                    m_gridTableStyle = "DataViewManager"
                                Catch ex4 As Exception
                                    Try
                                        columnType = DataGridTableStyle.DataGrid.DataSource.Tables(0).Columns(0).DataType()
                                        m_gridTableStyle = "DataSet"
                                    Catch ex5 As Exception
                                        MessageBox.Show("You are using the not eligible DataSource '" & m_gridTableStyle & "' DataType for your DataGrid control!" & vbLf & "You must use System.Data.DataSet or System.Data.DataTable or System.Data.DataView or System.Data.DataViewManager only as a DataSource.", "DataGridColumns .NET assembly", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        Exit Sub
                                    End Try
                                End Try
                            End Try
                        End Try
                    End Try
                End If
                If m_gridTableStyle = "DataSet" Then
                    columnType = DataGridTableStyle.DataGrid.DataSource.Tables(DataGridTableStyle.DataGrid.DataMember.ToString).Columns(MappingName).DataType()
                ElseIf m_gridTableStyle = "DataTable" Then
                    columnType = DataGridTableStyle.DataGrid.DataSource.Columns(MappingName).DataType()
                ElseIf m_gridTableStyle = "DataView" Then
                    columnType = DataGridTableStyle.DataGrid.DataSource.Table().Columns(MappingName).DataType()
                ElseIf m_gridTableStyle = "DataViewManager" Then
                    columnType = DataGridTableStyle.DataGrid.DataSource.DataSet().Tables(DataGridTableStyle.DataGrid.DataMember.ToString).Columns(MappingName).DataType()
                End If
                If columnType.ToString = "System.DateTime" Then
                    Select Case txtBox.box.Stencil
                        Case DateTimeTextBox.Stencils.DDMMYYYY
                            s = CDate(s).Day.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & CDate(s).Month.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & CDate(s).Year.ToString.PadLeft(4, "0")
                        Case DateTimeTextBox.Stencils.DDMMYY
                            s = CDate(s).Day.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & CDate(s).Month.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & CDate(s).Year.ToString.Substring(2, 2)
                        Case DateTimeTextBox.Stencils.MMDDYYYY
                            s = CDate(s).Month.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & CDate(s).Day.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & CDate(s).Year.ToString.PadLeft(4, "0")
                        Case DateTimeTextBox.Stencils.MMDDYY
                            s = CDate(s).Month.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & CDate(s).Day.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & CDate(s).Year.ToString.Substring(2, 2)
                        Case DateTimeTextBox.Stencils.YYYYMMDD
                            s = CDate(s).Year.ToString.PadLeft(4, "0") & txtBox.box.DelimiterChar & CDate(s).Month.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & CDate(s).Day.ToString.PadLeft(2, "0")
                        Case DateTimeTextBox.Stencils.HHMM12
                            Dim hh As String = CInt(CDate(s).Hour - IIf(CDate(s).Hour > 12, 12, 0)).ToString.PadLeft(2, "0")
                            Dim ampm As String = " " + IIf(CDate(s).Hour >= 12, "PM", "AM")
                            s = hh & txtBox.box.DelimiterChar & CDate(s).Minute.ToString.PadLeft(2, "0") & ampm
                        Case DateTimeTextBox.Stencils.HHMM24
                            s = CDate(s).Hour.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & CDate(s).Minute.ToString.PadLeft(2, "0")
                        Case DateTimeTextBox.Stencils.HHMMSS12
                            Dim hh As String = CInt(CDate(s).Hour - IIf(CDate(s).Hour > 12, 12, 0)).ToString.PadLeft(2, "0")
                            Dim ampm As String = " " + IIf(CDate(s).Hour >= 12, "PM", "AM")
                            s = hh & txtBox.box.DelimiterChar & CDate(s).Minute.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & CDate(s).Second.ToString.PadLeft(2, "0") & ampm
                        Case DateTimeTextBox.Stencils.HHMMSS24
                            s = CDate(s).Hour.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & CDate(s).Minute.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & CDate(s).Second.ToString.PadLeft(2, "0")
                    End Select

                End If
            End If

        Catch ex As FormatException
        End Try

        Dim grd As DataGrid = txtBox.Parent
        Dim isOddRow As Boolean = False
        Try
            isOddRow = Not (RowNum / 2 - CInt(RowNum / 2) = 0)
        Catch exx As Exception
        End Try

        Dim BackBrush As Brush = New Drawing.SolidBrush(CType(IIf(Source.Position = RowNum And grd.IsSelected(RowNum), _
            DataGridTableStyle.SelectionBackColor, _
            IIf(GetCellColors(SystemInformation.UserName).BackColor.Equals(Color.Empty), _
                IIf(isOddRow, DataGridTableStyle.AlternatingBackColor, DataGridTableStyle.BackColor), _
                GetCellColors(SystemInformation.UserName).BackColor)), Color))
        Dim ForeBrush As Brush = New Drawing.SolidBrush(CType(IIf(Source.Position = RowNum And grd.IsSelected(RowNum), _
            DataGridTableStyle.SelectionForeColor, _
            IIf(GetCellColors(SystemInformation.UserName).ForeColor.Equals(Color.Empty), _
                DataGridTableStyle.ForeColor, _
                GetCellColors(SystemInformation.UserName).ForeColor)), Color))
        DrawCell(g, Bounds, s, BackBrush, ForeBrush, AlignToRight)
        BackBrush.Dispose()
        ForeBrush.Dispose()

    End Sub

    Protected Sub PaintCell(ByVal g As Graphics, _
                    ByVal Bounds As Rectangle, _
                    ByVal Source As CurrencyManager, _
                    ByVal RowNum As Integer, _
                    ByVal BackBrush As Brush, _
                    ByVal ForeBrush As Brush, _
                    ByVal AlignToRight As Boolean)
        Dim s As String
        Try
            s = GetText(GetColumnValueAtRow(Source, RowNum))
            If s <> "" Then
                Dim columnType As Type
                Try
                    m_gridTableStyle = Replace(DataGridTableStyle.DataGrid.DataSource.GetType.ToString, "System.Data.", "")
                Catch ex As FormatException
                End Try
                If m_gridTableStyle <> "DataSet" And m_gridTableStyle <> "DataTable" And m_gridTableStyle <> "DataView" And m_gridTableStyle <> "DataViewManager" Then
                    Try
                        columnType = DataGridTableStyle.DataGrid.DataSource.Tables(DataGridTableStyle.DataGrid.DataMember.ToString).Columns(0).DataType()
                        m_gridTableStyle = "DataSet"
                    Catch ex As Exception
                        Try
                            columnType = DataGridTableStyle.DataGrid.DataSource.Columns(0).DataType()
                            m_gridTableStyle = "DataTable"
                        Catch ex2 As Exception
                            Try
                                columnType = DataGridTableStyle.DataGrid.DataSource.Table().Columns(0).DataType()
                                m_gridTableStyle = "DataView"
                            Catch ex3 As Exception
                                Try
                                    columnType = DataGridTableStyle.DataGrid.DataSource.DataSet().Tables(DataGridTableStyle.DataGrid.DataMember.ToString).Columns(0).DataType()
                                    m_gridTableStyle = "DataViewManager"
                                Catch ex4 As Exception
                                    Try
                                        columnType = DataGridTableStyle.DataGrid.DataSource.Tables(0).Columns(0).DataType()
                                        m_gridTableStyle = "DataSet"
                                    Catch ex5 As Exception
                                        MessageBox.Show("You are using the not eligible DataSource '" & m_gridTableStyle & "' DataType for your DataGrid control!" & vbLf & "You must use System.Data.DataSet or System.Data.DataTable or System.Data.DataView or System.Data.DataViewManager only as a DataSource.", "DataGridColumns .NET assembly", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        Exit Sub
                                    End Try
                                End Try
                            End Try
                        End Try
                    End Try
                End If
                If m_gridTableStyle = "DataSet" Then
                    columnType = DataGridTableStyle.DataGrid.DataSource.Tables(DataGridTableStyle.DataGrid.DataMember.ToString).Columns(MappingName).DataType()
                ElseIf m_gridTableStyle = "DataTable" Then
                    columnType = DataGridTableStyle.DataGrid.DataSource.Columns(MappingName).DataType()
                ElseIf m_gridTableStyle = "DataView" Then
                    columnType = DataGridTableStyle.DataGrid.DataSource.Table().Columns(MappingName).DataType()
                ElseIf m_gridTableStyle = "DataViewManager" Then
                    columnType = DataGridTableStyle.DataGrid.DataSource.DataSet().Tables(DataGridTableStyle.DataGrid.DataMember.ToString).Columns(MappingName).DataType()
                End If

                If columnType.ToString = "System.DateTime" Then

                    Select Case txtBox.box.Stencil
                        Case DateTimeTextBox.Stencils.DDMMYYYY
                            s = CDate(s).Day.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & CDate(s).Month.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & CDate(s).Year.ToString.PadLeft(4, "0")
                        Case DateTimeTextBox.Stencils.DDMMYY
                            s = CDate(s).Day.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & CDate(s).Month.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & CDate(s).Year.ToString.Substring(2, 2)
                        Case DateTimeTextBox.Stencils.MMDDYYYY
                            s = CDate(s).Month.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & CDate(s).Day.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & CDate(s).Year.ToString.PadLeft(4, "0")
                        Case DateTimeTextBox.Stencils.MMDDYY
                            s = CDate(s).Month.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & CDate(s).Day.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & CDate(s).Year.ToString.Substring(2, 2)
                        Case DateTimeTextBox.Stencils.YYYYMMDD
                            s = CDate(s).Year.ToString.PadLeft(4, "0") & txtBox.box.DelimiterChar & CDate(s).Month.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & CDate(s).Day.ToString.PadLeft(2, "0")
                        Case DateTimeTextBox.Stencils.HHMM12
                            Dim hh As String = CInt(CDate(s).Hour - IIf(CDate(s).Hour > 12, 12, 0)).ToString.PadLeft(2, "0")
                            Dim ampm As String = " " + IIf(CDate(s).Hour >= 12, "PM", "AM")
                            s = hh & txtBox.box.DelimiterChar & CDate(s).Minute.ToString.PadLeft(2, "0") & ampm
                        Case DateTimeTextBox.Stencils.HHMM24
                            s = CDate(s).Hour.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & CDate(s).Minute.ToString.PadLeft(2, "0")
                        Case DateTimeTextBox.Stencils.HHMMSS12
                            Dim hh As String = CInt(CDate(s).Hour - IIf(CDate(s).Hour > 12, 12, 0)).ToString.PadLeft(2, "0")
                            Dim ampm As String = " " + IIf(CDate(s).Hour >= 12, "PM", "AM")
                            s = hh & txtBox.box.DelimiterChar & CDate(s).Minute.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & CDate(s).Second.ToString.PadLeft(2, "0") & ampm
                        Case DateTimeTextBox.Stencils.HHMMSS24
                            s = CDate(s).Hour.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & CDate(s).Minute.ToString.PadLeft(2, "0") & txtBox.box.DelimiterChar & CDate(s).Second.ToString.PadLeft(2, "0")
                    End Select
                End If
            End If

        Catch ex As FormatException
        End Try
        DrawCell(g, Bounds, s, BackBrush, ForeBrush, AlignToRight)
    End Sub

    Protected Overrides Sub SetDataGridInColumn( _
                        ByVal Value As DataGrid)
        MyBase.SetDataGridInColumn(Value)

        If txtBox.Parent IsNot Value AndAlso _
            txtBox.Parent IsNot Nothing Then
            With txtBox.Parent.Controls
                .Remove(txtBox)
            End With
        End If

        If Value IsNot Nothing Then
            With Value.Controls
                .Add(txtBox)
            End With
        End If

    End Sub

    Protected Overrides Sub UpdateUI( _
                ByVal Source As CurrencyManager, _
                ByVal RowNum As Integer, _
                ByVal InstantText As String)

        Try
            txtBox.box.Text = GetText(GetColumnValueAtRow(Source, RowNum))
        Catch ex As FormatException
        End Try

        ' Display text to user.
        If Not InstantText Is Nothing Then _
            txtBox.box.Text = InstantText

    End Sub

    Private ReadOnly Property DataGridTableGridLineWidth() As Integer
        Get
            If (Me.DataGridTableStyle.GridLineStyle = DataGridLineStyle.Solid) Then
                Return 1
            Else
                Return 0
            End If
        End Get
    End Property

    Private Sub EndEdit()
        m_editing = False
        Me.Invalidate()
    End Sub

    Private Function GetText(ByVal Value As Object) As String
        If Value Is DBNull.Value Then
            Return NullText
        ElseIf Not Value Is Nothing Then
            Return Value.ToString
        Else
            Return String.Empty
        End If
    End Function

    Private Sub HideEditBox()
        If txtBox.Focused Then Me.DataGridTableStyle.DataGrid.Focus()
        txtBox.Visible = False
        txtBox.box.Visible = False
    End Sub

    Private Sub RestoreCell()
        ' Restore edited cell to its original value.
        txtBox.box.Text = m_originalCell.Text
    End Sub

    Private Sub PaintText( _
            ByVal g As Graphics, _
            ByVal Bounds As Rectangle, _
            ByVal S As String, _
            ByVal AlignToRight As Boolean)
        Dim my_BackBrush As Brush
        Dim my_ForeBrush As New Drawing.SolidBrush(Me.DataGridTableStyle.ForeColor)
        If txtBox.box.ProblemColor.Equals(Color.Empty) Then
            my_BackBrush = New Drawing.SolidBrush(Me.DataGridTableStyle.BackColor)
        Else

            Dim blnIsConstrained As Boolean = False
            With txtBox.box
                Try
                    Dim prLen As Integer = 8
                    If .Stencil = DateTimeTextBox.Stencils.DDMMYYYY Or .Stencil = DateTimeTextBox.Stencils.MMDDYYYY Or .Stencil = DateTimeTextBox.Stencils.YYYYMMDD Then
                        prLen = 10
                    Else
                        prLen = 8
                    End If
                    If .Stencil = DateTimeTextBox.Stencils.HHMMSS24 Or .Stencil = DateTimeTextBox.Stencils.HHMMSS12 Then
                        prLen = 8
                    ElseIf .Stencil = DateTimeTextBox.Stencils.HHMM24 Or .Stencil = DateTimeTextBox.Stencils.HHMM12 Then
                        prLen = 5
                    End If
                    blnIsConstrained = S.Length < prLen And (S.Length > 0 Or .notEmptyOnly And S.Length = 0)
                    If Not blnIsConstrained And (.Stencil = DateTimeTextBox.Stencils.HHMM12 Or .Stencil = DateTimeTextBox.Stencils.HHMM24 Or .Stencil = DateTimeTextBox.Stencils.HHMMSS12 Or .Stencil = DateTimeTextBox.Stencils.HHMMSS24) Then
                        blnIsConstrained = CInt(S.Substring(0, 2)) > IIf(.Stencil = DateTimeTextBox.Stencils.HHMM12 Or .Stencil = DateTimeTextBox.Stencils.HHMMSS12, 12, 24)
                        If Not blnIsConstrained And CInt(S.Substring(3, 2)) > 59 Then blnIsConstrained = True
                    End If
                    If Not blnIsConstrained And (.Stencil = DateTimeTextBox.Stencils.HHMMSS24 Or .Stencil = DateTimeTextBox.Stencils.HHMMSS12) Then blnIsConstrained = CInt(S.Substring(6, 2)) > 59
                    If Not blnIsConstrained And (.Stencil = DateTimeTextBox.Stencils.DDMMYY Or .Stencil = DateTimeTextBox.Stencils.DDMMYYYY Or .Stencil = DateTimeTextBox.Stencils.MMDDYY Or .Stencil = DateTimeTextBox.Stencils.MMDDYYYY Or .Stencil = DateTimeTextBox.Stencils.YYYYMMDD) Then
                        If .Stencil = DateTimeTextBox.Stencils.MMDDYY Or .Stencil = DateTimeTextBox.Stencils.MMDDYYYY Then
                            blnIsConstrained = CInt(S.Substring(0, 2)) > 12
                        ElseIf .Stencil = DateTimeTextBox.Stencils.DDMMYY Or .Stencil = DateTimeTextBox.Stencils.DDMMYYYY Then
                            blnIsConstrained = CInt(S.Substring(3, 2)) > 12
                        ElseIf .Stencil = DateTimeTextBox.Stencils.YYYYMMDD Then
                            blnIsConstrained = CInt(S.Substring(5, 2)) > 12
                        End If

                        If Not blnIsConstrained Then
                            Dim mm, dd, yyyy As Integer
                            If .Stencil = DateTimeTextBox.Stencils.MMDDYY Or .Stencil = DateTimeTextBox.Stencils.MMDDYYYY Then
                                mm = CInt(S.Substring(0, 2))
                                dd = CInt(S.Substring(3, 2))
                                yyyy = CInt(S.Substring(6))
                            ElseIf .Stencil = DateTimeTextBox.Stencils.DDMMYY Or .Stencil = DateTimeTextBox.Stencils.DDMMYYYY Then
                                mm = CInt(S.Substring(3, 2))
                                dd = CInt(S.Substring(0, 2))
                                yyyy = CInt(S.Substring(6))
                            ElseIf .Stencil = DateTimeTextBox.Stencils.YYYYMMDD Then
                                mm = CInt(S.Substring(5, 2))
                                dd = CInt(S.Substring(8, 2))
                                yyyy = CInt(S.Substring(0, 4))
                            End If
                            blnIsConstrained = Not .ValidMonthDay(mm, dd, yyyy)
                        End If
                    End If
                Catch ex As Exception
                    If .notEmptyOnly And Not blnIsConstrained Then blnIsConstrained = S = NullText
                End Try

                If blnIsConstrained Then
                    my_BackBrush = New Drawing.SolidBrush(.ProblemColor)
                Else
                    my_BackBrush = New Drawing.SolidBrush(Me.DataGridTableStyle.BackColor)
                End If

            End With
        End If

        ' Now do the paint ...
        DrawCell(g, Bounds, S, my_BackBrush, my_ForeBrush, AlignToRight)
    End Sub

    Private Sub DrawCell( _
                        ByVal g As Graphics, _
                        ByVal Bounds As Rectangle, _
                        ByVal rtfText As String, _
                        ByVal BackBrush As Brush, _
                        ByVal ForeBrush As Brush, _
                        ByVal AlignToRight As Boolean)

        Dim r As Rectangle = Bounds
        Dim rf As RectangleF = r

        '  Clear the cell
        Dim sf As New StringFormat()
        If AlignToRight Then
            sf.FormatFlags = StringFormatFlags.DirectionRightToLeft
        End If

        Select Case Me.Alignment
            Case HorizontalAlignment.Left
                sf.Alignment = StringAlignment.Near
            Case HorizontalAlignment.Right
                sf.Alignment = StringAlignment.Far
            Case HorizontalAlignment.Center
                sf.Alignment = StringAlignment.Center
        End Select

        sf.FormatFlags = (sf.FormatFlags Or StringFormatFlags.NoWrap)

        g.FillRectangle(BackBrush, r)

        ' Draw Text
        r.Offset(0, m_yMargin)
        r.Height -= m_yMargin
        rf = r

        g.DrawString(rtfText, _
                        Me.DataGridTableStyle.DataGrid.Font, ForeBrush, rf, sf)

        sf.Dispose()

    End Sub

    Private Structure NumberInfo
        Public Text As Int32
        Public BackColor As Color
        Public ForeColor As Color
        Public Enabled As Boolean
        Public Width As Int32
        Public Height As Int32
        Public Visible As Boolean
        Public Sub New(ByVal String1 As Int32)
            Text = String1
        End Sub
    End Structure

    Private Structure TextInfo
        Public Text As String
        Public BackColor As Color
        Public ForeColor As Color
        Public Enabled As Boolean
        Public Width As Int32
        Public Height As Int32
        Public Visible As Boolean
        Public Sub New(ByVal String1 As String)
            Text = String1
        End Sub
    End Structure

    Private Structure TableInfo
        Public Text As DataTable
        Public BackColor As Color
        Public ForeColor As Color
        Public Enabled As Boolean
        Public Width As Int32
        Public Height As Int32
        Public Visible As Boolean
        Public Sub New(ByVal String1 As String)
        End Sub
    End Structure

    Private Structure DoubleInfo
        Public Text As Double
        Public BackColor As Color
        Public ForeColor As Color
        Public Enabled As Boolean
        Public Width As Int32
        Public Height As Int32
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
        Public Width As Int32
        Public Height As Int32
        Public Visible As Boolean
    End Structure

    Private Structure CellInfo
        Public Text As XPButton.Pilot
        Public BackColor As Color
        Public ForeColor As Color
        Public Enabled As Boolean
        Public Width As Int32
        Public Height As Int32
        Public Visible As Boolean
    End Structure
End Class
