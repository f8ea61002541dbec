Namespace InventoryService

    ''' <summary>
    ''' A contractor's catalogue as the inventory service sends it (data contract, serialized as
    ''' XML): its categories, time periods, media, print masks, attribute types and products.
    ''' </summary>
    Public Class Catalog
        ''' <summary>
        ''' Every collection is an array that stays Nothing when its element is absent from the XML,
        ''' so each must be checked before looping over it.
        ''' </summary>
        Public Property Id As String
        Public Property Version As Integer
        ''' <summary>
        ''' Categories come in separate arrays by kind, each element typed by its own Category
        ''' subclass.
        ''' </summary>
        Public Property PriceCategories As PriceCategory()
        Public Property ConsumerCategories As ConsumerCategory()
        Public Property ProductCategories As ProductCategory()
        Public Property ValidityCategories As ValidityCategory()
        Public Property TimePeriods As TimePeriod()
        Public Property TicketMedias As TicketMedia()
        Public Property PrintMasks As PrintMask()
        Public Property AttributeTypes As AttributeType()
        Public Property Products As Product()
    End Class

    ''' <summary>
    ''' One catalogue of a contractor, as listed by the inventory service.
    ''' </summary>
    Public Class CatalogInfo
        Public Property CatalogId As String
        Public Property ContractorId As String
        Public Property Name As String
        Public Property MasterCatalogId As String
    End Class

    Public Class Contractor
        Public Property Id As String
        Public Property Name As LocalizedText()
        Public Property DefaultLanguageCode As LanguageCodeEnum
        Public Property DefaultCurrency As Currency
        Public Property SupportedCurrencies As Currency()
        ''' <summary>
        ''' Season dates are optional: each one means something only when its Specified flag is
        ''' True, and otherwise reads as the default Date.
        ''' </summary>
        Public Property SeasonStartDate As Date
        <XmlIgnore> Public Property SeasonStartDateSpecified As Boolean
        Public Property SeasonEndDate As Date
        <XmlIgnore> Public Property SeasonEndDateSpecified As Boolean
    End Class

    Public Class Currency
        ''' <summary>
        ''' Only DigitsAfterDecimalPoint has a Specified flag; as value types without one, the code,
        ''' rounding precision and rounding rule are always written.
        ''' </summary>
        Public Property CurrencyCode As CurrencyCodeEnum
        Public Property DigitsAfterDecimalPoint As Integer
        <XmlIgnore> Public Property DigitsAfterDecimalPointSpecified As Boolean
        Public Property RoundingPrecision As Decimal
        Public Property RoundingRule As RoundingRuleEnum
    End Class

    ''' <summary>
    ''' Name properties hold arrays of these, so one name can be given in several languages.
    ''' </summary>
    Public Class LocalizedText
        Public Property LanguageCode As LanguageCodeEnum
        Public Property Text As String
    End Class

    ''' <summary>
    ''' Listing the subclasses lets an element typed Category carry any of them through xsi:type;
    ''' ConsumerCategory lists AgeCategory again so that its own arrays can hold age categories.
    ''' </summary>
    <XmlInclude(GetType(PriceCategory)), XmlInclude(GetType(ConsumerCategory)), XmlInclude(GetType(AgeCategory)),
     XmlInclude(GetType(ProductCategory)), XmlInclude(GetType(ValidityCategory))>
    Public Class Category
        ''' <summary>
        ''' Shared by every category kind; SortOrder counts only when SortOrderSpecified is set.
        ''' </summary>
        Public Property Id As String
        Public Property Name As LocalizedText()
        Public Property SortOrder As Integer
        <XmlIgnore> Public Property SortOrderSpecified As Boolean
    End Class

    Public Class PriceCategory
        Inherits Category
    End Class

    <XmlInclude(GetType(AgeCategory))>
    Public Class ConsumerCategory
        Inherits Category
    End Class

    ''' <summary>
    ''' A consumer category bounded by age, both ends included.
    ''' </summary>
    Public Class AgeCategory
        Inherits ConsumerCategory
        ''' <summary>
        ''' Neither bound has a Specified flag, so both are always written; with 6 and 15, a
        ''' six-year-old and a fifteen-year-old both fall inside.
        ''' </summary>
        Public Property MinAgeIncluded As Integer
        Public Property MaxAgeIncluded As Integer
    End Class

    Public Class ProductCategory
        Inherits Category
    End Class

    Public Class ValidityCategory
        Inherits Category
        Public Property MainValidity As Validity
    End Class

    ''' <summary>
    ''' How long a ticket is valid: ValidityValue times ValueUnit.
    ''' </summary>
    Public Class Validity
        ''' <summary>
        ''' Example: ValidityValue 3 with ValueUnit Days gives three days.
        ''' </summary>
        Public Property ValidityValue As Integer
        Public Property ValueUnit As ValueUnitEnum
        ''' <summary>
        ''' Optional: when VariableSpecified is False the element is left out, and Variable reads as
        ''' False.
        ''' </summary>
        Public Property Variable As Boolean
        <XmlIgnore> Public Property VariableSpecified As Boolean
    End Class

    Public Class TicketMedia
        Public Property Id As String
        Public Property Name As LocalizedText()
        Public Property TicketMediaType As TicketMediaTypeEnum
        Public Property Erasable As Boolean
    End Class

    ''' <summary>
    ''' Ties one ticket medium to one product in one consumer and price category; TicketMediaId is
    ''' the Id of a TicketMedia.
    ''' </summary>
    Public Class TicketMediaProductAssignment
        Public Property TicketMediaId As String
        Public Property ProductIdentifier As ProductIdentifier
    End Class

    ''' <summary>
    ''' The same product, consumer category and price category ids that, together with catalogue and
    ''' key, make up the keys of GTicketAttributes.
    ''' </summary>
    Public Class ProductIdentifier
        Public Property ProductId As String
        Public Property ConsumerCategoryId As String
        Public Property PriceCategoryId As String
    End Class

    Public Class PriceList
        Public Property Id As String
        Public Property PriceListItems As PriceListItem()
    End Class

    Public Class PriceListItem
        Public Property UnitPrice As Money
    End Class

    ''' <summary>
    ''' Amount is a Decimal, so a price such as 12.50 keeps its cents exactly; CurrencyCode is
    ''' written by its enum name, e.g. CHF.
    ''' </summary>
    Public Class Money
        Public Property Amount As Decimal
        Public Property CurrencyCode As CurrencyCodeEnum
    End Class

End Namespace
