Imports System.Drawing.Drawing2D

''' <summary>
''' The brushes and pens XPButton paints with: the colours of an XP-style button's face, border,
''' hover and pressed shades, and its disabled grey. Gradient brushes and pens run over the
''' rectangle passed in.
''' </summary>
Public Class ColorInterface

    ''' <summary>
    ''' A gradient over the rectangle, top to bottom. A zero or negative size
    ''' (a button not yet laid out) is taken as 1 pixel, which LinearGradientBrush needs.
    ''' </summary>
    Private Function Gradient(ByVal r As Rectangle, ByVal fromColor As Color, ByVal toColor As Color) As LinearGradientBrush
        r = New Rectangle(r.X, r.Y, Math.Max(1, r.Width), Math.Max(1, r.Height))
        Return New LinearGradientBrush(r, fromColor, toColor, LinearGradientMode.Vertical)
    End Function

    ' Face and surround
    Public Function Brush00(ByVal r As Rectangle) As LinearGradientBrush
        Return Gradient(r, Color.FromArgb(255, 255, 255), Color.FromArgb(236, 233, 216))
    End Function
    Public Function Brush01(ByVal r As Rectangle) As LinearGradientBrush
        Return Gradient(r, Color.FromArgb(255, 255, 255), Color.FromArgb(240, 240, 234))
    End Function
    ' Glossy edges of the default button
    Public Function Brush02(ByVal r As Rectangle) As LinearGradientBrush
        Return Gradient(r, Color.FromArgb(186, 211, 245), Color.FromArgb(137, 173, 228))
    End Function
    ' Glossy edges on hover
    Public Function Brush03(ByVal r As Rectangle) As LinearGradientBrush
        Return Gradient(r, Color.FromArgb(253, 216, 137), Color.FromArgb(248, 178, 48))
    End Function
    ' Pressed face
    Public Function Brush05(ByVal r As Rectangle) As LinearGradientBrush
        Return Gradient(r, Color.FromArgb(229, 228, 221), Color.FromArgb(242, 241, 238))
    End Function
    ' Rounded corners of the border
    Public Function Brush04() As SolidBrush
        Return New SolidBrush(Color.FromArgb(122, 149, 168))
    End Function
    ' Disabled corners and face
    Public Function _Brush01() As SolidBrush
        Return New SolidBrush(Color.FromArgb(216, 213, 199))
    End Function
    Public Function _Brush02() As SolidBrush
        Return New SolidBrush(Color.FromArgb(245, 244, 234))
    End Function

    ' Shade along the bottom of the face
    Public Function Pen01() As Pen
        Return New Pen(Color.FromArgb(236, 235, 230))
    End Function
    Public Function Pen02() As Pen
        Return New Pen(Color.FromArgb(226, 223, 214))
    End Function
    Public Function Pen03() As Pen
        Return New Pen(Color.FromArgb(214, 208, 197))
    End Function
    ' Shade along the right of the face
    Public Function Pen04(ByVal r As Rectangle) As Pen
        Return New Pen(Gradient(r, Color.FromArgb(236, 235, 230), Color.FromArgb(226, 223, 214)))
    End Function
    Public Function Pen05(ByVal r As Rectangle) As Pen
        Return New Pen(Gradient(r, Color.FromArgb(226, 223, 214), Color.FromArgb(214, 208, 197)))
    End Function
    ' Default button's inner lines, top to bottom
    Public Function Pen06() As Pen
        Return New Pen(Color.FromArgb(206, 231, 255))
    End Function
    Public Function Pen07() As Pen
        Return New Pen(Color.FromArgb(188, 212, 246))
    End Function
    Public Function Pen08() As Pen
        Return New Pen(Color.FromArgb(137, 173, 228))
    End Function
    Public Function Pen09() As Pen
        Return New Pen(Color.FromArgb(105, 130, 238))
    End Function
    ' Hover inner lines, top to bottom
    Public Function Pen10() As Pen
        Return New Pen(Color.FromArgb(255, 240, 207))
    End Function
    Public Function Pen11() As Pen
        Return New Pen(Color.FromArgb(253, 216, 137))
    End Function
    Public Function Pen12() As Pen
        Return New Pen(Color.FromArgb(248, 178, 48))
    End Function
    Public Function Pen13() As Pen
        Return New Pen(Color.FromArgb(229, 151, 0))
    End Function
    ' Border and its rounded corners
    Public Function Pen14() As Pen
        Return New Pen(Color.FromArgb(0, 60, 116))
    End Function
    Public Function Pen15() As Pen
        Return New Pen(Color.FromArgb(85, 122, 162))
    End Function
    Public Function Pen16() As Pen
        Return New Pen(Color.FromArgb(170, 193, 214))
    End Function
    ' Pressed shadow at the left
    Public Function Pen17(ByVal r As Rectangle) As Pen
        Return New Pen(Gradient(r, Color.FromArgb(209, 204, 193), Color.FromArgb(220, 216, 207)))
    End Function
    Public Function Pen18(ByVal r As Rectangle) As Pen
        Return New Pen(Gradient(r, Color.FromArgb(220, 216, 207), Color.FromArgb(229, 228, 221)))
    End Function
    ' Pressed lines, top to bottom
    Public Function Pen19() As Pen
        Return New Pen(Color.FromArgb(209, 204, 193))
    End Function
    Public Function Pen20() As Pen
        Return New Pen(Color.FromArgb(220, 216, 207))
    End Function
    Public Function Pen21() As Pen
        Return New Pen(Color.FromArgb(234, 233, 227))
    End Function
    Public Function Pen22() As Pen
        Return New Pen(Color.FromArgb(242, 241, 238))
    End Function
    ' Disabled border and corners
    Public Function _Pen01() As Pen
        Return New Pen(Color.FromArgb(201, 199, 186))
    End Function
    Public Function _Pen02() As Pen
        Return New Pen(Color.FromArgb(216, 213, 199))
    End Function

End Class
