Namespace GDTAPersist

    ''' <summary>
    ''' A booked order of a partner (table DTAOrder) with its items. A cancellation is stored as an
    ''' order of its own whose CanceledId is the cancelled order's id.
    ''' </summary>
    Public Class Order
        Public Id As String
        Public PaymentTransactionCode As String
        Public VoucherNumber As String
        Public ConfirmationNumber As String
        Public DeliveryMode As GDeclaration.EDeliveryMode
        Public [Date] As Date
        Public ContactId As String
        Public CanceledId As String
        Public TicketSellerId As String
        Public TicketSellerName As String
        Public Attributes As New List(Of AbstractAttribute)
        Public OrderItems As New List(Of AbstractOrderItem)

        ''' <summary>
        ''' Stores the order with all it holds. An order stored before under the same id (a booking
        ''' that failed and is booked again) is replaced.
        ''' </summary>
        Public Shared Function AddNew(ByVal partner As GPartner, ByVal pc As GPartnerContract, ByVal order As Order, ByVal mdb As GMDB, ByVal ownTransaction As Boolean) As Boolean
            ' Company code first, then partner code: the order SelectRows, InsertRow and the
            ' attribute and item writers index by.
            Dim partnerKey As Object() = {partner.CompanyCode.Value, partner.Code.Value}
            ' With ownTransaction, every delete and insert below is committed or rolled back
            ' together by EndTransaction(ok). Otherwise the caller's transaction, if any, governs
            ' them.
            If ownTransaction Then mdb.BeginTransaction()
            Dim ok As Boolean = True
            ' Child rows go by OrderId before the order row itself, so a rebooked order keeps
            ' nothing from its earlier attempt. Each step runs only while ok, so the first failure
            ' skips the rest.
            For Each table As String In New String() {"DTAAttribute", "DTATicketItem", "DTAOrderItem"}
                If ok Then ok = mdb.ExecuteQuery("DELETE FROM " & table & " WHERE Partner_CompanyCode = ? AND Partner_Code = ? AND OrderId = ?", New Object() {partnerKey(0), partnerKey(1), order.Id})
            Next
            If ok Then ok = mdb.ExecuteQuery("DELETE FROM DTAOrder WHERE Partner_CompanyCode = ? AND Partner_Code = ? AND Id = ?", New Object() {partnerKey(0), partnerKey(1), order.Id})
            With order
                ' The contract key comes from pc, and the order's Date goes into column OrderDate,
                ' which Retrieve reads back.
                If ok Then ok = InsertRow("DTAOrder", New Dictionary(Of String, Object) From { _
                    {"Partner_CompanyCode", partnerKey(0)}, {"Partner_Code", partnerKey(1)}, {"Id", .Id}, {"Contract_CompanyCode", pc.Contract_CompanyCode.Value}, _
                    {"Contract_Code", pc.Contract_Code.Value}, {"CanceledId", .CanceledId}, {"PaymentTransactionCode", .PaymentTransactionCode}, {"VoucherNumber", .VoucherNumber}, _
                    {"ConfirmationNumber", .ConfirmationNumber}, {"DeliveryMode", CInt(.DeliveryMode)}, {"OrderDate", .Date}, {"ContactId", .ContactId}, _
                    {"TicketSellerId", .TicketSellerId}, {"TicketSellerName", .TicketSellerName}}, mdb)
                ' The order's own attributes use the order id as both OrderId and OwnerId, which
                ' is how Retrieve finds them.
                If ok Then ok = AbstractAttribute.AddNew(partnerKey, .Id, .Id, .Attributes, mdb)
                For Each item As AbstractOrderItem In .OrderItems
                    ' Main items are written with an empty ParentId, which is what Retrieve
                    ' selects on. Each item writes its sub items under its own id.
                    If ok Then ok = item.AddNew(partnerKey, .Id, "", mdb)
                Next
            End With
            ' EndTransaction is called whether ok is true or false, so a failed step ends the
            ' transaction too.
            If ownTransaction Then mdb.EndTransaction(ok)
            Return ok
        End Function

        ''' <summary>
        ''' Builds the partner key from the contract's partner fields instead of from a GPartner.
        ''' </summary>
        Public Shared Function Retrieve(ByVal pc As GPartnerContract, ByVal id As String, ByVal depth As PersistenceDepthEnum, ByVal mdb As GMDB) As Order
            Return Retrieve(New Object() {pc.Partner_CompanyCode.Value, pc.Partner_Code.Value}, id, depth, mdb)
        End Function

        ''' <summary>
        ''' The order that holds this stored item.
        ''' </summary>
        Public Shared Function Retrieve(ByVal partner As GPartner, ByVal item As AbstractOrderItem, ByVal depth As PersistenceDepthEnum, ByVal mdb As GMDB) As Order
            Dim partnerKey As Object() = {partner.CompanyCode.Value, partner.Code.Value}
            ' The item's row is read only to learn its OrderId. The first match wins, and an item
            ' that was never stored gives Nothing.
            For Each row As DataRow In SelectRows(mdb, "DTAOrderItem", partnerKey, "Id = ?", item.Id)
                Return Retrieve(partnerKey, GetString(row, "OrderId"), depth, mdb)
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' With any depth other than DepthLevel_0, the order comes back with its attributes but an
        ''' empty item list.
        ''' </summary>
        Private Shared Function Retrieve(ByVal partnerKey As Object(), ByVal id As String, ByVal depth As PersistenceDepthEnum, ByVal mdb As GMDB) As Order
            Dim row As DataRow = FirstRow(mdb.Query("SELECT * FROM DTAOrder WHERE Partner_CompanyCode = ? AND Partner_Code = ? AND Id = ?", New Object() {partnerKey(0), partnerKey(1), id}))
            If row Is Nothing Then Return Nothing
            Dim order As New Order
            With order
                .Id = GetString(row, "Id")
                .PaymentTransactionCode = GetString(row, "PaymentTransactionCode")
                .VoucherNumber = GetString(row, "VoucherNumber")
                .ConfirmationNumber = GetString(row, "ConfirmationNumber")
                .DeliveryMode = CType(GetInteger(row, "DeliveryMode"), GDeclaration.EDeliveryMode)
                .Date = GetDate(row, "OrderDate")
                .ContactId = GetString(row, "ContactId")
                .CanceledId = GetString(row, "CanceledId")
                .TicketSellerId = GetString(row, "TicketSellerId")
                .TicketSellerName = GetString(row, "TicketSellerName")
                .Attributes = AbstractAttribute.Retrieve(partnerKey, .Id, mdb)
                If depth = PersistenceDepthEnum.DepthLevel_0 Then
                    ' Selects only main items; their sub items come in through FromRow and
                    ' RetrieveContents.
                    For Each itemRow As DataRow In SelectRows(mdb, "DTAOrderItem", partnerKey, "OrderId = ? AND ParentId = ''", .Id)
                        .OrderItems.Add(AbstractOrderItem.FromRow(itemRow, partnerKey, depth, mdb))
                    Next
                End If
            End With
            Return order
        End Function
    End Class

End Namespace
