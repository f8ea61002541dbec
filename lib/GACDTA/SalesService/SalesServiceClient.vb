Namespace SalesService

    ''' <summary>
    ''' Client of the contractor's sales service at Url (here the replacement in stubs/DTASales):
    ''' prices of order items and the booking of orders.
    ''' </summary>
    Public Class SalesServiceClient
        Public Property Url As String

        Public Sub New(ByVal url As String)
            Me.Url = url
        End Sub

        Private ReadOnly Property Server As DTASales.SalesServer
            Get
                ' A new SalesServer is built at each access. CalculateOrderItemPrice reads it once
                ' and passes it down, so a whole item tree is priced through one server.
                Return New DTASales.SalesServer(Url)
            End Get
        End Property

        ''' <summary>
        ''' The price of an order item, with those of its additional products and package items.
        ''' </summary>
        Public Function CalculateOrderItemPrice(ByVal request As CalculateOrderItemPriceRequest) As CalculateOrderItemPriceResponse
            Return New CalculateOrderItemPriceResponse With {.CalculatedPrice = PriceOf(Server, request.OrderItem, request.OrderDate)}
        End Function

        ''' <summary>
        ''' PriceOf walks the item recursively: its own price, then every nested OrderItems entry,
        ''' then package sub-items, each with the same order date.
        ''' </summary>
        Private Shared Function PriceOf(ByVal server As DTASales.SalesServer, ByVal item As OrderItem, ByVal orderDate As Date) As CalculatedOrderItemPrice
            Dim currency As String = Nothing
            ' The server returns the unit price and sets currency through its ByRef argument.
            Dim amount As Decimal = server.GetUnitPrice(item.ProductId, item.ConsumerCategoryId, item.PriceCategoryId, orderDate, currency)
            ' The gross and net amounts are both the unit price, regardless of Quantity. For
            ' example, 42.50 with "CHF" gives AmountGross = AmountNet = 42.50 and CurrencyCode
            ' CHF.
            Dim best As New Price With {.AmountGross = amount, .AmountGrossSpecified = True, .AmountNet = amount, .AmountNetSpecified = True,
                .CurrencyCode = CType([Enum].Parse(GetType(CurrencyCodeEnum), currency), CurrencyCodeEnum), .TaxDetails = New TaxDetail() {}}
            Dim result As New CalculatedOrderItemPrice With {.OrderItemPrice = New OrderItemPrice With {.BestPrice = best}}
            If item.OrderItems IsNot Nothing Then result.AdditionalProductPrices = item.OrderItems.Select(Function(i) PriceOf(server, i, orderDate)).ToArray()
            ' TryCast gives Nothing for a plain or ticket item, so only packages get
            ' PackageItemPrices.
            Dim package As PackageOrderItem = TryCast(item, PackageOrderItem)
            If package IsNot Nothing AndAlso package.PackageOrderSubItems IsNot Nothing Then
                result.PackageItemPrices = package.PackageOrderSubItems.Select(Function(i) PriceOf(server, i, orderDate)).ToArray()
            End If
            Return result
        End Function

        ''' <summary>
        ''' The request in its serialized form, as the service keeps it.
        ''' </summary>
        Private Shared Function Content(Of T)(ByVal request As T) As Xml.XmlElement
            Dim doc As New Xml.XmlDocument
            ' The writer appends into the empty document. Disposing it at End Using flushes the
            ' output, so DocumentElement is complete afterwards.
            Using writer As Xml.XmlWriter = doc.CreateNavigator().AppendChild()
                ' This constructor form is cached by the framework. The root element takes the
                ' request type's name, for example CreateOrderRequest.
                Dim ser As New XmlSerializer(GetType(T))
                ser.Serialize(writer, request)
            End Using
            Return doc.DocumentElement
        End Function

        Public Function CreateOrder(ByVal request As CreateOrderRequest) As CreateOrderResponse
            Dim response As New CreateOrderResponse
            ' Passing the property ByRef copies the server's value back into ConfirmationNumber
            ' after the call returns.
            response.OrderId = Server.CreateOrder(Content(request), response.ConfirmationNumber)
            Return response
        End Function

        Public Function CreateOrderWithPayments(ByVal request As CreateOrderWithPaymentsRequest) As CreateOrderWithPaymentsResponse
            Dim response As New CreateOrderWithPaymentsResponse
            ' Both calls go to the same server method. Only the serialized content differs: its
            ' root name and the added PaymentItems.
            response.OrderId = Server.CreateOrder(Content(request), response.ConfirmationNumber)
            Return response
        End Function
    End Class

End Namespace
