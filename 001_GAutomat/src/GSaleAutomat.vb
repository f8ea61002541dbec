' Runs a cash-desk shift from opening to closing and records each sale into it. OpenCashDesk
' resumes or creates the current cash state and sets the shared counters: the transaction record
' SOpeTransaction, the internal-reference counter SOpeInternalRef and the last-ticket number
' SCSNumLastTicket. Each WriteTransaction then writes sale lines, payments and the updated cash
' state inside one database transaction and prepares the next transaction record. StopCashDesk
' closes the shift. When bNoAccount is set, the public entry points return at once without
' touching the database.
Imports GSale
Imports GBasic
Imports GData

Friend Class GSaleAutomat

    ''' <summary>
    ''' True while a current cash state exists for the company, user, cash-desk model and cash desk
    ''' held in GSL.SCashState; with bNoAccount it always reports the desk as closed.
    ''' </summary>
    Public Function IsCashDeskNotClosed() As Boolean
        If bNoAccount Then Return (False)
        Return (GSL.IsExistCurrentSCashState(GSL.SCashState.CompanyCode, GSL.SCashState.UserCode, GSL.SCashState.CashDeskModelCode, GSL.SCashState.CashDeskCode))
    End Function

    ''' <summary>
    ''' Closes the shift only if one is open, its state can be reloaded and its control record can
    ''' be found or created; each failure is logged and returns False.
    ''' </summary>
    Public Function StopCashDesk() As Boolean

        If bNoAccount Then Return (True)

        ' Cb Action
        GGlobal.Trace(GBasicCS.TraceLevel.TR_OTHER_ACTION, "StopCashDesk")

        ' Test the access to the CashDesk
        If (Not IsCashDeskNotClosed()) Then
            GGlobal.LogError("The shift is already closed")
            Return (False)
        End If

        ' Read SaleCashState
        If (Not GSL.GetCurrentSCashState(GSL.SCashState.CompanyCode, GSL.SCashState.UserCode, GSL.SCashState.CashDeskModelCode, GSL.SCashState.CashDeskCode)) Then
            LogGError("StopCashDesk Error (1)")
            Return (False)
        End If

        ' Makes sure SCashStateControl points to a stored control record for this shift before it
        ' is updated again during the close.
        If Not CheckCashStateControl() Then
            LogGError("StopCashDesk Error (2)")
            Return (False)
        End If

        Return (StopCashDesk_())
    End Function

    ''' <summary>
    ''' Shared by StopCashDesk and by OpenCashDesk's signature check, so it assumes GSL.SCashState
    ''' and SCashStateControl are already loaded.
    ''' </summary>
    Private Function StopCashDesk_() As Boolean
        GSL.SCashState.Status = GSale.GDeclaration.ECashStateStatus.CLOSED
        If Not GSL.StopCashDesk(New GBasic.GBDate(Today), False) Then
            LogGError("StopCashDesk Error (3)")
            Return (False)
        End If
        ' Runs only after the close succeeded; its result is not checked, and the state connection
        ' is released either way.
        SCashStateControl.Update()
        GSL.DisconnectSCashState()
        Return (True)
    End Function

    ''' <summary>
    ''' Loads the control record matching the shift's internal reference into SCashStateControl, or
    ''' creates one whose TurnOver is the shift's turnover in the main currency so far; returns
    ''' False only if the store or update fails.
    ''' </summary>
    Private Function CheckCashStateControl() As Boolean
        Dim TurnOver As Double
        Dim TermAmount As Double

        If Not MSCashStateControl.FindSCashStateControlFromInternalRef(GSL.SCashState.CompanyCode, GSL.SCashState.InternalRef, SCashStateControl) Then
            GSL.CalculateTurnOver(GD.MainCurrency, Nothing, TurnOver, TermAmount, False)
            SCashStateControl.TurnOver.Value = TurnOver
            If Not SCashStateControl.AddNew() Then Return False
        Else
            If Not SCashStateControl.Update() Then Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Fills both outputs for display without changing any stored record: the turnover in the main
    ''' currency and, separately, the term-only turnover.
    ''' </summary>
    Public Sub GetCashDeskAmount(ByRef TurnOver As Double, ByRef TermAmount As Double)
        GSL.CalculateTurnOver(GD.MainCurrency, Nothing, TurnOver, Nothing, False)
        TermAmount = GSL.CalculateTurnOverTermOnly()
    End Sub

    ''' <summary>
    ''' Must run before any sale is written, because it sets SOpeTransaction, SOpeInternalRef and
    ''' SCSNumLastTicket, which the later methods rely on.
    ''' </summary>
    Public Function OpenCashDesk() As Boolean
        Dim SOperation As New GSale.GSOperation
        Dim numFirstTicket As Integer

        ' Cb Action
        If bNoAccount Then Return (True)

        ' An open shift is resumed; otherwise a new cash state and a control record with zero
        ' turnover are created.
        If (GSL.IsExistCurrentSCashState(GSL.SCashState.CompanyCode, GSL.SCashState.UserCode, GSL.SCashState.CashDeskModelCode, GSL.SCashState.CashDeskCode)) Then
            If (Not GSL.GetCurrentSCashState(GSL.SCashState.CompanyCode, GSL.SCashState.UserCode, GSL.SCashState.CashDeskModelCode, GSL.SCashState.CashDeskCode)) Then
                GoTo Err
            End If

            If Not CheckCashStateControl() Then GoTo Err

            ' Under the French fiscal rule, a resumed shift whose signature does not verify is
            ' closed at once and opening fails, so no sale can be added to it.
            If GD.GDConfig.FrenchFiscalRule AndAlso Not GSL.SCashState.VerifySignature() Then
                GGlobal.LogGError("Error OpenCashDesk: shift is not certified and must be closed")
                If StopCashDesk_() Then
                    ' Logged only when the forced close succeeded.
                    GGlobal.LogGError("Error OpenCashDesk: shift is not certified and has been closed") ' this message is used for restart process
                End If
                Return (False)
            End If
        Else
            If Not GSL.CreateCurrentSCashState(GSL.SCashState.CompanyCode, GSL.SCashState.UserCode, GSL.SCashState.CashDeskModelCode, GSL.SCashState.CashDeskCode) Then GoTo Err

            ' When a starting number is found, the last-ticket number is set one below it so the
            ' first GetNumFirstTicket call returns it; for example, found 500 gives NumLastTicket
            ' 499, and GetNumFirstTicket(1) then returns 500.
            If MSCashStateControl.FindNumFirstTicket(GSL.SCashState.CompanyCode, GSL.SCashState.UserCode, GSL.SCashState.CashDeskModelCode, GSL.SCashState.CashDeskCode, numFirstTicket) Then
                GSL.SCashState.NumFirstTicket = numFirstTicket
                GSL.SCashState.NumLastTicket = numFirstTicket - 1
                GSL.SCashState.Update(True)
            End If

            SCashStateControl.TurnOver.Value = 0
            If Not SCashStateControl.AddNew() Then GoTo Err
        End If

        ' Later tickets are numbered from this in-memory copy; WriteTransaction writes it back to
        ' the cash state.
        SCSNumLastTicket = GSL.SCashState.NumLastTicket

        ' Resumes from the next pending operation, taking its internal reference as the counter
        ' base; otherwise both counters start from zero and AddNewSOpeTransaction raises them to
        ' transaction 1 with internal reference 1.
        If GSL.FindNextOperation(SOperation) Then
            SOpeInternalRef = SOperation.InternalRef
            SOpeTransaction = SOperation
        Else
            ' no transaction to send to server
            SOpeInternalRef = 0
            SOpeTransaction = New GSale.GSOperation
            With SOpeTransaction
                .TransactionCode = 0
                .CompanyCode.Value = MyCompany.Code.Value
            End With
            If Not AddNewSOpeTransaction(True) Then GoTo Err
        End If
        TraceRemoteDBConnectionStatus()
        Return (True)

' The function has no Return here, so this path yields the default value False.
Err:
        GGlobal.LogGError("Error OpenCashDesk")
    End Function

    ''' <summary>
    ''' Sums the current sale lines. bSold counts requested quantities and False counts printed
    ''' tickets. bMagOnly keeps only lines whose context is EContextMagn. Amounts and VAT are split
    ''' by whether the customer pays. Non-printable products add to the amounts but not to
    ''' NbTickets.
    ''' </summary>
    Public Sub GetInfoTransaction(ByVal bSold As Boolean, ByVal bMagOnly As Boolean, _
                                  ByRef NbTickets As Short, ByRef CashAmount As Double, ByRef CustomerAmount As Double, _
                                  ByRef VATCashAmount As Double, ByRef VATCustomerAmount As Double)

        NbTickets = 0
        CashAmount = 0.0#
        CustomerAmount = 0.0#
        VATCashAmount = 0.0#
        VATCustomerAmount = 0.0#

        For Each SI As GSaleInfo In SaleInfos

            If bMagOnly And SI.ITick.Context <> GDeclaration.EContext.EContextMagn Then
                Continue For
            End If

            Dim mainOpe As GSaleOpeMain = SI.MainOpe
            Dim NbTickets_ As Short
            ' The same quantity also multiplies the price of the line and of its caution, so the
            ' choice changes the amounts as well as the count.
            If bSold Then
                NbTickets_ = mainOpe.QtyAsked
            Else
                NbTickets_ = mainOpe.NumberOfPrintedTickets
            End If
            If (mainOpe.Product.IsPrintable) Then NbTickets += NbTickets_
            Dim amount As Double = mainOpe.SOpe.TicketPrice.Value * NbTickets_
            ' For example, a price of 12 times 3 tickets adds 36 to CustomerAmount when
            ' _bCustomerPay is set, or to CashAmount otherwise; its VAT goes to the matching
            ' total.
            If mainOpe._bCustomerPay Then
                CustomerAmount += amount
                VATCustomerAmount += ComputeVAT(amount, mainOpe.SOpe.TaxRate.Value)
            Else
                CashAmount += amount
                VATCashAmount += ComputeVAT(amount, mainOpe.SOpe.TaxRate.Value)
            End If

            ' caution
            If mainOpe._Caution IsNot Nothing Then
                ' The caution has its own price, tax rate and payer flag, so it can go to the
                ' other total than its line.
                Dim amountCaution As Double = mainOpe._Caution.UnitPrice * NbTickets_
                Dim VATmountCaution As Double = ComputeVAT(amountCaution, mainOpe._Caution._TaxRate)
                If mainOpe._Caution._bCustomerPay Then
                    CustomerAmount += amountCaution
                    VATCustomerAmount += VATmountCaution
                Else
                    CashAmount += amountCaution
                    VATCashAmount += VATmountCaution
                End If
            End If

            ' Link operations
            For Each ovl As GSaleOpeLink In SI.LinkOpes
                ' Linked operations follow the same counting and splitting rules as the main
                ' operation, each with its own price, tax rate and payer flag.
                Dim NbTickets_ovl As Short
                If bSold Then
                    NbTickets_ovl = ovl.QtyAsked
                Else
                    NbTickets_ovl = ovl.NumberOfPrintedTickets
                End If
                If (ovl.IsPrintable) Then NbTickets += NbTickets_ovl
                Dim amount_ovl As Double = ovl.SOpe.TicketPrice.Value * NbTickets_ovl
                If ovl._bCustomerPay Then
                    CustomerAmount += amount_ovl
                    VATCustomerAmount += ComputeVAT(amount_ovl, ovl.SOpe.TaxRate.Value)
                Else
                    CashAmount += amount_ovl
                    VATCashAmount += ComputeVAT(amount_ovl, ovl.SOpe.TaxRate.Value)
                End If

                ' caution
                If ovl._Caution IsNot Nothing Then
                    Dim amountCaution As Double = ovl._Caution.UnitPrice * NbTickets_ovl
                    Dim VATmountCaution As Double = ComputeVAT(amountCaution, ovl._Caution._TaxRate)
                    If ovl._Caution._bCustomerPay Then
                        CustomerAmount += amountCaution
                        VATCustomerAmount += VATmountCaution
                    Else
                        CashAmount += amountCaution
                        VATCashAmount += VATmountCaution
                    End If
                End If
            Next

        Next
    End Sub

    ''' <summary>
    ''' Takes amount as tax-inclusive and returns the tax it contains, rounded to the main currency;
    ''' for example, 120 at 20 gives 120 - 120/1.2 = 20. A zero rate returns 0 without rounding.
    ''' </summary>
    Private Function ComputeVAT(ByVal amount As Double, ByVal tax As Double) As Double
        If tax = 0 Then
            Return (0)
        End If
        Return (GD.MainCurrency.RoundCurrencyPrecision(amount - amount / (1 + tax / 100)))
    End Function

    ''' <summary>
    ''' Records the current sale as one database transaction: sale lines, one payment per non-zero
    ''' share, the transaction record and the cash state with its signature. Any failure before the
    ''' commit rolls everything back and returns False.
    ''' </summary>
    Public Function WriteTransaction(ByVal PT As GData.GPaymentType, ByVal strPaymentReceipt As String, ByVal cardIssuer As String) As Boolean

        ' Cb Action
        If bNoAccount Then Return (True)

        Dim NbTickets As Short
        Dim CashAmount As Double
        Dim CustomerAmount As Double
        Dim VATCashAmount As Double
        Dim VATCustomerAmount As Double
        ' Uses printed-ticket counts, so the recorded amounts match what was printed.
        GetInfoTransaction(False, False, NbTickets, CashAmount, CustomerAmount, VATCashAmount, VATCustomerAmount)

        If (NbTickets = 0) Then
            LogError("WriteTransaction Error: no products sold")
            Return (False)
        End If


        ' A failure to begin also reaches Err, which still calls EndTransaction(False).
        If GSL.BeginTransaction Then

            ' A contract customer with order entry on, outside a reservation, needs a first
            ' UpdateSale(True) pass on every line before the normal pass.
            If ContractCustomer IsNot Nothing AndAlso Not IsReservation() AndAlso ContractCustomer.OrderEntry.Value Then
                ' it is a real sold
                For Each SI As GSaleInfo In SaleInfos
                    If Not SI.UpdateSale(True) Then
                        GoTo Err
                    End If
                Next
            End If

            For Each SI As GSaleInfo In SaleInfos
                If Not SI.UpdateSale(False) Then
                    GoTo Err
                End If
            Next

            'Cash Amount to update
            If GB.IsDoubleEQ(CashAmount, 0) OrElse AddPayment(PT, CashAmount, strPaymentReceipt, cardIssuer) Then

                'Customer Amount to update
                If GB.IsDoubleEQ(CustomerAmount, 0) OrElse AddPayment(GGlobal.CustomerPaymentType, CustomerAmount, "", "") Then

                    ' update SOpe transaction
                    If UpdateSOpeTransaction(False, CashAmount + CustomerAmount) Then

                        ' update SCashstate
                        GSL.SCashState.NumLastTicket = GGlobal.SCSNumLastTicket
                        ' The signature is refreshed before the state is saved; both must succeed
                        ' before the commit.
                        If GSL.SCashState.UpdateSignature() AndAlso GSL.SCashState.Update(False) Then
                            GSL.EndTransaction(True)
                            ' The control turnover and the next transaction record are written
                            ' after the commit, so a failure here is logged but does not undo the
                            ' sale.
                            SCashStateControl.TurnOver.Value += (CashAmount + CustomerAmount)
                            SCashStateControl.Update()
                            If Not AddNewSOpeTransaction(True) Then
                                LogGError("Error AddNewSOpeTransaction")
                                Return (False)
                            End If
                            TraceRemoteDBConnectionStatus()
                            Return (True)
                        End If
                    End If
                End If

            End If

        End If

Err:
        LogGError("Error WriteTransaction")
        ' Rolls back every write made since BeginTransaction.
        GSL.EndTransaction(False)
        Return (False)
    End Function

    ''' <summary>
    ''' Reuses the shared SOpeTransaction object: clears its client, contract, voucher and order
    ''' fields, raises TransactionCode by one and gives it a fresh internal reference, so each sale
    ''' gets its own transaction number.
    ''' </summary>
    Private Function AddNewSOpeTransaction(ByVal GCommit As Boolean) As Boolean
        With GGlobal.SOpeTransaction
            .CompanyCode.Value = GGlobal.MyCompany.Code.Value
            .OperationType = GSale.GDeclaration.EOperation.TRANSACTION
            .TransactionCode += 1
            .InternalRef = GetSOpeInternalRef()
            .Amountlabel.Value = ""
            .ClientCode.Value = ""
            .ClientCompanyCode.Value = ""
            .ContractCustomerCode.Value = ""
            .Voucher.Value = ""
            .OrderCompanyCode.Value = ""
            .OrderCode.Value = ""
            .MakeTransactionLabel(False, False, Nothing, .Voucher, Nothing, Nothing, Nothing, Nothing)
            Return (.AddNew(GCommit))
        End With
    End Function

    ''' <summary>
    ''' Fills the current transaction with client, order, contract and voucher data and the
    ''' formatted total. Client code and name go into the label only when a client is selected,
    ''' otherwise Nothing is passed. WriteTransaction passes GCommit False, so the update belongs to
    ''' the open database transaction.
    ''' </summary>
    Private Function UpdateSOpeTransaction(ByVal GCommit As Boolean, ByVal amount As Double) As Boolean
        Dim ClientCode As GBasic.GBString = Nothing
        Dim ClientLabel As GBasic.GBString = Nothing

        If GGC.Client IsNot Nothing Then
            ClientCode = New GBasic.GBString
            ClientLabel = New GBasic.GBString
            ClientCode.Value = GGC.Client.Code.Value
            ClientLabel.Value = GGC.Client.Name.Value
        End If

        SetClientToOperation(SOpeTransaction)
        GCRMOrder.SetOrderToOperation(SOpeTransaction)
        SetContractCustomerAndVoucherToSOperation(SOpeTransaction)

        With SOpeTransaction
            .Amountlabel.Value = GD.MainCurrency.FormatCurr(amount)
            .MakeTransactionLabel(False, False, ContractCustomer, .Voucher, ClientCode, ClientLabel, Nothing, Nothing)
            Return (.Update(GCommit))
        End With
    End Function

    ''' <summary>
    ''' Adds a payment operation under the current transaction code, with currency amount equal to
    ''' the amount and a zero difference. It returns True only if the operation is stored and, for
    ''' the CBPaymentType with a receipt, the receipt lines are stored too; the card-issuer entry's
    ''' result is not checked.
    ''' </summary>
    Private Function AddPayment(ByVal PaymentType As GPaymentType, ByVal amount As Double, ByVal strReceipt As String, ByVal cardIssuer As String) As Boolean
        Dim SOpe As New GSOperation

        With SOpe

            .TicketCompanyCode.Value = MyCompany.Code.Value
            .CompanyCode.Value = MyCompany.Code.Value
            .OperationType = GSale.GDeclaration.EOperation.PAYMENT
            ' Sharing the transaction code ties this payment to the transaction record that
            ' UpdateSOpeTransaction writes.
            .TransactionCode = SOpeTransaction.TransactionCode
            .InternalRef = GetSOpeInternalRef()
            .PaymentTypeCode.Value = PaymentType.Code.Value
            .MainCurrencyCode.Value = GD.MainCurrency.Code.Value
            .Amount.Value = amount
            .Difference.Value = 0
            .CurrencyCode.Value = GD.MainCurrency.Code.Value
            .CurrencyAmount.Value = amount
            .Amountlabel.Value = GD.MainCurrency.FormatCurr(.Amount.Value)
            .TicketLabel.Value = PaymentType.Label.Value
            .Label.Value = MMessage.FindMessage(2, 0) & " " & PaymentType.Label.Value

            SetContractCustomerAndVoucherToSOperation(SOpe)
            SetClientToOperation(SOpe)
            GCRMOrder.SetOrderToOperation(SOpe)

            ' Not committed here; WriteTransaction commits or rolls back all parts together.
            If Not .AddNew(False) Then Return False
        End With

        ' Set MoreInfo associated to payment
        If PaymentType IsNot CBPaymentType OrElse strReceipt = "" OrElse AddMoreInfoReceipt(SOpe, strReceipt) Then
            ' The card issuer is kept under code ICARD only for the CBPaymentType.
            If (PaymentType Is CBPaymentType AndAlso Not String.IsNullOrEmpty(cardIssuer)) Then
                Dim MINFO As New GSPaymentMoreInfo
                With MINFO
                    .Code.Value = "ICARD"
                    .Info.Value = cardIssuer
                End With
                SOpe.AddNewSPaymentMoreInfo(MINFO, False)
            End If
            ' Returning without this assignment leaves the default False.
            AddPayment = True
        End If

    End Function

    ''' <summary>
    ''' Always stores exactly five entries, SBRE1 to SBRE5, filling any unused one with a dot and a
    ''' line break; text beyond the fifth chunk is not stored. For example, "AB" &amp; vbLf &amp;
    ''' "CD" fills SBRE1 with all five characters and SBRE2 to SBRE5 with the filler.
    ''' </summary>
    Private Function AddMoreInfoReceipt(ByRef SOpe As GSOperation, ByVal strReceipt As String) As Boolean
        Dim i As Short
        Dim ind As Integer
        Dim res As String
        Dim caption As String
        Dim MINFO As New GSPaymentMoreInfo

        res = strReceipt
        Dim pos1 As Integer = 1
        For i = 1 To 5
            If pos1 <= Len(res) Then
                Dim pos2 As Integer = pos1
                ' Grows the chunk line by line, breaking after a line feed, while it stays
                ' under 128 characters; a first line too long to fit is cut at 128 characters.
                ' The unterminated tail is taken only if it is at most 128
                ' characters.
                Do
                    ind = InStr(pos2, res, vbLf)
                    If ind = 0 Then
                        ind = Len(res) + 1
                        If ind - pos1 > 128 Then
                            Exit Do
                        End If
                        pos2 = ind
                        Exit Do
                    End If
                    ind += 1
                    If ind - pos1 >= 128 Then
                        Exit Do
                    End If
                    pos2 = ind
                Loop
                ' pos2 still equals pos1 when the first line, or an unterminated tail, is longer
                ' than the limit; taking a fixed 128 characters keeps the loop advancing.
                If pos2 = pos1 Then pos2 = pos1 + 128
                caption = Mid(res, pos1, pos2 - pos1)
                pos1 = pos2
            Else
                caption = "." & vbCrLf
            End If
            With MINFO
                ' The same MINFO object is given a new code and text before each add.
                .Code.Value = "SBRE" + CStr(i)
                .Info.Value = caption
            End With
            If Not SOpe.AddNewSPaymentMoreInfo(MINFO, False) Then
                Return (False)
            End If
        Next
        Return (True)
    End Function

    ''' <summary>
    ''' The shared counter is raised before returning, so the first call after OpenCashDesk starts
    ''' from zero returns 1.
    ''' </summary>
    Public Function GetSOpeInternalRef() As Double
        SOpeInternalRef += 1
        Return SOpeInternalRef
    End Function

    ''' <summary>
    ''' Returns the current control number and then reserves Qty numbers, saving the new value to
    ''' SCashDesk at once; for example, 10 with Qty 3 returns 10 and stores 13.
    ''' </summary>
    Public Function GetNumControlTicket(ByVal Qty As Short) As Integer
        GetNumControlTicket = NumControlTicket
        NumControlTicket = NumControlTicket + Qty
        SCashDesk.NumTicket = NumControlTicket
        SCashDesk.Update()
    End Function

    ''' <summary>
    ''' Reserves Qty ticket numbers in memory only: 499 with Qty 3 returns 500 and leaves 502. The
    ''' new value reaches the cash state when WriteTransaction saves it.
    ''' </summary>
    Public Function GetNumFirstTicket(ByVal Qty As Short) As Integer
        GetNumFirstTicket = SCSNumLastTicket + 1
        SCSNumLastTicket += Qty
    End Function


    ''' <summary>
    ''' Copies the selected client's company and code onto the operation, or clears both fields when
    ''' no client is selected, so no earlier client is left on it.
    ''' </summary>
    Private Sub SetClientToOperation(ByRef SOperation As GSale.GSOperation)
        If GGC.Client IsNot Nothing Then
            SOperation.ClientCompanyCode.Value = GGC.Client.CompanyCode.Value
            SOperation.ClientCode.Value = GGC.Client.Code.Value
        Else
            SOperation.ClientCompanyCode.Value = ""
            SOperation.ClientCode.Value = ""
        End If
    End Sub

End Class
