' Implements the contractor web service contract as an abstract base class. Most service methods
' follow the same pattern: trace the incoming request through the shared session, hand
' vendor-specific work to a MustOverride *_Implementation hook, trace the answer, and write audit
' log entries that summarise successes and failures. Bookings are validated, converted from
' contract objects into persistence objects with contacts deduplicated per order, confirmed
' locally or through the ticket booking hook, and then stored in one database transaction.
' Cancellations lock each item, check quantities and reservation numbers, cascade to linked sub
' items, and store the result as a new order whose items carry negated prices and a cancel
' operation type. Booking and both cancellation entry points return Nothing while a catalog
' publication is running for the session's partner contract.
Imports GDta
Imports GDta.GDTAPersist

Imports GWSDTACommon


''' <summary>
''' Subclasses supply the *_Implementation hooks. Every public contract method is Overridable, so a
''' subclass can also replace the tracing, locking and logging that surround a hook.
''' </summary>
Public MustInherit Class GService
  Implements IContractorService

#Region "Variables"

  ''' <summary>
  ''' Set once by the constructor and used by every method for the database handle (mdb), partner
  ''' and partner-contract data (partner, pc), request tracing, transaction locks and audit logs.
  ''' Nothing here checks it for Nothing, so a subclass must pass a live session.
  ''' </summary>
  Protected session As GSession

#End Region

#Region "Abstract methods"

  ''' <summary>
  ''' Each hook receives the request id that its wrapper also uses for tracing, so a subclass can
  ''' correlate its own work with the vendor flow trace. The block and unblock wrappers read .Length
  ''' on the returned array without a Nothing check, so these hooks have to return an array,
  ''' possibly empty.
  ''' </summary>
  Protected MustOverride Function BlockPermissions_Implementation(ByVal requestId As String, ByVal BlockPermissionCallItems() As BlockPermissionCallItem) As PermissionError()

  Protected MustOverride Function UnblockPermissions_Implementation(ByVal requestId As String, ByVal PermissionSerialNumbers() As String) As PermissionError()

  ''' <summary>
  ''' Called only from CancelTicketOrderItem, with the ticket order item's Id as the request id and
  ''' with TicketItems temporarily narrowed to the tickets that hold an AC reservation. Returned
  ''' errors are matched back by ItemId, and a Nothing result is accepted as no errors.
  ''' </summary>
  Protected MustOverride Function CancelTicketOrderItem_Implementation(ByVal requestId As String, ByVal ticketOrderItem As GDTAPersist.TicketOrderItem) As CancelationError()

  Protected MustOverride Function GetPermission_Implementation(ByVal requestId As String, ByVal PermissionSerialNumber As String) As Permission

  Protected MustOverride Function GetPermissions_Implementation(ByVal requestId As String, ByVal Identification As Identification, ByVal StartDate As Date, ByVal StartDateSpecified As Boolean, ByVal EndDate As Date, ByVal EndDateSpecified As Boolean, ByVal OnlyValidOnes As Boolean) As Permission()

  Protected MustOverride Function UnblockIdentifications_Implementation(ByVal requestId As String, ByVal Identifications() As Identification) As IdentificationError()

  Protected MustOverride Function BlockIdentifications_Implementation(ByVal requestId As String, ByVal BlockIdentificationCallItems() As BlockIdentificationCallItem) As IdentificationError()

  ''' <summary>
  ''' Receives one identifier per distinct ticket item to check, after repeats and modified
  ''' identifiers have been folded onto the identifier that is actually queried. Results are matched
  ''' by TicketItemId, and a Nothing result is tolerated.
  ''' </summary>
  Protected MustOverride Function CheckIdentifiersConsumptionStatus_Implementation(ByVal requestId As String, ByVal identifiers As List(Of GDTAPersist.ConsumptionIdentifier)) As ConsumptionItem()

  ''' <summary>
  ''' CheckOnlineStatus iterates the returned array without a Nothing check.
  ''' </summary>
  Protected MustOverride Function CheckOnlineStatus_Implementation(ByVal requestId As String) As AccessLocationItem()

  ''' <summary>
  ''' Called at most once per order by BookOrderItems, with the contract-qualified order id as the
  ''' request id and only the ticket order items that need external booking. BookOrderItems sets
  ''' confirmations only for the other kinds of item, so whatever this hook writes onto each ticket
  ''' item is what GetOrderConfirmation later reports.
  ''' </summary>
  Protected MustOverride Sub BookTicketOrderItems_Implementation(ByVal requestId As String, ByVal orderId As String, ByVal sellerId As String, ByVal orderItems As List(Of GDTAPersist.TicketOrderItem))

#End Region

#Region "IContractorService implementation"

#Region "Block/unblock permission"

  ''' <summary>
  ''' A fresh GUID string serves as the request id, so the incoming trace and the outgoing trace of
  ''' one call can be paired. The done count assumes at most one error per call item: with 5 items
  ''' and 2 errors, 3 are logged as done. If the hook returned more errors than items, the count
  ''' goes negative and no done entry is written.
  ''' </summary>
  Public Overridable Function BlockPermissions(ByVal BlockPermissionCallItems() As BlockPermissionCallItem) As PermissionError() Implements IContractorService.BlockPermissions

    Dim requestId As String = Guid.NewGuid.ToString
    session.TraceFromVendorFlow(requestId, BlockPermissionCallItems)

    Dim errors() As PermissionError = BlockPermissions_Implementation(requestId, BlockPermissionCallItems)
    Dim count As Integer = BlockPermissionCallItems.Length - errors.Length

    session.TraceToVendorFlow(requestId, errors)

    If errors.Length > 0 Then

      session.TraceToVendorFlow(requestId, errors)

      ' One error audit entry is written per failed serial number, carrying the hook's own
      ' message.
      For Each pe As PermissionError In errors
        session.AddNewAuditLog(GDta.GDeclaration.ELogType.ERROR, _
                               GLogMaker.GetStateWithId("Blocking failed", pe.PermissionSerialNumber, pe.ErrorMessage))
      Next

    End If

    If count > 0 Then
      session.AddNewAuditLog(GDta.GDeclaration.ELogType.MESSAGE _
                          , GLogMaker.GetStateWithCount("Blocking done", count))
    End If

    Return errors

  End Function

  ''' <summary>
  ''' Follows the same flow as BlockPermissions but is keyed on plain serial numbers. The done count
  ''' is again input length minus error count; for example, 4 serial numbers with no errors log
  ''' "Unblocking done" with 4.
  ''' </summary>
  Public Overridable Function UnblockPermissions(ByVal PermissionSerialNumbers() As String) As PermissionError() Implements IContractorService.UnblockPermissions

    Dim requestId As String = Guid.NewGuid.ToString
    session.TraceFromVendorFlow(requestId, PermissionSerialNumbers)

    Dim errors() As PermissionError = UnblockPermissions_Implementation(requestId, PermissionSerialNumbers)
    Dim count As Integer = PermissionSerialNumbers.Length - errors.Length

    session.TraceToVendorFlow(requestId, errors)

    If errors.Length > 0 Then

      session.TraceToVendorFlow(requestId, errors)

      For Each pe As PermissionError In errors
        session.AddNewAuditLog(GDta.GDeclaration.ELogType.ERROR, _
                               GLogMaker.GetStateWithId("Unblocking failed", pe.PermissionSerialNumber, pe.ErrorMessage))
      Next

    End If

    If count > 0 Then
      session.AddNewAuditLog(GDta.GDeclaration.ELogType.MESSAGE _
                          , GLogMaker.GetStateWithCount("Unblocking done", count))
    End If

    Return errors

  End Function

#End Region

#Region "Cancel items"

  ''' <summary>
  ''' Each identifier is handled independently under its own transaction lock on OrderItemID, so one
  ''' failure neither stops the loop nor undoes earlier cancellations. An identifier whose lock
  ''' cannot be obtained is skipped without an error entry and without being counted. The result
  ''' lists failures only.
  ''' </summary>
  Public Overridable Function CancelItems(ByVal ItemIdentifiers() As ItemIdentifier) As CancelationError() Implements IContractorService.CancelItems

    Dim cancelationErrors As New List(Of CancelationError)
    Dim cancelationCount As Integer = 0

    ' While a publication runs for this partner contract, the whole call returns Nothing rather
    ' than an empty array, so a caller has to tell "postponed" apart from "no errors".
    If New GpartnerContractLock().IsPublicationRunning(session.pc.Partner_CompanyCode, session.pc.Partner_Code, session.pc.Contract_CompanyCode, session.pc.Contract_Code, session.mdb) Then
      session.Trace(GDeclaration.ELogType.WARNING, "Catalog is under publication, cancelation are postponed")
      Return Nothing
    End If

    For Each itemIdentifier As ItemIdentifier In ItemIdentifiers

      Dim locked As Boolean = False

      Try
        locked = session.LockTransaction(itemIdentifier.OrderItemID)

        If locked Then
          ' The whole request array is traced under each item's id, so the trace of every item
          ' shows the full batch it arrived in.
          session.TraceFromVendorFlow(itemIdentifier.OrderItemID, ItemIdentifiers)

          Dim cancelationError As CancelationError = CancelItem(itemIdentifier)
          session.TraceToVendorFlow(itemIdentifier.OrderItemID, cancelationError)

          ' A Nothing result counts as done. That includes sub items, which CancelItem declines
          ' with only a warning and without storing anything.
          If cancelationError Is Nothing Then

            cancelationCount += 1

          Else

            session.AddNewAuditLog(GDeclaration.ELogType.ERROR _
                                   , GLogMaker.GetStateWithId("Cancellation failed", cancelationError.ItemId, cancelationError.ErrorMessage))
            cancelationErrors.Add(cancelationError)

          End If
        End If

      Catch ex As Exception
        ' Any exception, including the persistence failure thrown by StoreCancelation, becomes an
        ' UndefinedError rejection for this identifier, while the exception itself goes only to
        ' the audit log.
        session.AddNewAuditLog(GDeclaration.ELogType.ERROR _
                                     , GLogMaker.GetStateWithId("Cancellation failed", itemIdentifier.OrderItemID), ex)

        cancelationErrors.Add(GetRejectedCancelation(itemIdentifier, GetErrorInfo(ErrorCodeEnum.UndefinedError)))
      Finally
        ' Unlocking sits in Finally so that the lock is released after both success and
        ' exceptions, but only when this iteration actually acquired it.
        If locked Then session.UnlockTransaction(itemIdentifier.OrderItemID)
      End Try

    Next

    If cancelationCount > 0 Then
      session.AddNewAuditLog(GDeclaration.ELogType.MESSAGE _
                             , GLogMaker.GetStateWithCount("Cancellations done", cancelationCount))
    End If

    Return cancelationErrors.ToArray

  End Function

  ''' <summary>
  ''' Checks run in a fixed order and stop at the first failure: quantity range, item and order
  ''' lookup, sub item, reservation number, then the quantity still open. Only when all of them pass
  ''' are sub items cancelled proportionally and the cancellation persisted. StoreCancelation throws
  ''' on failure, and CancelItems catches it.
  ''' </summary>
  Private Function CancelItem(ByVal itemIdentifier As ItemIdentifier) As CancelationError

    Dim orderItem As GDTAPersist.OrderItem = Nothing
    Dim order As GDTAPersist.Order = Nothing
    Dim cancelationError As CancelationError = Nothing

    ' Zero or out-of-range quantities are rejected before any database access.
    Dim errInfo As ErrorInformation = IsQuantityValid(itemIdentifier.Quantity)
    If errInfo IsNot Nothing Then
      Return New CancelationError(itemIdentifier.OrderItemID, itemIdentifier.ReservationNumber, errInfo)
    End If

    If Not GetCancelationData(itemIdentifier, order, orderItem) Then
      Return New CancelationError(itemIdentifier.OrderItemID, itemIdentifier.ReservationNumber, _
                                  GetErrorInfo(ErrorCodeEnum.NoItemFoundWithId, itemIdentifier.OrderItemID))
    End If

    If orderItem.IsSubItem Then
      session.AddNewAuditLog(GDeclaration.ELogType.WARNING, "Sub item can not be canceled separately")
      Return Nothing
    End If

    ' The caller must quote the reservation number that the stored item carries; an id alone is
    ' not enough to cancel.
    If orderItem.ReservationNumber <> itemIdentifier.ReservationNumber Then
      Return New CancelationError(itemIdentifier.OrderItemID, itemIdentifier.ReservationNumber, _
                                  GetErrorInfo(ErrorCodeEnum.NoItemFoundWithReservationId, itemIdentifier.ReservationNumber))
    End If

    ' CancelOrderItem overwrites orderItem.Quantity with the cancelled amount, so the booked
    ' quantity is saved first.
    Dim bookedQuantity As Integer = orderItem.Quantity

    If Not CancelOrderItem(orderItem, itemIdentifier.Quantity, cancelationError) Then
      Return cancelationError
    End If

    ' The booked quantity is put back only while CancelSubItems runs, because that method divides
    ' each sub item's quantity by it; the cancelled amount is then restored for storing. For
    ' example, booked 4, cancelling 1, with a sub item quantity of 8 gives 1 * CInt(8 / 4) = 2 sub
    ' units. The errors that CancelSubItems returns are not used here and only reach the audit
    ' log.
    orderItem.Quantity = bookedQuantity
    CancelSubItems(orderItem, itemIdentifier.Quantity)
    orderItem.Quantity = itemIdentifier.Quantity

    StoreCancelation(order, orderItem)

    Return Nothing

  End Function

  ''' <summary>
  ''' Returns False with err set when the item is already cancelled, or when the requested amount
  ''' exceeds what is still open (Quantity minus CanceledQuantity). For example, booked 5 with 2
  ''' already cancelled: a request for 4 gives 4 &gt; 3 and CanceledQuantityTooHigh, while a request
  ''' for 3 passes. On success err is left untouched.
  ''' </summary>
  Private Function CancelOrderItem(ByVal orderItem As GDTAPersist.OrderItem, ByVal canceledQuantity As Integer, ByRef err As CancelationError) As Boolean

    If orderItem.IsCanceled Then

      err = New CancelationError(orderItem.Id, orderItem.ReservationNumber, _
                                 GetErrorInfo(ErrorCodeEnum.OrderItemAlreadyCancelled))
      Return False

    ElseIf canceledQuantity > (orderItem.Quantity - orderItem.CanceledQuantity) Then

      err = New CancelationError(orderItem.Id, orderItem.ReservationNumber, _
                                 GetErrorInfo(ErrorCodeEnum.CanceledQuantityTooHigh))
      Return False

    Else

      ' Quantity is overwritten with the amount being cancelled, because this object becomes the
      ' cancellation record that StoreCancelation persists. CancelItem restores the booked
      ' quantity while CancelSubItems divides by it.
      orderItem.Quantity = canceledQuantity

    End If

    Return True

  End Function

  ''' <summary>
  ''' Loads the item at depth 0 and then its order at depth 1 from the session database. TryCast
  ''' makes an id that belongs to a ticket order item look like a missing item, so it is reported as
  ''' NoItemFoundWithId. The ByRef outputs are meaningful only when True is returned.
  ''' </summary>
  Private Function GetCancelationData(ByVal itemIdentifier As ItemIdentifier, ByRef order As GDTAPersist.Order, ByRef orderItem As GDTAPersist.OrderItem) As Boolean

    orderItem = TryCast(AbstractOrderItem.Retrieve(session.partner, itemIdentifier.OrderItemID _
                                                , PersistenceDepthEnum.DepthLevel_0, session.mdb), GDTAPersist.OrderItem)

    If orderItem Is Nothing Then Return False

    order = GDTAPersist.Order.Retrieve(session.partner, orderItem, PersistenceDepthEnum.DepthLevel_1, session.mdb)

    If order Is Nothing Then Return False

    Return True

  End Function

  ''' <summary>
  ''' Used by the exception path of CancelItems, so the rejection carries the caller's own id and
  ''' reservation number rather than stored values.
  ''' </summary>
  Private Function GetRejectedCancelation(ByVal itemIdentifier As ItemIdentifier, ByVal errInfo As ErrorInformation) As CancelationError

    Return New CancelationError(itemIdentifier.OrderItemID, itemIdentifier.ReservationNumber, errInfo)

  End Function


#Region "Tickets"

  ''' <summary>
  ''' Mirrors CancelItems, except that one request can yield several errors, one per ticket item. A
  ''' request counts as done when the inner call returns Nothing or an empty array, which also
  ''' covers requests declined with only a warning (a sub item, or no ticket items left to cancel).
  ''' The publication check and per-id locking behave as in CancelItems.
  ''' </summary>
  Public Overridable Function CancelTicketItems(ByVal TicketItemIdentifiers() As TicketItemIdentifier) As CancelationError() Implements IContractorService.CancelTicketItems

    Dim cancelationErrors As New List(Of CancelationError)
    Dim cancelationCount As Integer = 0

    If New GpartnerContractLock().IsPublicationRunning(session.pc.Partner_CompanyCode, session.pc.Partner_Code, session.pc.Contract_CompanyCode, session.pc.Contract_Code, session.mdb) Then
      session.Trace(GDeclaration.ELogType.WARNING, "Catalog is under publication, cancelation are postponed")
      Return Nothing
    End If

    For Each tii As TicketItemIdentifier In TicketItemIdentifiers

      Dim locked As Boolean = False

      Try
        locked = session.LockTransaction(tii.TicketOrderItemID)

        If locked Then
          session.TraceFromVendorFlow(tii.TicketOrderItemID, TicketItemIdentifiers)

          Dim ces() As CancelationError = CancelTicketItemIdentifier(tii)
          session.TraceToVendorFlow(tii.TicketOrderItemID, ces)

          If ces Is Nothing OrElse ces.Length = 0 Then

            cancelationCount += 1

          Else

            cancelationErrors.AddRange(ces)
            For Each ce As CancelationError In ces
              session.AddNewAuditLog(GDeclaration.ELogType.ERROR _
                                     , GLogMaker.GetStateWithId("Cancellation failed", ce.ItemId, ce.ErrorMessage))
            Next

          End If
        End If

      Catch ex As Exception
        ' An exception yields one UndefinedError rejection per ticket identifier in the request,
        ' built from the request rather than from stored data. A duplicate TicketItemID in the
        ' request makes Dictionary.Add in GetCancelationData throw, so that case ends up here too.
        session.AddNewAuditLog(GDeclaration.ELogType.ERROR _
                                     , GLogMaker.GetStateWithId("Cancellation failed", tii.TicketOrderItemID), ex)

        cancelationErrors.AddRange(GetRejectedCancelation(tii, GetErrorInfo(ErrorCodeEnum.UndefinedError)))

      Finally
        If locked Then session.UnlockTransaction(tii.TicketOrderItemID)
      End Try

    Next

    If cancelationCount > 0 Then
      session.AddNewAuditLog(GDeclaration.ELogType.MESSAGE _
                             , GLogMaker.GetStateWithCount("Cancellations done", cancelationCount))
    End If

    Return cancelationErrors.ToArray

  End Function

  ''' <summary>
  ''' Cancels the ticket items of one ticket order item in four steps. GetCancelationData narrows
  ''' TicketItems to the tickets not yet cancelled. CancelTicketOrderItem collects per-ticket
  ''' failures. Sub items are cancelled in proportion to the number of requested tickets. Finally,
  ''' the ticket items that did not fail are stored as a cancellation.
  ''' </summary>
  Private Function CancelTicketItemIdentifier(ByVal ticketItemIdentifier As TicketItemIdentifier) As CancelationError()

    Dim cancelationErrors As New List(Of CancelationError)

    Dim orderItem As GDTAPersist.TicketOrderItem = Nothing
    Dim order As GDTAPersist.Order = Nothing

    If Not GetCancelationData(ticketItemIdentifier, order, orderItem) Then
      Return GetRejectedCancelation(ticketItemIdentifier, GetErrorInfo(ErrorCodeEnum.NoItemFoundWithId, ticketItemIdentifier.TicketOrderItemID))
    End If

    If orderItem.IsSubItem Then
      session.AddNewAuditLog(GDeclaration.ELogType.WARNING, "Sub item can not be canceled separately")
      Return Nothing
    End If

    ' Every stored ticket item was cancelled earlier, so GetCancelationData left the list empty.
    ' This is logged as a warning rather than reported as an error.
    If orderItem.TicketItems.Count = 0 Then
      session.AddNewAuditLog(GDeclaration.ELogType.WARNING, _
                             GLogMaker.GetStateWithId("TicketItems are already canceled", orderItem.Id))
      Return Nothing
    End If

    cancelationErrors.AddRange(CancelTicketOrderItem(orderItem))

    ' The requested ticket count drives the proportional cancellation of sub items, and
    ' orderItem.Quantity still holds the booked quantity that CancelSubItems divides by. For
    ' example, 2 booked tickets with a sub item of quantity 4 and two tickets requested give 2 *
    ' CInt(4 / 2) = 4 sub units. If every ticket fails, nothing is stored and these in-memory
    ' changes are dropped.
    CancelSubItems(orderItem, ticketItemIdentifier.TicketItems.Length)

    ' Storing happens only when at least one ticket item is left without an error. Failed tickets
    ' are removed by id, so only successful ones become cancellation records. For example, 3
    ' ticket items with 1 error leave 2 to store, while 3 errors store nothing.
    If cancelationErrors.Count < orderItem.TicketItems.Count Then

      Dim ceDico As New Dictionary(Of String, CancelationError)
      For Each ce As CancelationError In cancelationErrors
        ceDico.Add(ce.ItemId, ce)
      Next

      ' ToArray takes a snapshot so that items can be removed from the live list inside the loop.
      For Each ticketItem As GDTAPersist.TicketItem In orderItem.TicketItems.ToArray
        If ceDico.ContainsKey(ticketItem.Id) Then
          orderItem.TicketItems.Remove(ticketItem)
        End If
      Next

      StoreCancelation(order, orderItem)

    End If

    Return cancelationErrors.ToArray

  End Function

  ''' <summary>
  ''' Sorts ticket items into groups. Already cancelled ones are skipped with a warning, and
  ''' integrated ones are refused with TicketItemAlreadyProduced. Those booked with identification,
  ''' holding an AC reservation number and marked successful are sent to the hook. The remaining
  ''' tickets are neither sent nor reported and stay in the list, so the caller goes on to store
  ''' them as cancelled.
  ''' </summary>
  Private Function CancelTicketOrderItem(ByVal ticketOrderItem As GDTAPersist.TicketOrderItem) As CancelationError()

    Dim filteredTicketItems As New List(Of GDTAPersist.TicketItem)
    Dim cancelationErrors As New List(Of CancelationError)
    Dim ticketItemDico As New Dictionary(Of String, GDTAPersist.TicketItem)

    For Each ticketItem As GDTAPersist.TicketItem In ticketOrderItem.TicketItems

      If ticketItem.IsCanceled Then
        session.AddNewAuditLog(GDeclaration.ELogType.WARNING, _
                               GLogMaker.GetStateWithId("TicketItem is already canceled", ticketItem.Id))
        Continue For
      End If

      If ticketItem.IntegrationStatus = GDeclaration.EIntegrationStatus.INTEGRATED Then
        cancelationErrors.Add( _
           New CancelationError(ticketItem.Id, ticketItem.ReservationNumber, GetErrorInfo(ErrorCodeEnum.TicketItemAlreadyProduced)))
        session.AddNewAuditLog(GDeclaration.ELogType.WARNING, _
                               GLogMaker.GetStateWithId("TicketItem is already produced (Gescom)", ticketItem.Id))
        Continue For
      End If

      If Not ticketItem.IsBookingWithoutIdentification _
        AndAlso Not String.IsNullOrEmpty(ticketItem.ACReservationNumber) _
        AndAlso ticketItem.SuccessfulFlag Then
        filteredTicketItems.Add(ticketItem)
        ticketItemDico.Add(ticketItem.Id, ticketItem)
      End If

    Next

    If filteredTicketItems.Count > 0 Then

      ' TicketItems is swapped to the filtered list only for the hook call and restored
      ' afterwards. The hook therefore sees just the externally booked tickets, while the caller
      ' keeps the full list for storing.
      Dim allTicketItems As List(Of GDTAPersist.TicketItem) = ticketOrderItem.TicketItems
      ticketOrderItem.TicketItems = filteredTicketItems

      Dim ces() As CancelationError = CancelTicketOrderItem_Implementation(ticketOrderItem.Id, ticketOrderItem)
      If ces IsNot Nothing Then
        For Each ce As CancelationError In ces
          ' Errors are rebuilt with the stored ticket item's reservation number. An error whose
          ' ItemId was not among the tickets sent is dropped.
          If ticketItemDico.ContainsKey(ce.ItemId) Then
            Dim ticketItem As GDTAPersist.TicketItem = ticketItemDico(ce.ItemId)
            cancelationErrors.Add(New CancelationError(ticketItem.Id, ticketItem.ReservationNumber, ce.ErrorCode, ce.ErrorMessage))
            ticketItem = Nothing
          End If
        Next
      End If

      ticketOrderItem.TicketItems = allTicketItems

    End If

    Return cancelationErrors.ToArray

  End Function

  ''' <summary>
  ''' Besides loading the ticket order item and its order, this requires the request to name every
  ''' ticket item stored under the order item, cancelled ones included. For example, with T1 and T2
  ''' stored and T2 already cancelled, a request for {T1, T2} succeeds and leaves TicketItems =
  ''' [T1], while a request for {T1} fails. Requested ids that are not stored are ignored, and
  ''' requested reservation numbers are not compared.
  ''' </summary>
  Private Function GetCancelationData(ByVal ticketItemIdentifier As TicketItemIdentifier, ByRef order As GDTAPersist.Order, ByRef ticketOrderItem As GDTAPersist.TicketOrderItem) As Boolean

    ticketOrderItem = TryCast(AbstractOrderItem.Retrieve(session.partner, ticketItemIdentifier.TicketOrderItemID _
                                                , PersistenceDepthEnum.DepthLevel_0, session.mdb), GDTAPersist.TicketOrderItem)

    If ticketOrderItem Is Nothing Then Return False

    order = GDTAPersist.Order.Retrieve(session.partner, ticketOrderItem, PersistenceDepthEnum.DepthLevel_1, session.mdb)

    If order Is Nothing Then Return False

    Dim identifierDico As New Dictionary(Of String, TicketIdentifier)
    For Each id As TicketIdentifier In ticketItemIdentifier.TicketItems
      identifierDico.Add(id.TicketItemID, id)
    Next

    Dim ticketItems As New List(Of GDTAPersist.TicketItem)

    For Each ti As GDTAPersist.TicketItem In ticketOrderItem.TicketItems

      If Not identifierDico.ContainsKey(ti.Id) Then Return False

      If Not ti.IsCanceled Then
        ticketItems.Add(ti)
      End If

    Next

    ticketOrderItem.TicketItems = ticketItems

    Return True

  End Function

  ''' <summary>
  ''' Cancels each linked sub item in proportion to the main item: canceledQuantity times the sub
  ''' item's quantity divided by mainItem.Quantity, rounded by CInt. mainItem.Quantity must still
  ''' hold the booked quantity when this runs. Changes are made to the in-memory sub items, which
  ''' StoreCancelation later persists with the main item. Failures are logged as warnings and
  ''' returned, but both callers ignore the returned array.
  ''' </summary>
  Private Function CancelSubItems(ByVal mainItem As AbstractOrderItem, ByVal canceledQuantity As Integer) As CancelationError()

    Dim cancelErrors As New List(Of CancelationError)

    For Each item As AbstractOrderItem In mainItem.OrderItems

      ' CInt rounds half to even, so uneven ratios are approximated. A sub quantity of 5 on a main
      ' quantity of 4 gives CInt(1.25) = 1 per cancelled unit, and a ratio of 2.5 would round to
      ' 2.
      Dim count As Integer = canceledQuantity * CInt(item.Quantity / mainItem.Quantity)

      If TypeOf item Is GDTAPersist.OrderItem Then

        Dim oi As GDTAPersist.OrderItem = CType(item, GDTAPersist.OrderItem)
        Dim ce As CancelationError = Nothing
        If Not CancelOrderItem(oi, count, ce) Then cancelErrors.Add(ce)

      ElseIf TypeOf item Is GDTAPersist.TicketOrderItem Then

        Dim toi As GDTAPersist.TicketOrderItem = CType(item, GDTAPersist.TicketOrderItem)

        ' For ticket sub items, count selects that many not-yet-cancelled tickets in stored order.
        ' The rest are dropped from the in-memory list, so they are neither cancelled nor stored.
        ' If fewer are available, a warning records found versus expected and the shorter list is
        ' used.
        Dim ticketItems As New List(Of GDTAPersist.TicketItem)
        For Each ti As GDTAPersist.TicketItem In toi.TicketItems
          If Not ti.IsCanceled Then
            ticketItems.Add(ti)
            If ticketItems.Count = count Then Exit For
          End If
        Next
        toi.TicketItems = ticketItems

        If ticketItems.Count < count Then session.AddNewAuditLog(GDeclaration.ELogType.WARNING _
                                                                 , GLogMaker.GetStateWithExpected("Not enough cancelable additionnal ticket items can be found", ticketItems.Count.ToString, count.ToString))
        cancelErrors.AddRange(CancelTicketOrderItem(toi))

      End If

    Next

    For Each ce As CancelationError In cancelErrors
      session.AddNewAuditLog(GDeclaration.ELogType.WARNING _
                             , GLogMaker.GetStateWithId("Cancellation of sub item failed", ce.ItemId, ce.ErrorMessage))
    Next

    Return cancelErrors.ToArray

  End Function

  ''' <summary>
  ''' Runs in one database transaction. Each item, the main one first and then its sub items, is
  ''' marked through its stored row and turned in memory into a new cancel record. The source order
  ''' object is then added again as a new order that points to the original through CanceledId. Any
  ''' step returning False ends the transaction with False and throws.
  ''' </summary>
  Private Sub StoreCancelation(ByVal order As GDTAPersist.Order, ByVal item As AbstractOrderItem)

    Dim successFlag As Boolean = True
    session.mdb.BeginTransaction()

    successFlag = StoreCancelationItem(item)

    If successFlag Then
      For Each it As AbstractOrderItem In item.OrderItems
        successFlag = StoreCancelationItem(it)
        If Not successFlag Then Exit For
      Next
    End If

    If successFlag Then

      ' CanceledId has to be taken before Id is replaced, because it is the link to the cancelled
      ' order. The item list is cleared and only the cancelled item, with its sub items, is added
      ' back, so other items of the original order do not appear in the cancellation order.
      order.CanceledId = order.Id

      With order
        .Id = Guid.NewGuid.ToString
        .Date = Now
        .OrderItems.Clear()
        .OrderItems.Add(item)
      End With

      successFlag = GDTAPersist.Order.AddNew(session.partner, session.pc, order, session.mdb, False)

    End If

    ' The final flag decides the transaction outcome for every write above, including the per-item
    ' update calls.
    session.mdb.EndTransaction(successFlag)

    If Not successFlag Then
      ' The log reads the last error from the global error holder, while the thrown exception
      ' carries only a generic message.
      session.AddNewAuditLog(GDeclaration.ELogType.ERROR, _
                             String.Format("Persistence failed {0} {1}", GGlobal.GB.Error.message.Message, GGlobal.GB.Error.System))
      Throw New Exception("Persistence failed")
    End If

  End Sub

  ''' <summary>
  ''' For an order item, UpdateCancelationData is called with the original id and oi.Quantity, which
  ''' at this point is the cancelled amount. The object then gets CanceledQuantity 0 and an OK
  ''' error, so the inserted record reads as a plain cancel line. Every item then gets a new id,
  ''' NOT_INTEGRATED status, the CANCEL operation and a negated unit price; for example, 25.00
  ''' becomes -25.00.
  ''' </summary>
  Private Function StoreCancelationItem(ByRef item As AbstractOrderItem) As Boolean

    If TypeOf item Is GDTAPersist.OrderItem Then

      Dim oi As GDTAPersist.OrderItem = CType(item, GDTAPersist.OrderItem)
      If Not GDTAPersist.OrderItem.UpdateCancelationData(session.partner, oi.Id, oi.Quantity _
                                             , session.mdb, False) Then Return False
      oi.CanceledQuantity = 0
      oi.ErrorCode = GetErrorInfo(ErrorCodeEnum.OK).ErrorCode
      oi.ErrorMessage = GetErrorInfo(ErrorCodeEnum.OK).ErrorMessage
      oi = Nothing

    ElseIf TypeOf item Is GDTAPersist.TicketOrderItem Then

      ' UpdateCancelationData is called with each ticket's id before that id is replaced below, so
      ' these steps must stay in this order. Afterwards the ticket object gets a new id and
      ' IsCanceled False, ready to be inserted as a cancel record.
      For Each ti As GDTAPersist.TicketItem In CType(item, GDTAPersist.TicketOrderItem).TicketItems
        If Not GDTAPersist.TicketItem.UpdateCancelationData(session.partner, ti.Id _
                                                , session.mdb, False) Then Return False
        With ti
          .Id = Guid.NewGuid.ToString
          .IsCanceled = False
          .ErrorCode = GetErrorInfo(ErrorCodeEnum.OK).ErrorCode
          .ErrorMessage = GetErrorInfo(ErrorCodeEnum.OK).ErrorMessage
        End With
      Next

    End If

    With item
      .Id = Guid.NewGuid.ToString
      .IntegrationStatus = GDeclaration.EIntegrationStatus.NOT_INTEGRATED
      .OperationType = GDeclaration.EOperationType.CANCEL
      .TicketPrice = Decimal.Negate(.TicketPrice)
    End With

    Return True

  End Function

  ''' <summary>
  ''' Builds one rejection per ticket identifier in the request, using the requested ids and
  ''' reservation numbers, so the caller gets an entry for every ticket it asked to cancel. An empty
  ''' request list yields an empty array.
  ''' </summary>
  Private Function GetRejectedCancelation(ByVal ticketItemIdentifier As TicketItemIdentifier, ByVal errInfo As ErrorInformation) As CancelationError()

    Dim errors As New List(Of CancelationError)

    For Each tii As TicketIdentifier In ticketItemIdentifier.TicketItems
      errors.Add(New CancelationError(tii.TicketItemID, tii.ReservationNumber, errInfo))
    Next

    Return errors.ToArray

  End Function

#End Region

#End Region


#Region "Permissions"

  ''' <summary>
  ''' The serial number itself serves as the request id for tracing and for the hook, so repeated
  ''' lookups of the same permission share a trace id. A Nothing result is a normal outcome and is
  ''' logged as a message rather than an error.
  ''' </summary>
  Public Overridable Function GetPermission(ByVal permissionSerialNumber As String) As Permission Implements IContractorService.GetPermission

    session.TraceFromVendorFlow(permissionSerialNumber, permissionSerialNumber)
    Dim p As Permission = GetPermission_Implementation(permissionSerialNumber, permissionSerialNumber)
    session.TraceToVendorFlow(permissionSerialNumber, p)

    If p Is Nothing Then
      session.AddNewAuditLog(GDeclaration.ELogType.MESSAGE, GLogMaker.GetStateWithId("No permission found", permissionSerialNumber))
    Else
      session.AddNewAuditLog(GDeclaration.ELogType.MESSAGE, GLogMaker.GetStateWithId("Permission sent", permissionSerialNumber))
    End If

    Return p

  End Function

  ''' <summary>
  ''' A Nothing result and an empty array are treated alike and logged as no permission found.
  ''' Whichever of them the hook returned is passed back unchanged.
  ''' </summary>
  Public Overridable Function GetPermissions(ByVal Identification As Identification, ByVal StartDate As Date, ByVal StartDateSpecified As Boolean, ByVal EndDate As Date, ByVal EndDateSpecified As Boolean, ByVal OnlyValidOnes As Boolean) As Permission() Implements IContractorService.GetPermissions

    Dim requestId As String = Guid.NewGuid.ToString
    session.TraceFromVendorFlow(requestId, Identification)
    Dim permissions() As Permission = GetPermissions_Implementation(requestId, Identification, StartDate, StartDateSpecified, EndDate, EndDateSpecified, OnlyValidOnes)
    session.TraceToVendorFlow(requestId, permissions)
    If permissions Is Nothing OrElse permissions.Length = 0 Then
      session.AddNewAuditLog(GDeclaration.ELogType.MESSAGE, _
                             "No permission found")
    Else
      session.AddNewAuditLog(GDeclaration.ELogType.MESSAGE, _
                         GLogMaker.GetStateWithCount("Permissions sent", permissions.Length))
    End If


    Return permissions

  End Function

#End Region


#Region "Identifications"

  ''' <summary>
  ''' Uses the same pattern as the permission methods, logging each error by the identification's
  ''' ToString. The done count is input length minus error count, so 3 identifications with 1 error
  ''' log 2.
  ''' </summary>
  Public Overridable Function UnblockIdentifications(ByVal Identifications() As Identification) As IdentificationError() Implements IContractorService.UnblockIdentifications

    Dim requestId As String = Guid.NewGuid.ToString
    session.TraceFromVendorFlow(requestId, Identifications)

    Dim errors() As IdentificationError = UnblockIdentifications_Implementation(requestId, Identifications)
    Dim count As Integer = Identifications.Length - errors.Length

    session.TraceToVendorFlow(requestId, errors)

    If errors.Length > 0 Then

      session.TraceToVendorFlow(requestId, errors)

      For Each ie As IdentificationError In errors
        session.AddNewAuditLog(GDeclaration.ELogType.ERROR, _
                               GLogMaker.GetStateWithId("Unblocking failed", ie.Identification.ToString, ie.ErrorMessage))
      Next

    End If

    If count > 0 Then
      session.AddNewAuditLog(GDeclaration.ELogType.MESSAGE _
                          , GLogMaker.GetStateWithCount("Unblocking done", count))
    End If

    Return errors

  End Function

  ''' <summary>
  ''' Mirrors UnblockIdentifications for blocking call items, with blocking messages in the log.
  ''' </summary>
  Public Overridable Function BlockIdentifications(ByVal BlockIdentificationCallItems() As BlockIdentificationCallItem) As IdentificationError() Implements IContractorService.BlockIdentifications

    Dim requestId As String = Guid.NewGuid.ToString
    session.TraceFromVendorFlow(requestId, BlockIdentificationCallItems)

    Dim errors() As IdentificationError = BlockIdentifications_Implementation(requestId, BlockIdentificationCallItems)
    Dim count As Integer = BlockIdentificationCallItems.Length - errors.Length

    session.TraceToVendorFlow(requestId, errors)

    If errors.Length > 0 Then

      session.TraceToVendorFlow(requestId, errors)

      For Each ie As IdentificationError In errors
        session.AddNewAuditLog(GDeclaration.ELogType.ERROR _
                               , GLogMaker.GetStateWithId("Blocking failed", ie.Identification.ToString, ie.ErrorMessage))
      Next

    End If

    If count > 0 Then
      session.AddNewAuditLog(GDeclaration.ELogType.MESSAGE _
                          , GLogMaker.GetStateWithCount("Blocking done", count))
    End If

    Return errors

  End Function

#End Region


#Region "OrderConsumptionStatus"

  ''' <summary>
  ''' Returns one status per requested identifier. Identifiers that cannot be found, or whose
  ''' reservation id differs, get NOT_FOUND or INVALID at once. Those with an AC reservation, or
  ''' modified ones whose main identifier has one, are collected for a single hook call. The rest
  ''' get a status derived from their integration state. Because early answers are added first, the
  ''' output order can differ from the input order.
  ''' </summary>
  Public Overridable Function CheckOrderConsumptionStatus(ByVal ConsumptionIdentifierList() As GWSDTACommon.ConsumptionIdentifier) As ConsumptionItem() Implements IContractorService.CheckOrderConsumptionStatus

    Dim consumptionItems As New List(Of ConsumptionItem)
    Dim requestId As String = Guid.NewGuid.ToString

    ' goodCiDico holds the identifier actually queried, keyed by its ticket item id, so repeats
    ' collapse into one query. goodCis keeps every accepted request item. distinctCiIds maps each
    ' accepted ticket item id to the id whose result answers it.
    Dim goodCiDico As New Dictionary(Of String, GDTAPersist.ConsumptionIdentifier)
    Dim goodCis As New List(Of GDTAPersist.ConsumptionIdentifier)
    Dim distinctCiIds As New Dictionary(Of String, String)
    session.TraceFromVendorFlow(requestId, ConsumptionIdentifierList)

    For Each ci As GWSDTACommon.ConsumptionIdentifier In ConsumptionIdentifierList
      Dim consumptionIdentifier As GDTAPersist.ConsumptionIdentifier = GDTAPersist.ConsumptionIdentifier.Retrieve(session.partner, ci.TicketItemId, session.mdb)

      If consumptionIdentifier Is Nothing Then
        session.AddNewAuditLog(GDeclaration.ELogType.WARNING, _
                               GLogMaker.GetStateWithId(GetErrorInfo(ErrorCodeEnum.NoItemFoundWithId).ErrorMessage, _
                                                        ci.TicketItemId))
        consumptionItems.Add(New ConsumptionItem(ci.TicketItemId, ci.ReservationId, PermissionStatusEnum.NOT_FOUND))
        Continue For
      End If

      ' A known ticket item quoted with a different reservation id is reported INVALID rather than
      ' NOT_FOUND.
      If consumptionIdentifier.ReservationId <> ci.ReservationId Then
        session.AddNewAuditLog(GDeclaration.ELogType.WARNING, _
                               GLogMaker.GetStateWithId(GetErrorInfo(ErrorCodeEnum.NoItemFoundWithReservationId).ErrorMessage, _
                                                        ci.ReservationId))
        consumptionItems.Add(New ConsumptionItem(ci.TicketItemId, ci.ReservationId, PermissionStatusEnum.INVALID))
        Continue For
      End If

      With consumptionIdentifier

        ' Identifiers with their own AC reservation are queried and answered under their own
        ' ticket item id.
        If Not String.IsNullOrEmpty(.ACReservationId) Then
          distinctCiIds(.TicketItemId) = .TicketItemId
          goodCiDico(consumptionIdentifier.TicketItemId) = consumptionIdentifier
          goodCis.Add(consumptionIdentifier)

        ElseIf (.IntegrationStatus = GDeclaration.EIntegrationStatus.MODIFIED) AndAlso _
               (.MainIdentifier IsNot Nothing) AndAlso _
               Not String.IsNullOrEmpty(.MainIdentifier.ACReservationId) Then
          ' A modified identifier is answered through its main identifier. For example, if A and B
          ' are both modified with main identifier M, then distinctCiIds(A) = M and
          ' distinctCiIds(B) = M, and a single query for M supplies the permission status for
          ' both.
          distinctCiIds(.TicketItemId) = .MainIdentifier.TicketItemId
          goodCiDico(.MainIdentifier.TicketItemId) = .MainIdentifier
          goodCis.Add(consumptionIdentifier)

        Else
          ' Identifiers with no usable AC reservation, either their own or their main
          ' identifier's, never reach the hook.
          consumptionItems.Add(GetNotControlledConsumptionStatus(consumptionIdentifier))

        End If

      End With

    Next

    If goodCiDico.Count > 0 Then

      Dim filteredCis As New List(Of GDTAPersist.ConsumptionIdentifier)(goodCiDico.Values)
      Dim items() As GWSDTACommon.ConsumptionItem = CheckIdentifiersConsumptionStatus_Implementation(requestId, filteredCis)
      Dim itemDico As New Dictionary(Of String, GWSDTACommon.ConsumptionItem)

      If items IsNot Nothing Then
        For Each item As GWSDTACommon.ConsumptionItem In items
          itemDico(item.TicketItemId) = item
        Next
      End If

      ' Each accepted item looks up the result of its mapped id. A missing result is logged with
      ' TicketConsumptionNotFound and reported NOT_FOUND. A ticket item id requested twice has one
      ' mapping but two entries in goodCis, so both entries get the same answer.
      For Each ci As GDTAPersist.ConsumptionIdentifier In goodCis
        If itemDico.ContainsKey(distinctCiIds(ci.TicketItemId)) Then
          consumptionItems.Add(New ConsumptionItem(ci.TicketItemId, ci.ReservationId, _
                                                   itemDico(distinctCiIds(ci.TicketItemId)).Permission))
        Else
          session.AddNewAuditLog(GDeclaration.ELogType.WARNING, _
                               GLogMaker.GetStateWithId(GetErrorInfo(ErrorCodeEnum.TicketConsumptionNotFound).ErrorMessage, _
                                                        distinctCiIds(ci.TicketItemId)))
          consumptionItems.Add(New ConsumptionItem(ci.TicketItemId, ci.ReservationId, _
                                                   PermissionStatusEnum.NOT_FOUND))
        End If

      Next

    End If

    session.TraceToVendorFlow(requestId, consumptionItems)
    session.AddNewAuditLog(GDeclaration.ELogType.MESSAGE, _
                           GLogMaker.GetStateWithCount("Status sent", consumptionItems.Count))

    Return consumptionItems.ToArray

  End Function

  ''' <summary>
  ''' Used for identifiers without a usable AC reservation. NOT_INTEGRATED and MODIFIED map to
  ''' NOT_FOUND; INTEGRATED and any other state map to INVALID.
  ''' </summary>
  Private Function GetNotControlledConsumptionStatus(ByVal identifier As GDTAPersist.ConsumptionIdentifier) As ConsumptionItem

    With identifier

      Select Case .IntegrationStatus
        Case GDeclaration.EIntegrationStatus.NOT_INTEGRATED
          Return New ConsumptionItem(.TicketItemId, .ReservationId, PermissionStatusEnum.NOT_FOUND)

        Case GDeclaration.EIntegrationStatus.INTEGRATED
          Return New ConsumptionItem(.TicketItemId, .ReservationId, PermissionStatusEnum.INVALID)

        Case GDeclaration.EIntegrationStatus.MODIFIED
          Return New ConsumptionItem(.TicketItemId, .ReservationId, PermissionStatusEnum.NOT_FOUND)

        Case Else
          Return New ConsumptionItem(.TicketItemId, .ReservationId, PermissionStatusEnum.INVALID)

      End Select

    End With

  End Function

#End Region

#Region "CheckOnlineStatus"

  ''' <summary>
  ''' Unlike the other hook-based entry points, this one writes no incoming trace, only the answer.
  ''' The log level follows how many access locations report online: all of them gives a message,
  ''' none gives a warning, and a mix gives a plain message. For an empty array, online equals the
  ''' length 0, so the first branch logs the system as online.
  ''' </summary>
  Public Overridable Function CheckOnlineStatus() As AccessLocationItem() Implements IContractorService.CheckOnlineStatus

    Dim requestId As String = Guid.NewGuid.ToString
    Dim items() As AccessLocationItem = CheckOnlineStatus_Implementation(requestId)


    session.TraceToVendorFlow(requestId, items)

    Dim online As Integer = 0

    For Each i As AccessLocationItem In items
      If i.SystemOnlineFlag Then online += 1
    Next

    If online = items.Length Then
      session.AddNewAuditLog(GDeclaration.ELogType.MESSAGE, "Status sent, system is online")
    ElseIf online = 0 Then
      session.AddNewAuditLog(GDeclaration.ELogType.WARNING, "Status sent, system is offline")
    Else
      session.AddNewAuditLog(GDeclaration.ELogType.MESSAGE, "Status sent")
    End If

    Return items

  End Function

#End Region


#Region "BookOrders"

  ' This method is awaken from the web service, through the GWS class
  Public Overridable Function BookOrders(ByVal OrderInformations() As OrderInformation) As OrderConfirmation() Implements IContractorService.BookOrders

    ' Orders are booked one by one, each under a lock on the contract-qualified order id. Orders
    ' whose lock cannot be obtained are left out of the result without an error. An exception
    ' empties the confirmation list and ends the loop, and the final check then raises it as a
    ' SOAP server fault. The publication check returns Nothing, and so does a call in which
    ' nothing was booked and nothing threw.
    Dim oc As New List(Of OrderConfirmation)

    If New GpartnerContractLock().IsPublicationRunning(session.pc.Partner_CompanyCode, session.pc.Partner_Code, session.pc.Contract_CompanyCode, session.pc.Contract_Code, session.mdb) Then
      session.Trace(GDeclaration.ELogType.WARNING, "Catalog is under publication, booking are postponed")
      Return Nothing
    End If

    Dim globalException As Boolean = False
    Dim globalExceptionContent As Exception = Nothing
    For Each orderInfo As OrderInformation In OrderInformations
      ' Prefixing the contract code keeps lock and trace ids distinct per contract; contract C1
      ' and order 42 give C1-42.
      Dim id As String = session.pc.Contract_Code.Value & "-" & orderInfo.Order.Id
      Dim locked As Boolean = False

      Try

        locked = session.LockTransaction(id)

        If locked Then

          session.TraceFromVendorFlow(id, orderInfo)

          Dim toc As OrderConfirmation = BookOrder(orderInfo)
          session.TraceToVendorFlow(id, toc)

          oc.Add(toc)

        End If

      Catch ex As Exception
        ' Only one exception is kept; the loop exits right after it, so no later exception can
        ' replace it.
        globalExceptionContent = ex
        session.AddNewAuditLog(GDeclaration.ELogType.WARNING _
                               , GLogMaker.GetStateWithId("Transaction failed", orderInfo.Order.Id), globalExceptionContent)

        oc = New List(Of OrderConfirmation)

        'If we get a technical error in the loop, we reject the whole booking with an exception,
        'but we cannot do it now, as there could be file to store, and for files
        'we can not do transaction management
        globalException = True

      Finally

        If locked Then session.UnlockTransaction(id)

      End Try

      If globalException Then Exit For

    Next

    If oc.Count = 0 Then

      ' The exception's message is passed on inside a SOAP server fault, so the caller receives a
      ' fault instead of an empty or partial answer.
      If globalExceptionContent IsNot Nothing Then Throw New System.Web.Services.Protocols.SoapException(globalExceptionContent.Message, New System.Xml.XmlQualifiedName("serverFaultCode"))
      Return Nothing

    Else

      Return oc.ToArray

    End If

  End Function

  ''' <summary>
  ''' Booking is idempotent per order id. If an order with this id is stored and none of its
  ''' top-level order items or their ticket items carries a non-zero error code, the stored
  ''' confirmation is returned without rebooking; a stored order with no items counts as booked too.
  ''' Otherwise the request is validated, converted, booked and stored, so a previously failed order
  ''' is booked again under the same id.
  ''' </summary>
  Private Function BookOrder(ByVal orderInformation As OrderInformation) As OrderConfirmation

    Dim tmpOrder As GDTAPersist.Order = GDTAPersist.Order.Retrieve(session.pc, orderInformation.Order.Id, PersistenceDepthEnum.DepthLevel_0, session.mdb)

    If tmpOrder IsNot Nothing Then
      Dim IsAlreadyBooked As Boolean = True
      For Each item As AbstractOrderItem In tmpOrder.OrderItems

        ' Only exact runtime types are checked here, so an item of a derived type cannot mark the
        ' order as failed.
        If item.[GetType]() Is GetType(GDTAPersist.OrderItem) AndAlso DirectCast(item, GDTAPersist.OrderItem).ErrorCode <> 0 Then
          IsAlreadyBooked = False
        End If

        If item.[GetType]() Is GetType(GDTAPersist.TicketOrderItem) Then
          Dim toi As GDTAPersist.TicketOrderItem = DirectCast(item, GDTAPersist.TicketOrderItem)
          For Each ti As GDTAPersist.TicketItem In toi.TicketItems

            If ti.ErrorCode <> 0 Then
              IsAlreadyBooked = False
            End If
          Next
        End If
      Next


      If IsAlreadyBooked Then
        session.AddNewAuditLog(GDeclaration.ELogType.WARNING _
                               , GLogMaker.GetStateWithId("Transaction already booked", orderInformation.Order.Id))
        Return GetAlreadyBookedOrderConfirmation(tmpOrder)

      End If
    End If

    ' A validation failure returns a rejection for every item in the request, and nothing is
    ' stored.
    Dim orderError As OrderError = IsOrderValid(orderInformation)

    If Not orderError.SuccessfulFlag Then

      session.AddNewAuditLog(GDeclaration.ELogType.ERROR _
                             , GLogMaker.GetStateWithId("Transaction rejected", orderInformation.Order.Id _
                                                        , orderError.ErrorMessage))
      Return GetRejectedOrderConfirmation(orderInformation, orderError)

    End If

    Dim contactWrappers As New List(Of ContactWrapper)
    Dim order As GDTAPersist.Order = GetPersistOrder(orderInformation, contactWrappers)
    ' GetFlatOrderItems passes main items and their sub items in one list, so sub items are
    ' confirmed or sent to the hook just like main items.
    BookOrderItems(order.Id, GetSellerId(orderInformation), GetFlatOrderItems(order))
    ' Storing comes after booking, so the confirmations and reservation numbers set during booking
    ' are persisted with the order. A storage failure throws, and BookOrders turns it into a fault
    ' for the whole call.
    StoreData(order, contactWrappers)

    Return GetOrderConfirmation(order)

  End Function

  ''' <summary>
  ''' All contact wrappers are stored before the order, inside the same transaction. The first
  ''' failing step skips the rest, ends the transaction with False and throws, so a failed order
  ''' leaves none of its contacts or items written.
  ''' </summary>
  Private Sub StoreData(ByVal order As GDTAPersist.Order, ByVal contactWrappers As List(Of ContactWrapper))

    Dim successFlag As Boolean = True
    session.mdb.BeginTransaction()

    For Each cw As ContactWrapper In contactWrappers
      successFlag = cw.Store(session.mdb)
      If Not successFlag Then Exit For
    Next

    If successFlag Then successFlag = GDTAPersist.Order.AddNew(session.partner, session.pc, order, session.mdb, False)
    session.mdb.EndTransaction(successFlag)

    If Not successFlag Then
      session.Trace(GDeclaration.ELogType.ERROR, String.Format("Persistence failed {0} {1}", GGlobal.GB.Error.message.Message, GGlobal.GB.Error.System))
      Throw New Exception("Persistence failed")
    End If

  End Sub

  ''' <summary>
  ''' Builds confirmations for every main item and its sub items, then counts failures at ticket
  ''' level for ticket order items and at item level otherwise. If anything failed, the transaction
  ''' is logged as failed with the message of the last failing entry. The confirmation is returned
  ''' either way, so partial success reaches the caller item by item.
  ''' </summary>
  Private Function GetOrderConfirmation(ByVal order As GDTAPersist.Order) As OrderConfirmation

    Dim itemErrorCount As Integer = 0
    Dim itemCount As Integer = 0
    Dim itemErrorMessage As String = ""

    Dim orderConfirmation As New OrderConfirmation

    With orderConfirmation
      .TransactionContactID = GetContactId(order.ContactId)
      .OrderID = order.Id

      Dim itemConfirms As New List(Of AbstractOrderItemConfirmation)

      For Each item As AbstractOrderItem In order.OrderItems
        itemConfirms.Add(GetConfirmation(item))

        For Each subItem As AbstractOrderItem In item.OrderItems
          itemConfirms.Add(GetConfirmation(subItem))
        Next

      Next
      .OrderItemConfirmations = itemConfirms.ToArray
    End With

    For Each ic As AbstractOrderItemConfirmation In orderConfirmation.OrderItemConfirmations
      If TypeOf ic Is TicketOrderItemConfirmation Then
        Dim toic = CType(ic, TicketOrderItemConfirmation)
        For Each tic As TicketItemConfirmation In toic.TicketItemConfirmations

          If Not tic.OrderError.SuccessfulFlag Then
            itemErrorCount = itemErrorCount + 1
            itemErrorMessage = tic.OrderError.ErrorMessage
          End If
          itemCount = itemCount + 1

        Next

      ElseIf TypeOf ic Is OrderItemConfirmation Then
        Dim oic = CType(ic, OrderItemConfirmation)

        If Not oic.OrderError.SuccessfulFlag Then
          itemErrorCount = itemErrorCount + 1
          itemErrorMessage = oic.OrderError.ErrorMessage
        End If
        itemCount = itemCount + 1

      End If
    Next

    If itemErrorCount = 0 Then
      session.AddNewAuditLog(GDeclaration.ELogType.MESSAGE _
                          , GLogMaker.GetStateWithId("Transaction done", order.Id))
    Else
      session.AddNewAuditLog(GDeclaration.ELogType.ERROR _
                          , GLogMaker.GetStateWithId("Transaction failed", order.Id, itemErrorMessage))
    End If

    Return orderConfirmation

  End Function

  ''' <summary>
  ''' Plain order items, and ticket order items of the two BIS order types, are confirmed OK here
  ''' with fresh reservation numbers. Every other ticket order item is gathered for one hook call.
  ''' Exact type is tested before OrderType, and an item matching neither is left untouched. With
  ''' nothing gathered, the hook is not called.
  ''' </summary>
  Private Sub BookOrderItems(ByVal orderId As String, ByVal sellerId As String, ByVal orderItems As List(Of AbstractOrderItem))

    Dim ticketOrderItems As New List(Of GDTAPersist.TicketOrderItem)

    For Each item As AbstractOrderItem In orderItems

      If item.GetType() Is GetType(GDTAPersist.OrderItem) Then
        SetConfirmation(CType(item, GDTAPersist.OrderItem), GetErrorInfo(ErrorCodeEnum.OK))

      ElseIf item.OrderType = GDeclaration.EOrderType.TICKET_GESCOM_BIS Then
        SetConfirmations(CType(item, GDTAPersist.TicketOrderItem), GetErrorInfo(ErrorCodeEnum.OK))

      ElseIf item.OrderType = GDeclaration.EOrderType.TICKET_DEPOT_BIS Then
        SetConfirmations(CType(item, GDTAPersist.TicketOrderItem), GetErrorInfo(ErrorCodeEnum.OK))

      ElseIf item.GetType() Is GetType(GDTAPersist.TicketOrderItem) Then

        ticketOrderItems.Add(CType(item, GDTAPersist.TicketOrderItem))
      End If
    Next

    If ticketOrderItems.Count > 0 Then
      ' this is done to avoid having a transaction open during a long period of time
      Dim id As String = session.pc.Contract_Code.Value & "-" & orderId
      ' The request id matches the lock id that BookOrders took for this order, so the hook's work
      ' can be tied to the same trace.
      BookTicketOrderItems_Implementation(id, orderId, sellerId, ticketOrderItems)

    End If

  End Sub

  ''' <summary>
  ''' Flattens exactly one level, matching IsOrderValid, which rejects deeper nesting.
  ''' </summary>
  Private Function GetFlatOrderItems(ByVal order As GDTAPersist.Order) As List(Of AbstractOrderItem)
    Dim flatOrderItems As New List(Of AbstractOrderItem)
    For Each item As AbstractOrderItem In order.OrderItems
      flatOrderItems.Add(item)
      For Each subItem As AbstractOrderItem In item.OrderItems
        flatOrderItems.Add(subItem)
      Next
    Next
    Return flatOrderItems

  End Function

  ''' <summary>
  ''' Prefers the B2B code stored among the order contact's attributes, but only when that contact
  ''' is a B2BContact. Otherwise it falls back to the seller's ticket seller id, and to an empty
  ''' string when neither exists. The first matching attribute wins.
  ''' </summary>
  Private Function GetSellerId(ByVal orderInfo As OrderInformation) As String

    Dim b2bCode As String = ""
    Dim order As GWSDTACommon.Order = orderInfo.Order

    If order.Contact IsNot Nothing AndAlso TypeOf order.Contact Is B2BContact AndAlso _
       order.Contact.Attributes IsNot Nothing Then

      For Each attribute As ContactAttribute In order.Contact.Attributes
        If attribute.AttributeKey = "G7B2BCODE" Then
          b2bCode = attribute.AttributeValue
          Exit For
        End If
      Next

    End If

    order = Nothing

    If String.IsNullOrEmpty(b2bCode) AndAlso orderInfo.Seller IsNot Nothing Then
      b2bCode = orderInfo.Seller.TicketSellerID
    End If

    Return b2bCode

  End Function

  ''' <summary>
  ''' Dispatches on the exact runtime type. Other types give Nothing, which GetOrderConfirmation
  ''' passes over when counting failures.
  ''' </summary>
  Private Function GetConfirmation(ByVal item As AbstractOrderItem) As AbstractOrderItemConfirmation
    If item.GetType Is GetType(GDTAPersist.OrderItem) Then
      Return GetConfirmation(CType(item, GDTAPersist.OrderItem))
    ElseIf item.GetType Is GetType(GDTAPersist.TicketOrderItem) Then
      Return GetConfirmation(CType(item, GDTAPersist.TicketOrderItem))
    Else
      Return Nothing
    End If
  End Function

  Private Function GetConfirmation(ByVal orderItem As GDTAPersist.OrderItem) As OrderItemConfirmation

    Return New OrderItemConfirmation With { _
                                            .ContactID = GetContactId(orderItem.ContactId), _
                                            .OrderItemID = orderItem.Id, _
                                            .OrderError = New OrderError(orderItem.SuccessfulFlag, orderItem.ErrorCode, orderItem.ErrorMessage), _
                                            .ReservationNumber = orderItem.ReservationNumber _
                                            }

  End Function

  ''' <summary>
  ''' The ticket order item carries no error of its own; its outcome is the set of its ticket
  ''' confirmations.
  ''' </summary>
  Private Function GetConfirmation(ByVal ticketOrderItem As GDTAPersist.TicketOrderItem) As TicketOrderItemConfirmation

    Dim toic As New TicketOrderItemConfirmation With { _
                                                        .ContactID = GetContactId(ticketOrderItem.ContactId), _
                                                        .TicketOrderItemID = ticketOrderItem.Id _
                                                        }

    Dim ticList As New List(Of TicketItemConfirmation)

    For Each ti As GDTAPersist.TicketItem In ticketOrderItem.TicketItems
      ticList.Add(GetConfirmation(ti))
    Next

    toic.TicketItemConfirmations = ticList.ToArray

    Return toic

  End Function

  Private Function GetConfirmation(ByVal ticketItem As GDTAPersist.TicketItem) As TicketItemConfirmation

    Return New TicketItemConfirmation With { _
                                            .ContactID = GetContactId(ticketItem.ContactId), _
                                            .TicketItemID = ticketItem.Id, _
                                            .OrderError = New OrderError(ticketItem.SuccessfulFlag, ticketItem.ErrorCode, ticketItem.ErrorMessage), _
                                            .ReservationNumber = ticketItem.ReservationNumber _
                                            }

  End Function

  ''' <summary>
  ''' Copies the order header and builds persistence items for each main item and its direct sub
  ''' items. Each contact goes through a ContactWrapper, which resolves its id and registers new or
  ''' changed contacts in contactWrappers for StoreData to write. Sub items use the main item's
  ''' stored quantity as a multiplier, so their stored quantity is absolute: main quantity 3 with
  ''' sub quantity 2 stores 6.
  ''' </summary>
  Private Function GetPersistOrder(ByVal orderInfo As OrderInformation, ByRef contactWrappers As List(Of ContactWrapper)) As GDTAPersist.Order

    Dim order As New GDTAPersist.Order

    With order
      .Id = orderInfo.Order.Id
      .PaymentTransactionCode = orderInfo.Order.PaymentTransactionCode
      .VoucherNumber = orderInfo.Order.VoucherNumber
      .ConfirmationNumber = orderInfo.Order.ConfirmationNumber
      .DeliveryMode = GetPersistDeliveryMode(orderInfo.Order)
      .Date = orderInfo.Order.Date
      ' A missing contact yields the partner's anonymous contact id, and no wrapper is registered
      ' for it.
      .ContactId = (New ContactWrapper(orderInfo.Order.Contact, session, contactWrappers).ContactId)
      .CanceledId = ""
      If orderInfo.Seller IsNot Nothing Then
        .TicketSellerId = orderInfo.Seller.TicketSellerID
        .TicketSellerName = orderInfo.Seller.TicketSellerName
      End If

      If orderInfo.Order.Attributes IsNot Nothing Then

        For Each attribute As GWSDTACommon.Attribute In orderInfo.Order.Attributes

          Dim persistAttribute As AbstractAttribute = GetPersistAttribute(attribute)

          If persistAttribute IsNot Nothing Then

            .Attributes.Add(persistAttribute)

          End If

        Next

      End If

      For Each orderItem As GWSDTACommon.OrderItem In orderInfo.Order.OrderItems

        Dim persistOrderItem As AbstractOrderItem = GetPersistOrderItem(orderItem, 1, contactWrappers)

        .OrderItems.Add(persistOrderItem)

        If orderItem.OrderItems IsNot Nothing Then

          For Each subItem As GWSDTACommon.OrderItem In orderItem.OrderItems

            persistOrderItem.OrderItems.Add(GetPersistOrderItem(subItem, persistOrderItem.Quantity, contactWrappers))

          Next

        End If

      Next

    End With

    Return order

  End Function

  ''' <summary>
  ''' An unspecified delivery mode, or any mode other than the two listed, becomes UNDEFINED.
  ''' </summary>
  Private Function GetPersistDeliveryMode(ByVal order As GWSDTACommon.Order) As GDeclaration.EDeliveryMode

    If order.DeliveryModeSpecified Then

      Select Case order.DeliveryMode

        Case DeliveryModeEnum.NODELIVERY
          Return GDeclaration.EDeliveryMode.NODELIVERY

        Case DeliveryModeEnum.PRINTED
          Return GDeclaration.EDeliveryMode.PRINTED

      End Select

    End If

    Return GDeclaration.EDeliveryMode.UNDEFINED

  End Function

  ''' <summary>
  ''' Creates the persistence item matching the exact request type, then copies the common fields
  ''' and attributes. For ticket order items it also copies the validity data and adds one
  ''' persistence ticket item per request ticket item. Quantity is mainQuantity times the requested
  ''' quantity, with top-level items passing 1. UnitPrice.Amount becomes TicketPrice, the value that
  ''' cancellation later negates.
  ''' </summary>
  Private Function GetPersistOrderItem(ByVal orderItem As GWSDTACommon.OrderItem, ByVal mainQuantity As Integer, ByRef contactWrappers As List(Of ContactWrapper)) As AbstractOrderItem

    Dim item As AbstractOrderItem = Nothing

    If orderItem.GetType Is GetType(GWSDTACommon.OrderItem) Then
      item = New GDTAPersist.OrderItem
    ElseIf orderItem.GetType Is GetType(GWSDTACommon.TicketOrderItem) Then
      item = New GDTAPersist.TicketOrderItem
    End If

    With item

      .Id = orderItem.Id
      .ProductId = orderItem.ProductId
      .ContactId = (New ContactWrapper(orderItem.Contact, session, contactWrappers).ContactId)
      .ConsumerCategoryId = orderItem.ConsumerCategoryId
      .PriceCategoryId = orderItem.PriceCategoryId
      ' IsQuantityValid has already rejected requested quantities above Integer.MaxValue, so CInt
      ' receives a value inside its range.
      .Quantity = mainQuantity * CInt(orderItem.Quantity)
      .TicketPrice = orderItem.UnitPrice.Amount
      .CurrencyCode = orderItem.UnitPrice.CurrencyCode.ToString
      .OrderType = GetPersistOrderType(orderItem.OrderType)
      .OperationType = GDeclaration.EOperationType.NEW_ORDER

      If orderItem.Attributes IsNot Nothing Then

        For Each attribute As GWSDTACommon.Attribute In orderItem.Attributes

          Dim persistAttribute As AbstractAttribute = GetPersistAttribute(attribute)

          If persistAttribute IsNot Nothing Then
            .Attributes.Add(persistAttribute)
          End If

        Next

      End If

    End With

    If item.GetType() Is GetType(GDTAPersist.TicketOrderItem) Then

      Dim toi As GWSDTACommon.TicketOrderItem = CType(orderItem, GWSDTACommon.TicketOrderItem)
      With CType(item, GDTAPersist.TicketOrderItem)
        .ValidFrom = toi.ValidFrom
        .ValidFromSpecified = toi.ValidFromSpecified
        .IsDepotTicket = toi.IsDepotTicket

        For Each ti As GWSDTACommon.TicketItem In toi.TicketItems
          .TicketItems.Add(GetPersistTicketItem(ti, contactWrappers))
        Next
      End With

    End If

    Return item

  End Function

  ''' <summary>
  ''' Maps each supported attribute value class to its persistence attribute by exact runtime type,
  ''' so a subclass of a supported class is reported as unsupported. Empty keys, Nothing values and
  ''' unsupported types are logged as warnings and return Nothing; every caller then skips the
  ''' attribute instead of failing the order.
  ''' </summary>
  Private Function GetPersistAttribute(ByVal attribute As GWSDTACommon.Attribute) As AbstractAttribute

    With attribute

      If String.IsNullOrEmpty(attribute.Key) Then
        session.AddNewAuditLog(GDeclaration.ELogType.WARNING _
                               , "Attribute key is empty")
        Return Nothing
      End If

      If attribute.Value Is Nothing Then
        session.AddNewAuditLog(GDeclaration.ELogType.WARNING _
                               , "Attribute value is null")
        Return Nothing

      ElseIf .Value.GetType Is GetType(StringAttributeValue) Then
        Return New StringAttribute(.Key, CType(.Value, StringAttributeValue).Value)

      ElseIf .Value.GetType Is GetType(ImageAttributeValue) Then
        Return New ImageAttribute(.Key, CType(.Value, ImageAttributeValue).Value.Data)

      ElseIf .Value.GetType Is GetType(IntAttributeValue) Then
        Return New IntAttribute(.Key, CType(.Value, IntAttributeValue).Value)

      ElseIf .Value.GetType Is GetType(LongAttributeValue) Then
        Return New LongAttribute(.Key, CType(.Value, LongAttributeValue).Value)

      ElseIf .Value.GetType Is GetType(UnsignedLongAttributeValue) Then
        Return New ULongAttribute(.Key, CType(.Value, UnsignedLongAttributeValue).Value)

      ElseIf .Value.GetType Is GetType(DateAttributeValue) Then
        Return New DateAttribute(.Key, CType(.Value, DateAttributeValue).Value)

      ElseIf .Value.GetType Is GetType(DateTimeAttributeValue) Then
        Return New DateTimeAttribute(.Key, CType(.Value, DateTimeAttributeValue).Value)

      ElseIf .Value.GetType Is GetType(BooleanAttributeValue) Then
        Return New BooleanAttribute(.Key, CType(.Value, BooleanAttributeValue).Value)

      ElseIf .Value.GetType Is GetType(BinaryAttributeValue) Then

        Dim binaryValue As BinaryAttributeValue = CType(.Value, BinaryAttributeValue)

        ' Binary values also keep the attribute type id and MIME type, which the other kinds do
        ' not carry.
        Return New BinaryAttribute(.Key, binaryValue.Value, .AttributeTypeId, binaryValue.Mimetype)

      ElseIf .Value.GetType Is GetType(DecimalAttributeValue) Then
        Return New DecimalAttribute(.Key, CType(.Value, DecimalAttributeValue).Value)

      Else
        session.AddNewAuditLog(GDeclaration.ELogType.WARNING _
                               , String.Format("Attribute type ({0}) is not supported", attribute.Value.GetType.ToString))
        Return Nothing

      End If

    End With

  End Function

  ''' <summary>
  ''' Each ticket item resolves its own contact. Photo comes from this new wrapper, so only a B2C
  ''' contact with a photo supplies one. A contact already seen in this order reuses the earlier
  ''' wrapper's id but still takes the photo from this request.
  ''' </summary>
  Private Function GetPersistTicketItem(ByVal ticketItem As GWSDTACommon.TicketItem, ByRef contactWrappers As List(Of ContactWrapper)) As GDTAPersist.TicketItem

    Dim ti As New GDTAPersist.TicketItem
    Dim cw As ContactWrapper = New ContactWrapper(ticketItem.Contact, session, contactWrappers)

    With ti

      .Id = ticketItem.Id
      .Identification = GetPersistIdentification(ticketItem.Identifications)
      .PermissionSerialNumber = ticketItem.PermissionSerialNumber
      .ContactId = cw.ContactId
      .Photo = cw.Photo

      If ticketItem.Attributes IsNot Nothing Then

        For Each attribute As GWSDTACommon.Attribute In ticketItem.Attributes

          Dim persistAttribute As AbstractAttribute = GetPersistAttribute(attribute)

          If persistAttribute IsNot Nothing Then
            .Attributes.Add(persistAttribute)

          End If

        Next

      End If

    End With

    Return ti

  End Function

  ''' <summary>
  ''' Only the first identification is kept. IsTicketItemValid requires exactly one unless the
  ''' ticket is booked without a data carrier, in which case the array may be empty and Nothing is
  ''' stored.
  ''' </summary>
  Private Function GetPersistIdentification(ByVal identifications() As Identification) As AbstractIdentification

    If identifications Is Nothing OrElse identifications.Length = 0 Then Return Nothing

    Return GetPersistIdentification(identifications(0))

  End Function

  ''' <summary>
  ''' Converts data carrier descriptors and barcodes into their persistence forms. Any other
  ''' identification, or Nothing, gives Nothing.
  ''' </summary>
  Protected Function GetPersistIdentification(ByVal identification As Identification) As AbstractIdentification

    If identification Is Nothing Then Return Nothing

    If TypeOf identification Is GWSDTACommon.DataCarrierDescriptor Then
      Dim dcd As GWSDTACommon.DataCarrierDescriptor = CType(identification, GWSDTACommon.DataCarrierDescriptor)
      Return New GDTAPersist.DataCarrierDescriptor(dcd.ChipId, dcd.SerialNumber, dcd.LuhnNumber)

    ElseIf TypeOf identification Is GWSDTACommon.BarcodeIdentification Then

      Return New GDTAPersist.BarcodeIdentification( _
                                                  CType(identification, GWSDTACommon.BarcodeIdentification).Identificator _
                                                  )
    End If

    Return Nothing

  End Function

  ''' <summary>
  ''' TICKET_GESCOM and TICKET_DEPOT_BIS become the two BIS types that BookOrderItems confirms
  ''' locally. SERVICE_DELIVERED and every other code become SERVICE_DELIVERED, so only ticket order
  ''' items with those codes reach BookTicketOrderItems_Implementation.
  ''' </summary>
  Private Function GetPersistOrderType(ByVal OrderType As OrderTypeCode) As GDeclaration.EOrderType

    Select Case OrderType
      Case OrderTypeCode.TICKET_GESCOM
        Return GDeclaration.EOrderType.TICKET_GESCOM_BIS

      Case OrderTypeCode.TICKET_DEPOT_BIS
        Return GDeclaration.EOrderType.TICKET_DEPOT_BIS

      Case OrderTypeCode.SERVICE_DELIVERED
        Return GDeclaration.EOrderType.SERVICE_DELIVERED

        'we don't handle ticket composite, it should be consumed only
      Case Else
        Return GDeclaration.EOrderType.SERVICE_DELIVERED

    End Select

  End Function

  ''' <summary>
  ''' Rebuilds the confirmation from the stored order, so a repeated booking gets the same ids,
  ''' reservation numbers and error data as the first answer, and no new reservation numbers are
  ''' drawn.
  ''' </summary>
  Private Function GetAlreadyBookedOrderConfirmation(ByVal order As GDTAPersist.Order) As OrderConfirmation

    Dim itemConfirmations As New GCollectionGOrderItem

    Dim alreadyBookedOrderConfirmation As New OrderConfirmation

    With alreadyBookedOrderConfirmation
      .OrderID = order.Id
      .TransactionContactID = GetContactId(order.ContactId)

      Dim aboicList As New List(Of GWSDTACommon.AbstractOrderItemConfirmation)
      For Each oi As GDTAPersist.AbstractOrderItem In order.OrderItems
        aboicList.Add(GetAlreadyBookedOrderItemConfirmation(oi))

        For Each si As GDTAPersist.AbstractOrderItem In oi.OrderItems
          aboicList.Add(GetAlreadyBookedOrderItemConfirmation(si))
        Next
      Next
      .OrderItemConfirmations = aboicList.ToArray
    End With

    Return alreadyBookedOrderConfirmation

  End Function

  Private Function GetAlreadyBookedOrderItemConfirmation(ByVal orderItem As AbstractOrderItem) As AbstractOrderItemConfirmation

    If orderItem.GetType Is GetType(GDTAPersist.TicketOrderItem) Then
      Return GetAlreadyBookedTicketOrderItemConfirmation(CType(orderItem, GDTAPersist.TicketOrderItem))

    ElseIf orderItem.GetType Is GetType(GDTAPersist.OrderItem) Then
      Return GetAlreadyBookedOrderItemConfirmation(CType(orderItem, GDTAPersist.OrderItem))

    End If

    Return Nothing

  End Function

  Private Function GetAlreadyBookedOrderItemConfirmation(ByVal orderItem As GDTAPersist.OrderItem) As OrderItemConfirmation

    Return New OrderItemConfirmation With {.ContactID = GetContactId(orderItem.ContactId), _
                                            .OrderItemID = orderItem.Id, _
                                            .ReservationNumber = orderItem.ReservationNumber, _
                                            .OrderError = New OrderError(orderItem.SuccessfulFlag, orderItem.ErrorCode, orderItem.ErrorMessage)}

  End Function

  Private Function GetAlreadyBookedTicketOrderItemConfirmation(ByVal orderItem As GDTAPersist.TicketOrderItem) As TicketOrderItemConfirmation

    Dim toic As New TicketOrderItemConfirmation With {.ContactID = GetContactId(orderItem.ContactId), _
                                                      .TicketOrderItemID = orderItem.Id}

    Dim ticList As New List(Of TicketItemConfirmation)

    For Each ti As GDTAPersist.TicketItem In orderItem.TicketItems
      ticList.Add(GetAlreadyBookedTicketItemConfirmation(ti))

    Next
    toic.TicketItemConfirmations = ticList.ToArray

    Return toic

  End Function

  Private Function GetAlreadyBookedTicketItemConfirmation(ByVal ticketItem As GDTAPersist.TicketItem) As TicketItemConfirmation
    Return New TicketItemConfirmation With {.TicketItemID = ticketItem.Id, _
                                            .ContactID = GetContactId(ticketItem.ContactId), _
                                            .OrderError = New OrderError(ticketItem.SuccessfulFlag, ticketItem.ErrorCode, ticketItem.ErrorMessage), _
                                            .ReservationNumber = ticketItem.ReservationNumber}
  End Function


#End Region

#Region "IslogicalOrInvalid"

  ''' <summary>
  ''' Returns the first error found while walking main items in order. For each main item it runs
  ''' the item's own checks, then for ticket order items requires the quantity to equal the number
  ''' of ticket items, then checks each sub item and that sub items have no children.
  ''' IsOrderItemValid runs first, so TicketItems is known to be non-empty when its length is read.
  ''' For example, quantity 3 with two ticket items fails with InvalidTicketItemsCount.
  ''' </summary>
  Protected Overridable Function IsOrderValid(ByVal orderInformation As OrderInformation) As OrderError

    Dim successFlag As New OrderError(True)
    For Each item As GWSDTACommon.OrderItem In orderInformation.Order.OrderItems

      successFlag = IsOrderItemValid(item)

      If Not successFlag.SuccessfulFlag Then
        Return successFlag
      End If

      If TypeOf item Is GWSDTACommon.TicketOrderItem AndAlso
      Not CType(item.Quantity, Integer) = CType(item, GWSDTACommon.TicketOrderItem).TicketItems.Length Then

        Return New OrderError(False, GetErrorInfo(ErrorCodeEnum.InvalidTicketItemsCount))
      End If

      If item.OrderItems IsNot Nothing Then

        For Each subItem As GWSDTACommon.OrderItem In item.OrderItems

          successFlag = IsOrderItemValid(subItem)

          If Not successFlag.SuccessfulFlag Then
            Return successFlag

          ElseIf subItem.OrderItems IsNot Nothing AndAlso subItem.OrderItems.Length > 0 Then
            Return New OrderError(False, GetErrorInfo(ErrorCodeEnum.InvalidLinkDepth))

          End If

        Next
      End If

    Next

    Return successFlag

  End Function

  ''' <summary>
  ''' Package items are refused outright. For ticket order items, every ticket item must pass
  ''' IsTicketItemValid, and the first failure is returned.
  ''' </summary>
  Protected Overridable Function IsOrderItemValid(ByVal orderItem As GWSDTACommon.OrderItem) As OrderError

    If TypeOf orderItem Is PackageOrderItem Then

      Return New OrderError(False, GetErrorInfo(ErrorCodeEnum.PackageOrderItemNotSupported))

    End If

    Dim errInfo As ErrorInformation = IsQuantityValid(orderItem.Quantity)
    If errInfo IsNot Nothing Then
      Return New OrderError(False, errInfo)
    End If

    If TypeOf orderItem Is GWSDTACommon.TicketOrderItem Then

      Dim toi As GWSDTACommon.TicketOrderItem = CType(orderItem, GWSDTACommon.TicketOrderItem)

      If toi.TicketItems Is Nothing OrElse toi.TicketItems.Length = 0 Then
        Return New OrderError(False, GetErrorInfo(ErrorCodeEnum.TicketItemsAreMissing))
      End If

      For Each item As GWSDTACommon.TicketItem In toi.TicketItems
        Dim errOrderItem As OrderError = IsTicketItemValid(item)
        If Not errOrderItem.SuccessfulFlag Then Return errOrderItem

      Next

    End If

    Return New OrderError(True)

  End Function

  ''' <summary>
  ''' Accepts 1 through Integer.MaxValue. Both 0 and anything larger, for example 3000000000, give
  ''' QuantityValueNotSupported. It is used for booked quantities and for requested cancel
  ''' quantities.
  ''' </summary>
  Protected Overridable Function IsQuantityValid(ByVal quantity As ULong) As ErrorInformation

    If CType(quantity, Decimal) = 0 Or _
      CType(quantity, Decimal) > Integer.MaxValue Or _
      CType(quantity, Decimal) < Integer.MinValue Then
      Return GetErrorInfo(ErrorCodeEnum.QuantityValueNotSupported)
    End If

    Return Nothing

  End Function

  ''' <summary>
  ''' A booking without data carrier is accepted without looking at identifications. Otherwise
  ''' exactly one identification is required, and it must be a data carrier descriptor or a barcode;
  ''' none, two, or another kind give IdentificationNotSupported.
  ''' </summary>
  Protected Overridable Function IsTicketItemValid(ByVal ticketItem As GWSDTACommon.TicketItem) As OrderError

    If ticketItem.IsBookingWithoutDatacarrier Then Return New OrderError(True)

    If ticketItem.Identifications Is Nothing OrElse ticketItem.Identifications.Length <> 1 Then
      Return New OrderError(False, GetErrorInfo(ErrorCodeEnum.IdentificationNotSupported))
    End If

    If Not TypeOf (ticketItem.Identifications(0)) Is GWSDTACommon.DataCarrierDescriptor And _
       Not TypeOf (ticketItem.Identifications(0)) Is GWSDTACommon.BarcodeIdentification Then

      Return New OrderError(False, GetErrorInfo(ErrorCodeEnum.IdentificationNotSupported))
    End If

    Return New OrderError(True)

  End Function

#End Region

#Region "Reject orders"

  ''' <summary>
  ''' Answers a rejected order with one confirmation per item in the request tree, including package
  ''' sub items and nested items, each carrying the same order error. TransactionContactID is empty
  ''' because no contact was resolved.
  ''' </summary>
  Private Function GetRejectedOrderConfirmation(ByVal OrderInformation As OrderInformation, ByVal orderError As OrderError) As OrderConfirmation

    Dim oc As OrderConfirmation = New OrderConfirmation
    With oc
      .OrderID = OrderInformation.Order.Id
      .TransactionContactID = ""

      Dim itemConfirmations As New List(Of AbstractOrderItemConfirmation)

      If OrderInformation.Order.OrderItems IsNot Nothing Then

        For Each oi As GWSDTACommon.OrderItem In OrderInformation.Order.OrderItems
          itemConfirmations.AddRange(GetRejectedOrderItemConfirmations(oi, orderError))
        Next
      End If
      .OrderItemConfirmations = itemConfirmations.ToArray

    End With

    Return oc

  End Function

  ''' <summary>
  ''' Recurses through both PackageOrderSubItems and OrderItems, so every level of the request gets
  ''' a rejection line, whereas booking handles only one level.
  ''' </summary>
  Private Function GetRejectedOrderItemConfirmations(ByVal orderItem As GWSDTACommon.OrderItem, ByVal orderError As OrderError) As AbstractOrderItemConfirmation()
    Dim oic As New List(Of AbstractOrderItemConfirmation)

    oic.Add(GetRejectedOrderItemConfirmation(orderItem, orderError))

    If orderItem.GetType Is GetType(PackageOrderItem) Then
      Dim poi As PackageOrderItem = CType(orderItem, PackageOrderItem)
      If poi.PackageOrderSubItems IsNot Nothing Then
        For Each I As GWSDTACommon.OrderItem In poi.PackageOrderSubItems
          oic.AddRange(GetRejectedOrderItemConfirmations(I, orderError))
        Next
      End If

    End If

    If orderItem.OrderItems IsNot Nothing Then
      For Each item As GWSDTACommon.OrderItem In orderItem.OrderItems
        oic.AddRange(GetRejectedOrderItemConfirmations(item, orderError))
      Next
    End If

    Return oic.ToArray

  End Function

  ''' <summary>
  ''' For ticket order items, the error sits on each ticket confirmation rather than on the ticket
  ''' order item itself. Each rejected plain item gets a newly drawn reservation number from
  ''' GSynchronizer.
  ''' </summary>
  Private Function GetRejectedOrderItemConfirmation(ByVal orderItem As GWSDTACommon.OrderItem, ByVal orderError As OrderError) As AbstractOrderItemConfirmation

    If orderItem.GetType Is GetType(GWSDTACommon.TicketOrderItem) Then
      Dim toi As GWSDTACommon.TicketOrderItem = CType(orderItem, GWSDTACommon.TicketOrderItem)

      GetRejectedOrderItemConfirmation = New TicketOrderItemConfirmation
      With CType(GetRejectedOrderItemConfirmation, TicketOrderItemConfirmation)
        .TicketOrderItemID = toi.Id
        .TicketItemConfirmations = GetRejectedTicketItemConfirmations(toi.TicketItems, orderError)
      End With

    Else

      GetRejectedOrderItemConfirmation = New OrderItemConfirmation
      With CType(GetRejectedOrderItemConfirmation, OrderItemConfirmation)
        .OrderItemID = orderItem.Id
        .OrderError = orderError
        .ReservationNumber = GSynchronizer.GetNewReservationNumber
      End With

    End If

  End Function

  ''' <summary>
  ''' A Nothing ticket list yields an empty array, because the order being rejected may have failed
  ''' exactly the missing-tickets check.
  ''' </summary>
  Private Function GetRejectedTicketItemConfirmations(ByVal ticketItems() As GWSDTACommon.TicketItem, ByVal orderError As OrderError) As TicketItemConfirmation()

    Dim confirmations As New List(Of TicketItemConfirmation)

    If ticketItems IsNot Nothing Then

      For Each ti As GWSDTACommon.TicketItem In ticketItems
        Dim tic As New TicketItemConfirmation
        tic.TicketItemID = ti.Id
        tic.OrderError = orderError
        tic.ReservationNumber = GSynchronizer.GetNewReservationNumber
        confirmations.Add(tic)
      Next

    End If

    Return confirmations.ToArray

  End Function

#End Region

#Region "Confirmations"

  ''' <summary>
  ''' Common target of the ticket overloads. It writes the outcome and the AC reservation number and
  ''' draws a new reservation number on every call, success or failure, so calling it twice for one
  ''' ticket replaces the number.
  ''' </summary>
  Private Sub SetConfirmation(ByVal ticketItem As GDTAPersist.TicketItem, ByVal errorCode As Integer, ByVal errorMessage As String, ByVal acReservationNumber As String)
    With ticketItem
      .ErrorCode = errorCode
      .ErrorMessage = errorMessage
      .ACReservationNumber = acReservationNumber

      .ReservationNumber = GSynchronizer.GetNewReservationNumber
    End With

  End Sub

  Protected Sub SetConfirmation(ByVal ticketItem As GDTAPersist.TicketItem, ByVal errorInfo As ErrorInformation, ByVal acReservationNumber As String)
    SetConfirmation(ticketItem, errorInfo.ErrorCode, errorInfo.ErrorMessage, acReservationNumber)

  End Sub

  ''' <summary>
  ''' Stores the confirmation's reservation number as the AC reservation number, while the ticket's
  ''' own reservation number is drawn anew.
  ''' </summary>
  Protected Sub SetConfirmation(ByVal ticketItem As GDTAPersist.TicketItem, ByVal confirmation As TicketItemConfirmation)

    SetConfirmation(ticketItem, confirmation.OrderError.ErrorCode, confirmation.OrderError.ErrorMessage, confirmation.ReservationNumber)

  End Sub

  Protected Sub SetConfirmation(ByVal ticketItem As GDTAPersist.TicketItem, ByVal errorInfo As ErrorInformation)

    ' The AC reservation number is set empty. CancelTicketOrderItem later sees that, so these
    ' tickets are not sent to the cancellation hook.
    SetConfirmation(ticketItem, errorInfo.ErrorCode, errorInfo.ErrorMessage, "")

  End Sub

  ''' <summary>
  ''' Order items have no AC reservation number, so only the outcome and a new reservation number
  ''' are set.
  ''' </summary>
  Protected Sub SetConfirmation(ByVal orderItem As GDTAPersist.OrderItem, ByVal errorInfo As ErrorInformation)

    With orderItem
      .ErrorCode = errorInfo.ErrorCode
      .ErrorMessage = errorInfo.ErrorMessage

      .ReservationNumber = GSynchronizer.GetNewReservationNumber
    End With

  End Sub


  ''' <summary>
  ''' Applies the same outcome, each time with its own new reservation number, to every ticket item
  ''' of the ticket order item.
  ''' </summary>
  Protected Sub SetConfirmations(ByVal ticketOrderItem As GDTAPersist.TicketOrderItem, ByVal errorInfo As ErrorInformation)

    For Each ti As GDTAPersist.TicketItem In ticketOrderItem.TicketItems
      SetConfirmation(ti, errorInfo)
    Next

  End Sub

#End Region

#End Region

#Region "GWS methods"

  Public Overridable Function GetVersion() As GWSDTACommon.Version Implements IContractorService.GetVersion

    ' The data version read from the session database is returned together with a fixed interface
    ' version string.
    Dim v As String = GGDta.GetVersion(session.mdb)
    session.AddNewAuditLog(GDeclaration.ELogType.MESSAGE, "Version sent")
    Return New GWSDTACommon.Version(v, "V9_1")

  End Function

  ''' <summary>
  ''' The catalogue is stored as XML text and deserialized into the contract Catalog type on every
  ''' call. A missing catalogue and a deserialization failure each throw a generic exception, and
  ''' the deserializer's own exception is not passed on.
  ''' </summary>
  Public Overridable Function GetProductCatalog() As Catalog Implements IContractorService.GetProductCatalog

    Dim c As Catalog = Nothing
    Dim tc As New GTicketCatalogue()

    If Not session.pc.GetTicketCatalogue(session.mdb, tc) Then
      Throw New Exception("Catalog not found")
    End If

    c = New Catalog()

    Try
      Dim x As New System.Xml.Serialization.XmlSerializer(GetType(Catalog))
      Dim t As New System.IO.StringReader(tc.Catalogue.Value)
      c = DirectCast(x.Deserialize(t), Catalog)
    Catch ex As Exception
      Throw New Exception("Deserialization failed")
    End Try

    session.AddNewAuditLog(GDeclaration.ELogType.MESSAGE _
                           , "Catalog sent")
    Return c

  End Function

  ''' <summary>
  ''' Follows the same pattern as GetProductCatalog, applied to the stored contractor XML.
  ''' </summary>
  Public Overridable Function GetContractorData() As Contractor Implements IContractorService.GetContractorData

    Dim ct As Contractor = Nothing
    Dim gct As New GContractor()

    If Not session.pc.GetContractor(session.mdb, gct) Then
      Throw New Exception("Contractor not found")
    End If

    ct = New Contractor()

    Try
      Dim x As New System.Xml.Serialization.XmlSerializer(GetType(Contractor))
      Dim t As New System.IO.StringReader(gct.Contractor.Value)
      ct = CType(x.Deserialize(t), Contractor)
    Catch ex As Exception
      Throw New Exception("Deserialization failed")
    End Try

    session.AddNewAuditLog(GDeclaration.ELogType.MESSAGE _
                           , "Contractor sent")
    Return ct

  End Function

#End Region

#Region "Errors"

  ''' <summary>
  ''' These numeric values are what callers receive inside ErrorInformation, CancelationError and
  ''' OrderError, so existing values are part of the answer format. OK is 0, the value BookOrder
  ''' tests when deciding that a stored order is already booked.
  ''' </summary>
  Protected Enum ErrorCodeEnum
    OK = 0
    UndefinedError = 10

    NotSupportedFeature = 11
    InvalidTicketItemsCount = 12
    IdentificationNotSupported = 13
    InvalidLinkDepth = 14
    QuantityValueNotSupported = 15
    QuantityUnitNotSupported = 16
    PackageOrderItemNotSupported = 17

    PublishedTicketNotFound = 18
    PublishedPropertyIsMissing = 19
    NoItemFoundWithPermissionId = 20
    NoItemFoundWithReservationId = 21
    NoItemFoundWithId = 22

    OrderItemAlreadyCancelled = 23
    TicketItemAlreadyCancelled = 24
    CanceledQuantityTooHigh = 25
    SubItemCanNotbeCancelled = 26
    InvalidSubQuantity = 27

    TicketItemsAreMissing = 28
    TicketConsumptionNotFound = 29
    TicketItemAlreadyProduced = 30
  End Enum

  Protected Function GetErrorInfo(ByVal errorCode As ErrorCodeEnum) As ErrorInformation

    Return GetErrorInfo(errorCode, "")

  End Function

  ''' <summary>
  ''' Maps a code to its fixed message and, when id is non-empty, formats the message with the id
  ''' through GLogMaker. OK returns early, so an id is never attached to it. UndefinedError, and any
  ''' code without a case, gets "Undefined error message".
  ''' </summary>
  Protected Function GetErrorInfo(ByVal errorCode As ErrorCodeEnum, ByVal id As String) As ErrorInformation

    Dim errorMessage As String

    Select Case errorCode

      Case ErrorCodeEnum.OK
        Return New ErrorInformation(ErrorCodeEnum.OK, "OK")

      Case ErrorCodeEnum.NotSupportedFeature
        errorMessage = "This feature is not supported"

      Case ErrorCodeEnum.InvalidTicketItemsCount
        errorMessage = "Invalid ticket items count"

      Case ErrorCodeEnum.IdentificationNotSupported
        errorMessage = "Identification is missing or not supported"

      Case ErrorCodeEnum.QuantityValueNotSupported
        errorMessage = "Quantity value is not supported"

      Case ErrorCodeEnum.QuantityUnitNotSupported
        errorMessage = "Quantity unit is not supported"

      Case ErrorCodeEnum.InvalidLinkDepth
        errorMessage = "Invalid link depth"

      Case ErrorCodeEnum.PackageOrderItemNotSupported
        errorMessage = "PackageOrderItem is not supported"

      Case ErrorCodeEnum.PublishedTicketNotFound
        errorMessage = "PublishedTicket is not found"

      Case ErrorCodeEnum.PublishedPropertyIsMissing
        errorMessage = "PublishedProperty is not found"

      Case ErrorCodeEnum.NoItemFoundWithPermissionId
        errorMessage = "No item found with the given permission id"

      Case ErrorCodeEnum.NoItemFoundWithId
        errorMessage = "No item found with the given id"

      Case ErrorCodeEnum.NoItemFoundWithReservationId
        errorMessage = "No item found with the given reservation number"

      Case ErrorCodeEnum.OrderItemAlreadyCancelled
        errorMessage = "OrderItem is already cancelled"

      Case ErrorCodeEnum.TicketItemAlreadyCancelled
        errorMessage = "TicketItem is already cancelled"

      Case ErrorCodeEnum.CanceledQuantityTooHigh
        errorMessage = "Canceled quantity is too high"

      Case ErrorCodeEnum.SubItemCanNotbeCancelled
        errorMessage = "Sub item can not be cancelled separately"

      Case ErrorCodeEnum.InvalidSubQuantity
        errorMessage = "Invalid sub-quantity for the given main quantity"

      Case ErrorCodeEnum.TicketItemsAreMissing
        errorMessage = "Ticket items list is null or empty"

      Case ErrorCodeEnum.TicketConsumptionNotFound
        errorMessage = "Ticket consumption could not be found"

      Case ErrorCodeEnum.TicketItemAlreadyProduced
        errorMessage = "Ticket already produced"

      Case Else
        errorMessage = "Undefined error message"

    End Select

    If Not String.IsNullOrEmpty(id) Then errorMessage = GLogMaker.GetStateWithId(errorMessage, id)

    Return New ErrorInformation(errorCode, errorMessage)

  End Function

#End Region


#Region "Privates"

  ''' <summary>
  ''' Confirmations show the partner's anonymous contact as an empty id, so that internal id never
  ''' reaches a caller.
  ''' </summary>
  Private Function GetContactId(ByVal contactId As String) As String

    If contactId = session.partner.Anonymous_ContactID.Value Then

      Return ""

    Else

      Return contactId

    End If

  End Function

  ''' <summary>
  ''' Looks up the published ticket matching the item's product, consumer category and price
  ''' category, returning it through pt.
  ''' </summary>
  Protected Function GetPublishedTicket(ByVal ticketOrderItem As GDTAPersist.TicketOrderItem, ByRef pt As GPublishedTicket) As Boolean

    With ticketOrderItem
      Return GetPublishedTicket(.ProductId, .ConsumerCategoryId, .PriceCategoryId, pt)
    End With

  End Function

  ''' <summary>
  ''' Wraps the plain strings in GBString values for the partner-contract lookup.
  ''' </summary>
  Protected Function GetPublishedTicket(ByVal productId As String, ByVal consumerCategoryId As String, ByVal priceCategoryId As String, ByRef pt As GPublishedTicket) As Boolean

    Return session.pc.GetPublishedTicket(New GBasic.GBString(productId), New GBasic.GBString(consumerCategoryId), New GBasic.GBString(priceCategoryId), session.mdb, pt)

  End Function

#End Region


#Region "Constructors"

  Public Sub New(ByVal session As GSession)

    ' The session is kept as given, and every member of this class depends on it.
    Me.session = session

  End Sub

#End Region

#Region "Privates class"

  ''' <summary>
  ''' Wraps one contact from a booking request. The constructor converts it into a persistence
  ''' contact, resolves which contact id the order should reference, and decides whether the contact
  ''' must be created or updated. Wrappers that need storing add themselves to the shared list, so
  ''' one order stores each distinct contact once, through Store inside StoreData's transaction.
  ''' </summary>
  Private Class ContactWrapper

#Region "Enum"

    ''' <summary>
    ''' The values start at 1, so a wrapper whose action was never set holds 0; such wrappers are
    ''' never added to the shared list.
    ''' </summary>
    Private Enum EAction
      EUpdateContact = 1
      ECreateContact = 2
    End Enum

#End Region

#Region "Variables"

    ''' <summary>
    ''' _contactId is what the order references. It can differ from _contact.ContactID when an equal
    ''' contact was already wrapped earlier in the same order.
    ''' </summary>
    Private _contactId As String
    Private _contact As GContact = Nothing
    ''' <summary>
    ''' These lists stay Nothing when the request has no addresses or attributes; otherwise
    ''' GetNewContact fills them as a side effect.
    ''' </summary>
    Private _addresses As List(Of GAddress)
    Private _attributes As List(Of GContactAttribute)
    Private _action As EAction
#End Region

#Region "Public properties"

    Public ReadOnly Property ContactId() As String
      Get
        Return Me._contactId
      End Get
    End Property

    ''' <summary>
    ''' Only B2C contacts carry a photo. Anonymous wrappers have no contact and give Nothing.
    ''' </summary>
    Public ReadOnly Property Photo() As Byte()
      Get
        If _contact IsNot Nothing AndAlso TypeOf _contact Is GB2CContact Then
          Return CType(_contact, GB2CContact).Photo
        Else
          Return Nothing
        End If
      End Get
    End Property

#End Region

#Region "Public methods"

    ''' <summary>
    ''' An update rewrites the contact's data, then deletes and re-adds all its addresses and
    ''' attributes, so the stored lists end up equal to the request's. A creation adds the contact,
    ''' then its lists. Each step runs only if the previous one succeeded, and the first False is
    ''' returned.
    ''' </summary>
    Public Function Store(ByVal mdb As GMDB) As Boolean

      Select Case _action

        Case EAction.EUpdateContact

          Store = _contact.UpdateContactData(mdb, False)
          If Store Then Store = _contact.DeleteAllAddresses(mdb, False)
          If Store Then Store = _contact.DeleteAllAttributes(mdb, False)
          If Store Then Store = StoreAddresses(mdb)
          If Store Then Store = StoreAttributes(mdb)

        Case EAction.ECreateContact

          Store = _contact.AddNew(mdb, False)
          If Store Then Store = StoreAddresses(mdb)
          If Store Then Store = StoreAttributes(mdb)

      End Select

    End Function

#End Region

#Region "Privates methods"

    ''' <summary>
    ''' Each address is linked to the contact by copying the contact's company code and contact id,
    ''' both settled by the constructor. The first failed insert stops the loop and returns False.
    ''' </summary>
    Private Function StoreAddresses(ByVal mdb As GMDB) As Boolean

      If _addresses IsNot Nothing Then

        For Each address As GAddress In _addresses

          With address
            .Contact_CompanyCode.Value = _contact.CompanyCode.Value
            .Contact_ContactID.Value = _contact.ContactID.Value
          End With

          If Not address.AddNew(mdb, False) Then Return False

        Next
      End If

      Return True

    End Function

    Private Function StoreAttributes(ByVal mdb As GMDB) As Boolean

      If _attributes IsNot Nothing Then

        For Each attribute As GContactAttribute In _attributes

          With attribute
            .Contact_CompanyCode.Value = _contact.CompanyCode.Value
            .Contact_ContactID.Value = _contact.ContactID.Value
          End With

          If Not attribute.AddNew(mdb, False) Then Return False

        Next

      End If

      Return True

    End Function


    ''' <summary>
    ''' Looks up a stored contact under the same company code and contact id. If both sides have a
    ''' GUID-shaped DTA contact id, those ids must match. Otherwise the match falls back to the name
    ''' (B2B and group contacts) or the last name (B2C), and different contact kinds never match. A
    ''' False result makes the constructor create a new contact with a freshly drawn id.
    ''' </summary>
    Private Function IsContactExists(ByVal contact As GContact, ByVal mdb As GMDB) As Boolean

      Dim foundContact As GContact = GContact.GetContact(contact.CompanyCode, contact.ContactID, mdb)
      If foundContact Is Nothing Then Return False

      Dim parsedGuid As Guid
      If (Not String.IsNullOrEmpty(foundContact.DTAContactID.Value) And Guid.TryParse(foundContact.DTAContactID.Value, parsedGuid)) And _
      (Not String.IsNullOrEmpty(contact.DTAContactID.Value) And Guid.TryParse(contact.DTAContactID.Value, parsedGuid)) Then
        Return (foundContact.DTAContactID.Value = contact.DTAContactID.Value)
      Else
        Dim isEqual As Boolean = False

        If TypeOf foundContact Is GB2BContact AndAlso TypeOf contact Is GB2BContact Then
          isEqual = (DirectCast(contact, GB2BContact).Name.Value = DirectCast(foundContact, GB2BContact).Name.Value)
        ElseIf TypeOf foundContact Is GGroupContact AndAlso TypeOf contact Is GGroupContact Then
          isEqual = (DirectCast(contact, GGroupContact).Name.Value = DirectCast(foundContact, GGroupContact).Name.Value)
        ElseIf TypeOf foundContact Is GB2CContact AndAlso TypeOf contact Is GB2CContact Then
          isEqual = (DirectCast(contact, GB2CContact).LastName.Value = DirectCast(foundContact, GB2CContact).LastName.Value)
        End If

        Return isEqual
      End If

    End Function

    ''' <summary>
    ''' Returns the contact id of the first wrapper whose contact equals this one, or an empty
    ''' string. The list holds only wrappers that will be stored, so this reuses contacts seen
    ''' earlier in the same order.
    ''' </summary>
    Private Function FindIdInList(ByVal contact As GContact, ByVal list As List(Of ContactWrapper)) As String

      For Each wrapper As ContactWrapper In list
        If IsContactEquals(contact, wrapper._contact) Then
          Return wrapper._contact.ContactID.Value
        End If
      Next

      Return ""

    End Function

    ''' <summary>
    ''' Contacts of different classes never match. If both DTA contact ids are GUIDs, they decide
    ''' alone. Otherwise a non-empty contact id on the first contact decides by plain id comparison,
    ''' and only when that id is empty are the descriptive fields compared field by field for the
    ''' contact kind.
    ''' </summary>
    Private Function IsContactEquals(ByVal contactA As GContact, ByVal contactB As GContact) As Boolean

      If contactA.GetType IsNot contactB.GetType Then Return False

      Dim parsedGuid As Guid
      If (Not String.IsNullOrEmpty(contactA.DTAContactID.Value) And Guid.TryParse(contactA.DTAContactID.Value, parsedGuid)) And _
         (Not String.IsNullOrEmpty(contactB.DTAContactID.Value) And Guid.TryParse(contactB.DTAContactID.Value, parsedGuid)) Then
        Return (contactA.DTAContactID.Value = contactB.DTAContactID.Value)

      ElseIf contactA.ContactID.Value <> "" Then
        Return (contactA.ContactID.Value = contactB.ContactID.Value)

      ElseIf TypeOf contactA Is GB2BContact Then

        Dim c2 As GB2BContact = DirectCast(contactB, GB2BContact)
        Dim c1 As GB2BContact = DirectCast(contactA, GB2BContact)
        Return (c1.Name.Value = c2.Name.Value AndAlso _
                c1.Description.Value = c2.Description.Value AndAlso _
                c1.AdditionalName.Value = c2.AdditionalName.Value AndAlso _
                c1.Iban.Value = c2.Iban.Value AndAlso _
                c1.Unique_Id.Value = c2.Unique_Id.Value)
      ElseIf TypeOf contactA Is GGroupContact Then

        Dim c2 As GGroupContact = DirectCast(contactB, GGroupContact)
        Dim c1 As GGroupContact = DirectCast(contactA, GGroupContact)
        Return (c1.Name.Value = c2.Name.Value AndAlso _
                c1.Description.Value = c2.Description.Value)

      Else
        Dim c2 As GB2CContact = DirectCast(contactB, GB2CContact)
        Dim c1 As GB2CContact = DirectCast(_contact, GB2CContact)
        Return (c1.Title.Value = c2.Title.Value AndAlso _
                c1.FirstName.Value = c2.FirstName.Value AndAlso _
                c1.MiddleName.Value = c2.MiddleName.Value AndAlso _
                c1.LastName.Value = c2.LastName.Value AndAlso _
                c1.BirthDate.IsEgalTo(c2.BirthDate) AndAlso _
                c1.Gender = c2.Gender AndAlso _
                c1.Nationality.Value = c2.Nationality.Value AndAlso _
                c1.AcceptsMailing.Value = c2.AcceptsMailing.Value AndAlso _
                c1.Abbreviation.Value = c2.Abbreviation.Value AndAlso _
                c1.Salutation.Value = c2.Salutation.Value AndAlso _
                c1.Phone.Value = c2.Phone.Value AndAlso _
                c1.MobilePhone.Value = c2.MobilePhone.Value AndAlso _
                c1.Fax.Value = c2.Fax.Value AndAlso _
                c1.EMail.Value = c2.EMail.Value AndAlso _
                c1.Website.Value = c2.Website.Value)

      End If

    End Function

    ''' <summary>
    ''' Converts a request contact of one of three exact classes into its persistence class, then
    ''' copies the shared fields. externalContactId becomes ContactID, and the request's Id becomes
    ''' DTAContactID, the value the equality checks compare as a GUID. Addresses, and attributes
    ''' with a non-empty key, are collected into the wrapper's own lists. UpdateNeeded starts False,
    ''' and the constructor sets it afterwards.
    ''' </summary>
    Private Function GetNewContact(ByVal contact As Contact, ByVal partner As GPartner) As GContact

      Dim c As GContact = Nothing

      If contact.GetType Is GetType(B2CContact) Then

        c = New GB2CContact
        Dim sourceB2C As B2CContact = CType(contact, B2CContact)
        With CType(c, GB2CContact)
          .Title.Value = sourceB2C.Title
          .FirstName.Value = sourceB2C.FirstName
          .MiddleName.Value = sourceB2C.MiddleName
          .LastName.Value = sourceB2C.LastName
          .AdditionalFirstName.Value = sourceB2C.AdditionalFirstName
          .AdditionalLastName.Value = sourceB2C.AdditionalLastName
          .Gender = GetGender(sourceB2C.Gender, sourceB2C.GenderSpecified)
          .Nationality.Value = sourceB2C.Nationality.ToString
          .AcceptsMailing.Value = sourceB2C.AcceptsMailing
          If sourceB2C.BirthDateSpecified Then
            .BirthDate.Value = sourceB2C.BirthDate
          End If
          If sourceB2C.Photo IsNot Nothing Then
            .Photo = sourceB2C.Photo.Data
          End If
          .ClientCode.Value = ""
          .UpdateNeeded.Value = False
        End With

      ElseIf contact.GetType Is GetType(GroupContact) Then

        c = New GGroupContact
        Dim sourceGroup As GroupContact = CType(contact, GroupContact)
        With CType(c, GGroupContact)
          .Name.Value = sourceGroup.Name
          .Description.Value = sourceGroup.Description
        End With

      ElseIf contact.GetType Is GetType(B2BContact) Then

        c = New GB2BContact
        Dim sourceB2B As B2BContact = CType(contact, B2BContact)
        With CType(c, GB2BContact)
          .Name.Value = sourceB2B.Name
          .Description.Value = sourceB2B.Description
          .AdditionalName.Value = sourceB2B.AdditionalName
          .Iban.Value = sourceB2B.Iban
          .Unique_Id.Value = sourceB2B.UID
          .ContractCustomer_CompanyCode.Value = ""
          .ContractCustomer_Code.Value = ""
          .UpdateNeeded.Value = False
        End With

      End If

      With c
        .CompanyCode.Value = partner.CompanyCode.Value
        .ContactID.Value = contact.externalContactId
        .Abbreviation.Value = contact.Abbreviation
        .Salutation.Value = contact.Salutation
        .Phone.Value = contact.Phone
        .MobilePhone.Value = contact.MobilePhone
        .Fax.Value = contact.Fax
        .EMail.Value = contact.Email
        .Website.Value = contact.WebSite
        .DTAContactID.Value = contact.Id

        If contact.Addresses IsNot Nothing Then

          _addresses = New List(Of GAddress)

          For Each address As Address In contact.Addresses
            _addresses.Add(GetNewAddress(address))
          Next

        End If

        If contact.Attributes IsNot Nothing Then

          _attributes = New List(Of GContactAttribute)

          For Each attribute As ContactAttribute In contact.Attributes
            If Not String.IsNullOrEmpty(attribute.AttributeKey) Then
              _attributes.Add(GetNewAttribute(attribute))
            End If
          Next

        End If

      End With

      GetNewContact = c
    End Function

    Private Function GetNewAddress(ByVal address As Address) As GAddress

      GetNewAddress = New GAddress
      With GetNewAddress
        .Position = address.Position
        .FirstAddress.Value = address.Address1stLine
        .SecondAddress.Value = address.Address2ndLine
        .ThirdAddress.Value = address.Address3rdLine
        .FourthAddress.Value = address.Address4thLine
        .City.Value = address.City
        .PostalCode.Value = address.ZipCode
        .Region.Value = address.RegionName
        ' The country is stored as the text form of the request's country code.
        .Country.Value = address.CountryCode.ToString
      End With

    End Function

    Private Function GetNewAttribute(ByVal attribute As ContactAttribute) As GContactAttribute

      GetNewAttribute = New GContactAttribute
      With GetNewAttribute
        ' Only the key and the string value are kept for contact attributes.
        .AKey.Value = attribute.AttributeKey
        .StringValue.Value = attribute.AttributeValue
      End With

    End Function

    Private Function GetGender(ByVal gender As GenderTypeEnum, ByVal genderSpecified As Boolean) As GDeclaration.EGender

      ' An unspecified gender becomes UNDEFINED, whatever gender value was sent.
      If Not genderSpecified Then Return GDeclaration.EGender.UNDEFINED

      Select Case gender
        Case GenderTypeEnum.Male
          Return GDeclaration.EGender.MALE

        Case GenderTypeEnum.Female
          Return GDeclaration.EGender.FEMALE
      End Select

    End Function

    ''' <summary>
    ''' Reads a B2C photo directly from the request contact; other contact kinds and missing photos
    ''' give Nothing.
    ''' </summary>
    Private Function GetPhoto(ByVal contact As Contact) As Byte()

      If contact.GetType Is GetType(B2CContact) AndAlso CType(contact, B2CContact).Photo IsNot Nothing Then
        Return CType(contact, B2CContact).Photo.Data
      Else
        Return Nothing
      End If

    End Function

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Resolution runs in a fixed order. No contact means the anonymous id and nothing to store. A
    ''' contact equal to one already wrapped for this order reuses that id and is not stored again.
    ''' An empty id, or a mismatch with the stored contact under that id, draws a new id from
    ''' GSynchronizer and creates the contact. Otherwise the stored contact is updated under its own
    ''' id.
    ''' </summary>
    Public Sub New(ByVal contact As Contact, _
                   ByVal session As GSession, _
                   ByRef wrappers As List(Of ContactWrapper))


      If contact Is Nothing Then
        _contactId = session.partner.Anonymous_ContactID.Value
        'Me._contact remains nothing
        Exit Sub
      End If

      _contact = GetNewContact(contact, session.partner)

      Dim contactId As String = FindIdInList(_contact, wrappers)
      If contactId <> "" Then
        _contactId = contactId
        Exit Sub
      End If

      ' OrElse keeps IsContactExists from querying the database when the id is empty, since such a
      ' contact is always created.
      If _contact.ContactID.Value = "" OrElse Not IsContactExists(_contact, session.mdb) Then

        _contact.ContactID.Value = GSynchronizer.GetNewContactId(session.pc.Partner_CompanyCode, session.partner.CashDeskCode, session.mdb)
        _contactId = _contact.ContactID.Value
        _action = EAction.ECreateContact
        _contact.UpdateNeeded.Value = False
        wrappers.Add(Me)

      Else

        _contactId = _contact.ContactID.Value
        _action = EAction.EUpdateContact
        ' Only updated contacts are flagged UpdateNeeded; newly created ones keep the flag False.
        _contact.UpdateNeeded.Value = True
        wrappers.Add(Me)

      End If

    End Sub

#End Region

  End Class

#End Region

End Class
