''' <summary>
''' Enums of the CRM library.
''' </summary>
Public Class GDeclaration

    ''' <summary>The work tables of payment orders (GGGCLient.GetPaymentTableName).</summary>
    Public Enum EPaymentOrderWorkTable
        EPOWTRegleT = 0
    End Enum

    ''' <summary>Where an order part stands (SOOrder.WorkTable): booked on the web, taken over by a sale point, cancelled, past.</summary>
    Public Enum EOrderWorkTable
        EOrderW_WebBOturl = 0
        EOrderW_TransferedFromWeb = 1
        EOrderW_LogCanceledOrder = 2
        EOrderW_PastDate = 3
    End Enum

End Class
