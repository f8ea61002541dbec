''' <summary>
''' One text of the message database: its code within a domain and the text.
''' </summary>
Public Class GMessage
    Public Property Domain() As Integer
    Public Property Code() As Integer
    Public Property Message() As String = String.Empty
End Class
