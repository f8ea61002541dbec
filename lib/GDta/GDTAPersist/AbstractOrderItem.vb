Namespace GDTAPersist

    ''' <summary>
    ''' A booked item of an order (table DTAOrderItem): a plain order item (ItemType O) or a ticket
    ''' order item (T). Sub items hang under their main item (ParentId) and are read and stored
    ''' with it.
    ''' </summary>
    Public MustInherit Class AbstractOrderItem
        Public Id As String
        Public ProductId As String
        Public ContactId As String
        Public ConsumerCategoryId As String
        Public PriceCategoryId As String
        Public Quantity As Integer
        Public TicketPrice As Decimal
        Public CurrencyCode As String
        Public OrderType As GDeclaration.EOrderType
        Public OperationType As GDeclaration.EOperationType
        Public IntegrationStatus As GDeclaration.EIntegrationStatus
        Public Attributes As New List(Of AbstractAttribute)
        Public OrderItems As New List(Of AbstractOrderItem)
        ''' <summary>True for an item read back that has a main item.</summary>
        Public IsSubItem As Boolean

        Protected MustOverride ReadOnly Property ItemType() As String

        Protected Overridable Sub GetColumns(ByVal values As Dictionary(Of String, Object))
            values("Id") = Id
            values("ItemType") = ItemType
            values("ProductId") = ProductId
            values("ContactId") = ContactId
            values("ConsumerCategoryId") = ConsumerCategoryId
            values("PriceCategoryId") = PriceCategoryId
            values("Quantity") = Quantity
            values("TicketPrice") = TicketPrice
            values("CurrencyCode") = CurrencyCode
            values("OrderType") = CInt(OrderType)
            values("OperationType") = CInt(OperationType)
            values("IntegrationStatus") = CInt(IntegrationStatus)
        End Sub

        Protected Overridable Sub SetColumns(ByVal row As DataRow)
            Id = GetString(row, "Id")
            ProductId = GetString(row, "ProductId")
            ContactId = GetString(row, "ContactId")
            ConsumerCategoryId = GetString(row, "ConsumerCategoryId")
            PriceCategoryId = GetString(row, "PriceCategoryId")
            Quantity = GetInteger(row, "Quantity")
            TicketPrice = GetDecimal(row, "TicketPrice")
            CurrencyCode = GetString(row, "CurrencyCode")
            OrderType = CType(GetInteger(row, "OrderType"), GDeclaration.EOrderType)
            OperationType = CType(GetInteger(row, "OperationType"), GDeclaration.EOperationType)
            IntegrationStatus = CType(GetInteger(row, "IntegrationStatus"), GDeclaration.EIntegrationStatus)
            IsSubItem = GetString(row, "ParentId") <> ""
        End Sub

        ''' <summary>
        ''' Stores the item, its attributes and what it holds; the sub items under it.
        ''' </summary>
        Friend Overridable Function AddNew(ByVal partnerKey As Object(), ByVal orderId As String, ByVal parentId As String, ByVal mdb As GMDB) As Boolean
            Dim values As New Dictionary(Of String, Object) From {{"Partner_CompanyCode", partnerKey(0)}, {"Partner_Code", partnerKey(1)}, {"OrderId", orderId}, {"ParentId", parentId}}
            GetColumns(values)
            If Not InsertRow("DTAOrderItem", values, mdb) Then Return False
            If Not AbstractAttribute.AddNew(partnerKey, orderId, Id, Attributes, mdb) Then Return False
            For Each item As AbstractOrderItem In OrderItems
                If Not item.AddNew(partnerKey, orderId, Id, mdb) Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' Reads what the item holds besides its row: its sub items and their contents.
        ''' </summary>
        Protected Overridable Sub RetrieveContents(ByVal partnerKey As Object(), ByVal mdb As GMDB)
            For Each row As DataRow In SelectRows(mdb, "DTAOrderItem", partnerKey, "ParentId = ?", Id)
                OrderItems.Add(FromRow(row, partnerKey, PersistenceDepthEnum.DepthLevel_0, mdb))
            Next
        End Sub

        Friend Shared Function FromRow(ByVal row As DataRow, ByVal partnerKey As Object(), ByVal depth As PersistenceDepthEnum, ByVal mdb As GMDB) As AbstractOrderItem
            Dim item As AbstractOrderItem
            If GetString(row, "ItemType") = "T" Then item = New TicketOrderItem Else item = New OrderItem
            item.SetColumns(row)
            item.Attributes = AbstractAttribute.Retrieve(partnerKey, item.Id, mdb)
            If depth = PersistenceDepthEnum.DepthLevel_0 Then item.RetrieveContents(partnerKey, mdb)
            Return item
        End Function

        ''' <summary>
        ''' The stored item of the partner with this id, of its own kind; Nothing when none.
        ''' </summary>
        Public Shared Function Retrieve(ByVal partner As GPartner, ByVal id As String, ByVal depth As PersistenceDepthEnum, ByVal mdb As GMDB) As AbstractOrderItem
            Dim partnerKey As Object() = {partner.CompanyCode.Value, partner.Code.Value}
            For Each row As DataRow In SelectRows(mdb, "DTAOrderItem", partnerKey, "Id = ?", id)
                Return FromRow(row, partnerKey, depth, mdb)
            Next
            Return Nothing
        End Function

    End Class

End Namespace
