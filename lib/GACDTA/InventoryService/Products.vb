Namespace InventoryService

    ''' <summary>
    ''' A product of a catalogue. Ticket and package products are merchandize products too.
    ''' </summary>
    <XmlInclude(GetType(MerchandizeProduct)), XmlInclude(GetType(TicketProduct)), XmlInclude(GetType(PackageProduct))>
    Public Class Product
        ''' <summary>
        ''' The XmlInclude list on this class lets an element typed as Product carry a
        ''' MerchandizeProduct, TicketProduct or PackageProduct, marked with xsi:type, and be read
        ''' back as that subtype.
        ''' </summary>
        Public Property Id As String
        Public Property Name As LocalizedText()
        Public Property Active As Boolean
        Public Property AutomaticReceipt As Boolean
        Public Property IsAdditionalProductOnly As Boolean
        Public Property Nature As ProductNatureEnum
        ''' <summary>
        ''' NatureSpecified follows the XmlSerializer convention for a public Boolean named after a
        ''' member plus "Specified". When it is False, Nature is left out on writing, and on reading
        ''' it is set True only when a Nature element was present. Without it, an absent Nature
        ''' could not be told from the enum's first value.
        ''' </summary>
        <XmlIgnore> Public Property NatureSpecified As Boolean
        Public Property ProductCategoryId As String
        Public Property SortOrder As Integer
        ''' <summary>
        ''' SortOrder is written and read only with this flag set, so an absent SortOrder stays
        ''' distinguishable from 0.
        ''' </summary>
        <XmlIgnore> Public Property SortOrderSpecified As Boolean
        ''' <summary>
        ''' Each id is written as its own &lt;Id&gt; element inside ConsumerCategoryIds. The same
        ''' holds for PriceCategoryIds.
        ''' </summary>
        <XmlArrayItem("Id")> Public Property ConsumerCategoryIds As String()
        <XmlArrayItem("Id")> Public Property PriceCategoryIds As String()
        Public Property PriceMaps As PriceMap()
        ''' <summary>
        ''' Attributes are a list of key and value pairs rather than a dictionary, because
        ''' XmlSerializer cannot write a dictionary.
        ''' </summary>
        Public Property Attributes As AttributeMapItem()
    End Class

    Public Class MerchandizeProduct
        Inherits Product
        Public Property IssueValidityPeriodId As String
        Public Property AdditionalProductItems As AdditionalProductItemMapItem()
    End Class

    Public Class TicketProduct
        Inherits MerchandizeProduct
        Public Property ValidityCategoryId As String
        Public Property DefaultTicketMediaId As String
        Public Property Coding As Boolean
        Public Property ContactRequired As Boolean
        Public Property PhotoRequired As NoOptionalMandatoryEnum
        Public Property DepotPossible As Boolean
        Public Property PredatingPossible As Boolean
        Public Property PrintMaskMap As PrintMaskMapItem()
    End Class

    Public Class PackageProduct
        Inherits MerchandizeProduct
        ''' <summary>
        ''' Each entry names a product and consumer category by id, with a quantity, rather than
        ''' embedding the product.
        ''' </summary>
        Public Property PackageItems As PackageItem()
    End Class

    Public Class PackageItem
        Public Property ProductId As String
        Public Property ConsumerCategoryId As String
        Public Property Quantity As Integer
    End Class

    ''' <summary>
    ''' The price lists of a product for one consumer category.
    ''' </summary>
    Public Class PriceMap
        Public Property ConsumerCategoryId As String
        ''' <summary>
        ''' Despite its singular name, PriceListId holds several price list ids, each written as an
        ''' &lt;Id&gt; element.
        ''' </summary>
        <XmlArrayItem("Id")> Public Property PriceListId As String()
    End Class

    ''' <summary>
    ''' The consumer and price category a map item applies to; empty means all.
    ''' </summary>
    <XmlInclude(GetType(PrintMaskMapKey))>
    Public Class ProductMapKey
        ''' <summary>
        ''' The XmlInclude on this class lets a key slot also hold a PrintMaskMapKey, which adds
        ''' PrintMaskUsage.
        ''' </summary>
        Public Property ConsumerCategoryId As String
        Public Property PriceCategoryId As String
    End Class

    Public Class PrintMaskMapKey
        Inherits ProductMapKey
        Public Property PrintMaskUsage As PrintMaskUsageEnum
    End Class

    Public Class AttributeMapItem
        Public Property Key As ProductMapKey
        Public Property Value As AttributeMapValue
    End Class

    Public Class AttributeMapValue
        Public Property Attribute As Attribute
    End Class

    Public Class PrintMaskMapItem
        ''' <summary>
        ''' The key is the derived PrintMaskMapKey, so a print mask can also differ by usage, not
        ''' only by consumer and price category.
        ''' </summary>
        Public Property Key As PrintMaskMapKey
        Public Property Value As PrintMaskMapValue
    End Class

    Public Class PrintMaskMapValue
        Public Property PrintMaskId As String
        Public Property TicketMediaId As String
    End Class

    Public Class AdditionalProductItemMapItem
        Public Property Key As ProductMapKey
        Public Property Value As AdditionalProductItemMapValue
    End Class

    Public Class AdditionalProductItemMapValue
        Public Property AdditionalProductItem As AdditionalProductItem
    End Class

    ''' <summary>
    ''' A product sold with another one (mandatory, optional, recommended or automatic).
    ''' </summary>
    Public Class AdditionalProductItem
        Public Property ProductId As String
        <XmlArrayItem("Id")> Public Property ConsumerCategoryIds As String()
        Public Property Quantity As Integer
        Public Property UsageType As AdditionalProductUsageEnum
        Public Property IssueOnSameTicket As Boolean
        ''' <summary>
        ''' An additional product can carry its own print mask map, separate from the one of the
        ''' TicketProduct it is sold with.
        ''' </summary>
        Public Property PrintMaskMap As PrintMaskMapItem()
    End Class

End Namespace
