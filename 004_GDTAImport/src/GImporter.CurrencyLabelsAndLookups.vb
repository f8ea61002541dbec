Imports GACD = GACDTA.InventoryService

Partial Public Class GImporter
    '¦---------------------------------------------------------<CheckContractor>----
    ''' <summary>
    ''' Checks required Contractor information 
    ''' </summary>
    ''' <param name="Contractor"></param>
    ''' <param name="Cat"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    '¦--------------------------------------------------------</CheckContractor>----
    Private Function CheckContractor(ByVal Contractor As GACD.Contractor, ByVal Cat As GACD.Catalog) As Boolean
        If Contractor.SupportedCurrencies Is Nothing OrElse Contractor.SupportedCurrencies.Length = 0 Then
            ' No supported currency at all stops the import before any record is touched.
            GGlobal.GDTAI.Error.InitWithString(GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.ErrNoCurrency), GBasic.GDeclaration.EErrorLevel.ELError, Me.GetType.Name, Reflection.MethodBase.GetCurrentMethod.Name) : _
            GGlobal.Trace.Print(GBasicCS.TraceLevel.TraceError, GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.ErrNoCurrency)) : RaiseErrorEvent()
            Return False
        End If
        Dim currency As GACD.Currency = Nothing
        ' Without a default currency, the first supported currency whose prices pass CheckCurrency
        ' wins, so the order of SupportedCurrencies decides the choice. Each attempt can cost one
        ' service call per price list id of every product.
        If Contractor.DefaultCurrency Is Nothing Then                   'No Default Currency, check supported currencies 
            For Each cur As GACD.Currency In Contractor.SupportedCurrencies
                If CheckCurrency(Contractor.Id, Cat, cur) = True Then currency = cur : Exit For
            Next
        Else                                                                                     'Check Default Currency
            ' A declared default currency is taken as it is, without checking the catalogue
            ' prices.
            currency = Contractor.DefaultCurrency
        End If
        If currency Is Nothing Then
            GGlobal.GDTAI.Error.InitWithString(GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.ErrNoCurrency), GBasic.GDeclaration.EErrorLevel.ELError, Me.GetType.Name, Reflection.MethodBase.GetCurrentMethod.Name) : _
            GGlobal.Trace.Print(GBasicCS.TraceLevel.TraceError, "Currency check failed") : _
            RaiseErrorEvent() : Return False
        End If
        Dim cu As New GData.GCurrency
        ' An empty external reference on the main currency means no catalogue currency has been
        ' bound yet. The first successful import binds it, and every later contractor must then
        ' use the same ISO code.
        If String.IsNullOrEmpty(GGlobal.MyGdata.GD.MainCurrency.ExternalRef.Value) Then
            Dim CodeIso As New GBasic.GBString(currency.CurrencyCode.ToString)
            ' An existing local currency with the same ISO code is reused and refreshed. Otherwise
            ' a new one is created for the company.
            If GGlobal.MyGdata.GD.FindCurrencyByCodeIso(CodeIso, cu) = False Then
                ' The new local code is generated before anything is written, so a failed
                ' generation returns with no currency record added.
                cu = New GData.GCurrency : If GData.GCodeGenerator.GetNextCurrencyCode(GGlobal.GDTAI.Company, cu.Code.Value) = False Then
                    GGlobal.Trace.Print(GBasicCS.TraceLevel.TraceError, GGlobal.GDTAI.Error.message.Message) : RaiseErrorEvent() : Return False
                End If : cu.CompanyCode.Value = GGlobal.GDTAI.Company.Code.Value
                TransfertCurrency(currency, cu) : cu.AddNew(False)
            Else : TransfertCurrency(currency, cu)
            End If
            ' The configuration already points at this code before the external reference is saved
            ' on the next lines. A failure there returns False without undoing this change.
            GGlobal.MyGdata.GD.MainCurrency = cu : GGlobal.MyGdata.GD.GDConfig.MainCurrency_Code.Value = cu.Code.Value : GGlobal.MyGdata.GD.GDConfig.Update(False)
            ' Writing this non-empty reference is what sends later calls into the ISO comparison
            ' branch below instead of binding again. Its value joins the contractor id and the ISO
            ' code through FormatId.
            GGlobal.MyGdata.GD.MainCurrency.ExternalRef.Value = GBasic.GGBasic.FormatId(New GBasic.GBString(Contractor.Id), GGlobal.MyGdata.GD.MainCurrency.CodeIso)
            If GGlobal.MyGdata.GD.MainCurrency.Update(False) = False Then
                GGlobal.Trace.Print(GBasicCS.TraceLevel.TraceError, GGlobal.MyGdata.GD.Error.message.Message) : RaiseErrorEvent() : Return False
            End If
            DefaultCurrency = CodeIso.Value
        ElseIf currency.CurrencyCode.ToString = GGlobal.MyGdata.GD.MainCurrency.CodeIso.Value Then
            ' With the same ISO code, the stored main currency is refreshed from the contractor's
            ' data and saved.
            TransfertCurrency(currency, GGlobal.MyGdata.GD.MainCurrency)
            If GGlobal.MyGdata.GD.MainCurrency.Update(False) = False Then
                GGlobal.Trace.Print(GBasicCS.TraceLevel.TraceError, GGlobal.MyGdata.GD.Error.message.Message) : RaiseErrorEvent() : Return False
            End If
            DefaultCurrency = currency.CurrencyCode.ToString
        Else
            GGlobal.GDTAI.Error.InitWithString("Contractor currency " & currency.CurrencyCode.ToString & " don't match previously imported " & GGlobal.MyGdata.GD.MainCurrency.CodeIso.Value, GBasic.GDeclaration.EErrorLevel.ELError, Me.GetType.Name, Reflection.MethodBase.GetCurrentMethod.Name) : _
            GGlobal.Trace.Print(GBasicCS.TraceLevel.TraceError, "Contractor currency " & currency.CurrencyCode.ToString & " don't match previously imported " & GGlobal.MyGdata.GD.MainCurrency.CodeIso.Value) : _
            RaiseErrorEvent() : Return False
        End If

        Return True
    End Function
    '¦-------------------------------------------------------------<CheckCurrency>----
    ''' <summary>
    ''' Checks that at least one PriceMap exists for product and ony for currency identify in parameters
    ''' </summary>
    ''' <param name="ContractorId">The Id of the Contractor</param>
    ''' <param name="Catalogue">The Catalogue</param>
    ''' <param name="curr">The Currency to be checked</param>
    ''' <returns>Boolean</returns>
    ''' <remarks>This function is sometimes called before the catalog is imported</remarks>
    '¦------------------------------------------------------------</CheckCurrency>----
    Private Function CheckCurrency(ByVal ContractorId As String, ByVal Catalogue As GACD.Catalog, ByVal curr As GACD.Currency) As Boolean
        ' Every statement continued after Then belongs to this single-line If. A missing catalogue
        ' or product list therefore reports an error and returns False.
        If Catalogue Is Nothing OrElse Catalogue.Products Is Nothing Then _
            GGlobal.GDTAI.Error.InitWithString(GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.ErrEmptyCatalog), GBasic.GDeclaration.EErrorLevel.ELError, Me.GetType.Name, Reflection.MethodBase.GetCurrentMethod.Name) : _
            GGlobal.Trace.Print(GBasicCS.TraceLevel.TraceError, GGlobal.GDTAI.Error.message.Message) : _
            RaiseErrorEvent() : Return False
        'Loop thru product
        For Each prod As GACD.Product In Catalogue.Products
            'check there is some PriceMap
            If prod.PriceMaps IsNot Nothing Then
                ' A product passes when any item of any price list reached through its price maps
                ' is in the checked currency. One product with price maps but no such item fails
                ' the whole check, while a product with no or empty PriceMaps passes.
                Dim CurrencyUsed As Boolean = False
                For Each pm As GACD.PriceMap In prod.PriceMaps
                    If pm.PriceListId IsNot Nothing Then
                        For Each id As String In pm.PriceListId
                            ' Each id is a separate service call, repeated for a list shared by
                            ' several products. A list that cannot be read counts as holding no
                            ' price in the currency.
                            Dim priceList As GACD.PriceList = GetPriceList(id)
                            'check there is some PriceListItems
                            If priceList IsNot Nothing AndAlso priceList.PriceListItems IsNot Nothing Then
                                For Each item As GACD.PriceListItem In priceList.PriceListItems
                                    If item.UnitPrice.CurrencyCode = curr.CurrencyCode Then CurrencyUsed = True
                                Next
                            End If
                        Next
                    End If
                Next
                'There are PriceMaps with prices are not in the currency we want
                If CurrencyUsed = False AndAlso prod.PriceMaps.Length > 0 Then Return False
            End If
        Next
        'Success
        Return True
    End Function
    '¦---------------------------------------------------------------<GetMessage>----
    ''' <summary>
    ''' Reads and format text for labels
    ''' </summary>
    ''' <param name="Code">Number of the line</param>
    ''' <param name="Language">Language of the text</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    '¦--------------------------------------------------------------</GetMessage>----
    Private Function GetMessage(ByVal Code As GImporter_Text, ByVal Language As GData.GDeclaration.EListLanguage) As String
        Dim langString As String = GGlobal.MyGdata.GD.GetLanguageString(Language)
        ' An empty result means the language has no language string. Callers skip that language.
        If langString = "" Then Return "" _
        Else Return GGlobal.MMessage.FindMessageWithLanguage(EGDTAImportDomain.EGimporter, CInt(Code), langString)
    End Function
    '¦---------------------------------------------------------------<LabelTicket>----
    ''' <summary>
    ''' Transfert labels from LocalizedText of DTA to label of Ticket (Gdata)
    ''' </summary>
    ''' <param name="dtaProduct">the product/ticket we want to label</param>
    ''' <param name="dtaConsumer">An optional customer</param>
    ''' <remarks>if a consumer is given, its text is added after the product text</remarks>
    '¦--------------------------------------------------------------</LabelTicket>----
    Private Sub LabelTicket(ByVal Ticket As GData.GTicket, ByVal dtaProduct As GACD.LocalizedText())
        LabelTicket(Ticket, dtaProduct, Nothing)
    End Sub
    Private Sub LabelTicket(ByVal Ticket As GData.GTicket, ByVal dtaProduct As GACD.LocalizedText(), ByVal dtaConsumer As GACD.LocalizedText())
        Dim lbl As String
        If dtaProduct IsNot Nothing Then
            For Each lt As GACD.LocalizedText In dtaProduct
                If String.IsNullOrEmpty(lt.Text) = False Then
                    Dim lg As GData.GDeclaration.EListLanguage = Nothing
                    If GGlobal.TryGetG7Lang(lt.LanguageCode, lg) = True Then
                        lbl = lt.Text
                        If dtaConsumer IsNot Nothing Then
                            ' The consumer text in the same language follows after a space, e.g.
                            ' "Day pass" and "Child" give "Day pass Child".
                            lbl = lbl & " " & GGlobal.GetText(dtaConsumer, lt.LanguageCode)
                        End If
                        ' The new label is added only when the old label in that language was
                        ' removed. Empty texts and languages that TryGetG7Lang cannot map are
                        ' skipped, so their existing labels stay.
                        If Ticket.DeleteLocalizedLabel(lg, False) = True Then Ticket.AddNewLocalizedLabel(New GData.GLabelView(lbl, lg), False)
                    End If
                End If
            Next
        End If

    End Sub
    '¦--------------------------------------------------------------<LabelCustomer>----
    ''' <summary>
    ''' Transfert labels from LocalizedText of Contractor/Consumer to CustomerType of a Corporation/Family of root's world
    ''' </summary>
    ''' <param name="Consumer"></param>
    ''' <param name="dtaConsumer"></param>
    ''' <remarks></remarks>
    '¦-------------------------------------------------------------</LabelCustomer>----
    Private Sub LabelCustomer(ByVal Consumer As GData.GCustomerType, ByVal dtaConsumer As GACD.LocalizedText())
        If dtaConsumer IsNot Nothing Then
            For Each lt As GACD.LocalizedText In dtaConsumer
                If String.IsNullOrEmpty(lt.Text) = False Then
                    Dim lg As GData.GDeclaration.EListLanguage = Nothing
                    If GGlobal.TryGetG7Lang(lt.LanguageCode, lg) = True Then
                        If Consumer.DeleteLocalizedLabel(lg, False) = True Then Consumer.AddNewLocalizedLabel(New GData.GLabelView(lt.Text, lg), False)
                    End If
                End If
            Next
        End If
    End Sub
    Private Sub LabelCustomer(ByVal Consumer As GData.GCustomerType)
        ' All labels are replaced by the LblNone text in every language that has one. If the
        ' removal fails, nothing is added and the old labels stay.
        If Consumer.DeleteLocalizedLabels(False) Then
            For Each lng As GData.GDeclaration.EListLanguage In [Enum].GetValues(GetType(GData.GDeclaration.EListLanguage))
                Dim lbl As String = GetMessage(GImporter_Text.LblNone, lng)
                If lbl = "" Then Continue For
                Consumer.AddNewLocalizedLabel(New GData.GLabelView(lbl, lng), False)
            Next
        End If
    End Sub
    '¦------------------------------------------------------------<LabelProductType>----
    ''' <summary>
    ''' Labels a PRODUCT TYPE using the Name of the AttributeType in the Catalog
    ''' </summary>
    ''' <param name="productType">product type to label</param>
    ''' <param name="loct1">localised text of the attribute name</param>
    ''' <remarks>MultiLangue not yet checked for MoreInfo with InputType different from Input</remarks>
    '¦---------------------------------------------------------</LabelProductType>----
    Private Sub LabelProductType(ByVal productType As GData.GProductType, ByVal loct1 As GACD.LocalizedText())
        If loct1 IsNot Nothing Then
            For Each lt As GACD.LocalizedText In loct1
                If String.IsNullOrEmpty(lt.Text) = False Then
                    Dim lg As GData.GDeclaration.EListLanguage = Nothing
                    If GGlobal.TryGetG7Lang(lt.LanguageCode, lg) = True Then
                        If productType.DeleteLocalizedLabel(lg, False) = True Then productType.AddNewLocalizedLabel(New GData.GLabelView(lt.Text, lg), False)
                    End If
                End If
            Next
        End If
    End Sub
    Private Sub LabelProductType(ByVal productType As GData.GProductType, ByVal loct1 As GACD.LocalizedText(), ByVal Loct2 As GACD.LocalizedText())
        If loct1 IsNot Nothing Then
            For Each lt As GACD.LocalizedText In loct1
                If String.IsNullOrEmpty(lt.Text) = False Then
                    Dim lg As GData.GDeclaration.EListLanguage = Nothing
                    If GGlobal.TryGetG7Lang(lt.LanguageCode, lg) = True Then
                        Dim lbl As String = String.Empty
                        ' The second text, in the same language, comes first with a dash, e.g.
                        ' "Zone 1" and "Adult" give "Zone 1-Adult".
                        If Loct2 IsNot Nothing Then lbl = GGlobal.GetText(Loct2, lt.LanguageCode) & "-"
                        lbl = lbl & lt.Text
                        If productType.DeleteLocalizedLabel(lg, False) = True Then productType.AddNewLocalizedLabel(New GData.GLabelView(lbl, lg), False)
                    End If
                End If
            Next
        End If
    End Sub
    Private Sub LabelProductType(ByVal productType As GData.GProductType)
        ' Same rule as for customer types, using the LblProductType text.
        If productType.DeleteLocalizedLabels(False) Then
            For Each lng As GData.GDeclaration.EListLanguage In [Enum].GetValues(GetType(GData.GDeclaration.EListLanguage))
                Dim lbl As String = GetMessage(GImporter_Text.LblProductType, lng)
                If lbl = "" Then Continue For
                productType.AddNewLocalizedLabel(New GData.GLabelView(lbl, lng), False)

            Next
        End If
    End Sub
    '¦-------------------------------------------------------<LabelPriceCategory>----
    ''' <summary>
    ''' Generates label of a Price Category from defined PriceCategoryName in the Contractor file or PriceGroupName in the Catalog file 
    ''' </summary>
    ''' <param name="priceCategory">price category of root's world to label</param>
    ''' <param name="dtaPrice">localized price category name</param>
    ''' <param name="dtaContractor">localized contractor name</param>
    ''' <remarks></remarks>
    '¦------------------------------------------------------</LabelPriceCategory>----
    Private Sub LabelPriceCategory(ByVal priceCategory As GData.GPriceGroup, ByVal dtaPrice As GACD.LocalizedText(), ByVal dtaContractor As GACD.LocalizedText())
        ' WithPriceCategories picks the source of names: the catalogue's price category names when
        ' set, otherwise the contractor's own names.
        If WithPriceCategories = True Then LabelPriceCategory(priceCategory, dtaPrice) _
        Else LabelPriceCategory(priceCategory, dtaContractor)
    End Sub
    Private Sub LabelPriceCategory(ByVal priceCategory As GData.GPriceGroup, ByVal locn As GACD.LocalizedText())
        If locn IsNot Nothing Then
            For Each lt As GACD.LocalizedText In locn
                If String.IsNullOrEmpty(lt.Text) Then Continue For
                Dim lg As GData.GDeclaration.EListLanguage = Nothing
                If GGlobal.TryGetG7Lang(lt.LanguageCode, lg) Then
                    If priceCategory.DeleteLocalizedLabel(lg, False) Then priceCategory.AddNewLocalizedLabel(New GData.GLabelView(lt.Text, lg), False)
                End If
            Next
        End If
    End Sub
    '¦------------------------------------------------------------<LabelValidity>----
    ''' <summary>
    ''' Labels a VALIDITY using the Name ValidityName in the Catalog file or ValidityPeriodName in the Contractor file
    ''' </summary>
    ''' <param name="Validity">Validity of G7 to label</param>
    ''' <param name="dtaValidity">localized validity name</param>
    ''' <remarks>MultiLangue not yet checked for MoreInfo with InputType different from Input</remarks>
    '¦----------------------------------------------------------</LabelValidity>----
    Private Sub LabelValidity(ByVal Validity As GData.GValidity, ByVal dtaValidity As GACD.LocalizedText())
        If dtaValidity IsNot Nothing Then
            For Each lt As GACD.LocalizedText In dtaValidity
                If String.IsNullOrEmpty(lt.Text) = False Then
                    Dim lg As GData.GDeclaration.EListLanguage = Nothing
                    If GGlobal.TryGetG7Lang(lt.LanguageCode, lg) = True Then
                        If Validity.DeleteLocalizedLabel(lg, False) = True Then Validity.AddNewLocalizedLabel(New GData.GLabelView(lt.Text, lg), False)
                    End If
                End If
            Next
        End If
    End Sub
    Private Sub LabelValidity(ByVal Validity As GData.GValidity)
        ' Same rule as for customer types, using the LblNone text.
        If Validity.DeleteLocalizedLabels(False) Then
            For Each lng As GData.GDeclaration.EListLanguage In [Enum].GetValues(GetType(GData.GDeclaration.EListLanguage))
                Dim lbl As String = GetMessage(GImporter_Text.LblNone, lng)
                If lbl = "" Then Continue For
                Validity.AddNewLocalizedLabel(New GData.GLabelView(lbl, lng), False)
            Next
        End If
    End Sub
    '¦--------------------------------------------------------------<GetPriceList>----
    ''' <summary>
    ''' Function to read a Price List in the DTA 
    ''' </summary>
    ''' <param name="Id">PriceListId from DTA</param>
    ''' <returns>a DTA PriceList</returns>
    ''' <remarks>Returns Nothing in case of failure</remarks>
    '¦--------------------------------------------------------------</GetPriceList>----
    Private Function GetPriceList(ByVal Id As String) As GACD.PriceList
        Dim request As New GACD.GetPriceListRequest, response As GACD.GetPriceListResponse
        request.PriceListId = Id
        ' Any exception from the service is traced and kept in GDTAI.Error, and a failed call and
        ' an unknown id both come back as Nothing.
        Try
            response = GGlobal.InvServ.GetPriceList(request)
            If response IsNot Nothing Then Return response.PriceList
        Catch ex As Exception
            GGlobal.GDTAI.Error.InitWithString(ex.Message, GBasic.GDeclaration.EErrorLevel.ELError, Me.GetType.Name, Reflection.MethodBase.GetCurrentMethod.Name) : GGlobal.Trace.Print(GBasicCS.TraceLevel.TraceError, ex.ToString)
        End Try
        Return Nothing
    End Function
    '¦---------------------------------------------------------------<GetGdataGroup>----
    ''' <summary>
    ''' Gets the G7 Group according to the ContractorId and the GroupId
    ''' </summary>
    ''' <param name="ContractorId">The Contractor Id</param>
    ''' <param name="GroupId">The Group if (a ProductCategoryId depending of the file content)</param>
    ''' <returns>The GData.GGroup found</returns>
    ''' <remarks>Display an error message in case of failure </remarks>
    '¦--------------------------------------------------------------</GetGdataGroup>----
    Private Function GetGdataGroup(ByVal ContractorId As String, ByVal GroupId As String) As GData.GGroup
        ' References are scoped by contractor: FormatId joins the contractor id and the group id.
        Dim foundGroup As GBasic.GGenericCollection(Of GData.GGroup) = GData.GGroup.FindByExternalRef(New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContractorId), New GBasic.GBString(GroupId))))
        ' Nothing means the lookup failed and GD.Error holds the reason. An empty result reports
        ' the missing group id. With several matches the first one is returned, the collection
        ' being indexed from 1.
        If foundGroup Is Nothing Then
            GGlobal.Trace.Print(GBasicCS.TraceLevel.TraceError, GGlobal.MyGdata.GD.Error.message.Message) : RaiseErrorEvent() : Return Nothing
        ElseIf foundGroup.Count = 0 Then
            GGlobal.GDTAI.Error.InitWithString(GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.ErrNotFountPriceGroup), GBasic.GDeclaration.EErrorLevel.ELError, Me.GetType.Name, Reflection.MethodBase.GetCurrentMethod.Name, GroupId) : _
            GGlobal.Trace.Print(GBasicCS.TraceLevel.TraceError, GGlobal.GDTAI.Error.message.Message) : RaiseErrorEvent() : Return Nothing
        Else : Return foundGroup.Item(1)
        End If

    End Function
    '¦-------------------------------------------------------------------<GetCatalog>----
    ''' <summary>
    ''' Connects to the web service of Contractor signup to get the Catalog from its Id
    ''' </summary>
    ''' <param name="CatalogId">The Id of the Catalog (same than Id of the Contractor)</param>
    ''' <returns>DTA catalog if operation is successful</returns>
    ''' <remarks>Raises a MessageEvent when failed and places the error message in Error (GDTAI.Error)</remarks>
    '¦------------------------------------------------------------------</GetCatalog>----
    Private Function GetCatalog(ByVal CatalogId As String) As GACD.Catalog
        Dim request As New GACD.GetCatalogRequest
        Dim response As New GACD.GetCatalogResponse
        ' The Specified flag must be True or the XML serializer leaves IncludeSpecialUseCase out
        ' of the request, and the service never receives the False value.
        request.CatalogId = CatalogId : request.IncludeSpecialUseCase = False : request.IncludeSpecialUseCaseSpecified = True
        Try : response = GGlobal.InvServ.GetCatalog(request)
        Catch ex As Exception
            ' Failure here is reported through MessageEvent with the full exception text, not
            ' through RaiseErrorEvent.
            GGlobal.GDTAI.Error.InitWithString(ex.Message, GBasic.GDeclaration.EErrorLevel.ELError, Me.GetType.Name, Reflection.MethodBase.GetCurrentMethod.Name) : GGlobal.Trace.Print(GBasicCS.TraceLevel.TraceError, ex.ToString) : RaiseEvent MessageEvent(ex.ToString) : Return Nothing
        End Try
        Return response.Catalog
    End Function
    '¦--------------------------------------------------------<GetAttributeType>----
    ''' <summary>
    ''' function to read an AttributeType in the DTA catalog from its Id 
    ''' </summary>
    ''' <param name="Catalog">The Catalog to search in</param>
    ''' <param name="AttTypeId">The Id of the AttributeType</param>
    ''' <returns>a DTAtype Attribute object</returns>
    ''' <remarks></remarks>
    '¦-------------------------------------------------------</GetAttributeType>----
    Private Function GetAttributeType(ByVal Catalog As GACD.Catalog, ByVal AttTypeId As String) As GACD.AttributeType
        If Catalog.AttributeTypes IsNot Nothing Then
            Dim cont As GACD.AttributeType
            For Each cont In Catalog.AttributeTypes
                ' The first attribute type with that id is returned. Catalog must not be Nothing.
                If AttTypeId = cont.Id Then Return cont
            Next
        End If
        Return Nothing
    End Function
    '¦------------------------------------------------------<GetMoreInfoFromAttributeKey>----
    ''' <summary>
    ''' Finds thru products the MoreInfo associated to the AttributeKey
    ''' </summary>
    ''' <param name="Cat">The DTA catalog to search into</param>
    ''' <param name="AttributeKey">The AttributeKey searched</param>
    ''' <returns>the MoreInfo (if found)</returns>
    ''' <remarks>if we don't find the element, we return nothing</remarks>
    '¦-----------------------------------------------------</GetMoreInfoFromAttributeKey>----
    Private Function GetMoreInfoFromAttributeKey(ByVal ContCat As ContractorCatalogue, ByVal Cat As GACD.Catalog, ByVal AttributeKey As String) As GData.GMoreInfo
        Dim externalRef As New GBasic.GBString
        Dim MIs As New GBasic.GGenericCollection(Of GData.GMoreInfo)
        If Cat.Products IsNot Nothing AndAlso Cat.Products.Length > 0 Then
            For Each prod In Cat.Products
                If prod.Attributes IsNot Nothing AndAlso prod.Attributes.Length > 0 Then
                    For Each map As GACD.AttributeMapItem In prod.Attributes
                        If map Is Nothing OrElse map.Value.Attribute.IsVariable = False Then Continue For
                        If map Is Nothing OrElse String.IsNullOrEmpty(map.Value.Attribute.Key) = True Then Continue For
                        ' A matching key whose reference resolves to zero or several MoreInfo
                        ' records does not end the search. The first one resolving to exactly one
                        ' record wins, and a failed lookup stops the search with an error. Only
                        ' variable attributes are considered.
                        If map.Value.Attribute.Key = AttributeKey Then
                            ' The reference joins the catalogue id, the attribute type id and the
                            ' key, so the same key under another attribute type gives another
                            ' record.
                            externalRef = GACDTA.GAccessControlDTA.CreateExternalRefForMoreInfo(ContCat.CatalogId, map.Value.Attribute.AttributeTypeId, map.Value.Attribute.Key)
                            MIs = GData.GMoreInfo.FindByExternalRef(externalRef)
                            If MIs Is Nothing Then
                                GGlobal.Trace.Print(GBasicCS.TraceLevel.TraceError, GGlobal.MyGdata.GD.Error.message.Message) : RaiseErrorEvent() : Return Nothing
                            ElseIf MIs.Count = 1 Then
                                Return MIs(1)
                            End If
                        End If
                    Next
                End If
            Next
        End If
        Return Nothing
    End Function
    '¦-----------------------------------------------------<GetPrintMask>----
    ''' <summary>
    ''' Returns the printMask corresponding to the Id in paramaters
    ''' </summary>
    ''' <param name="Catalog">The catalog to search</param>
    ''' <param name="PrintMaskId">the Id of the printMask</param>
    ''' <returns>DTAType PrintMask</returns>
    ''' <remarks></remarks>
    '¦----------------------------------------------------</GetPrintMask>----
    Private Function GetPrintMask(ByVal Catalog As GACD.Catalog, ByVal PrintMaskId As String) As GACD.PrintMask
        If Catalog.PrintMasks IsNot Nothing Then
            Dim cont As GACD.PrintMask
            For Each cont In Catalog.PrintMasks
                ' The first print mask with that id is returned. Catalog must not be Nothing.
                If cont.Id = PrintMaskId Then Return cont
            Next
        End If
        Return Nothing
    End Function
    '¦------------------------------------------------------------------<GetTax>----
    ''' <summary>
    ''' Gets the G7 Tax according to the CatalogID and the TaxId
    ''' </summary>
    ''' <param name="ContCat">the Contractorcatalog of the main imported catalog</param>
    ''' <param name="TaxId">the Id of the Tax we want (corresponding to an external Ref)</param>
    ''' <param name="Tax">out variable: the G7 tax found</param>
    ''' <returns>success value (found or not)</returns>
    ''' <remarks>only one tax can be found, if more ( >1) the answer is a failure.
    ''' error message displayed in case of failure </remarks>
    '¦--------------------------------------------------------------</GetTax>----
    Private Function GetTax(ByVal ContCat As ContractorCatalogue, ByVal TaxId As String, ByRef Tax As GData.GTax) As Boolean
        ' Exactly one tax must match. Zero or several return False with no message and Tax keeps
        ' its previous value. Only a failed lookup traces an error.
        Dim foundTax As GBasic.GGenericCollection(Of GData.GTax) = GData.GTax.FindByExternalRef(New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(TaxId))))
        If foundTax Is Nothing Then
            GGlobal.Trace.Print(GBasicCS.TraceLevel.TraceError, GGlobal.MyGdata.GD.Error.message.Message) : RaiseErrorEvent() : Return False
        ElseIf foundTax.Count = 1 Then
            Tax = foundTax.Item(1) : Return True
        End If
        Return False
    End Function
    '¦---------------------------------------------------<GetMainProductGroup>----
    ''' <summary>
    ''' Looking for the root group for products without group 
    ''' </summary>
    ''' <param name="ContCat">The contractor catalog maintaining the link between DTA and the G world</param>
    ''' <param name="group">The root group found</param>
    ''' <returns>Boolean : true if the item was found</returns>
    ''' <remarks></remarks>
    '¦--------------------------------------------------</GetMainProductGroup>----
    Private Function GetMainProductGroup(ByVal ContCat As ContractorCatalogue, ByRef group As GData.GGroup) As Boolean
        ' The main group is found by the MAINPROD id under the catalogue and holds products with
        ' no group of their own. Exactly one match is required.
        Dim foundGroup As GBasic.GGenericCollection(Of GData.GGroup) = GData.GGroup.FindByExternalRef(New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(MAINPROD))))
        If foundGroup Is Nothing Then
            GGlobal.Trace.Print(GBasicCS.TraceLevel.TraceError, GGlobal.MyGdata.GD.Error.message.Message) : RaiseErrorEvent() : Return False
        ElseIf foundGroup.Count = 1 Then
            group = foundGroup.Item(1) : Return True
        End If
        Return False
    End Function
    '¦---------------------------------------------------<GetLinkedProduct>----
    ''' <summary>
    ''' Looking for a Linked product in the G7 database previously created
    ''' </summary>
    ''' <param name="ap">the dta linked product to achieve</param>
    ''' <param name="ConsumerExternalRef">the external reference of the consumer linked to the product</param>
    ''' <returns>Ticket : if found the linked product previously created</returns>
    ''' <remarks></remarks>
    '¦--------------------------------------------------</GetLinkedProduct>----
    Private Function GetLinkedProduct(ByVal ContCat As ContractorCatalogue, ByVal ap As GACD.AdditionalProductItem, ByVal ConsumerExternalRef As String) As GData.GTicket
        Dim grpeProd As New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(ap.ProductId)))
        Dim grpeConsumer As New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(ConsumerExternalRef)))
        ' One product can be imported as several tickets, one per customer type, all sharing the
        ' same product reference.
        Dim foundProduct As GBasic.GGenericCollection(Of GData.GTicket) = GData.GTicket.FindByExternalRef(grpeProd)
        If foundProduct Is Nothing Then Return Nothing
        If foundProduct.Count = 1 Then Return foundProduct.Item(1)
        ' Among several tickets, the one whose customer type carries the consumer's reference
        ' wins. Tickets whose customer type cannot be found are skipped, and no match returns
        ' Nothing.
        If foundProduct.Count > 1 Then
            Dim tmpCat As New GData.GCustomerType
            For Each tick As GData.GTicket In foundProduct
                If tmpCat.Find(tick.CustomerType_CompanyCode, tick.CustomerType_Code) = True Then
                    If tmpCat.ExternalRef.Value = grpeConsumer.Value Then Return tick
                End If
            Next
        End If
        Return Nothing
    End Function
    '¦-------------------------------------------------------------------<GetProduct>----
    ''' <summary>
    ''' Gets a DTA product from its ProductId in the catalog
    ''' </summary>
    ''' <param name="cat">the catalog to search</param>
    ''' <param name="prodId">the product Id </param>
    ''' <returns>the DTA product</returns>
    ''' <remarks></remarks>
    '¦------------------------------------------------------------------</GetProduct>----
    Private Function GetProduct(ByVal cat As GACD.Catalog, ByVal prodId As String) As GACD.Product
        If cat Is Nothing Then Return Nothing
        ' An empty id returns Nothing without searching.
        If String.IsNullOrEmpty(prodId) Then Return Nothing
        For Each prod As GACD.Product In cat.Products
            If prod.Id = prodId Then Return prod
        Next
        Return Nothing
    End Function
    '¦-------------------------------------------------------< GetG7PriceGroup >----
    ''' <summary>
    ''' Gets a G7 pricegroup after its ProductId in the catalog
    ''' </summary>
    ''' <param name="ContCat">the catalog imported</param>
    ''' <param name="priceCategoryId">the priceCategory Id </param>
    ''' <returns>the pricegroup G7 object</returns>
    ''' <remarks></remarks>
    '¦--------------------------------------------------------< GetG7PriceGroup >----
    Private Function GetG7PriceGroup(ByVal ContCat As ContractorCatalogue, ByVal priceCategoryId As String) As GData.GPriceGroup
        ' Products without a price category share the artificial DEFPRICAT group of the catalogue.
        If String.IsNullOrEmpty(priceCategoryId) Then priceCategoryId = DEFPRICAT
        Dim find As New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(priceCategoryId)))
        Dim found As GBasic.GGenericCollection(Of GData.GPriceGroup) = GData.GPriceGroup.FindByExternalRef(find)
        If found Is Nothing Then Return Nothing
        ' Zero or several matches both set a warning in GD.Error and return Nothing. Nothing from
        ' the lookup itself means the search failed.
        Select Case found.Count
            Case 1 : Return found.Item(1)
            Case Else : GGlobal.MyGdata.GD.Error.InitWithString(String.Format("PriceGroup not found for external ref {0} in catalog {1}", find.Value, ContCat.CatalogName), GBasic.GDeclaration.EErrorLevel.ELWarning, "GImporter", "GetG7PriceGroup", find.Value)
                Return Nothing
        End Select
    End Function
    '¦-------------------------------------------------------< GetG7ParamTicket >----
    ''' <summary>
    ''' gets the G7 parameter product for a paricular consumer Category 
    ''' </summary>
    ''' <param name="ContCat">The DTA catalog maintianing the link</param>
    ''' <param name="productId">The product Id</param>
    ''' <param name="consumerCategoryId">The consumer category Id</param>
    ''' <returns>a G7 paramter ticket </returns>
    ''' <remarks></remarks>
    '¦--------------------------------------------------------< GetG7ParamTicket >----
    Private Function GetG7ParamTicket(ByVal ContCat As ContractorCatalogue, ByVal productId As String, ByVal consumerCategoryId As String, Optional ByVal priceGroupCode As String = Nothing) As GData.GParamTicket
        If String.IsNullOrEmpty(priceGroupCode) Then priceGroupCode = GGlobal.MyGdata.GD.ReservedPriceGroup.Value
        'limit the search to the right importation
        Dim find As GBasic.GGenericCollection(Of GData.GParamTicket) = GData.GParamTicket.FindByExternalRef(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(productId)), priceGroupCode)
        If find Is Nothing Then Return Nothing
        Select Case find.Count
            Case 0 : Return Nothing
            Case 1 : Return find.Item(1)
            ' Several parameter tickets share a product reference when the product exists for
            ' several consumer categories. The consumer category id matters only here, matched
            ' through the ticket's customer type. Tickets or customer types that fail to load are
            ' traced and skipped.
            Case Else
                Dim conCatstr As String = GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(consumerCategoryId))
                For Each prodpar As GData.GParamTicket In find
                    Dim prod As GData.GTicket = GData.GDataProxy.GetTicket(New GBasic.GTicketCodeUsage(prodpar.Ticket_CompanyCode.Value, prodpar.Ticket_Code.Value, prodpar.Ticket_MinUnit))
                    If prod Is Nothing Then
                        GGlobal.Trace.Print(GBasicCS.TraceLevel.TraceError, GGlobal.MyGdata.GD.Error.message.Message) : Continue For
                    End If
                    Dim ConCat As GData.GCustomerType = GData.GDataProxy.GetCustomerType(prod.CustomerType_CompanyCode, prod.CustomerType_Code)
                    If ConCat Is Nothing Then
                        GGlobal.Trace.Print(GBasicCS.TraceLevel.TraceError, GGlobal.MyGdata.GD.Error.message.Message) : Continue For
                    End If
                    If ConCat.ExternalRef.Value = conCatstr Then Return prodpar
                Next
        End Select
        Return Nothing
    End Function
    '¦-------------------------------------------------------< GetG7Product >----
    ''' <summary>
    ''' Gets a G7 product from a catalog, a consumer category Id and a priceGroupCode
    ''' </summary>
    ''' <param name="ContCat">the contractor catalog maintaining the link</param>
    ''' <param name="prod">the df product</param>
    ''' <param name="consumerCategoryId">the consumer category Id</param>
    ''' <param name="priceGroupCode">the price group code corresponding to the consumer category</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    '¦--------------------------------------------------------< GetG7Product >----
    Private Function GetG7Product(ByVal ContCat As ContractorCatalogue, ByVal prod As GACD.Product, ByVal consumerCategoryId As String, Optional ByVal priceGroupCode As String = Nothing) As GData.GTicket
        ' The product Id is the only part taken from the catalogue product. Both overloads end in
        ' GetProductFromCatalog with the same key parts.
        Return GetG7Product(ContCat.CatalogId, prod.Id, consumerCategoryId, priceGroupCode)
    End Function
    Private Function GetG7Product(ByVal CatalogId As String, ByVal productId As String, ByVal consumerCategoryId As String, Optional ByVal priceGroupCode As String = Nothing) As GData.GTicket
        Return GACDTA.GDataProxy.GetProductFromCatalog(CatalogId, productId, consumerCategoryId, priceGroupCode)
    End Function
    '¦----------------------------------------------------------<GetProductCategory>----
    ''' <summary>
    ''' Gets a product category after its Id 
    ''' </summary>
    ''' <param name="Cat">The catalog to look in</param>
    ''' <param name="Id">The id of the searched product category</param>
    ''' <returns>the matching categor (if found)</returns>
    ''' <remarks></remarks>
    '¦---------------------------------------------------------</GetProductCategory>----
    Private Function GetProductCategory(ByVal Cat As GACD.Catalog, ByVal Id As String) As GACD.Category
        If Cat Is Nothing Then Return Nothing
        ' An empty id returns Nothing without searching.
        If String.IsNullOrEmpty(Id) Then Return Nothing
        For Each cont As GACD.Category In Cat.ProductCategories
            If cont.Id = Id Then Return cont
        Next
        Return Nothing
    End Function

End Class
