Namespace SalesService

    ''' <summary>
    ''' An order as the contractor's sales service takes it (data contract): its items, their
    ''' prices and the attributes that go with it.
    ''' </summary>
    Public Class Order
        ''' <summary>
        ''' Date is a keyword, hence the brackets. The element name is still Date.
        ''' </summary>
        Public Property [Date] As Date
        Public Property OrderItems As OrderItem()
        Public Property TotalPrice As Price
        Public Property Attributes As Attribute()
    End Class

    ''' <summary>
    ''' The XmlInclude list lets an OrderItem slot, including the nested arrays, hold a
    ''' PackageOrderItem or TicketOrderItem.
    ''' </summary>
    <XmlInclude(GetType(PackageOrderItem)), XmlInclude(GetType(TicketOrderItem))>
    Public Class OrderItem
        Public Property ProductId As String
        Public Property ConsumerCategoryId As String
        Public Property PriceCategoryId As String
        ''' <summary>
        ''' Quantity is unsigned, so a negative quantity cannot be represented.
        ''' </summary>
        Public Property Quantity As ULong
        Public Property UnitPrice As Price
        Public Property LinePrice As Price
        Public Property Discount As Decimal
        ''' <summary>
        ''' Discount is written only while DiscountSpecified is True, so an absent discount stays
        ''' apart from 0.
        ''' </summary>
        <XmlIgnore> Public Property DiscountSpecified As Boolean
        ''' <summary>
        ''' SalesServiceClient.PriceOf prices these nested items recursively and returns them as
        ''' AdditionalProductPrices.
        ''' </summary>
        Public Property OrderItems As OrderItem()
    End Class

    Public Class PackageOrderItem
        Inherits OrderItem
        ''' <summary>
        ''' PriceOf prices package sub-items separately from OrderItems, into PackageItemPrices.
        ''' </summary>
        Public Property PackageOrderSubItems As OrderItem()
    End Class

    Public Class TicketOrderItem
        Inherits OrderItem
        Public Property TicketItems As TicketItem()
        Public Property IsDepotTicket As Boolean
        Public Property ValidFrom As Date
        ''' <summary>
        ''' ValidFrom and PermissionType below are written only while their Specified flags are
        ''' True.
        ''' </summary>
        <XmlIgnore> Public Property ValidFromSpecified As Boolean
        Public Property PermissionType As PermissionTypeEnum
        <XmlIgnore> Public Property PermissionTypeSpecified As Boolean
    End Class

    ''' <summary>
    ''' One ticket of a ticket item: the permission it carries and the media it is written on.
    ''' </summary>
    Public Class TicketItem
        Public Property Identifications As Identification()
        Public Property IsBookingWithoutIdentification As Boolean
        Public Property PermissionId As String
        Public Property PermissionSerialNumber As String
    End Class

    Public Class Identification
        Public Property DataCarrierId As String
        Public Property SerialNumber As String
    End Class

    ''' <summary>
    ''' A price, gross and net, with its taxes.
    ''' </summary>
    Public Class Price
        Public Property AmountGross As Decimal
        ''' <summary>
        ''' PriceOf sets both amount flags to True. Without them the amounts would be left out of
        ''' the serialized price.
        ''' </summary>
        <XmlIgnore> Public Property AmountGrossSpecified As Boolean
        Public Property AmountNet As Decimal
        <XmlIgnore> Public Property AmountNetSpecified As Boolean
        Public Property CurrencyCode As CurrencyCodeEnum
        Public Property NetPrice As Boolean
        ''' <summary>
        ''' PriceOf fills TaxDetails with an empty array, so it prices with no tax breakdown.
        ''' </summary>
        Public Property TaxDetails As TaxDetail()
    End Class

    Public Class TaxDetail
        Public Property Name As String
        Public Property SortOrder As Integer
        Public Property TaxShortName As String
        Public Property TaxValue As Decimal
        ''' <summary>
        ''' TaxValue has a Specified flag, but TaxAmount does not, so TaxAmount is always written.
        ''' </summary>
        <XmlIgnore> Public Property TaxValueSpecified As Boolean
        Public Property TaxAmount As Decimal
    End Class

    Public Class Money
        Public Property Amount As Decimal
        Public Property CurrencyCode As CurrencyCodeEnum
    End Class

    Public Class PaymentItem
        Public Property Amount As Money
        Public Property RoundingDifference As Money
        Public Property BankcardIssuerId As String
        Public Property PaymentTypeId As String
        Public Property BookingDateTime As Date
        ''' <summary>
        ''' BookingDateTime is written only while this flag is True.
        ''' </summary>
        <XmlIgnore> Public Property BookingDateTimeSpecified As Boolean
    End Class

    Public Class Attribute
        Public Property Key As String
        Public Property AttributeTypeId As String
        Public Property IsVariable As Boolean
        Public Property Value As AttributeValue
    End Class

    ''' <summary>
    ''' AttributeValue has no members of its own. The XmlInclude lets a StringAttributeValue stand
    ''' in its place.
    ''' </summary>
    <XmlInclude(GetType(StringAttributeValue))>
    Public Class AttributeValue
    End Class

    Public Class StringAttributeValue
        Inherits AttributeValue
        Public Property Value As String

        ''' <summary>
        ''' XmlSerializer needs a public parameterless constructor to create the object when
        ''' reading.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal value As String)
            Me.Value = value
        End Sub
    End Class

    ''' <summary>
    ''' The price of an order item as the service works it out, with the prices of its
    ''' additional products and package items.
    ''' </summary>
    Public Class CalculatedOrderItemPrice
        Public Property OrderItemPrice As OrderItemPrice
        ''' <summary>
        ''' AdditionalProductPrices and PackageItemPrices are Nothing when the priced item had no
        ''' nested items or package sub-items. PriceOf assigns them only then.
        ''' </summary>
        Public Property AdditionalProductPrices As CalculatedOrderItemPrice()
        Public Property PackageItemPrices As CalculatedOrderItemPrice()
    End Class

    Public Class OrderItemPrice
        Public Property BestPrice As Price
    End Class

    Public Class CalculateOrderItemPriceRequest
        Public Property OrderDate As Date
        Public Property OrderItem As OrderItem
        ''' <summary>
        ''' PriceOf does not read this CurrencyCode. The currency of the result is the one the
        ''' server returns.
        ''' </summary>
        Public Property CurrencyCode As CurrencyCodeEnum
    End Class

    Public Class CalculateOrderItemPriceResponse
        Public Property CalculatedPrice As CalculatedOrderItemPrice
    End Class

    Public Class CreateOrderRequest
        Public Property Order As Order
    End Class

    Public Class CreateOrderResponse
        Public Property OrderId As String
        ''' <summary>
        ''' SalesServiceClient fills ConfirmationNumber through the ByRef argument of the server's
        ''' CreateOrder.
        ''' </summary>
        Public Property ConfirmationNumber As String
    End Class

    Public Class CreateOrderWithPaymentsRequest
        Public Property Order As Order
        Public Property PaymentItems As PaymentItem()
    End Class

    Public Class CreateOrderWithPaymentsResponse
        Public Property OrderId As String
        Public Property ConfirmationNumber As String
    End Class

    Public Enum CurrencyCodeEnum
        ''' <summary>
        ''' PriceOf maps the server's currency text to these names with Enum.Parse, which is
        ''' case-sensitive. A text that is not exactly one of these names throws ArgumentException.
        ''' </summary>
        CHF
        EUR
        GBP
        USD
    End Enum

    Public Enum PermissionTypeEnum
        ''' <summary>
        ''' Undefined is the only member. Whether it is sent at all depends on
        ''' PermissionTypeSpecified.
        ''' </summary>
        Undefined
    End Enum

    ''' <summary>
    ''' Whether a medium may carry a product: valid, or why not.
    ''' </summary>
    Public Enum IdentificationValidationEnum
        Valid
        InvalidCardIssuer
        InvalidCardNumber
        InvalidUnsupportedCardType
        InvalidPeriod
        InvalidTicket
        InvalidReservedForOtherPool
    End Enum

End Namespace
