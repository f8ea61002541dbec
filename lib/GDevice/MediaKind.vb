''' <summary>
''' A ticket medium kind, as a value that a support type holds.
''' </summary>
Public Class MediaKind
    Public Property Value As MediaKindEnum

    Public Shared ReadOnly Property SwatchGlove As New MediaKind(MediaKindEnum.SwatchGlove)

    Public Sub New()
    End Sub

    Public Sub New(ByVal value As MediaKindEnum)
        Me.Value = value
    End Sub
End Class
