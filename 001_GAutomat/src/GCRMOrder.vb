Imports GSale
Imports GACDTA
Imports GData
Imports GBasic
Imports GGCLient

Friend Class GCRMOrder

    Public Shared CRMOrder As GCRMOrder


    Public Order As GOrder
    Public Client As GClient
    Public OrderItems As New List(Of GOrderItem)
    Public LockDone As Boolean
    Public LockSuccessful As Boolean

    Private Shared _clients As New Dictionary(Of String, GClient)


    Public Shared ReadOnly Property CRMPaymentType() As GPaymentType
        Get
            ' An empty configured code gives no payment type, and GetReservations_ then refuses
            ' with ErrCRMPaymentNotDefined.
            If String.IsNullOrEmpty(GGC.CConfig.OrderCreditPaymentType.Value) Then
                Return Nothing
            End If
            Return GDataProxy.GetPaymentType(GGC.CConfig.OCreditPayment_CompanyCode, GGC.CConfig.OrderCreditPaymentType)
        End Get
    End Property

    Public Shared Sub SetOrderToOperation(ByVal SOpe As GSale.GSOperation)
        ' Without a current order, only the order company code and order code are blanked.
        If CRMOrder IsNot Nothing Then
            SOpe.OrderCompanyCode.Value = CRMOrder.Order.CompanyCode.Value
            SOpe.OrderCode.Value = CRMOrder.Order.Code.Value
            SOpe.ExternalRef.Value = CRMOrder.Order.ExternalRef.Value
            SOpe.Voucher.Value = CRMOrder.Order.Voucher.Value
            Return
        End If

        SOpe.OrderCompanyCode.Value = ""
        SOpe.OrderCode.Value = ""
    End Sub


    #Region "Interactions with CRM"

    ' - CRM is always updated, even if the reservation was not locked
    ' - transaction is open
    ' - in case of problem, transaction is rolled back
    ' - closing the transaction is not managed here
    Public Shared Function UpdateReservedOrder() As Boolean
        ' With no order, or no successful lock, CRM is left untouched and True is returned so the
        ' sale can finish.
        If CRMOrder Is Nothing Then Return True
        If Not CRMOrder.LockSuccessful Then Return True

        If Not GGC.BeginTransaction Then Return False

        ' - Warning : if error on AutoSync for the main operation or the SOOrders linked
        '   client would not be defined properly
        For Each Si As GSaleInfo In SaleInfos
            ' Any failed part jumps to the rollback, so no part of the batch is committed alone.
            If Not UpdateSOOrder(Si.MainOpe) Then GoTo bye
            For Each linkOpe In Si.LinkOpes
                If Not UpdateSOOrder(linkOpe) Then GoTo bye
            Next
        Next

        ' A failed commit returns False without the rollback at bye.
        If Not GGC.EndTransaction(True) Then Return False

        Return True

        ' if error
bye:
        ' This runs inside the open transaction, and the rollback undoes every part already
        ' written.
        LogGError("GCRMOrder.UpdateReservedOrder failed")
        GGC.EndTransaction(False)
        Return False
    End Function

    ''' <summary>
    ''' The lock is attempted at most once per CRMOrder. Later calls return the cached result,
    ''' failure included, until GetReservations builds a new CRMOrder.
    ''' </summary>
    Public Shared Function LockReservedOrder() As Boolean
        If CRMOrder Is Nothing Then
            Return True

        ElseIf CRMOrder.LockDone Then
            Return CRMOrder.LockSuccessful

        Else
            CRMOrder.LockSuccessful = CRMOrder.LockReservedOrder_()
            CRMOrder.LockDone = True
            Return CRMOrder.LockSuccessful
        End If
    End Function

    ' - transaction is open
    ' - in case of problem, transaction is rolled back
    ' - closing the transaction is not managed here
    ' - The CRM is updated calling UpdateReservedOrder
    Private Function LockReservedOrder_() As Boolean
        ' check if reserved order still exists
        If Not Order.Find(Order.WorkTable, Order.CompanyCode, Order.Code) Then
            LogGError("GCRMOrder.LockReservedOrder failed. Order does not exist anymore")
            Return False
        End If

        ' check if we can lock the order
        For Each Si As GSaleInfo In SaleInfos
            ' main ope always first
            If Not CheckSOOrder(Si.MainOpe) Then Return False

            ' Linked parts are checked after their main part. Every check runs before the
            ' transaction opens, so a refused part leaves CRM unchanged.
            For Each linkOpe In Si.LinkOpes
                If Not CheckSOOrder(linkOpe) Then Return False
            Next
        Next

        ' At this point reservation is valid to be reedited
        If Not GGC.BeginTransaction Then Return False

        ' change status of order
        ' with AutoSync, the client is affected in the Workable on CRM
        ' and modified with a Deletion hook on the CRM
        If Order.WorkTable = GGCLient.GDeclaration.EOrderWorkTable.EOrderW_WebBOturl Then
            ' The order leaves the web table before any part is locked, and a failed transfer
            ' rolls back.
            If Not Order.Transfer(GGCLient.GDeclaration.EOrderWorkTable.EOrderW_TransferedFromWeb, False) Then
                GoTo bye
            End If
            ' The in-memory work table follows only after CRM accepted the transfer.
            Order.WorkTable = GGCLient.GDeclaration.EOrderWorkTable.EOrderW_TransferedFromWeb
        End If

        For Each Si As GSaleInfo In SaleInfos
            ' main ope always first
            If Not LockSOOrder(Si.MainOpe) Then GoTo bye

            For Each linkOpe In Si.LinkOpes
                If Not LockSOOrder(linkOpe) Then GoTo bye
            Next
        Next

        ' A failed commit returns False, and LockReservedOrder caches that as the lock result.
        If Not GGC.EndTransaction(True) Then Return False

        Return True

bye:
        LogGError("GCRMOrder.LockReservedOrder failed")
        GGC.EndTransaction(False)
        Return False
    End Function

    ''' <summary>
    ''' With Quantity 3 and 1 already printed in CRM, exactly 2 printed by this sale gives True,
    ''' while 1 or 3 gives False. Parts that are not printable or have no order item always pass.
    ''' </summary>
    Private Shared Function IsPrintOK(ByVal saleope As GSaleOpe) As Boolean
        ' the print is OK only if the operation is printable (a genuine ticket delivered by a cash desk)
        If Not saleope.IsPrintable Then Return True

        If saleope._OrderItem Is Nothing Then Return True

        With saleope._OrderItem.Operation

            Return .RealNumberOfPrinted + saleope.SOpe.RealNumberOfPrinted = .Quantity
        End With
    End Function

    ' - RealNumberOfPrinted
    ' - NumControlTicket
    ' - NumFirstTicket
    ' - SCashState_InternalRef
    '
    Private Shared Function UpdateSOOrder(ByVal saleope As GSaleOpe) As Boolean
        If saleope._OrderItem Is Nothing Then Return True

        With saleope._OrderItem.Operation
            If saleope.IsPrintable Then
                ' The count is overwritten, not added. With Quantity 4 locked as 4 and 3 tickets
                ' printed by this sale, CRM ends at 3.
                .RealNumberOfPrinted = CShort(saleope.NumberOfPrintedTickets)
                ' These are filled only while still zero, so the numbers from the first print
                ' survive a retry.
                If .NumControlTicket = 0 Then .NumControlTicket = saleope.SOpe.NumControlTicket
                If .NumFirstTicket = 0 Then .NumFirstTicket = saleope.SOpe.NumFirstTicket
            Else
                .RealNumberOfPrinted = CShort(saleope.NumberOfPrintedTickets)
            End If

            .SCashState_InternalRef.Value = GSL.SCashState.InternalRef.Value

            Return .Update(False)
        End With
    End Function

    ' - RealNumberOfPrinted
    ' - worktable
    ' - SCashState_InternalRef
    '
    Private Function LockSOOrder(ByVal saleope As GSaleOpe) As Boolean
        If saleope._OrderItem Is Nothing Then Return True

        With saleope._OrderItem.Operation
            .WorkTable = GGCLient.GDeclaration.EOrderWorkTable.EOrderW_TransferedFromWeb
            ' Marks every part as fully printed in CRM while this kiosk produces it. Another
            ' desk's CheckSOOrder then finds its loaded count differs and refuses the order.
            ' UpdateReservedOrder later replaces this with the real count.
            .RealNumberOfPrinted = .Quantity

            .SCashState_InternalRef.Value = GSL.SCashState.InternalRef.Value

            Return .Update(False)
        End With
    End Function

    Private Function CheckSOOrder(ByVal saleope As GSaleOpe) As Boolean
        If saleope._OrderItem Is Nothing Then Return True

        With saleope._OrderItem.Operation
            ' read the CRM version of the SOOrder
            Dim tmp As New GSOOrder
            If Not Order.FindSOOrder(New GBDouble(.InternalRef), tmp) Then
                LogGError("Order part does not exist anymore. product:" & .TicketCode.Value & CInt(.TicketUsage) & " ref:" & .InternalRef)
                Return False
            End If

            ' check if the printing is already done
            If tmp.RealNumberOfPrinted <> .RealNumberOfPrinted Then
                LogGError("Order part is being produced on another cash desk. product:" & .TicketCode.Value & CInt(.TicketUsage) & " ref:" & .InternalRef)
                Return False
            End If

            Return True
        End With
    End Function

    Public Shared Function GetReservations(ByVal reservationNumber As String) As GDeclaration.GetReservationsStatus
        ' The error is reset first so the generic line is logged only when the failure logged
        ' nothing itself.
        GGlobal.ResetLastError()
        Dim ret As GDeclaration.GetReservationsStatus = GetReservations_(reservationNumber)
        If ret <> GDeclaration.GetReservationsStatus.Success AndAlso GetLastError = "" Then
            GGlobal.LogError("GetReservations failed : status=" & ret.ToString)
        End If
        Return ret
    End Function

    Public Shared Function GetReservations_(ByVal reservationNumber As String) As GDeclaration.GetReservationsStatus
        If Not GGC.IsConnected Then Return GDeclaration.GetReservationsStatus.ErrCRMNotConnected
        If CRMPaymentType Is Nothing Then Return GDeclaration.GetReservationsStatus.ErrCRMPaymentNotDefined

        Dim reservedOrder As GOrder
        Dim refGreservation As New GBasic.GBString(reservationNumber)

        ' *********************
        ' - Retrieve the order
        reservedOrder = New GOrder

        ' Only web or transferred orders can be produced. The canceled and past-date tables only
        ' choose the error returned.
        If reservedOrder.FindFromRef(GGCLient.GDeclaration.EOrderWorkTable.EOrderW_WebBOturl, UI.CompanyCode, refGreservation) Then GoTo okey
        If reservedOrder.FindFromRef(GGCLient.GDeclaration.EOrderWorkTable.EOrderW_TransferedFromWeb, UI.CompanyCode, refGreservation) Then GoTo okey

        If reservedOrder.FindFromRef(GGCLient.GDeclaration.EOrderWorkTable.EOrderW_LogCanceledOrder, UI.CompanyCode, refGreservation) Then Return GDeclaration.GetReservationsStatus.ErrCanceled
        If reservedOrder.FindFromRef(GGCLient.GDeclaration.EOrderWorkTable.EOrderW_PastDate, UI.CompanyCode, refGreservation) Then Return GDeclaration.GetReservationsStatus.ErrAlreadyProduced

        ' The connection is checked again so that a link lost during the lookups reports
        ' ErrCRMNotConnected rather than ErrNoExist.
        If Not GGC.IsConnected Then Return GDeclaration.GetReservationsStatus.ErrCRMNotConnected

        Return GDeclaration.GetReservationsStatus.ErrNoExist

okey:

        ' reservation done via queue management system. Reservation not direct
        If Not String.IsNullOrEmpty(GGC.CConfig.OSourceForQueue.Value) Then
            If reservedOrder.OrderSource_ListCode.Value = GGC.CConfig.OSourceForQueue.Value Then
                ' ne doit pas se comporter comme un ClientNumber (retour xml vide)
                Return GDeclaration.GetReservationsStatus.ErrNoExist
            End If
        End If

        ' *********************
        ' - retrieve the clients

        CRMOrder = New GCRMOrder
        ' CRMOrder is replaced only after the lookups above, so their error returns leave the
        ' previous one in place. Any later error return leaves this partly filled one. A new
        ' instance starts with LockDone False, which allows a fresh lock.
        CRMOrder.Order = reservedOrder

        CRMOrder.Client = GetClient(UI.CompanyCode, reservedOrder.Client_Code)   ' possible null
        If CRMOrder.Client Is Nothing Then Return GDeclaration.GetReservationsStatus.ErrB2CNotFound

        ' load contract customer 
        ' 1 ticket can have 3 price groups and thus potentially 3 contract customers. Here only the main ope is corrected
        ' It will be better to retrieve properly the contract customers while producing the SOOrders
        If Not String.IsNullOrEmpty(CRMOrder.Order.ContractCustomer_Code.Value) Then
            ' This is set or cleared on every load, so an earlier order's contract customer does
            ' not carry over.
            ContractCustomer = GDataProxy.GetContractCustomer(CRMOrder.Order.ContractCustomer_CompanyCode, CRMOrder.Order.ContractCustomer_Code)
        Else
            ContractCustomer = Nothing
        End If

        ' *********************************
        ' get the SOOrders for the reservation or the reedition
        ' GMI (for prepaid for); SIO (main ticket); ACT; PLU (variant) of the main ticket

        ' list of SOOrder that are used to produce content of the JSO
        ' take the SO that need to be printed if the Reservation is locked
        ' or every part not yet printed if there is a retry
        Dim OrderSOs As List(Of GSOOrder)
        ' An order already in the transferred table was locked before, so this is a retry that
        ' takes only the parts still to reprint.
        If reservedOrder.WorkTable = GGCLient.GDeclaration.EOrderWorkTable.EOrderW_TransferedFromWeb Then
            ' retry (the reservation is locked)
            If Not reservedOrder.PrepareOrderForReedition(True) Then
                LogGError("Error PrepareOrderForReedition")
                Return GDeclaration.GetReservationsStatus.ErrProductNotFound
            End If

            OrderSOs = New List(Of GSOOrder)(reservedOrder.GetSOOrdersForReedition())
        Else
            ' first get (reservation not yet locked)
            OrderSOs = New List(Of GSOOrder)(reservedOrder.GetSOOrders())
        End If

        ' completely delivered SOOrder are not taken into account
        ' It is the case when a download was done
        ' and I am in the case of a retry
        For Each tmp In OrderSOs.ToArray()
            ' A part with Quantity 0 is fully delivered and dropped, while one negative quantity
            ' rejects the whole reservation. ToArray lets the loop remove from the list.
            If tmp.Quantity = 0 Then
                OrderSOs.Remove(tmp)

            ElseIf tmp.Quantity < 0 Then
                Return GDeclaration.GetReservationsStatus.ErrNegativeQuantity
            End If
        Next

        If OrderSOs.Count = 0 Then
            ' With nothing left, a locked order counts as already produced and an unlocked one as
            ' empty.
            If reservedOrder.WorkTable = GGCLient.GDeclaration.EOrderWorkTable.EOrderW_TransferedFromWeb Then
                Return GDeclaration.GetReservationsStatus.ErrAlreadyProduced
            Else
                Return GDeclaration.GetReservationsStatus.ErrEmptyReservedOrder
            End If
        End If

        CRMOrder.OrderItems = New List(Of GOrderItem)

        ' only the main tickets are added to OrderItems
        Do While OrderSOs.Count > 0
            ' The first remaining part becomes a main ticket, and its linked parts are those whose
            ' MainInternalRef equals its InternalRef. List order therefore decides which parts
            ' become main.
            Dim so As GSOOrder = OrderSOs.Item(0)
            OrderSOs.Remove(so)
            Dim item As GOrderItem = LoadOrderItem(so)

            If item Is Nothing Then
                Return GDeclaration.GetReservationsStatus.ErrInvalidProduct
            End If

            CRMOrder.OrderItems.Add(item)

            ' Complete the list of operations linked to the main ope
            ' the main operation is the first element

            For Each zSO As GSOOrder In OrderSOs.ToArray()
                If zSO.MainInternalRef = so.InternalRef Then
                    OrderSOs.Remove(zSO)
                    Dim zItem As GOrderItem = LoadOrderItem(zSO)

                    If zItem Is Nothing Then
                        Return GDeclaration.GetReservationsStatus.ErrInvalidProduct
                    End If

                    ' Clients come from the GetClient cache, so IsNot means a different company
                    ' and code. A linked part for another client that prints on its own becomes a
                    ' separate item. Otherwise it stays on the main item.
                    If zItem.Client IsNot item.Client AndAlso IsLinkTicketPrintable(item.Ticket, item.PriceGroup, zItem.Ticket) Then
                        CRMOrder.OrderItems.Add(zItem)
                    Else
                        ' attribute item and calculate if it is printable
                        item.LinkedOperations.Add(zItem)
                    End If

                End If
            Next
        Loop

        ' initialisation of the GSaleInfo 
        For Each item As GOrderItem In CRMOrder.OrderItems
            ' phase 1 : reservation
            Dim PCat As New GPriceCategory(GDeclaration.EContext.EContextReservation, Nothing, item.PriceGroup, Nothing)
            ' A failure in reservation set-up, sale preparation or validation rejects the whole
            ' reservation with ErrInvalidProduct.
            Dim ti As New GTicketInfo(PCat, item.PriceGroup, item.Ticket, item.TicketUsage)
            If Not ti.InitReservation(item) Then
                Return GDeclaration.GetReservationsStatus.ErrInvalidProduct
            End If

            ' Set currentClient
            GGC.Client = item.Client

            ' phase 2 : sale
            ' GSaleInfo does not call the prices or the complex manager
            Dim SInfo As New GSaleInfo(ti)
            If Not SInfo.PrepareSale() Then
                Return GDeclaration.GetReservationsStatus.ErrInvalidProduct
            End If

            ' test the consistency with the reservations
            If Not SInfo.ValidateSale(item) Then
                Return GDeclaration.GetReservationsStatus.ErrInvalidProduct
            End If
        Next

        Return GDeclaration.GetReservationsStatus.Success
    End Function

    ''' <summary>
    ''' A link ticket matched by code, company and MinUnit prints separately only when it is not
    ''' printed on the main ticket and is itself printable. An unmatched one uses its own Printable
    ''' flag.
    ''' </summary>
    Private Shared Function IsLinkTicketPrintable(ByVal mainTicket As GTicket, ByVal priceGroup As GPriceGroup, ByVal lt As GTicket) As Boolean
        Dim links() As GData.GLinkTicket = mainTicket.FindAllLinkTicketsInPG(priceGroup)
        If links IsNot Nothing Then
            For Each lti As GLinkTicket In links
                If lt.Code.Value = lti.Ticket.Code.Value And _
                    lt.CompanyCode.Value = lti.Ticket.CompanyCode.Value AndAlso _
                    lt.MinUnit = lti.Ticket.MinUnit Then

                    Return Not lti.PrintedOnMainTicket And lt.Printable.Value
                End If
            Next
        End If

        Return lt.Printable.Value
    End Function

    Private Shared Function GetClient(ByVal clientCompanyCode As GBString, ByVal clientCode As GBString) As GClient
        ' The key is company and code joined by a dash, for example "C1-42".
        Dim Key As String = clientCompanyCode.Value + "-" + clientCode.Value
        Dim foundClient As GClient = Nothing
        ' A miss is cached as Nothing, and repeat lookups raise a "B2C not found" warning instead
        ' of asking CRM again.
        If _clients.TryGetValue(Key, foundClient) Then
            If foundClient Is Nothing Then
                GB.Error.InitWithString("B2C not found", GBasic.GDeclaration.EErrorLevel.EErrorLevel_Warning, "GCRMOrder", "GetClient", Key)
            End If
        Else
            ' try to retrieve the client 
            foundClient = New GGCLient.GClient
            If Not GGC.FindClient(clientCompanyCode, clientCode, foundClient) Then
                foundClient = Nothing
            End If
            _clients(Key) = foundClient
        End If

        Return foundClient
    End Function

    Private Shared Function LoadOrderItem(ByVal so As GSOOrder) As GACDTA.GOrderItem
        Dim item As New GOrderItem
        item.LinkedOperations = New List(Of GOrderItem)

        item.Operation = so
        item.TicketUsage = so.TicketUsage
        item.Client = GetClient(so.ClientCompanyCode, so.Client_Code)
        If item.Client IsNot Nothing Then
            ' The photo is PathPhoto\<client code>.jpg, so client 42 gives "...\42.jpg". PhotoPath
            ' stays unset when no file exists.
            Dim path As String = GGC.PathPhoto & "\" & item.Client.Code.Value & ".jpg"
            If System.IO.File.Exists(path) Then
                ' affected to the PhotoPath field of the client
                ' to be able to verify easily after the INF
                ' read by the ticket
                item.PhotoPath = path
            End If
        End If

        item.PriceGroup = GDataProxy.GetPriceGroup(so.CompanyCode, so.PriceGroupCode)
        ' A missing price group or ticket returns Nothing, which callers turn into
        ' ErrInvalidProduct.
        If item.PriceGroup Is Nothing Then Return Nothing

        item.Ticket = GDataProxy.GetTicket(item.PriceGroup.PriceGroupCodeAndCompany, New GTicketCodeUsage(so.CompanyCode.Value, so.TicketCode.Value, so.TicketUsage))
        If item.Ticket Is Nothing Then
            ' probably VirtualTicketParent in CRM
            Return Nothing
        End If

        item.Attributes = New List(Of GSMIOrder)
        ' GMI
        Dim Smi As New GSMIOrder
        Dim Cr As Boolean = so.FindFirstSMIOrder(Smi)

        While Cr
            item.Attributes.Add(Smi)
            ' A new GSMIOrder for each read keeps list entries distinct, and the one filled by the
            ' failing read is dropped.
            Smi = New GSMIOrder
            Cr = so.FindNextSMIOrder(Smi)
        End While

        Return item
    End Function
    #End Region

End Class
