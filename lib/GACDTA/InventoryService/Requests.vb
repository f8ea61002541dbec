Namespace InventoryService

    ''' <summary>
    ''' GetCatalogInfosRequest has no members; the client's GetCatalogInfos calls the server without
    ''' reading it.
    ''' </summary>
    Public Class GetCatalogInfosRequest
    End Class

    Public Class GetContractorRequest
        Public Property ContractorId As String
    End Class

    Public Class GetCatalogVersionRequest
        Public Property CatalogId As String
    End Class

    Public Class GetCatalogVersionResponse
        ''' <summary>
        ''' The version is a plain integer, which the client copies from the server without any
        ''' deserialization.
        ''' </summary>
        Public Property Version As Integer
    End Class

    Public Class GetCatalogRequest
        Public Property CatalogId As String
        Public Property IncludeSpecialUseCase As Boolean
        ''' <summary>
        ''' This flag uses the XmlSerializer convention: IncludeSpecialUseCase is written only while
        ''' the flag is True.
        ''' </summary>
        <XmlIgnore> Public Property IncludeSpecialUseCaseSpecified As Boolean
    End Class

    Public Class GetCatalogResponse
        Public Property Catalog As Catalog
    End Class

    Public Class GetPriceListRequest
        Public Property PriceListId As String
    End Class

    Public Class GetPriceListResponse
        Public Property PriceList As PriceList
    End Class

    Public Class GetTicketMediaProductAssignmentsRequest
        Public Property CatalogId As String
    End Class

    Public Class GetAttributeTypesRequest
        Public Property CatalogId As String
    End Class

    Public Class GetAttributeTypesResponse
        Public Property AttributeTypes As AttributeType()
    End Class

End Namespace
