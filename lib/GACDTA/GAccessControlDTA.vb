''' <summary>
''' The DTA access control: the sale point sells the products of contractors' catalogues and
''' asks their services (inventory, sales configuration) at the configured address.
''' </summary>
Public Class GAccessControlDTA
    Inherits GSDControl.GAccessControl
    Implements GDevice.IEncoder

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
    ''' The contractor's services must answer before each sale (DiskCheck): the sale point then
    ''' finds its electronic payment type there.
    ''' </summary>
    Public Overrides Function IsAccessControlFeatureSupported(ByVal Feature As AccessControlFeaturesEnum) As Boolean
        Return Feature = AccessControlFeaturesEnum.DiskCheck
    End Function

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

    ''' <summary>
    ''' Whether a data carrier may take a product (ticket of a price group; any, without one) at
    ''' the contractor: Result gives the answer; the view is False when the service can't answer.
    ''' </summary>
    Public Function ValidateDataCarrier(ByVal CompanyCode As String, ByVal DataCarrier As GKDLibCS.RFDataCarrier, ByVal Ticket As GData.GTicket, ByVal PriceGroup As GData.GPriceGroup, ByVal bWithPool As Boolean, ByRef Result As SalesService.IdentificationValidationEnum) As GSDControl.ValidationView
        Try
            Dim productId As String = If(Ticket Is Nothing, "", GetIdFromExternalRef(Ticket.ExternalRef.Value))
            Dim answer As String = New DTASales.SalesServer(Address()).ValidateIdentification(New GSDControl.DataCarrierIdView(DataCarrier).ToString(), productId)
            Result = CType([Enum].Parse(GetType(SalesService.IdentificationValidationEnum), answer), SalesService.IdentificationValidationEnum)
            Return New GSDControl.ValidationView(True, "")
        Catch ex As Exception
            Return New GSDControl.ValidationView(False, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The reservation of a confirmation number at the sales service, as an order to pick up:
    ''' each of its items the ticket, price group and usage imported from the contractor's
    ''' catalogue, its quantity, unit price, start of validity and ticket items, its additional
    ''' products linked to it. ErrorCode tells an unknown, already produced or unsellable
    ''' reservation, or a service that is not configured.
    ''' </summary>
    Public Function GetReservation(ByVal CompanyCode As String, ByVal Number As String, ByVal bWebShop As Boolean) As GOrder
        Dim order As New GOrder
        order.CompanyCode.Value = CompanyCode
        order.Code.Value = Number
        order.ExternalRef.Value = Number
        Dim state As String = Nothing
        Dim content As Xml.XmlElement
        Try
            content = New DTASales.SalesServer(Address()).GetOrder(Number, order.OrderId, state)
        Catch ex As Exception
            GBasic.GBGlobal.GB.Error.InitWithString(ex.Message, GBasic.GDeclaration.EErrorLevel.ELError, "GAccessControlDTA", "GetReservation")
            order.ErrorCode = GOrder.ReservationStatusEnum.DTANotConfigured
            Return order
        End Try
        If content Is Nothing Then
            order.ErrorCode = GOrder.ReservationStatusEnum.NoExist
        ElseIf state <> "Reserved" Then
            order.ErrorCode = GOrder.ReservationStatusEnum.AlreadyProduced
        Else
            If content.Name <> "Order" Then content = CType(content.SelectSingleNode("Order"), Xml.XmlElement)
            Dim dtaOrder As SalesService.Order = CType(New XmlSerializer(GetType(SalesService.Order)).Deserialize(New Xml.XmlNodeReader(content)), SalesService.Order)
            For Each item As SalesService.OrderItem In dtaOrder.OrderItems
                Dim oi As GOrderItem = MakeOrderItem(CompanyCode, item, 0)
                If oi Is Nothing Then
                    order.ErrorCode = GOrder.ReservationStatusEnum.ProductNotFound
                    order.OrderItems.Clear()
                    Exit For
                End If
                order.OrderItems.Add(oi)
            Next
        End If
        Return order
    End Function

    ''' <summary>
    ''' An item of a DTA order as the sale point sells it: the ticket of one of the company's
    ''' imported catalogues for its product and consumer category, in the price group of its price
    ''' category; Nothing when the company has no such product. A linked item has its quantity per
    ''' main ticket as LinkQuantity.
    ''' </summary>
    Private Shared Function MakeOrderItem(ByVal CompanyCode As String, ByVal item As SalesService.OrderItem, ByVal linkQuantity As Short) As GOrderItem
        Dim catalogues As List(Of GContractorCatalogue) = GContractorCatalogue.GetAllContractors(New GBasic.GBString(CompanyCode))
        If catalogues Is Nothing Then Return Nothing
        For Each cat As GContractorCatalogue In catalogues
            Dim ticket As GData.GTicket = GDataProxy.GetProductFromCatalog(cat.CatalogId.Value, item.ProductId, item.ConsumerCategoryId)
            If ticket Is Nothing Then Continue For
            Dim groups As GBasic.GGenericCollection(Of GData.GPriceGroup) = GData.GPriceGroup.FindByExternalRef(New GBasic.GBString(GBasic.GGBasic.FormatId(cat.CatalogId.Value, item.PriceCategoryId)))
            If groups Is Nothing OrElse groups.Count = 0 Then Return Nothing
            Dim ticketItem As SalesService.TicketOrderItem = TryCast(item, SalesService.TicketOrderItem)
            Dim oi As New GOrderItem With {.Ticket = ticket, .PriceGroup = groups(1), .TicketUsage = ticket.MinUnit, .DtaUnitPrice = item.UnitPrice,
                .Attributes = New List(Of GGCLient.GSMIOrder), .LinkedOperations = New List(Of GOrderItem)}
            oi.Operation = New GGCLient.GSOOrder With {.Quantity = CShort(item.Quantity), .LinkQuantity = linkQuantity, .TicketUsage = ticket.MinUnit}
            oi.Operation.CompanyCode.Value = CompanyCode
            oi.Operation.TicketCode.Value = ticket.Code.Value
            oi.Operation.PriceGroupCode.Value = groups(1).Code.Value
            If item.UnitPrice IsNot Nothing Then oi.Operation.TicketPrice.Value = item.UnitPrice.AmountGross
            If ticketItem IsNot Nothing Then
                oi.Operation.Deposit.Value = ticketItem.IsDepotTicket
                oi.Operation.StartValidityDate.Value = If(ticketItem.ValidFromSpecified, ticketItem.ValidFrom.ToLocalTime(), Now)
                If ticketItem.TicketItems IsNot Nothing Then oi.TicketItems = New List(Of SalesService.TicketItem)(ticketItem.TicketItems)
            Else
                oi.Operation.StartValidityDate.Value = Now
            End If
            If item.OrderItems IsNot Nothing Then
                For Each linked As SalesService.OrderItem In item.OrderItems
                    Dim loi As GOrderItem = MakeOrderItem(CompanyCode, linked, CShort(linked.Quantity))
                    If loi Is Nothing Then Return Nothing
                    loi.Operation.Quantity = CShort(linked.Quantity * item.Quantity)
                    oi.LinkedOperations.Add(loi)
                Next
            End If
            Return oi
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Tells the sales service that the reservation is produced (its tickets issued).
    ''' </summary>
    Public Function CommitReservedOrder(ByVal Order As GOrder) As GSDControl.ValidationView
        Try
            If New DTASales.SalesServer(Address()).CommitReservedOrder(Order.OrderId) Then Return New GSDControl.ValidationView(True, "")
            Return New GSDControl.ValidationView(False, "Reservation " & Order.ExternalRef.Value & " is not open at the sales service")
        Catch ex As Exception
            Return New GSDControl.ValidationView(False, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sends the sales service the barcodes issued for the reservation's tickets (by permission).
    ''' </summary>
    Public Function UpdateBarcodeId(ByVal Order As GOrder) As GSDControl.ValidationView
        Dim barcodes As New Dictionary(Of String, String)
        Dim items As New List(Of GOrderItem)(Order.OrderItems)
        For Each oi As GOrderItem In Order.OrderItems
            If oi.LinkedOperations IsNot Nothing Then items.AddRange(oi.LinkedOperations)
        Next
        For Each oi As GOrderItem In items
            If oi.BarcodeIds Is Nothing Then Continue For
            For Each b As GOrderItem.GBarcodeId In oi.BarcodeIds
                If Not String.IsNullOrEmpty(b.PermissionId) Then barcodes(b.PermissionId) = b.SerialNumber
            Next
        Next
        Try
            If New DTASales.SalesServer(Address()).UpdateBarcodeIds(Order.OrderId, barcodes) Then Return New GSDControl.ValidationView(True, "")
            Return New GSDControl.ValidationView(False, "Unknown order " & Order.OrderId)
        Catch ex As Exception
            Return New GSDControl.ValidationView(False, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Encodes the request's tickets on the key card at the printer's source, as the ski area's
    ''' access control does: each ticket gets a new permission (id and serial number), which the
    ''' contractor's order books, held in a layer of the card unless the coder only reads cards.
    ''' </summary>
    Public Function Encode(ByVal printer As GDevice.GPrinter, ByVal request As GDevice.GRequest) As Boolean Implements GDevice.IEncoder.Encode
        Dim readOnlyCoder As Boolean = New GSDControl.GSDGlobal().GGSDC.CommonConfig.ReadOnlyModeForCoder
        Return GSDControl.GAccessControlSD.EncodeKeyCard(printer, request,
            Sub(card, id)
                Dim n As Integer = 0
                For Each rt As GDevice.GRTicketCode In request.RTicketsCodes
                    n += 1
                    rt.PermissionUPID = Guid.NewGuid().ToString()
                    rt.PermissionSerialNumber = String.Join("-", request.CashDeskCode.Value, request.Code.Value.Split("-"c)(1), n)
                    If Not readOnlyCoder Then card.AddLayer(New GKDLibCS.RFLayer With {.ApplicationNumber = GKDLibCS.KDHelper.SkiApplication, .Data = rt.PermissionUPID})
                Next
            End Sub, Not readOnlyCoder)
    End Function
End Class
