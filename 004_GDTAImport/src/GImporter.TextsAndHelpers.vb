' Stateless lookup and translation helpers for the importer. The helpers find existing GData
' records by external reference, search a catalogue's category lists by id, and map DTA printer
' codes, date-format strings and text placeholders onto the local enums. They also wrap localized
' text and pull a product attribute's value for a consumer and price category. Apart from the
' parameters they take, they read only the global main currency and the global trace, and they
' keep no state between calls, so they can be called in any order. The four external-reference
' lookups share one rule: they give a record only when exactly one matches.
Imports GBasicCS
Imports GACDTA.InventoryService

Partial Public Class GImporter


#Region "Constants"

    ''' <summary>
    ''' Each member after the first gets the previous value plus one. Inserting a member in the
    ''' middle therefore renumbers every later member, while appending at the end keeps the existing
    ''' numbers.
    ''' </summary>
    Private Enum GImporter_Text
        LblCashDeskModel = 1
        LblGroupOfSellableProduct
        ErrBooleanAttribute
        ErrNotFountProductType
        ErrNotFountConsumer
        ErrNotFountValidity
        ErrNotFountPriceGroup
        ErrNoTimePeriod
        ErrEmptyCatalog
        ErrTooMuchProductType
        ErrTooMuchConsumer
        ErrNoCurrency
        ErrTooMuchCurrency
        LblPrintMask
        LblUnit
        LblCustomer
        LblProductType
        LblPriceCategory
        LblCurrency
        LblImportContractor
        LblUnvalidProduct
        LblCreateSaleProfile
        LblUpdateSaleProfile
        LblCreateProductGroup
        LblUpdateProductGroup
        LblCreateProduct
        LblUpdateProduct
        LblCreateAttributes
        LblCreateRefList
        LblUpdateRefList
        LblCreateMedium
        LblCreatePrintMask
        LblCreateValCat
        LblCreateValidity
        LblCreateConsumerCat
        LblCreateTax
        LblUpdateTax
        LblCreateProdCat
        LblCreateCalendar
        LblUpdateCalendar
        LblCreatePricePeriod
        LblCreatePriceCat
        LblUpdatePriceCat
        LblUpdateValidity
        LblUpdateConsumerCat
        LblUpdateProdCat
        LblCheckContractor
        LblNone
        LblVersionOK
        LblMediumForCancel
        ErrNoPrintMask
        LblControlledTicket
        LblPaperTicket
        LblMerchandize
        ErrTicketWitoutValidity
        ErrNotSupportedAttributeType
        ErrUnmanagedDataType
        LblSummary
        LblErrorSummary
        LblWarnSummary
        LblPackage

    End Enum

#End Region

#Region "Helper function"
    ''' <summary>
    ''' Gives the single GMoreInfo whose external reference matches. Zero matches and several
    ''' matches both give Nothing, so a caller cannot tell an ambiguous reference from a missing
    ''' one. The only item is read at index 1 because the collection is indexed from 1.
    ''' </summary>
    Private Function GetMoreInfo(ByVal ExternalRef As GBasic.GBString) As GData.GMoreInfo
        Dim lst As GBasic.GGenericCollection(Of GData.GMoreInfo) = GData.GMoreInfo.FindByExternalRef(ExternalRef)
        If lst Is Nothing Then Return Nothing
        If lst.Count = 1 Then
            Return lst(1)
        End If

        Return Nothing
    End Function
    ''' <summary>
    ''' Applies the same exactly-one rule as GetMoreInfo to GSupport records.
    ''' </summary>
    Private Function GetMedium(ByVal ExternalRef As GBasic.GBString) As GData.GSupport
        Dim lst As GBasic.GGenericCollection(Of GData.GSupport) = GData.GSupport.FindByExternalRef(ExternalRef)
        If lst Is Nothing Then Return Nothing
        If lst.Count = 1 Then
            Return lst(1)
        End If

        Return Nothing
    End Function
    ''' <summary>
    ''' Applies the same exactly-one rule as GetMoreInfo to GPeriodType records.
    ''' </summary>
    Private Function GetPeriodType(ByVal ExternalRef As GBasic.GBString) As GData.GPeriodType
        Dim lst As GBasic.GGenericCollection(Of GData.GPeriodType) = GData.GPeriodType.FindByExternalRef(ExternalRef)
        If lst Is Nothing Then Return Nothing
        If lst.Count = 1 Then
            Return lst(1)
        End If

        Return Nothing
    End Function
    ''' <summary>
    ''' Applies the same exactly-one rule as GetMoreInfo to GCalendar records.
    ''' </summary>
    Private Function GetCalendar(ByVal ExternalRef As GBasic.GBString) As GData.GCalendar
        Dim lst As GBasic.GGenericCollection(Of GData.GCalendar) = GData.GCalendar.FindByExternalRef(ExternalRef)
        If lst Is Nothing Then Return Nothing
        If lst.Count = 1 Then
            Return lst(1)
        End If

        Return Nothing
    End Function
    ''' <summary>
    ''' Searches the catalogue's consumer categories in order and returns the first whose Id equals
    ''' ConsumerId. A missing list or no match gives Nothing. Catalog itself must not be Nothing,
    ''' because its property is read before any check.
    ''' </summary>
    Private Function GetConsumer(ByVal Catalog As Catalog, ByVal ConsumerId As String) As Category
        If Catalog.ConsumerCategories IsNot Nothing Then
            Dim Consumer As Category
            For Each Consumer In Catalog.ConsumerCategories
                If Consumer.Id = ConsumerId Then
                    Return Consumer
                End If
            Next
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Searches the price categories in the same way as GetConsumer: the first match wins, and a
    ''' missing list or no match gives Nothing.
    ''' </summary>
    Private Function GetPriceCategory(ByVal Catalog As Catalog, ByVal PriceCategoryId As String) As Category
        If Catalog.PriceCategories IsNot Nothing Then
            Dim PriceCategory As Category
            For Each PriceCategory In Catalog.PriceCategories
                If PriceCategory.Id = PriceCategoryId Then
                    Return PriceCategory
                End If
            Next
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Searches the validity categories in the same way as GetConsumer and returns a
    ''' ValidityCategory rather than a Category.
    ''' </summary>
    Private Function GetValidity(ByVal Catalog As Catalog, ByVal ValidityId As String) As ValidityCategory
        If Catalog.ValidityCategories IsNot Nothing Then
            Dim Validity As ValidityCategory
            For Each Validity In Catalog.ValidityCategories
                If Validity.Id = ValidityId Then
                    Return Validity
                End If
            Next
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Matches exactly two printer codes, with case and spacing as written. Any other text, for
    ''' example "cox70", gives Undefined.
    ''' </summary>
    Private Function GetPrinterType(ByVal DTAPrinterType As String) As GDevice.GDeclaration.EPrinterType
        Select Case DTAPrinterType
            Case "COX70"
                Return GDevice.GDeclaration.EPrinterType.GIadaquaCOX70
            Case "CO460"
                Return GDevice.GDeclaration.EPrinterType.GIadaquaCO460
            Case Else
                Return GDevice.GDeclaration.EPrinterType.Undefined
        End Select
    End Function
    ''' <summary>
    ''' Maps a DTA date/time pattern onto a display format by exact text comparison, so the case and
    ''' separators must match the keys. Several spellings share one result. For example,
    ''' "dd.MM.yyyy" and "dd/MM/yyyy" both give LongDate.
    ''' </summary>
    Private Function GetDateFormat(ByVal DTAFormat As String) As GData.GDeclaration.EFieldDisplayFormat
        Select Case DTAFormat
            Case "ddd" ' day of week (text day)
                Return GData.GDeclaration.EFieldDisplayFormat.DayOfWeekText
            Case "dd MMM" ' (day month)
                Return GData.GDeclaration.EFieldDisplayFormat.DateText
            Case "MMM" ' month
                Return GData.GDeclaration.EFieldDisplayFormat.MonthText
            Case "MMM yyyy" ' month and yaer
                Return GData.GDeclaration.EFieldDisplayFormat.MonthDateText
            Case "ddd d MMM yyyy" ' week day+  day of month + month + year
                Return GData.GDeclaration.EFieldDisplayFormat.LongDateText
            Case "yyyy" ' year only
                Return GData.GDeclaration.EFieldDisplayFormat.YearDisplay
            Case "dd.MM.yyyy" ' full date (digit)
                Return GData.GDeclaration.EFieldDisplayFormat.LongDate
            Case "dd/MM/yyyy" ' full date (digit)
                Return GData.GDeclaration.EFieldDisplayFormat.LongDate
            Case "HH:mm:ss" ' full time (24 h)
                Return GData.GDeclaration.EFieldDisplayFormat.LongTime24H
            ' Both "hh:mm:ss" and "HH:mm:ss" give the 24-hour format. Only "hh:mm:ss AMPM" below
            ' gives the 12-hour one.
            Case "hh:mm:ss" ' full time (24 h)
                Return GData.GDeclaration.EFieldDisplayFormat.LongTime24H
            ' Four patterns give DateWithYear: the two "%Y" patterns and the two-digit-year
            ' patterns "dd/MM/yy" and "dd.MM.yy".
            Case "dd.MM.%Y" ' date  + year on clientSide Calendar
                Return GData.GDeclaration.EFieldDisplayFormat.DateWithYear
            Case "dd/MM/%Y" ' date  + year on clientSide Calendar
                Return GData.GDeclaration.EFieldDisplayFormat.DateWithYear
            Case "dd/MM/yy"
                Return GData.GDeclaration.EFieldDisplayFormat.DateWithYear
            Case "dd.MM.yy"
                Return GData.GDeclaration.EFieldDisplayFormat.DateWithYear
            Case "hh:mm:ss AMPM" ' full time (12 h)
                Return GData.GDeclaration.EFieldDisplayFormat.LongTime12H
            Case "HH:mm" ' hour and minutes
                Return GData.GDeclaration.EFieldDisplayFormat.Time24H
            ' "hh:mm" also gives the 24-hour short time, like "HH:mm".
            Case "hh:mm" ' hour and minutes
                Return GData.GDeclaration.EFieldDisplayFormat.Time24H
            Case "MMM yy" ' month and year on two digit
                Return GData.GDeclaration.EFieldDisplayFormat.MonthYearText
            Case "yy" ' year only on two digit
                Return GData.GDeclaration.EFieldDisplayFormat.YearText
            Case "dddd d MMM yyyy" ' week day+  day of month + month + year
                Return GData.GDeclaration.EFieldDisplayFormat.DateText2
            Case "dddd"     ' day of week (long text day)
                Return GData.GDeclaration.EFieldDisplayFormat.DayOfWeekLong
            Case "MMMM" '  month long
                Return GData.GDeclaration.EFieldDisplayFormat.MonthLong
            Case "dd MMM yy"
                Return GData.GDeclaration.EFieldDisplayFormat.DateMonthYear
            ' Three spellings give DateMonthYear. In "dd.MMM.20yy" the "20" is part of the key
            ' text, so it matches only that exact string.
            Case "dd.MMM.yy" ' full date 23.déc.07
                Return GData.GDeclaration.EFieldDisplayFormat.DateMonthYear
            Case "dd.MMM.20yy" ' full date 23.déc.2008
                Return GData.GDeclaration.EFieldDisplayFormat.DateMonthYear
            Case "yyyy-MM-dd"
                Return GData.GDeclaration.EFieldDisplayFormat.IsoDateLong
            ' Visual Basic strings have no backslash escapes, so the input must contain the two
            ' backslashes as literal characters for this case to match.
            Case "yyyy-MM-ddTHH\:mm\:ss"
                Return GData.GDeclaration.EFieldDisplayFormat.IsoDateTime
            Case Else
                ' calendar format 
                If DTAFormat.Contains("d") And DTAFormat.Contains("M") And DTAFormat.Contains("y") Then
                    Return GData.GDeclaration.EFieldDisplayFormat.LongDate
                Else
                    Return GData.GDeclaration.EFieldDisplayFormat.ToBeDefined
                End If
        End Select
    End Function
    ''' <summary>
    ''' Gives literal text only for the two currency placeholders, taken from the global main
    ''' currency. Every other placeholder gives an empty string. The symbol comes from CodeIso and
    ''' the three-letter code from CodeAlpha.
    ''' </summary>
    Private Function GetPlaceHolderValue(ByVal DtaPlaceHolder As TextPrintItemPlaceHolder) As String
        Select Case DtaPlaceHolder.PlaceHolder
            Case TextPlaceHolderEnum.CurrencySymbol

                ' Reads the main currency at call time, so the text follows whatever currency is
                ' loaded when the layout is imported.
                Return GGlobal.MyGdata.GD.MainCurrency.CodeIso.Value
            Case TextPlaceHolderEnum.CurrencyThreeLetterIsoCode
                Return GGlobal.MyGdata.GD.MainCurrency.CodeAlpha.Value
            Case Else
                Return ""
        End Select

    End Function

    ''' <summary>
    ''' Translates a DTA placeholder into the info code for a print field. There are three outcomes:
    ''' a real code; Undefined plus a warning trace for placeholders listed as not supported; and
    ''' None, with no trace, for anything not listed. Isdate comes back True only for the five
    ''' validity and issue date placeholders.
    ''' </summary>
    Private Function GetPlaceHolder(ByVal DtaPlaceHolder As TextPlaceHolderEnum, ByRef Isdate As Boolean) As GData.GDeclaration.EInfoCode
        ' Clears the flag first so that a value the caller passed in never survives a non-date
        ' placeholder.
        Isdate = False
        Select Case DtaPlaceHolder
            ' Article, product and item category placeholders collapse onto the same two codes.
            ' For example, ProductCategoryLabel and ItemCategoryLabel both give CatArtLabel.
            Case TextPlaceHolderEnum.ArticleCategoryCode
                Return GData.GDeclaration.EInfoCode.CatArtCode
            Case TextPlaceHolderEnum.ArticleCategoryLabel
                Return GData.GDeclaration.EInfoCode.CatArtLabel
            Case TextPlaceHolderEnum.ProductCategoryCode
                Return GData.GDeclaration.EInfoCode.CatArtCode
            Case TextPlaceHolderEnum.ProductCategoryLabel
                Return GData.GDeclaration.EInfoCode.CatArtLabel
            Case TextPlaceHolderEnum.ItemCategoryCode
                Return GData.GDeclaration.EInfoCode.CatArtCode
            Case TextPlaceHolderEnum.ItemCategoryLabel
                Return GData.GDeclaration.EInfoCode.CatArtLabel
            Case TextPlaceHolderEnum.ItemCode
                Return GData.GDeclaration.EInfoCode.ArticleCode
            Case TextPlaceHolderEnum.ItemLabel
                Return GData.GDeclaration.EInfoCode.ShortLabel
            ' ProductCode and ProductName both give GroupOfSellableProduct, while ProductLabel
            ' gives ShortLabel.
            Case TextPlaceHolderEnum.ProductCode
                Return GData.GDeclaration.EInfoCode.GroupOfSellableProduct
            Case TextPlaceHolderEnum.ProductLabel
                Return GData.GDeclaration.EInfoCode.ShortLabel
            Case TextPlaceHolderEnum.Barcode
                Return GData.GDeclaration.EInfoCode.Barcode
            Case TextPlaceHolderEnum.Title
                Return GData.GDeclaration.EInfoCode.Title
            Case TextPlaceHolderEnum.NameLine1
                Return GData.GDeclaration.EInfoCode.SubTitle
            Case TextPlaceHolderEnum.NameLine2
                Return GData.GDeclaration.EInfoCode.CompanyName
            ' EndOfValidity and EndOfPeriodOfValidity both give EndSaleDate with the date flag
            ' set.
            Case TextPlaceHolderEnum.EndOfValidity
                Isdate = True
                Return GData.GDeclaration.EInfoCode.EndSaleDate
            Case TextPlaceHolderEnum.Text
                Return GData.GDeclaration.EInfoCode.Text
            Case TextPlaceHolderEnum.PrintCompanyName
                Return GData.GDeclaration.EInfoCode.ReceiptCompany
            ' All four print address lines give ReceiptAddress, so the resulting code alone does
            ' not say which line it came from.
            Case TextPlaceHolderEnum.PrintAddressLine1
                Return GData.GDeclaration.EInfoCode.ReceiptAddress
            Case TextPlaceHolderEnum.PrintZipCodeCity
                Return GData.GDeclaration.EInfoCode.ReceiptZipCity
            Case TextPlaceHolderEnum.PrintAddressLine2
                Return GData.GDeclaration.EInfoCode.ReceiptAddress
            Case TextPlaceHolderEnum.PrintAddressLine3
                Return GData.GDeclaration.EInfoCode.ReceiptAddress
            Case TextPlaceHolderEnum.PrintAddressLine4
                Return GData.GDeclaration.EInfoCode.ReceiptAddress
            ' The email and web address fields are not an exception but a mixture of attributes
            ' Eamil= 10 chars of first name + 1st char of second name
            ' Web adress other exception need to be specified 
            Case TextPlaceHolderEnum.EmailAddress
                Return GData.GDeclaration.EInfoCode.Email
            Case TextPlaceHolderEnum.WebAddress
                Return GData.GDeclaration.EInfoCode.WebSite
            Case TextPlaceHolderEnum.DateOfIssue
                Isdate = True
                Return GData.GDeclaration.EInfoCode.SaleDate
            ' PeriodOfValidity gives the same code as DateOfIssue, SaleDate, and is also flagged
            ' as a date.
            Case TextPlaceHolderEnum.PeriodOfValidity
                Isdate = True
                Return GData.GDeclaration.EInfoCode.SaleDate
            Case TextPlaceHolderEnum.EndOfPeriodOfValidity
                Isdate = True
                Return GData.GDeclaration.EInfoCode.EndSaleDate ' changed from EndOfIssueTime
            Case TextPlaceHolderEnum.StartOfValidity
                Isdate = True
                Return GData.GDeclaration.EInfoCode.StartOfValidity
            ' The two currency placeholders give info codes here, while GetPlaceHolderValue turns
            ' the same two into literal text.
            Case TextPlaceHolderEnum.CurrencySymbol
                Return GData.GDeclaration.EInfoCode.CurrencySymbol
            Case TextPlaceHolderEnum.CurrencyThreeLetterIsoCode
                Return GData.GDeclaration.EInfoCode.CurrencyAlphaCode
            Case TextPlaceHolderEnum.ProductName
                Return GData.GDeclaration.EInfoCode.GroupOfSellableProduct
            ' The customer placeholders reuse codes that other placeholders also give.
            ' CustomerFirstName, CustomerAddressLine2 and NameLine1 all give SubTitle.
            ' CustomerName and CustomerAddressLine1 both give Name1.
            Case TextPlaceHolderEnum.CustomerName
                Return GData.GDeclaration.EInfoCode.Name1
            Case TextPlaceHolderEnum.CustomerTitle
                Return GData.GDeclaration.EInfoCode.Title
            Case TextPlaceHolderEnum.CustomerFirstName
                Return GData.GDeclaration.EInfoCode.SubTitle
            Case TextPlaceHolderEnum.CustomerAddressLine1
                Return GData.GDeclaration.EInfoCode.Name1
            Case TextPlaceHolderEnum.CustomerAddressLine2
                Return GData.GDeclaration.EInfoCode.SubTitle
            Case TextPlaceHolderEnum.CustomerAddressLine3
                Return GData.GDeclaration.EInfoCode.CopyAddress3
            Case TextPlaceHolderEnum.CustomerAddressLine4
                Return GData.GDeclaration.EInfoCode.CopyAddress4
            Case TextPlaceHolderEnum.CustomerAddressLine5
                Return GData.GDeclaration.EInfoCode.extraText5
            Case TextPlaceHolderEnum.CustomerAddressLine6
                Return GData.GDeclaration.EInfoCode.extraText6
            Case TextPlaceHolderEnum.CustomerAddressLine7
                Return GData.GDeclaration.EInfoCode.extraText7
            Case TextPlaceHolderEnum.CustomerAddressLine8
                Return GData.GDeclaration.EInfoCode.extraText8
            Case TextPlaceHolderEnum.PriceRange
                Return GData.GDeclaration.EInfoCode.PriceGroup
            Case TextPlaceHolderEnum.MediumForDeduction
                Return GData.GDeclaration.EInfoCode.MediumTicket
            ' All three tax placeholders give the single code Tax.
            Case TextPlaceHolderEnum.TaxCategoryCode
                Return GData.GDeclaration.EInfoCode.Tax
            Case TextPlaceHolderEnum.TaxCategoryLabel
                Return GData.GDeclaration.EInfoCode.Tax
            Case TextPlaceHolderEnum.TaxCategory1
                Return GData.GDeclaration.EInfoCode.Tax
            ' Returned amountsare Generics Value from catalogue otherwise null
            Case TextPlaceHolderEnum.ProductTake
                Return GData.GDeclaration.EInfoCode.ProductTake
            Case TextPlaceHolderEnum.OptID
                Return GData.GDeclaration.EInfoCode.Optid
            Case TextPlaceHolderEnum.Residual
                Return GData.GDeclaration.EInfoCode.Residual
            ' Returned amountsare Generics Value from catalogue otherwise null
            Case TextPlaceHolderEnum.ProductPrice1
                Return GData.GDeclaration.EInfoCode.Price1

            Case TextPlaceHolderEnum.ProductPrice2
                ' Returned amountsare Generics Value from catalogue otherwise null
                Return GData.GDeclaration.EInfoCode.Price2


            Case TextPlaceHolderEnum.ProductPrice3
                ' Returned amountsare Generics Value from catalogue otherwise null
                Return GData.GDeclaration.EInfoCode.Price3


            Case TextPlaceHolderEnum.ProductPrice4
                ' Returned amountsare Generics Value from catalogue otherwise null
                Return GData.GDeclaration.EInfoCode.Price4

            Case TextPlaceHolderEnum.ProductPrice5
                ' Returned amountsare Generics Value from catalogue otherwise null
                Return GData.GDeclaration.EInfoCode.Price5


            ' AgencyName maps to AgentName.
            Case TextPlaceHolderEnum.AgencyName
                Return GData.GDeclaration.EInfoCode.AgentName
            Case TextPlaceHolderEnum.ArticleLabel
                Return GData.GDeclaration.EInfoCode.ShortLabel ' changed from ArticleCode
            ' CreditAmount maps to MediumDeduction and DebitAmount maps to PreSoldAmount.
            Case TextPlaceHolderEnum.CreditAmount
                Return GData.GDeclaration.EInfoCode.MediumDeduction
            Case TextPlaceHolderEnum.Place
                Return GData.GDeclaration.EInfoCode.VenuePlace
            Case TextPlaceHolderEnum.DebitAmount
                Return GData.GDeclaration.EInfoCode.PreSoldAmount
            ' Each "incVAT" placeholder gives the same code as the matching ProductPrice
            ' placeholder. TakePrice also gives Price1.
            Case TextPlaceHolderEnum.Price1incVAT
                Return GData.GDeclaration.EInfoCode.Price1
            Case TextPlaceHolderEnum.Price2incVAT
                Return GData.GDeclaration.EInfoCode.Price2
            Case TextPlaceHolderEnum.Price3incVAT
                Return GData.GDeclaration.EInfoCode.Price3
            Case TextPlaceHolderEnum.Price4incVAT
                Return GData.GDeclaration.EInfoCode.Price4
            Case TextPlaceHolderEnum.Price5incVAT
                Return GData.GDeclaration.EInfoCode.Price5
            ' TicketPrice and MediumForDeduction both give MediumTicket.
            Case TextPlaceHolderEnum.TicketPrice
                Return GData.GDeclaration.EInfoCode.MediumTicket
            Case TextPlaceHolderEnum.VenueCode
                Return GData.GDeclaration.EInfoCode.VenueCode
            ' VenueLabel gives Description, while VenueCode has its own code.
            Case TextPlaceHolderEnum.VenueLabel
                Return GData.GDeclaration.EInfoCode.Description
            Case TextPlaceHolderEnum.TakePrice
                Return GData.GDeclaration.EInfoCode.Price1
            Case TextPlaceHolderEnum.EntitlementLabel
                Return GData.GDeclaration.EInfoCode.ContainLabel1

            ' not inserted in the version 3
            Case TextPlaceHolderEnum.OldPrice, TextPlaceHolderEnum.OldUnitPrice, TextPlaceHolderEnum.UnitPrice 'Should be used in normalPrice
                ' This placeholder is recognised but has no print field. It writes a warning trace
                ' on every call and returns Undefined, which a caller can tell apart from the None
                ' given for unlisted placeholders.
                GGlobal.Trace.Print(GBasicCS.TraceLevel.C_Warning, "PlaceHolder: " & DtaPlaceHolder.ToString & " not inserted in printing layout")
                Return GData.GDeclaration.EInfoCode.Undefined
            Case TextPlaceHolderEnum.NbTickets, TextPlaceHolderEnum.RemainingTickets
                GGlobal.Trace.Print(GBasicCS.TraceLevel.C_Warning, "PlaceHolder: " & DtaPlaceHolder.ToString & " not inserted in printing layout")
                Return GData.GDeclaration.EInfoCode.Undefined
            ' Every placeholder grouped in the cases from here to VoucherNbr is handled the same
            ' way: a warning trace, then Undefined.
            Case TextPlaceHolderEnum.ContractNbr, TextPlaceHolderEnum.DealerName, TextPlaceHolderEnum.PriceCategoryCode, _
                TextPlaceHolderEnum.PriceCategoryLabel, TextPlaceHolderEnum.SaleAddress, TextPlaceHolderEnum.SaleChannel
                GGlobal.Trace.Print(GBasicCS.TraceLevel.C_Warning, "PlaceHolder: " & DtaPlaceHolder.ToString & " not inserted in printing layout")
                Return GData.GDeclaration.EInfoCode.Undefined
            Case TextPlaceHolderEnum.SaleCategoryCode, TextPlaceHolderEnum.SaleCategoryLabel, TextPlaceHolderEnum.SaleChannelCode
                GGlobal.Trace.Print(GBasicCS.TraceLevel.C_Warning, "PlaceHolder: " & DtaPlaceHolder.ToString & " not inserted in printing layout")
                Return GData.GDeclaration.EInfoCode.Undefined
            Case TextPlaceHolderEnum.SpecificText, TextPlaceHolderEnum.SubEntitlementLabel, TextPlaceHolderEnum.SubEntitlementType
                GGlobal.Trace.Print(GBasicCS.TraceLevel.C_Warning, "PlaceHolder: " & DtaPlaceHolder.ToString & " not inserted in printing layout")
                Return GData.GDeclaration.EInfoCode.Undefined
            Case TextPlaceHolderEnum.SponsorCode, TextPlaceHolderEnum.SubsidiaryDealerCode, TextPlaceHolderEnum.SubsidiaryDealerLabel
                GGlobal.Trace.Print(GBasicCS.TraceLevel.C_Warning, "PlaceHolder: " & DtaPlaceHolder.ToString & " not inserted in printing layout")
                Return GData.GDeclaration.EInfoCode.Undefined
            Case TextPlaceHolderEnum.SponsorLabel, TextPlaceHolderEnum.StationKey, TextPlaceHolderEnum.SupportComment
                GGlobal.Trace.Print(GBasicCS.TraceLevel.C_Warning, "PlaceHolder: " & DtaPlaceHolder.ToString & " not inserted in printing layout")
                Return GData.GDeclaration.EInfoCode.Undefined
            Case TextPlaceHolderEnum.SupportVersionCode
                GGlobal.Trace.Print(GBasicCS.TraceLevel.C_Warning, "PlaceHolder: " & DtaPlaceHolder.ToString & " not inserted in printing layout")
                Return GData.GDeclaration.EInfoCode.Undefined
            Case (TextPlaceHolderEnum.VoucherNbr)
                GGlobal.Trace.Print(GBasicCS.TraceLevel.C_Warning, "PlaceHolder: " & DtaPlaceHolder.ToString & " not inserted in printing layout")
                Return GData.GDeclaration.EInfoCode.Undefined
            ' These last cases are supported and give real codes with no trace.
            Case (TextPlaceHolderEnum.PaymentType)
                Return GData.GDeclaration.EInfoCode.PaymentMode
            Case (TextPlaceHolderEnum.ProductStockUnderGoal)
                Return GData.GDeclaration.EInfoCode.ProductStockUnderGoal
            Case TextPlaceHolderEnum.CashierCode
                Return GData.GDeclaration.EInfoCode.CashierCode
            ' CashierLabel gives the same code as CashierCode.
            Case TextPlaceHolderEnum.CashierLabel
                Return GData.GDeclaration.EInfoCode.CashierCode
            ' Any placeholder not listed gives None, with no trace and with Isdate left False.
            Case Else
                Return GData.GDeclaration.EInfoCode.None
        End Select
    End Function

#End Region

#Region "Constants"
    ''' <summary>
    ''' Delegates the choice of language and text to GGlobal.GetText.
    ''' </summary>
    Private Function GetLocText(ByVal LocText As LocalizedText()) As String
        Return GGlobal.GetText(LocText)
    End Function
    ''' <summary>
    ''' Wraps the localized text with a leading space and parentheses, so "Adult" becomes "
    ''' (Adult)", ready to append to a label.
    ''' </summary>
    Private Function GetLocBracedText(ByVal LocText As LocalizedText()) As String
        Return " (" & GGlobal.GetText(LocText) & ")"
    End Function
    ''' <summary>
    ''' Wraps a plain string the same way. A Nothing value concatenates as empty and gives " ()".
    ''' </summary>
    Private Function GetBracedText(ByVal value As String) As String
        Return " (" & value & ")"
    End Function

#End Region

    ''' <summary>
    ''' Looks up a product's fixed string attribute by key for one consumer and price category. A
    ''' category id acts as a filter only when both the entry's id and the requested id are
    ''' non-empty. For example, an entry with consumer "C1" is skipped for a request of "C2" but
    ''' kept for a request with no consumer id. The first kept, non-variable string entry supplies
    ''' the result. On the two early returns VariableAttribute is left as the caller passed it.
    ''' </summary>
    Private Function getAttributeValue(ByVal Product As Product, ByVal Key As String, ByVal ConsumerId As String, ByVal PriceCatId As String, ByRef VariableAttribute As Boolean) As String
        If Product Is Nothing Then
            Return ""
        End If

        ' A product without attributes gives "" before the flag is reset.
        If Product.Attributes Is Nothing OrElse Product.Attributes.Length = 0 Then
            Return ""
        End If

        ' The flag is cleared here, so from this point it reports only on the entries scanned
        ' below.
        VariableAttribute = False

        For Each contractorAttribute In Product.Attributes
            ' Only entries whose attribute Key equals the requested Key are considered. Entries
            ' with other keys are passed over without changing the flag.
            If contractorAttribute.Value.Attribute.Key = Key Then
                ' found
                Dim found As Boolean = True

                ' consumer category check
                If Not String.IsNullOrEmpty(contractorAttribute.Key.ConsumerCategoryId) AndAlso Not String.IsNullOrEmpty(ConsumerId) AndAlso contractorAttribute.Key.ConsumerCategoryId <> ConsumerId Then
                    found = False
                End If

                ' price category check.
                If Not String.IsNullOrEmpty(contractorAttribute.Key.PriceCategoryId) AndAlso Not String.IsNullOrEmpty(PriceCatId) AndAlso contractorAttribute.Key.PriceCategoryId <> PriceCatId Then
                    found = False
                End If

                If found Then
                    ' get value.
                    If contractorAttribute.Value.Attribute.IsVariable = False And TypeOf contractorAttribute.Value.Attribute.Value Is StringAttributeValue Then
                        Return CType(contractorAttribute.Value.Attribute.Value, StringAttributeValue).Value
                    Else
                        VariableAttribute = True
                    End If
                End If
            End If
        Next

        ' Gives "" both when no entry matches and when only variable or non-string entries match.
        ' The flag is the only way for a caller to tell these apart.
        Return ""
    End Function
End Class
