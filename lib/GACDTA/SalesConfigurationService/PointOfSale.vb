Namespace SalesConfigurationService

    ''' <summary>
    ''' A point of sale as the contractor's sales configuration service knows it.
    ''' </summary>
    Public Class PointOfSale
        Public Property Id As String
        Public Property Name As String
    End Class

    ''' <summary>
    ''' Client of the contractor's sales configuration service (its points of sale are read
    ''' through GAccessControlDTA.GetPointOfSaleByName).
    ''' </summary>
    Public Class SkidataSalesConfigurationService
    End Class

End Namespace
