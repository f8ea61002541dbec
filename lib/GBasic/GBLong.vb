''' <summary>
''' A whole number.
''' </summary>
Public Class GBLong
    Public Property Value() As Integer
End Class
