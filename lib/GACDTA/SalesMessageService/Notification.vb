Namespace SalesMessageService

    ''' <summary>
    ''' A message of the contractor for the points of sale, valid over a period.
    ''' </summary>
    Public Class Notification
        Public Property Id As String
        Public Property Name As String
        Public Property Description As LocalizedText()
        Public Property Severity As SeverityTypeEnum
        Public Property ValidFrom As Date
        Public Property ValidTo As Date
        Public Property Recipients As String()
    End Class

    Public Enum SeverityTypeEnum
        Info
        Warning
        [Error]
    End Enum

End Namespace
