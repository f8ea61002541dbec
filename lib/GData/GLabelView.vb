''' <summary>A label in one language (LocalizedLabel rows; FindBestLabel's answer).</summary>
Public Class GLabelView
    Public Label As String = ""
    Public Language As GDeclaration.EListLanguage = GDeclaration.EListLanguage.NoLng

    Public Sub New()
    End Sub

    Public Sub New(ByVal Label As String, ByVal Language As GDeclaration.EListLanguage)
        Me.Label = Label
        Me.Language = Language
    End Sub
End Class

''' <summary>The label of a price group in one language.</summary>
Public Class GPILabel
    Inherits GLabelView
End Class
