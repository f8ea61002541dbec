Namespace SalesMessageService

    ''' <summary>
    ''' A text in one language; the language code is the service's (e.g. "fr-CH").
    ''' </summary>
    Public Class LocalizedText
        Public Property LanguageCode As String
        Public Property Text As String
    End Class

End Namespace
