''' <summary>
''' A ticket as sold in a price group: the row that puts the ticket in the group, with the ticket's
''' settings for that group (they override the ticket's own).
''' </summary>
Public Class GParamTicket
    Inherits GTicketSettings

    Public PriceGroup_Code As New GBString
    Public PriceGroup_CompanyCode As New GBString
    Public Ticket_Code As New GBString
    Public Ticket_CompanyCode As New GBString
    Public Ticket_MinUnit As Short
    Public CompanyCode As New GBString

    Public Sub New()
        MyBase.New("ParamTicket", "PriceGroup_CompanyCode,PriceGroup_Code,Ticket_CompanyCode,Ticket_Code,Ticket_MinUnit")
    End Sub
End Class
