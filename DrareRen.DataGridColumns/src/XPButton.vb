' A Windows Forms button that draws its own rounded, gradient-shaded face in three states (normal,
' hovered, pressed) and a disabled look, with an optional image placed left, right, above or below
' the caption. The constructor first compares an activation mark from the user's stored settings
' with a value derived from this machine, and disposes the control when they differ. Mouse and key
' handlers change the state field and invalidate. OnPaint then draws from that state using the
' corner rectangles, region and brushes that OnParentChanged and SetColor build from the current
' size. OnResize reruns OnParentChanged, so geometry and brushes are rebuilt on every size change,
' and ReleaseColors frees the previous set first.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.Management

Public Class XPButton
    Inherits Control
    Implements IButtonControl

#Region " DataGridColumns Component"


    ''' <summary>
    ''' Set by ProcessKeyPreview to the WParam of the last previewed key message; the class itself
    ''' never reads it back.
    ''' </summary>
    Public PreProcessKey As Integer = 0

    ''' <summary>
    ''' Set through NotifyDefault; in the Normal state the glossy side strips and extra top and
    ''' bottom lines are drawn only while this is True.
    ''' </summary>
    Private HasThemeBorder As Boolean = False
    ''' <summary>
    ''' Exposed through the DialogResult property and copied onto the parent form by OnClick.
    ''' </summary>
    Private _dr As DialogResult = DialogResult.None
    ''' <summary>
    ''' Current visual state; the mouse, key and click handlers move it and OnPaint picks its
    ''' drawing branch from it.
    ''' </summary>
    Private state As States = States.Normal

    Private _Image As Image = Nothing
    Private _ImageAlign As XPButton.ImageAligns = ImageAligns.Left

    ''' <summary>
    ''' Side strips at x = 2 and x = w - 4, each 2 wide, set in OnParentChanged; FillRectangles
    ''' paints the whole array in one call.
    ''' </summary>
    Private arrGlossy() As Rectangle = New Rectangle(2) {}
    ''' <summary>
    ''' OnParentChanged fills indexes 0 to 7 with 2×2 squares, two at each corner, which
    ''' FillRectangles paints to round off the frame.
    ''' </summary>
    Private arrBorder() As Rectangle = New Rectangle(8) {}

    ''' <summary>
    ''' SetColor builds all the brushes and pens below from ColorInterface, sized to the current
    ''' Width and Height, and ReleaseColors frees them; any field SetColor never assigns stays
    ''' Nothing.
    ''' </summary>
    Private BorderBrush00 As LinearGradientBrush
    Private BorderBrush01 As LinearGradientBrush
    Private BorderBrush02 As LinearGradientBrush
    Private BorderBrush03 As LinearGradientBrush
    Private BorderBrush05 As LinearGradientBrush
    Private BorderBrush06 As LinearGradientBrush
    Private BorderBrush07 As LinearGradientBrush
    Private FillBrush01 As SolidBrush
    Private FillBrush04 As SolidBrush
    Private FillBrush05 As SolidBrush
    Private FillBrush02 As SolidBrush
    Private FillBrush03 As SolidBrush
    Private OuterPen01 As Pen
    Private OuterPen02 As Pen
    Private OuterPen03 As Pen
    Private OuterPen04 As Pen
    Private OuterPen05 As Pen
    Private InnerPen06 As Pen
    Private InnerPen07 As Pen
    Private InnerPen08 As Pen
    Private InnerPen09 As Pen
    Private InnerPen10 As Pen
    Private InnerPen11 As Pen
    Private InnerPen12 As Pen
    Private InnerPen13 As Pen
    Private InnerPen14 As Pen
    Private InnerPen15 As Pen
    Private InnerPen16 As Pen
    Private InnerPen17 As Pen
    Private InnerPen18 As Pen
    Private InnerPen19 As Pen
    Private InnerPen20 As Pen
    Private InnerPen21 As Pen
    Private InnerPen22 As Pen
    Private InnerPen03 As Pen
    Private InnerPen04 As Pen

    Public Sub New()
        Dim Mark As String
        Dim Disk As ManagementBaseObject
        Dim Source As String, Code As String
        Dim i As Integer, CharCode As Integer, Shift As Integer, NewCode As Integer
        Dim Query As SelectQuery
        Dim DiskSize As String, ScreenWidth As String
        Dim Searcher As ManagementObjectSearcher
        Dim ScreenSize As Size
        Try
            ' GetSetting returns the supplied default "***" when no mark is stored, so a missing
            ' mark takes the not-activated path.
            Mark = GetSetting("DataGridColumns", "security", "mark", "***")
            If Mark = "***" Then
                ' The control is disposed before the message is shown, and Return leaves the
                ' constructor with the control already disposed.
                Me.Dispose()
                MessageBox.Show("You do not have a permission to use the DataGridColumns Assembly." & vbLf & "The Assembly is not activated." & vbLf & "Please read your licensed ReadMe.txt to learn how to activate the Assembly." & vbLf & "For more info about DataGridColumns .NET Assembly visit:" & vbLf & "http://www.vendor.example/DataGridColumns.htm", "DataGridColumns Assembly", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
            ' WMI query over local fixed disks (DriveType 3); only the Size of the disk named "C:"
            ' is kept.
            Query = New SelectQuery("Win32_LogicalDisk", "DriveType=3")
            Searcher = New ManagementObjectSearcher(Query)
            DiskSize = ""
            ' Any WMI failure is swallowed and leaves DiskSize empty, so the derived value then
            ' rests only on the screen width and user name.
            Try
                For Each Disk In Searcher.Get()
                    If Disk("Name").ToString() = "C:" Then
                        DiskSize = Disk("Size").ToString()
                        Exit For
                    End If
                Next
            Catch exDisk As Exception
            End Try
            ' Digits 1 to 9 are swapped for letters and 0 is kept; the same substitution is
            ' applied to the screen width below.
            DiskSize = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(DiskSize, "1", "B"), "2", "x"), "3", "a"), "4", "C"), "5", "d"), "6", "M"), "7", "t"), "8", "R"), "9", "i")
            ScreenSize = SystemInformation.PrimaryMonitorSize
            ScreenWidth = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(CStr(ScreenSize.Width), "1", "B"), "2", "x"), "3", "a"), "4", "C"), "5", "d"), "6", "M"), "7", "t"), "8", "R"), "9", "i")
            ' Source is the substituted disk size, the substituted primary screen width, a caret,
            ' then the Windows user name.
            Source = DiskSize & ScreenWidth & "^" & SystemInformation.UserName
            Code = ""
            ' Shift is decremented before first use, so the per-character shifts cycle 4, 3, 2, 1,
            ' 5, 4, 3, … across Source.
            Shift = 5
            For i = 1 To Len(Source)
                CharCode = Asc(Mid(Source, i, 1))
                Shift = CInt(IIf(Shift <= 1, 5, Shift - 1))
                ' Each character code is lowered by the current shift; a result of 32, 34, 9, 0 or
                ' 27 is replaced by 251, 253, 252, 242 or 245, keeping space, double quote, tab,
                ' NUL and escape out of the code.
                NewCode = CInt(IIf(CharCode - Shift = 32, 251, IIf(CharCode - Shift = 34, 253, IIf(CharCode - Shift = 9, 252, IIf(CharCode - Shift = 0, 242, IIf(CharCode - Shift = 27, 245, CharCode - Shift))))))
                Code &= Chr(NewCode)
            Next
            ' The stored mark must equal the built code reversed, character for character.
            If Mark <> StrReverse(Code) Then
                Me.Dispose()
                MessageBox.Show("You do not have a permission to use the DataGridColumns Assembly." & vbLf & "The Assembly is not activated." & vbLf & "Please read your licensed ReadMe.txt to learn how to activate the Assembly." & vbLf & "For more info about DataGridColumns .NET Assembly visit:" & vbLf & "http://www.vendor.example/DataGridColumns.htm", "DataGridColumns Assembly", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
        Catch ex As Exception
            ' Any exception anywhere in the check disposes the control without showing a message.
            Me.Dispose()
        End Try
    End Sub

    Public Enum States
        Normal
        MouseOn
        Clicked
    End Enum
    Public Enum ImageAligns
        Left
        Top
        Bottom
        Right
    End Enum
    Public Structure Pilot
        Dim Length As DataGridCell
        Dim BackColor As Color
        Dim ForeColor As Color
        Dim Enabled As Boolean
        Dim Width As Integer, Height As Integer
        Dim Visible As Boolean
    End Structure
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting a new image repaints at once; the control only holds the reference and never
    ''' disposes the image.
    ''' </summary>
    Public Property Image() As Image
        Get
            Return _Image
        End Get
        Set(ByVal Value As Image)
            _Image = Value
            Invalidate()
        End Set
    End Property
    Public Property ImageAlign() As XPButton.ImageAligns
        Get
            Return _ImageAlign
        End Get
        Set(ByVal Value As XPButton.ImageAligns)
            _ImageAlign = Value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Returning False keeps the framework from asking for focus rectangles; focus shows instead
    ''' through the full-brightness image in OnPaint.
    ''' </summary>
    Protected Overrides ReadOnly Property ShowFocusCues() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' GDI objects are released only on an explicit Dispose, not on finalization.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then ReleaseColors()
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Releases the brushes and pens SetColor made, before it makes new ones and on Dispose.
    ''' </summary>
    Private Sub ReleaseColors()
        ' The array is built from the fields' current values, and Nothing entries are skipped, so
        ' this also works before SetColor has run.
        For Each made As IDisposable In New IDisposable() {BorderBrush00, BorderBrush01, BorderBrush02, BorderBrush03, BorderBrush05, _
                FillBrush01, FillBrush02, FillBrush03, OuterPen01, OuterPen02, OuterPen03, OuterPen04, OuterPen05, InnerPen03, InnerPen04, _
                InnerPen06, InnerPen07, InnerPen08, InnerPen09, InnerPen10, InnerPen11, InnerPen12, InnerPen13, InnerPen14, InnerPen15, _
                InnerPen16, InnerPen17, InnerPen18, InnerPen19, InnerPen20, InnerPen21, InnerPen22}
            If made IsNot Nothing Then made.Dispose()
        Next
    End Sub
    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        state = States.MouseOn
        Invalidate()
        MyBase.OnMouseEnter(e)
    End Sub
    ''' <summary>
    ''' Leaving while the button is pressed also drops it straight back to Normal.
    ''' </summary>
    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        state = States.Normal
        Invalidate()
        MyBase.OnMouseLeave(e)
    End Sub
    ''' <summary>
    ''' Only the left button presses; Focus is taken so that Focused drives the image brightness and
    ''' later key handling.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            state = States.Clicked
            Focus()
            Invalidate()
        End If
        MyBase.OnMouseDown(e)
    End Sub
    ''' <summary>
    ''' Focus changes need a repaint because OnPaint draws the image at full brightness while
    ''' Focused.
    ''' </summary>
    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        Invalidate()
        MyBase.OnEnter(e)
    End Sub
    Protected Overrides Sub OnLeave(ByVal e As EventArgs)
        Invalidate()
        MyBase.OnLeave(e)
    End Sub
    ''' <summary>
    ''' Releasing returns to MouseOn rather than Normal because the pointer is still over the
    ''' control.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            state = States.MouseOn
            Invalidate()
        End If
        MyBase.OnMouseUp(e)
    End Sub
    ''' <summary>
    ''' Layout is computed first, then drawing. Example: w = 75, h = 23, no image, text 40 wide,
    ''' font height 13 gives TextLocation ((75 - 40) / 2, (23 - 13) / 2), and VB's Double-to-Integer
    ''' rounding to even turns 17.5 and 5 into (18, 5).
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim w As Integer = Width, h As Integer = Height
        Dim ImageX As Integer = 0, ImageY As Integer = 0
        ' SizeF.ToSize truncates, so the measured width is rounded down.
        Dim TextWidth As Integer = e.Graphics.MeasureString(Text, Font).ToSize().Width
        Dim TextLocation As Point

        Select Case _ImageAlign
            Case ImageAligns.Left
                If _Image Is Nothing Then
                    TextLocation = New Point((w - TextWidth) / 2, (h - Font.Height) / 2)
                ElseIf Text.Length = 0 Then
                    ImageX = (w - _Image.Width) / 2
                    ImageY = (h - _Image.Height) / 2
                    TextLocation = New Point(7 + _Image.Width + 7, (h - Font.Height) / 2)
                Else
                    ' 7-pixel margin, then the text follows the image after another 7-pixel gap: a
                    ' 16-pixel-wide image puts the text at x = 30.
                    ImageX = 7
                    ImageY = (h - _Image.Height) / 2
                    TextLocation = New Point(7 + _Image.Width + 7, (h - Font.Height) / 2)
                End If
            Case ImageAligns.Right
                If _Image Is Nothing Then
                    TextLocation = New Point((w - TextWidth) / 2, (h - Font.Height) / 2)
                ElseIf Text.Length = 0 Then
                    ImageX = (w - _Image.Width) / 2
                    ImageY = (h - _Image.Height) / 2
                    TextLocation = New Point(7 + _Image.Width + 7, (h - Font.Height) / 2)
                Else
                    ' The image sits 7 pixels in from the right edge and the text starts 7 pixels
                    ' from the left.
                    ImageX = w - 7 - _Image.Width
                    ImageY = (h - _Image.Height) / 2
                    TextLocation = New Point(7, (h - Font.Height) / 2)
                End If
            Case ImageAligns.Top
                If _Image Is Nothing Then
                    TextLocation = New Point((w - TextWidth) / 2, (h - Font.Height) / 2)
                ElseIf Text.Length = 0 Then
                    ImageX = (w - _Image.Width) / 2
                    ImageY = (h - _Image.Height) / 2
                    TextLocation = New Point(7 + _Image.Width + 7, (h - Font.Height) / 2)
                Else
                    ' Image 7 pixels from the top, text centred horizontally 7 pixels below the
                    ' image.
                    ImageX = (w - _Image.Width) / 2
                    ImageY = 7
                    TextLocation = New Point((w - TextWidth) / 2, 7 + _Image.Height + 7)
                End If
            Case ImageAligns.Bottom
                If _Image Is Nothing Then
                    TextLocation = New Point((w - TextWidth) / 2, (h - Font.Height) / 2)
                ElseIf Text.Length = 0 Then
                    ImageX = (w - _Image.Width) / 2
                    ImageY = (h - _Image.Height) / 2
                    TextLocation = New Point(7 + _Image.Width + 7, (h - Font.Height) / 2)
                Else
                    ' Image 7 pixels above the bottom edge, text centred horizontally at y = 7.
                    ImageX = (w - _Image.Width) / 2
                    ImageY = h - 7 - _Image.Height
                    TextLocation = New Point((w - TextWidth) / 2, 7)
                End If
        End Select

        e.Graphics.CompositingQuality = CompositingQuality.GammaCorrected

        ' Disabled look: flat fill, straight edges in InnerPen03, corner diagonals in InnerPen04
        ' and corner squares in FillBrush02, with the image greyed by ControlPaint.
        If Enabled = False Then
            e.Graphics.FillRectangle(FillBrush03, 2, 2, w - 4, h - 4)
            e.Graphics.DrawLine(InnerPen03, 3, 1, w - 4, 1)
            e.Graphics.DrawLine(InnerPen03, 3, h - 2, w - 4, h - 2)
            e.Graphics.DrawLine(InnerPen03, 1, 3, 1, h - 4)
            e.Graphics.DrawLine(InnerPen03, w - 2, 3, w - 2, h - 4)
            e.Graphics.DrawLine(InnerPen04, 1, 2, 2, 1)
            e.Graphics.DrawLine(InnerPen04, 1, h - 3, 2, h - 2)
            e.Graphics.DrawLine(InnerPen04, w - 2, 2, w - 3, 1)
            e.Graphics.DrawLine(InnerPen04, w - 2, h - 3, w - 3, h - 2)
            e.Graphics.FillRectangles(FillBrush02, arrBorder)
            If _Image IsNot Nothing Then ControlPaint.DrawImageDisabled(e.Graphics, Image, ImageX, ImageY, BackColor)
            e.Graphics.DrawString(Text, Font, SystemBrushes.ControlText, TextLocation.X, TextLocation.Y)
        Else
            ' The full-size BorderBrush00 fill comes first as a background; the state branch
            ' paints the face over it, and the shared frame is drawn last on top of both.
            e.Graphics.FillRectangle(BorderBrush00, New Rectangle(0, 0, w, h))
            Select Case state
                Case States.Normal
                    ' The face stops 5 pixels short of the bottom so the three shade lines at h -
                    ' 5, h - 4 and h - 3 and the right-hand lines at w - 4 and w - 3 fit below and
                    ' beside it.
                    e.Graphics.FillRectangle(BorderBrush01, 2, 2, w - 4, h - 7)
                    e.Graphics.DrawLine(OuterPen01, 2, h - 5, w - 2, h - 5)
                    e.Graphics.DrawLine(OuterPen02, 2, h - 4, w - 2, h - 4)
                    e.Graphics.DrawLine(OuterPen03, 2, h - 3, w - 2, h - 3)
                    e.Graphics.DrawLine(OuterPen04, w - 4, 4, w - 4, h - 5)
                    e.Graphics.DrawLine(OuterPen05, w - 3, 4, w - 3, h - 5)
                    If HasThemeBorder Then
                        e.Graphics.FillRectangles(BorderBrush02, arrGlossy)
                        e.Graphics.DrawLine(InnerPen06, 2, 2, w - 3, 2)
                        e.Graphics.DrawLine(InnerPen07, 2, 3, w - 3, 3)
                        e.Graphics.DrawLine(InnerPen08, 2, h - 4, w - 3, h - 4)
                        e.Graphics.DrawLine(InnerPen09, 2, h - 3, w - 3, h - 3)
                    End If
                ' The hover face always gets the glossy strips with its own brush, and its bottom
                ' lines end at w - 4 where Normal's reach w - 2.
                Case States.MouseOn
                    e.Graphics.FillRectangle(BorderBrush01, 2, 2, w - 4, h - 7)
                    e.Graphics.DrawLine(OuterPen01, 2, h - 5, w - 4, h - 5)
                    e.Graphics.DrawLine(OuterPen02, 2, h - 4, w - 4, h - 4)
                    e.Graphics.DrawLine(OuterPen03, 2, h - 3, w - 4, h - 3)
                    e.Graphics.DrawLine(OuterPen04, w - 4, 4, w - 4, h - 5)
                    e.Graphics.DrawLine(OuterPen05, w - 3, 4, w - 3, h - 5)
                    e.Graphics.FillRectangles(BorderBrush03, arrGlossy)
                    e.Graphics.DrawLine(InnerPen10, 2, 2, w - 3, 2)
                    e.Graphics.DrawLine(InnerPen11, 2, 3, w - 3, 3)
                    e.Graphics.DrawLine(InnerPen12, 2, h - 4, w - 3, h - 4)
                    e.Graphics.DrawLine(InnerPen13, 2, h - 3, w - 3, h - 3)
                Case States.Clicked
                    ' The pressed face starts at y = 4, and the dark lines at x = 2 and 3 plus new
                    ' top and bottom lines give a sunken edge.
                    e.Graphics.FillRectangle(BorderBrush05, 2, 4, w - 4, h - 8)
                    e.Graphics.DrawLine(InnerPen17, 2, 3, 2, h - 4)
                    e.Graphics.DrawLine(InnerPen18, 3, 3, 3, h - 4)
                    e.Graphics.DrawLine(InnerPen19, 2, 2, w - 3, 2)
                    e.Graphics.DrawLine(InnerPen20, 2, 3, w - 3, 3)
                    e.Graphics.DrawLine(InnerPen21, 2, h - 4, w - 3, h - 4)
                    e.Graphics.DrawLine(InnerPen22, 2, h - 3, w - 3, h - 3)
            End Select

            ' Frame order: corner diagonals, then one-pixel corner ticks, then straight edges,
            ' then the corner squares, each drawn over what came before.
            e.Graphics.DrawLine(InnerPen15, 1, 3, 3, 1)
            e.Graphics.DrawLine(InnerPen15, w - 2, 3, w - 4, 1)
            e.Graphics.DrawLine(InnerPen15, 1, h - 4, 3, h - 2)
            e.Graphics.DrawLine(InnerPen15, w - 2, h - 4, w - 4, h - 2)

            e.Graphics.DrawLine(InnerPen16, 1, 2, 2, 1)
            e.Graphics.DrawLine(InnerPen16, 1, h - 3, 2, h - 2)
            e.Graphics.DrawLine(InnerPen16, w - 2, 2, w - 3, 1)
            e.Graphics.DrawLine(InnerPen16, w - 2, h - 3, w - 3, h - 2)

            e.Graphics.DrawLine(InnerPen14, 3, 1, w - 4, 1)
            e.Graphics.DrawLine(InnerPen14, 3, h - 2, w - 4, h - 2)
            e.Graphics.DrawLine(InnerPen14, 1, 3, 1, h - 4)
            e.Graphics.DrawLine(InnerPen14, w - 2, 3, w - 2, h - 4)
            e.Graphics.FillRectangles(FillBrush01, arrBorder)
            If _Image IsNot Nothing Then
                ' The image is drawn unchanged while hovered or focused; otherwise it goes through
                ' ImageAttributes with gamma 0.6.
                If (state = States.MouseOn) Or Focused Then
                    e.Graphics.DrawImage(Image, ImageX, ImageY)
                Else
                    Dim attributes As New ImageAttributes
                    attributes.SetGamma(0.6)
                    Dim imageBounds As New Rectangle(ImageX, ImageY, Image.Width, Image.Height)
                    e.Graphics.DrawImage(_Image, imageBounds, 0, 0, Image.Width, Image.Height, GraphicsUnit.Pixel, attributes)
                    attributes.Dispose()
                End If
            End If
            e.Graphics.DrawString(Text, Font, SystemBrushes.ControlText, TextLocation.X, TextLocation.Y)
        End If
    End Sub
    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        ' Clicking resets a pressed button to Normal rather than MouseOn.
        If state = States.Clicked Then
            state = States.Normal
            Invalidate()
        End If
        ' A button with no result leaves the form's DialogResult untouched.
        If _dr <> DialogResult.None Then
            ' Needs the control to sit on a form whenever DialogResult is not None, since the
            ' result is written onto FindForm's value.
            Dim frm As Form = FindForm()
            frm.DialogResult = _dr
        End If
        MyBase.OnClick(e)
    End Sub
    ''' <summary>
    ''' Rebuilds all size-dependent geometry: side strips, corner squares, the clipping region and,
    ''' through SetColor, the brushes.
    ''' </summary>
    Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
        Dim w As Integer = Width, h As Integer = Height
        Bounds = New Rectangle(Left, Top, w, h)
        arrGlossy(0) = New Rectangle(2, 4, 2, h - 8)
        arrGlossy(1) = New Rectangle(w - 4, 4, 2, h - 8)
        arrBorder(0) = New Rectangle(2, 1, 2, 2)
        arrBorder(1) = New Rectangle(1, 2, 2, 2)
        arrBorder(2) = New Rectangle(w - 4, 1, 2, 2)
        arrBorder(3) = New Rectangle(w - 3, 2, 2, 2)
        arrBorder(4) = New Rectangle(2, h - 3, 2, 2)
        arrBorder(5) = New Rectangle(1, h - 4, 2, 2)
        arrBorder(6) = New Rectangle(w - 4, h - 3, 2, 2)
        arrBorder(7) = New Rectangle(w - 3, h - 4, 2, 2)
        ' Twelve points trace the outline with each corner cut by one pixel; for w = 75, h = 23 it
        ' runs (1,0), (74,0), (74,1), (75,1), (75,22) and so on around.
        Dim outline(11) As Point
        outline(0) = New Point(1, 0)
        outline(1) = New Point(w - 1, 0)
        outline(2) = New Point(w - 1, 1)
        outline(3) = New Point(w, 1)
        outline(4) = New Point(w, h - 1)
        outline(5) = New Point(w - 1, h - 1)
        outline(6) = New Point(w - 1, h)
        outline(7) = New Point(1, h)
        outline(8) = New Point(1, h - 1)
        outline(9) = New Point(0, h - 1)
        outline(10) = New Point(0, 1)
        outline(11) = New Point(1, 1)
        Dim path As New GraphicsPath
        path.AddLines(outline)
        ' The old region is disposed only after the new one is assigned, so the control never
        ' holds a disposed region.
        Dim oldRegion As Region = Region
        Region = New Region(path)
        path.Dispose()
        If oldRegion IsNot Nothing Then oldRegion.Dispose()

        ' BackColor is forced to the system Window colour on every parent change and resize,
        ' replacing any value set earlier.
        BackColor = Color.FromKnownColor(System.Drawing.KnownColor.Window)

        ' SetColor reads Width and Height, so it must run after the control has its final size.
        SetColor()
        MyBase.OnParentChanged(e)
    End Sub
    Protected Overrides Sub OnKeyDown(ByVal ke As KeyEventArgs)
        ' Enter only mimics a left press at (2, 2) through OnMouseDown, which sets Clicked, takes
        ' focus and repaints.
        If ke.KeyData = Keys.Enter Then OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, 2, 2, 0))
        MyBase.OnKeyDown(ke)
    End Sub
    Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
        MyBase.OnKeyUp(e)
    End Sub
    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        ' Bounds is reassigned from the current values, and OnParentChanged then rebuilds the
        ' region, rectangles and brushes for the new size.
        Bounds = New Rectangle(Left, Top, Width, Height)
        OnParentChanged(e)
        Invalidate()
        MyBase.OnResize(e)
    End Sub
    Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
        ' IsMnemonic matches charCode against the &-marked character in Text; PerformClick then
        ' fires only if the control can be selected.
        If Control.IsMnemonic(charCode, Text) Then
            PerformClick()
            Return True
        End If
        Return MyBase.ProcessMnemonic(charCode)
    End Function

    Protected Overrides Function ProcessKeyPreview(ByRef m As System.Windows.Forms.Message) As Boolean
        ' Stores the previewed message's WParam, which is the key code for key messages; returning
        ' False lets normal key processing continue.
        Me.PreProcessKey = m.WParam.ToInt32()
        Return False
    End Function

    Private Sub SetColor()

        Dim colors As New ColorInterface
        ' The previous brushes and pens are released before new ones replace them, since this runs
        ' on every resize and parent change.
        ReleaseColors()
        ' Each gradient brush gets the rectangle OnPaint fills or strokes with it, so the gradient
        ' spans that area; for example, BorderBrush01 uses (2, 2, w - 5, h - 7) for a face filled
        ' at (2, 2, w - 4, h - 7).
        BorderBrush00 = colors.Brush00(New Rectangle(0, 0, Width, Height))
        BorderBrush02 = colors.Brush02(New Rectangle(2, 3, Width - 4, Height - 7))
        BorderBrush03 = colors.Brush03(New Rectangle(2, 3, Width - 4, Height - 7))
        FillBrush01 = colors.Brush04()
        InnerPen06 = colors.Pen06()
        InnerPen07 = colors.Pen07()
        InnerPen08 = colors.Pen08()
        InnerPen09 = colors.Pen09()
        InnerPen10 = colors.Pen10()
        InnerPen11 = colors.Pen11()
        InnerPen12 = colors.Pen12()
        InnerPen13 = colors.Pen13()
        InnerPen14 = colors.Pen14()
        InnerPen15 = colors.Pen15()
        InnerPen16 = colors.Pen16()

        FillBrush02 = colors._Brush01()
        FillBrush03 = colors._Brush02()


        InnerPen03 = colors._Pen01()
        InnerPen04 = colors._Pen02()


        BorderBrush01 = colors.Brush01(New Rectangle(2, 2, Width - 5, Height - 7))
        BorderBrush05 = colors.Brush05(New Rectangle(2, 2, Width - 5, Height - 7))


        OuterPen01 = colors.Pen01()
        OuterPen02 = colors.Pen02()
        OuterPen03 = colors.Pen03()
        OuterPen04 = colors.Pen04(New Rectangle(Width - 3, 4, 1, Height - 5))
        OuterPen05 = colors.Pen05(New Rectangle(Width - 2, 4, 1, Height - 5))
        InnerPen17 = colors.Pen17(New Rectangle(2, 3, Width - 4, Height - 7))
        InnerPen18 = colors.Pen18(New Rectangle(3, 3, Width - 4, Height - 7))
        InnerPen19 = colors.Pen19()
        InnerPen20 = colors.Pen20()
        InnerPen21 = colors.Pen21()
        InnerPen22 = colors.Pen22()
    End Sub
    ''' <summary>
    ''' OnClick copies this value to the parent form when it is not None.
    ''' </summary>
    Public Property DialogResult() As DialogResult Implements IButtonControl.DialogResult
        Get
            Return _dr
        End Get
        Set(ByVal Value As DialogResult)
            _dr = Value
        End Set
    End Property
    ''' <summary>
    ''' Called through IButtonControl to mark the button as default or not; this toggles the glossy
    ''' border in the Normal state and repaints.
    ''' </summary>
    Public Sub NotifyDefault(ByVal value As Boolean) Implements IButtonControl.NotifyDefault
        HasThemeBorder = value
        Invalidate()
    End Sub
    Public Sub PerformClick() Implements IButtonControl.PerformClick
        ' Only a selectable control runs OnClick, which resets the pressed state, applies
        ' DialogResult and raises Click, just as a mouse click does.
        If CanSelect Then OnClick(EventArgs.Empty)
    End Sub
#End Region

End Class
