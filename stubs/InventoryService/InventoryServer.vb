' Stand-in for the contractor's remote DTA inventory service, which can't be had here. It answers
' the inventory calls from a local catalogue file instead of a server: an XML file whose root
' <Inventory> holds the data contracts in their own serialized form:
'   <Contractors><Contractor>...</Contractor></Contractors>
'   <CatalogInfos><CatalogInfo>...</CatalogInfo></CatalogInfos>
'   <Catalogs><Catalog><Id>..</Id><Version>..</Version>...</Catalog></Catalogs>
'   <PriceLists><PriceList><Id>..</Id>...</PriceList></PriceLists>
'   <TicketMediaProductAssignments CatalogId="..">...</TicketMediaProductAssignments>
'   <PointsOfSale><PointOfSale><Name>..</Name></PointOfSale></PointsOfSale>  (sales configuration)
' The file is read at each call, so a file replaced by a newer catalogue version is seen at once.

''' <summary>
''' The inventory service at one address: the path (or file: URI) of a catalogue file. Each call
''' returns the element that answers it, for the client to deserialize, or Nothing.
''' </summary>
Public Class InventoryServer
    Private ReadOnly FileName As String

    Public Sub New(ByVal url As String)
        If String.IsNullOrEmpty(url) Then Throw New ArgumentException("No inventory service address configured")
        If url.StartsWith("file:", StringComparison.OrdinalIgnoreCase) Then url = New Uri(url).LocalPath
        FileName = url
    End Sub

    Private Function Load() As XmlDocument
        If Not IO.File.Exists(FileName) Then Throw New IO.FileNotFoundException("Inventory service unreachable: no catalogue file", FileName)
        Dim doc As New XmlDocument
        doc.Load(FileName)
        Return doc
    End Function

    Private Function Find(ByVal path As String) As XmlElement
        Return CType(Load().SelectSingleNode(path), XmlElement)
    End Function

    Private Shared Function Quote(ByVal value As String) As String
        Return "'" & value & "'"
    End Function

    Private Function FindCatalog(ByVal catalogId As String) As XmlElement
        Dim cat As XmlElement = Find("/Inventory/Catalogs/Catalog[Id=" & Quote(catalogId) & "]")
        If cat Is Nothing Then Throw New ArgumentException("Unknown catalogue " & catalogId)
        Return cat
    End Function

    Public Function GetCatalogInfos() As XmlElement
        Return Find("/Inventory/CatalogInfos")
    End Function

    Public Function GetContractor(ByVal contractorId As String) As XmlElement
        Return Find("/Inventory/Contractors/Contractor[Id=" & Quote(contractorId) & "]")
    End Function

    ''' <summary>
    ''' The catalogue's version number; 0 when the file gives none.
    ''' </summary>
    Public Function GetCatalogVersion(ByVal catalogId As String) As Integer
        Dim version As XmlNode = FindCatalog(catalogId).SelectSingleNode("Version")
        If version Is Nothing Then Return 0
        Return Integer.Parse(version.InnerText.Trim, Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Function GetCatalog(ByVal catalogId As String) As XmlElement
        Return FindCatalog(catalogId)
    End Function

    Public Function GetAttributeTypes(ByVal catalogId As String) As XmlElement
        Return CType(FindCatalog(catalogId).SelectSingleNode("AttributeTypes"), XmlElement)
    End Function

    Public Function GetPriceList(ByVal priceListId As String) As XmlElement
        Return Find("/Inventory/PriceLists/PriceList[Id=" & Quote(priceListId) & "]")
    End Function

    Public Function GetPointOfSale(ByVal name As String) As XmlElement
        Return Find("/Inventory/PointsOfSale/PointOfSale[Name=" & Quote(name) & "]")
    End Function

    Public Function GetTicketMediaProductAssignments(ByVal catalogId As String) As XmlElement
        FindCatalog(catalogId)
        Return Find("/Inventory/TicketMediaProductAssignments[@CatalogId=" & Quote(catalogId) & "]")
    End Function
End Class
