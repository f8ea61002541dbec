''' <summary>
''' The device layer: printers, encoders and readers of the sale point.
''' </summary>
Public Class GGDevice

    ''' <summary>
    ''' A field style (bits: 1 reverse video, 2 bold, 4 underline, 8 italic) as a font style.
    ''' </summary>
    Public Shared Function ConvertGDevStyleToFontStyle(ByVal Style As Integer) As System.Drawing.FontStyle
        Dim fs As System.Drawing.FontStyle = System.Drawing.FontStyle.Regular
        If (Style And 2) <> 0 Then fs = fs Or System.Drawing.FontStyle.Bold
        If (Style And 4) <> 0 Then fs = fs Or System.Drawing.FontStyle.Underline
        If (Style And 8) <> 0 Then fs = fs Or System.Drawing.FontStyle.Italic
        Return fs
    End Function

End Class
