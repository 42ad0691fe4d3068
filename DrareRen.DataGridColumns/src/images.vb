''' <summary>
''' Images held in strings, for frmFind's buttons. ReplGif is a blank placeholder.
''' </summary>
Public Class images

    ''' <summary>
    ''' A blank 1x1 transparent GIF.
    ''' </summary>
    Public ReadOnly ReplGif As String = "GIF89a" & Chr(1) & Chr(0) & Chr(1) & Chr(0) & Chr(128) & Chr(0) & Chr(0) & Chr(255) & Chr(255) & Chr(255) & Chr(0) & Chr(0) & Chr(0) & _
        Chr(33) & Chr(249) & Chr(4) & Chr(1) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(44) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(1) & Chr(0) & Chr(1) & Chr(0) & Chr(0) & _
        Chr(2) & Chr(2) & Chr(68) & Chr(1) & Chr(0) & Chr(59)

    ''' <summary>
    ''' Turns an image held in a string into an Image, as frmDG's getImg does: the characters
    ''' come from Chr(), so they go back to bytes through the same ANSI code page.
    ''' </summary>
    Public Function StringImage(ByVal Pict As String) As Image
        Dim ansi As System.Text.Encoding = System.Text.Encoding.GetEncoding(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage)
        Return Image.FromStream(New System.IO.MemoryStream(ansi.GetBytes(Pict)))
    End Function

End Class
