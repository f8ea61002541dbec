''' <summary>
''' The jobs of the partner web service, each through GSession and the service the web class
''' creates for the partner (GAdmissionControlService), against the DTA database (DSN GDTA). The
''' tests insert their own contractor, partner, contract, catalogue and published ticket under a
''' company code of their own.
''' </summary>
Public Class GServiceTests

    ''' <summary>
    ''' The letter "T" plus the first 8 hex digits of a new GUID, e.g. "T1a2b3c4d". Every insert and
    ''' every count in this class filters on this code, so rows left by earlier runs under other
    ''' codes never reach these assertions.
    ''' </summary>
    Private Shared ReadOnly Company As String = "T" & Guid.NewGuid.ToString("N").Substring(0, 8)

    ''' <summary>
    ''' Runs once, before the first test of this class. It inserts one contractor setup under
    ''' Company: a Config row, partner P1, and contract C1 that ties client "Company-client", user
    ''' "shop" and password "secret" to P1. It also inserts a catalogue holding product DAY, the
    ''' contractor data, and a published ticket DAY/ADULT/STD mapped to AC-DAY. Only then does it
    ''' start the application and create the store folder.
    ''' </summary>
    Shared Sub New()
        Dim mdb As New GBasic.GMDB
        Assert.True(GDta.GGDta.ConnectDB(mdb))
        ' Each row holds the SQL text first, then the values for its ? placeholders in order. The
        ' PartnerContract row takes three: the company twice and then the client id that Header
        ' sends.
        Dim rows As New List(Of Object()) From {
            New Object() {"INSERT INTO Config (CompanyCode, ACType) VALUES (?, 0)", Company},
            New Object() {"INSERT INTO Partner (CompanyCode, Code, Anonymous_ContactID, CashDeskCode) VALUES (?, 'P1', 'ANON', 'CD')", Company},
            New Object() {"INSERT INTO PartnerContract VALUES (?, 'C1', ?, 'P1', ?, 'shop', 'secret')", Company, Company, Company & "-client"},
            New Object() {"INSERT INTO TicketCatalogue VALUES (?, 'C1', '<Catalog><Id>CAT</Id><Products><Product><Id>DAY</Id><Name>Day pass</Name></Product></Products></Catalog>')", Company},
            New Object() {"INSERT INTO Contractor VALUES (?, '<Contractor><Id>RES</Id><Name>Ski resort</Name></Contractor>')", Company},
            New Object() {"INSERT INTO PublishedTicket VALUES (?, 'C1', 'DAY', 'ADULT', 'STD', 'AC-DAY', 2)", Company}}
        For Each row As Object() In rows
            ' The assert message is the global error text, so a failing insert reports the
            ' database's reason rather than just False.
            Assert.True(mdb.ExecuteQuery(CStr(row(0)), row.Skip(1).ToArray()), GBasic.GBGlobal.GB.Error.ToString())
        Next
        ' Start receives configs that GetConfigs reads after the inserts, so this company's Config
        ' row is already among them.
        CType(New GApplication, IApplication).Start(GDta.GGDta.GetConfigs(mdb), mdb, New GLogMaker("", True))
        ' The access-control store folder for Company. AccessControlStoreTests shows
        ' CheckOnlineStatus reporting offline when this folder is missing, which
        ' CheckOnlineStatusReportsTheAccessLocations relies on.
        IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "GWSDTAService", "AccessControl", Company))
    End Sub

#Region "Helpers"

    ''' <summary>
    ''' The defaults match the contract row inserted above. A Nothing contractorId falls back to
    ''' Company through If(), while passing "wrong" or "OTHER" produces the two login failures
    ''' tested at the end.
    ''' </summary>
    Private Shared Function Header(Optional ByVal password As String = "secret", Optional ByVal contractorId As String = Nothing) As AuthenticationHeader
        Return New AuthenticationHeader With {.ClientId = Company & "-client", .UserName = "shop", .Password = password, .ContractorId = If(contractorId, Company)}
    End Function

    ''' <summary>
    ''' One call as the web class makes it: session opened with the partner's header, the
    ''' operation, session closed.
    ''' </summary>
    Private Shared Function RunService(Of T)(ByVal service As EContractorService, ByVal operation As Func(Of GService, T)) As T
        ' Every call gets a new session opened for the same EContractorService value as the
        ' operation it runs.
        Dim session As New GSession
        session.Open(service, Header())
        Try
            Return operation(New GAdmissionControlService(session))
        Finally
            ' Closing in Finally ends the session even when the operation throws, so a failing
            ' assert inside it leaves no session open.
            session.Close()
        End Try
    End Function

    ''' <summary>
    ''' Each call opens its own connection and binds values to the ? marks in order. The table is
    ''' taken as the return value before Finally disposes the connection.
    ''' </summary>
    Private Shared Function Query(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
        Dim mdb As New GBasic.GMDB
        GDta.GGDta.ConnectDB(mdb)
        Try
            Return mdb.Query(sql, values)
        Finally
            mdb.Dispose()
        End Try
    End Function

    Private Shared Function AuditCount(ByVal state As String) As Integer
        ' The State text must match exactly, e.g. "Transaction done (<order id>)", and only this
        ' company's audit rows are counted.
        Return CInt(Query("SELECT count(*) FROM AuditLog WHERE Partner_CompanyCode = ? AND State = ?", Company, state).Rows(0)(0))
    End Function

    ''' <summary>
    ''' An order of one ticket order item (ticketCount barcode tickets, of quantity tickets) and
    ''' one service item of quantity 2.
    ''' </summary>
    Private Shared Function NewOrder(ByVal ticketCount As Integer, Optional ByVal quantity As Integer = -1, Optional ByVal orderType As OrderTypeCode = OrderTypeCode.SERVICE_DELIVERED) As OrderInformation
        ' Every id derives from this GUID: tickets are id-1 to id-n with barcodes BC-id-n, the
        ' ticket order item is id-T and the service item is id-S. SerialNumber and the barcode
        ' test rebuild these strings.
        Dim id As String = Guid.NewGuid.ToString
        Dim tickets As New List(Of TicketItem)
        For i As Integer = 1 To ticketCount
            tickets.Add(New TicketItem With {.Id = id & "-" & i, .Identifications = {New BarcodeIdentification With {.Identificator = "BC-" & id & "-" & i}}})
        Next
        ' A negative quantity (the default -1) makes Quantity equal ticketCount. NewOrder(2,
        ' quantity:=3) instead yields 3 on an item carrying only 2 tickets, the mismatch the
        ' rejection test sends.
        Dim toi As New TicketOrderItem With {.Id = id & "-T", .ProductId = "DAY", .ConsumerCategoryId = "ADULT", .PriceCategoryId = "STD", .OrderType = orderType,
                                             .Quantity = CULng(If(quantity < 0, ticketCount, quantity)), .UnitPrice = New Price With {.Amount = 50, .CurrencyCode = CurrencyCodeEnum.EUR},
                                             .TicketItems = tickets.ToArray}
        ' The service item is always INSURANCE, quantity 2 at 5 EUR. The cancel tests use these
        ' numbers: cancelling 2 is the whole item, and 3 is one too many.
        Dim oi As New GWSDTACommon.OrderItem With {.Id = id & "-S", .ProductId = "INSURANCE", .Quantity = 2, .UnitPrice = New Price With {.Amount = 5, .CurrencyCode = CurrencyCodeEnum.EUR}}
        Return New OrderInformation With {.Order = New Order With {.Id = id, .Date = Now, .OrderItems = {toi, oi}}}
    End Function

    Private Shared Function Book(ByVal order As OrderInformation) As OrderConfirmation
        ' Sends a one-order batch and returns its first confirmation.
        Return RunService(EContractorService.EBookOrders, Function(s) s.BookOrders({order}))(0)
    End Function

    Private Shared Function Tickets(ByVal confirmation As OrderConfirmation) As TicketItemConfirmation()
        ' The cast assumes confirmation 0 belongs to the ticket order item, which NewOrder always
        ' puts first.
        Return CType(confirmation.OrderItemConfirmations(0), TicketOrderItemConfirmation).TicketItemConfirmations
    End Function

    Private Shared Function Status(ByVal ticket As TicketItemConfirmation) As PermissionStatusEnum
        ' The consumption query is keyed by the ticket item id together with its reservation
        ' number.
        Dim ci As New GWSDTACommon.ConsumptionIdentifier With {.TicketItemId = ticket.TicketItemID, .ReservationId = ticket.ReservationNumber}
        Return RunService(EContractorService.ECheckOrderConsumptionStatus, Function(s) s.CheckOrderConsumptionStatus({ci}))(0).Permission
    End Function

    Private Shared Function SerialNumber(ByVal order As OrderInformation, ByVal ticket As Integer) As String
        ' ticket is 1-based, matching the "-i" suffix NewOrder gives each ticket id.
        Return CStr(Query("SELECT PermissionSerialNumber FROM DTATicketItem WHERE Partner_CompanyCode = ? AND Id = ?", Company, order.Order.Id & "-" & ticket).Rows(0)(0))
    End Function

#End Region

    <Fact>
    Public Sub GetVersionAnswersTheDatabaseVersion()
        Dim v As GWSDTACommon.Version = RunService(EContractorService.EGetVersion, Function(s) s.GetVersion())
        Assert.Equal("1.0", v.ApplicationVersion)
        Assert.Equal("V9_1", v.InterfaceVersion)
        ' Greater than zero rather than equal to 1, because other tests also fetch the version
        ' under this company.
        Assert.True(AuditCount("Version sent") > 0)
    End Sub

    <Fact>
    Public Sub GetProductCatalogAndGetContractorDataAnswerWhatIsStoredForThePartner()
        Assert.Equal("DAY", RunService(EContractorService.EGetProductCatalog, Function(s) s.GetProductCatalog()).Products(0).Id)
        Assert.Equal("Ski resort", RunService(EContractorService.EGetContractorData, Function(s) s.GetContractorData()).Name)
    End Sub

    <Fact>
    Public Sub BookOrdersConfirmsEachTicketWithAReservationAndStoresTheOrder()
        Dim order As OrderInformation = NewOrder(2)
        Dim oc As OrderConfirmation = Book(order)

        Assert.Equal(order.Order.Id, oc.OrderID)
        Dim numbers As New List(Of String)
        For Each tic As TicketItemConfirmation In Tickets(oc)
            Assert.True(tic.OrderError.SuccessfulFlag, tic.OrderError.ErrorMessage)
            numbers.Add(tic.ReservationNumber)
        Next
        Dim service As OrderItemConfirmation = CType(oc.OrderItemConfirmations(1), OrderItemConfirmation)
        Assert.True(service.OrderError.SuccessfulFlag)
        numbers.Add(service.ReservationNumber)
        ' Two tickets plus the service item give 3 reservation numbers. All must be non-empty and
        ' distinct from each other.
        Assert.Equal(3, numbers.Where(Function(n) n <> "").Distinct.Count)

        ' Ordered by Seq, row 0 is the first ticket, whose reservation number was added to numbers
        ' first.
        Dim stored As DataTable = Query("SELECT ReservationNumber, ACReservationNumber, PermissionSerialNumber FROM DTATicketItem WHERE Partner_CompanyCode = ? AND OrderId = ? ORDER BY Seq", Company, order.Order.Id)
        Assert.Equal(2, stored.Rows.Count)
        Assert.Equal(numbers(0), stored.Rows(0)("ReservationNumber"))
        Assert.NotEqual("", stored.Rows(0)("ACReservationNumber").ToString)
        Assert.Equal(1, AuditCount("Transaction done (" & order.Order.Id & ")"))
    End Sub

    <Fact>
    Public Sub BookOrdersAnswersAnOrderBookedBeforeFromTheDatabase()
        Dim order As OrderInformation = NewOrder(1)
        Dim first As OrderConfirmation = Book(order)
        ' Booking the same order id a second time is answered from the database: the ticket keeps
        ' its reservation number, one "already booked" audit row is written and still only one
        ' DTAOrder row exists.
        Dim again As OrderConfirmation = Book(order)

        Assert.Equal(Tickets(first)(0).ReservationNumber, Tickets(again)(0).ReservationNumber)
        Assert.Equal(1, AuditCount("Transaction already booked (" & order.Order.Id & ")"))
        Assert.Equal(1, Query("SELECT Id FROM DTAOrder WHERE Partner_CompanyCode = ? AND Id = ?", Company, order.Order.Id).Rows.Count)
    End Sub

    <Fact>
    Public Sub BookOrdersRejectsAnInvalidOrderAndStoresNothing()
        ' Two tickets against a quantity of 3. Each ticket is refused with code 12 yet still
        ' carries a reservation number, and no DTAOrder row is written.
        Dim order As OrderInformation = NewOrder(2, quantity:=3)
        Dim oc As OrderConfirmation = Book(order)

        For Each tic As TicketItemConfirmation In Tickets(oc)
            Assert.False(tic.OrderError.SuccessfulFlag)
            Assert.Equal(12, tic.OrderError.ErrorCode)
            Assert.NotEqual("", tic.ReservationNumber)
        Next
        Assert.Equal(0, Query("SELECT Id FROM DTAOrder WHERE Partner_CompanyCode = ? AND Id = ?", Company, order.Order.Id).Rows.Count)
    End Sub

    <Fact>
    Public Sub BookOrdersAndCancellationsWaitWhileTheCatalogueIsPublished()
        Dim mdb As New GBasic.GMDB
        GDta.GGDta.ConnectDB(mdb)
        ' A lock row for P1/C1 makes both booking and cancelling answer Nothing instead of
        ' confirmations or errors.
        mdb.ExecuteQuery("INSERT INTO PartnerContractLock (Partner_CompanyCode, Partner_Code, Contract_CompanyCode, Contract_Code) VALUES (?, 'P1', ?, 'C1')", Company, Company)
        Try
            Dim order As OrderInformation = NewOrder(1)
            Assert.Null(RunService(EContractorService.EBookOrders, Function(s) s.BookOrders({order})))
            ' The dummy item "x" never gets looked up: the lock alone decides the Nothing answer.
            Assert.Null(RunService(EContractorService.ECancelItems, Function(s) s.CancelItems({New ItemIdentifier With {.OrderItemID = "x", .Quantity = 1}})))
            Assert.Equal(0, Query("SELECT Id FROM DTAOrder WHERE Partner_CompanyCode = ? AND Id = ?", Company, order.Order.Id).Rows.Count)
        Finally
            ' Removing the lock in Finally lets the other tests book again even if an assert above
            ' fails.
            mdb.ExecuteQuery("DELETE FROM PartnerContractLock WHERE Partner_CompanyCode = ?", Company)
            mdb.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub CancelItemsCancelsAnItemOnceAndRefusesItTheSecondTime()
        Dim order As OrderInformation = NewOrder(1)
        Dim service As OrderItemConfirmation = CType(Book(order).OrderItemConfirmations(1), OrderItemConfirmation)
        ' Quantity 2 covers the whole service item.
        Dim item As New ItemIdentifier With {.OrderItemID = service.OrderItemID, .ReservationNumber = service.ReservationNumber, .Quantity = 2}

        ' An empty error array means the cancellation succeeded.
        Assert.Empty(RunService(EContractorService.ECancelItems, Function(s) s.CancelItems({item})))
        Assert.True(CBool(Query("SELECT IsCanceled FROM DTAOrderItem WHERE Partner_CompanyCode = ? AND Id = ?", Company, item.OrderItemID).Rows(0)(0)))
        ' The cancellation is stored as another DTAOrder whose CanceledId is the booked order's
        ' id. Its item carries the unit price negated (5 becomes -5) and the cancelled quantity 2.
        Dim cancellation As DataTable = Query("SELECT i.TicketPrice, i.Quantity FROM DTAOrder o JOIN DTAOrderItem i ON i.OrderId = o.Id WHERE o.Partner_CompanyCode = ? AND o.CanceledId = ?", Company, order.Order.Id)
        Assert.Equal(-5D, CDec(cancellation.Rows(0)("TicketPrice")))
        Assert.Equal(2, CInt(cancellation.Rows(0)("Quantity")))

        Dim errors As CancelationError() = RunService(EContractorService.ECancelItems, Function(s) s.CancelItems({item}))
        ' Cancelling an already cancelled item is refused with code 23.
        Assert.Equal(23, errors.Single.ErrorCode)
    End Sub

    <Fact>
    Public Sub CancelItemsRefusesAWrongReservationNumberOrTooHighAQuantity()
        Dim service As OrderItemConfirmation = CType(Book(NewOrder(1)).OrderItemConfirmations(1), OrderItemConfirmation)
        Dim wrongNumber As New ItemIdentifier With {.OrderItemID = service.OrderItemID, .ReservationNumber = "0", .Quantity = 1}
        Dim tooMany As New ItemIdentifier With {.OrderItemID = service.OrderItemID, .ReservationNumber = service.ReservationNumber, .Quantity = 3}
        Dim unknown As New ItemIdentifier With {.OrderItemID = Guid.NewGuid.ToString, .ReservationNumber = "0", .Quantity = 1}

        Dim errors As CancelationError() = RunService(EContractorService.ECancelItems, Function(s) s.CancelItems({wrongNumber, tooMany, unknown}))
        ' Errors come back in input order: 21 for the wrong reservation number, 25 for 3 of a
        ' booked 2, and 22 for an unknown item.
        Assert.Equal({21, 25, 22}, errors.Select(Function(e) e.ErrorCode).ToArray)
        Assert.False(CBool(Query("SELECT IsCanceled FROM DTAOrderItem WHERE Partner_CompanyCode = ? AND Id = ?", Company, service.OrderItemID).Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub CancelItemsCancelsTheSubItemsInProportionToThePartCancelled()
        Dim order As OrderInformation = NewOrder(1)
        Dim main As GWSDTACommon.OrderItem = order.Order.OrderItems(1)
        ' The service item now has quantity 3 and carries a LOCKER sub-item of quantity 2.
        main.Quantity = 3
        main.OrderItems = {New GWSDTACommon.OrderItem With {.Id = order.Order.Id & "-U", .ProductId = "LOCKER", .Quantity = 2, .UnitPrice = main.UnitPrice}}
        Dim service As OrderItemConfirmation = CType(Book(order).OrderItemConfirmations(1), OrderItemConfirmation)
        Dim item As New ItemIdentifier With {.OrderItemID = service.OrderItemID, .ReservationNumber = service.ReservationNumber, .Quantity = 2}

        Assert.Empty(RunService(EContractorService.ECancelItems, Function(s) s.CancelItems({item})))
        ' The expected 4 is the 2 cancelled main units times the sub-item's quantity of 2.
        Assert.Equal(4, CInt(Query("SELECT CanceledQuantity FROM DTAOrderItem WHERE Partner_CompanyCode = ? AND Id = ?", Company, order.Order.Id & "-U").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub CancelTicketItemsNeedsEveryTicketAndCancelsThemAtTheAccessControl()
        Dim order As OrderInformation = NewOrder(2)
        Dim oc As OrderConfirmation = Book(order)
        Dim listed As TicketIdentifier() = Tickets(oc).Select(Function(t) New TicketIdentifier With {.TicketItemID = t.TicketItemID, .ReservationNumber = t.ReservationNumber}).ToArray
        Dim toiId As String = CType(oc.OrderItemConfirmations(0), TicketOrderItemConfirmation).TicketOrderItemID

        Dim oneTicket As New TicketItemIdentifier With {.TicketOrderItemID = toiId, .TicketItems = {listed(0)}}
        ' Listing only one of the ticket order item's two tickets is refused with code 22, and
        ' nothing is cancelled.
        Assert.Equal(22, RunService(EContractorService.ECancelTicketItems, Function(s) s.CancelTicketItems({oneTicket})).Single.ErrorCode)

        Dim whole As New TicketItemIdentifier With {.TicketOrderItemID = toiId, .TicketItems = listed}
        Assert.Empty(RunService(EContractorService.ECancelTicketItems, Function(s) s.CancelTicketItems({whole})))
        ' After the whole item is cancelled, both ticket rows are marked cancelled and the access
        ' control reports the first ticket INVALID.
        Assert.Equal(2, Query("SELECT Id FROM DTATicketItem WHERE Partner_CompanyCode = ? AND OrderId = ? AND IsCanceled", Company, order.Order.Id).Rows.Count)
        Assert.Equal(PermissionStatusEnum.INVALID, Status(Tickets(oc)(0)))
    End Sub

    <Fact>
    Public Sub BlockedPermissionIsReadBackBlockedAndUnblockedValid()
        Dim order As OrderInformation = NewOrder(1)
        Book(order)
        Dim serial As String = SerialNumber(order, 1)

        Assert.Empty(RunService(EContractorService.EBlockPermissions, Function(s) s.BlockPermissions({New BlockPermissionCallItem With {.PermissionSerialNumber = serial}})))
        Assert.Equal(PermissionStatusEnum.BLOCKED, RunService(EContractorService.EGetPermission, Function(s) s.GetPermission(serial)).Status)
        Assert.Empty(RunService(EContractorService.EUnblockPermissions, Function(s) s.UnblockPermissions({serial})))
        Assert.Equal(PermissionStatusEnum.VALID, RunService(EContractorService.EGetPermission, Function(s) s.GetPermission(serial)).Status)

        ' After the unblock the serial is no longer blocked, so unblocking it again fails too.
        ' Both failures come back in input order.
        Dim errors As PermissionError() = RunService(EContractorService.EUnblockPermissions, Function(s) s.UnblockPermissions({serial, "unknown"}))
        Assert.Equal({serial, "unknown"}, errors.Select(Function(e) e.PermissionSerialNumber).ToArray)
        ' The audit state names the serial and the reason in this exact form.
        Assert.Equal(1, AuditCount("Unblocking failed (unknown): Unknown permission"))
    End Sub

    <Fact>
    Public Sub BlockedIdentificationHoldsNoValidPermissionUntilUnblocked()
        Dim order As OrderInformation = NewOrder(1)
        Dim ticket As TicketItemConfirmation = Tickets(Book(order))(0)
        Dim barcode As New BarcodeIdentification With {.Identificator = "BC-" & order.Order.Id & "-1"}
        ' The same query is reused before blocking, after blocking and after unblocking, so the
        ' three results compare like with like.
        Dim validOnes As Func(Of GService, Permission()) = Function(s) s.GetPermissions(barcode, Date.MinValue, False, Date.MinValue, False, True)

        Assert.Single(RunService(EContractorService.EGetPermissions, validOnes))
        ' Of the two items, only the unknown barcode returns an error. Blocking the booked barcode
        ' succeeds.
        Dim errors As IdentificationError() = RunService(EContractorService.EBlockIdentifications, Function(s) s.BlockIdentifications({New BlockIdentificationCallItem With {.Identification = barcode},
                                                                                                                                     New BlockIdentificationCallItem With {.Identification = New BarcodeIdentification With {.Identificator = "unknown"}}}))
        Assert.Equal("unknown", errors.Single.Identification.ToString)
        Assert.Empty(RunService(EContractorService.EGetPermissions, validOnes))
        ' Blocking the identification also shows as BLOCKED in the ticket's consumption status.
        Assert.Equal(PermissionStatusEnum.BLOCKED, Status(ticket))

        Assert.Empty(RunService(EContractorService.EUnblockIdentifications, Function(s) s.UnblockIdentifications({barcode})))
        Assert.Single(RunService(EContractorService.EGetPermissions, validOnes))
    End Sub

    <Fact>
    Public Sub CheckOrderConsumptionStatusAnswersEachTicket()
        Dim controlled As TicketItemConfirmation = Tickets(Book(NewOrder(1)))(0)
        ' A TICKET_GESCOM ticket, unlike the default SERVICE_DELIVERED one, is expected to be
        ' unknown to the consumption check.
        Dim local As TicketItemConfirmation = Tickets(Book(NewOrder(1, orderType:=OrderTypeCode.TICKET_GESCOM)))(0)
        Dim ids As GWSDTACommon.ConsumptionIdentifier() = {
            New GWSDTACommon.ConsumptionIdentifier With {.TicketItemId = controlled.TicketItemID, .ReservationId = controlled.ReservationNumber},
            New GWSDTACommon.ConsumptionIdentifier With {.TicketItemId = controlled.TicketItemID, .ReservationId = "0"},
            New GWSDTACommon.ConsumptionIdentifier With {.TicketItemId = "unknown", .ReservationId = "0"},
            New GWSDTACommon.ConsumptionIdentifier With {.TicketItemId = local.TicketItemID, .ReservationId = local.ReservationNumber}}

        Dim items As ConsumptionItem() = RunService(EContractorService.ECheckOrderConsumptionStatus, Function(s) s.CheckOrderConsumptionStatus(ids))
        ' Single requires exactly one answer per ticket and reservation pair.
        Dim answer = Function(id As String, reservation As String) items.Single(Function(i) i.TicketItemId = id AndAlso i.ReservationId = reservation).Permission
        Assert.Equal(PermissionStatusEnum.VALID, answer(controlled.TicketItemID, controlled.ReservationNumber))
        ' A known ticket with a wrong reservation number answers INVALID, while an unknown ticket
        ' answers NOT_FOUND.
        Assert.Equal(PermissionStatusEnum.INVALID, answer(controlled.TicketItemID, "0"))
        Assert.Equal(PermissionStatusEnum.NOT_FOUND, answer("unknown", "0"))
        Assert.Equal(PermissionStatusEnum.NOT_FOUND, answer(local.TicketItemID, local.ReservationNumber))
    End Sub

    <Fact>
    Public Sub CheckOnlineStatusReportsTheAccessLocations()
        Dim items As AccessLocationItem() = RunService(EContractorService.ECheckOnlineStatus, Function(s) s.CheckOnlineStatus())
        Assert.NotEmpty(items)
        ' Every location reported must be online, which relies on the store folder created in the
        ' shared constructor.
        Assert.All(items, Sub(i) Assert.True(i.SystemOnlineFlag))
        Assert.True(AuditCount("Status sent, system is online") > 0)
    End Sub

    <Fact>
    Public Sub OpenRefusesAnotherContractorWithTheLoginError()
        Dim session As New GSession
        ' Open itself throws for a contractor id other than the contract's, and the message names
        ' that id.
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() session.Open(EContractorService.EGetVersion, Header(contractorId:="OTHER")))
        Assert.Equal("Login error (invalid contractorId OTHER)", ex.Message)
        ' Close is still called after the failed Open.
        session.Close()
    End Sub

    <Fact>
    Public Sub WebClassAnswersAndRefusesAWrongPasswordWithAnAuditedFault()
        Dim ws As New GWS With {.AuthenticationHeader = Header()}
        Assert.Equal("1.0", ws.GetVersion().ApplicationVersion)

        ws.AuthenticationHeader = Header("wrong")
        ' Through the web class the same login failure reaches the caller as a SoapException. Its
        ' message names the client id and user but not the password.
        Dim ex As Exception = Assert.Throws(Of System.Web.Services.Protocols.SoapException)(Function() ws.GetVersion())
        Assert.Equal("Login error (ClientId=" & Company & "-client; UserName=shop)", ex.Message)
        ' The audit count matches the message text only, not the company.
        Assert.True(CInt(Query("SELECT count(*) FROM AuditLog WHERE State = ?", ex.Message).Rows(0)(0)) > 0)
    End Sub

End Class
