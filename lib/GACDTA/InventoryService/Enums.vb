Namespace InventoryService

    ''' <summary>
    ''' XmlSerializer writes and reads each member by its name, so renaming one breaks the exchange
    ''' with the service; the numeric values run from 0 in declaration order, so en_US is 3.
    ''' </summary>
    Public Enum LanguageCodeEnum
        ''' <summary>
        ''' As the first member with value 0, _default is what an unset LanguageCode holds.
        ''' </summary>
        _default
        de_DE
        en_GB
        en_US
        es_ES
        fr_FR
        it_IT
    End Enum

    ''' <summary>
    ''' CHF is 0, so a Money or Currency whose code was never set reads as CHF.
    ''' </summary>
    Public Enum CurrencyCodeEnum
        CHF
        EUR
        GBP
        USD
    End Enum

    ''' <summary>
    ''' HalfUp is 0 and so is the value of an unset RoundingRule.
    ''' </summary>
    Public Enum RoundingRuleEnum
        HalfUp
        Up
        Bucker
        UpSignificand
        UpMagnitude
    End Enum

    ''' <summary>
    ''' The unit of Validity.ValidityValue; Hours is 0, so an unset unit reads as hours.
    ''' </summary>
    Public Enum ValueUnitEnum
        Hours
        Days
        Weeks
        Months
        Years
        NoTimeLimit
        ValueUnit_p1
    End Enum

    ''' <summary>
    ''' The kind of a TicketMedia; BarCode is 0.
    ''' </summary>
    Public Enum TicketMediaTypeEnum
        BarCode
        Keycard
        Swatch
    End Enum

    Public Enum ProductNatureEnum
        Standard
        PrepaidCard
    End Enum

    Public Enum NoOptionalMandatoryEnum
        No
        ''' <summary>
        ''' Optional is bracketed because it is a Visual Basic keyword; the member's name, and so
        ''' its serialized text, is still Optional.
        ''' </summary>
        [Optional]
        Yes
    End Enum

    Public Enum AdditionalProductUsageEnum
        Mandatory
        [Optional]
        Recommended
        Automatic
    End Enum

    ''' <summary>
    ''' Unknown is 0, the value of a usage that was never set.
    ''' </summary>
    Public Enum PrintMaskUsageEnum
        Unknown
        Printed
        Receipt
        Ticket
        TicketSupplement
        Replace
        ReplaceByAdditionalItem
    End Enum

    ''' <summary>
    ''' Starts at MONDAY = 0, whereas System.DayOfWeek starts at Sunday = 0, so converting between
    ''' the two needs a mapping, not a cast.
    ''' </summary>
    Public Enum DayOfWeekEnum
        MONDAY
        TUESDAY
        WEDNESDAY
        THURSDAY
        FRIDAY
        SATURDAY
        SUNDAY
    End Enum

    Public Enum FontStyleEnum
        Bold
        Italic
        Underline
    End Enum

    ''' <summary>
    ''' Used for both Alignment and LineAlignment of a text item; Near, Center and Far have the
    ''' values 0, 1 and 2, as in System.Drawing.StringAlignment.
    ''' </summary>
    Public Enum StringAlignmentEnum
        NearAlignment
        CenterAlignment
        FarAlignment
    End Enum

    ''' <summary>
    ''' NotPromo is 0 and so also the default; a TextPrintItem's Condition counts only when
    ''' ConditionSpecified is set.
    ''' </summary>
    Public Enum TextPrintItemConditionEnum
        NotPromo
        SpecialOffer
        ForcePrintOne
    End Enum

    ''' <summary>
    ''' Image is the only member, so every BitmapPrintItemPlaceHolder holds Image.
    ''' </summary>
    Public Enum BitmapPlaceHolderEnum
        Image
    End Enum

    Public Enum InfoCodeEnum
        TakeAwayDescription
    End Enum

    ''' <summary>
    ''' What a text placeholder of a print mask stands for; filled at sale time.
    ''' </summary>
    Public Enum TextPlaceHolderEnum
        ''' <summary>
        ''' None is 0, the value of an unset PlaceHolder.
        ''' </summary>
        None
        AgencyName
        ArticleCategoryCode
        ArticleCategoryLabel
        ArticleLabel
        Barcode
        CashierCode
        CashierLabel
        ContractNbr
        CreditAmount
        CurrencySymbol
        CurrencyThreeLetterIsoCode
        CurrentDate
        CurrentDateTime
        ''' <summary>
        ''' The eight address lines are separate members with consecutive values, so
        ''' CustomerAddressLine1 + 7 is CustomerAddressLine8.
        ''' </summary>
        CustomerAddressLine1
        CustomerAddressLine2
        CustomerAddressLine3
        CustomerAddressLine4
        CustomerAddressLine5
        CustomerAddressLine6
        CustomerAddressLine7
        CustomerAddressLine8
        CustomerFirstName
        CustomerName
        CustomerTitle
        DateOfIssue
        DealerName
        DebitAmount
        DepositBoxId
        DepositBoxIdKeycard
        DepositBoxNo
        DepositBoxNoKeycard
        DepositBoxPosition
        Description
        EmailAddress
        EndOfPeriodOfValidity
        EndOfValidity
        EntitlementLabel
        Id
        ItemCategoryCode
        ItemCategoryLabel
        ItemCode
        ItemLabel
        Logo
        MediumForDeduction
        NameLine1
        NameLine2
        NbTickets
        NotDefine
        OldPrice
        OldUnitPrice
        OptID
        PaymentType
        PeriodOfValidity
        Place
        Price1incVAT
        Price2incVAT
        Price3incVAT
        Price4incVAT
        Price5incVAT
        PriceCategoryCode
        PriceCategoryLabel
        PriceRange
        PrintAddressLine1
        PrintAddressLine2
        PrintAddressLine3
        PrintAddressLine4
        PrintCompanyName
        PrintZipCodeCity
        ProductCategoryCode
        ProductCategoryLabel
        ProductCode
        ProductLabel
        ProductName
        ProductPrice1
        ProductPrice2
        ProductPrice3
        ProductPrice4
        ProductPrice5
        ProductStockUnderGoal
        ProductTake
        RemainingTickets
        Residual
        SaleAddress
        SaleCategoryCode
        SaleCategoryLabel
        SaleChannel
        SaleChannelCode
        SpecificText
        SponsorCode
        SponsorLabel
        StartOfValidity
        StationKey
        SubEntitlementLabel
        SubEntitlementType
        SubsidiaryDealerCode
        SubsidiaryDealerLabel
        SupportComment
        SupportVersionCode
        TakePrice
        TaxCategory1
        TaxCategoryCode
        TaxCategoryLabel
        Text
        TicketPrice
        Title
        UnitPrice
        VenueCode
        VenueLabel
        VoucherNbr
        WebAddress
    End Enum

End Namespace
