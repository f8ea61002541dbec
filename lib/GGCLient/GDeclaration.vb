''' <summary>
''' Enums of the CRM library.
''' </summary>
Public Class GDeclaration

    ''' <summary>The work tables of payment orders (GGGCLient.GetPaymentTableName).</summary>
    Public Enum EPaymentOrderWorkTable
        EPOWTRegleT = 0
    End Enum

End Class
