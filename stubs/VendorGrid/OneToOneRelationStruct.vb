' Stand-in for the vendor's forms library (SkiData.Windows.Forms), which can't be had here:
' a combo item pairing a value with the text the combo shows.

Public Class OneToOneRelationStruct
    Public Value As Object
    Public Text As String

    Public Sub New(ByVal Value As Object, ByVal Text As String)
        Me.Value = Value
        Me.Text = Text
    End Sub

    Public Overrides Function ToString() As String
        Return Text
    End Function
End Class
