' Imports validity categories, package products and ticket media from an inventory catalogue into
' GUnit, GValidity and GSupport records, keyed by external references built with GGBasic.FormatId
' from the catalogue id and the source id. Each validity category becomes a GUnit plus one or more
' GValidity records sharing its code. CheckProductValidity and its two narrowing helpers fill the
' shared ProdsByVal dictionary, which ImportValidityCategories then reads. ImportTicketMedias sets
' DefaultSupport, BarCodeMediumId, KeycardMediumId and MediaList for later import steps. Hard
' failures trace the error, raise the error event and return False, while failed AddNew or Update
' calls are mostly only traced.
Imports ACDTA = GACDTA
Imports GACDTA.InventoryService
Imports GData
Imports GBasic
Imports GSDControl

Partial Public Class GImporter



    ''' <summary>
    ''' Returns False only when the Period data presentation is missing, a lookup returns Nothing,
    ''' or a unit code cannot be generated. A category with no match is created and one with exactly
    ''' one match is updated. A category with several matches falls through both branches and is
    ''' left untouched.
    ''' </summary>
    Private Function ImportValidityCategories(ByVal ContCat As ContractorCatalogue, ByVal Cat As ACDTA.InventoryService.Catalog) As Boolean
        Dim Uni As GData.GUnit = New GData.GUnit
        Dim Unis As GBasic.GGenericCollection(Of GData.GUnit)
        Dim Val As GData.GValidity = New GData.GValidity
        Dim Vals As GBasic.GGenericCollection(Of GData.GValidity) = New GBasic.GGenericCollection(Of GData.GValidity)

        ' A missing or empty category list returns True without checking the Period presentation.
        If ((Not Cat.ValidityCategories Is Nothing) AndAlso (Cat.ValidityCategories.Length > 0)) Then
            If (Not New GData.GDataPresentation().Find(GDTAI.Company.Code.Value, GData.GDeclaration.EDataType.Period)) Then
                Trace.Print(GBasicCS.TraceLevel.ImportantMessage, MyGdata.GD.Error.message.Message)
                Me.RaiseErrorEvent()
                Return False
            End If

            For Each ValCat As ValidityCategory In Cat.ValidityCategories
                ' Built from both the catalogue id and the category id, so importing the same
                ' catalogue again finds the same unit instead of creating a new one.
                Dim ValCatRef As GBasic.GBString = New GBasic.GBString(GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(ValCat.Id)))
                ' The result has three meanings: Nothing is a lookup failure, an empty collection
                ' means the category is not imported yet, and one element means an update.
                Unis = GData.GUnit.FindByExternalRef(ValCatRef)
                If (Unis Is Nothing) Then
                    Trace.Print(GBasicCS.TraceLevel.ImportantMessage, MyGdata.GD.Error.message.Message)
                    Me.RaiseErrorEvent()
                    Return False
                ElseIf (Unis.Count = 0) Then
                    Uni = New GData.GUnit
                    ' The generated code is written into Uni.Code before AddNew. Every validity
                    ' created below copies it, tying those validities to this unit.
                    If (Not GData.GCodeGenerator.GetNextUnitCode(GDTAI.Company, Uni.Code.Value)) Then
                        Trace.Print(GBasicCS.TraceLevel.ImportantMessage, GDTAI.Error.message.Message)
                        Me.RaiseErrorEvent()
                        Return False
                    End If
                    Uni.CompanyCode.Value = GDTAI.Company.Code.Value
                    Uni.ExternalRef.Value = ValCatRef.Value
                    Uni.Label.Value = Me.GetLocText(ValCat.Name)
                    ' The contractor name is appended in braces only when several contractors are
                    ' imported, so labels from different catalogues stay distinguishable.
                    If (Me.NumberOfContractors > 1) Then
                        Uni.Label.Value &= Me.GetBracedText(ContCat.Name)
                    End If
                    ' The main validity's value and unit become the unit's size. For example,
                    ' ValidityValue 3 with Days gives NumberOfRefUnit 3 and RefUnit day.
                    Uni.NumberOfRefUnit.Value = Convert.ToDouble(ValCat.MainValidity.ValidityValue)
                    Uni.RefUnit = Me.GetValidityUnit(ValCat.MainValidity.ValueUnit)
                    ' The AddNew result is only traced. A failed insert does not stop the import.
                    Dim retval As Boolean = Uni.AddNew()
                    Trace.Print(GBasicCS.TraceLevel.Verbose, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreateValCat) & " " & Uni.Label.Value & " ==> " & retval.ToString())
                    ' Refills ProdsByVal with the ticket products of this category. When any
                    ' remain, one validity is created per product instead of one for the whole
                    ' category.
                    If (Me.CheckProductValidity(Cat, ValCat.Id) > 0) Then
                        Dim usage As Short = 1
                        For Each prodbval As KeyValuePair(Of String, TicketProduct) In Me.ProdsByVal
                            ' Per-product validities take the product id, not the category id,
                            ' into their external reference.
                            Dim ValRef As GBasic.GBString = New GBasic.GBString(GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(prodbval.Value.Id)))
                            Val = New GData.GValidity
                            Val.Code.Value = Uni.Code.Value
                            Val.CompanyCode.Value = GDTAI.Company.Code.Value
                            ' Usage numbers the validities that share one unit code. Two products
                            ' give Usage 1 and Usage 2.
                            Val.Usage = usage
                            Val.ExternalRef.Value = ValRef.Value
                            Val.Label.Value = Me.GetLocText(prodbval.Value.Name)
                            If (Me.NumberOfContractors > 1) Then
                                Val.Label.Value &= Me.GetBracedText(ContCat.Name)
                            End If
                            retval = Val.AddNew(False)
                            Trace.Print(GBasicCS.TraceLevel.Verbose, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreateValidity) & " " & Val.Label.Value & " [" & ValCat.Id & "] ==> " & retval.ToString())
                            Me.LabelValidity(Val, prodbval.Value.Name)
                            usage = usage + 1
                        Next
                    Else
                        ' With no matching ticket product, a single validity with Usage 1 reuses
                        ' the category's own external reference.
                        Val = New GData.GValidity
                        Val.Code.Value = Uni.Code.Value
                        Val.CompanyCode.Value = GDTAI.Company.Code.Value
                        Val.Usage = 1
                        Val.ExternalRef.Value = ValCatRef.Value
                        Val.Label.Value = Me.GetLocText(ValCat.Name)
                        If (Me.NumberOfContractors > 1) Then
                            Val.Label.Value &= Me.GetBracedText(ContCat.Name)
                        End If
                        retval = Val.AddNew(False)
                        Trace.Print(GBasicCS.TraceLevel.Verbose, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreateValidity) & " " & Val.Label.Value & " [" & ValCat.Id & "] ==> " & retval.ToString())
                        Me.LabelValidity(Val, ValCat.Name)
                    End If
                ElseIf (Unis.Count = 1) Then
                    ' The collection is indexed from 1, as are the Vals(1) and Sups(1) reads
                    ' below.
                    Uni = Unis(1)
                    Uni.Label.Value = Me.GetLocText(ValCat.Name)
                    If (Me.NumberOfContractors > 1) Then
                        Uni.Label.Value &= Me.GetBracedText(ContCat.Name)
                    End If
                    Uni.NumberOfRefUnit.Value = Convert.ToDouble(ValCat.MainValidity.ValidityValue)
                    Uni.RefUnit = Me.GetValidityUnit(ValCat.MainValidity.ValueUnit)
                    Dim retval As Boolean
                    ' The Update result is not checked or traced.
                    Uni.Update()
                    ' This looks up the category reference only, so validities created per product
                    ' with product references are not found or relabelled here. Zero or several
                    ' matches leave validities unchanged.
                    Vals = GData.GValidity.FindByExternalRef(ValCatRef)
                    If (Vals Is Nothing) Then
                        Trace.Print(GBasicCS.TraceLevel.ImportantMessage, MyGdata.GD.Error.message.Message)
                        Me.RaiseErrorEvent()
                        Return False
                    ElseIf (Vals.Count = 1) Then
                        Val = Vals(1)
                        Val.Label.Value = Me.GetLocText(ValCat.Name)
                        If (Me.NumberOfContractors > 1) Then
                            Val.Label.Value &= Me.GetBracedText(ContCat.Name)
                        End If
                        retval = Val.Update()
                        Trace.Print(GBasicCS.TraceLevel.Verbose, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblUpdateValidity) & " " & Val.Label.Value & " [" & ValCat.Id & "] ==> " & retval.ToString())
                        Me.LabelValidity(Val, ValCat.Name)
                    End If
                End If
            Next
        End If

        Return True
    End Function


    ''' <summary>
    ''' Rebuilds ProdsByVal from scratch on every call and considers only TicketProduct entries. An
    ''' empty ValCatId selects products that have no validity category; otherwise it selects
    ''' products whose ValidityCategoryId equals it. The set is then narrowed by product category
    ''' and, if more than one remains, by consumer category. Returns the remaining count, which the
    ''' caller uses to choose between per-product and per-category validities.
    ''' </summary>
    Private Function CheckProductValidity(ByVal Cat As ACDTA.InventoryService.Catalog, ByVal ValCatId As String) As Integer

        ' This is a new dictionary per call, so products selected for one category never leak into
        ' the next.
        ProdsByVal = New Dictionary(Of String, TicketProduct)
        If ((Not Cat.Products Is Nothing) AndAlso (Cat.Products.Length > 0)) Then
            For Each Prod As ACDTA.InventoryService.Product In Cat.Products
                If (TypeOf Prod Is TicketProduct) Then
                    Dim TikProd As TicketProduct = CType(Prod, TicketProduct)
                    If (String.IsNullOrEmpty(ValCatId)) Then
                        If (String.IsNullOrEmpty(TikProd.ValidityCategoryId)) Then
                            ' Assigning through Item adds or overwrites, so a repeated product id
                            ' keeps the last product seen.
                            Me.ProdsByVal.Item(TikProd.Id) = TikProd
                        End If
                    Else
                        If (Not String.IsNullOrEmpty(TikProd.ValidityCategoryId) AndAlso (TikProd.ValidityCategoryId = ValCatId)) Then
                            Me.ProdsByVal.Item(TikProd.Id) = TikProd
                        End If
                    End If
                End If
            Next
        End If

        ' The consumer-category pass runs only when the product-category pass did not end with
        ' exactly one product.
        If (Not Me.CheckProductsForSameProductCategory()) Then
            Me.CheckProductsForSameConsumerCategory()
        End If

        Return Me.ProdsByVal.Count
    End Function

    ''' <summary>
    ''' Each product with a product category marks every product that has the same category or none.
    ''' A product without one marks only the products without one. Products marked by nobody are
    ''' removed. Returns True only when exactly one product is left, and also returns True at once
    ''' for a single product or a Nothing dictionary.
    ''' </summary>
    Private Function CheckProductsForSameProductCategory() As Boolean
        If (Me.ProdsByVal Is Nothing OrElse (Me.ProdsByVal.Count = 1)) Then
            Return True
        End If

        ' OkVal can hold the same id several times. Only Contains is used on it, so duplicates do
        ' no harm.
        Dim OkVal As List(Of String) = New List(Of String)
        For Each id As String In Me.ProdsByVal.Keys
            Dim Tikprod As TicketProduct = Me.ProdsByVal.Item(id)
            If (Not String.IsNullOrEmpty(Tikprod.ProductCategoryId)) Then
                For Each pbydef As KeyValuePair(Of String, TicketProduct) In Me.ProdsByVal
                    If (String.IsNullOrEmpty(pbydef.Value.ProductCategoryId)) Then
                        OkVal.Add(pbydef.Value.Id)
                    ElseIf (pbydef.Value.ProductCategoryId = Tikprod.ProductCategoryId) Then
                        OkVal.Add(pbydef.Value.Id)
                    End If
                Next
            Else
                For Each pbydef As KeyValuePair(Of String, TicketProduct) In Me.ProdsByVal
                    If (String.IsNullOrEmpty(pbydef.Value.ProductCategoryId)) Then
                        OkVal.Add(pbydef.Value.Id)
                    End If
                Next
            End If
        Next
        ' Ids are collected first and removed afterwards because removing from a Dictionary while
        ' enumerating its Keys throws InvalidOperationException.
        Dim Todelete As List(Of String) = New List(Of String)
        For Each id As String In Me.ProdsByVal.Keys
            If (Not OkVal.Contains(id)) Then
                Todelete.Add(id)
            End If
        Next
        If (Todelete.Count > 0) Then
            For Each id As String In Todelete
                Me.ProdsByVal.Remove(id)
            Next
        End If
        ' A count of zero returns False as well, which makes CheckProductValidity run the consumer
        ' pass too.
        If (Not Me.ProdsByVal.Count = 1) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Same marking scheme as the product-category pass, but with only two groups: products with no
    ''' consumer category ids, and products with at least one, whatever the ids are. Returns True
    ''' only when exactly one product remains.
    ''' </summary>
    Private Function CheckProductsForSameConsumerCategory() As Boolean
        If (Me.ProdsByVal Is Nothing OrElse (Me.ProdsByVal.Count = 1)) Then
            Return True
        End If

        Dim OkVal As List(Of String) = New List(Of String)
        For Each id As String In Me.ProdsByVal.Keys
            Dim Tikprod As TicketProduct = Me.ProdsByVal.Item(id)
            If (Tikprod.ConsumerCategoryIds Is Nothing OrElse (Tikprod.ConsumerCategoryIds.Length = 0)) Then
                For Each pbydef As KeyValuePair(Of String, TicketProduct) In Me.ProdsByVal
                    If (pbydef.Value.ConsumerCategoryIds Is Nothing OrElse (pbydef.Value.ConsumerCategoryIds.Length = 0)) Then
                        OkVal.Add(pbydef.Value.Id)
                    End If
                Next
            Else
                For Each pbydef As KeyValuePair(Of String, TicketProduct) In Me.ProdsByVal
                    ' Any non-empty ConsumerCategoryIds array counts as a match. The ids
                    ' themselves are not compared.
                    If (pbydef.Value.ConsumerCategoryIds IsNot Nothing AndAlso (pbydef.Value.ConsumerCategoryIds.Length > 0)) Then
                        OkVal.Add(pbydef.Value.Id)
                    End If
                Next
            End If
        Next
        Dim Todelete As List(Of String) = New List(Of String)
        For Each id As String In Me.ProdsByVal.Keys
            If (Not OkVal.Contains(id)) Then
                Todelete.Add(id)
            End If
        Next
        If (Todelete.Count > 0) Then
            For Each id As String In Todelete
                Me.ProdsByVal.Remove(id)
            Next
        End If
        If (Not Me.ProdsByVal.Count = 1) Then
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Translates the catalogue's value unit into the local reference unit. NoTimeLimit and any
    ''' value not listed both give unknown.
    ''' </summary>
    Private Function GetValidityUnit(ByVal DTAunit As ACDTA.InventoryService.ValueUnitEnum) As GData.GDeclaration.ERefUnit

        Select Case DTAunit

            Case InventoryService.ValueUnitEnum.Hours

                Return GData.GDeclaration.ERefUnit.hour

            Case InventoryService.ValueUnitEnum.Days

                Return GData.GDeclaration.ERefUnit.day

            Case InventoryService.ValueUnitEnum.Weeks

                Return GData.GDeclaration.ERefUnit.week

            Case InventoryService.ValueUnitEnum.Months

                Return GData.GDeclaration.ERefUnit.month

            Case InventoryService.ValueUnitEnum.NoTimeLimit

                Return GData.GDeclaration.ERefUnit.unknown

            Case InventoryService.ValueUnitEnum.Years

                Return GData.GDeclaration.ERefUnit.year

            Case InventoryService.ValueUnitEnum.ValueUnit_p1

                Return GData.GDeclaration.ERefUnit.exactUnit

            Case Else

                Return GData.GDeclaration.ERefUnit.unknown

        End Select
    End Function


    ''' <summary>
    ''' Always creates a new unit and validity without first looking up the external reference, so
    ''' each call adds records. The unit has zero hours, and both records use the catalogue id
    ''' combined with VALFORMERC as their external reference. Returns False only when code
    ''' generation fails; AddNew failures are only traced.
    ''' </summary>
    Private Function CreateValidityForMerchandize(ByVal ContCat As ContractorCatalogue, _
    Optional ByVal ValidityLabel As String = "") As Boolean

        Dim Uni As New GData.GUnit
        If (Not GData.GCodeGenerator.GetNextUnitCode(GDTAI.Company, Uni.Code.Value)) Then
            Trace.Print(GBasicCS.TraceLevel.ImportantMessage, GDTAI.Error.message.Message)
            Me.RaiseErrorEvent()
            Return False
        End If
        Uni.CompanyCode.Value = GDTAI.Company.Code.Value
        Uni.ExternalRef.Value = GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(VALFORMERC))
        Uni.Label.Value = MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblNone)
        If (Me.NumberOfContractors > 1) Then
            Uni.Label.Value &= Me.GetBracedText(ContCat.Name)
        End If
        Uni.NumberOfRefUnit.Value = 0
        Uni.RefUnit = GData.GDeclaration.ERefUnit.hour
        Dim retval As Boolean = Uni.AddNew()
        Trace.Print(GBasicCS.TraceLevel.Verbose, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreateValCat) & " " & Uni.Label.Value & " ==> " & retval.ToString())

        Dim Val As New GData.GValidity
        Val.Code.Value = Uni.Code.Value
        Val.CompanyCode.Value = GDTAI.Company.Code.Value
        Val.Usage = 1
        Val.ExternalRef.Value = GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(VALFORMERC))
        ' Without a label argument, the LblNone message text is used and LabelValidity is called.
        ' With a label argument, that text is used as is and LabelValidity is not called.
        If (ValidityLabel = "") Then
            Val.Label.Value = MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblNone)
            If (Me.NumberOfContractors > 1) Then
                Val.Label.Value &= Me.GetBracedText(ContCat.Name)
            End If
            Me.LabelValidity(Val)
        Else
            Val.Label.Value = ValidityLabel
            If (Me.NumberOfContractors > 1) Then
                Val.Label.Value &= Me.GetBracedText(ContCat.Name)
            End If
        End If

        retval = Val.AddNew(False)
        Trace.Print(GBasicCS.TraceLevel.Verbose, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreateValidity) & " " & Val.Label.Value & " ==> " & retval.ToString())
        Return True
    End Function

    ''' <summary>
    ''' Creates one unit and one validity per PackageProduct, both referenced by catalogue id plus
    ''' product id and both labelled with the product name. No existing records are looked up. A
    ''' missing catalogue or product list returns True, as does a catalogue without packages.
    ''' </summary>
    Private Function CreateValiditiesForPackages(ByVal ContCat As ContractorCatalogue, ByVal Catalog As ACDTA.InventoryService.Catalog) As Boolean

        If ((Catalog Is Nothing) OrElse (Catalog.Products Is Nothing) OrElse (Catalog.Products.Length = 0)) Then
            Return True
        End If

        Dim retval As Boolean = True
        For Each Prod As ACDTA.InventoryService.Product In Catalog.Products
            If (TypeOf Prod Is PackageProduct) Then
                Dim Uni As New GData.GUnit
                If (Not GData.GCodeGenerator.GetNextUnitCode(GDTAI.Company, Uni.Code.Value)) Then
                    Trace.Print(GBasicCS.TraceLevel.ImportantMessage, GDTAI.Error.message.Message)
                    Me.RaiseErrorEvent()
                    Return False
                End If
                Uni.CompanyCode.Value = GDTAI.Company.Code.Value
                Uni.ExternalRef.Value = GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBString(Prod.Id))
                Uni.Label.Value = Me.GetLocText(Prod.Name)
                If (Me.NumberOfContractors > 1) Then
                    Uni.Label.Value &= Me.GetBracedText(ContCat.Name)
                End If
                Uni.NumberOfRefUnit.Value = 0
                Uni.RefUnit = GData.GDeclaration.ERefUnit.hour
                ' This result is overwritten by the validity's AddNew below, so a failed unit
                ' insert alone does not end the loop.
                retval = Uni.AddNew()
                Trace.Print(GBasicCS.TraceLevel.Verbose, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreateValCat) & " " & Uni.Label.Value & " ==> " & retval.ToString())

                Dim Val As New GData.GValidity
                Val.Code.Value = Uni.Code.Value
                Val.CompanyCode.Value = GDTAI.Company.Code.Value
                Val.Usage = 1
                Val.ExternalRef.Value = GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(Prod.Id))
                Val.Label.Value = Uni.Label.Value

                retval = Val.AddNew(False)
                Trace.Print(GBasicCS.TraceLevel.Verbose, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreateValidity) & " " & Val.Label.Value & " ==> " & retval.ToString())

                ' The first failed validity insert stops the loop, and False is returned to the
                ' caller.
                If (Not retval) Then
                    Exit For
                End If

            End If
        Next

        Return retval
    End Function


    ''' <summary>
    ''' Handles only BarCode and Keycard media; other media types are skipped. Each handled medium
    ''' is created or updated as a GSupport keyed by catalogue id plus medium id, and is then linked
    ''' and recorded in MediaList. DefaultSupport ends up as the last erasable medium. If none is
    ''' erasable, it is the last support processed. If no medium reached the lookup, it is a
    ''' company-wide default medium, which is found or created.
    ''' </summary>
    Private Function ImportTicketMedias(ByVal ContCat As ContractorCatalogue, _
    ByVal Cat As ACDTA.InventoryService.Catalog) As Boolean
        Dim Sup As GData.GSupport = New GData.GSupport
        Dim Sups As GBasic.GGenericCollection(Of GData.GSupport) = Nothing
        Dim retval As Boolean
        Dim ExtRef As New GBasic.GBString

        ' Reset first so a default chosen for an earlier catalogue does not carry over.
        DefaultSupport = Nothing
        If (Not Cat.TicketMedias Is Nothing) AndAlso (Cat.TicketMedias.Length > 0) Then
            For Each tikmed As ACDTA.InventoryService.TicketMedia In Cat.TicketMedias
                Select Case tikmed.TicketMediaType
                    Case ACDTA.InventoryService.TicketMediaTypeEnum.BarCode
                        ' The medium id is recorded before the encoding-mode check below, so
                        ' BarCodeMediumId is set even when the barcode support itself is skipped.
                        Me.BarCodeMediumId = tikmed.Id
                    Case ACDTA.InventoryService.TicketMediaTypeEnum.Keycard
                        Me.KeycardMediumId = tikmed.Id
                    Case Else
                        Continue For
                End Select

                ' Barcode media become supports only when the encoding mode is InfineonISO.
                If tikmed.TicketMediaType = ACDTA.InventoryService.TicketMediaTypeEnum.BarCode AndAlso Me.ACDTAConfig.EncodingMode <> GSDControl.GAccessControl.EncodingModeEnum.InfineonISO Then
                    Continue For
                End If

                ExtRef = New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(tikmed.Id)))
                Sups = GData.GSupport.FindByExternalRef(ExtRef)


                If (Sups Is Nothing) Then
                    Trace.Print(GBasicCS.TraceLevel.ImportantMessage, MyGdata.GD.Error.message.Message)
                    Me.RaiseErrorEvent()
                    Return False
                ElseIf (Sups.Count = 0) Then
                    Sup = New GData.GSupport
                    If (Not GData.GCodeGenerator.GetNextSupportCode(GDTAI.Company, Sup.Code.Value)) Then
                        Trace.Print(GBasicCS.TraceLevel.ImportantMessage, GDTAI.Error.message.Message)
                        Me.RaiseErrorEvent()
                        Return False
                    End If
                    ' A later erasable medium replaces an earlier one as the default.
                    If tikmed.Erasable Then
                        DefaultSupport = Sup
                    End If
                    Sup.CompanyCode.Value = GDTAI.Company.Code.Value
                    Sup.ExternalRef.Value = ExtRef.Value
                    Sup.Label.Value = Me.GetLocText(tikmed.Name)
                    If (Me.NumberOfContractors > 1) Then
                        Sup.Label.Value &= Me.GetBracedText(ContCat.Name)
                    End If
                    retval = Sup.AddNew()
                    Trace.Print(GBasicCS.TraceLevel.Verbose, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreateMedium) & " " & Sup.Label.Value & " [" & tikmed.Id & "] ==> " & retval.ToString)
                ElseIf (Sups.Count = 1) Then
                    Sup = Sups(1)
                    Sup.Label.Value = Me.GetLocText(tikmed.Name)
                    If (Me.NumberOfContractors > 1) Then
                        Sup.Label.Value &= Me.GetBracedText(ContCat.Name)
                    End If
                    If tikmed.Erasable Then
                        DefaultSupport = Sup
                    End If
                    retval = Sup.Update()
                End If
                ' Called for both new and updated supports, after AddNew or Update, so Sup already
                ' holds its generated code.
                linkMediaToMediaType(Sup, tikmed)
                MakeMediaList(Sup, tikmed)
            Next
            ' Sups stays Nothing only when every medium was skipped. Otherwise the last support
            ' handled becomes the fallback default.
            If DefaultSupport Is Nothing AndAlso Sups IsNot Nothing Then
                DefaultSupport = Sup
            End If
        End If

        If DefaultSupport Is Nothing Then
            ' The fallback reference uses the company code rather than the catalogue id, so one
            ' default medium is shared by all catalogues of the company.
            ExtRef = New GBasic.GBString(GBasic.GGBasic.FormatId(GDTAI.Company.Code, New GBasic.GBString(DEFMEDIUM)))
            Sups = GData.GSupport.FindByExternalRef(ExtRef)
            If (Sups Is Nothing) Then
                Trace.Print(GBasicCS.TraceLevel.ImportantMessage, MyGdata.GD.Error.message.Message)
                Me.RaiseErrorEvent()
                Return False
            ElseIf (Sups.Count = 0) Then
                Sup = New GData.GSupport
                If (Not GData.GCodeGenerator.GetNextSupportCode(GDTAI.Company, Sup.Code.Value)) Then
                    Trace.Print(GBasicCS.TraceLevel.ImportantMessage, GDTAI.Error.message.Message)
                    Me.RaiseErrorEvent()
                    Return False
                End If
                Sup.CompanyCode.Value = GDTAI.Company.Code.Value
                Sup.ExternalRef.Value = ExtRef.Value
                ' The DEFMEDIUM constant serves as both the reference part and the label.
                Sup.Label.Value = DEFMEDIUM
                retval = Sup.AddNew()
                DefaultSupport = Sup
                Trace.Print(GBasicCS.TraceLevel.Verbose, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreateMedium) & " " & Sup.Label.Value & " ==> " & retval.ToString)
            ElseIf (Sups.Count = 1) Then
                DefaultSupport = Sups(1)
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Records how a catalogue medium maps to the local support: codes, support type codes, medium
    ''' id and medium type, added to MediaList under the medium id. It runs after
    ''' linkMediaToMediaType in ImportTicketMedias, so the support type values are read as they
    ''' stand after that call.
    ''' </summary>
    Private Sub MakeMediaList(ByVal sup As GData.GSupport, ByVal tikmed As ACDTA.InventoryService.TicketMedia)
        Dim ml As New MediaLink
        ml.Code = sup.Code.Value
        ml.CompanyCode = sup.CompanyCode.Value
        ml.DTA_Id = tikmed.Id
        ml.MediaType = tikmed.TicketMediaType
        ml.SupportTypeCode = sup.SupportType_Code.Value
        ml.SupportTypeCompanyCode = sup.SupportType_CompanyCode.Value
        MediaList.Add(tikmed.Id, ml)
    End Sub


End Class
