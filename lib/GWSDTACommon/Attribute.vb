''' <summary>
''' A free key/value attached to an order, an order item or a ticket item.
''' </summary>
Public Class Attribute
    Public Key As String
    Public AttributeTypeId As String
    ''' <summary>
    ''' Value is typed as the base class, and the XML records which subclass it holds. That only
    ''' works for the subclasses listed on AttributeValue.
    ''' </summary>
    Public Value As AttributeValue
End Class

''' <summary>
''' XmlSerializer knows only the derived types named here. Any new AttributeValue subclass must be
''' added to this list before it can be written or read.
''' </summary>
<XmlInclude(GetType(StringAttributeValue)), XmlInclude(GetType(ImageAttributeValue)), XmlInclude(GetType(IntAttributeValue)), _
 XmlInclude(GetType(LongAttributeValue)), XmlInclude(GetType(UnsignedLongAttributeValue)), XmlInclude(GetType(DateAttributeValue)), _
 XmlInclude(GetType(DateTimeAttributeValue)), XmlInclude(GetType(BooleanAttributeValue)), XmlInclude(GetType(BinaryAttributeValue)), _
 XmlInclude(GetType(DecimalAttributeValue))> _
Public Class AttributeValue
End Class

Public Class StringAttributeValue
    Inherits AttributeValue
    Public Value As String
End Class

Public Class ImageAttributeValue
    Inherits AttributeValue
    Public Value As ImageData
End Class

Public Class IntAttributeValue
    Inherits AttributeValue
    Public Value As Integer
End Class

Public Class LongAttributeValue
    Inherits AttributeValue
    Public Value As Long
End Class

Public Class UnsignedLongAttributeValue
    Inherits AttributeValue
    Public Value As ULong
End Class

Public Class DateAttributeValue
    Inherits AttributeValue
    ''' <summary>
    ''' DataType "date" writes only the date part. DateTimeAttributeValue keeps the time as well.
    ''' </summary>
    <XmlElement(DataType:="date")> Public Value As Date
End Class

Public Class DateTimeAttributeValue
    Inherits AttributeValue
    Public Value As Date
End Class

Public Class BooleanAttributeValue
    Inherits AttributeValue
    Public Value As Boolean
End Class

Public Class BinaryAttributeValue
    Inherits AttributeValue
    ''' <summary>
    ''' XmlSerializer writes a byte array as base64 text.
    ''' </summary>
    Public Value() As Byte
    Public Mimetype As String
End Class

Public Class DecimalAttributeValue
    Inherits AttributeValue
    Public Value As Decimal
End Class
