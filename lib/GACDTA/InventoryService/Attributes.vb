Namespace InventoryService

    ''' <summary>
    ''' A named value attached to a product; variable ones are asked at sale time.
    ''' </summary>
    Public Class Attribute
        ''' <summary>
        ''' Key is a plain string, and TextPrintItemAttributeName.AttributeKey refers to an
        ''' attribute by a key string as well.
        ''' </summary>
        Public Property Key As String
        Public Property Name As LocalizedText()
        Public Property AttributeTypeId As String
        Public Property IsVariable As Boolean
        Public Property SortOrder As Integer
        ''' <summary>
        ''' This follows the XmlSerializer Specified pattern: SortOrder is written only when
        ''' SortOrderSpecified is True, and after reading, the flag tells whether the element was
        ''' present; an absent SortOrder reads as 0.
        ''' </summary>
        <XmlIgnore> Public Property SortOrderSpecified As Boolean
        ''' <summary>
        ''' Value is typed as the base class; the XmlInclude list on AttributeValue lets the
        ''' serializer write and read the concrete subclass, which is marked with xsi:type.
        ''' </summary>
        Public Property Value As AttributeValue
    End Class

    ''' <summary>
    ''' Every derived value class has to be listed here, because XmlSerializer throws when asked to
    ''' write a subclass it was not told about.
    ''' </summary>
    <XmlInclude(GetType(StringAttributeValue)), XmlInclude(GetType(IntAttributeValue)), XmlInclude(GetType(LongAttributeValue)),
     XmlInclude(GetType(UnsignedLongAttributeValue)), XmlInclude(GetType(BooleanAttributeValue)), XmlInclude(GetType(DateAttributeValue)),
     XmlInclude(GetType(DateTimeAttributeValue)), XmlInclude(GetType(DecimalAttributeValue))>
    Public Class AttributeValue
    End Class

    Public Class StringAttributeValue
        Inherits AttributeValue
        Public Property Value As String
    End Class

    Public Class IntAttributeValue
        Inherits AttributeValue
        Public Property Value As Integer
    End Class

    Public Class LongAttributeValue
        Inherits AttributeValue
        Public Property Value As Long
    End Class

    Public Class UnsignedLongAttributeValue
        Inherits AttributeValue
        ''' <summary>
        ''' ULong reaches values above the maximum of Long and is written as xs:unsignedLong.
        ''' </summary>
        Public Property Value As ULong
    End Class

    Public Class BooleanAttributeValue
        Inherits AttributeValue
        Public Property Value As Boolean
    End Class

    Public Class DateAttributeValue
        Inherits AttributeValue
        ''' <summary>
        ''' With DataType date, only the calendar date is written; the time part is dropped, and a
        ''' value read back stands at midnight.
        ''' </summary>
        <XmlElement(DataType:="date")> Public Property Value As Date
    End Class

    Public Class DateTimeAttributeValue
        Inherits AttributeValue
        ''' <summary>
        ''' Unlike DateAttributeValue, this keeps the time and is written as a full xs:dateTime.
        ''' </summary>
        Public Property Value As Date
    End Class

    Public Class DecimalAttributeValue
        Inherits AttributeValue
        Public Property Value As Decimal
    End Class

    ''' <summary>
    ''' The kind of value an attribute holds, with its bounds.
    ''' </summary>
    <XmlInclude(GetType(StringAttributeType)), XmlInclude(GetType(ImageAttributeType)), XmlInclude(GetType(BinaryAttributeType)),
     XmlInclude(GetType(EnumAttributeType)), XmlInclude(GetType(IntAttributeType)), XmlInclude(GetType(LongAttributeType)),
     XmlInclude(GetType(UnsignedLongAttributeType)), XmlInclude(GetType(BooleanAttributeType)), XmlInclude(GetType(DateAttributeType)),
     XmlInclude(GetType(DateTimeAttributeType)), XmlInclude(GetType(DecimalAttributeType))>
    Public Class AttributeType
        ''' <summary>
        ''' Subclasses add the bounds: a regular expression for strings, the allowed items for
        ''' enums, and a minimum and maximum for the whole-number kinds; the other kinds carry
        ''' nothing beyond Id, Name and Tag.
        ''' </summary>
        Public Property Id As String
        ''' <summary>
        ''' An array, so the type can be named in several languages.
        ''' </summary>
        Public Property Name As LocalizedText()
        Public Property Tag As String
    End Class

    Public Class StringAttributeType
        Inherits AttributeType
        ''' <summary>
        ''' The pattern a string value is expected to match; nothing in these classes applies it.
        ''' </summary>
        Public Property RegularExpression As String
    End Class

    ''' <summary>
    ''' Image, Binary, Boolean, Date, DateTime and Decimal types add no members; the subclass alone,
    ''' restored through the XmlInclude list, tells the kind.
    ''' </summary>
    Public Class ImageAttributeType
        Inherits AttributeType
    End Class

    Public Class BinaryAttributeType
        Inherits AttributeType
    End Class

    Public Class EnumAttributeType
        Inherits AttributeType
        ''' <summary>
        ''' The allowed choices; each item pairs a display name with the AttributeValue that stands
        ''' for it.
        ''' </summary>
        Public Property EnumAttributeItems As EnumAttributeItem()
    End Class

    Public Class EnumAttributeItem
        Public Property Name As LocalizedText()
        Public Property Value As AttributeValue
    End Class

    Public Class IntAttributeType
        Inherits AttributeType
        ''' <summary>
        ''' A bound counts only when its Specified flag is set, so MinIncluded 0 with
        ''' MinIncludedSpecified False means no lower bound, not a minimum of zero.
        ''' </summary>
        Public Property MinIncluded As Integer
        <XmlIgnore> Public Property MinIncludedSpecified As Boolean
        Public Property MaxIncluded As Integer
        <XmlIgnore> Public Property MaxIncludedSpecified As Boolean
    End Class

    Public Class LongAttributeType
        Inherits AttributeType
        ''' <summary>
        ''' The same rule as IntAttributeType, over the Long range.
        ''' </summary>
        Public Property MinIncluded As Long
        <XmlIgnore> Public Property MinIncludedSpecified As Boolean
        Public Property MaxIncluded As Long
        <XmlIgnore> Public Property MaxIncludedSpecified As Boolean
    End Class

    Public Class UnsignedLongAttributeType
        Inherits AttributeType
        ''' <summary>
        ''' The same rule again with ULong bounds, which cannot express a negative minimum.
        ''' </summary>
        Public Property MinIncluded As ULong
        <XmlIgnore> Public Property MinIncludedSpecified As Boolean
        Public Property MaxIncluded As ULong
        <XmlIgnore> Public Property MaxIncludedSpecified As Boolean
    End Class

    Public Class BooleanAttributeType
        Inherits AttributeType
    End Class

    Public Class DateAttributeType
        Inherits AttributeType
    End Class

    Public Class DateTimeAttributeType
        Inherits AttributeType
    End Class

    Public Class DecimalAttributeType
        Inherits AttributeType
    End Class

End Namespace
