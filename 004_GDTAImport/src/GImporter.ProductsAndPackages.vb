' Imports a supplier catalogue into G7 for one contractor catalogue at a time: products become
' tickets, and package products become links on parameter tickets. ImportProducts walks every
' product and builds an external reference from the catalogue id and the product id. It then
' creates new tickets or refreshes existing ones from the codes MakeTicketCodes returns, and
' finishes with SaveTicketInfo. ImportPackages walks the same product array for package products
' and resolves a price group per price category. It then either links package contents through
' SavePackagesInfo and SavePackageInfo or marks existing package tickets invalid. Both paths rely
' on shared globals (company, trace, error state) and on class-level values such as deposits and
' NumberOfContractors.
Imports System.Collections.Generic
Imports GACDTA.InventoryService

Partial Public Class GImporter

#Region " Products "

    ''' <summary>
    ''' Returns True at once when the catalogue has no products, and False when the ticket data
    ''' presentation or an external-reference lookup fails. Otherwise it returns the result of
    ''' SaveTicketInfo. A failed AddNew or Update of a single ticket is only traced and does not
    ''' change the result.
    ''' </summary>
    Private Function ImportProducts(ByVal ContCat As ContractorCatalogue, ByVal Cat As GACDTA.InventoryService.Catalog) As Boolean
        ' Tick is reassigned for every generated ticket code, and this first instance is never
        ' saved.
        Dim Tick As New GData.GTicket
        ' ConsumerArtificial is a reusable buffer: each Find call reloads it with the current
        ' code's customer type before its Label or ExternalRef is read.
        Dim ConsumerArtificial As New GData.GCustomerType

        If (Cat.Products Is Nothing) OrElse (Cat.Products.Length <= 0) Then
            Return True
        Else
            Dim TickIds As GBasic.GGenericCollection(Of GData.GTicket)
            Dim CDataPres As GData.GDataPresentation
            CDataPres = New GData.GDataPresentation
            ' check wether special tickets
            If Not (CDataPres.Find(GGlobal.GDTAI.Company.Code.Value, GData.GDeclaration.EDataType.Ticket)) Then
                GGlobal.Trace.Print(GBasicCS.TraceLevel.Message, GGlobal.MyGdata.GD.Error.message.Message)
                RaiseErrorEvent()
                Return False
            End If
            ' The total is twice the product count, while the position below runs from 0 to
            ' Length-1. With 5 products the events report 0 to 4 of 10, so this loop fills at most
            ' the first half of the range.
            RaiseEvent ProgressEvent(Cat.Products.Length * 2, 0)
            Dim ii As Integer = 0
            For Each Prod As GACDTA.InventoryService.Product In Cat.Products
                Dim Id As GBasic.GBString
                RaiseEvent ProgressEvent(Cat.Products.Length * 2, ii)
                ii += 1
                ' The external reference joins the catalogue id and the product id through
                ' FormatId, so the same product id in two catalogues maps to different tickets.
                ' Issue validity periods are resolved with the same scheme.
                Id = New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(Prod.Id)))

                ' A Nothing result means the lookup itself failed and aborts the whole import. An
                ' empty collection selects the create branch, and any entry selects the update
                ' branch.
                TickIds = GData.GTicket.FindByExternalRef(Id)
                If (TickIds Is Nothing) Then
                    GGlobal.Trace.Print(GBasicCS.TraceLevel.Message, GGlobal.MyGdata.GD.Error.message.Message)
                    RaiseErrorEvent()
                    Return False
                End If
                If TickIds.Count = 0 Then

                    ' save tickets
                    Dim TickList As GBasic.GGenericCollection(Of DTicket)
                    ' The flag is False here and True in the update branch, matching whether
                    ' tickets already exist for this external reference. Each returned DTicket
                    ' becomes one stored ticket.
                    TickList = MakeTicketCodes(ContCat, Cat, Prod, False)


                    ' Runs on the whole list before the loop copies TomorrowSaleAllowed from each
                    ' DTicket, so whatever it sets on the items reaches the stored tickets.
                    SaleForTommorrow(Prod, TickList)

                    For Each TicketNew As DTicket In TickList
                        Tick = New GData.GTicket
                        Tick.Code.Value = TicketNew.Code.Value
                        Tick.CompanyCode.Value = GGlobal.GDTAI.Company.Code.Value
                        Tick.CustomerType_Code.Value = TicketNew.CustomerType_Code.Value
                        Tick.CustomerType_CompanyCode.Value = TicketNew.CustomerType_CompanyCode.Value
                        Tick.DefaultPrice.Value = True
                        Tick.Duplicate.Value = Prod.AutomaticReceipt
                        Tick.ExternalRef.Value = Id.Value
                        ' A product with several consumer categories that yields several codes
                        ' gets labels of the form product name, space, customer type label. With
                        ' one category, or when only one code is generated, it gets the plain
                        ' localized name, plus GetBracedText of the contractor name when more than
                        ' one contractor is imported.
                        If Prod.ConsumerCategoryIds Is Nothing OrElse Prod.ConsumerCategoryIds.Length = 1 OrElse TickList.Count = 1 Then
                            Tick.Label.Value = GetLocText(Prod.Name)
                            If NumberOfContractors > 1 Then
                                Tick.Label.Value += GetBracedText(ContCat.Name)
                            End If
                        Else
                            ConsumerArtificial.Find(TicketNew.CustomerType_CompanyCode, TicketNew.CustomerType_Code)
                            Tick.Label.Value = GetLocText(Prod.Name) + " " + ConsumerArtificial.Label.Value
                        End If
                        ' Min and max units come from the generated code. MinUnit is also part of
                        ' the key that FindTicket uses in the update branch.
                        Tick.MaxUnit = TicketNew.MaxUnit
                        Tick.MinUnit = TicketNew.MinUnit
                        ' Price mode is computed only when a ticket is created; the update branch
                        ' leaves the stored price mode unchanged.
                        Tick.PriceMode = SetPriceMode(Prod, Cat, TicketNew.Consumer_ExternalRef, TicketNew.PriceGroup_ExternalRef)
                        Tick.Printable.Value = TicketNew.Printable.Value
                        Tick.ProductType_Code.Value = TicketNew.ProductType_Code.Value
                        Tick.ProductType_CompanyCode.Value = TicketNew.ProductType_CompanyCode.Value
                        Tick.ProrataPrice.Value = False
                        Tick.Support_Code.Value = TicketNew.Support_Code.Value
                        Tick.Support_CompanyCode.Value = TicketNew.Support_CompanyCode.Value
                        Tick.VariableSupport.Value = False
                        Tick.UsedForStock.Value = TicketNew.UsedForStock.Value

                        ' Tax always uses the importing company and the DEFTAXCODE constant,
                        ' independent of the catalogue.
                        Tick.Tax_CompanyCode.Value = GGlobal.GDTAI.Company.Code.Value
                        Tick.TaxCode.Value = DEFTAXCODE
                        Tick.TType = GData.GDeclaration.ETicketType.Ticket

                        Tick.Unit_Code.Value = TicketNew.Unit_Code.Value
                        Tick.Unit_CompanyCode.Value = TicketNew.Unit_CompanyCode.Value
                        ' Validity follows the product's Active flag on both create and update, so
                        ' an inactive catalogue product yields invalid tickets.
                        Tick.Valid.Value = Prod.Active
                        Tick.DepositAllowed.Value = False
                        Tick.TomorrowSaleAllowed.Value = TicketNew.TomorrowSaleAllowed.Value

                        ' For merchandise with an issue validity period, the period id is made
                        ' catalogue-scoped and resolved to a calendar. The sale validity rule
                        ' switches to Calendar only when that calendar is found; otherwise the
                        ' ticket keeps its defaults.
                        If TypeOf Prod Is MerchandizeProduct Then
                            Dim prodMer As MerchandizeProduct = CType(Prod, MerchandizeProduct)
                            If Not (String.IsNullOrEmpty(prodMer.IssueValidityPeriodId)) Then
                                Dim idTemp As GBasic.GBString
                                Dim calN As GData.GCalendar
                                idTemp = New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(prodMer.IssueValidityPeriodId)))
                                calN = GetCalendar(idTemp)

                                If Not (calN Is Nothing) Then
                                    Tick.Calendar_Code.Value = calN.Code.Value
                                    Tick.Calendar_CompanyCode.Value = calN.CompanyCode.Value
                                    Tick.Calendar_Type.Value = CInt(calN.CType)
                                    Tick.SaleValidityRule = GData.GDeclaration.ESaleValidityRule.Calendar
                                End If
                            End If
                        End If

                        ' Ticket products always run to end of season. Validity becomes Duration
                        ' only when the ticket's unit is found and has a reference unit; for
                        ' example, NumberOfRefUnit 3 gives Duration 3 in that reference unit.
                        ' Otherwise it stays NotDetermined.
                        If TypeOf Prod Is TicketProduct Then
                            Dim unit As New GData.GUnit
                            Tick.EndSeason.Value = True
                            Tick.ValidityDateType = GData.GDeclaration.EValidityDateMode.NotDetermined
                            If GGlobal.MyGdata.GD.FindUnit(Tick.Unit_CompanyCode, Tick.Unit_Code, unit) Then
                                If unit.RefUnit <> GData.GDeclaration.ERefUnit.None Then
                                    Tick.ValidityDateType = GData.GDeclaration.EValidityDateMode.Duration
                                    Tick.Duration = unit.NumberOfRefUnit
                                    Tick.DurationUnit = unit.RefUnit
                                End If
                            End If

                            Dim t As TicketProduct = CType(Prod, TicketProduct)
                            ' DepositAllowed was set False above, so only DepotPossible products
                            ' switch it on here.
                            If (t.DepotPossible) Then
                                Tick.DepositAllowed.Value = True
                            End If

                            ' B2CRequired follows IsContactRequired for this product and code;
                            ' non-ticket products always get False.
                            Dim needsMasterData As Boolean = IsContactRequired(t, TicketNew)
                            If (needsMasterData) Then
                                ' we need first name, last name etc.
                                Tick.B2CRequired.Value = True
                            Else
                                ' footprint only!
                                Tick.B2CRequired.Value = False
                            End If

                        Else
                            Tick.B2CRequired.Value = False
                            ' Non-ticket products get NotUsed, so they carry no validity date
                            ' mode.
                            Tick.ValidityDateType = GData.GDeclaration.EValidityDateMode.NotUsed
                        End If

                        Tick.LinkedCancelable.Value = True
                        Tick.SortOrder = 0
                        ' A product sort order is applied only when specified and below
                        ' Integer.MaxValue. The first such product switches the shared data
                        ' presentation to Defined ordering and persists it with Update. Later
                        ' products skip that Update because the mode is already Defined.
                        If Prod.SortOrderSpecified AndAlso Prod.SortOrder < Integer.MaxValue Then
                            If CDataPres.SortOrder <> GData.GDeclaration.ESortOrder.Defined Then
                                CDataPres.SortOrder = GData.GDeclaration.ESortOrder.Defined ' <----- global
                                CDataPres.Update()
                            End If
                            Tick.SortOrder = Prod.SortOrder
                        End If

                        ' A failed AddNew is traced with the store's error message and the loop
                        ' continues; LabelTicket below still runs for that ticket.
                        If (Tick.AddNew()) Then
                            GGlobal.Trace.Print(GBasicCS.TraceLevel.Detail, GGlobal.MMessage.FindMessage(GData.GDeclaration.EDataType.Ticket, GData.GDeclaration.EMId.AddNewOK) + " " + Tick.Label.Value + " [" + Prod.Id + "] ==> OK")
                        Else
                            GGlobal.Trace.Print(GBasicCS.TraceLevel.Message, GGlobal.MMessage.FindMessage(GData.GDeclaration.EDataType.Ticket, GData.GDeclaration.EMId.AddNewOK) + " " + Tick.Label.Value + " [" + Prod.Id + "] ==> FAIL")
                            GGlobal.Trace.Print(GBasicCS.TraceLevel.Message, GGlobal.MyGdata.GD.Error.message.Message)
                        End If

                        ' Unlike the label rule above, this checks only the consumer categories,
                        ' so a multi-category product that produced a single code still gets
                        ' category-specific localized labels.
                        If Prod.ConsumerCategoryIds Is Nothing OrElse Prod.ConsumerCategoryIds.Length = 1 Then
                            LabelTicket(Tick, Prod.Name)
                        Else

                            ConsumerArtificial.Find(TicketNew.CustomerType_CompanyCode, TicketNew.CustomerType_Code)
                            Dim CategoryN As Category

                            ' GetCodeFromId reduces the customer type's external reference to a
                            ' code, which is then looked up as a consumer category in the
                            ' catalogue. The localized names therefore come from the catalogue
                            ' whenever it still lists that category.
                            CategoryN = GetConsumer(Cat, GBasic.GGBasic.GetCodeFromId(ConsumerArtificial.ExternalRef.Value).Value)
                            If (CategoryN Is Nothing) Then
                                ConsumerArtificial.Find(TicketNew.CustomerType_CompanyCode, TicketNew.CustomerType_Code)
                                ' As a fallback, a one-entry name array in the contractor language
                                ' carries the stored customer type label.
                                Dim name(0) As LocalizedText
                                name(0) = New LocalizedText
                                name(0).LanguageCode = GGlobal.ContractorLanguage()
                                name(0).Text = ConsumerArtificial.Label.Value
                                LabelTicket(Tick, Prod.Name, name)
                            Else
                                LabelTicket(Tick, Prod.Name, CategoryN.Name)
                            End If
                        End If
                    Next
                Else
                    ' For existing tickets, codes are regenerated with the flag set to True, and
                    ' each one is matched in the store by company, code and minimum unit.
                    Dim TickList As GBasic.GGenericCollection(Of DTicket)
                    TickList = MakeTicketCodes(ContCat, Cat, Prod, True)
                    If (TickIds.Count > 0) Then 'modify

                        SaleForTommorrow(Prod, TickList)

                        For Each TicketNew As DTicket In TickList
                            Tick = New GData.GTicket
                            ' Codes that FindTicket cannot match are skipped without a message,
                            ' and no new ticket is created for them in this branch.
                            If (GGlobal.MyGdata.GD.FindTicket(TicketNew.CompanyCode, TicketNew.Code, TicketNew.MinUnit, Tick)) Then
                                ' Only the fields set below are refreshed. Price mode, tax, units,
                                ' printable and the other create-time settings keep their stored
                                ' values.
                                Tick.Valid.Value = Prod.Active

                                'possible support change
                                Tick.Support_Code.Value = TicketNew.Support_Code.Value
                                Tick.Support_CompanyCode.Value = TicketNew.Support_CompanyCode.Value

                                ' The label rule matches the create branch, except that a single
                                ' generated code does not force the plain product name here.
                                If Prod.ConsumerCategoryIds Is Nothing OrElse Prod.ConsumerCategoryIds.Length = 1 Then
                                    Tick.Label.Value = GetLocText(Prod.Name)
                                    If NumberOfContractors > 1 Then
                                        Tick.Label.Value += GetBracedText(ContCat.Name)
                                    End If

                                Else
                                    ConsumerArtificial.Find(TicketNew.CustomerType_CompanyCode, TicketNew.CustomerType_Code)
                                    Tick.Label.Value = GetLocText(Prod.Name) + " " + ConsumerArtificial.Label.Value
                                End If

                                If TypeOf Prod Is MerchandizeProduct Then
                                    Dim prodMer As MerchandizeProduct = CType(Prod, MerchandizeProduct)
                                    If Not (String.IsNullOrEmpty(prodMer.IssueValidityPeriodId)) Then
                                        Dim idTemp As GBasic.GBString
                                        Dim calN As GData.GCalendar
                                        idTemp = New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(prodMer.IssueValidityPeriodId)))
                                        calN = GetCalendar(idTemp)

                                        If Not (calN Is Nothing) Then
                                            Tick.Calendar_Code.Value = calN.Code.Value
                                            Tick.Calendar_CompanyCode.Value = calN.CompanyCode.Value
                                            Tick.Calendar_Type.Value = CInt(calN.CType)
                                            Tick.SaleValidityRule = GData.GDeclaration.ESaleValidityRule.Calendar
                                        End If
                                    End If
                                End If

                                If TypeOf Prod Is TicketProduct Then
                                    Dim unit As New GData.GUnit
                                    Tick.EndSeason.Value = True
                                    Tick.ValidityDateType = GData.GDeclaration.EValidityDateMode.NotDetermined
                                    If GGlobal.MyGdata.GD.FindUnit(Tick.Unit_CompanyCode, Tick.Unit_Code, unit) Then
                                        If unit.RefUnit <> GData.GDeclaration.ERefUnit.None Then
                                            Tick.ValidityDateType = GData.GDeclaration.EValidityDateMode.Duration
                                            Tick.Duration = unit.NumberOfRefUnit
                                            Tick.DurationUnit = unit.RefUnit
                                        End If
                                    End If


                                    Dim t As TicketProduct = CType(Prod, TicketProduct)
                                    ' Unlike the create branch, the deposit and B2C flags are set
                                    ' explicitly in both directions, because the loaded ticket may
                                    ' carry values from an earlier import.
                                    If (t.DepotPossible) Then
                                        Tick.DepositAllowed.Value = True
                                    Else
                                        Tick.DepositAllowed.Value = False
                                    End If
                                    Dim needsMasterData As Boolean = IsContactRequired(t, TicketNew)
                                    If (needsMasterData) Then
                                        ' we need first name, last name etc.
                                        Tick.B2CRequired.Value = True
                                    Else
                                        ' footprint only!
                                        Tick.B2CRequired.Value = False
                                    End If
                                Else
                                    Tick.DepositAllowed.Value = False
                                    Tick.B2CRequired.Value = False
                                End If

                                ' A product that no longer specifies a sort order leaves the
                                ' stored ticket sort order untouched.
                                If Prod.SortOrderSpecified AndAlso Prod.SortOrder < Integer.MaxValue Then
                                    If CDataPres.SortOrder <> GData.GDeclaration.ESortOrder.Defined Then
                                        CDataPres.SortOrder = GData.GDeclaration.ESortOrder.Defined ' <----- global
                                        CDataPres.Update()
                                    End If
                                    Tick.SortOrder = Prod.SortOrder
                                End If

                                Tick.TomorrowSaleAllowed.Value = TicketNew.TomorrowSaleAllowed.Value

                                ' A failed Update is traced and the pass continues with the next
                                ' code, as with a failed AddNew.
                                If (Tick.Update()) Then
                                    GGlobal.Trace.Print(GBasicCS.TraceLevel.Detail, GGlobal.MMessage.FindMessage(GData.GDeclaration.EDataType.Ticket, GData.GDeclaration.EMId.UpdateOK) + " " + Tick.Label.Value + " [" + Prod.Id + "] ==> OK")
                                Else
                                    GGlobal.Trace.Print(GBasicCS.TraceLevel.Detail, GGlobal.MMessage.FindMessage(GData.GDeclaration.EDataType.Ticket, GData.GDeclaration.EMId.UpdateOK) + " " + Tick.Label.Value + " [" + Prod.Id + "] ==> FAIL")
                                    GGlobal.Trace.Print(GBasicCS.TraceLevel.Message, GGlobal.MyGdata.GD.Error.message.Message)
                                End If

                                If Prod.ConsumerCategoryIds Is Nothing OrElse Prod.ConsumerCategoryIds.Length = 1 Then
                                    LabelTicket(Tick, Prod.Name)
                                Else

                                    ConsumerArtificial.Find(TicketNew.CustomerType_CompanyCode, TicketNew.CustomerType_Code)
                                    Dim CategoryN As Category
                                    CategoryN = GetConsumer(Cat, GBasic.GGBasic.GetCodeFromId(ConsumerArtificial.ExternalRef.Value).Value)
                                    If (CategoryN Is Nothing) Then
                                        Dim name(1) As LocalizedText
                                        name(0) = New LocalizedText
                                        name(0).LanguageCode = GGlobal.ContractorLanguage()
                                        ConsumerArtificial.Find(TicketNew.CustomerType_CompanyCode, TicketNew.CustomerType_Code)
                                        name(0).Text = ConsumerArtificial.Label.Value
                                        LabelTicket(Tick, Prod.Name, name)
                                    Else
                                        LabelTicket(Tick, Prod.Name, CategoryN.Name)
                                    End If
                                End If

                            End If
                        Next
                    End If
                End If
            Next
            ' Runs once after all products, whatever the individual AddNew or Update calls
            ' returned. Its failure is traced and becomes the function result.
            Dim ret As Boolean = SaveTicketInfo(ContCat, Cat)
            If (Not (ret)) Then
                GGlobal.Trace.Print(GBasicCS.TraceLevel.Detail, "SaveTicketInfo Failed Catalog:" + ContCat.CatalogName)
            End If

            Return ret
        End If
    End Function

    ''' <summary>
    ''' Returns Variable when an attribute keyed PUNKTE and marked IsVariable applies to this
    ''' ticket's consumer and price category, or when a ticket product's main validity is explicitly
    ''' variable; anything else yields Group. An attribute applies when its own category is empty,
    ''' the ticket's category is empty, or the two match, and a price category equal to DEFPRICAT
    ''' matches any attribute. For example, consumerCat A with priceCat P1 matches attribute keys
    ''' (A,P1), (A,empty), (empty,P1) and (empty,empty), but not (B,P1).
    ''' </summary>
    Private Function SetPriceMode(ByVal prod As GACDTA.InventoryService.Product, ByVal cat As GACDTA.InventoryService.Catalog, ByVal consumerCat As String, ByVal priceCat As String) As GData.GDeclaration.ETicketPriceMode
        If Not prod.Attributes Is Nothing AndAlso prod.Attributes.Length > 0 Then
            For Each attm As GACDTA.InventoryService.AttributeMapItem In prod.Attributes
                If String.IsNullOrEmpty(consumerCat) OrElse String.IsNullOrEmpty(attm.Key.ConsumerCategoryId) OrElse attm.Key.ConsumerCategoryId = consumerCat Then
                    If String.IsNullOrEmpty(priceCat) OrElse priceCat = DEFPRICAT OrElse String.IsNullOrEmpty(attm.Key.PriceCategoryId) OrElse attm.Key.PriceCategoryId = priceCat Then
                        If attm.Value.Attribute.Key = "PUNKTE" Then
                            If attm.Value.Attribute.IsVariable Then
                                Return GData.GDeclaration.ETicketPriceMode.Variable
                            End If
                        End If
                    End If
                End If
            Next
        End If
        If TypeOf prod Is TicketProduct Then
            Dim tp As GACDTA.InventoryService.TicketProduct = CType(prod, GACDTA.InventoryService.TicketProduct)
            ' The validity category is resolved from the catalogue by id. Its MainValidity must
            ' report VariableSpecified as well as Variable, so an unspecified flag counts as fixed
            ' pricing.
            Dim val As GACDTA.InventoryService.ValidityCategory = GetValidity(cat, tp.ValidityCategoryId)
            If val.MainValidity.VariableSpecified AndAlso val.MainValidity.Variable Then
                Return GData.GDeclaration.ETicketPriceMode.Variable
            End If
        End If
        Return GData.GDeclaration.ETicketPriceMode.Group
    End Function

#End Region

#Region " Packages "

    ''' <summary>
    ''' Returns True for a missing or empty catalogue. For each price category of a package product
    ''' a price group must resolve, or the import aborts. CheckPackage then decides whether the
    ''' package is linked through SavePackagesInfo or its existing tickets are invalidated.
    ''' </summary>
    Private Function ImportPackages(ByVal ContCat As ContractorCatalogue, ByVal Cat As GACDTA.InventoryService.Catalog) As Boolean
        If (Cat Is Nothing) Then
            Return True
        ElseIf (Cat.Products Is Nothing) OrElse (Cat.Products.Length = 0) Then
            Return True
        Else


            For Each Prod As GACDTA.InventoryService.Product In Cat.Products
                If TypeOf Prod Is PackageProduct Then

                    ' create list with consumercategories and pricecategories
                    Dim consumerList As New List(Of String)
                    ' Each category list defaults to a single empty string. For example,
                    ' ConsumerCategoryIds {A, B} with no PriceCategoryIds gives one price group
                    ' lookup and, on rejection, two tickets to invalidate.
                    If (Prod.ConsumerCategoryIds Is Nothing OrElse Prod.ConsumerCategoryIds.Length = 0) Then
                        consumerList.Add("")
                    Else
                        consumerList.AddRange(Prod.ConsumerCategoryIds)
                    End If
                    Dim priceCatsList As New List(Of String)
                    If (Prod.PriceCategoryIds Is Nothing OrElse Prod.PriceCategoryIds.Length = 0) Then
                        priceCatsList.Add("")
                    Else
                        priceCatsList.AddRange(Prod.PriceCategoryIds)
                    End If

                    For Each priceCatX As String In priceCatsList

                        ' find group
                        Dim prcGrp As GData.GPriceGroup = GetG7PriceGroup(ContCat, priceCatX)
                        If (prcGrp Is Nothing) Then
                            GGlobal.Trace.Print(GBasicCS.TraceLevel.Message, GGlobal.MyGdata.GD.Error.message.Message)
                            RaiseErrorEvent()
                            Return False
                        End If
                        Dim pp As PackageProduct = CType(Prod, PackageProduct)
                        ' check wether package does not contain deposits, results in change of structure in G7
                        If (CheckPackage(ContCat, Cat, pp, False)) Then
                            ' SavePackagesInfo iterates the package's own consumer categories,
                            ' falling back to CONSCAT when there are none, not consumerList; its
                            ' failure aborts the whole package import.
                            If Not SavePackagesInfo(ContCat, Cat, pp, prcGrp) Then
                                Return False
                            End If
                        Else
                            ' invalidate existing packages 
                            GGlobal.Trace.Print(GBasicCS.TraceLevel.Warning, "Package [" + GetLocText(pp.Name) + "] does not match import specification")
                            For Each consX As String In consumerList
                                Dim pack As GData.GTicket = GetG7Product(ContCat, Prod, consX, prcGrp.Code.Value)
                                ' A package ticket that does not exist yet is skipped, while a
                                ' failed Update aborts the import.
                                If (pack Is Nothing) Then
                                Else
                                    pack.Valid.Value = False
                                    If Not pack.Update() Then
                                        GGlobal.Trace.Print(GBasicCS.TraceLevel.Message, GGlobal.MyGdata.GD.Error.message.Message)
                                        RaiseErrorEvent()
                                        Return False
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            Next

            Return True
        End If

    End Function

    ''' <summary>
    ''' Links package contents for each of the package's consumer categories and stops at the first
    ''' failure. A package without consumer categories is saved once under the CONSCAT constant.
    ''' </summary>
    Private Function SavePackagesInfo(ByVal ContCat As ContractorCatalogue, ByVal Cat As GACDTA.InventoryService.Catalog, ByVal Package As PackageProduct, ByVal pg As GData.GPriceGroup) As Boolean
        If Not (Package.ConsumerCategoryIds Is Nothing) AndAlso (Package.ConsumerCategoryIds.Length > 0) Then
            For Each Cons As String In Package.ConsumerCategoryIds
                If Not (SavePackageInfo(ContCat, Cat, Package, Cons, pg)) Then
                    Return False
                End If
            Next
        Else
            Return SavePackageInfo(ContCat, Cat, Package, CONSCAT, pg)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Finds the parameter ticket for this package, consumer category and price group, then links
    ''' to it each merchandise item that already has a G7 ticket and is not a deposit.
    ''' Non-merchandise items, items without a G7 ticket and codes listed in deposits are skipped
    ''' without error. A failed LinkTicket returns False immediately, without trying later items.
    ''' </summary>
    Private Function SavePackageInfo(ByVal ContCat As ContractorCatalogue, ByVal Cat As GACDTA.InventoryService.Catalog, ByVal Package As PackageProduct, ByVal ConsumerId As String, ByVal pg As GData.GPriceGroup) As Boolean
        ' find param ticket
        Dim mustSetDateEnd As Boolean
        ' mustSetDateEnd is never changed, so every link is made with the date-end flag False.
        mustSetDateEnd = False

        Dim ParamTick As GData.GParamTicket
        ParamTick = GetG7ParamTicket(ContCat, Package.Id, ConsumerId, pg.Code.Value)
        If (ParamTick Is Nothing) Then
            ' The error context joins catalogue, package, consumer category and price group with
            ' dashes, for example C1-P9-A-PG1, to identify which parameter ticket is missing.
            GGlobal.GDTAI.Error.InitWithString("ParamTicket not found", GBasic.GDeclaration.EErrorLevel.Error, "GImporter", "SavePackageInfo", ContCat.CatalogId + "-" + Package.Id + "-" + ConsumerId + "-" + pg.Code.Value)
            GGlobal.Trace.Print(GBasicCS.TraceLevel.Message, GGlobal.MyGdata.GD.Error.ToString())
            RaiseErrorEvent()
            Return False

        End If

        For Each Item As PackageItem In Package.PackageItems
            Dim LinkProd As GACDTA.InventoryService.Product
            ' The item's product is resolved in the same catalogue, and only merchandise products
            ' go on to be linked.
            LinkProd = GetProduct(Cat, Item.ProductId)
            If TypeOf LinkProd Is MerchandizeProduct Then
                Dim mP As MerchandizeProduct
                mP = CType(LinkProd, MerchandizeProduct)
                ' The linked ticket is looked up with the item's own consumer category, which may
                ' differ from the package's ConsumerId.
                Dim tick2 As GData.GTicket = GetG7Product(ContCat, mP, Item.ConsumerCategoryId, pg.Code.Value)
                If Not tick2 Is Nothing Then
                    ' Tickets whose code appears in the class-level deposits collection are not
                    ' linked.
                    If Not deposits.Contains(tick2.Code.Value) Then
                        Dim tckU As GBasic.GTicketCodeUsage = New GBasic.GTicketCodeUsage(tick2.CompanyCode.Value, tick2.Code.Value, tick2.MinUnit)
                        ' Each item becomes a Normal link keyed by company, code and minimum unit.
                        ' The quantity is narrowed with CShort, which throws OverflowException
                        ' outside the Short range.
                        If Not (ParamTick.LinkTicket(tckU, GData.GDeclaration.ELinkTicketType.Normal, New GBasic.GBBoolean(False), New GBasic.GBBoolean(mustSetDateEnd), New GBasic.GBBoolean(False), CShort(Item.Quantity), New GBasic.GBBoolean(False), New GBasic.GBBoolean(False), False)) Then
                            Return False
                        End If
                    End If
                End If
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Copies the sale, validity, printing, support, refund and pay-later settings of a ticket onto
    ''' a parameter ticket. It points the parameter ticket at its source through Ticket_Code,
    ''' Ticket_CompanyCode and Ticket_MinUnit, then assigns the given price group. The ticket's
    ''' Label, SortOrder, unit fields and MaxUnit are not copied.
    ''' </summary>
    Private Sub CopyTicketToParamTicket(ByVal Tick As GData.GTicket, ByVal PrCode As String, ByVal PrCompanyCode As String, ByRef Ptick As GData.GParamTicket)
        With Tick
            Ptick.B2CRequired.Value = .B2CRequired.Value
            Ptick.Calendar_Code.Value = .Calendar_Code.Value
            Ptick.Calendar_CompanyCode.Value = .Calendar_CompanyCode.Value
            Ptick.Calendar_Type.Value = .Calendar_Type.Value
            Ptick.CDuplicate.Value = .CDuplicate.Value
            ' CompanyCode is copied both as the parameter ticket's own company and, below, as
            ' Ticket_CompanyCode.
            Ptick.CompanyCode.Value = .CompanyCode.Value
            Ptick.CRetraining.Value = .CRetraining.Value
            Ptick.CRetrainingType = .CRetrainingType
            Ptick.CSupport_Code.Value = .CSupport_Code.Value
            Ptick.CSupport_CompanyCode.Value = .CSupport_CompanyCode.Value
            Ptick.CVariableSupport.Value = .CVariableSupport.Value
            Ptick.DefaultPrice.Value = .DefaultPrice.Value
            Ptick.DepositAllowed.Value = .DepositAllowed.Value
            Ptick.Discount.Value = .Discount.Value
            Ptick.Duplicate.Value = .Duplicate.Value

            Ptick.DuplicatePrintingFormat_Code.Value = .DuplicatePrintingFormat_Code.Value
            Ptick.DuplicatePrintingFormat_CompanyCode.Value = .DuplicatePrintingFormat_CompanyCode.Value


            Ptick.Duration.Value = .Duration.Value
            Ptick.DurationUnit = .DurationUnit
            Ptick.EndSeason.Value = .EndSeason.Value
            Ptick.ExternalRef.Value = .ExternalRef.Value
            Ptick.LinkedCancelable.Value = .LinkedCancelable.Value
            Ptick.OnePrinting.Value = .OnePrinting.Value
            Ptick.PaylaterContractOver_Code.Value = .PaylaterContractOver_Code.Value
            Ptick.PaylaterContractOver_CompanyCode.Value = .PaylaterContractOver_CompanyCode.Value
            Ptick.PaylaterContractOver_Type = .PaylaterContractOver_Type
            Ptick.PaylaterContractRefund_Code.Value = .PaylaterContractRefund_Code.Value
            Ptick.PaylaterContractRefund_CompanyCode.Value = .PaylaterContractRefund_CompanyCode.Value
            Ptick.PaylaterContractRefund_Type = .PaylaterContractRefund_Type
            Ptick.PermissionNumberOfUnits.Value = .PermissionNumberOfUnits.Value
            Ptick.PermissionType = .PermissionType
            Ptick.PriceMode = .PriceMode
            Ptick.Printable.Value = .Printable.Value
            Ptick.ProrataPrice.Value = .ProrataPrice.Value
            Ptick.RefundTicket_Code.Value = .RefundTicket_Code.Value
            Ptick.RefundTicket_CompanyCode.Value = .RefundTicket_CompanyCode.Value
            Ptick.RefundTicket_MinUnit.Value = .RefundTicket_MinUnit.Value
            Ptick.ReloadGroupTicket_Code.Value = .ReloadGroupTicket_Code.Value
            Ptick.ReloadGroupTicket_CompanyCode.Value = .ReloadGroupTicket_CompanyCode.Value
            Ptick.SaleValidityRule = .SaleValidityRule
            Ptick.Status = .Status
            Ptick.Support_Code.Value = .Support_Code.Value
            Ptick.Support_CompanyCode.Value = .Support_CompanyCode.Value
            Ptick.Tax_CompanyCode.Value = .Tax_CompanyCode.Value
            Ptick.TaxCode.Value = .TaxCode.Value
            Ptick.Valid.Value = .Valid.Value
            Ptick.ValidityDate.Value = .ValidityDate.Value
            Ptick.ValidityDateType = .ValidityDateType
            Ptick.VariableSupport.Value = .VariableSupport.Value
            Ptick.WithoutUsage.Value = .WithoutUsage.Value

            Ptick.Ticket_Code.Value = .Code.Value
            Ptick.Ticket_CompanyCode.Value = .CompanyCode.Value
            Ptick.Ticket_MinUnit = .MinUnit
        End With
        ' The price group is set after the With block, so it is the one part that comes from the
        ' caller rather than the ticket.
        Ptick.PriceGroup_Code.Value = PrCode
        Ptick.PriceGroup_CompanyCode.Value = PrCompanyCode
    End Sub

#End Region

#Region "misc"

    ''' <summary>
    ''' Maps catalogue usage to link types: Automatic gives Normal, Recommended gives Automatic, and
    ''' Optional or any other value gives Induced.
    ''' </summary>
    Private Function AdditionalProductType(ByVal DTAType As AdditionalProductUsageEnum) As GData.GDeclaration.ELinkTicketType
        Select Case DTAType
            Case AdditionalProductUsageEnum.Automatic
                Return GData.GDeclaration.ELinkTicketType.Normal
            Case AdditionalProductUsageEnum.Optional
                Return GData.GDeclaration.ELinkTicketType.Induced
            Case AdditionalProductUsageEnum.Recommended
                Return GData.GDeclaration.ELinkTicketType.Automatic
            Case Else
                Return GData.GDeclaration.ELinkTicketType.Induced
        End Select
    End Function

#End Region

End Class
