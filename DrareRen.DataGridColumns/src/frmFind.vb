' Runs a find-and-replace dialog that collects a search term, an optional replacement, match-case
' and search-up flags and its own screen position, and hands them back through Result and the
' underscore-suffixed properties once it closes. One form serves both modes and picks its layout
' from its caption text; in Find mode the first Replace click only expands the form. Each action
' button copies the combo text into fields, pushes the previous term into a history list and sets
' the mode to 0, 1 or 2. Both histories are kept with GetSetting/SaveSetting and redrawn into the
' combo drop-downs.
Option Strict On
Option Explicit On 
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.VariantType
Imports Microsoft.VisualBasic.Strings
Imports System
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Public Class frmFind

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

#Region " Declaration "
    Private img As images = New images
    ''' <summary>
    ''' Set True only when a button closes the form with a non-empty search term; closing by the
    ''' Close button or Escape leaves it False.
    ''' </summary>
    Public Result As Boolean = False
    Private mFindString As String 'find string
    Private mFindReplaceString As String 'find replace string
    Private mFindTop As Integer = 200  'form Top
    Private mFindLeft As Integer = 300  'form Left
    Private mF3Pressed As Boolean = False 'F3 pressed
    Private mFindLast As Integer 'last row 
    Private mFindCase As Boolean = False 'find match case
    Private mFindUp As Boolean = False 'find up
    Private mFindFound As Boolean = False 'find is found
    Private mFindMode As Integer = 0 'Mode Find or Replace 0-not, 1-replace, 2-replace all
    ''' <summary>
    ''' Loaded once when the form is created; GetSetting returns an empty string when nothing has
    ''' been saved yet, which gives an empty history.
    ''' </summary>
    Private mFindList As String = GetSetting("DataGridColumns", "MemoColumn", "FindList")
    Private mFindReplaceList As String = GetSetting("DataGridColumns", "MemoColumn", "FindReplaceList")
#End Region

#Region " Public Property "

#Region " FindString "
    Public Property FindString_() As String
        Get
            Return mFindString
        End Get
        Set(ByVal Value As String)
            mFindString = Value
        End Set
    End Property
#End Region
#Region " FindReplaceString "
    Public Property FindReplaceString_() As String
        Get
            Return mFindReplaceString
        End Get
        Set(ByVal Value As String)
            mFindReplaceString = Value
        End Set
    End Property
#End Region
#Region " FindTop "
    Public Property FindTop_() As Integer
        Get
            Return mFindTop
        End Get
        Set(ByVal Value As Integer)
            mFindTop = Value
        End Set
    End Property
#End Region
#Region " FindLeft "
    Public Property FindLeft_() As Integer
        Get
            Return mFindLeft
        End Get
        Set(ByVal Value As Integer)
            mFindLeft = Value
        End Set
    End Property
#End Region
#Region " F3pres_ "
    Public Property F3pres_() As Boolean
        Get
            Return mF3Pressed
        End Get
        Set(ByVal Value As Boolean)
            mF3Pressed = Value
        End Set
    End Property
#End Region
#Region " FindLast "
    Public Property FindLast_() As Integer
        Get
            Return mFindLast
        End Get
        Set(ByVal Value As Integer)
            mFindLast = Value
        End Set
    End Property
#End Region
#Region " FindMatch "
    Public Property FindCase_() As Boolean
        Get
            Return mFindCase
        End Get
        Set(ByVal Value As Boolean)
            mFindCase = Value
        End Set
    End Property
#End Region
#Region " FindUp "
    Public Property FindUp_() As Boolean
        Get
            Return mFindUp
        End Get
        Set(ByVal Value As Boolean)
            mFindUp = Value
        End Set
    End Property
#End Region
#Region " FindFound "
    Public Property FindFound_() As Boolean
        Get
            Return mFindFound
        End Get
        Set(ByVal Value As Boolean)
            mFindFound = Value
        End Set
    End Property
#End Region
#Region " FindMode "
    Public Property FindMode_() As Integer
        Get
            Return mFindMode
        End Get
        Set(ByVal Value As Integer)
            mFindMode = Value
        End Set
    End Property
#End Region
#End Region

#Region " Form Events "

    ''' <summary>
    ''' Copies the preset fields into the controls and sizes the form for its mode, so the caption
    ''' must be set to "Find" or something else before the form loads. Any exception here is
    ''' swallowed and leaves the form as far as it got.
    ''' </summary>
    Private Sub frmFind_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            fillFindList("") 'add in list
            fillReplaceList("")
            cbxFind.Text = mFindString
            cbxReplace.Text = mFindReplaceString
            chbMatch.Checked = mFindCase
            chbUp.Checked = mFindUp
            Me.Top = mFindTop
            Me.Left = mFindLeft
            If Me.Text = "Find" Then
                ' Find layout ends the form 7 pixels below btnReplaceAll's designed bottom edge,
                ' plus the caption bar and a 3D border above and below, while the replace-only
                ' controls are hidden.
                Me.Height = btnReplaceAll.Top + btnReplaceAll.Height + 7 + SystemInformation.CaptionHeight + SystemInformation.Border3DSize.Height * 2
                Label2.Visible = False
                cbxReplace.Visible = False
                btnReplace.Image = img.StringImage(img.ReplGif)
                btnReplaceAll.Visible = False
                btnClose.Top = btnReplace.Top + btnReplace.Height + 7
            Else
                ' Any caption other than "Find" keeps every control visible and ends the form 7
                ' pixels below btnClose.
                Me.Height = btnClose.Top + btnClose.Height + 7 + SystemInformation.CaptionHeight + SystemInformation.Border3DSize.Height * 2
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' In Find mode this click only switches the form to Replace layout; once in Replace mode,
    ''' later clicks perform a single replace.
    ''' </summary>
    Private Sub btnReplace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReplace.Click
        Try
            If Me.Text = "Find" Then
                Me.Text = "Replace"
                ' Adds one button row below btnClose's Find-mode position before the button moves.
                ' Example: btnReplace.Top 40 and heights 23 give btnClose.Top 70, so 70 + 30 * 2 =
                ' 130, which matches btnClose's new Top of 40 + 30 * 2 = 100 plus 23 + 7.
                Me.Height = btnClose.Top + (btnClose.Height + 7) * 2 + SystemInformation.CaptionHeight + SystemInformation.Border3DSize.Height * 2
                Label2.Visible = True
                btnReplace.Image = Nothing
                cbxReplace.Visible = True
                btnReplaceAll.Visible = True
                btnReplaceAll.Top = btnReplace.Top + btnReplace.Height + 7
                btnClose.Top = btnReplace.Top + (btnReplace.Height + 7) * 2
            Else
                mFindMode = 1
                If mFindString <> cbxFind.Text Then
                    ' The term that was searched before, not the new text, goes into the history.
                    ' FindFound_ is cleared so callers can tell that the term has changed.
                    fillFindList(mFindString) : mFindFound = False
                End If
                mFindString = cbxFind.Text
                If mFindReplaceString <> cbxReplace.Text Then
                    fillReplaceList(mFindReplaceString)
                End If
                mFindReplaceString = cbxReplace.Text
                mFindTop = Me.Top
                mFindLeft = Me.Left
                Result = False
                ' An empty term keeps the form open with Result False, so there is nothing to
                ' replace.
                If mFindString <> String.Empty Then
                    Result = True
                    Me.Close()
                End If
                ' Runs whether or not the form has just been closed, since Close does not end this
                ' handler.
                mF3Pressed = True
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnReplaceAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReplaceAll.Click
        Try
            ' Follows the same steps as a single replace but leaves mode 2 for the caller to act
            ' on.
            mFindMode = 2
            If mFindString <> cbxFind.Text Then
                fillFindList(mFindString) : mFindFound = False
            End If
            mFindString = cbxFind.Text
            If mFindReplaceString <> cbxReplace.Text Then
                fillReplaceList(mFindReplaceString)
            End If
            mFindReplaceString = cbxReplace.Text
            mFindTop = Me.Top
            mFindLeft = Me.Left
            Result = False
            If mFindString <> String.Empty Then
                Result = True
                Me.Close()
            End If
            mF3Pressed = True
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Public, so other code can start a search directly; it leaves the replace text and its
    ''' history untouched.
    ''' </summary>
    Public Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
        Try
            mFindMode = 0 'reset
            If mFindString <> cbxFind.Text Then
                fillFindList(mFindString) : mFindFound = False
            End If
            mFindString = cbxFind.Text
            mFindTop = Me.Top
            mFindLeft = Me.Left
            Result = False
            If mFindString <> String.Empty Then
                Result = True
                Me.Close()
            End If
            mF3Pressed = True 'Find
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cbxFind_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cbxFind.KeyDown
        Try
            ' Enter in the search box acts as Find and Escape acts as Close, both through the
            ' buttons so their handlers run unchanged.
            If e.KeyCode = Keys.Enter Then
                btnFind.PerformClick()
            End If
            If e.KeyCode = Keys.Escape Then
                btnClose.PerformClick()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cbxReplace_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cbxReplace.KeyDown
        Try
            ' In the replace box, Enter triggers Replace instead, which still only expands the
            ' form if it is in Find layout.
            If e.KeyCode = Keys.Enter Then
                btnReplace.PerformClick()
            End If
            If e.KeyCode = Keys.Escape Then
                btnClose.PerformClick()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub chbMatch_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chbMatch.CheckStateChanged
        mFindCase = chbMatch.Checked
    End Sub

    Private Sub chbUp_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chbUp.CheckStateChanged
        mFindUp = chbUp.Checked
    End Sub
#End Region

#Region " Procedures "

    ''' <summary>
    ''' Adds StrAdd to the search history if needed, then always rebuilds the drop-down from
    ''' mFindList; the Load handler calls it with an empty string just to fill the list.
    ''' </summary>
    Private Sub fillFindList(Optional ByVal StrAdd As String = "")
        Try
            Dim isListed As Boolean = False
            If StrAdd <> String.Empty Then
                ' Entries are stored newest first, each followed by the three-character separator
                ' " ^" & Chr(28). A term already present as a whole entry is not added again, and
                ' the list is not resaved.
                isListed = InStr(Chr(28) & mFindList, Chr(28) & StrAdd & " ^" & Chr(28)) > 0
                If isListed = False Then
                    mFindList = StrAdd & " ^" & Chr(28) & mFindList
                    Dim pos As Integer = -2
                    Dim count As Integer = 1
                    Do While True
                        ' count runs one ahead of the separators found, so count = 16 means pos
                        ' holds the fifteenth separator. Searching from pos + 3 starts just past
                        ' the separator found before, and at 1 for the first.
                        pos = InStr(pos + 3, mFindList, " ^" & Chr(28))
                        count += 1
                        If pos = 0 Or count > 15 Then Exit Do
                    Loop
                    ' Only a list with at least fifteen separators is cut, just after the
                    ' fifteenth, so the oldest entries drop off before saving.
                    If pos > 0 And count = 16 Then
                        mFindList = Mid(mFindList, 1, pos + 3)
                    End If
                    SaveSetting("DataGridColumns", "MemoColumn", "FindList", mFindList)
                End If
            End If
            cbxFind.Items.Clear()  'List
            cbxFind.BeginUpdate()
            ' Starting at -2 makes the first search begin at position 1. Example: "ab ^" & Chr(28)
            ' & "cd ^" & Chr(28) finds a separator at 3 and adds "ab", then starts at 6, finds one
            ' at 8 and adds "cd", then starts past the end, gets 0 and stops.
            Dim separatorPos As Integer = -2
            Dim entryStart As Integer
            Do While True
                entryStart = separatorPos + 3
                separatorPos = InStr(entryStart, mFindList, " ^" & Chr(28))
                If separatorPos = 0 Then
                    Exit Do
                End If
                ' Each entry runs from entryStart up to the character before its separator, so
                ' text after the last separator is never shown.
                cbxFind.Items.Add(Mid(mFindList, entryStart, separatorPos - entryStart))
            Loop
            cbxFind.EndUpdate()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same storage format, duplicate check and fifteen-entry limit as the search history, but it
    ''' works on the replacement list, its own setting key and the replace combo.
    ''' </summary>
    Private Sub fillReplaceList(Optional ByVal StrAdd As String = "")
        Try
            Dim isListed As Boolean = False
            If StrAdd <> String.Empty Then
                isListed = InStr(Chr(28) & mFindReplaceList, Chr(28) & StrAdd & " ^" & Chr(28)) > 0
                If isListed = False Then
                    mFindReplaceList = StrAdd & " ^" & Chr(28) & mFindReplaceList
                    Dim pos As Integer = -2
                    Dim count As Integer = 1
                    Do While True
                        pos = InStr(pos + 3, mFindReplaceList, " ^" & Chr(28))
                        count += 1
                        If pos = 0 Or count > 15 Then Exit Do
                    Loop
                    If pos > 0 And count = 16 Then
                        mFindReplaceList = Mid(mFindReplaceList, 1, pos + 3)
                    End If
                    SaveSetting("DataGridColumns", "MemoColumn", "FindReplaceList", mFindReplaceList)
                End If
            End If
            cbxReplace.Items.Clear()  'List
            cbxReplace.BeginUpdate()
            Dim separatorPos As Integer = -2
            Dim entryStart As Integer
            Do While True
                entryStart = separatorPos + 3
                separatorPos = InStr(entryStart, mFindReplaceList, " ^" & Chr(28))
                If separatorPos = 0 Then
                    Exit Do
                End If
                cbxReplace.Items.Add(Mid(mFindReplaceList, entryStart, separatorPos - entryStart))
            Loop
            cbxReplace.EndUpdate()
        Catch ex As Exception
        End Try
    End Sub
#End Region

End Class
