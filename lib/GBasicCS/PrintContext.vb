''' <summary>
''' Measures text as it will be printed.
''' </summary>
Public Class PrintContext
    ''' <summary>
    ''' Size of the text in the given font, in points.
    ''' </summary>
    Public Shared Function GetTextExtent(ByVal text As String, ByVal size As Single, ByVal angle As Integer, ByVal fontName As String, ByVal style As FontStyle) As SizeF
        If size <= 0 Then size = 1
        Using bmp As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bmp), f As New Font(If(String.IsNullOrEmpty(fontName), FontFamily.GenericSansSerif.Name, fontName), size, style, GraphicsUnit.Point)
            g.PageUnit = GraphicsUnit.Point
            Return g.MeasureString(If(text, String.Empty), f)
        End Using
    End Function
End Class
