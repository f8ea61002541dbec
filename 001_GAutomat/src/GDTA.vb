' Connects the automat's sale flow to the DTA access-control back end. Init,
' CheckOnlineAndFindEletronicPaymentType and GetReservations fill the shared fields, and later
' calls depend on them. Prices come from the sales service: a temporary sale-operation tree is
' sent, and the best price is copied back onto the ticket info. At checkout, GetOrder turns
' GGlobal.SaleInfos into a tree of order items with line prices and a recursive total.
' PrepareOrder serializes the create request to a file named by the transaction code, and
' CloseTransaction later loads that file, sends it and deletes it. Most public entry points return
' a neutral result when the current access control is not DTA.
Imports GAutomat.GDeclaration
Imports GData
Imports GKDLibCS
Imports GSDControl

Partial Friend Class GDTA
  ''' <summary>
  ''' Filled by Init, which also reads it through the spelling _Config. VB identifiers are
  ''' case-insensitive, so both names refer to this field.
  ''' </summary>
  Private Shared _config As GACDTA.GCConfig
  ''' <summary>
  ''' Cache keyed by catalog id and filled only by GetSystemStringAttributeType. Only successful
  ''' lookups are stored, so a catalog with no matching type is queried again on every call.
  ''' </summary>
  Private Shared systemAttributeTypes As New Dictionary(Of String, GACDTA.InventoryService.AttributeType)
  ''' <summary>
  ''' Set by GetReservations and sent back by CommitReservedOrder and UpdateBarcodeId. Those two
  ''' calls therefore act on whatever reservation was loaded last.
  ''' </summary>
  Private Shared _order As GACDTA.GOrder
  ''' <summary>
  ''' Set by CheckOnlineAndFindEletronicPaymentType. PrepareOrder and CloseTransaction both branch
  ''' on it to choose the request type they write and read. It must therefore be the same in both
  ''' calls for the file to deserialize as the type it was saved with.
  ''' </summary>
  Private Shared _electronicPaymentType As GACDTA.PaymentConfigurationService.PaymentType

  ''' <summary>
  ''' Throw-away sale operation used only to describe an item in a price request. It never prints,
  ''' and it reports its constructor quantity as both printed and selected, which is where
  ''' GetOrderItem reads the item quantity from.
  ''' </summary>
  Public Class GSaleOpeTemp
    Inherits GSaleOpe
    Dim Quantity As Int32

    Public Sub New(ByVal bti As GBaseTicketInfo, ByVal qty As Integer, ByVal parent As GSaleOpeTemp)
      MyBase.New(bti, parent)
      Quantity = qty
    End Sub

    Public Overrides ReadOnly Property IsPrintable As Boolean
      Get
        Return False
      End Get
    End Property

    Public Overrides ReadOnly Property NumberOfPrintedTickets As Integer
      Get
        Return Quantity
      End Get
    End Property

    Public Overrides ReadOnly Property SelectedQuantity As Integer
      Get
        Return Quantity
      End Get
    End Property

  End Class

  ''' <summary>
  ''' When DTA is the active access control, sets the DTA flags and loads the configuration;
  ''' otherwise it returns True without changing anything. bDTA370Mode is simply the inverse of the
  ''' configuration's IsProPOS.
  ''' </summary>
  Public Shared Function Init() As Boolean
    If GAccessControl.CurrentAccessControlType <> GAccessControl.AccessControlTypeEnum.AccessControlDTA Then
      Return True
    End If

    ' Set before the configuration is fetched, so the flag stays True even when Init then returns
    ' False.
    GGlobal.bDTAMode = True

    _Config = GACDTA.GDataProxy.GetConfig()
    If _Config Is Nothing Then
      GGlobal.LogGError("Error GDTA.Init")
      Return False
    End If
    GGlobal.Trace(GBasicCS.TraceLevel.Info, "Org:<{0}> SC:<{1}> User:<{2} Url:<{3}>", _Config.ShortName, _Config.WorkingClient, _Config.UserName, _Config.BaseServiceURL)
    GGlobal.bDTA370Mode = Not _Config.IsProPOS
    Return True
  End Function

  Public Shared Function CheckOnlineAndFindEletronicPaymentType() As Boolean
    Dim level As GBasic.GDeclaration.EErrorLevel
    ' Makes two attempts. The first exception is logged as an error and the second as fatal, after
    ' which the function returns False. A reachable service that has no electronic payment type
    ' still returns True and leaves the field Nothing.
    For i As Int32 = 1 To 2
      Try
        _electronicPaymentType = GACDTA.GAccessControlDTA.GetDefaultElectronicPaymentType()
        If _electronicPaymentType IsNot Nothing Then
          GGlobal.Trace(GBasicCS.TraceLevel.Info, "Found Electronic Payment {0}", _electronicPaymentType.ShortName)
        Else
          GGlobal.Trace(GBasicCS.TraceLevel.Info, "No Electronic Payment found. Payments/Shifts will not be generated")
        End If
        Return True
      Catch ex As Exception
        level = GBasic.GDeclaration.EErrorLevel.elError
        If i = 2 Then
          level = GBasic.GDeclaration.EErrorLevel.elFatalError
        End If
        GB.Error.InitWithString("CheckOnline Error: " & ex.ToString, level, "GDTA", System.Reflection.MethodBase.GetCurrentMethod.Name)
      End Try
    Next

    Return False
  End Function

  Public Shared Function ValidateDataCarrier(ByVal datacarrier As RFDataCarrier) As GDeclaration.DTAValidateDataCarrierStatus
    Return ValidateDataCarrierWithTicketAndPriceGroup(datacarrier, Nothing, Nothing)
  End Function

  ''' <summary>
  ''' Outside DTA every carrier counts as OK. A missing carrier or descriptor returns
  ''' ExceptionHasOccured without contacting the service.
  ''' </summary>
  Public Shared Function ValidateDataCarrierWithTicketAndPriceGroup(ByVal datacarrier As RFDataCarrier, ByVal ticket As GTicket, ByVal priceGroup As GPriceGroup) As GDeclaration.DTAValidateDataCarrierStatus
    If GAccessControl.CurrentAccessControlType <> GAccessControl.AccessControlTypeEnum.AccessControlDTA Then
      Return DTAValidateDataCarrierStatus.OK
    End If

    If datacarrier Is Nothing OrElse datacarrier.Descriptor Is Nothing Then
      LogError("ValidateDataCarrier Error: no data carrier has been read")
      Return DTAValidateDataCarrierStatus.ExceptionHasOccured
    End If

    ' Starts at the enum's default of 0 and is read after ValidateDataCarrier, which receives it
    ' as its last argument.
    Dim result As GACDTA.SalesService.IdentificationValidationEnum
    Dim view As ValidationView = CType(GAccessControl.CurrentAccessControl, GACDTA.GAccessControlDTA).ValidateDataCarrier( _
      MyCompany.Code.Value, datacarrier, ticket, priceGroup, True, result)

    ' Built only for the log lines below: the descriptor text, optionally followed by the ticket
    ' code with its MinUnit and the price group code, each in angle brackets.
    Dim msg As String = datacarrier.Descriptor.ToString
    If ticket IsNot Nothing Then msg &= " <" & ticket.Code.Value & ticket.MinUnit & ">"
    If priceGroup IsNot Nothing Then msg &= " <" & priceGroup.Code.Value & ">"

    If Not view.Value Then
      LogError("ValidateDataCarrier failed " & msg & vbCrLf & view.ErrorMessage)
    ElseIf result <> 0 Then
      LogError("ValidateDataCarrier failed " & msg & vbCrLf & result.ToString)
    End If

    ' A failed view wins over any result value. Only a successful call reaches the mapping below.
    If Not view.Value Then Return DTAValidateDataCarrierStatus.ExceptionHasOccured

    ' Card issuer, card number and card type failures map to a contractor status, and period and
    ' ticket failures map to a product status. A reservation held for another pool maps to
    ' Valid_Permission_on_same_Pool, and any other value maps to ExceptionHasOccured.
    Select Case result
      Case GACDTA.SalesService.IdentificationValidationEnum.Valid
        Return DTAValidateDataCarrierStatus.OK
      Case GACDTA.SalesService.IdentificationValidationEnum.InvalidCardIssuer, _
           GACDTA.SalesService.IdentificationValidationEnum.InvalidCardNumber, _
           GACDTA.SalesService.IdentificationValidationEnum.InvalidUnsupportedCardType
        Return DTAValidateDataCarrierStatus.ChipID_not_supported_by_Contractor
      Case GACDTA.SalesService.IdentificationValidationEnum.InvalidPeriod, _
           GACDTA.SalesService.IdentificationValidationEnum.InvalidTicket
        Return DTAValidateDataCarrierStatus.ChipId_not_supported_by_Product
      Case GACDTA.SalesService.IdentificationValidationEnum.InvalidReservedForOtherPool
        Return DTAValidateDataCarrierStatus.Valid_Permission_on_same_Pool
      Case Else
        Return DTAValidateDataCarrierStatus.ExceptionHasOccured
    End Select
  End Function

  ''' <summary>
  ''' In DTA mode the price comes from the sales service and an exception becomes False. Otherwise
  ''' the local ticket tables are used and quantity is not needed.
  ''' </summary>
  Public Shared Function FindPriceMainTicket(ByVal ti As GTicketInfo, ByVal quantity As Short) As Boolean
    If GAccessControl.CurrentAccessControlType = GAccessControl.AccessControlTypeEnum.AccessControlDTA Then
      Try
        CalculatePriceDTA(ti, quantity)
        Return True
      Catch ex As Exception
        LogError("Error CalculatePriceDTA " & ti.PriceGroupTicketId & vbCrLf & ex.ToString)
        Return False
      End Try
    End If

    Return GGlobal.MTicket.FindPriceMainTicket(ti._PriceGroup, ti._Ticket, ti._Usage, ti._StartValidityDate, ti._UnitPrice)
  End Function

  ''' <summary>
  ''' In DTA mode the link ticket is priced through the service together with its parent. The local
  ''' path passes the link's own price group together with the link ticket and usage.
  ''' </summary>
  Public Shared Function FindPriceLinkTicket(ByVal lti As GLinkTicketInfo, ByVal linkQuantity As Short) As Boolean
    Dim priceGroupM As GPriceGroup = lti._PriceGroup
    Dim ticketM As GTicket = lti._Parent._Ticket
    Dim usageM As Short = lti._Parent.Usage
    Dim ticketL As GTicket = lti._Ticket
    Dim usageL As Short = lti.Usage

    If GAccessControl.CurrentAccessControlType = GAccessControl.AccessControlTypeEnum.AccessControlDTA Then
      Try
        CalculatePriceDTA(lti, linkQuantity)
        Return True
      Catch ex As Exception
        LogError("Error CalculatePriceDTA " & lti.PriceGroupTicketId & " Main:" & lti._Parent.PriceGroupTicketId & vbCrLf & ex.ToString)
        Return False
      End Try
    End If

    Return GGlobal.MTicket.FindPriceLinkTicket(priceGroupM, ticketL, usageL, lti._ValidityStartDate, lti._UnitPrice)
  End Function

  ''' <summary>
  ''' Packages return at once and keep their previous _DtaPrice and _UnitPrice. For a ticket info
  ''' with a parent, mainTicket is True: the parent becomes the root with quantity 1 and this ticket
  ''' its child, and the price is read from the nested results. Without a parent, the ticket is the
  ''' root and its top-level price is used.
  ''' </summary>
  Private Shared Sub CalculatePriceDTA(ByVal ti As GBaseTicketInfo, ByVal quantity As Short)
    Dim t As GACDTA.GAccessControlDTA.ProductObjectTypeEnum = GACDTA.GDataProxy.GetProductObjectType(ti._Ticket)
    If t = GACDTA.GAccessControlDTA.ProductObjectTypeEnum.Package Then Return

    ' Cleared first so that if the service call throws, the caller's catch returns False with no
    ' earlier DTA price left on the ticket.
    ti._DtaPrice = Nothing

    Dim mainTicket As Boolean = ti._Parent IsNot Nothing

    Dim firstOpe As GDTA.GSaleOpeTemp
    If mainTicket Then
      firstOpe = New GDTA.GSaleOpeTemp(ti._Parent, 1, Nothing)
      Dim secondOpe As New GDTA.GSaleOpeTemp(ti, quantity, firstOpe)
    Else
      firstOpe = New GDTA.GSaleOpeTemp(ti, quantity, Nothing)
    End If

    Dim request As GACDTA.SalesService.CalculateOrderItemPriceRequest = _
      New GACDTA.SalesService.CalculateOrderItemPriceRequest With _
      {
        .OrderDate = Date.Now,
        .OrderItem = GetOrderItem(firstOpe, 1),
        .CurrencyCode = DtaCurrencyCode
      }
    Dim response As GACDTA.SalesService.CalculateOrderItemPriceResponse = GACDTA.GAccessControlDTA.GetSalesService.CalculateOrderItemPrice(request)

    ' With a parent, the first package item price is preferred. When the package list is missing
    ' or empty, the first additional product price is used instead.
    If mainTicket Then
      If response.CalculatedPrice.PackageItemPrices IsNot Nothing AndAlso response.CalculatedPrice.PackageItemPrices.Length > 0 Then
        ti._DtaPrice = response.CalculatedPrice.PackageItemPrices(0).OrderItemPrice.BestPrice
      Else
        ti._DtaPrice = response.CalculatedPrice.AdditionalProductPrices(0).OrderItemPrice.BestPrice
      End If
    Else
      ti._DtaPrice = response.CalculatedPrice.OrderItemPrice.BestPrice
    End If
    ' The gross amount of the best price becomes the unit price used by the rest of the sale.
    ti._UnitPrice = ti._DtaPrice.AmountGross
  End Sub


  ''' <summary>
  ''' Enum.Parse matches the main currency's ISO code against the member names case-sensitively and
  ''' throws when no member has that name.
  ''' </summary>
  Public Shared ReadOnly Property DtaCurrencyCode As GACDTA.SalesService.CurrencyCodeEnum
    Get
      Return CType([Enum].Parse(GetType(GACDTA.SalesService.CurrencyCodeEnum), GD.MainCurrency.CodeIso.Value), GACDTA.SalesService.CurrencyCodeEnum)
    End Get
  End Property

  ''' <summary>
  ''' Builds one top-level item for each sale whose main operation printed at least one ticket;
  ''' sales with nothing printed are left out. The order date is in UTC.
  ''' </summary>
  Private Shared Function GetOrder() As GACDTA.SalesService.Order
    Dim orderItems As New List(Of GACDTA.SalesService.OrderItem)
    For Each saleInfo As GSaleInfo In GGlobal.SaleInfos
      If saleInfo.MainOpe.NumberOfPrintedTickets > 0 Then
        orderItems.Add(GetOrderItem(saleInfo.MainOpe, 1))
      End If
    Next
    Dim order As New GACDTA.SalesService.Order()
    With order
      .Date = Now().ToUniversalTime()
      .OrderItems = orderItems.ToArray()
      ' Must come after OrderItems is assigned, because CalculateOrderTotalPrice reads
      ' order.OrderItems.
      .TotalPrice = CalculateOrderTotalPrice(order)
    End With
    Return order
  End Function

  ''' <summary>
  ''' Rebuilds the order from the current sales and sums every TaxAmount in the total's tax details.
  ''' It returns 0 when the total has no tax details.
  ''' </summary>
  Public Shared Function CalculateOrderTaxAmount() As Decimal
    Dim order As GACDTA.SalesService.Order = GetOrder()
    Dim total As Decimal
    If order.TotalPrice Is Nothing OrElse order.TotalPrice.TaxDetails Is Nothing Then Return total
    For Each tax As GACDTA.SalesService.TaxDetail In order.TotalPrice.TaxDetails
      total = total + tax.TaxAmount
    Next
    Return total
  End Function

  ''' <summary>
  ''' A blank or whitespace issuer is treated as none. The serialized request is what
  ''' CloseTransaction later submits for the same transaction code. Any exception, including one
  ''' from an empty SaleInfos list when an issuer is given, returns False.
  ''' </summary>
  Public Shared Function PrepareOrder(ByVal transactionCode As Integer, ByVal cardIssuer As String) As Boolean
    If String.IsNullOrWhiteSpace(cardIssuer) Then cardIssuer = Nothing
    Try
      Dim order As GACDTA.SalesService.Order = GetOrder()
      If cardIssuer IsNot Nothing Then
        ' The catalog is taken from the first sale's main ticket only, so all sales share that
        ' catalog's attribute type.
        Dim catalogId As String = GACDTA.GAccessControlDTA.GetContractorCatalogueIdFromExternalRef(GGlobal.SaleInfos(0).MainOpe.Ticket.ExternalRef.Value)
        order.Attributes = GetCardIssuerAttributes(catalogId, cardIssuer)
      End If
      If _electronicPaymentType IsNot Nothing Then
        ' One payment covers the whole order gross total, with zero rounding difference and the
        ' order date as booking time.
        Dim paymentItem As New GACDTA.SalesService.PaymentItem() With
          {
            .RoundingDifference = New GACDTA.SalesService.Money() With {.CurrencyCode = DtaCurrencyCode, .Amount = Decimal.Zero},
            .Amount = New GACDTA.SalesService.Money() With {.CurrencyCode = DtaCurrencyCode, .Amount = order.TotalPrice.AmountGross},
            .BankcardIssuerId = cardIssuer,
            .PaymentTypeId = _electronicPaymentType.Id,
            .BookingDateTime = order.Date,
            .BookingDateTimeSpecified = True
          }

        Dim request As New GACDTA.SalesService.CreateOrderWithPaymentsRequest() With
          {
            .Order = order,
            .PaymentItems = New GACDTA.SalesService.PaymentItem() {paymentItem}
          }
        ' The file name is the transaction code as decimal text; for example, 1234 is saved as
        ' "1234", which CloseTransaction reloads.
        Dim serializer As New GSerializer(Of GACDTA.SalesService.CreateOrderWithPaymentsRequest)
        serializer.SaveObject(request, transactionCode.ToString)
      Else
        Dim request As New GACDTA.SalesService.CreateOrderRequest() With
        {
          .Order = order
        }
        Dim serializer As New GSerializer(Of GACDTA.SalesService.CreateOrderRequest)
        serializer.SaveObject(request, transactionCode.ToString)
      End If
    Catch ex As Exception
      LogError("Error GDTA.PrepareOrder " & ex.Message)
      Return False
    End Try
    Return True
  End Function

  ''' <summary>
  ''' Starts from a zero gross and net price with both marked specified. This lets CumulPrice add to
  ''' them, since it only sums amounts specified on both sides.
  ''' </summary>
  Public Shared Function CalculateOrderTotalPrice(ByVal order As GACDTA.SalesService.Order) As GACDTA.SalesService.Price
    Dim result As New GACDTA.SalesService.Price() With
    {
      .AmountGross = Decimal.Zero,
      .AmountNet = Decimal.Zero,
      .AmountGrossSpecified = True,
      .AmountNetSpecified = True,
      .CurrencyCode = DtaCurrencyCode,
      .NetPrice = False
    }
    CalculateTotalPrice(result, order.OrderItems)
    Return result
  End Function

  ''' <summary>
  ''' Walks the tree depth-first, adding each item's LinePrice, then its package sub-items, then its
  ''' OrderItems children. Because GetOrderItem already scales every line by its ancestors'
  ''' quantities, summing all levels gives the order total.
  ''' </summary>
  Public Shared Sub CalculateTotalPrice(ByVal acc As GACDTA.SalesService.Price, ByVal orderItems() As GACDTA.SalesService.OrderItem)
    If orderItems IsNot Nothing Then
      For Each oi As GACDTA.SalesService.OrderItem In orderItems
        If oi.LinePrice IsNot Nothing Then
          CumulPrice(acc, oi.LinePrice)
        End If
        Dim oip As GACDTA.SalesService.PackageOrderItem = TryCast(oi, GACDTA.SalesService.PackageOrderItem)
        If oip IsNot Nothing Then
          CalculateTotalPrice(acc, oip.PackageOrderSubItems)
        End If
        CalculateTotalPrice(acc, oi.OrderItems)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Returns a new price whose gross, net and every tax amount are scaled by qty; for example, a
  ''' gross of 12.50 with qty 3 gives 37.50. A Nothing price gives Nothing.
  ''' </summary>
  Public Shared Function MultiplyPrice(ByVal p As GACDTA.SalesService.Price, ByVal qty As Integer) As GACDTA.SalesService.Price
    If p Is Nothing Then Return Nothing
    Dim mp As New GACDTA.SalesService.Price
    mp.AmountGrossSpecified = p.AmountGrossSpecified
    mp.AmountNetSpecified = p.AmountNetSpecified
    mp.AmountGross = p.AmountGross * qty
    mp.AmountNet = p.AmountNet * qty
    mp.CurrencyCode = p.CurrencyCode
    mp.NetPrice = p.NetPrice
    If p.TaxDetails IsNot Nothing Then
      ' Array.Clone copies only the references, so the loop replaces each entry with a new
      ' TaxDetail. Scaling then leaves the source price's tax objects unchanged.
      mp.TaxDetails = CType(p.TaxDetails.Clone(), GACDTA.SalesService.TaxDetail())
      For i As Integer = 0 To mp.TaxDetails.Length - 1
        Dim tax As GACDTA.SalesService.TaxDetail = mp.TaxDetails(i)
        Dim nt As New GACDTA.SalesService.TaxDetail()
        nt.Name = tax.Name
        nt.SortOrder = tax.SortOrder
        nt.TaxShortName = tax.TaxShortName
        nt.TaxValue = tax.TaxValue
        nt.TaxValueSpecified = tax.TaxValueSpecified
        nt.TaxAmount = tax.TaxAmount * qty
        mp.TaxDetails(i) = nt
      Next
    End If
    Return mp
  End Function

  ''' <summary>
  ''' Adds p into acc. Amounts are summed only when both sides mark them specified, and NetPrice
  ''' takes the value from the last price added. Taxes are merged by TaxShortName: acc holding VAT
  ''' 2.00 plus p holding VAT 0.50 gives VAT 2.50. A short name not yet present is added as a copy,
  ''' so p's objects are never changed.
  ''' </summary>
  Public Shared Sub CumulPrice(ByVal acc As GACDTA.SalesService.Price, ByVal p As GACDTA.SalesService.Price)
    If p IsNot Nothing Then
      If acc.AmountGrossSpecified And p.AmountGrossSpecified Then
        acc.AmountGross = acc.AmountGross + p.AmountGross
      End If
      If acc.AmountNetSpecified And p.AmountNetSpecified Then
        acc.AmountNet = acc.AmountNet + p.AmountNet
      End If
      acc.NetPrice = p.NetPrice
      If p.TaxDetails IsNot Nothing AndAlso p.TaxDetails.Length <> 0 Then
        Dim l As New List(Of GACDTA.SalesService.TaxDetail)()
        If acc.TaxDetails IsNot Nothing Then l.AddRange(CType(acc.TaxDetails, IEnumerable(Of GACDTA.SalesService.TaxDetail)))
        For Each tax As GACDTA.SalesService.TaxDetail In p.TaxDetails
          ' The list holds acc's own TaxDetail objects, so a match is updated in place before the
          ' array is rebuilt.
          Dim t As GACDTA.SalesService.TaxDetail = l.Find(Function(t2 As GACDTA.SalesService.TaxDetail) t2.TaxShortName = tax.TaxShortName)
          If t IsNot Nothing Then
            t.TaxAmount = t.TaxAmount + tax.TaxAmount
          Else
            Dim nt As New GACDTA.SalesService.TaxDetail()
            nt.Name = tax.Name
            nt.SortOrder = tax.SortOrder
            nt.TaxAmount = tax.TaxAmount
            nt.TaxShortName = tax.TaxShortName
            nt.TaxValue = tax.TaxValue
            nt.TaxValueSpecified = tax.TaxValueSpecified
            l.Add(nt)
          End If
        Next
        acc.TaxDetails = l.ToArray()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Maps one sale operation, and through recursion its children, to an order item. Link operations
  ''' use LinkQuantity and others the printed count. The line price is the unit price times the item
  ''' quantity times parentQuantity; for example, a parent of quantity 2 with a child of quantity 3
  ''' at 10.00 gives a child line of 60.00.
  ''' </summary>
  Private Shared Function GetOrderItem(ByVal saleOpe As GSaleOpe, ByVal parentQuantity As Integer) As GACDTA.SalesService.OrderItem
    Dim ti As GBaseTicketInfo = saleOpe._TI

    Dim ticket As GTicket = saleOpe.Ticket
    Dim priceGroup As GPriceGroup = ti._PriceGroup
    Dim customerType As GCustomerType = GData.GDataProxy.GetCustomerType(New GBasic.GCodeAndCompany(ticket.CustomerType_Code.Value, ticket.CustomerType_CompanyCode.Value))
    Dim o As GACDTA.GAccessControlDTA.ProductObjectTypeEnum = GACDTA.GDataProxy.GetProductObjectType(ticket)
    Dim item As GACDTA.SalesService.OrderItem
    Select Case o
      Case GACDTA.GAccessControlDTA.ProductObjectTypeEnum.Package
        item = New GACDTA.SalesService.PackageOrderItem
      Case GACDTA.GAccessControlDTA.ProductObjectTypeEnum.MainProduct, GACDTA.GAccessControlDTA.ProductObjectTypeEnum.AdditionalProduct
        item = MakeTicketOrderItem(saleOpe)
      Case Else
        item = New GACDTA.SalesService.OrderItem
    End Select

    With item
      .ProductId = GACDTA.GAccessControlDTA.GetIdFromExternalRef(ticket.ExternalRef.Value)
      .ConsumerCategoryId = GACDTA.GAccessControlDTA.GetIdFromExternalRef(customerType.ExternalRef.Value)

      ' The root item always carries a price category. A child item whose ticket has a reserved
      ' price group leaves it unset.
      If saleOpe._Parent Is Nothing OrElse Not ticket.IsReservedPriceGroup Then
        .PriceCategoryId = GACDTA.GAccessControlDTA.GetIdFromExternalRef(priceGroup.ExternalRef.Value)
      End If

      Dim saleOpeLink As GSaleOpeLink = TryCast(saleOpe, GSaleOpeLink)
      If saleOpeLink IsNot Nothing Then
        .Quantity = CType(saleOpeLink.LinkQuantity, ULong)
      Else
        .Quantity = CType(saleOpe.NumberOfPrintedTickets, ULong)
      End If
      If ti._DtaPrice IsNot Nothing Then
        .UnitPrice = ti._DtaPrice
        .LinePrice = MultiplyPrice(ti._DtaPrice, CInt(.Quantity) * parentQuantity)
      End If
      .DiscountSpecified = False
    End With

    ' Children receive the accumulated multiplier. Package items store them as
    ' PackageOrderSubItems and all other items as OrderItems, matching the two branches
    ' CalculateTotalPrice walks.
    If saleOpe._Children.Count > 0 Then
      Dim childOrderItems As New List(Of GACDTA.SalesService.OrderItem)()
      For Each so As GSaleOpe In saleOpe._Children
        childOrderItems.Add(GetOrderItem(so, parentQuantity * CInt(item.Quantity)))
      Next
      If TypeOf item Is GACDTA.SalesService.PackageOrderItem Then
        CType(item, GACDTA.SalesService.PackageOrderItem).PackageOrderSubItems = childOrderItems.ToArray()
      Else
        item.OrderItems = childOrderItems.ToArray()
      End If
    End If

    Return item
  End Function

  ''' <summary>
  ''' Creates one ticket item for each printed ticket. Paper sales, or sales missing the UTID or
  ''' UPID lists, are booked without identification. Otherwise the item at index i takes the i-th
  ''' permission id and serial number, so _UPIDs and _PSRNMs need at least NumberOfPrintedTickets
  ''' entries.
  ''' </summary>
  Private Shared Function MakeTicketOrderItem(ByVal saleOpe As GSaleOpe) As GACDTA.SalesService.TicketOrderItem
    Dim ticket As GTicket = saleOpe.Ticket
    Dim objectType As GACDTA.GAccessControlDTA.ProductObjectTypeEnum = GACDTA.GDataProxy.GetProductObjectType(ticket)

    Dim ticketItems As New List(Of GACDTA.SalesService.TicketItem)()
    '   peut arriver apres reset due a un tiroir bloque
    If saleOpe.IsPaper Or saleOpe._UTIDs Is Nothing Or saleOpe._UPIDs Is Nothing Then
      For i As Integer = 1 To saleOpe.NumberOfPrintedTickets
        Dim ti As New GACDTA.SalesService.TicketItem()
        ti.Identifications = Nothing
        ti.IsBookingWithoutIdentification = True
        ti.PermissionId = Nothing
        ticketItems.Add(ti)
      Next
    Else
      For i As Integer = 0 To (saleOpe.NumberOfPrintedTickets - 1)
        Dim ti As New GACDTA.SalesService.TicketItem()
        ti.Identifications = GetIdentification(saleOpe, i)
        ti.IsBookingWithoutIdentification = False
        ti.PermissionId = saleOpe._UPIDs(i)
        ti.PermissionSerialNumber = saleOpe._PSRNMs(i)
        ticketItems.Add(ti)
      Next
    End If

    ' Marked as a deposit ticket only when the automat forces deposit, the ticket allows deposit
    ' and the object type is not Product. The validity start is sent in UTC.
    Return New GACDTA.SalesService.TicketOrderItem() With
      {
        .TicketItems = ticketItems.ToArray(),
        .IsDepotTicket = GGlobal.UI.CashDesk.AutomatForceDeposit.Value And ticket.DepositAllowed.Value And (objectType <> GACDTA.GAccessControlDTA.ProductObjectTypeEnum.Product),
        .ValidFrom = saleOpe.StartValidityDate.ToUniversalTime(),
        .ValidFromSpecified = True,
        .PermissionType = GACDTA.SalesService.PermissionTypeEnum.Undefined,
        .PermissionTypeSpecified = True
      }
  End Function

  ''' <summary>
  ''' Loads the request that PrepareOrder saved under this transaction code, submits it and deletes
  ''' the file only after a response arrives. On any exception it logs, returns False and leaves the
  ''' file where a later call can load it again.
  ''' </summary>
  Public Shared Function CloseTransaction(ByVal transactionCode As Integer) As Boolean
    Dim fileName As String = transactionCode.ToString
    Try
      Dim orderId As String
      Dim confirmationNumber As String

      If _electronicPaymentType IsNot Nothing Then
        Dim serializer As New GSerializer(Of GACDTA.SalesService.CreateOrderWithPaymentsRequest)
        Dim response As GACDTA.SalesService.CreateOrderWithPaymentsResponse = GACDTA.GAccessControlDTA.GetSalesService.CreateOrderWithPayments(serializer.LoadObject(fileName))
        orderId = response.OrderId
        confirmationNumber = response.ConfirmationNumber
        serializer.DeleteFile(fileName)
      Else
        Dim serializer As New GSerializer(Of GACDTA.SalesService.CreateOrderRequest)
        Dim response As GACDTA.SalesService.CreateOrderResponse = GACDTA.GAccessControlDTA.GetSalesService.CreateOrder(serializer.LoadObject(fileName))
        orderId = response.OrderId
        confirmationNumber = response.ConfirmationNumber
        serializer.DeleteFile(fileName)
      End If
      GGlobal.Trace(GBasicCS.TraceLevel.Info, "CreateOerder transaction:{0} OK => OrderId:{1} ConfirmationNumber:{2}", transactionCode, orderId, confirmationNumber)
    Catch ex As Exception
      LogError("Error GDTA.CloseTransaction Transaction:{0} => {1}", transactionCode, ex.Message)
      Return False
    End Try
    Return True
  End Function

  ''' <summary>
  ''' Builds a single ETC_CARDISSUER string attribute. When no attribute type is found for the
  ''' catalog, reading attributeType.Id throws, and PrepareOrder catches that and returns False.
  ''' </summary>
  Private Shared Function GetCardIssuerAttributes(ByVal catalogId As String, ByVal value As String) As GACDTA.SalesService.Attribute()
    Dim attributes As New List(Of GACDTA.SalesService.Attribute)()
    Dim attribute As New GACDTA.SalesService.Attribute()
    Dim attributeType As GACDTA.InventoryService.AttributeType = GetSystemStringAttributeType(catalogId)
    attribute.Key = "ETC_CARDISSUER"
    attribute.Value = New GACDTA.SalesService.StringAttributeValue(value)
    attribute.IsVariable = False
    attribute.AttributeTypeId = attributeType.Id
    attributes.Add(attribute)
    Return attributes.ToArray()
  End Function

  ''' <summary>
  ''' Returns the cached type when there is one. Otherwise it asks the inventory service and caches
  ''' the first type tagged DTA_String_Attribute_Type. No match, a missing response or an exception
  ''' gives Nothing, and nothing is cached.
  ''' </summary>
  Friend Shared Function GetSystemStringAttributeType(ByVal catalogId As String) As GACDTA.InventoryService.AttributeType
    Dim value As GACDTA.InventoryService.AttributeType = Nothing
    If systemAttributeTypes.TryGetValue(catalogId, value) Then Return value

    Dim request As New GACDTA.InventoryService.GetAttributeTypesRequest()
    request.CatalogId = catalogId
    Try
      Dim now As DateTime = Date.Now

      Dim response As GACDTA.InventoryService.GetAttributeTypesResponse = GACDTA.GAccessControlDTA.GetInventoryService.GetAttributeTypes(request)
      If response IsNot Nothing AndAlso response.AttributeTypes IsNot Nothing Then
        For Each attributeType As GACDTA.InventoryService.AttributeType In response.AttributeTypes
          If Not String.IsNullOrEmpty(attributeType.Tag) AndAlso attributeType.Tag = "DTA_String_Attribute_Type" Then
            systemAttributeTypes(catalogId) = attributeType
            Return attributeType
          End If
        Next
      End If
      Return Nothing
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Loads the reservation into _order, and a non-zero error code is returned directly as the
  ''' status. Each item is then turned into a prepared and validated sale. The first failing item
  ''' returns ErrInvalidProduct and leaves the sales already prepared in place.
  ''' </summary>
  Public Shared Function GetReservations(ByVal type As EReservationNumberType, ByVal reservationNumber As String) As GetReservationsStatus
    If GAccessControl.CurrentAccessControlType <> GAccessControl.AccessControlTypeEnum.AccessControlDTA Then
      LogError("GetReservation Error: Access Control is not DTA")
      Return GetReservationsStatus.ErrDTANotConfigured
    End If
    _Order = CType(GAccessControl.CurrentAccessControl, GACDTA.GAccessControlDTA).GetReservation(GGlobal.MyCompany.Code.Value, reservationNumber, type = EReservationNumberType.WebShopReservationNumber)
    If _Order.ErrorCode <> 0 Then
      LogError("GetReservation Error: " & _Order.ErrorCode.ToString)
      Return _Order.ErrorCode
    End If

    Dim orderItemList As New List(Of GACDTA.GOrderItem)()
    For Each oi As GACDTA.GOrderItem In _Order.OrderItems
      orderItemList.Add(oi)
      ' Printable linked operations whose matching link ticket is not printed on the main ticket
      ' are promoted to separate items. Iterating over ToArray lets Remove change the original
      ' list safely.
      If oi.LinkedOperations IsNot Nothing Then
        Dim arrLinkTickets As GLinkTicket() = oi.Ticket.FindAllLinkTicketsInPG(oi.PriceGroup)
        For Each loi As GACDTA.GOrderItem In oi.LinkedOperations.ToArray()
          ' Link tickets are matched by ticket code value and MinUnit. When there is no match, the
          ' linked operation stays attached to its parent.
          Dim lt As GLinkTicket = Array.Find(Of GLinkTicket)(arrLinkTickets, Function(t As GData.GLinkTicket) t.Ticket.Code.Value = loi.Ticket.Code.Value And t.Ticket.MinUnit = loi.Ticket.MinUnit)
          If loi.Ticket.Printable.Value AndAlso lt IsNot Nothing AndAlso Not lt.PrintedOnMainTicket Then
            orderItemList.Add(loi)
            oi.LinkedOperations.Remove(loi)
          End If
        Next
      End If
    Next

    For Each orderItem As GACDTA.GOrderItem In orderItemList
      Dim pc As New GPriceCategory(EContext.EContextReservation, Nothing, orderItem.PriceGroup, Nothing)
      Dim ti As New GTicketInfo(pc, orderItem.PriceGroup, orderItem.Ticket, orderItem.TicketUsage)
      If Not ti.InitReservation(orderItem) Then Return GetReservationsStatus.ErrInvalidProduct

      GGC.Client = orderItem.Client

      Dim si As New GSaleInfo(ti)
      If Not si.PrepareSale() Then Return GetReservationsStatus.ErrInvalidProduct
      If Not si.ValidateSale(orderItem) Then Return GetReservationsStatus.ErrInvalidProduct
    Next

    ' Photo files are removed only after every item succeeds, because early returns skip this
    ' loop. Deletion errors are ignored, so a missing or locked file never fails the reservation.
    For Each orderItem As GACDTA.GOrderItem In orderItemList
      If Not String.IsNullOrEmpty(orderItem.PhotoPath) Then
        Try
          IO.File.Delete(orderItem.PhotoPath)
        Catch
        End Try
      End If
    Next

    Return GetReservationsStatus.Success
  End Function

  ''' <summary>
  ''' Outside DTA this reports success. Otherwise it commits the order loaded by the last
  ''' GetReservations and logs the service message on failure.
  ''' </summary>
  Public Shared Function CommitReservedOrder() As Boolean
    If GAccessControl.CurrentAccessControlType <> GAccessControl.AccessControlTypeEnum.AccessControlDTA Then
      Return True
    End If
    Dim result As ValidationView = CType(GAccessControl.CurrentAccessControl, GACDTA.GAccessControlDTA).CommitReservedOrder(_Order)
    If Not result.Value Then LogError("CommitReservedOrder Error : " & result.ErrorMessage)
    Return result.Value
  End Function

  Public Shared Sub UpdateBarcodeId()
    If GAccessControl.CurrentAccessControlType <> GAccessControl.AccessControlTypeEnum.AccessControlDTA Then Exit Sub
    Dim result As ValidationView = CType(GAccessControl.CurrentAccessControl, GACDTA.GAccessControlDTA).UpdateBarcodeId(_Order)
    If Not result.Value Then LogError("UpdateBarcodeId Error: " & result.ErrorMessage)
  End Sub

  ''' <summary>
  ''' Casts the current access control to the DTA type without checking the mode, so it relies on
  ''' DTA being active. Empty ids are skipped, and each data carrier is blocked from now until one
  ''' year later.
  ''' </summary>
  Public Shared Sub RevokePermissionAndBlockKeycard(ByVal sope As GSaleOpe)
    Dim dta As GACDTA.GAccessControlDTA = CType(GAccessControl.CurrentAccessControl, GACDTA.GAccessControlDTA)

    If sope._UPIDs IsNot Nothing Then
      For Each upid As String In sope._UPIDs
        If Not String.IsNullOrEmpty(upid) Then
          dta.RevokePermission(upid, "Incomplete Package")
        End If
      Next
    End If

    If sope._UTIDs IsNot Nothing Then
      For Each utid As String In sope._UTIDs
        If Not String.IsNullOrEmpty(utid) Then
          dta.BlockDataCarrier(GGlobal.UI.CompanyCode.Value, New DataCarrierIdView(utid), Date.Now, Date.Now.AddYears(1), "Incomplete Package")
        End If
      Next
    End If
  End Sub

  ''' <summary>
  ''' A Nothing result from the service means an error and an empty array means none found.
  ''' Otherwise every notification is wrapped in the requested language and the list is sorted using
  ''' GNotification's ordering.
  ''' </summary>
  Friend Shared Function GetNotifications(ByVal timestamp As DateTime, ByVal lang As GDeclaration.ELanguageAutomat) As GetNotificationsAnswer
    If GAccessControl.CurrentAccessControlType <> GAccessControl.AccessControlTypeEnum.AccessControlDTA Then
      Return New GetNotificationsAnswer(GetNotificationsResult.NotConfigured)
    End If
    Dim msgs As GACDTA.SalesMessageService.Notification() = CType(GAccessControl.CurrentAccessControl, GACDTA.GAccessControlDTA).GetNotification(timestamp)
    If msgs Is Nothing Then
      LogGError("GetNotifications Error")
      Return New GetNotificationsAnswer(GetNotificationsResult.ErrorOccured)
    End If
    If msgs.Length = 0 Then
      Return New GetNotificationsAnswer(GetNotificationsResult.NoneFound)
    End If
    Dim l As New List(Of GNotification)
    For Each msg As GACDTA.SalesMessageService.Notification In msgs
      l.Add(New GNotification(msg, lang))
    Next
    l.Sort()
    Return New GetNotificationsAnswer(l.ToArray())
  End Function

  ''' <summary>
  ''' Outside DTA, or when the contractor taken from the price group's external reference has no
  ''' catalogue, sale is allowed. Otherwise the catalogue's SaleEnabled flag decides.
  ''' </summary>
  Public Shared Function IsPriceGroupSaleEnabled(ByVal pg As GData.GPriceGroup) As Boolean
    If GAccessControl.CurrentAccessControlType <> GAccessControl.AccessControlTypeEnum.AccessControlDTA Then Return True
    Dim gacd As GACDTA.GAccessControlDTA = CType(GAccessControl.CurrentAccessControl, GACDTA.GAccessControlDTA)
    Dim contractorCode As GBasic.GBString = GBasic.GGBasic.GetChildCompanyCodeFromId(pg.ExternalRef.Value)
    Dim contractorCat As GACDTA.GContractorCatalogue = GACDTA.GContractorCatalogue.GetContractor(GGlobal.MyCompany.Code, contractorCode)
    If contractorCat Is Nothing Then Return True
    Return contractorCat.SaleEnabled.Value

  End Function

End Class
