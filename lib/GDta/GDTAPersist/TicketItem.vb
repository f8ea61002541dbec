Namespace GDTAPersist

    ''' <summary>
    ''' One booked ticket (table DTATicketItem): its medium, its reservation numbers (ours and the
    ''' access control's) and its outcome.
    ''' </summary>
    Public Class TicketItem
        ''' <summary>
        ''' Key of the ticket item together with the partner key; AddNew and FromRow also pass it as
        ''' the parent under which the item's attributes are written and read.
        ''' </summary>
        Public Id As String
        ''' <summary>
        ''' Nothing means a booking without a medium; when set, its columns go into the same
        ''' DTATicketItem row.
        ''' </summary>
        Public Identification As AbstractIdentification
        Public PermissionSerialNumber As String
        Public ContactId As String
        Public Photo As Byte()
        Public ReservationNumber As String
        Public ACReservationNumber As String
        ''' <summary>
        ''' 0 means the booking succeeded (SuccessfulFlag); any other value is a failure.
        ''' </summary>
        Public ErrorCode As Integer
        Public ErrorMessage As String
        Public IsCanceled As Boolean
        ''' <summary>
        ''' Stored as its integer, e.g. MODIFIED is written as 2.
        ''' </summary>
        Public IntegrationStatus As GDeclaration.EIntegrationStatus
        Public Attributes As New List(Of AbstractAttribute)

        ''' <summary>A ticket booked with no medium to write it to.</summary>
        Public ReadOnly Property IsBookingWithoutIdentification() As Boolean
            Get
                Return Identification Is Nothing
            End Get
        End Property

        Public ReadOnly Property SuccessfulFlag() As Boolean
            Get
                Return ErrorCode = 0
            End Get
        End Property

        ''' <summary>
        ''' Inserts this ticket's row under the partner key, order and order item, then its
        ''' attributes. Returns False at the first failed step; if the insert fails, no attributes
        ''' are written.
        ''' </summary>
        Friend Function AddNew(ByVal partnerKey As Object(), ByVal orderId As String, ByVal orderItemId As String, ByVal mdb As GMDB) As Boolean
            ' partnerKey must hold at least two elements: (0) is the partner's company code and
            ' (1) its code.
            Dim values As New Dictionary(Of String, Object) From {{"Partner_CompanyCode", partnerKey(0)}, {"Partner_Code", partnerKey(1)}, {"OrderId", orderId}, {"OrderItemId", orderItemId}, _
                {"Id", Id}, {"PermissionSerialNumber", PermissionSerialNumber}, {"ContactId", ContactId}, {"Photo", Photo}, {"ReservationNumber", ReservationNumber}, _
                {"ACReservationNumber", ACReservationNumber}, {"ErrorCode", ErrorCode}, {"ErrorMessage", ErrorMessage}, {"IsCanceled", IsCanceled}, {"IntegrationStatus", CInt(IntegrationStatus)}}
            ' Without a medium, no identification columns are added to the insert.
            If Identification IsNot Nothing Then Identification.GetColumns(values)
            If Not InsertRow("DTATicketItem", values, mdb) Then Return False
            Return AbstractAttribute.AddNew(partnerKey, orderId, Id, Attributes, mdb)
        End Function

        ''' <summary>
        ''' Builds a ticket item from a DTATicketItem row and runs one more query per ticket to load
        ''' its attributes.
        ''' </summary>
        Friend Shared Function FromRow(ByVal row As DataRow, ByVal partnerKey As Object(), ByVal mdb As GMDB) As TicketItem
            Dim ti As New TicketItem
            With ti
                .Id = GetString(row, "Id")
                .Identification = AbstractIdentification.FromRow(row)
                .PermissionSerialNumber = GetString(row, "PermissionSerialNumber")
                .ContactId = GetString(row, "ContactId")
                .Photo = GetBytes(row, "Photo")
                .ReservationNumber = GetString(row, "ReservationNumber")
                .ACReservationNumber = GetString(row, "ACReservationNumber")
                .ErrorCode = GetInteger(row, "ErrorCode")
                .ErrorMessage = GetString(row, "ErrorMessage")
                .IsCanceled = GetBoolean(row, "IsCanceled")
                ' The stored number is cast back to the enum; a number with no member is kept as
                ' it is.
                .IntegrationStatus = CType(GetInteger(row, "IntegrationStatus"), GDeclaration.EIntegrationStatus)
                ' Read with the same partner key and item Id that AddNew writes them under.
                .Attributes = AbstractAttribute.Retrieve(partnerKey, .Id, mdb)
            End With
            Return ti
        End Function

        ''' <summary>
        ''' Marks the stored ticket item as cancelled.
        ''' </summary>
        Public Shared Function UpdateCancelationData(ByVal partner As GPartner, ByVal id As String, ByVal mdb As GMDB, ByVal ownTransaction As Boolean) As Boolean
            ' Sets only IsCanceled, matching on the partner's company code, partner code and item
            ' Id; the other columns are unchanged. The result is ExecuteQuery's.
            Return mdb.ExecuteQuery("UPDATE DTATicketItem SET IsCanceled = true WHERE Partner_CompanyCode = ? AND Partner_Code = ? AND Id = ?", _
                                    New Object() {partner.CompanyCode.Value, partner.Code.Value, id})
        End Function
    End Class

End Namespace
