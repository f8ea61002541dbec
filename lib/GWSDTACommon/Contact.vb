''' <summary>
''' Id is the partner's own contact id (a GUID), externalContactId the resort's one if known.
''' </summary>
<XmlInclude(GetType(B2CContact)), XmlInclude(GetType(B2BContact)), XmlInclude(GetType(GroupContact))> _
Public Class Contact
    Public Id As String
    Public externalContactId As String
    Public Abbreviation As String
    Public Salutation As String
    Public Phone As String
    Public MobilePhone As String
    Public Fax As String
    Public Email As String
    Public WebSite As String
    ''' <summary>
    ''' Contact's XmlInclude list lets any field typed Contact, such as Order.Contact or
    ''' OrderItem.Contact, carry a B2CContact, a B2BContact or a GroupContact.
    ''' </summary>
    Public Addresses() As Address
    Public Attributes() As ContactAttribute
End Class

Public Class B2CContact
    Inherits Contact

    Public Title As String
    Public FirstName As String
    Public MiddleName As String
    Public LastName As String
    Public AdditionalFirstName As String
    Public AdditionalLastName As String
    Public Gender As GenderTypeEnum
    ''' <summary>
    ''' XmlSerializer writes Gender only when GenderSpecified is True, and sets it to True when
    ''' reading finds the element. XmlIgnore keeps the flag itself out of the XML.
    ''' </summary>
    <XmlIgnore()> Public GenderSpecified As Boolean
    ''' <summary>
    ''' Nationality has no Specified flag, so it is always written, with its default value when it
    ''' was never set.
    ''' </summary>
    Public Nationality As CountryCodeEnum
    Public AcceptsMailing As Boolean
    Public BirthDate As Date
    ''' <summary>
    ''' BirthDate follows the same rule: it is written only when BirthDateSpecified is True, so an
    ''' unset date is left out instead of being sent as the default Date.
    ''' </summary>
    <XmlIgnore()> Public BirthDateSpecified As Boolean
    Public Photo As ImageData
End Class

Public Class B2BContact
    Inherits Contact

    Public Name As String
    Public Description As String
    Public AdditionalName As String
    Public Iban As String
    Public UID As String
End Class

Public Class GroupContact
    Inherits Contact

    Public Name As String
    Public Description As String
End Class

Public Class Address
    Public Position As Integer
    Public Address1stLine As String
    Public Address2ndLine As String
    Public Address3rdLine As String
    Public Address4thLine As String
    Public City As String
    Public ZipCode As String
    Public RegionName As String
    Public CountryCode As CountryCodeEnum
End Class

Public Class ContactAttribute
    ''' <summary>
    ''' Unlike Attribute, the value here is plain text with no type.
    ''' </summary>
    Public AttributeKey As String
    Public AttributeValue As String
End Class

Public Class ImageData
    ''' <summary>
    ''' XmlSerializer writes these bytes as base64 text.
    ''' </summary>
    Public Data() As Byte
End Class
