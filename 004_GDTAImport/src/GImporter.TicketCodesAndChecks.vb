' Turns one catalogue product into a set of ticket definitions, and checks that contractor
' catalogues are ready for import. MakeTicketCodes builds external references from the catalogue
' id and a source id, and uses them to find the product type, customer types, validity and price
' groups. It then multiplies the per-consumer tickets by the price groups, links them to data
' groups once persistence is done, and returns them. Any failed lookup returns an empty
' collection, and most failures also raise the error event and increment ErrCpt. CheckContractors
' walks the global catalogue list, optionally skips catalogues whose version test passes, and
' fetches each remaining catalogue to run CheckContractor and CheckCatalog on it. It stops at the
' first failure and otherwise records the distinct contractor count in NumberOfContractors.
Imports GData
Imports GACDTA
Imports GACDTA.AccessControlToGdataMapping
Imports GACDTA.InventoryService
Imports GSDControl
Imports GBasicCS
Imports GBasic
Imports GBasic.GGenericCollection(Of GDTAImport.ContractorCatalogue)
Imports GBasic.GStringDictionary(Of GDTAImport.ContractorCatalogue)

Partial Public Class GImporter

#Region "Fields"

#End Region

  ''' <summary>
  ''' Builds every ticket for one product: one draft per accepted consumer category, each cloned
  ''' once per resolved price category, so 2 consumers and 3 price categories give 6 tickets. Every
  ''' failure returns an empty collection rather than Nothing, so callers can treat an empty result
  ''' as no tickets. PersistanceDone gates only the group links; the tickets are built and returned
  ''' either way.
  ''' </summary>
  Private Function MakeTicketCodes(ContCat As ContractorCatalogue, cat As GACDTA.InventoryService.Catalog,
                                 Prod As GACDTA.InventoryService.Product, PersistanceDone As Boolean) _
                                 As GGenericCollection(Of DTicket)

    ' ListOfTickets holds one draft per consumer; ListOfAllTickets holds the price-group clones
    ' and is the only list returned.
    Dim ListOfTickets As New GBasic.GGenericCollection(Of DTicket)
    Dim ListOfAllTickets As New GBasic.GGenericCollection(Of DTicket)
    Dim MyTicket As DTicket
    ' pId is reused for every external-reference lookup, and the value it holds after the validity
    ' section becomes each ticket's Validity_ExternalRef. No lookup may reassign it between that
    ' section and the completion loop.
    Dim pId As New GBString
    Dim mytypeproduct As GData.GProductType
    Dim Mytypesproduct As New GBasic.GGenericCollection(Of GData.GProductType)
    Dim Errmess As String = String.Empty

    ' Ticket and package products that have a product category map to that category's product
    ' type; every other case picks its reference by product kind below.
    If Not String.IsNullOrEmpty(Prod.ProductCategoryId) And _
      (TypeOf (Prod) Is GACDTA.InventoryService.TicketProduct Or _
       TypeOf (Prod) Is GACDTA.InventoryService.PackageProduct) Then
      ' Every external reference in this method is FormatId of the catalogue id and a source id,
      ' which is how the imported data records are found again.
      pId = New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(Prod.ProductCategoryId)))
      Mytypesproduct = GData.GProductType.FindByExternalRef(pId)
    Else
      ' Without a product category, ticket and package products fall back to the default category
      ' DEFPROCAT, while merchandise uses its own product id.
      If TypeOf (Prod) Is GACDTA.InventoryService.TicketProduct Then
        pId = New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(DEFPROCAT)))
      ElseIf TypeOf (Prod) Is GACDTA.InventoryService.PackageProduct Then
        Dim PackageProd As GACDTA.InventoryService.PackageProduct = CType(Prod, GACDTA.InventoryService.PackageProduct)
        ' Only packages without a product category go through CheckPackage. A rejection is a
        ' warning: the product simply gets no tickets.
        If Not CheckPackage(ContCat, cat, PackageProd, True) Then
          ' Raise error
          Errmess = "Package rejected by conformity check :  " & GetLocText(Prod.Name)
          GGlobal.GDTAI.Error.InitWithString(Errmess, GBasic.GDeclaration.EErrorLevel.EL_Warning, Me.GetType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, GetLocText(Prod.Name), "", 0, "")
          RaiseErrorEvent()
          GGlobal.Trace.Print(GBasicCS.TraceLevel.Level1, Errmess)
          RaiseEvent MessageEvent(Errmess)
          ErrCpt += 1
          Return New GGenericCollection(Of DTicket)
        End If
        pId = New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(DEFPROCAT)))
      ElseIf TypeOf (Prod) Is GACDTA.InventoryService.MerchandizeProduct Then
        pId = New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(Prod.Id)))
      Else
        ' Any other product kind is unsupported and is reported as a warning that includes its
        ' .NET type name.
        Errmess = GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.ErrUnmanagedDataType) & " (" & Prod.GetType.FullName & ") : " & GetLocText(Prod.Name)
        GGlobal.GDTAI.Error.InitWithString(Errmess, GBasic.GDeclaration.EErrorLevel.EL_Warning, Me.GetType.Name, _
          System.Reflection.MethodInfo.GetCurrentMethod.Name, GetLocText(Prod.Name), "", 0, "")
        RaiseErrorEvent()
        GGlobal.Trace.Print(GBasicCS.TraceLevel.Level1, Errmess)
        RaiseEvent MessageEvent(Errmess)
        ErrCpt += 1
        Return New GGenericCollection(Of DTicket)
      End If
      Mytypesproduct = GData.GProductType.FindByExternalRef(pId)
    End If
    ' Nothing from FindByExternalRef is treated as a data-layer failure, so the data layer's own
    ' error message is traced. Unlike most failures here, this path does not increment ErrCpt.
    If Mytypesproduct Is Nothing Then
      GGlobal.Trace.Print(GBasicCS.TraceLevel.Level1, GGlobal.MyGdata.GD.Error.message.Message)
      RaiseErrorEvent()
      Return New GGenericCollection(Of DTicket)
    Else
      ' Exactly one product type must match; zero or several matches are both severe errors.
      If Mytypesproduct.Count <> 1 Then
        ' Raise error
        GGlobal.GDTAI.Error.InitWithString(GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.ErrNotFountProductType), GBasic.GDeclaration.EErrorLevel.EL_Severe, Me.GetType.Name, _
                         System.Reflection.MethodInfo.GetCurrentMethod.Name, GetLocText(Prod.Name), "", 0, "")
        GGlobal.Trace.Print(GBasicCS.TraceLevel.Level1, GGlobal.GDTAI.Error.message.Message)
        RaiseErrorEvent()
        ErrCpt += 1
        Return New GGenericCollection(Of DTicket)
      Else
        ' These collections are indexed from 1, so Item(1) is the single match.
        mytypeproduct = Mytypesproduct.Item(1)
      End If
    End If
    Dim mytypecustomer As New GData.GCustomerType
    Dim Mytypescustomer As New GBasic.GGenericCollection(Of GData.GCustomerType)
#Region "Consumers"
    ' Each listed consumer category that GetConsumer resolves yields one draft, but only if some
    ' price map names it or has no consumer id. Unresolved ids are skipped silently, so a product
    ' whose consumers all fail to resolve ends with no tickets and no error.
    If Not Prod.ConsumerCategoryIds Is Nothing AndAlso Prod.ConsumerCategoryIds.Length > 0 Then
      For Each consumerCatId As String In Prod.ConsumerCategoryIds
        Dim consumercategory As ConsumerCategory = GetConsumer(cat, consumerCatId)
        If Not consumercategory Is Nothing Then
          ' Find in the price map if the consumer is retained for the product
          If Prod.PriceMaps Is Nothing Then
            Dim noPriceMapMessage As String = String.Format("Product <{0}> has no PriceMap", GetLocText(Prod.Name))
            GGlobal.Trace.Print(GBasicCS.TraceLevel.Level1, noPriceMapMessage)
            RaiseEvent MessageEvent(noPriceMapMessage)
            Continue For
          End If
          Dim consumerExists As Boolean = False
          For Each PriceMapItem As PriceMap In Prod.PriceMaps
            ' A price map with an empty ConsumerCategoryId applies to every consumer.
            If String.IsNullOrEmpty(PriceMapItem.ConsumerCategoryId) OrElse PriceMapItem.ConsumerCategoryId = consumerCatId Then
              consumerExists = True
            End If
          Next
          If consumerExists Then
            pId = New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(consumerCatId)))
            Mytypescustomer = GData.GCustomerType.FindByExternalRef(pId)
            If Mytypescustomer Is Nothing Then
              GGlobal.Trace.Print(GBasicCS.TraceLevel.Level1, GGlobal.MyGdata.GD.Error.message.Message)
              RaiseErrorEvent()
              ErrCpt += 1
              Return New GGenericCollection(Of DTicket)
            End If
            MyTicket = New DTicket
            ' Here only zero customer types is an error; with several matches the first is taken,
            ' unlike the product type, which had to match exactly once.
            If Mytypescustomer.Count = 0 Then
              ' Raise error
              GGlobal.GDTAI.Error.InitWithString(GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.ErrNotFountConsumer), GBasic.GDeclaration.EErrorLevel.EL_Severe, Me.GetType.Name, _
                               System.Reflection.MethodInfo.GetCurrentMethod.Name, GetLocText(Prod.Name), "", 0, "")
              GGlobal.Trace.Print(GBasicCS.TraceLevel.Level1, GGlobal.GDTAI.Error.message.Message)
              RaiseErrorEvent()
              ErrCpt += 1
              Return New GGenericCollection(Of DTicket)
            Else
              mytypecustomer = Mytypescustomer.Item(1)
              ' This concatenated code is provisional; the completion loop below replaces it with
              ' the code from GCodeGenerator.
              MyTicket.Code.Value = mytypeproduct.Code.Value & mytypecustomer.Code.Value
              MyTicket.CompanyCode.Value = GGlobal.GDTAI.Company.Code.Value
              MyTicket.CustomerType_Code.Value = mytypecustomer.Code.Value
              ' Consumer_ExternalRef keeps the raw consumer id, not the formatted reference, and
              ' the additional-item matching near the end compares against it.
              MyTicket.Consumer_ExternalRef = consumerCatId
              MyTicket.CustomerType_CompanyCode.Value = mytypecustomer.CompanyCode.Value
              MyTicket.ProductType_Code.Value = mytypeproduct.Code.Value
              MyTicket.ProductType_CompanyCode.Value = mytypeproduct.CompanyCode.Value
              MyTicket.Product_ExternalRef = mytypeproduct.ExternalRef.Value
              ListOfTickets.Add(MyTicket, Nothing, Nothing, Nothing)
            End If
          End If
        End If
      Next
    Else
      ' no Consumers
      pId = New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(CONSCAT)))
      ' Without consumer categories the artificial consumer CONSCAT is used. Its customer type is
      ' created on demand by CreateCustomerType and read again, and it is an error only if it is
      ' still missing after that.
      Mytypescustomer = GData.GCustomerType.FindByExternalRef(pId)
      If Mytypescustomer Is Nothing Then
        GGlobal.Trace.Print(GBasicCS.TraceLevel.Level1, GGlobal.MyGdata.GD.Error.message.Message)
        RaiseErrorEvent()
        ErrCpt += 1
        Return New GGenericCollection(Of DTicket)
      End If
      If Mytypescustomer.Count = 0 AndAlso CreateCustomerType(ContCat) Then
        Mytypescustomer = GData.GCustomerType.FindByExternalRef(pId)
      End If
      If Mytypescustomer.Count = 0 Then
        ' Raise error
        GGlobal.GDTAI.Error.InitWithString(GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.ErrNotFountConsumer), GBasic.GDeclaration.EErrorLevel.EL_Severe, Me.GetType.Name, _
                         System.Reflection.MethodInfo.GetCurrentMethod.Name, GetLocText(Prod.Name), "", 0, "")
        GGlobal.Trace.Print(GBasicCS.TraceLevel.Level1, GGlobal.GDTAI.Error.message.Message)
        RaiseErrorEvent()
        ErrCpt += 1
        Return New GGenericCollection(Of DTicket)
      Else
        mytypecustomer = Mytypescustomer.Item(1)
        MyTicket = New DTicket
        MyTicket.Code.Value = mytypeproduct.Code.Value & mytypecustomer.Code.Value
        MyTicket.CompanyCode.Value = GGlobal.GDTAI.Company.Code.Value
        MyTicket.CustomerType_Code.Value = mytypecustomer.Code.Value
        MyTicket.Consumer_ExternalRef = CONSCAT
        MyTicket.CustomerType_CompanyCode.Value = mytypecustomer.CompanyCode.Value
        MyTicket.ProductType_Code.Value = mytypeproduct.Code.Value
        MyTicket.ProductType_CompanyCode.Value = mytypeproduct.CompanyCode.Value
        MyTicket.Product_ExternalRef = mytypeproduct.ExternalRef.Value
        ListOfTickets.Add(MyTicket, Nothing, Nothing, Nothing)
      End If
    End If
#End Region
#Region "Validities"
    Dim MyValidity As GData.GValidity
    Dim ListOfValidities As GBasic.GGenericCollection(Of GData.GValidity) = Nothing
    ' At this point IsMerchProduct only marks the validity branch taken; it is recomputed for the
    ' presentation group further down. Only merchandise can be additional-only.
    Dim IsMerchProduct As Boolean = False
    Dim IsAddProductOnly As Boolean = False
    If (TypeOf (Prod) Is GACDTA.InventoryService.MerchandizeProduct) Then
      IsAddProductOnly = CType(Prod, GACDTA.InventoryService.MerchandizeProduct).IsAdditionalProductOnly
    End If

    ' Get Validity category id of the product
    Dim productMediaInfo As GData.GSupport = Nothing
    If TypeOf Prod Is GACDTA.InventoryService.TicketProduct Then
      Dim ProdTicket As TicketProduct = CType(Prod, TicketProduct)
      ' A ticket with no ValidityCategoryId leaves ListOfValidities as Nothing, which ends in
      ' error ErrTicketWitoutValidity. The validity is looked up by the product Id, not by ValidityCategoryId.
      If Not String.IsNullOrEmpty(ProdTicket.ValidityCategoryId) Then
        pId = New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(ProdTicket.Id)))
        ListOfValidities = GData.GValidity.FindByExternalRef(pId)
      End If

      'Get the media linked to this product
      If Not String.IsNullOrEmpty(ProdTicket.DefaultTicketMediaId) Then
        'get the media entry fromId
        productMediaInfo = GetMedium(New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(ProdTicket.DefaultTicketMediaId))))
      End If
    ElseIf TypeOf Prod Is GACDTA.InventoryService.PackageProduct Then
      ' Packages always look up their validity by product id, with no category condition.
      pId = New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(Prod.Id)))
      ListOfValidities = GData.GValidity.FindByExternalRef(pId)
    Else
      ' Only merchandise reaches this branch, since every other kind returned earlier.
      IsMerchProduct = True
      'no validity for sale only products, we will get the default "ArtificialValidityForMerchandize"
      pId = New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(VALFORMERC)))
      ListOfValidities = GData.GValidity.FindByExternalRef(pId)
      If ListOfValidities Is Nothing Then
        GGlobal.Trace.Print(GBasicCS.TraceLevel.Level1, GGlobal.MyGdata.GD.Error.message.Message)
        RaiseErrorEvent()
        ErrCpt += 1
        Return New GGenericCollection(Of DTicket)
      End If
      ' The artificial merchandise validity is created on demand and read again. If that fails,
      ' the count check below reports error ErrNotFountValidity.
      If ListOfValidities.Count = 0 Then
        If CreateValidityForMerchandize(ContCat, "") Then
          ' try to reread
          ListOfValidities = GData.GValidity.FindByExternalRef(pId)
        End If
      ElseIf ListOfValidities.Count = 1 Then
        MyValidity = ListOfValidities.Item(1)
      End If
    End If
    ' Unlike customer types, the validity must match exactly one record; several matches are
    ' rejected too.
    If ListOfValidities Is Nothing Then
      ' Raise error
      GGlobal.GDTAI.Error.InitWithString(GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.ErrTicketWitoutValidity), GBasic.GDeclaration.EErrorLevel.EL_Severe, Me.GetType.Name, _
                       System.Reflection.MethodInfo.GetCurrentMethod.Name, GetLocText(Prod.Name), "", 0, "")
      GGlobal.Trace.Print(GBasicCS.TraceLevel.Level1, GGlobal.GDTAI.Error.message.Message & " (" & GetLocText(Prod.Name) & ")")
      RaiseErrorEvent()
      ErrCpt += 1
      Return New GGenericCollection(Of DTicket)
    ElseIf ListOfValidities.Count <> 1 Then
      ' Raise error
      GGlobal.GDTAI.Error.InitWithString(GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.ErrNotFountValidity), GBasic.GDeclaration.EErrorLevel.EL_Severe, Me.GetType.Name, _
                       System.Reflection.MethodInfo.GetCurrentMethod.Name, GetLocText(Prod.Name), "", 0, "")
      GGlobal.Trace.Print(GBasicCS.TraceLevel.Level1, GGlobal.GDTAI.Error.message.Message)
      RaiseErrorEvent()
      ErrCpt += 1
      Return New GGenericCollection(Of DTicket)
    Else
      MyValidity = ListOfValidities.Item(1)
    End If

    ' complete tickets
    If productMediaInfo Is Nothing Then
      ' Products without their own default media fall back to DefaultSupport. Merchandise also
      ' gets it, but never uses it because it is marked non-printable.
      productMediaInfo = DefaultSupport
    End If
    ' mytypeproduct and mytypecustomer act as carriers here: each ticket's codes are copied into
    ' them because GetTicketCode takes the type objects, not the ticket. After the loop they hold
    ' the last ticket's codes, not the looked-up values.
    For Each MyTicket In ListOfTickets
      Dim MyCode As String = ""
      mytypeproduct.CompanyCode.Value = MyTicket.ProductType_CompanyCode.Value
      mytypeproduct.Code.Value = MyTicket.ProductType_Code.Value
      mytypecustomer.CompanyCode.Value = MyTicket.CustomerType_CompanyCode.Value
      mytypecustomer.Code.Value = MyTicket.CustomerType_Code.Value
      ' If code generation fails for any ticket, all tickets of the product are discarded,
      ' including those already coded.
      If GData.GCodeGenerator.GetTicketCode(GGlobal.GDTAI.Company, mytypeproduct, mytypecustomer, MyValidity, MyCode) Then
        MyTicket.Code.Value = MyCode
      Else
        GGlobal.Trace.Print(GBasicCS.TraceLevel.Level1, GGlobal.GDTAI.Error.message.Message)
        RaiseErrorEvent()
        ErrCpt += 1
        Return New GGenericCollection(Of DTicket)
      End If
      ' pId still holds the validity reference from the lookup above, so every ticket of the
      ' product records the same validity ref.
      MyTicket.Validity_ExternalRef = pId.Value
      MyTicket.Unit_Code.Value = MyValidity.Code.Value
      MyTicket.Unit_CompanyCode.Value = MyValidity.CompanyCode.Value
      ' Min and max units are both the validity's Usage, so each ticket carries a fixed number of
      ' units.
      MyTicket.MinUnit = MyValidity.Usage
      MyTicket.MaxUnit = MyValidity.Usage
      If IsMerchProduct Then
        MyTicket.Printable.Value = False
      Else
        MyTicket.Support_Code.Value = productMediaInfo.Code.Value
        MyTicket.Support_CompanyCode.Value = productMediaInfo.CompanyCode.Value
        MyTicket.Printable.Value = True
      End If
      ' Only additional-only merchandise is marked UsedForStock; tickets and packages always get
      ' False.
      MyTicket.UsedForStock.Value = IsAddProductOnly
    Next
#End Region

#Region "PriceGroup"
    Dim MyPriceGroup As New GData.GPriceGroup
    Dim ListOfPriceGroups As New GBasic.GGenericCollection(Of GData.GPriceGroup)
    ' MyGroup is reused, first for price-category groups and then for the presentation group.
    Dim MyGroup As New GData.GGroup

    ' Cloning gives each price group its own ticket objects; setting price-group fields on the
    ' drafts themselves would be overwritten by the next category. Price category ids that
    ' GetPriceCategory does not resolve are skipped without error.
    If Not Prod.PriceCategoryIds Is Nothing AndAlso Prod.PriceCategoryIds.Length > 0 Then
      For Each PriceCatId As String In Prod.PriceCategoryIds
        Dim priceCategory As PriceCategory = GetPriceCategory(cat, PriceCatId)
        If Not priceCategory Is Nothing Then
          pId = New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(PriceCatId)))
          ListOfPriceGroups = GData.GPriceGroup.FindByExternalRef(pId)
          If ListOfPriceGroups Is Nothing Then
            GGlobal.Trace.Print(GBasicCS.TraceLevel.Level1, GGlobal.MyGdata.GD.Error.message.Message)
            RaiseErrorEvent()
            ErrCpt += 1
            Return New GGenericCollection(Of DTicket)
          End If
          ' Zero price groups is an error; with several matches the first is taken.
          If ListOfPriceGroups.Count = 0 Then
            ' Raise error
            GGlobal.GDTAI.Error.InitWithString(GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.ErrNotFountPriceGroup), GBasic.GDeclaration.EErrorLevel.EL_Severe, Me.GetType.Name, _
                           System.Reflection.MethodInfo.GetCurrentMethod.Name, GetLocText(Prod.Name), "", 0, "")
            GGlobal.Trace.Print(GBasicCS.TraceLevel.Level1, GGlobal.GDTAI.Error.message.Message)
            RaiseErrorEvent()
            ErrCpt += 1
            Return New GGenericCollection(Of DTicket)
          End If
          MyPriceGroup = ListOfPriceGroups.Item(1)
          For Each MyTicket In ListOfTickets
            Dim MyCopiedTicket As DTicket = CType(MyTicket.Clone, DTicket)
            MyCopiedTicket.PriceGroup_Code = MyPriceGroup.Code.Value
            MyCopiedTicket.PriceGroup_CompanyCode = MyPriceGroup.CompanyCode.Value
            ' PriceGroup_ExternalRef stores the raw price category id, which the additional-item
            ' matching below compares against.
            MyCopiedTicket.PriceGroup_ExternalRef = PriceCatId
            ListOfAllTickets.Add(MyCopiedTicket, Nothing, Nothing, Nothing)
          Next
        End If
      Next
    Else
      ' no pricecat : create new copies of the ticket for the artificial pricecat
      pId = New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(DEFPRICAT)))
      ' Without price categories, the single artificial price group DEFPRICAT is used. Unlike
      ' CONSCAT and the merchandise validity, it is not created on demand, so it must already
      ' exist.
      ListOfPriceGroups = GData.GPriceGroup.FindByExternalRef(pId)
      If ListOfPriceGroups Is Nothing Then
        GGlobal.Trace.Print(GBasicCS.TraceLevel.Level1, GGlobal.MyGdata.GD.Error.message.Message)
        RaiseErrorEvent()
        ErrCpt += 1
        Return New GGenericCollection(Of DTicket)
      End If
      If ListOfPriceGroups.Count = 0 Then
        ' Raise error
        GGlobal.GDTAI.Error.InitWithString(GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.ErrNotFountPriceGroup), GBasic.GDeclaration.EErrorLevel.EL_Severe, Me.GetType.Name, _
                       System.Reflection.MethodInfo.GetCurrentMethod.Name, GetLocText(Prod.Name), "", 0, "")
        GGlobal.Trace.Print(GBasicCS.TraceLevel.Level1, GGlobal.GDTAI.Error.message.Message)
        RaiseErrorEvent()
        ErrCpt += 1
        Return New GGenericCollection(Of DTicket)
      End If
      MyPriceGroup = ListOfPriceGroups.Item(1)
      For Each MyTicket In ListOfTickets
        Dim MyCopiedTicket As DTicket = CType(MyTicket.Clone, DTicket)
        MyCopiedTicket.PriceGroup_Code = MyPriceGroup.Code.Value
        MyCopiedTicket.PriceGroup_CompanyCode = MyPriceGroup.CompanyCode.Value
        MyCopiedTicket.PriceGroup_ExternalRef = DEFPRICAT
        ListOfAllTickets.Add(MyCopiedTicket, Nothing, Nothing, Nothing)
      Next
    End If

    ' Price-group links are made only after persistence and only for active products; inactive
    ' products still return their tickets. A price-category group that GetGdataGroup cannot find
    ' ends the method with an empty result, without incrementing ErrCpt.
    If PersistanceDone AndAlso Prod.Active Then
      ' Link tickets to group
      If Not Prod.PriceCategoryIds Is Nothing AndAlso Prod.PriceCategoryIds.Length > 0 Then
        For Each PriceCatId As String In Prod.PriceCategoryIds
          Dim priceCategory As PriceCategory = GetPriceCategory(cat, PriceCatId)
          If Not priceCategory Is Nothing Then
            MyGroup = GetGdataGroup(ContCat.CatalogId, PriceCatId)
            If MyGroup Is Nothing Then
              Return New GGenericCollection(Of DTicket)
            End If
            For Each MyTicket In ListOfAllTickets
              MyGroup.LinkTicket(MyTicket, False)
            Next
          End If
        Next
      Else
        ' Without price categories, tickets go to the catalogue's main product group if
        ' GetMainProductGroup finds one; otherwise this linking is skipped silently.
        If GetMainProductGroup(ContCat, MyGroup) Then
          For Each MyTicket In ListOfAllTickets
            MyGroup.LinkTicket(MyTicket, False)
          Next
        End If
      End If
    End If
#End Region

    'Tickets attributes
    Call AttributeManager(ContCat.CatalogId, Prod, ListOfAllTickets)

    'Additional items
    If TypeOf Prod Is GACDTA.InventoryService.TicketProduct Then
      Dim ticketProd As TicketProduct = CType(Prod, TicketProduct)
      ' Each additional product item is attached to tickets whose consumer and price-group refs
      ' end with the item's key ids, and an empty key matches every ticket. So an item keyed only
      ' by price category goes to all consumers of that price category.
      If ticketProd.AdditionalProductItems IsNot Nothing AndAlso ticketProd.AdditionalProductItems.Length > 0 Then
        For Each item As AdditionalProductItemMapItem In ticketProd.AdditionalProductItems
          For Each ticket As DTicket In ListOfAllTickets
            If String.IsNullOrEmpty(item.Key.ConsumerCategoryId) OrElse ticket.Consumer_ExternalRef.EndsWith(item.Key.ConsumerCategoryId) Then
              If String.IsNullOrEmpty(item.Key.PriceCategoryId) OrElse ticket.PriceGroup_ExternalRef.EndsWith(item.Key.PriceCategoryId) Then
                ticket.LinkedTickets.Add(item.Value.AdditionalProductItem, Nothing, Nothing, Nothing)
              End If
            End If
          Next
        Next
      End If
    End If

    Dim paperticket As Boolean = False
    Dim packageFlag As Boolean = False
    ' IsMerchProduct is recomputed here: true for everything but tickets, then cleared again for
    ' packages, so only merchandise ends up true.
    IsMerchProduct = True
    If TypeOf (Prod) Is GACDTA.InventoryService.TicketProduct Then
      IsMerchProduct = False
    End If

    'no coding
    If Prod.Attributes IsNot Nothing AndAlso Prod.Attributes.Length > 0 Then
      For Each attributeMap As AttributeMapItem In Prod.Attributes
        If attributeMap.Value.Attribute.Key = "PaperTicket" OrElse attributeMap.Value.Attribute.Key = "NoCoding" Then
          paperticket = True
          Exit For
        End If
      Next
    Else
      'For compatibility
      If TypeOf Prod Is TicketProduct AndAlso Not CType(Prod, TicketProduct).Coding Then
        paperticket = True
      End If
    End If
    'package
    If (TypeOf (Prod) Is GACDTA.InventoryService.PackageProduct) Then
      packageFlag = True
      IsMerchProduct = False
    End If

    ' The presentation group is chosen by priority: merchandise, then uncoded, then package, else
    ' controlled. So a package with a PaperTicket attribute lands in the paper-ticket group.
    Dim GroupPresentationId As String
    If IsMerchProduct Then
      GroupPresentationId = GACDTA.GAccessControlDTA.Merchandize_Group
    ElseIf paperticket Then
      GroupPresentationId = GACDTA.GAccessControlDTA.PaperTicket_Group
    ElseIf packageFlag Then
      GroupPresentationId = GACDTA.GAccessControlDTA.Package_Group
    Else
      GroupPresentationId = GACDTA.GAccessControlDTA.Controlled_Group
    End If
    ' Presentation groups are looked up by company code rather than by catalogue id.
    MyGroup = GetGdataGroup(GGlobal.GDTAI.Company.Code.Value, GroupPresentationId)
    If MyGroup Is Nothing Then
      GGlobal.Trace.Print(GBasicCS.TraceLevel.Level1, "no group: " & GroupPresentationId)
      ErrCpt += 1
      Return New GGenericCollection(Of DTicket)
    End If
    ' Unlike the price-group links, this link does not depend on Prod.Active.
    If PersistanceDone Then
      For Each MyTicket In ListOfAllTickets
        MyGroup.LinkTicket(MyTicket, False)
      Next
    End If

    Return ListOfAllTickets
  End Function

  ''' <summary>
  ''' Returns True when there is something to import and every checked catalogue passed. A False
  ''' result has two meanings, told apart by NothingToDo: True means every catalogue passed its
  ''' version test, False means a check failed. Without a version check NothingToDo starts False, so
  ''' every catalogue is checked.
  ''' </summary>
  Public Function CheckContractors(WithVersionCheck As Boolean, ByRef NothingToDo As Boolean) As Boolean

    NothingToDo = WithVersionCheck
    Dim Contractors As New List(Of String)

    ' A Nothing list acts like an empty one: with a version check the result is False with
    ' NothingToDo True, and NumberOfContractors becomes zero.
    If Not GGlobal.catalogInfoList Is Nothing Then

      For Each ctInfo As ContractorCatalogue In GGlobal.catalogInfoList
        ' A catalogue without contractor is skipped, as ImportContractors skips it.
        If ctInfo.contractor Is Nothing Then
          Continue For
        End If

        ' calculate the number of Contractors  to import
        Dim ContractorId As String = ctInfo.contractor.Id
        ' Contractors are counted before the version test, so contractors whose catalogues are all
        ' up to date still count, and a contractor with several catalogues counts once.
        If Not Contractors.Contains(ContractorId) Then
          Contractors.Add(ContractorId)
        End If

        ' One outdated catalogue is enough to clear NothingToDo; up-to-date catalogues are skipped
        ' without being fetched or checked.
        If WithVersionCheck Then
          ' test the Catalog version
          If TestVersion(ctInfo.CatalogId) Then
            GGlobal.Trace.Print(GBasicCS.TraceLevel.Level4, GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblVersionOK) & " " & ctInfo.Name)
            RaiseEvent MessageEvent(GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblVersionOK) & " " & ctInfo.Name)
            Continue For
          End If
          NothingToDo = False
        End If
        ' ContractorLanguage is global and overwritten per catalogue, so after the loop it holds
        ' the language of the last catalogue that was checked.
        GGlobal.ContractorLanguage = ctInfo.contractor.DefaultLanguageCode
        RaiseEvent MessageEvent(GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCheckContractor) & " " & ctInfo.Name)
        GGlobal.Trace.Print(GBasicCS.TraceLevel.Level4, GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCheckContractor) & " " & ctInfo.Name)

        ' get the catalog from GDTA
        Dim Ctl As GACDTA.InventoryService.Catalog = GetCatalog(ctInfo.CatalogId)
        ' The first catalogue that cannot be fetched or fails a check stops the loop, so later
        ' catalogues are not checked and NumberOfContractors is left as it was.
        If Ctl Is Nothing Then
          Return False
        End If

        ' check products, categories, ... of the catalog
        If Not CheckContractor(ctInfo.contractor, Ctl) Then
          Return False
        End If
        If Not CheckCatalog(ctInfo.CatalogId, Ctl) Then
          Return False
        End If
      Next

    End If
    ' NumberOfContractors is set only when every catalogue passed or was skipped.
    NumberOfContractors = Contractors.Count
    Return Not NothingToDo

  End Function

  ''' <summary>
  ''' Fails only when Cat is Nothing. A catalogue with ticket products but no print masks is still
  ''' accepted; it only produces message ErrNoPrintMask.
  ''' </summary>
  Private Function CheckCatalog(ContractorId As String, Cat As GACDTA.InventoryService.Catalog) As Boolean

    ' When called from CheckContractors this branch is not reached, because a Nothing catalogue
    ' already returns False there.
    If Cat Is Nothing Then
      GGlobal.GDTAI.Error.InitWithString(GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.ErrEmptyCatalog), GBasic.GDeclaration.EErrorLevel.EL_Severe, Me.GetType.Name, _
                                         System.Reflection.MethodInfo.GetCurrentMethod.Name, "", "", 0, "")
      GGlobal.Trace.Print(GBasicCS.TraceLevel.Level1, GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.ErrEmptyCatalog))
      RaiseErrorEvent()
      Return False
    End If
    ' hasTickets is set only when the catalogue has no print masks, so it means ticket products
    ' exist with nothing to print them with.
    Dim hasTickets As Boolean = False

    'test if there is no defined print masks
    If Cat.PrintMasks Is Nothing OrElse Cat.PrintMasks.Length = 0 Then
      'there is no point in continuing for users with tickets
      If Not Cat.Products Is Nothing Then
        For Each prod As Product In Cat.Products
          If TypeOf prod Is TicketProduct Then
            hasTickets = True
          End If
        Next
      End If
    End If

    'All is ok test again if there is tickets
    If hasTickets Then
      ' The missing print masks are reported at trace level 3 and as a message, not through the
      ' error object, so the import continues.
      GGlobal.Trace.Print(GBasicCS.TraceLevel.Level3, GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.ErrNoPrintMask))
      RaiseEvent MessageEvent(GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.ErrNoPrintMask))
    End If

    Return True
  End Function

End Class
