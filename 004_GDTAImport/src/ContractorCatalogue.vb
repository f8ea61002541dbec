' infos to identify catalogues in the product map
Friend Class ContractorCatalogue
    Public CatalogId As String
    Public contractor As GACDTA.InventoryService.Contractor
    Public CatalogName As String
    Public Name As String
    Public MasterCatalogId As String
    ''' <summary>
    ''' masterCatalogId is optional and stays Nothing when omitted.
    ''' </summary>
    Public Sub New(ByVal contractor As GACDTA.InventoryService.Contractor, ByVal catalogId As String, ByVal catalogName As String, Optional ByVal masterCatalogId As String = Nothing)
        Me.CatalogId = catalogId
        Me.CatalogName = catalogName
        Me.contractor = contractor
        ' Needs at least one entry in contractor.Name. E.g. contractor name "Alpine" and
        ' catalogue "Winter" give "[Alpine-Winter]". Without a contractor (one the inventory
        ' service does not know) it stays Nothing.
        If contractor IsNot Nothing Then
            Me.Name = "[" & contractor.Name(0).Text & "-" & catalogName & "]"
        End If
        Me.MasterCatalogId = masterCatalogId
    End Sub
End Class
