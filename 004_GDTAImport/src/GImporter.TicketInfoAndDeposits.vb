' Writes the follow-up data for products already imported from a contractor catalogue, covering
' ticket printing formats, linked additional tickets, next-day sale flags and deposit media
' (supports). SaveTicketInfo walks the catalogue products and finds each imported ticket by its
' external ref. For each ticket it either saves a price-group-specific GParamTicket or keeps the
' base GTicket, then calls SaveMoreInfo, the matching SaveFormat overload and LinkTicket for
' additional products. ImportDeposits points imported supports at their tickets using the
' service's media assignments; when there are none it falls back to ImportDepositsOld, which
' detects deposit products itself and hands them to LinkDepositToSupport and
' ChangeAddProductInSupport. A data-layer failure raises an error event and returns False, while
' missing records are mostly skipped.
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Drawing
Imports GACDTA
Imports GBasic
Imports GData
Imports System.Linq
Imports GDevice
Imports System.Reflection
Imports GACDTA.BookingServiceRef
Imports System.Xml.Serialization
Imports GDTAImport.ProductsServiceRef

Partial Public Class GImporter

#Region "Ticket"

    ''' <summary>
    ''' Returns False only when a ticket lookup by external ref yields Nothing, which is treated as
    ''' a data-layer error. Products that were never imported are skipped. Every other path ends in
    ''' True, whatever the individual Update, AddNew and LinkTicket calls return.
    ''' </summary>
    Private Function SaveTicketInfo(ByVal ContCat As ContractorCatalogue, Cat As InventoryService.Catalog) As Boolean
        Dim TickList As GBasic.GGenericCollection(Of GData.GTicket)
        Dim TickOptional As GData.GTicket
        Dim ParamTick As GData.GParamTicket
        Dim res As Boolean
        ' The counter starts at the product count and the total is twice that, so this pass covers
        ' the upper half of the progress range. With 10 products it reports 10 through 19 out of
        ' 20, each report raised before the increment.
        Dim count As Integer = Cat.Products.Length
        For Each prod In Cat.Products
            RaiseEvent ProgressEvent(Cat.Products.Length * 2, count)
            count += 1
            ' External refs are built by FormatId from the contractor catalogue id plus the
            ' product id. An empty result means the product was not imported, so it is skipped
            ' rather than treated as an error.
            TickList = GData.GTicket.FindByExternalRef(New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(prod.Id))))
            If TickList Is Nothing Then
                Trace.Print(GBasicCS.TraceLevel.Error, GGlobal.MyGdata.GD.Error.message.Message)
                RaiseErrorEvent()
                Return False
            End If
            If TickList.Count <= 0 Then Continue For

            ' Each product can expand into several DTicket entries, one per consumer and price
            ' category combination. Each entry is resolved to a stored ticket by company code,
            ' code and MinUnit. Entries whose ticket is not found are silently passed over.
            Dim TickTemp = MakeTicketCodes(ContCat, Cat, prod, True)

            For Each Ticket As DTicket In TickTemp
                TickOptional = New GData.GTicket
                If GGlobal.MyGdata.GD.FindTicket(Ticket.CompanyCode, Ticket.Code, Ticket.MinUnit, TickOptional) Then

                    Dim PriceGroupOptional = New GData.GPriceGroup
                    ' The price group is looked up only when price categories are enabled. When
                    ' they are disabled, the condition below is False at once and the base ticket
                    ' branch is taken.
                    If WithPriceCategories Then
                        GGlobal.MyGdata.GD.FindPriceGroup(New GBasic.GBString(Ticket.PriceGroup_CompanyCode), New GBasic.GBString(Ticket.PriceGroup_Code), PriceGroupOptional)
                    End If
                    ' A group goes the param-ticket way only when its code is not "STAND" and its
                    ' label does not start with "[" plus the contractor name. For example, for
                    ' contractor "X", a group labelled "[X] Adult" keeps the base ticket, while a
                    ' group coded "RED" with label "Red tariff" gets a GParamTicket.
                    If WithPriceCategories AndAlso PriceGroupOptional.Code.Value <> "STAND" AndAlso Not PriceGroupOptional.Label.Value.StartsWith("[" + GetText(ContCat.contractor.Name)) Then
                        'This is a explicit price group => change the ticket to paramTickets
                        ParamTick = New GData.GParamTicket
                        ' The param ticket is keyed by the price group's company and code plus the
                        ' ticket's company, code and MinUnit. CopyTicketToParamTicket runs in both
                        ' branches, so a re-import refreshes an existing param ticket from the
                        ' current ticket before Update. Otherwise AddNew creates it.
                        If GGlobal.MyGdata.GD.FindParamTicket(New GBasic.GBString(Ticket.PriceGroup_CompanyCode), New GBasic.GBString(Ticket.PriceGroup_Code), Ticket.CompanyCode, Ticket.Code, Ticket.MinUnit, ParamTick) Then
                            CopyTicketToParamTicket(TickOptional, Ticket.PriceGroup_Code, Ticket.PriceGroup_CompanyCode, ParamTick)
                            res = ParamTick.Update()
                        Else
                            CopyTicketToParamTicket(TickOptional, Ticket.PriceGroup_Code, Ticket.PriceGroup_CompanyCode, ParamTick)
                            res = ParamTick.AddNew()
                        End If
                        ' Extra info, formats and links are written only after the param ticket
                        ' was stored. Because ParamTick is a GParamTicket, the GParamTicket
                        ' overload of SaveFormat is the one called.
                        If res Then
                            SaveMoreInfo(prod, Ticket, ParamTick)
                            SaveFormat(ContCat, Cat, ParamTick, prod, Ticket)

                            ' Additional-product links are made only for merchandize products, and
                            ' explicitly not for package products.
                            If TypeOf prod Is InventoryService.MerchandizeProduct AndAlso Not TypeOf prod Is InventoryService.PackageProduct Then
                                'Adding of an other ticket
                                For Each linkedTick As InventoryService.AdditionalProductItem In Ticket.LinkedTickets
                                    ' A consumer category is chosen for the linked product in one
                                    ' of three ways. First, each explicit ConsumerCategoryId gets
                                    ' its own link. Failing that, the default CONSCAT category is
                                    ' used if exactly one customer type carries that external ref.
                                    ' Only when that CONSCAT type exists but yields no linked
                                    ' product is the ticket's own consumer ref tried, again
                                    ' requiring exactly one customer type.
                                    If Not linkedTick.ConsumerCategoryIds Is Nothing Then
                                        For Each consumerId In linkedTick.ConsumerCategoryIds
                                            Dim G7ProductLink = GetLinkedProduct(ContCat, linkedTick, consumerId)
                                            If G7ProductLink Is Nothing Then Continue For
                                            Dim TickLink = New GTicketCodeUsage(G7ProductLink.CompanyCode.Value, G7ProductLink.Code.Value, G7ProductLink.MinUnit)
                                            Dim tickType = AdditionalProductType(linkedTick.UsageType)
                                            Dim sameTicket = New GBasic.GBBoolean(linkedTick.IssueOnSameTicket)
                                            ' CShort throws an OverflowException for quantities
                                            ' above 32767. Update runs after every single link, so
                                            ' each link is persisted as soon as it is added.
                                            ParamTick.LinkTicket(TickLink, tickType, sameTicket, New GBasic.GBBoolean(False), New GBasic.GBBoolean(False), CShort(linkedTick.Quantity), New GBasic.GBBoolean(False), New GBasic.GBBoolean(False), False)
                                            ParamTick.Update()
                                        Next
                                    ElseIf GData.GCustomerType.FindByExternalRef(New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(CONSCAT)))).Count = 1 Then
                                        Dim G7ProductLink = GetLinkedProduct(ContCat, linkedTick, CONSCAT)
                                        If Not G7ProductLink Is Nothing Then
                                            Dim TickLink = New GTicketCodeUsage(G7ProductLink.CompanyCode.Value, G7ProductLink.Code.Value, G7ProductLink.MinUnit)
                                            Dim tickType = AdditionalProductType(linkedTick.UsageType)
                                            Dim sameTicket = New GBasic.GBBoolean(linkedTick.IssueOnSameTicket)
                                            ParamTick.LinkTicket(TickLink, tickType, sameTicket, New GBasic.GBBoolean(False), New GBasic.GBBoolean(False), CShort(linkedTick.Quantity), New GBasic.GBBoolean(False), New GBasic.GBBoolean(False), False)
                                            ParamTick.Update()
                                        ElseIf GData.GCustomerType.FindByExternalRef(New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(Ticket.Consumer_ExternalRef)))).Count = 1 Then
                                            G7ProductLink = GetLinkedProduct(ContCat, linkedTick, Ticket.Consumer_ExternalRef)
                                            If Not G7ProductLink Is Nothing Then
                                                Dim TickLink = New GTicketCodeUsage(G7ProductLink.CompanyCode.Value, G7ProductLink.Code.Value, G7ProductLink.MinUnit)
                                                Dim tickType = AdditionalProductType(linkedTick.UsageType)
                                                Dim sameTicket = New GBasic.GBBoolean(linkedTick.IssueOnSameTicket)
                                                ParamTick.LinkTicket(TickLink, tickType, sameTicket, New GBasic.GBBoolean(False), New GBasic.GBBoolean(False), CShort(linkedTick.Quantity), New GBasic.GBBoolean(False), New GBasic.GBBoolean(False), False)
                                                ParamTick.Update()
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Else
                        'The ticket proposed is in fact a price group
                        'or no price category provided (only one Ticket Price is available)
                        SaveMoreInfo(prod, Ticket, TickOptional)
                        ' This branch also covers an explicit price group when WithPriceCategories
                        ' is False, because the condition above then fails at its first term. The
                        ' link logic that follows mirrors the param-ticket branch, but on the base
                        ' ticket.
                        SaveFormat(ContCat, Cat, TickOptional, prod, Ticket)

                        ' Same consumer-category selection as for param tickets: explicit ids,
                        ' then a single CONSCAT customer type, then (inside that branch) the
                        ' ticket's own consumer ref.
                        If TypeOf prod Is InventoryService.MerchandizeProduct AndAlso Not TypeOf prod Is InventoryService.PackageProduct Then
                            'Adding of an other ticket
                            For Each linkedTick As InventoryService.AdditionalProductItem In Ticket.LinkedTickets
                                If Not linkedTick.ConsumerCategoryIds Is Nothing Then
                                    For Each consumerId In linkedTick.ConsumerCategoryIds
                                        Dim G7ProductLink = GetLinkedProduct(ContCat, linkedTick, consumerId)
                                        If G7ProductLink Is Nothing Then Continue For
                                        Dim TickLink = New GTicketCodeUsage(G7ProductLink.CompanyCode.Value, G7ProductLink.Code.Value, G7ProductLink.MinUnit)
                                        Dim tickType = AdditionalProductType(linkedTick.UsageType)
                                        Dim sameTicket = New GBasic.GBBoolean(linkedTick.IssueOnSameTicket)
                                        TickOptional.LinkTicket(TickLink, tickType, sameTicket, New GBasic.GBBoolean(False), New GBasic.GBBoolean(False), CShort(linkedTick.Quantity), New GBasic.GBBoolean(False), New GBasic.GBBoolean(False), False)
                                        TickOptional.Update()
                                    Next
                                ElseIf GData.GCustomerType.FindByExternalRef(New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(CONSCAT)))).Count = 1 Then
                                    Dim G7ProductLink = GetLinkedProduct(ContCat, linkedTick, CONSCAT)
                                    If Not G7ProductLink Is Nothing Then
                                        Dim TickLink As New GTicketCodeUsage(G7ProductLink.CompanyCode.Value, G7ProductLink.Code.Value, G7ProductLink.MinUnit)
                                        Dim tickType As GData.GDeclaration.ELinkTicketType = AdditionalProductType(linkedTick.UsageType)
                                        Dim sameTicket As New GBasic.GBBoolean(linkedTick.IssueOnSameTicket)
                                        TickOptional.LinkTicket(TickLink, tickType, sameTicket, New GBasic.GBBoolean(False), New GBasic.GBBoolean(False), CShort(linkedTick.Quantity), New GBasic.GBBoolean(False), New GBasic.GBBoolean(False), False)
                                        TickOptional.Update()
                                    ElseIf GData.GCustomerType.FindByExternalRef(New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(Ticket.Consumer_ExternalRef)))).Count = 1 Then
                                        G7ProductLink = GetLinkedProduct(ContCat, linkedTick, Ticket.Consumer_ExternalRef)
                                        If Not G7ProductLink Is Nothing Then
                                            Dim TickLink As New GTicketCodeUsage(G7ProductLink.CompanyCode.Value, G7ProductLink.Code.Value, G7ProductLink.MinUnit)
                                            Dim tickType As GData.GDeclaration.ELinkTicketType = AdditionalProductType(linkedTick.UsageType)
                                            Dim sameTicket As New GBasic.GBBoolean(linkedTick.IssueOnSameTicket)
                                            TickOptional.LinkTicket(TickLink, tickType, sameTicket, New GBasic.GBBoolean(False), New GBasic.GBBoolean(False), CShort(linkedTick.Quantity), New GBasic.GBBoolean(False), New GBasic.GBBoolean(False), False)
                                            TickOptional.Update()
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            Next
        Next
        ' Reaching here means no lookup returned Nothing. Failed saves inside the loops do not
        ' change the result.
        Return True

    End Function
#End Region
    ''' <summary>
    ''' Rebuilds _SupportCol from every support of the current company. It walks them with the
    ''' FindFirstSupport / FindNextSupport cursor pair, which must be used in that order. Only
    ''' supports with an empty ExternalRef are kept; supports created by this import carry a
    ''' catalogue-based ExternalRef, as CloneSupport shows.
    ''' </summary>
    Private Sub MakeSupportCol()
        Dim SupportOptional = New GData.GSupport
        Dim resB As Boolean

        _SupportCol = New GBasic.GGenericCollection(Of GData.GSupport)
        resB = GGlobal.MyGdata.GD.FindFirstSupport(GGlobal.GDTAI.Company.Code, SupportOptional)
        While resB
            If SupportOptional.ExternalRef.Value = "" Then _SupportCol.Add(SupportOptional)
            ' A fresh object is needed on each pass because the previous one may now be held by
            ' _SupportCol, and refilling it would overwrite the stored entry.
            SupportOptional = New GData.GSupport
            resB = GGlobal.MyGdata.GD.FindNextSupport(SupportOptional)
        End While
    End Sub

#Region "DEPOSIT"

    ''' <summary>
    ''' Only TicketProduct entries get printing formats; any other product is simply marked not
    ''' printable. The default consumer (CONSCAT) and default price category (DEFPRICAT) are passed
    ''' to AssignMediaToTicket as empty strings, meaning no specific category.
    ''' </summary>
    Private Sub SaveFormat(ByVal ContCat As ContractorCatalogue, ByVal Cat As InventoryService.Catalog, ByVal Tick As GData.GTicket, ByVal prod As InventoryService.Product, ByVal dt As DTicket)
        If TypeOf prod Is InventoryService.TicketProduct Then
            Dim ConsumerCatId As String = String.Empty
            If dt.Consumer_ExternalRef <> CONSCAT Then ConsumerCatId = dt.Consumer_ExternalRef

            Dim PriceCatId As String = String.Empty
            If dt.PriceGroup_ExternalRef <> DEFPRICAT Then PriceCatId = dt.PriceGroup_ExternalRef

            AssignMediaToTicket(prod, ConsumerCatId, PriceCatId, Tick)

            'searching the media to create for the ticket
            Dim TickProd As InventoryService.TicketProduct = CType(prod, InventoryService.TicketProduct)

            ' Mask keys hold raw category ids while the DTicket refs are full external refs, so
            ' matching is done with EndsWith. An empty id in a key matches every consumer or price
            ' category.
            If Not TickProd.PrintMaskMap Is Nothing AndAlso TickProd.PrintMaskMap.Length > 0 Then
                For Each PrintMaskMapItem As InventoryService.PrintMaskMapItem In TickProd.PrintMaskMap
                    'if the print mask is specific to another consumer, continue
                    If Not String.IsNullOrEmpty(PrintMaskMapItem.Key.ConsumerCategoryId) AndAlso Not dt.Consumer_ExternalRef.EndsWith(PrintMaskMapItem.Key.ConsumerCategoryId) Then Continue For
                    'if the print mask is specific to another price category, continue
                    Dim samePriceCategory As Boolean = String.IsNullOrEmpty(PrintMaskMapItem.Key.PriceCategoryId) OrElse dt.PriceGroup_ExternalRef.EndsWith(PrintMaskMapItem.Key.PriceCategoryId)
                    'if the mask is not repeated for each price and consumer category, assign it to the only possible price
                    If Not samePriceCategory AndAlso TickProd.PrintMaskMap.Length = 1 And Not TickProd.PriceCategoryIds Is Nothing AndAlso TickProd.PriceCategoryIds.Length = 1 Then
                        ' A single mask on a product with exactly one price category applies to
                        ' that ticket even when the price id in the key does not match its ref.
                        samePriceCategory = True
                    End If
                    If Not samePriceCategory Then Continue For

                    Dim pf As GData.GPrintingFormat
                    Dim res As Boolean
                    pf = New GData.GPrintingFormat
                    ' The printing format code is the ticket code followed by MinUnit as text, for
                    ' example code "ADU" with MinUnit 1 gives "ADU1". Printed and receipt masks
                    ' are both looked up under this same name.
                    Dim FormatName As String = Tick.Code.Value & Tick.MinUnit.ToString
                    'Printed Ticket (always present)
                    If PrintMaskMapItem.Key.PrintMaskUsage = InventoryService.PrintMaskUsageEnum.Printed OrElse PrintMaskMapItem.Key.PrintMaskUsage = InventoryService.PrintMaskUsageEnum.Unknown Then
                        ' Printed or Unknown usage becomes the ticket's main format (G7PF_Ticket).
                        ' The format is linked only if ManageBasePrintMasks succeeds and a format
                        ' of that name then exists for the company.
                        If ManageBasePrintMasks(ContCat, Cat, PrintMaskMapItem.Value.PrintMaskId, prod, PrintMaskMapItem.Key.ConsumerCategoryId, PrintMaskMapItem.Key.PriceCategoryId, PrintMaskMapItem.Value.TicketMediaId, PrintMaskMapItem.Key.PrintMaskUsage, FormatName, Tick) Then
                            res = GGlobal.MyGdata.GD.FindPrintingFormat(GGlobal.GDTAI.Company.Code, New GBasic.GBString(FormatName), pf)
                            If res Then Tick.LinkPrintingFormat(GData.GDeclaration.EPFType.G7PF_Ticket, pf.CompanyCode, pf.Code)
                        End If
                    End If
                    ' Receipt masks are linked as G7PF_LinkedTicket rather than as the main ticket
                    ' format.
                    If PrintMaskMapItem.Key.PrintMaskUsage = InventoryService.PrintMaskUsageEnum.Receipt Then
                        res = ManageBasePrintMasks(ContCat, Cat, PrintMaskMapItem.Value.PrintMaskId, prod, PrintMaskMapItem.Key.ConsumerCategoryId, PrintMaskMapItem.Key.PriceCategoryId, PrintMaskMapItem.Value.TicketMediaId, PrintMaskMapItem.Key.PrintMaskUsage, FormatName, Tick)
                        If res Then
                            res = GGlobal.MyGdata.GD.FindPrintingFormat(GGlobal.GDTAI.Company.Code, New GBasic.GBString(FormatName), pf)
                            If res Then Tick.LinkPrintingFormat(GData.GDeclaration.EPFType.G7PF_LinkedTicket, pf.CompanyCode, pf.Code)
                        End If
                    End If
                Next
            Else
                ' Products with no print mask map fall back to DefaultPrintingFormat as the main
                ' ticket format.
                Tick.LinkPrintingFormat(GData.GDeclaration.EPFType.G7PF_Ticket, DefaultPrintingFormat.CompanyCode, DefaultPrintingFormat.Code)
            End If
            ' A single Update persists every format link made in the loop above.
            Tick.Update()
        Else
            Tick.Printable.Value = False
            Tick.Update()
        End If
    End Sub

    ''' <summary>
    ''' Same mask filtering and naming as the GTicket overload, with two differences. The base
    ''' ticket found in the param ticket's price group is what ManageBasePrintMasks receives, while
    ''' the formats are linked to the param ticket. If that base ticket is not found, the method
    ''' exits before any format link or Update.
    ''' </summary>
    Private Sub SaveFormat(ByVal ContCat As ContractorCatalogue, ByVal Cat As InventoryService.Catalog, ByVal Tick As GData.GParamTicket, ByVal prod As InventoryService.Product, ByVal dt As DTicket)
        If TypeOf prod Is InventoryService.TicketProduct Then
            'searching the media to create for the ticket
            Dim ConsumerCatId As String = String.Empty
            If dt.Consumer_ExternalRef <> CONSCAT Then ConsumerCatId = dt.Consumer_ExternalRef

            Dim PriceCatId As String = String.Empty
            If dt.PriceGroup_ExternalRef <> DEFPRICAT Then PriceCatId = dt.PriceGroup_ExternalRef

            AssignMediaToTicket(prod, ConsumerCatId, PriceCatId, Tick)

            Dim mainTick As New GData.GTicket
            ' The base ticket is fetched by the param ticket's price group keys and ticket keys.
            ' Nothing is saved when it is missing, so the media assigned above is left without a
            ' following Update here.
            If GGlobal.MyGdata.GD.FindTicketInPG(Tick.PriceGroup_CompanyCode, Tick.PriceGroup_Code, Tick.Ticket_CompanyCode, Tick.Ticket_Code, Tick.Ticket_MinUnit, mainTick) = False Then Exit Sub

            Dim TickProd As InventoryService.TicketProduct
            Dim FormatName As String

            TickProd = CType(prod, InventoryService.TicketProduct)

            If Not TickProd.PrintMaskMap Is Nothing AndAlso TickProd.PrintMaskMap.Length > 0 Then
                For Each PrintMaskMapItem As InventoryService.PrintMaskMapItem In TickProd.PrintMaskMap
                    'if the print mask is specific to another consumer, continue
                    If Not String.IsNullOrEmpty(PrintMaskMapItem.Key.ConsumerCategoryId) AndAlso Not dt.Consumer_ExternalRef.EndsWith(PrintMaskMapItem.Key.ConsumerCategoryId) Then Continue For
                    'if the print mask is specific to another price category, continue
                    Dim samePriceCategory As Boolean = String.IsNullOrEmpty(PrintMaskMapItem.Key.PriceCategoryId) OrElse dt.PriceGroup_ExternalRef.EndsWith(PrintMaskMapItem.Key.PriceCategoryId)
                    'if the mask is not repeated for each price and consumer category, assign it to the only possible price
                    If Not samePriceCategory AndAlso TickProd.PrintMaskMap.Length = 1 And Not TickProd.PriceCategoryIds Is Nothing AndAlso TickProd.PriceCategoryIds.Length = 1 Then
                        samePriceCategory = True
                    End If
                    If Not samePriceCategory Then Continue For

                    Dim pf As GData.GPrintingFormat
                    Dim res As Boolean
                    pf = New GData.GPrintingFormat
                    ' The format name comes from the param ticket's underlying ticket code and
                    ' MinUnit, so a param ticket shares its format name with its base ticket.
                    FormatName = Tick.Ticket_Code.Value & Tick.Ticket_MinUnit.ToString
                    If PrintMaskMapItem.Key.PrintMaskUsage = InventoryService.PrintMaskUsageEnum.Printed OrElse PrintMaskMapItem.Key.PrintMaskUsage = InventoryService.PrintMaskUsageEnum.Unknown Then
                        'Printed Ticket (always present)
                        If ManageBasePrintMasks(ContCat, Cat, PrintMaskMapItem.Value.PrintMaskId, prod, PrintMaskMapItem.Key.ConsumerCategoryId, PrintMaskMapItem.Key.PriceCategoryId, PrintMaskMapItem.Value.TicketMediaId, PrintMaskMapItem.Key.PrintMaskUsage, FormatName, mainTick) Then
                            res = GGlobal.MyGdata.GD.FindPrintingFormat(GGlobal.GDTAI.Company.Code, New GBasic.GBString(FormatName), pf)
                            If res Then Tick.LinkPrintingFormat(GData.GDeclaration.EPFType.G7PF_Ticket, pf.CompanyCode, pf.Code)
                        End If

                    End If
                    If PrintMaskMapItem.Key.PrintMaskUsage = InventoryService.PrintMaskUsageEnum.Receipt Then
                        res = ManageBasePrintMasks(ContCat, Cat, PrintMaskMapItem.Value.PrintMaskId, prod, PrintMaskMapItem.Key.ConsumerCategoryId, PrintMaskMapItem.Key.PriceCategoryId, PrintMaskMapItem.Value.TicketMediaId, PrintMaskMapItem.Key.PrintMaskUsage, FormatName, mainTick)
                        If res Then
                            res = GGlobal.MyGdata.GD.FindPrintingFormat(GGlobal.GDTAI.Company.Code, New GBasic.GBString(FormatName), pf)
                            If res Then Tick.LinkPrintingFormat(GData.GDeclaration.EPFType.G7PF_LinkedTicket, pf.CompanyCode, pf.Code)
                        End If
                    End If
                Next
            Else
                Tick.LinkPrintingFormat(GData.GDeclaration.EPFType.G7PF_Ticket, DefaultPrintingFormat.CompanyCode, DefaultPrintingFormat.Code)
            End If
            Tick.Update()
        Else
            Tick.Printable.Value = False
            Tick.Update()
        End If
    End Sub

    ''' <summary>
    ''' Links each imported support to its ticket using the service's ticket-media-to-product
    ''' assignments. Returns False on a service exception, a failed support lookup or a failed
    ''' support Update. An assignment whose support, price group or product cannot be resolved is
    ''' skipped with a warning.
    ''' </summary>
    Private Function ImportDeposits(ByVal ContCat As ContractorCatalogue, ByVal Cat As InventoryService.Catalog) As Boolean
        Dim req As GACDTA.InventoryService.GetTicketMediaProductAssignmentsRequest
        req = New GACDTA.InventoryService.GetTicketMediaProductAssignmentsRequest
        ' The assignments are requested for the master catalogue when one is set. Supports and
        ' products are still looked up with the contractor catalogue's own id below.
        req.CatalogId = If(Not String.IsNullOrEmpty(ContCat.MasterCatalogId), ContCat.MasterCatalogId, ContCat.CatalogId)
        Dim assignments As GACDTA.InventoryService.TicketMediaProductAssignment()

        Try
            assignments = GGlobal.InvServ.GetTicketMediaProductAssignments(req)
        Catch ex As Exception
            GGlobal.GDTAI.Error.InitWithString(ex.Message, GBasic.GDeclaration.EErrorLevel.Error, Me.GetType.Name, MethodBase.GetCurrentMethod.Name, ContCat.CatalogId, "", 0, "")
            Trace.Print(GBasicCS.TraceLevel.Error, ex.ToString)
            RaiseEvent MessageEvent(ex.ToString)
            Return False
        End Try

        ' With no assignments at all, deposits are detected from product data instead, by
        ' attributes or the prepaid-card nature.
        If assignments Is Nothing OrElse assignments.Length = 0 Then
            Return ImportDepositsOld(ContCat, Cat)
        End If

        For Each assignment In assignments
            Dim id = assignment.ProductIdentifier
            ' An assignment needs both a product id and a ticket media id; otherwise there is
            ' nothing to link.
            If id Is Nothing OrElse String.IsNullOrEmpty(id.ProductId) OrElse String.IsNullOrEmpty(assignment.TicketMediaId) Then
                Continue For
            End If

            Dim g7Supportid = New GBasic.GBString(GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(assignment.TicketMediaId)))
            Dim g7Supports = GData.GSupport.FindByExternalRef(g7Supportid)
            If g7Supports Is Nothing Then
                Trace.Print(GBasicCS.TraceLevel.Error, MyGdata.GD.Error.ToString)
                RaiseErrorEvent()
                Return False
            End If
            ' Exactly one imported support must match. Zero means the media was not imported, and
            ' several make the target ambiguous, so both cases are only logged.
            If g7Supports.Count = 0 OrElse g7Supports.Count > 1 Then
                Trace.Print(GBasicCS.TraceLevel.Warning, String.Format("ImportDeposits - Skip TicketMedia {0} - Was not imported (nb={1})", g7Supportid.Value, g7Supports.Count))
                Continue For
            End If

            ' With the count known to be 1, the single support is read at index 1.
            Dim g7Support = g7Supports(1)

            ' The assignment's price category must resolve to an imported price group, or the
            ' assignment is skipped.
            Dim g7PriceGroup = GetG7PriceGroup(ContCat, id.PriceCategoryId)
            If g7PriceGroup Is Nothing Then
                Trace.Print(GBasicCS.TraceLevel.Warning, String.Format("ImportDeposits - Skip TicketMedia {0} / Support {1} - PriceGroup {2} not found", g7Supportid.Value, g7Support.Code.Value, id.PriceCategoryId))
                Continue For
            End If

            ' The product is resolved by catalogue id, product id and consumer category.
            Dim g7Ticket = GetG7Product(ContCat.CatalogId, id.ProductId, id.ConsumerCategoryId, Nothing)
            If g7Ticket Is Nothing Then
                Trace.Print(GBasicCS.TraceLevel.Warning, String.Format("ImportDeposits - Skip TicketMedia {0} / Support {1} - Product {2} / Consumer {3} not found", g7Supportid.Value, g7Support.Code.Value, id.ProductId, id.ConsumerCategoryId))
                Continue For
            End If

            ' The support now points at the ticket by company code, code and MinUnit. A failed
            ' Update aborts the whole import, and supports updated earlier in the loop stay
            ' changed.
            g7Support.Ticket_Code.Value = g7Ticket.Code.Value
            g7Support.Ticket_CompanyCode.Value = g7Ticket.CompanyCode.Value
            g7Support.Ticket_MinUnit.Value = g7Ticket.MinUnit


            If Not g7Support.Update() Then
                Trace.Print(GBasicCS.TraceLevel.Error, GGlobal.MyGdata.GD.Error.ToString)
                RaiseErrorEvent()
                Return False
            End If
        Next
        Return True
    End Function

    'ContractorCode & CatalogueCode must be passed
    Private Function ImportDepositsOld(ByVal ContCat As ContractorCatalogue, ByVal Cat As InventoryService.Catalog) As Boolean
        ' An empty catalogue has no deposits and counts as success.
        If Cat.Products Is Nothing OrElse Cat.Products.Length = 0 Then Return True
        Dim col As GBasic.GGenericCollection(Of DepositProd)
        Dim colG7Sup As GBasic.GGenericCollection(Of GData.GSupport)

        col = New GBasic.GGenericCollection(Of DepositProd)
        Dim deposit As Boolean
        deposit = False
        For Each prod In Cat.Products
            deposit = False
            'check attributes in product
            If Not prod.Attributes Is Nothing AndAlso prod.Attributes.Length > 0 Then
                For Each attr In prod.Attributes
                    ' The "isdeposit" key is compared case-insensitively. The product is a deposit
                    ' unless the value is a boolean False, so a boolean True or any non-boolean
                    ' value counts. Each matching attribute adds its own entry, carrying that
                    ' attribute's consumer and price category ids, or empty strings when none are
                    ' given.
                    If attr.Value.Attribute.Key.ToLower = "isdeposit" AndAlso Not (TypeOf attr.Value.Attribute.Value Is InventoryService.BooleanAttributeValue AndAlso Not CType(attr.Value.Attribute.Value, InventoryService.BooleanAttributeValue).Value) Then
                        Dim dp As New DepositProd
                        If String.IsNullOrEmpty(attr.Key.ConsumerCategoryId) Then
                            dp.Consumer = String.Empty
                        Else
                            dp.Consumer = attr.Key.ConsumerCategoryId
                        End If
                        'Attributes on prices also
                        If String.IsNullOrEmpty(attr.Key.PriceCategoryId) Then
                            dp.PriceCat = String.Empty
                        Else
                            dp.PriceCat = attr.Key.PriceCategoryId
                        End If
                        dp.Prod = prod
                        deposit = True
                        col.Add(dp, prod.Id)
                    End If
                Next
            End If
            'if not present in the attributes list
            'other possibility is a product on prepaid card
            If Not deposit Then
                ' The prepaid-card fallback is tried only when no deposit attribute matched. It
                ' applies only to products that have neither consumer nor price categories.
                If prod.NatureSpecified AndAlso prod.Nature = InventoryService.ProductNatureEnum.PrepaidCard Then
                    'no price categories (seem to be the only case)
                    Dim dp As New DepositProd
                    If prod.ConsumerCategoryIds Is Nothing AndAlso prod.PriceCategoryIds Is Nothing Then
                        dp.Consumer = String.Empty
                        dp.PriceCat = String.Empty
                        dp.Prod = prod
                        col.Add(dp, prod.Id)
                    End If
                End If
            End If

        Next
        ' Supports are touched only when at least one deposit was found. The supports created or
        ' updated by LinkDepositToSupport are then passed on to ChangeAddProductInSupport.
        If col.Count > 0 Then
            colG7Sup = New GBasic.GGenericCollection(Of GData.GSupport)
            LinkDepositToSupport(ContCat, col, colG7Sup)
            ChangeAddProductInSupport(colG7Sup)
        End If
        Return True
    End Function

#End Region

    ''' <summary>
    ''' Sets TomorrowSaleAllowed on every DTicket of a product. The default is True, ticket products
    ''' take PredatingPossible instead, and a matching boolean "dplus1possible" attribute overrides
    ''' that. Attributes are read only when the base value is True, so a ticket product with
    ''' PredatingPossible False stays False whatever its attributes say. When several attributes
    ''' match, the last one wins.
    ''' </summary>
    Private Sub SaleForTommorrow(prod As InventoryService.Product, dtcol As GBasic.GGenericCollection(Of DTicket))
        If prod Is Nothing Then Exit Sub
        Dim ticketSales As Boolean
        ticketSales = True

        'Value is set on the proposal (for Booking Online) service but not in InventoryService
        If TypeOf prod Is InventoryService.TicketProduct Then ticketSales = CType(prod, InventoryService.TicketProduct).PredatingPossible

        For Each dt As DTicket In dtcol
            dt.TomorrowSaleAllowed.Value = ticketSales
            If ticketSales AndAlso Not prod.Attributes Is Nothing AndAlso prod.Attributes.Length > 0 Then
                For Each attr In prod.Attributes
                    'if the attribute is specific to another consumer, continue
                    If Not String.IsNullOrEmpty(attr.Key.ConsumerCategoryId) AndAlso Not dt.Consumer_ExternalRef.EndsWith(attr.Key.ConsumerCategoryId) Then Continue For
                    'if the attribute is specific to another price category, continue
                    If Not String.IsNullOrEmpty(attr.Key.PriceCategoryId) AndAlso Not dt.PriceGroup_ExternalRef.EndsWith(attr.Key.PriceCategoryId) Then Continue For
                    If attr.Value.Attribute.Key.ToLower = "dplus1possible" AndAlso TypeOf attr.Value.Attribute.Value Is InventoryService.BooleanAttributeValue Then
                        Dim boolVal As InventoryService.BooleanAttributeValue = CType(attr.Value.Attribute.Value, InventoryService.BooleanAttributeValue)
                        dt.TomorrowSaleAllowed.Value = boolVal.Value
                    End If
                Next
            End If
        Next
    End Sub

    '(link next sale ticket)
    Private Sub LinkDepositToSupport(ByVal ContCat As ContractorCatalogue, ByVal deposits As GBasic.GGenericCollection(Of DepositProd), ByRef Supports As GBasic.GGenericCollection(Of GData.GSupport))
        ' Needs a keycard medium id that resolves to a support imported for this catalogue;
        ' otherwise nothing is linked. The first deposit reuses that medium, and every later
        ' deposit gets a clone that is then added as a new support.
        If deposits Is Nothing Then Exit Sub
        If String.IsNullOrEmpty(KeycardMediumId) Then Exit Sub
        Dim MediumId As New GBasic.GBString(GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(KeycardMediumId)))
        Dim sup As GData.GSupport
        sup = GetMedium(MediumId)
        If sup Is Nothing Then Exit Sub

        ' The counter rises for every deposit, including ones whose ticket is not found. If the
        ' first deposit's ticket is missing, the original medium is never updated and all later
        ' deposits become clones.
        Dim cpt As Integer = 0
        For Each dp As DepositProd In deposits
            cpt += 1
            Dim tick = GetG7Product(ContCat, dp.Prod, dp.Consumer, Nothing)
            If tick Is Nothing Then
                Continue For
            Else
                If cpt = 1 Then
                    'update of the first ticket
                    sup.Ticket_Code.Value = tick.Code.Value
                    sup.Ticket_CompanyCode.Value = tick.CompanyCode.Value
                    sup.Ticket_MinUnit.Value = tick.MinUnit
                    ' Supports are collected only after a successful save, keyed by the deposit
                    ' product id.
                    If sup.Update Then
                        'does not put on the Thread. Done at the end.
                        Supports.Add(sup, dp.Prod.Id)
                    End If
                Else
                    'if it is not the first media, duplicate the media
                    'change ticket or update new media
                    Dim SupNew As GData.GSupport = CloneSupport(ContCat, sup, dp.Prod)
                    ' Each clone is built from the original medium and the deposit product, given
                    ' the deposit's ticket keys, and stored with AddNew.
                    If Not SupNew Is Nothing Then

                        SupNew.Ticket_Code.Value = tick.Code.Value
                        SupNew.Ticket_CompanyCode.Value = tick.CompanyCode.Value
                        SupNew.Ticket_MinUnit.Value = tick.MinUnit
                        If SupNew.AddNew Then
                            Supports.Add(SupNew, dp.Prod.Id)
                        End If
                    End If

                End If
            End If
        Next
    End Sub

    'Create Clone of deposit and send support addition to FO

    Private Function CloneSupport(ByVal ContCat As ContractorCatalogue, ByVal sup As GData.GSupport, ByVal pr As InventoryService.Product) As GData.GSupport
        ' Builds an unsaved copy of a support, leaving storage to the caller. It takes a newly
        ' generated support code, copies the company, Duplicate flag and support type, labels it
        ' with the product's localized name, and sets its ExternalRef to the catalogue id plus the
        ' product id. Returns Nothing after raising an error event if no code can be generated.
        Dim GSup As New GData.GSupport

        With sup
            ' The next support code is generated for the current company and written into the new
            ' support's code before any other field is set.
            If Not GData.GCodeGenerator.GetNextSupportCode(GGlobal.GDTAI.Company, GSup.Code.Value) Then
                Trace.Print(GBasicCS.TraceLevel.Error, GGlobal.GDTAI.Error.message.Message)
                RaiseErrorEvent()
                Return Nothing
            End If
            'handle deposit product deleted
            GSup.CompanyCode.Value = .CompanyCode.Value
            GSup.Duplicate.Value = .Duplicate.Value
            GSup.Label.Value = GetLocText(pr.Name)
            GSup.SupportType_Code.Value = .SupportType_Code.Value
            GSup.SupportType_CompanyCode.Value = .SupportType_CompanyCode.Value
            GSup.ExternalRef.Value = GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(pr.Id))
        End With
        ' The returned support is not yet stored; LinkDepositToSupport sets its ticket keys and
        ' then calls AddNew.
        Return GSup
    End Function

End Class
