''' <summary>
''' A whole number.
''' </summary>
Public Class GBLong
    Public Property Value() As Integer

    Public Sub New()
    End Sub

    Public Sub New(ByVal value As Integer)
        Me.Value = value
    End Sub
End Class
