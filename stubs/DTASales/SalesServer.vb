' Stand-in for the contractor's remote DTA sales services (sales, payment configuration, sales
' messages, identification validation), which can't be had here. It works on local data: the
' catalogue file of the inventory stand-in (the service address) for products and prices, and
' the store <catalogue file>.sales.xml beside it, whose root <Sales> holds
'   <PaymentTypes><PaymentType><Id/><ShortName/><Electronic>true</Electronic></PaymentType></PaymentTypes>
'   <Notifications><Notification>..serialized contract..</Notification></Notifications>
'   <Orders><Order State="Booked|Reserved|Produced"><OrderId/><ConfirmationNumber/>
'       <Content>..the order as the client serialized it..</Content></Order></Orders>
'   <Blocked><Identification From=".." To="..">id</Identification></Blocked>
'   <Revoked><Permission>id</Permission></Revoked>
' A try prepares its reservations there (State="Reserved"); the orders the sale point creates
' are added (State="Booked"). The store is read at each call, so several programs may share it.

''' <summary>
''' The sales services at one address (the catalogue file's path or file: URI).
''' </summary>
Public Class SalesServer
    Private ReadOnly mCatalogue As String
    Private ReadOnly mStore As String

    Public Sub New(ByVal url As String)
        If String.IsNullOrEmpty(url) Then Throw New ArgumentException("No sales service address configured")
        If url.StartsWith("file:", StringComparison.OrdinalIgnoreCase) Then url = New Uri(url).LocalPath
        mCatalogue = url
        mStore = url & ".sales.xml"
    End Sub

    Private Function Load(ByVal file As String) As XmlDocument
        If Not IO.File.Exists(mCatalogue) Then Throw New FileNotFoundException("Sales service unreachable: no catalogue file", mCatalogue)
        Dim doc As New XmlDocument
        If IO.File.Exists(file) Then
            doc.Load(file)
        Else
            doc.LoadXml("<Sales/>")
        End If
        Return doc
    End Function

    Private Function Store() As XmlDocument
        Return Load(mStore)
    End Function

    Private Shared Function Quote(ByVal value As String) As String
        Return "'" & value.Replace("'", "") & "'"
    End Function

    Private Shared Function Child(ByVal parent As XmlNode, ByVal name As String) As XmlElement
        Dim e As XmlElement = CType(parent.SelectSingleNode(name), XmlElement)
        If e Is Nothing Then
            e = parent.OwnerDocument.CreateElement(name)
            parent.AppendChild(e)
        End If
        Return e
    End Function

    ''' <summary>
    ''' The unit price of a product for a consumer category: the first item of the first price
    ''' list its price map gives that category (the price category and date choose nothing in the
    ''' catalogue's price lists). Throws when the catalogue has no price for it.
    ''' </summary>
    Public Function GetUnitPrice(ByVal productId As String, ByVal consumerCategoryId As String, ByVal priceCategoryId As String, ByVal orderDate As Date, ByRef currencyCode As String) As Decimal
        Dim catalogue As XmlDocument = Load(mCatalogue)
        Dim product As XmlNode = catalogue.SelectSingleNode("/Inventory/Catalogs/Catalog/Products/Product[Id=" & Quote(productId) & "]")
        If product Is Nothing Then Throw New ArgumentException("Unknown product " & productId)
        Dim list As XmlNode = product.SelectSingleNode("PriceMaps/PriceMap[ConsumerCategoryId=" & Quote(consumerCategoryId) & "]/PriceListId/Id")
        If list Is Nothing Then Throw New ArgumentException("No price of product " & productId & " for consumer category " & consumerCategoryId)
        Dim price As XmlNode = catalogue.SelectSingleNode("/Inventory/PriceLists/PriceList[Id=" & Quote(list.InnerText) & "]/PriceListItems/PriceListItem/UnitPrice")
        If price Is Nothing Then Throw New ArgumentException("Empty price list " & list.InnerText)
        currencyCode = price.SelectSingleNode("CurrencyCode").InnerText
        Return Decimal.Parse(price.SelectSingleNode("Amount").InnerText, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Books an order (its serialized content: a request holding an Order with items); gives its
    ''' order id and confirmation number.
    ''' </summary>
    Public Function CreateOrder(ByVal content As XmlElement, ByRef confirmationNumber As String) As String
        If content Is Nothing OrElse content.SelectSingleNode("Order/OrderItems/*") Is Nothing Then Throw New ArgumentException("The request holds no order items")
        Dim doc As XmlDocument = Store()
        Dim orders As XmlElement = Child(doc.DocumentElement, "Orders")
        Dim n As Integer = orders.SelectNodes("Order").Count + 1
        Dim order As XmlElement = doc.CreateElement("Order")
        order.SetAttribute("State", "Booked")
        Child(order, "OrderId").InnerText = "ORD" & n.ToString("00000")
        confirmationNumber = "CNF" & n.ToString("00000")
        Child(order, "ConfirmationNumber").InnerText = confirmationNumber
        Child(order, "Content").AppendChild(doc.ImportNode(content, True))
        orders.AppendChild(order)
        doc.Save(mStore)
        Return Child(order, "OrderId").InnerText
    End Function

    ''' <summary>
    ''' The content of the reservation of that confirmation number; Nothing when there is none.
    ''' State gives "Reserved", or "Produced" once committed.
    ''' </summary>
    Public Function GetOrder(ByVal confirmationNumber As String, ByRef orderId As String, ByRef state As String) As XmlElement
        Dim order As XmlElement = CType(Store().SelectSingleNode("/Sales/Orders/Order[ConfirmationNumber=" & Quote(confirmationNumber) & "]"), XmlElement)
        If order Is Nothing Then Return Nothing
        orderId = order.SelectSingleNode("OrderId").InnerText
        state = order.GetAttribute("State")
        Return CType(order.SelectSingleNode("Content").FirstChild, XmlElement)
    End Function

    Private Function SetOrder(ByVal orderId As String, ByVal change As Action(Of XmlElement)) As Boolean
        Dim doc As XmlDocument = Store()
        Dim order As XmlElement = CType(doc.SelectSingleNode("/Sales/Orders/Order[OrderId=" & Quote(orderId) & "]"), XmlElement)
        If order Is Nothing Then Return False
        change(order)
        doc.Save(mStore)
        Return True
    End Function

    ''' <summary>
    ''' Marks a reservation produced (its tickets issued); False when unknown or produced already.
    ''' </summary>
    Public Function CommitReservedOrder(ByVal orderId As String) As Boolean
        Dim ok As Boolean
        SetOrder(orderId, Sub(o)
                              ok = o.GetAttribute("State") = "Reserved"
                              If ok Then o.SetAttribute("State", "Produced")
                          End Sub)
        Return ok
    End Function

    ''' <summary>
    ''' Records the barcodes issued for the tickets of an order: ticket item id to serial number.
    ''' </summary>
    Public Function UpdateBarcodeIds(ByVal orderId As String, ByVal barcodes As IDictionary(Of String, String)) As Boolean
        Return SetOrder(orderId, Sub(o)
                                     Dim list As XmlElement = Child(o, "Barcodes")
                                     For Each kv As KeyValuePair(Of String, String) In barcodes
                                         Dim b As XmlElement = o.OwnerDocument.CreateElement("Barcode")
                                         b.SetAttribute("TicketItemId", kv.Key)
                                         b.InnerText = kv.Value
                                         list.AppendChild(b)
                                     Next
                                 End Sub)
    End Function

    Private Sub AddTo(ByVal listName As String, ByVal itemName As String, ByVal value As String, ByVal attributes As IDictionary(Of String, String))
        Dim doc As XmlDocument = Store()
        Dim item As XmlElement = doc.CreateElement(itemName)
        item.InnerText = value
        If attributes IsNot Nothing Then
            For Each kv As KeyValuePair(Of String, String) In attributes
                item.SetAttribute(kv.Key, kv.Value)
            Next
        End If
        Child(doc.DocumentElement, listName).AppendChild(item)
        doc.Save(mStore)
    End Sub

    Public Sub RevokePermission(ByVal permissionId As String, ByVal reason As String)
        AddTo("Revoked", "Permission", permissionId, New Dictionary(Of String, String) From {{"Reason", reason}})
    End Sub

    Public Sub BlockIdentification(ByVal identification As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal reason As String)
        AddTo("Blocked", "Identification", identification, New Dictionary(Of String, String) From {
            {"From", fromDate.ToString("s", CultureInfo.InvariantCulture)}, {"To", toDate.ToString("s", CultureInfo.InvariantCulture)}, {"Reason", reason}})
    End Sub

    ''' <summary>
    ''' Whether a data carrier may take a product: "Valid", or "InvalidCardNumber" when the
    ''' identification is blocked now, or "InvalidTicket" when the catalogue has no such product.
    ''' </summary>
    Public Function ValidateIdentification(ByVal identification As String, ByVal productId As String) As String
        For Each b As XmlElement In Store().SelectNodes("/Sales/Blocked/Identification[.=" & Quote(identification) & "]")
            If Now >= Date.Parse(b.GetAttribute("From"), CultureInfo.InvariantCulture) AndAlso Now <= Date.Parse(b.GetAttribute("To"), CultureInfo.InvariantCulture) Then Return "InvalidCardNumber"
        Next
        If Not String.IsNullOrEmpty(productId) AndAlso Load(mCatalogue).SelectSingleNode("/Inventory/Catalogs/Catalog/Products/Product[Id=" & Quote(productId) & "]") Is Nothing Then Return "InvalidTicket"
        Return "Valid"
    End Function

    ''' <summary>
    ''' The payment types of the sales configuration (each PaymentType element).
    ''' </summary>
    Public Function GetPaymentTypes() As XmlNodeList
        Return Store().SelectNodes("/Sales/PaymentTypes/PaymentType")
    End Function

    ''' <summary>
    ''' The notifications valid at or after the time (each Notification element, whose ValidTo is
    ''' not before it).
    ''' </summary>
    Public Function GetNotifications(ByVal since As Date) As List(Of XmlElement)
        Dim list As New List(Of XmlElement)
        For Each n As XmlElement In Store().SelectNodes("/Sales/Notifications/Notification")
            Dim validTo As XmlNode = n.SelectSingleNode("ValidTo")
            If validTo Is Nothing OrElse Date.Parse(validTo.InnerText, CultureInfo.InvariantCulture) >= since Then list.Add(n)
        Next
        Return list
    End Function
End Class
