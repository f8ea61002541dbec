Namespace GDTAPersist

    ''' <summary>
    ''' What the consumption of a booked ticket item is asked by: our reservation number, the
    ''' access control's one and, for a ticket the sales program modified, the ticket item it
    ''' replaces (MainIdentifier).
    ''' </summary>
    Public Class ConsumptionIdentifier
        Public TicketItemId As String
        Public ReservationId As String
        Public ACReservationId As String
        Public IntegrationStatus As GDeclaration.EIntegrationStatus
        Public MainIdentifier As ConsumptionIdentifier

        Public Shared Function Retrieve(ByVal partner As GPartner, ByVal ticketItemId As String, ByVal mdb As GMDB) As ConsumptionIdentifier
            For Each row As DataRow In SelectRows(mdb, "DTATicketItem", New Object() {partner.CompanyCode.Value, partner.Code.Value}, "Id = ?", ticketItemId)
                Dim ci As New ConsumptionIdentifier
                With ci
                    .TicketItemId = GetString(row, "Id")
                    .ReservationId = GetString(row, "ReservationNumber")
                    .ACReservationId = GetString(row, "ACReservationNumber")
                    .IntegrationStatus = CType(GetInteger(row, "IntegrationStatus"), GDeclaration.EIntegrationStatus)
                    If GetString(row, "MainTicketItemId") <> "" Then .MainIdentifier = Retrieve(partner, GetString(row, "MainTicketItemId"), mdb)
                End With
                Return ci
            Next
            Return Nothing
        End Function
    End Class

End Namespace
