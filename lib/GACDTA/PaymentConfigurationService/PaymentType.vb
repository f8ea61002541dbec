Namespace PaymentConfigurationService

    ''' <summary>
    ''' A payment type as the contractor's payment configuration service knows it.
    ''' </summary>
    Public Class PaymentType
        Public Property Id As String
        Public Property ShortName As String
    End Class

End Namespace
