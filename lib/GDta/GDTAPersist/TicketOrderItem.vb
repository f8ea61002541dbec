Namespace GDTAPersist

    ''' <summary>
    ''' A booked ticket line, holding one TicketItem per ticket.
    ''' </summary>
    Public Class TicketOrderItem
        Inherits AbstractOrderItem

        Public ValidFrom As Date
        ''' <summary>
        ''' Tells whether ValidFrom holds a date. When it is False, GetColumns writes ValidFrom as
        ''' null.
        ''' </summary>
        Public ValidFromSpecified As Boolean
        Public IsDepotTicket As Boolean
        Public TicketItems As New List(Of TicketItem)

        Protected Overrides ReadOnly Property ItemType() As String
            Get
                ' The item-type code this subclass hands to AbstractOrderItem for ticket lines.
                Return "T"
            End Get
        End Property

        Protected Overrides Sub GetColumns(ByVal values As Dictionary(Of String, Object))
            MyBase.GetColumns(values)
            ' For example, ValidFromSpecified = False stores null, whatever ValidFrom holds. True
            ' stores the date.
            values("ValidFrom") = If(ValidFromSpecified, CObj(ValidFrom), Nothing)
            values("ValidFromSpecified") = ValidFromSpecified
            values("IsDepotTicket") = IsDepotTicket
        End Sub

        Protected Overrides Sub SetColumns(ByVal row As DataRow)
            MyBase.SetColumns(row)
            ValidFrom = GetDate(row, "ValidFrom")
            ValidFromSpecified = GetBoolean(row, "ValidFromSpecified")
            IsDepotTicket = GetBoolean(row, "IsDepotTicket")
        End Sub

        ''' <summary>
        ''' Writes the base order item row first, so its Id exists as the tickets' OrderItemId. Then
        ''' it writes each TicketItem, and stops with False at the first failure.
        ''' </summary>
        Friend Overrides Function AddNew(ByVal partnerKey As Object(), ByVal orderId As String, ByVal parentId As String, ByVal mdb As GMDB) As Boolean
            If Not MyBase.AddNew(partnerKey, orderId, parentId, mdb) Then Return False
            For Each ti As TicketItem In TicketItems
                If Not ti.AddNew(partnerKey, orderId, Id, mdb) Then Return False
            Next
            Return True
        End Function

        Protected Overrides Sub RetrieveContents(ByVal partnerKey As Object(), ByVal mdb As GMDB)
            MyBase.RetrieveContents(partnerKey, mdb)
            ' Reads the ticket items whose OrderItemId is this item's Id under the partner key.
            ' They are appended to what TicketItems already holds.
            For Each row As DataRow In SelectRows(mdb, "DTATicketItem", partnerKey, "OrderItemId = ?", Id)
                TicketItems.Add(TicketItem.FromRow(row, partnerKey, mdb))
            Next
        End Sub
    End Class

End Namespace
