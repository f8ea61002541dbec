''' <summary>
''' One choice of a list: its code, the suffix that completes the key (a company code, ...) and
''' the label shown.
''' </summary>
Public Class GItem
    Public Property Code() As String
    Public Property Suffix() As String
    Public Property Label() As String

    Public Sub New(ByVal Code As String, ByVal Suffix As String, ByVal Label As String)
        Me.Code = Code
        Me.Suffix = Suffix
        Me.Label = Label
    End Sub
End Class
