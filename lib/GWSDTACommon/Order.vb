''' <summary>
''' One order a partner books, with the seller who sold it.
''' </summary>
Public Class OrderInformation
    Public Order As Order
    Public Seller As TicketSeller
End Class

Public Class TicketSeller
    Public TicketSellerID As String
    Public TicketSellerName As String
End Class

Public Class Order
    Public Id As String
    Public PaymentTransactionCode As String
    Public VoucherNumber As String
    Public ConfirmationNumber As String
    Public DeliveryMode As DeliveryModeEnum
    <XmlIgnore()> Public DeliveryModeSpecified As Boolean
    Public [Date] As Date
    Public Contact As Contact
    Public Attributes() As Attribute
    Public OrderItems() As OrderItem
End Class

''' <summary>
''' A product line of an order; OrderItems are its sub items (one level deep).
''' </summary>
<XmlInclude(GetType(TicketOrderItem)), XmlInclude(GetType(PackageOrderItem))> _
Public Class OrderItem
    Public Id As String
    Public ProductId As String
    Public ConsumerCategoryId As String
    Public PriceCategoryId As String
    Public Quantity As ULong
    Public UnitPrice As Price
    Public OrderType As OrderTypeCode
    Public Contact As Contact
    Public Attributes() As Attribute
    Public OrderItems() As OrderItem
End Class

''' <summary>
''' A ticket line: one TicketItem per ticket, as many as Quantity.
''' </summary>
Public Class TicketOrderItem
    Inherits OrderItem

    Public ValidFrom As Date
    <XmlIgnore()> Public ValidFromSpecified As Boolean
    Public IsDepotTicket As Boolean
    Public TicketItems() As TicketItem
End Class

Public Class PackageOrderItem
    Inherits OrderItem

    Public PackageOrderSubItems() As OrderItem
End Class

Public Class TicketItem
    Public Id As String
    Public PermissionSerialNumber As String
    Public IsBookingWithoutDatacarrier As Boolean
    Public Identifications() As Identification
    Public Contact As Contact
    Public Attributes() As Attribute
End Class

Public Class Price
    Public Amount As Decimal
    Public CurrencyCode As CurrencyCodeEnum
End Class
