' Imports a contractor catalogue's categories into local records: price categories become a group
' plus a price group, product categories and merchandise products become product types, and
' consumer categories become customer types. Each record is matched to its source by an external
' reference from GGBasic.FormatId of the catalogue id and the source id, so a rerun updates
' earlier records instead of duplicating them. A lookup returning Nothing or a failed code
' allocation is traced, raised as an error event and ends the method with False. Zero matches
' create a record, one match updates it, and more matches are left untouched. A catalogue lacking
' a kind of category gets a default record under a fixed reference instead.
Imports GACDTA.InventoryService
Imports GACDTA.SaleService
Imports GACDTA.CashDeskService
Imports GACDTA.ScheduleService
Imports GACDTA.ProviderService
Imports GACDTA.UserService
Imports GDevice
Imports GBasic
Imports GData
Imports GACDTA

Partial Public Class GImporter
#Region "Fields"
#End Region

    ''' <summary>
    ''' Returns False on the first lookup or code-allocation failure, leaving categories already
    ''' processed in place. Otherwise it returns True, or the result of CreateDummyPriceCategory
    ''' when that is called.
    ''' </summary>
    Private Function ImportPriceCategories(ByVal ContCat As ContractorCatalogue, ByVal Cat As Catalog) As Boolean

        Dim PriGroup As New GPriceGroup
        Dim gpg As GGenericCollection(Of GPriceGroup)
        Dim NewGroup As New GGroup
        Dim gg As New GGenericCollection(Of GGroup)
        ' Holds only the latest save result, which is used for logging and never changes the
        ' return value.
        Dim done As Boolean
        Dim hasDefaultCat As Boolean
        Dim exref As GBasic.GBString
        ' With no price categories the catalogue gets only the default price category, and
        ' WithPriceCategories is not set by this method on that path.
        If Cat.PriceCategories IsNot Nothing AndAlso Cat.PriceCategories.Length > 0 Then
            ' Shared flag read by CreateDummyPriceCategory, which links the default price group to
            ' the sale profile only when the flag is False.
            WithPriceCategories = True
            Dim dp As New GDataPresentation
            ' Loads the data presentation for price categories once, so its sort order can be
            ' switched to SortKey when a category carries an explicit sort order.
            If Not dp.Find(GDTAI.Company.Code.Value, GData.GDeclaration.EDataType.Price_Category) Then
                ' A Find failure is reported from the shared data error, while code-allocation
                ' failures below report GDTAI's error instead.
                Trace.Print(GBasicCS.TraceLevel.Error, MyGdata.GD.Error.message.Message)
                RaiseErrorEvent()
                Return False
            End If

            For Each Categ As InventoryService.Category In Cat.PriceCategories
                ' Categories that no product references are skipped. For example, with categories
                ' P1 and P2 and only P1 listed in any product's PriceCategoryIds, no records are
                ' made for P2.
                If IsPriceCategoryUsed(Cat, Categ.Id) Then
                    ' The same reference keys both the group and the price group, so each used
                    ' category maps to one of each.
                    exref = GGBasic.FormatId(ContCat.CatalogId, Categ.Id)
                    gg = GGroup.FindByExternalRef(exref)
                    If gg Is Nothing Then
                        Trace.Print(GBasicCS.TraceLevel.Error, MyGdata.GD.Error.message.Message)
                        RaiseErrorEvent()
                        Return False
                    End If
                    If gg.Count = 0 Then
                        NewGroup = New GGroup
                        ' GetNextGroupCode writes the next price-group code into
                        ' NewGroup.Code.Value. Failure aborts the import because the price group
                        ' below needs this code.
                        If GCodeGenerator.GetNextGroupCode(GDTAI.Company, GData.GDeclaration.EGroupTypeCode.Price_Group, NewGroup.Code.Value) Then
                            NewGroup.CompanyCode.Value = GDTAI.Company.Code.Value
                            NewGroup.ExternalRef.Value = exref.Value
                            NewGroup.GroupType_Code = MyGdata.GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.Price_Group)
                            If WithPriceCategories Then
                                NewGroup.Label.Value = GetLocText(Categ.Name)
                                ' Example: category "Adult" from contractor catalogue "Zoo" with
                                ' two contractors gives the localised "Adult" followed by
                                ' GetBracedText("Zoo"); with one contractor the label stays the
                                ' localised "Adult".
                                If NumberOfContractors > 1 Then
                                    NewGroup.Label.Value += GetBracedText(ContCat.Name)
                                End If
                            Else
                                NewGroup.Label.Value = ContCat.Name
                            End If
                            ' The AddNew result is only logged; a failed save does not stop the
                            ' loop.
                            done = NewGroup.AddNew(False)
                            Trace.Print(GBasicCS.TraceLevel.Info, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreateProductGroup) + " " + NewGroup.Label.Value + " ==> " + done.ToString)
                        Else
                            Trace.Print(GBasicCS.TraceLevel.Error, GDTAI.Error.message.Message)
                            RaiseErrorEvent()
                            Return False
                        End If
                    ElseIf gg.Count = 1 Then
                        ' Collections are indexed from 1, so gg(1) is the single match.
                        NewGroup = gg(1)
                        If WithPriceCategories Then
                            NewGroup.Label.Value = GetLocText(Categ.Name)
                            If NumberOfContractors > 1 Then
                                NewGroup.Label.Value += GetBracedText(ContCat.Name)
                            End If
                        Else
                            NewGroup.Label.Value = ContCat.Name
                        End If
                        done = NewGroup.Update(False)
                        Trace.Print(GBasicCS.TraceLevel.Info, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblUpdateProductGroup) + " " + NewGroup.Label.Value + " ==> " + done.ToString)
                    End If

                    ' Looked up after the group so that the code, company and type of this
                    ' iteration's group can be copied into a new price group.
                    gpg = GPriceGroup.FindByExternalRef(exref)
                    If gpg Is Nothing Then
                        Trace.Print(GBasicCS.TraceLevel.Error, MyGdata.GD.Error.message.Message)
                        RaiseErrorEvent()
                        Return False
                    End If
                    If gpg.Count = 0 Then
                        PriGroup = New GPriceGroup
                        PriGroup.CompanyCode.Value = GDTAI.Company.Code.Value
                        If Not GCodeGenerator.GetNextPriceGroupCode(GDTAI.Company, PriGroup.Code.Value) Then
                            Trace.Print(GBasicCS.TraceLevel.Error, GDTAI.Error.message.Message)
                            RaiseErrorEvent()
                            Return False
                        End If
                        ' Ties the new price group to the group created or updated above for the
                        ' same category.
                        PriGroup.Group_Code.Value = NewGroup.Code.Value
                        PriGroup.Group_CompanyCode.Value = NewGroup.CompanyCode.Value
                        PriGroup.Group_Type.Value = NewGroup.GroupType_Code.Value
                        PriGroup.Calendar_CompanyCode.Value = GDTAI.Company.Code.Value
                        ' Every new price group uses this fixed calendar code, within the
                        ' importing company.
                        PriGroup.Calendar_Code.Value = "STAND"
                        If WithPriceCategories Then
                            PriGroup.Label.Value = GetLocText(Categ.Name)
                            If NumberOfContractors > 1 Then
                                PriGroup.Label.Value += GetBracedText(ContCat.Name)
                            End If
                        Else
                            PriGroup.Label.Value = ContCat.Name
                        End If
                        PriGroup.Calendar_Type = GData.GDeclaration.ECalendarType.Price_Category_Calendar
                        PriGroup.PGType = GData.GDeclaration.EPriceGroupType.Default
                        PriGroup.SortOrder = 0
                        ' The sort order is taken only when specified and below Int32.MaxValue;
                        ' otherwise the price group sorts at 0. The first such category switches
                        ' the data presentation to SortKey ordering and saves it, and later
                        ' categories find it already switched.
                        If Categ.SortOrderSpecified AndAlso Categ.SortOrder < Int32.MaxValue Then
                            If dp.SortOrder <> GData.GDeclaration.ESortOrder.SortKey Then
                                dp.SortOrder = GData.GDeclaration.ESortOrder.SortKey
                                dp.Update(True)
                            End If
                            PriGroup.SortOrder = Categ.SortOrder
                        End If
                        ' ExternalRef is not set before AddNew. TransfertPriceCategory writes it
                        ' afterwards and the Update below saves it, which lets the next import
                        ' find this price group by reference.
                        done = PriGroup.AddNew(False)
                        Trace.Print(GBasicCS.TraceLevel.Info, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreatePriceCat) + " " + PriGroup.Label.Value + " [" + Categ.Id + "] ==> " + done.ToString)
                        ' Receives both the category name and the contractor name, after the
                        ' record has been added.
                        LabelPriceCategory(PriGroup, Categ.Name, ContCat.contractor.Name)
                        TransfertPriceCategory(ContCat, Categ, PriGroup)
                        PriGroup.Update(False)
                        ' Both new and existing price groups are linked to DefaultSaleProfile,
                        ' each time the import runs.
                        DefaultSaleProfile.LinkPriceGroup(PriGroup, False)
                    ElseIf gpg.Count = 1 Then
                        PriGroup = gpg(1)
                        ' Rewrites the reference from the same catalogue and category ids, so it
                        ' stays equal to the lookup key.
                        TransfertPriceCategory(ContCat, Categ, PriGroup)
                        If WithPriceCategories Then
                            PriGroup.Label.Value = GetLocText(Categ.Name)
                            If NumberOfContractors > 1 Then
                                PriGroup.Label.Value += GetBracedText(ContCat.Name)
                            End If
                        Else
                            PriGroup.Label.Value = ContCat.Name
                        End If
                        PriGroup.SortOrder = 0
                        If Categ.SortOrderSpecified AndAlso Categ.SortOrder < Int32.MaxValue Then
                            If dp.SortOrder <> GData.GDeclaration.ESortOrder.SortKey Then
                                dp.SortOrder = GData.GDeclaration.ESortOrder.SortKey
                                dp.Update(True)
                            End If
                            PriGroup.SortOrder = Categ.SortOrder
                        End If
                        ' Existing price groups keep their group link and calendar. Only the
                        ' label, reference and sort order are refreshed.
                        done = PriGroup.Update(False)
                        LabelPriceCategory(PriGroup, Categ.Name, ContCat.contractor.Name)
                        DefaultSaleProfile.LinkPriceGroup(PriGroup, False)
                        Trace.Print(GBasicCS.TraceLevel.Info, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblUpdatePriceCat) + " " + PriGroup.Label.Value + " ==> " + done.ToString)
                    End If
                End If

            Next
        Else
            ' This path returns without scanning products, since every product then needs the
            ' default category.
            Return CreateDummyPriceCategory(ContCat, Cat)
        End If

        ' Any product without price category ids also needs the default price category. For
        ' example, product A with ["P1"] and product B with none make hasDefaultCat True, so the
        ' default is added alongside P1. The scan stops at the first such product.
        hasDefaultCat = False
        If Cat.Products IsNot Nothing AndAlso Cat.Products.Length > 0 Then
            For Each product As InventoryService.Product In Cat.Products
                If product.PriceCategoryIds Is Nothing OrElse product.PriceCategoryIds.Length = 0 Then
                    hasDefaultCat = True
                    Exit For
                End If
            Next
        End If

        If hasDefaultCat Then
            Return CreateDummyPriceCategory(ContCat, Cat)
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Performs a linear search over every product's PriceCategoryIds and stops at the first match.
    ''' No products, or only products with Nothing or empty id lists, give False.
    ''' </summary>
    Private Function IsPriceCategoryUsed(cat As Catalog, PriCatId As String) As Boolean
        If cat.Products IsNot Nothing AndAlso cat.Products.Length > 0 Then
            For Each Product As InventoryService.Product In cat.Products
                If Product.PriceCategoryIds IsNot Nothing AndAlso Product.PriceCategoryIds.Length > 0 Then
                    For Each PriCatt As String In Product.PriceCategoryIds
                        If PriCatt = PriCatId Then
                            Return True
                        End If
                    Next
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Finds or creates the price group keyed by the catalogue id and DEFPRICAT, labelled with the
    ''' contractor catalogue name. It is called when the catalogue has no price categories or when
    ''' some product has none.
    ''' </summary>
    Private Function CreateDummyPriceCategory(ByVal ContCat As ContractorCatalogue, ByVal Cat As Catalog) As Boolean
        Dim PriGroup As New GPriceGroup
        Dim done As Boolean
        Dim gr As GGenericCollection(Of GPriceGroup)
        Dim exref As GBasic.GBString = GGBasic.FormatId(ContCat.CatalogId, DEFPRICAT)
        Dim mg As New GData.GGroup

        ' Nothing signals a failed lookup, as distinct from an empty collection, which means no
        ' match.
        gr = GPriceGroup.FindByExternalRef(exref)
        If gr Is Nothing Then
            Trace.Print(GBasicCS.TraceLevel.Error, MyGdata.GD.Error.message.Message)
            RaiseErrorEvent()
            Return False
        End If
        If gr.Count = 0 Then
            PriGroup = New GPriceGroup
            PriGroup.CompanyCode.Value = GDTAI.Company.Code.Value
            If Not GCodeGenerator.GetNextPriceGroupCode(GDTAI.Company, PriGroup.Code.Value) Then
                Trace.Print(GBasicCS.TraceLevel.Error, GDTAI.Error.message.Message)
                RaiseErrorEvent()
                Return False
            End If
            ' If no main product group is found, the group fields stay unset and the price group
            ' is still created.
            If GetMainProductGroup(ContCat, mg) Then
                PriGroup.Group_Code.Value = mg.Code.Value
                PriGroup.Group_CompanyCode.Value = mg.CompanyCode.Value
                PriGroup.Group_Type.Value = mg.GroupType_Code.Value
            End If
            PriGroup.Calendar_CompanyCode.Value = GDTAI.Company.Code.Value
            PriGroup.Calendar_Code.Value = "STAND"
            PriGroup.Label.Value = ContCat.Name
            PriGroup.Calendar_Type = GData.GDeclaration.ECalendarType.Price_Category_Calendar
            PriGroup.PGType = GData.GDeclaration.EPriceGroupType.Default
            ' The reference is set before AddNew here, so no later Update is needed to store it.
            PriGroup.ExternalRef.Value = GGBasic.FormatId(ContCat.CatalogId, DEFPRICAT)
            PriGroup.SortOrder = 0
            done = PriGroup.AddNew(False)
            LabelPriceCategory(PriGroup, ContCat.contractor.Name)
            ' On the path where real price categories exist, they have already been linked to the
            ' sale profile, so the default is linked only when WithPriceCategories is False.
            If Not WithPriceCategories Then
                DefaultSaleProfile.LinkPriceGroup(PriGroup, False)
            End If
            Trace.Print(GBasicCS.TraceLevel.Info, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreatePriceCat) + " " + PriGroup.Label.Value + " ==> " + done.ToString)
        ElseIf gr.Count = 1 Then
            ' An existing default price group is relabelled and possibly relinked, but its own
            ' fields are not saved with Update here.
            PriGroup = gr(1)
            LabelPriceCategory(PriGroup, ContCat.contractor.Name)
            If Not WithPriceCategories Then
                DefaultSaleProfile.LinkPriceGroup(PriGroup, False)
            End If
            Trace.Print(GBasicCS.TraceLevel.Info, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblUpdatePriceCat) + " " + PriGroup.Label.Value + " ==> " + done.ToString)
        End If
        ' Only a failed lookup or code allocation returns False. The result of AddNew is only logged, and
        ' more than one match returns True without changes.
        Return True
    End Function

    ''' <summary>
    ''' Sets the price group's external reference from the catalogue id and category id; a Nothing
    ''' category leaves it unchanged. The caller must save pg for the change to persist.
    ''' </summary>
    Private Sub TransfertPriceCategory(ByVal ContCat As ContractorCatalogue, ByVal Categ As InventoryService.Category, ByRef pg As GPriceGroup)
        If Categ IsNot Nothing Then
            pg.ExternalRef.Value = GGBasic.FormatId(ContCat.CatalogId, Categ.Id)
        End If
    End Sub

    ''' <summary>
    ''' Works in two passes. Product categories become product types, or a single default type when
    ''' there are none. Then each merchandise product gets its own product type, keyed by its
    ''' product id. Returns False on the first lookup or code failure and True otherwise.
    ''' </summary>
    Private Function ImportProductCategories(ByVal ContCat As ContractorCatalogue, ByVal Cat As Catalog) As Boolean
        Dim PrType As New GProductType
        Dim gpt As GGenericCollection(Of GProductType)
        Dim done As Boolean
        Dim dt As GDataPresentation
        Dim exref As GBasic.GBString

        If Cat.ProductCategories IsNot Nothing AndAlso Cat.ProductCategories.Length > 0 Then
            dt = New GDataPresentation
            ' Loaded once before the loop so that the first category with a sort order can switch
            ' and save SortKey ordering.
            If Not dt.Find(GDTAI.Company.Code.Value, GData.GDeclaration.EDataType.Product_Category) Then
                Trace.Print(GBasicCS.TraceLevel.Error, MyGdata.GD.Error.message.Message)
                RaiseErrorEvent()
                Return False
            End If

            For Each Categ As InventoryService.Category In Cat.ProductCategories
                exref = GGBasic.FormatId(ContCat.CatalogId, Categ.Id)
                gpt = GProductType.FindByExternalRef(exref)
                If gpt Is Nothing Then
                    Trace.Print(GBasicCS.TraceLevel.Error, MyGdata.GD.Error.message.Message)
                    RaiseErrorEvent()
                    Return False
                End If
                If gpt.Count = 0 Then
                    PrType = New GProductType
                    If Not GCodeGenerator.GetNextProductTypeCode(GDTAI.Company, PrType.Code.Value) Then
                        Trace.Print(GBasicCS.TraceLevel.Error, GDTAI.Error.message.Message)
                        RaiseErrorEvent()
                        Return False
                    End If
                    PrType.CompanyCode.Value = GDTAI.Company.Code.Value
                    PrType.ExternalRef.Value = exref.Value
                    PrType.Label.Value = GetLocText(Categ.Name)
                    If NumberOfContractors > 1 Then
                        PrType.Label.Value += GetBracedText(ContCat.Name)
                    End If

                    ' Only a specified sort order below Int32.MaxValue is copied. Otherwise a new
                    ' type keeps its default sort order and an existing type keeps its stored
                    ' value.
                    If Categ.SortOrderSpecified AndAlso Categ.SortOrder < Int32.MaxValue Then
                        If dt.SortOrder <> GData.GDeclaration.ESortOrder.SortKey Then
                            dt.SortOrder = GData.GDeclaration.ESortOrder.SortKey
                            dt.Update(True)
                        End If
                        PrType.SortOrder = Categ.SortOrder
                    End If

                    done = PrType.AddNew(False)
                    Trace.Print(GBasicCS.TraceLevel.Info, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreateProdCat) + " " + PrType.Label.Value + " [" + Categ.Id + "] ==> " + done.ToString)
                    LabelProductType(PrType, Categ.Name)
                ElseIf gpt.Count = 1 Then
                    PrType = gpt(1)
                    PrType.Label.Value = GetLocText(Categ.Name)
                    If NumberOfContractors > 1 Then
                        PrType.Label.Value += GetBracedText(ContCat.Name)
                    End If
                    If Categ.SortOrderSpecified AndAlso Categ.SortOrder < Int32.MaxValue Then
                        If dt.SortOrder <> GData.GDeclaration.ESortOrder.SortKey Then
                            dt.SortOrder = GData.GDeclaration.ESortOrder.SortKey
                            dt.Update(True)
                        End If
                        PrType.SortOrder = Categ.SortOrder
                    End If
                    done = PrType.Update(False)
                    Trace.Print(GBasicCS.TraceLevel.Info, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblUpdateProdCat) + " " + PrType.Label.Value + " [" + Categ.Id + "] ==> " + done.ToString)
                    LabelProductType(PrType, Categ.Name)
                End If
            Next
        Else
            ' With no product categories, a single default type keyed by DEFPROCAT is found or
            ' created and labelled from the LblProductType message. PrType here is still the
            ' instance made at its declaration.
            gpt = GProductType.FindByExternalRef(GGBasic.FormatId(ContCat.CatalogId, DEFPROCAT))
            If gpt Is Nothing Then
                Trace.Print(GBasicCS.TraceLevel.Error, MyGdata.GD.Error.message.Message)
                RaiseErrorEvent()
                Return False
            End If
            If gpt.Count = 0 Then
                ' The code is written straight into PrType.Code.Value; on failure nothing has been
                ' saved yet.
                If Not GCodeGenerator.GetNextProductTypeCode(GDTAI.Company, PrType.Code.Value) Then
                    Trace.Print(GBasicCS.TraceLevel.Error, GDTAI.Error.message.Message)
                    RaiseErrorEvent()
                    Return False
                End If
                PrType.CompanyCode.Value = GDTAI.Company.Code.Value
                PrType.ExternalRef.Value = GGBasic.FormatId(ContCat.CatalogId, DEFPROCAT)
                PrType.Label.Value = GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblProductType)
                If NumberOfContractors > 1 Then
                    PrType.Label.Value += GetBracedText(ContCat.Name)
                End If
                PrType.SortOrder = 0
                done = PrType.AddNew(False)
                Trace.Print(GBasicCS.TraceLevel.Info, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreateProdCat) + " " + PrType.Label.Value + " ==> " + done.ToString)
                LabelProductType(PrType)
            ElseIf gpt.Count = 1 Then
                PrType = gpt(1)
                PrType.Label.Value = GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblProductType)
                If NumberOfContractors > 1 Then
                    PrType.Label.Value += GetBracedText(ContCat.Name)
                End If
                done = PrType.Update(False)
                Trace.Print(GBasicCS.TraceLevel.Info, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblUpdateProdCat) + " " + PrType.Label.Value + " ==> " + done.ToString)
                LabelProductType(PrType)
            End If
        End If


        ' Runs whether or not product categories existed, so merchandise products always get their
        ' own types.
        If Cat.Products IsNot Nothing AndAlso Cat.Products.Length > 0 Then
            Dim NomCat As InventoryService.Category
            For Each Product As InventoryService.Product In Cat.Products
                NomCat = Nothing
                ' Only products that are MerchandizeProduct and neither TicketProduct nor
                ' PackageProduct get a product type of their own.
                If Not TypeOf Product Is TicketProduct AndAlso Not TypeOf Product Is PackageProduct AndAlso TypeOf Product Is MerchandizeProduct Then
                    exref = GGBasic.FormatId(ContCat.CatalogId, Product.Id)
                    gpt = GProductType.FindByExternalRef(exref)

                    If gpt Is Nothing Then
                        Trace.Print(GBasicCS.TraceLevel.Error, MyGdata.GD.Error.message.Message)
                        RaiseErrorEvent()
                        Return False
                    End If
                    ' A new product type is labelled from the product name, plus the braced
                    ' contractor name when more than one contractor is imported, and sorts at 0.
                    If gpt.Count = 0 Then
                        PrType = New GProductType
                        If Not GCodeGenerator.GetNextProductTypeCode(GDTAI.Company, PrType.Code.Value) Then
                            Trace.Print(GBasicCS.TraceLevel.Error, GDTAI.Error.message.Message)
                            RaiseErrorEvent()
                            Return False
                        End If
                        PrType.CompanyCode.Value = GDTAI.Company.Code.Value
                        PrType.ExternalRef.Value = exref.Value
                        PrType.Label.Value = String.Empty

                        If TypeOf Product Is PackageProduct AndAlso Not String.IsNullOrEmpty(Product.ProductCategoryId) Then
                            NomCat = GetProductCategory(Cat, Product.ProductCategoryId)
                            If NomCat IsNot Nothing Then
                                PrType.Label.Value = GetLocText(NomCat.Name) + " - "
                            End If
                        End If
                        PrType.Label.Value += GetLocText(Product.Name)
                        If NumberOfContractors > 1 Then
                            PrType.Label.Value += GetBracedText(ContCat.Name)
                        End If
                        PrType.SortOrder = 0
                        done = PrType.AddNew(False)
                        Trace.Print(GBasicCS.TraceLevel.Info, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreateProdCat) + " " + PrType.Label.Value + " [" + Product.Id + "] ==> " + done.ToString)
                        If NomCat Is Nothing Then
                            LabelProductType(PrType, Product.Name)
                        Else
                            LabelProductType(PrType, Product.Name, NomCat.Name)
                        End If
                    ElseIf gpt.Count = 1 Then
                        ' On update the label is rebuilt from the product name alone and the
                        ' stored sort order is kept.
                        PrType = gpt(1)
                        PrType.Label.Value = GetLocText(Product.Name)
                        If NumberOfContractors > 1 Then
                            PrType.Label.Value += GetBracedText(ContCat.Name)
                        End If
                        done = PrType.Update(False)
                        Trace.Print(GBasicCS.TraceLevel.Info, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblUpdateProdCat) + " " + PrType.Label.Value + " [" + Product.Id + "] ==> " + done.ToString)
                        LabelProductType(PrType, Product.Name)
                    End If
                End If
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Follows the same create-or-update pattern as product categories, for customer types. An
    ''' empty category list falls back to one default customer type under CONSCAT.
    ''' </summary>
    Private Function ImportConsumerCategories(ByVal ContCat As ContractorCatalogue, ByVal Cat As Catalog) As Boolean
        Dim CusType As New GCustomerType
        Dim gct As GGenericCollection(Of GCustomerType)
        Dim done As Boolean
        Dim exref As GBasic.GBString
        If Cat.ConsumerCategories IsNot Nothing AndAlso Cat.ConsumerCategories.Length > 0 Then
            Dim dt As New GDataPresentation
            If Not dt.Find(GDTAI.Company.Code.Value, GData.GDeclaration.EDataType.Consumer_Category) Then
                Trace.Print(GBasicCS.TraceLevel.Error, MyGdata.GD.Error.message.Message)
                RaiseErrorEvent()
                Return False
            End If

            Dim age As AgeCategory
            For Each Categ As InventoryService.Category In Cat.ConsumerCategories
                exref = GGBasic.FormatId(ContCat.CatalogId, Categ.Id)
                gct = GCustomerType.FindByExternalRef(exref)
                If gct Is Nothing Then
                    Trace.Print(GBasicCS.TraceLevel.Error, MyGdata.GD.Error.message.Message)
                    RaiseErrorEvent()
                    Return False
                End If
                If gct.Count = 0 Then
                    CusType = New GCustomerType
                    If Not GCodeGenerator.GetNextCustomerTypeCode(GDTAI.Company, CusType.Code.Value) Then
                        Trace.Print(GBasicCS.TraceLevel.Error, GDTAI.Error.message.Message)
                        RaiseErrorEvent()
                        Return False
                    End If
                    CusType.CompanyCode.Value = GDTAI.Company.Code.Value
                    CusType.ExternalRef.Value = exref.Value
                    CusType.Label.Value = GetLocText(Categ.Name)
                    If NumberOfContractors > 1 Then
                        CusType.Label.Value += GetBracedText(ContCat.Name)
                    End If
                    ' Age limits are copied only when above zero. For example, MinAgeIncluded 0
                    ' with MaxAgeIncluded 12 sets only AgeMax to 12. On update the stored limits
                    ' are not touched.
                    If TypeOf Categ Is AgeCategory Then
                        age = CType(Categ, AgeCategory)
                        If age.MinAgeIncluded > 0 Then
                            CusType.AgeMin = age.MinAgeIncluded
                        End If
                        If age.MaxAgeIncluded > 0 Then
                            CusType.AgeMax = age.MaxAgeIncluded
                        End If
                    End If
                    ' The sort order is reset to 0 unless the category gives one below
                    ' Int32.MaxValue, on both create and update.
                    CusType.SortOrder = 0
                    If Categ.SortOrderSpecified AndAlso Categ.SortOrder < Int32.MaxValue Then
                        If dt.SortOrder <> GData.GDeclaration.ESortOrder.SortKey Then
                            dt.SortOrder = GData.GDeclaration.ESortOrder.SortKey
                            dt.Update(True)
                        End If
                        CusType.SortOrder = Categ.SortOrder
                    End If
                    done = CusType.AddNew(False)
                    Trace.Print(GBasicCS.TraceLevel.Info, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreateConsumerCat) + " " + CusType.Label.Value + " [" + Categ.Id + "] ==> " + done.ToString)
                    LabelCustomer(CusType, Categ.Name)
                ElseIf gct.Count = 1 Then
                    CusType = gct(1)
                    CusType.Label.Value = GetLocText(Categ.Name)
                    If NumberOfContractors > 1 Then
                        CusType.Label.Value += GetBracedText(ContCat.Name)
                    End If
                    CusType.SortOrder = 0
                    If Categ.SortOrderSpecified AndAlso Categ.SortOrder < Int32.MaxValue Then
                        If dt.SortOrder <> GData.GDeclaration.ESortOrder.SortKey Then
                            dt.SortOrder = GData.GDeclaration.ESortOrder.SortKey
                            dt.Update(True)
                        End If
                        CusType.SortOrder = Categ.SortOrder
                    End If
                    done = CusType.Update(False)
                    Trace.Print(GBasicCS.TraceLevel.Info, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblUpdateConsumerCat) + " " + CusType.Label.Value + " [" + Categ.Id + "] ==> " + done.ToString)
                    LabelCustomer(CusType, Categ.Name)
                End If
            Next
        Else
            gct = GCustomerType.FindByExternalRef(GGBasic.FormatId(ContCat.CatalogId, CONSCAT))
            If gct Is Nothing Then
                Trace.Print(GBasicCS.TraceLevel.Error, MyGdata.GD.Error.message.Message)
                RaiseErrorEvent()
                Return False
            End If
            ' An existing default customer type is left as it is. The result of CreateCustomerType
            ' does not change the True returned below.
            If gct.Count = 0 Then
                done = CreateCustomerType(ContCat)
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Creates the default customer type for a catalogue with no consumer categories, labelled from
    ''' the LblNone message. Unlike the other creators, it returns the AddNew result, and False on a
    ''' failed code allocation.
    ''' </summary>
    Private Function CreateCustomerType(ByVal ContCat As ContractorCatalogue) As Boolean
        Dim CusType As New GCustomerType
        Dim done As Boolean
        If Not GCodeGenerator.GetNextCustomerTypeCode(GDTAI.Company, CusType.Code.Value) Then
            Trace.Print(GBasicCS.TraceLevel.Error, GDTAI.Error.message.Message)
            RaiseErrorEvent()
            Return False
        End If
        CusType.CompanyCode.Value = GDTAI.Company.Code.Value
        CusType.ExternalRef.Value = GGBasic.FormatId(ContCat.CatalogId, CONSCAT)
        CusType.Label.Value = GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblNone)
        If NumberOfContractors > 1 Then
            CusType.Label.Value += GetBracedText(ContCat.Name)
        End If
        CusType.SortOrder = 0
        done = CusType.AddNew(False)
        LabelCustomer(CusType)
        Trace.Print(GBasicCS.TraceLevel.Info, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreateConsumerCat) + " " + CusType.Label.Value + " ==> " + done.ToString)
        Return done
    End Function
End Class
