' Describes one sellable ticket for the vending flow: a ticket, its price group, price category
' and usage, plus the additional (linked) products that go with it. There are two ways to set it
' up. Init reads link definitions from the price group and prices them by lookup, while
' InitReservation takes tickets and prices from a reservation order item. GetPriceWithLinkTickets
' then computes the unit price and the total with linked products and marks the ticket valid.
' PrepareSale accepts only a ticket so marked. The label, sort-order, photo and printing-format
' members read the state these steps fill in.
Imports GSDControl.GDeclaration
Imports GSDControl.GDevice
Imports GData.GDeclaration
Imports GBasic
Imports GBasic.GEnum
Imports GBasicCS.GDeclarationCS
Imports GTransmission
Imports GDevice
Imports GCard
Imports GUI
Imports GData
Imports GAutomat.GDeclaration

Public Class GTicketInfo
    Inherits GBaseTicketInfo

    ''' <summary>
    ''' Backs the overridable _PriceGroup accessor, so the base class sees the price group given to
    ''' the constructor.
    ''' </summary>
    Private ReadOnly Property __priceGroup() As GData.GPriceGroup
        Get
            Return Me.___priceGroup
        End Get
    End Property
    Friend Overrides ReadOnly Property _PriceGroup() As GData.GPriceGroup
        Get
            Return Me.__priceGroup
        End Get
    End Property
    ''' <summary>
    ''' Set once in the constructor and never reassigned here.
    ''' </summary>
    Private ___priceGroup As GData.GPriceGroup
    ''' <summary>
    ''' Filled by InitCommon. AgeMin, AgeMax and ConsumerCategorySortOrder read it, so they are
    ''' usable only after Init or InitReservation has succeeded.
    ''' </summary>
    Friend _CustomerType As GData.GCustomerType
    ''' <summary>
    ''' Total price: the main unit price, plus the main caution, plus each mandatory linked
    ''' product's unit price and caution times its link quantity. Optional linked products are never
    ''' added.
    ''' </summary>
    Friend _PriceWithLT As Decimal
    ''' <summary>
    ''' Set after the first successful CheckPrice. From then on, an optional linked product without
    ''' a price is treated as an error instead of being dropped.
    ''' </summary>
    Friend _bLinkTicketPriceChecked As Boolean
    Friend Overrides ReadOnly Property _ValidityStartDate() As GBasic.GBDate
        Get
            Return Me._StartValidityDate
        End Get
    End Property
    ''' <summary>
    ''' Start of validity used for pricing. GetPriceWithLinkTickets sets it from the chosen date;
    ''' InitReservation sets it from the order.
    ''' </summary>
    Friend _StartValidityDate As New GBasic.GBDate
    ''' <summary>
    ''' True only after GetPriceWithLinkTickets succeeded. PrepareSale refuses the ticket while it
    ''' is False.
    ''' </summary>
    Friend _bTicketValid As Boolean
    ''' <summary>
    ''' Rebuilt from scratch by LoadLinkTickets or LoadLinkTicketsReservation. CheckPrice may remove
    ''' optional entries from it.
    ''' </summary>
    Friend _LinkTickets As New List(Of GLinkTicketInfo)
    Friend _LastQuantityCalculatePrice As Short
    ''' <summary>
    ''' Stays Nothing when no access control is current or no matching product is found.
    ''' GetValidityLabel then falls back to Usage.
    ''' </summary>
    Friend _ACProductView As GSDControl.GProductView
    ''' <summary>
    ''' Both sort orders stay 0 when InitCommon finds no matching validity or product type.
    ''' </summary>
    Private _validitySortOrder As Long
    Private _productCategorySortOrder As Long

    ''' <summary>
    ''' Only stores the inputs. The ticket is not usable for sale until Init or InitReservation and
    ''' then GetPriceWithLinkTickets have run.
    ''' </summary>
    Public Sub New(ByVal priceCategory As GPriceCategory, ByVal PriceGroup As GData.GPriceGroup, ByVal Ticket As GData.GTicket, ByVal vUsage As Short)
        MyBase.New(priceCategory, Ticket, Nothing)
        Me.___priceGroup = PriceGroup
        Me._priceCategory = priceCategory
        _Usage = vUsage
    End Sub

    Public ReadOnly Property PriceCategory() As GPriceCategory
        Get
            Return _priceCategory
        End Get
    End Property

    ''' <summary>
    ''' Reads _CustomerType, which InitCommon fills.
    ''' </summary>
    Public ReadOnly Property AgeMin() As Integer
        Get
            Return Me._CustomerType.AgeMin
        End Get
    End Property

    Public ReadOnly Property AgeMax() As Integer
        Get
            Return Me._CustomerType.AgeMax
        End Get
    End Property

    Public ReadOnly Property IsPrintable() As Boolean
        Get
            Return Me._Ticket.Printable.Value
        End Get
    End Property

    Public ReadOnly Property TomorrowSaleAllowed() As Boolean
        Get
            Return Me._Ticket.TomorrowSaleAllowed.Value
        End Get
    End Property

    ''' <summary>
    ''' Call this only after GetPriceWithLinkTickets has returned True for the current date and
    ''' quantity. Returns Nothing if the ticket was never priced or if GSaleInfo.PrepareSale fails.
    ''' </summary>
    Public Function PrepareSale() As GSaleInfo
        If _bTicketValid = False Then
            GGlobal.LogError("PrepareSale Error - Invalid product (no price) " & PriceGroupTicketId)
            Return Nothing
        End If
        Dim SaleInfo As GSaleInfo = New GSaleInfo(Me)
        If SaleInfo.PrepareSale() = False Then
            Return Nothing
        End If

        ' In the pay-later context, the contract customer is taken from the category view only for
        ' the first sale, that is, while GGlobal.SaleInfos is still empty.
        If _priceCategory.Context = GDeclaration.EContext.EContextPayLater AndAlso GGlobal.SaleInfos.Count = 0 AndAlso _priceCategory.KCView.PayLaterContractCustomer IsNot Nothing Then
            GGlobal.ContractCustomer = _priceCategory.KCView.PayLaterContractCustomer
        End If

        Return SaleInfo
    End Function

    Public Function GetAdditionalProducts() As GLinkTicketInfo()
        Return Me._LinkTickets.ToArray()
    End Function

    ''' <summary>
    ''' True as soon as one linked product prints on its own support. Init uses this to reject such
    ''' packages on the external antenna.
    ''' </summary>
    Public ReadOnly Property HasPrintableAdditionalProducts() As Boolean
        Get
            For Each linkTicketInfo As GLinkTicketInfo In Me._LinkTickets
                If linkTicketInfo.bPrintApart Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Delegates to CheckValidateSale, which picks the date to check from the ticket's sale
    ''' validity rule.
    ''' </summary>
    Public Function IsTicketOKForSale(ByVal CurrentDateHour As Date, ByVal DateVal As Date) As Boolean
        Return CheckValidateSale(CurrentDateHour, DateVal)
    End Function

    ''' <summary>
    ''' Only reports whether a printing format exists for the main ticket and for every linked
    ''' product printed apart; the collected formats are discarded.
    ''' </summary>
    Public Function CheckPrintingFormat() As Boolean
        Dim PrintingFormats As New GGenericCollection(Of GPrintingFormat)
        If Not GetPrintingFormats(PrintingFormats) Then
            GGlobal.LogGError("CheckPrintingFormat failed")
            Return False
        Else
            Return True
        End If
    End Function

    ' bFeederBoth : True if both feeder are used (main and link tickets)
    Public Sub GetFeederUsed(ByRef bFeeder1 As Boolean, ByRef bFeeder2 As Boolean, ByRef bFeederBoth As Boolean)
        ' The flags are reset first, then each SetFeederUsed call adds the main support and each
        ' linked support in turn. The result therefore covers all printed items.
        bFeeder1 = False
        bFeeder2 = False
        bFeederBoth = False
        GGlobal.SetFeederUsed(_SSupport, bFeeder1, bFeeder2, bFeederBoth)
        For Each LinkTicketInfo As GLinkTicketInfo In _LinkTickets
            GGlobal.SetFeederUsed(LinkTicketInfo._SSupport, bFeeder1, bFeeder2, bFeederBoth)
        Next
    End Sub

    'Return False on error
    Friend Function GetPrintingFormats(ByVal collPrintingFormats As GGenericCollection(Of GPrintingFormat)) As Boolean
        ' The main ticket's format is added only when it is printable. Its key is the ticket code
        ' followed by the usage; for example, code X with usage 3 gives key X3.
        If _Ticket.Printable.Value Then
            Dim PrintingFormat As New GPrintingFormat
            If Not _Ticket.FindPrintingFormatInPG(Me._PriceGroup, Me._PriceGroup.CompanyCode, Me._SSupport.Support.Code, Me._SSupport.Printer.PrinterTypeCode, GData.GDeclaration.EPFType.EPrintingFormatTicket, PrintingFormat) Then
                Return False
            End If
            collPrintingFormats.Add(PrintingFormat, _Ticket.Code.Value & Me._Usage)
        End If

        Dim linkTicketInfo As GLinkTicketInfo
        ' Only linked products printed apart need their own format. Those printed on the main
        ' ticket are skipped.
        For Each linkTicketInfo In _LinkTickets
            If Not linkTicketInfo._bPrintApart Then
                Continue For
            End If
            Dim PrintingFormat As New GPrintingFormat
            If Not linkTicketInfo._Ticket.FindPrintingFormatInPG(Me._PriceGroup, Me._PriceGroup.CompanyCode, linkTicketInfo._SSupport.Support.Code, linkTicketInfo._SSupport.Printer.PrinterTypeCode, GData.GDeclaration.EPFType.EPrintingFormatTicket, PrintingFormat) Then
                Return False
            End If
            'collPrintingFormats.Add() raises an exception when an already added object is added again
            On Error Resume Next
            collPrintingFormats.Add(PrintingFormat, linkTicketInfo._Ticket.Code.Value & linkTicketInfo._Usage)
            On Error GoTo 0
        Next
        Return True
    End Function

    ''' <summary>
    ''' Both the photo check and the mandatory check exclude the reservation context, even when a
    ''' photo more-info is configured.
    ''' </summary>
    Public Function IsWithPhoto() As Boolean
        Return Me.HasPhoto And Me.Context <> GDeclaration.EContext.EContextReservation
    End Function

    Public ReadOnly Property IsPhotoMandatory() As Boolean
        Get
            Return Me._PhotoMandatory And Me.Context <> GDeclaration.EContext.EContextReservation
        End Get
    End Property
    ''' <summary>
    ''' _CodeMIPhoto is non-empty only when FindMoreInfoPhoto found the photo-control more-info for
    ''' this ticket.
    ''' </summary>
    Friend ReadOnly Property HasPhoto() As Boolean
        Get
            Return Not String.IsNullOrEmpty(Me._CodeMIPhoto)
        End Get
    End Property

    Public ReadOnly Property ProductSortOrder() As Long
        Get
            Return Me._Ticket.SortOrder
        End Get
    End Property

    Public ReadOnly Property ValiditySortOrder() As Long
        Get
            Return Me._validitySortOrder
        End Get
    End Property

    Public ReadOnly Property ProductCategorySortOrder() As Long
        Get
            Return Me._productCategorySortOrder
        End Get
    End Property

    Public ReadOnly Property ConsumerCategorySortOrder() As Long
        Get
            Return Me._CustomerType.SortOrder
        End Get
    End Property

    Public Function GetProductLabel(ByVal language As ELanguageAutomat) As String
        Return GGlobal.MTicket.FindILabel(language, _Ticket)
    End Function

    ''' <summary>
    ''' Label lookup for validity uses the UI company code and the usage. A result that is blank
    ''' after trimming is treated as not found.
    ''' </summary>
    Public Function GetValidityLabel(ByVal language As ELanguageAutomat) As String
        Dim Label As New GData.GLabelView
        If GValidity.FindBestLabel(GGlobal.UI.CompanyCode, New GBString(ValidityCategoryCode), Usage, GGlobal.ConvertLanguageToGData(language), Label) AndAlso _
            Trim(Label.Label) <> "" Then
            ' In the non-DTA mode, a pipe in a label marks a line break for display. The same
            ' replacement is done in each label getter below.
            If Not GGlobal.bDTAMode Then Label.Label = Label.Label.Replace("|", vbNewLine)
            Return Label.Label
        Else
            ' Fallback text is a number plus the unit label. The access-control product duration
            ' replaces the usage when it is known; for example, a duration of 7 gives "7 "
            ' followed by GetValidityCategoryLabel.
            Dim displayUsage As Integer = Usage
            If _ACProductView IsNot Nothing Then
                displayUsage = _ACProductView.Duration
            End If
            Return displayUsage.ToString & " " & GetValidityCategoryLabel(language)
        End If
    End Function

    Public Function GetProductCategoryLabel(ByVal language As ELanguageAutomat) As String
        Dim Label As New GData.GLabelView
        ' Uses the non-short-circuit And, so Label.Label is compared even when FindBestLabel
        ' fails. A missing label yields the code wrapped in angle brackets.
        If GProductType.FindBestLabel(GGlobal.MyCompany.Code, New GBString(ProductCategoryCode), GGlobal.ConvertLanguageToGData(language), Label) And Label.Label <> "" Then
            If Not GGlobal.bDTAMode Then Label.Label = Label.Label.Replace("|", vbNewLine)
            Return Label.Label
        Else
            Return "ProductCategory <" & ProductCategoryCode & ">"
        End If
    End Function

    Public Function GetConsumerCategoryLabel(ByVal language As ELanguageAutomat) As String
        Dim Label As New GData.GLabelView
        If GCustomerType.FindBestLabel(GGlobal.MyCompany.Code, New GBString(ConsumerCategoryCode), GGlobal.ConvertLanguageToGData(language), Label) And Label.Label <> "" Then
            If Not GGlobal.bDTAMode Then Label.Label = Label.Label.Replace("|", vbNewLine)
            Return Label.Label
        Else
            Return "ConsumerCategory <" & ConsumerCategoryCode & ">"
        End If
    End Function

    ''' <summary>
    ''' Looks up the unit label by validity category code only, without usage. GetValidityLabel uses
    ''' it for its fallback text.
    ''' </summary>
    Public Function GetValidityCategoryLabel(ByVal Language As ELanguageAutomat) As String
        Dim Label As New GData.GLabelView
        If GUnit.FindBestLabel(GGlobal.MyCompany.Code, New GBString(ValidityCategoryCode), GGlobal.ConvertLanguageToGData(Language), Label) And Label.Label <> "" Then
            If Not GGlobal.bDTAMode Then Label.Label = Label.Label.Replace("|", vbNewLine)
            Return Label.Label
        Else
            Return "ValidityCategory <" & ValidityCategoryCode & ">"
        End If
    End Function

    ''' <summary>
    ''' Reservation path: the price, quantity, deposit and start date come from the order item
    ''' instead of a price lookup, and link tickets come from its linked operations.
    ''' </summary>
    Friend Function InitReservation(ByVal orderItem As GACDTA.GOrderItem) As Boolean
        _OrderItem = orderItem
        If Not InitCommon() Then
            Return False
        End If

        ' The deposit follows the order instead of the automat's forced deposit used by Init.
        _Deposit = orderItem.Operation.Deposit.Value

        ' A printable ticket must have a support code that resolves to a valid print support.
        ' Otherwise the reservation cannot be prepared.
        If _Ticket.Printable.Value Then
            If _Ticket.Support_Code.Value <> "" Then
                _SSupport = GData.GPrintSupport.FindValidPrintSupport(_Ticket.CompanyCode.Value, _Ticket.Support_Code.Value, GDevice.GDeclaration.SupportTypeEnum.SupportTypeNone)
                If _SSupport Is Nothing Then
                    GGlobal.LogError("No media link defined for support " & Me.PriceGroupTicketId)
                    Return False
                End If
            Else
                GGlobal.LogError("Ticket is printable but it doesn't have any support " & Me.PriceGroupTicketId)
                Return False
            End If
        End If
        _DtaPrice = orderItem.DtaUnitPrice
        _UnitPrice = orderItem.Operation.TicketPrice.Value
        InitTaxRate()
        ' _PriceWithLT must start at the main unit price before LoadLinkTicketsReservation runs,
        ' because that method adds each linked price to it.
        _PriceWithLT = Me._UnitPrice
        _LastQuantityCalculatePrice = orderItem.Operation.Quantity
        _StartValidityDate.Value = orderItem.Operation.StartValidityDate.Value

        If LoadLinkTicketsReservation() = False Then
            Return False
        End If

        ' The photo more-info is looked up only when the order carries a photo path.
        If Not String.IsNullOrEmpty(_OrderItem.PhotoPath) Then
            Me._CodeMIPhoto = FindMoreInfoPhoto(Me._Ticket, _PhotoMandatory)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds one GLinkTicketInfo per linked operation of the order. An order without linked
    ''' operations leaves the list empty and succeeds.
    ''' </summary>
    Private Function LoadLinkTicketsReservation() As Boolean
        Dim linkTicketInfo As GLinkTicketInfo
        Dim linkTickets() As GData.GLinkTicket
        Dim msg As String

        _LinkTickets = New List(Of GLinkTicketInfo)
        If _OrderItem.LinkedOperations Is Nothing Then
            Return True
        End If
        linkTickets = _Ticket.FindAllLinkTicketsInPG(_PriceGroup)
        For Each operation As GACDTA.GOrderItem In _OrderItem.LinkedOperations
            Dim linkTicket As GData.GTicket = operation.Ticket
            Dim bPrintApart As Boolean = False
            Dim linkTicketData As GData.GLinkTicket
            ' In DTA mode no definition is matched, so bPrintApart stays False and every linked
            ' product prints with the main ticket.
            If GGlobal.bDTAMode = False Then
                ' Matches the price group's link definition by ticket code and minimum unit.
                linkTicketData = Array.Find(Of GData.GLinkTicket)(linkTickets, Function(t As GData.GLinkTicket) t.Ticket.Code.Value = operation.Ticket.Code.Value And t.Ticket.MinUnit = operation.Ticket.MinUnit)
                ' Printed apart only when the linked ticket is printable, a definition was found,
                ' and that definition does not print it on the main ticket.
                bPrintApart = operation.Ticket.Printable.Value AndAlso linkTicketData IsNot Nothing AndAlso linkTicketData.PrintedOnMainTicket = False
            End If
            linkTicketInfo = New GLinkTicketInfo(Me, linkTicket)
            With linkTicketInfo
                ._Usage = operation.TicketUsage
                ._OrderItem = operation
                ' Reservation links are always mandatory and never free, so a missing support for
                ' a link printed apart fails the whole reservation.
                ._LinkOptional = False
                ._bPrintApart = bPrintApart
                ._FreeLink = False
                ._LinkQuantity = operation.Operation.LinkQuantity
                ._Deposit = operation.Operation.Deposit.Value
                msg = "<" & linkTicket.Code.Value & ._Usage.ToString & " '" & linkTicket.Label.Value & "'>"

                ._DtaPrice = operation.DtaUnitPrice
                ._UnitPrice = operation.Operation.TicketPrice.Value
                .InitTaxRate()
                ' Adds the ordered link price times its link quantity. For example, a main price
                ' of 40 and a link at 3 with quantity 2 gives 46.
                Me._PriceWithLT += ._UnitPrice * ._LinkQuantity
                If Not String.IsNullOrEmpty(operation.PhotoPath) Then
                    ._CodeMIPhoto = FindMoreInfoPhoto(._Ticket, ._PhotoMandatory)
                End If
                If ._bPrintApart Then
                    If linkTicket.Support_Code.Value <> "" Then
                        ._SSupport = GPrintSupport.FindValidPrintSupport(linkTicket.CompanyCode.Value, linkTicket.Support_Code.Value, GDevice.GDeclaration.SupportTypeEnum.SupportTypeNone)
                    End If
                    If ._SSupport Is Nothing Then
                        GGlobal.LogWarningOrError(Not ._LinkOptional, "Additional product cannot be printed (no media link defined for support) " & Me.PriceGroupTicketId & " " & msg)
                        Return False
                    End If
                End If
            End With
            Me._LinkTickets.Add(linkTicketInfo)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Shared first step of Init and InitReservation. Only a missing customer type is fatal; a
    ''' missing product type or validity just leaves its sort order at 0.
    ''' </summary>
    Private Function InitCommon() As Boolean
        _CustomerType = GDataProxy.GetCustomerType(Me._Ticket.CustomerType_CompanyCode, Me._Ticket.CustomerType_Code)
        If _CustomerType Is Nothing Then
            GGlobal.LogGError("Error GetCustomerType " & Me.PriceGroupTicketId)
            Return False
        End If
        ' Must run before any label call that relies on _ACProductView.Duration.
        FindACProductView()
        Dim productType = GDataProxy.GetProductType(Me._Ticket.ProductType_CompanyCode, Me._Ticket.ProductType_Code)
        If productType IsNot Nothing Then
            Me._productCategorySortOrder = productType.SortOrder
        End If
        Dim validity = GDataProxy.GetValidity(Me._Ticket.Unit_CompanyCode, Me._Ticket.Unit_Code, Me._Usage)
        If validity IsNot Nothing Then
            Me._validitySortOrder = validity.SortOrder
        End If
        Return True
    End Function

    ''' <summary>
    ''' Normal sale path. The checks run in order, and the first failure logs and returns False.
    ''' Linked products must be loaded before the external-antenna package check, because that check
    ''' reads _LinkTickets.
    ''' </summary>
    Friend Function Init() As Boolean
        If Not InitCommon() Then
            Return False
        End If

        ' Every product sold here gets the automat's forced deposit value. LoadLinkTickets applies
        ' the same value to each linked product.
        _Deposit = GGlobal.UI.CashDesk.AutomatForceDeposit.Value

        If _Ticket.PriceMode <> GData.GDeclaration.ETicketPriceMode.ETicketPriceModeAutomatic Then
            GGlobal.LogError("Ticket price mode is not automatic " & Me.PriceGroupTicketId)
            Return False
        End If

        If _Ticket.B2CRequired.Value Then
            GGlobal.LogError("A B2C is required for this ticket " & Me.PriceGroupTicketId)
            Return False
        End If

        If _Ticket.Valid.Value = False Then
            GGlobal.LogError("Ticket is not valid (check Sale Authorization in Inventory) " & Me.PriceGroupTicketId)
            Return False
        End If

        ' The photo requirement is searched unconditionally here, unlike the reservation path.
        Me._CodeMIPhoto = FindMoreInfoPhoto(Me._Ticket, _PhotoMandatory)

        If LoadLinkTickets() = False Then
            Return False
        End If

        ' On the external antenna, a package whose linked products print apart is refused before
        ' the main ticket's support is checked.
        If _priceCategory.IsReloadExtensionPayLater AndAlso HasPrintableAdditionalProducts Then
            GGlobal.LogError("Product is not valid on external antenna because it has printable additional products (package): " & Me.PriceGroupTicketId)
            Return False
        End If

        If _Ticket.Printable.Value Then
            ' The external antenna uses the global external support. The product must be
            ' access-controlled and its own default support must be contactless.
            If _priceCategory.IsReloadExtensionPayLater Then
                _SSupport = GGlobal.PrintSupportForExternal
                If Not IsProductControlled(_PriceGroup, _Ticket, _Usage) Then
                    GGlobal.LogError("Product is not valid on external antenna because it is not a controlled product " & Me.PriceGroupTicketId)
                    Return False
                End If
                If Not IsDefaultSupportKeycard(_Ticket) Then
                    GGlobal.LogError("Product is not valid on external antenna because it is a paper/barcode ticket " & Me.PriceGroupTicketId)
                    Return False
                End If
            ElseIf _Ticket.Support_Code.Value <> "" Then
                _SSupport = GData.GPrintSupport.FindValidPrintSupport(_Ticket.CompanyCode.Value, _Ticket.Support_Code.Value, GDevice.GDeclaration.SupportTypeEnum.SupportTypeNone)
                If _SSupport Is Nothing Then
                    GGlobal.LogError("No media link defined for support " & Me.PriceGroupTicketId)
                    Return False
                End If
            Else
                GGlobal.LogError("Ticket is printable but it doesn't have any support " & Me.PriceGroupTicketId)
                Return False
            End If

            ' The caution is set up only for a printable main ticket; CheckPrice prices it when
            ' present.
            InitCaution()
        Else
            ' A non-printable main ticket is accepted only if at least one mandatory linked
            ' product prints apart, so the sale still yields a printed item.
            If CheckLinkTicketsPrintable() = False Then
                GGlobal.LogError("Ticket is not printable " & Me.PriceGroupTicketId)
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns False when no access control is current. Otherwise it asks the access control about
    ''' this price group, ticket and usage.
    ''' </summary>
    Private Function IsProductControlled(ByVal priceGroup As GData.GPriceGroup, ByVal ticket As GData.GTicket, ByVal usage As Short) As Boolean
        Dim filter As New GSDControl.GProductFilter
        If GSDControl.GAccessControl.CurrentAccessControl Is Nothing Then
            Return False
        End If
        filter.PriceGroup = priceGroup
        filter.Ticket = ticket
        filter.TicketUsage = usage
        Return GSDControl.GAccessControl.CurrentAccessControl.IsProductControlled(filter)
    End Function

    ''' <summary>
    ''' False when the ticket has no support code or the support cannot be resolved. Otherwise it
    ''' reflects whether the support's printer source is contactless.
    ''' </summary>
    Private Function IsDefaultSupportKeycard(ByVal ticket As GData.GTicket) As Boolean
        If String.IsNullOrEmpty(ticket.Support_Code.Value) Then
            Return False
        End If
        Dim support As GData.GPrintSupport = GData.GPrintSupport.FindValidPrintSupport(ticket.Support_CompanyCode.Value, ticket.Support_Code.Value, GDevice.GDeclaration.SupportTypeEnum.SupportTypeNone)
        If support Is Nothing Then
            Return False
        End If
        Return support.PrinterSource.IsContactless
    End Function

    ''' <summary>
    ''' An empty list, or a list with only optional links or links printed on the main ticket, gives
    ''' False.
    ''' </summary>
    Private Function CheckLinkTicketsPrintable() As Boolean
        For Each linkTicketInfo As GLinkTicketInfo In _LinkTickets
            If linkTicketInfo._LinkOptional = False And linkTicketInfo._bPrintApart Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Leaves _ACProductView unchanged when there is no current access control.
    ''' </summary>
    Private Sub FindACProductView()
        If GSDControl.GAccessControl.CurrentAccessControl Is Nothing Then
            Return
        End If
        Dim filter As New GSDControl.GProductFilter
        filter.PriceGroup = Me._PriceGroup
        filter.Ticket = Me._Ticket
        filter.TicketUsage = Me._Usage
        Me._ACProductView = GSDControl.GAccessControl.CurrentAccessControl.GetAccessControlProduct(filter)
    End Sub

    ''' <summary>
    ''' Prices the ticket for a date and quantity and returns both totals through the ByRef
    ''' arguments, which are left untouched on failure.
    ''' </summary>
    Public Function GetPriceWithLinkTickets(ByVal DateVal As Date, ByVal quantity As Short, ByRef pPriceWithLT As Decimal, ByRef pUnitPrice As Decimal) As Boolean
        ' Rebuilding the date drops any fraction of a second and marks the date as local; for
        ' example, 10:15:30.750 becomes 10:15:30.
        DateVal = New Date(DateVal.Year, DateVal.Month, DateVal.Day, DateVal.Hour, DateVal.Minute, DateVal.Second)
        DateVal = Date.SpecifyKind(DateVal, DateTimeKind.Local)
        _LastQuantityCalculatePrice = quantity
        _StartValidityDate.Value = DateVal
        ' Cleared before pricing, so a failed price check leaves the ticket invalid even if an
        ' earlier call had succeeded.
        _bTicketValid = False
        If CheckPrice(quantity) = False Then
            Return False
        End If
        pPriceWithLT = Me._PriceWithLT
        pUnitPrice = Me._UnitPrice
        _bTicketValid = True
        GGlobal.Trace(GBasicCS.TraceLevel.TraceLevel4, "GetPriceWithLinkTickets {0} Date={1} Qty={2} : {3} ({4})", Me.PriceGroupTicketId, DateVal, quantity, pPriceWithLT, Me._UnitPrice)
        Return True
    End Function

    ''' <summary>
    ''' In the pay-later context the amount comes from the category's pay-later data. Otherwise
    ''' GDTA.FindPriceMainTicket must succeed, and _UnitPrice is used as it stands after that call.
    ''' </summary>
    Private Function CheckPrice(ByVal quantity As Short) As Boolean
        If _priceCategory.Context = GDeclaration.EContext.EContextPayLater Then
            _UnitPrice = _priceCategory.KCView.PayLaterData.Amount
        Else
            If GDTA.FindPriceMainTicket(Me, quantity) = False Then
                GGlobal.LogError("Ticket cannot be sold: no price " & Me.PriceGroupTicketId)
                Return False
            End If
        End If
        InitTaxRate()
        ' Resets the running total on every call, so repeated pricing for new dates or quantities
        ' does not accumulate.
        _PriceWithLT = _UnitPrice

        ' The main caution is priced for a quantity of 1 and added once, not multiplied.
        If _Caution IsNot Nothing Then
            If GDTA.FindPriceLinkTicket(_Caution, 1) = False Then
                GGlobal.LogError("Ticket cannot be sold (caution has no price)" & Me.PriceGroupTicketId)
                Return False
            End If
            _Caution.InitTaxRate()
            Me._PriceWithLT += _Caution.UnitPrice
        End If

        If Me.CalculatePriceLinkTickets(quantity) = False Then
            Return False
        End If

        ' A non-zero total cannot be sold when the customer cannot pay and no payment terminal is
        ' in use. A total of 0 passes.
        If _PriceWithLT > 0 And _bCustomerPay = False And GGlobal.bUseTPE = False Then
            GGlobal.LogError("Ticket cannot be sold: not free and no payment available " & Me.PriceGroupTicketId)
            Return False
        End If

        'Remove optional additional product without price
        For Each linkTicketInfo As GLinkTicketInfo In _LinkTickets.ToArray
            If linkTicketInfo._bNoPrice And linkTicketInfo._LinkOptional Then
                ' On the first pricing, optional links without a price are dropped. On later
                ' pricings, any optional link still present had a price before, so losing it fails
                ' the sale.
                If _bLinkTicketPriceChecked Then
                    GGlobal.LogError("Error optional additional product: no price but had a price before " & Me.PriceGroupTicketId & " " & linkTicketInfo.TicketId)
                    Return False
                Else
                    _LinkTickets.Remove(linkTicketInfo)
                End If
            End If
        Next
        _bLinkTicketPriceChecked = True
        Return True
    End Function

    'Return False on error
    Private Function LoadLinkTickets() As Boolean
        ' The loop walks the price group's link definitions: FindFirstLinkTicketInPG on the first
        ' pass, then FindNextLinkTicketInPG, until one returns False.
        Dim linkTicketInfo As GLinkTicketInfo
        Dim msg As String
        Dim UsageLinkTicket As Short

        _LinkTickets = New List(Of GLinkTicketInfo)
        ' In the pay-later context there are no linked products.
        If _priceCategory.Context = GDeclaration.EContext.EContextPayLater Then
            Return True
        End If

        Dim first As Boolean = False
        While True
            Dim linkTicket As New GData.GTicket
            Dim linkTicketType As GData.GDeclaration.ELinkTicketType = Nothing
            Dim bPrintApart As New GBasic.GBBoolean
            Dim bFreeLink As New GBasic.GBBoolean
            Dim bBindToUnitUsage As New GBasic.GBBoolean
            Dim bPrintPhoto As New GBasic.GBBoolean
            Dim bControl As New GBasic.GBBoolean
            ' The flag is False only for the first pass; the name reads the other way round.
            If first Then
                If Me._Ticket.FindNextLinkTicketInPG(linkTicket, linkTicketType, bPrintApart, bFreeLink, bBindToUnitUsage, UsageLinkTicket, bPrintPhoto, bControl) = False Then
                    Exit While
                End If
            Else
                first = True
                If Me._Ticket.FindFirstLinkTicketInPG(_PriceGroup, linkTicket, linkTicketType, bPrintApart, bFreeLink, bBindToUnitUsage, UsageLinkTicket, bPrintPhoto, bControl) = False Then
                    Exit While
                End If
            End If
            linkTicketInfo = New GLinkTicketInfo(Me, linkTicket)
            With linkTicketInfo
                ' Both the optional and the choice link types count as optional. An optional link
                ' that fails a check is skipped, while a mandatory one fails Init.
                ._LinkOptional = linkTicketType = GData.GDeclaration.ELinkTicketType.ELinkTicketTypeOptional OrElse linkTicketType = GData.GDeclaration.ELinkTicketType.ELinkTicketTypeChoice
                ' Set when the definition's flag is False and the linked ticket is printable.
                ._bPrintApart = bPrintApart.Value = False And linkTicket.Printable.Value
                ._FreeLink = bFreeLink.Value
                ._LinkQuantity = UsageLinkTicket
                ._Deposit = GGlobal.UI.CashDesk.AutomatForceDeposit.Value
                ' A link bound to the unit usage takes the main usage if the link ticket allows
                ' it. Otherwise it takes its minimum unit and the quantity is scaled: main usage 6
                ' with link max 3, min 1 and quantity 1 gives usage 1 and quantity 6.
                If bBindToUnitUsage.Value Then
                    If _Usage <= linkTicket.MaxUnit Then
                        ._Usage = _Usage
                    Else
                        ._Usage = linkTicket.MinUnit
                        ._LinkQuantity *= _Usage
                    End If
                Else
                    ._Usage = linkTicket.MinUnit
                End If
                msg = "<" & linkTicket.Code.Value & ._Usage.ToString & " '" & linkTicket.Label.Value & "'>"

                If bPrintPhoto.Value Then
                    ._CodeMIPhoto = FindMoreInfoPhoto(linkTicket, ._PhotoMandatory)
                End If
                If ._bPrintApart Then
                    ' The same external-antenna rules as for the main ticket apply to each linked
                    ' product printed apart.
                    If _priceCategory.IsReloadExtensionPayLater Then
                        ._SSupport = GGlobal.PrintSupportForExternal
                        If Not IsProductControlled(_PriceGroup, ._Ticket, ._Usage) Then
                            GGlobal.LogWarningOrError(Not ._LinkOptional, "Additional product is not valid on external antenna because it is not a controlled product " & Me.PriceGroupTicketId & " " & msg)
                            ' Continue While skips the Add below, so a rejected optional link is
                            ' left out of _LinkTickets.
                            If ._LinkOptional Then
                                Continue While
                            End If
                            Return False
                        End If
                        If Not IsDefaultSupportKeycard(._Ticket) Then
                            GGlobal.LogWarningOrError(Not ._LinkOptional, "Product is not valid on external antenna because it is a paper/barcode ticket " & Me.PriceGroupTicketId & " " & msg)
                            If ._LinkOptional Then
                                Continue While
                            End If
                            Return False
                        End If
                    Else
                        If linkTicket.Support_Code.Value <> "" Then
                            ._SSupport = GData.GPrintSupport.FindValidPrintSupport(linkTicket.CompanyCode.Value, linkTicket.Support_Code.Value, GDevice.GDeclaration.SupportTypeEnum.SupportTypeNone)
                        End If
                        ' A missing support code leaves _SSupport Nothing, which is handled the
                        ' same way as an unresolved support.
                        If ._SSupport Is Nothing Then
                            GGlobal.LogWarningOrError(Not ._LinkOptional, "Additional product cannot be printed (no media link defined for support) " & Me.PriceGroupTicketId & " " & msg)
                            If ._LinkOptional Then
                                Continue While
                            End If
                            Return False
                        End If
                    End If
                    ' Cautions exist only for linked products printed apart;
                    ' CalculatePriceLinkTickets prices them.
                    .InitCaution()
                End If
            End With
            Me._LinkTickets.Add(linkTicketInfo)
        End While
        Return True
    End Function

    ''' <summary>
    ''' Adds mandatory link prices and cautions to _PriceWithLT. Optional links that cannot be
    ''' priced or paid are flagged with _bNoPrice instead of failing, and CheckPrice removes them
    ''' afterwards.
    ''' </summary>
    Private Function CalculatePriceLinkTickets(ByVal quantity As Short) As Boolean
        For Each LinkTicketInfo As GLinkTicketInfo In _LinkTickets
            With LinkTicketInfo
                If ._Caution IsNot Nothing Then
                    ' And binds tighter than Or here. The caution fails if its lookup fails, or if
                    ' it has a non-zero price that neither the customer nor a payment terminal can
                    ' cover.
                    If GDTA.FindPriceLinkTicket(._Caution, 1) = False Or ._Caution._UnitPrice > 0 And ._Caution._bCustomerPay = False And GGlobal.bUseTPE = False Then
                        GGlobal.LogWarningOrError(Not ._LinkOptional, "Mandatory additional product cannot be sold (caution has no price)" & Me.PriceGroupTicketId & " " & .TicketId)
                        If ._LinkOptional Then
                            ._bNoPrice = True
                            Continue For
                        Else
                            Return False
                        End If
                    End If
                    ._Caution.InitTaxRate()
                    ' The caution counts toward the total only for mandatory links, multiplied by
                    ' the link quantity.
                    If ._LinkOptional = False Then
                        Me._PriceWithLT += ._Caution._UnitPrice * ._LinkQuantity
                    End If
                End If
                ' The unit price is zeroed before the lookup, so a free link keeps a price of 0
                ' and its tax rate is computed on 0.
                ._UnitPrice = 0
                .InitTaxRate()
                If ._FreeLink = False Then
                    Dim ret As Boolean = GDTA.FindPriceLinkTicket(LinkTicketInfo, .LinkQuantity)
                    ' Same test as for the caution: either no price was found, or a non-zero price
                    ' cannot be paid.
                    If ret = False Or ._UnitPrice > 0 And ._bCustomerPay = False And GGlobal.bUseTPE = False Then
                        If ret = False Then
                            GGlobal.LogWarningOrError(Not ._LinkOptional, "Mandatory additional product cannot be sold (no price)" & Me.PriceGroupTicketId & " " & .TicketId)
                        Else
                            GGlobal.LogWarningOrError(Not ._LinkOptional, "Mandatory additional product cannot be sold (no payment available)" & Me.PriceGroupTicketId & " " & .TicketId)
                        End If
                        If ._LinkOptional Then
                            ._bNoPrice = True
                            Continue For
                        Else
                            Return False
                        End If
                    End If
                    ' For example, a mandatory link priced 3 with link quantity 2 adds 6 to the
                    ' total.
                    If ._LinkOptional = False Then
                        Me._PriceWithLT += ._UnitPrice * ._LinkQuantity
                    End If
                End If
            End With
        Next
        Return True
    End Function

    ''' <summary>
    ''' Scans all more-info links of the ticket in the price group. It returns the code of the first
    ''' photo-control more-info and sets mandatory from its control flag, or "" with mandatory False
    ''' when none is found.
    ''' </summary>
    Friend Function FindMoreInfoPhoto(ByVal Ticket As GData.GTicket, ByRef mandatory As Boolean) As String
        Dim mi As New GData.GMoreInfo

        Dim bPrompt As New GBasic.GBBoolean
        Dim bControl As New GBasic.GBBoolean
        Dim bMips As New GBasic.GBBoolean
        Dim MinStartDate As New GBasic.GBDate
        Dim MAxStartDate As New GBasic.GBDate
        Dim Duration As Short
        Dim UsageDuration As Short
        Dim vResult As Boolean
        Dim bFound As Boolean

        Dim CodeMoreInfo As String = ""
        mandatory = False

        ' The external antenna never requires a photo.
        If _priceCategory.IsReloadExtensionPayLater Then
            Return ""
        End If

        vResult = Ticket.FindFirstLinkMoreInfoInPG(_PriceGroup,
                                                     mi,
                                                     bPrompt,
                                                     bControl,
                                                     MinStartDate,
                                                     MAxStartDate,
                                                     Duration,
                                                     UsageDuration,
                                                     bMips)
        While vResult
            ' Once bFound is set, later entries are ignored, but the loop still runs to the end of
            ' the list.
            If Not bFound AndAlso mi.MIType = GData.GDeclaration.EMoreInfoType.EMoreInfoTypeMoreInfo Then
                bFound = (mi.Code.Value = UpgradeSupport.GGSDC.MoreInfoPhotoControl)
                If bFound Then
                    CodeMoreInfo = mi.Code.Value
                    mandatory = bControl.Value
                End If
            End If
            vResult = Ticket.FindNextLinkMoreInfoInPG(mi,
                                                         bPrompt,
                                                         bControl,
                                                         MinStartDate,
                                                         MAxStartDate,
                                                         Duration,
                                                         UsageDuration,
                                                         bMips)
        End While

        Return CodeMoreInfo
    End Function

    ''' <summary>
    ''' The sale validity rule selects the date that ValidateSale checks: the requested start date,
    ''' the computed end of validity, or the current date and hour.
    ''' </summary>
    Friend Function CheckValidateSale(ByVal CurrentDateHour As Date, ByVal DateVal As Date) As Boolean
        Dim CanSaleDate As New GBasic.GBDate
        Dim vResult As Boolean
        Dim d As New GBasic.GBDate
        d.Value = DateVal
        vResult = True
        Dim msg As String = ""
        Select Case _Ticket.SaleValidityRule
            Case GData.GDeclaration.ESaleValidityRule.ESaleValidityRuleSaleStartValidityDateTime
                vResult = _Ticket.ValidateSale(d)
                msg = "StartValidityDate=" & d.Value
            Case GData.GDeclaration.ESaleValidityRule.ESaleValidityRuleSaleEndValidityDateTime
                If _Ticket.CalculateStopValidityDateInPG(_PriceGroup, d, _Usage, CanSaleDate) Then
                    ' When the stop date cannot be computed or is null, vResult stays True and the
                    ' sale is allowed.
                    If Not CanSaleDate.DateIsNull Then
                        vResult = _Ticket.ValidateSale(CanSaleDate)
                        msg = "EndValidityDate=" & CanSaleDate.Value
                    End If
                End If
            Case Else
                CanSaleDate.Value = CurrentDateHour
                vResult = _Ticket.ValidateSale(CanSaleDate)
                msg = "SaleDate=" & CanSaleDate.Value
        End Select
        ' The trace records which date was checked and the outcome, at trace level 4.
        GGlobal.Trace(GBasicCS.TraceLevel.TraceLevel4, "IsTicketOKForSale {0} - {1} : {2}", Me.PriceGroupTicketId, msg, vResult)
        Return vResult
    End Function
End Class
