''' <summary>
''' A price group (price category): the tickets it sells (ParamTicket rows), their prices (Price rows)
''' and, for a time price group, the calendar whose period types price them.
''' </summary>
Public Class GPriceGroup
    Inherits GDataObject

    Public Code As New GBString
    Public CompanyCode As New GBString
    Public Label As New GBString
    Public ExternalRef As New GBString
    Public Group_Code As New GBString
    Public Group_CompanyCode As New GBString
    Public Group_Type As New GBString
    Public Calendar_Code As New GBString
    Public Calendar_CompanyCode As New GBString
    Public Calendar_Type As New GBLong
    Public PGType As GDeclaration.EPriceGroupType
    Public SortOrder As Integer

    Public Sub New()
        MyBase.New("PriceGroup", "CompanyCode,Code")
    End Sub
End Class
