''' <summary>
''' The DTA access control: the sale point sells the products of contractors' catalogues and
''' asks their services (inventory, sales configuration) at the configured address.
''' </summary>
Public Class GAccessControlDTA
    Inherits GSDControl.GAccessControl

    ''' <summary>
    ''' The company-wide ticket groups that the importer files each product into.
    ''' </summary>
    Public Const Merchandize_Group As String = "DTA_Merchandize"
    Public Const PaperTicket_Group As String = "DTA_PaperTicket"
    Public Const Controlled_Group As String = "DTA_Controlled"
    Public Const Package_Group As String = "DTA_Package"

    ''' <summary>
    ''' What a sale item is in the catalogue it comes from.
    ''' </summary>
    Public Enum ProductObjectTypeEnum
        Product
        MainProduct
        AdditionalProduct
        Package
    End Enum

    ''' <summary>
    ''' The catalogue's own id in an external reference (catalogue id, then id).
    ''' </summary>
    Public Shared Function GetIdFromExternalRef(ByVal ExternalRef As String) As String
        Return GBasic.GGBasic.GetCodeFromId(ExternalRef).Value
    End Function

    ''' <summary>
    ''' The catalogue id in an external reference.
    ''' </summary>
    Public Shared Function GetContractorCatalogueIdFromExternalRef(ByVal ExternalRef As String) As String
        Return GBasic.GGBasic.GetCompanyCodeFromId(ExternalRef).Value
    End Function

    ''' <summary>
    ''' The DTA connection settings; Nothing when none are stored.
    ''' </summary>
    Public Function FindConfig() As GCConfig
        Return GCConfig.Read()
    End Function

    ''' <summary>
    ''' The client of the inventory service at the configured address.
    ''' </summary>
    Public Shared Function GetInventoryService() As InventoryService.SkidataInventoryServicev16
        Dim cfg As GCConfig = GCConfig.Read()
        Return New InventoryService.SkidataInventoryServicev16(If(cfg Is Nothing, String.Empty, cfg.BaseServiceURL))
    End Function

    ''' <summary>
    ''' The external reference of the more-info that stands for a catalogue's attribute.
    ''' </summary>
    Public Shared Function CreateExternalRefForMoreInfo(ByVal CatalogId As String, ByVal AttributeTypeId As String, ByVal Key As String) As GBasic.GBString
        Dim typeRef As New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(CatalogId), New GBasic.GBString(AttributeTypeId)))
        Return New GBasic.GBString(GBasic.GGBasic.FormatId(typeRef, New GBasic.GBString(Key)))
    End Function

    ''' <summary>
    ''' The point of sale of that name at the sales configuration service; Nothing when it
    ''' knows none.
    ''' </summary>
    Public Shared Function GetPointOfSaleByName(ByVal Name As String) As SalesConfigurationService.PointOfSale
        If String.IsNullOrEmpty(Name) Then Return Nothing
        Dim cfg As GCConfig = GCConfig.Read()
        If cfg Is Nothing Then Return Nothing
        Dim answer As Xml.XmlElement = New DTAInventory.InventoryServer(cfg.BaseServiceURL).GetPointOfSale(Name)
        If answer Is Nothing Then Return Nothing
        Return CType(New XmlSerializer(GetType(SalesConfigurationService.PointOfSale)).Deserialize(New Xml.XmlNodeReader(answer)), SalesConfigurationService.PointOfSale)
    End Function

    Private Shared Function Address() As String
        Dim cfg As GCConfig = GCConfig.Read()
        Return If(cfg Is Nothing, String.Empty, cfg.BaseServiceURL)
    End Function

    ''' <summary>
    ''' The client of the sales service at the configured address.
    ''' </summary>
    Public Shared Function GetSalesService() As SalesService.SalesServiceClient
        Return New SalesService.SalesServiceClient(Address())
    End Function

    ''' <summary>
    ''' The first electronic payment type of the sales configuration; Nothing when there is none.
    ''' </summary>
    Public Shared Function GetDefaultElectronicPaymentType() As PaymentConfigurationService.PaymentType
        For Each pt As Xml.XmlElement In New DTASales.SalesServer(Address()).GetPaymentTypes()
            Dim electronic As Xml.XmlNode = pt.SelectSingleNode("Electronic")
            If electronic IsNot Nothing AndAlso Xml.XmlConvert.ToBoolean(electronic.InnerText) Then
                Return New PaymentConfigurationService.PaymentType With {.Id = pt.SelectSingleNode("Id").InnerText, .ShortName = pt.SelectSingleNode("ShortName").InnerText}
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The contractor's notifications still valid at Timestamp; Nothing when the service can't
    ''' be reached.
    ''' </summary>
    Public Function GetNotification(ByVal Timestamp As Date) As SalesMessageService.Notification()
        Try
            Dim ser As New XmlSerializer(GetType(SalesMessageService.Notification))
            Return New DTASales.SalesServer(Address()).GetNotifications(Timestamp).Select(Function(n) CType(ser.Deserialize(New Xml.XmlNodeReader(n)), SalesMessageService.Notification)).ToArray()
        Catch ex As Exception
            GBasic.GBGlobal.GB.Error.InitWithString(ex.Message, GBasic.GDeclaration.EErrorLevel.ELError, "GAccessControlDTA", "GetNotification")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Revokes a permission at the contractor.
    ''' </summary>
    Public Sub RevokePermission(ByVal PermissionId As String, ByVal Reason As String)
        Call New DTASales.SalesServer(Address()).RevokePermission(PermissionId, Reason)
    End Sub

    ''' <summary>
    ''' Blocks a data carrier at the contractor from FromDate to ToDate.
    ''' </summary>
    Public Sub BlockDataCarrier(ByVal CompanyCode As String, ByVal DataCarrierId As GSDControl.DataCarrierIdView, ByVal FromDate As Date, ByVal ToDate As Date, ByVal Reason As String)
        Call New DTASales.SalesServer(Address()).BlockIdentification(DataCarrierId.ToString(), FromDate, ToDate, Reason)
    End Sub
End Class
