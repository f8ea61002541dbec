''' <summary>A ticket linked to another (an additional product), with the settings of the link (GTicket.LinkTicket).</summary>
Public Class GLinkTicket
    Public Ticket As New GTicket
    Public LinkType As GDeclaration.ELinkTicketType
    Public OnMainTicket As New GBBoolean
    Public FreeLink As New GBBoolean
    Public BindToUnitUsage As New GBBoolean
    Public Quantity As Short
    Public PrintPhoto As New GBBoolean
    Public Control As New GBBoolean

    ''' <summary>True when the linked ticket is printed on the main ticket, not on a medium of its own.</summary>
    Public ReadOnly Property PrintedOnMainTicket() As Boolean
        Get
            Return OnMainTicket.Value
        End Get
    End Property
End Class

''' <summary>A linked ticket sold with a main ticket, as its printing format prints it (GD.LinkTicketCodesToEdit).</summary>
Public Class LinkTicketInfo
    Public Code As String = ""
    Public CompanyCode As String = ""
    Public Label As String = ""
    Public MinUnit As Short
    Public Usage As Short
    Public Quantity As Integer
    Public UnitPrice As Double
    Public TaxRate As Double
End Class

''' <summary>Tickets by key (cautions of a price category by support code).</summary>
Public Class GCollectionGTicket
    Inherits GGenericCollection(Of GTicket)
End Class
