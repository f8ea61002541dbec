''' <summary>
''' The price of a ticket in a price group for a period type of the group's calendar, in a currency,
''' with the discounted price where there is one.
''' </summary>
Public Class GPrice
    Inherits GDataObject

    Public PriceGroup_Code As New GBString
    Public PriceGroup_CompanyCode As New GBString
    Public Ticket_Code As New GBString
    Public Ticket_CompanyCode As New GBString
    Public Ticket_MinUnit As Short
    Public PeriodType_Code As New GBString
    Public PeriodType_CompanyCode As New GBString
    Public Calendar_Code As New GBString
    Public Calendar_Type As New GBLong
    Public Currency_Code As New GBString
    Public Currency_CompanyCode As New GBString
    Public Price As New GBDouble
    Public DiscountPrice As New GBDouble

    Public Sub New()
        MyBase.New("Price", "PriceGroup_CompanyCode,PriceGroup_Code,Ticket_CompanyCode,Ticket_Code,Ticket_MinUnit,PeriodType_CompanyCode,Calendar_Code,Calendar_Type,PeriodType_Code,Currency_CompanyCode,Currency_Code")
    End Sub
End Class
