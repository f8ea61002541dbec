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

    Friend Overrides Function TicketKey() As Object()
        Return New Object() {Ticket_CompanyCode.Value, Ticket_Code.Value, CInt(Ticket_MinUnit)}
    End Function

    Friend Overrides Function PriceGroupKey() As Object()
        Return New Object() {PriceGroup_CompanyCode.Value, PriceGroup_Code.Value}
    End Function

    ''' <summary>The rows of one price group that carry an external reference.</summary>
    Public Shared Function FindByExternalRef(ByVal Ref As String, ByVal PriceGroupCode As String) As GGenericCollection(Of GParamTicket)
        Dim Found As List(Of GParamTicket) = ListOf(Of GParamTicket)("ExternalRef=? AND PriceGroup_Code=?", "", Ref, PriceGroupCode)
        If Found Is Nothing Then Return Nothing
        Dim Result As New GGenericCollection(Of GParamTicket)
        Found.ForEach(Sub(Item) Result.Add(Item))
        Return Result
    End Function
End Class
