''' <summary>
''' A fixed attribute value of a catalogue product for one consumer and price category, kept
''' for the sale (table TicketAttributes).
''' </summary>
Public Class GTicketAttributes
    Public CatalogId As New GBasic.GBString
    Public ProductId As New GBasic.GBString
    Public Key As New GBasic.GBString
    Public ConsumerCategoryId As New GBasic.GBString
    Public PriceCategoryId As New GBasic.GBString
    Public AttributeTypeId As New GBasic.GBString
    Public StrValue As New GBasic.GBString
    Public type As GData.GDeclaration.EMoreInfoType

    Public Sub New(ByVal CatalogId As String, ByVal ProductId As String, ByVal Key As String, ByVal ConsumerCategoryId As String, ByVal PriceCategoryId As String)
        Me.CatalogId.Value = CatalogId
        Me.ProductId.Value = ProductId
        Me.Key.Value = Key
        Me.ConsumerCategoryId.Value = If(ConsumerCategoryId, String.Empty)
        Me.PriceCategoryId.Value = If(PriceCategoryId, String.Empty)
    End Sub

    Private ReadOnly Property Keys As Object()
        Get
            Return New Object() {CatalogId.Value, ProductId.Value, Key.Value, ConsumerCategoryId.Value, PriceCategoryId.Value}
        End Get
    End Property

    ''' <summary>
    ''' Stores the value; False when it can't be stored (one already stands under these keys).
    ''' </summary>
    Public Function AddNew() As Boolean
        If DB Is Nothing Then Return False
        Return DB.ExecuteQuery("INSERT INTO TicketAttributes (CatalogId, ProductId, AttrKey, ConsumerCategoryId, PriceCategoryId, AttributeTypeId, StrValue, AttrType) VALUES (?, ?, ?, ?, ?, ?, ?, ?)",
                               Keys.Concat(New Object() {AttributeTypeId.Value, StrValue.Value, CInt(type)}).ToArray)
    End Function

    ''' <summary>
    ''' Reads the value stored under these keys; False when there is none.
    ''' </summary>
    Public Function Find() As Boolean
        If DB Is Nothing Then Return False
        Dim table As DataTable = DB.Query("SELECT AttributeTypeId, StrValue, AttrType FROM TicketAttributes WHERE CatalogId = ? AND ProductId = ? AND AttrKey = ? AND ConsumerCategoryId = ? AND PriceCategoryId = ?", Keys)
        If table Is Nothing OrElse table.Rows.Count = 0 Then Return False
        AttributeTypeId.SQLToVB(table.Rows(0)(0))
        StrValue.SQLToVB(table.Rows(0)(1))
        type = CType(CInt(table.Rows(0)(2)), GData.GDeclaration.EMoreInfoType)
        Return True
    End Function

    ''' <summary>
    ''' Deletes the values of a catalogue, before it is imported again.
    ''' </summary>
    Public Shared Function DeleteAll(ByVal CatalogId As String) As Boolean
        If DB Is Nothing Then Return False
        Return DB.ExecuteQuery("DELETE FROM TicketAttributes WHERE CatalogId = ?", New Object() {CatalogId})
    End Function
End Class
