''' <summary>
''' A ticket to be made from a catalogue product for one consumer and one price category: the
''' codes it gets and the references that tie it back to the catalogue, before it is written
''' as a GData ticket.
''' </summary>
Friend Class DTicket
    Public Code As New GBasic.GBString
    Public CompanyCode As New GBasic.GBString
    Public MinUnit As Short
    Public MaxUnit As Short
    Public CustomerType_Code As New GBasic.GBString
    Public CustomerType_CompanyCode As New GBasic.GBString
    Public ProductType_Code As New GBasic.GBString
    Public ProductType_CompanyCode As New GBasic.GBString
    Public Unit_Code As New GBasic.GBString
    Public Unit_CompanyCode As New GBasic.GBString
    Public Support_Code As New GBasic.GBString
    Public Support_CompanyCode As New GBasic.GBString
    Public Printable As New GBasic.GBBoolean
    Public UsedForStock As New GBasic.GBBoolean
    Public TomorrowSaleAllowed As New GBasic.GBBoolean
    Public PriceGroup_Code As String
    Public PriceGroup_CompanyCode As String
    Public PriceGroup_ExternalRef As String
    Public Consumer_ExternalRef As String
    Public Product_ExternalRef As String
    Public Validity_ExternalRef As String
    Public LinkedTickets As New GBasic.GGenericCollection(Of GACDTA.InventoryService.AdditionalProductItem)
    Public MI_ExternalRefs As New List(Of ProductAttribute)

    ''' <summary>
    ''' A copy whose values and lists can be changed without changing this one.
    ''' </summary>
    Public Function Clone() As Object
        Dim c As DTicket = CType(MemberwiseClone(), DTicket)
        c.Code = New GBasic.GBString(Code.Value) : c.CompanyCode = New GBasic.GBString(CompanyCode.Value)
        c.CustomerType_Code = New GBasic.GBString(CustomerType_Code.Value) : c.CustomerType_CompanyCode = New GBasic.GBString(CustomerType_CompanyCode.Value)
        c.ProductType_Code = New GBasic.GBString(ProductType_Code.Value) : c.ProductType_CompanyCode = New GBasic.GBString(ProductType_CompanyCode.Value)
        c.Unit_Code = New GBasic.GBString(Unit_Code.Value) : c.Unit_CompanyCode = New GBasic.GBString(Unit_CompanyCode.Value)
        c.Support_Code = New GBasic.GBString(Support_Code.Value) : c.Support_CompanyCode = New GBasic.GBString(Support_CompanyCode.Value)
        c.Printable = New GBasic.GBBoolean(Printable.Value) : c.UsedForStock = New GBasic.GBBoolean(UsedForStock.Value)
        c.TomorrowSaleAllowed = New GBasic.GBBoolean(TomorrowSaleAllowed.Value)
        c.LinkedTickets = New GBasic.GGenericCollection(Of GACDTA.InventoryService.AdditionalProductItem)
        For Each item As GACDTA.InventoryService.AdditionalProductItem In LinkedTickets
            c.LinkedTickets.Add(item)
        Next
        c.MI_ExternalRefs = New List(Of ProductAttribute)(MI_ExternalRefs)
        Return c
    End Function
End Class
