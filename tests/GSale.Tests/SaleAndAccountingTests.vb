''' <summary>
''' The sale database written as the sale automat writes it (GSL), and its shifts loaded into the
''' accounting database as the accounting program loads them (GA), on the project's PostgreSQL
''' (DSNs GSale, GAccount, GData of db/odbc.ini). Each run works under a company of its own.
''' </summary>
Public Class SaleAndAccountingTests
    ''' <summary>
    ''' One GSL and one GA serve every test of the class.
    ''' </summary>
    Private Shared ReadOnly GSL As GGSale = New GSLGlobal().GSL
    Private Shared ReadOnly GA As GGAccount = New GAGlobal().GA
    ''' <summary>
    ''' The company code comes from the time of day down to hundredths of a second, so each run
    ''' writes under a company row of its own.
    ''' </summary>
    Private Shared ReadOnly Company As New GBString("S" & Now.ToString("HHmmssff"))
    ''' <summary>
    ''' Every shift is closed under this fixed day and looked up by it.
    ''' </summary>
    Private Shared ReadOnly Day As New GBDate(New Date(2024, 1, 5))

    ''' <summary>
    ''' The company row is inserted before GA.Init is given that company. A shared constructor runs
    ''' once, before the first test.
    ''' </summary>
    Shared Sub New()
        Dim Main As New GMDB
        Assert.True(Main.Init("GData"), GBGlobal.GB.Error.ToString())
        Assert.True(Main.ExecuteQuery("INSERT INTO Company (Code, Name) VALUES (?, ?)", Company.Value, "Test"))
        Assert.True(GSL.Init(), GBGlobal.GB.Error.ToString())
        Assert.True(GA.Init(Company), GBGlobal.GB.Error.ToString())
    End Sub

    ''' <summary>
    ''' Every line belongs to transaction 1 and sells AD. The price is Amount / Max(Quantity, 1):
    ''' the sale gives 24 / 2 = 12, and the zero-quantity payment keeps 24 instead of dividing by
    ''' zero. Only payments get CASH.
    ''' </summary>
    Private Shared Function Operation(ByVal Type As EOperation, ByVal Ref As Integer, ByVal Quantity As Integer, ByVal Amount As Double) As GSOperation
        Dim Ope As New GSOperation
        Ope.CompanyCode.Value = Company.Value
        Ope.OperationType = Type
        Ope.TransactionCode = 1
        Ope.InternalRef = Ref
        Ope.TicketCode.Value = "AD"
        Ope.Quantity = Quantity
        Ope.TicketPrice.Value = Amount / Math.Max(Quantity, 1)
        Ope.Amount.Value = Amount
        Ope.TaxRate.Value = 20
        Ope.PaymentTypeCode.Value = If(Type = EOperation.PAYMENT, "CASH", "")
        Return Ope
    End Function

    ''' <summary>
    ''' Opens a shift of a desk and writes one sale transaction in it as WriteTransaction does: the
    ''' transaction, a sale of two tickets with their serials, a voucher line, the cash payment
    ''' with its receipt line; then signs and saves the shift.
    ''' </summary>
    Private Shared Sub WriteSale(ByVal Desk As String)
        With GSL.SCashState
            .CompanyCode.Value = Company.Value
            .UserCode.Value = "U1"
            .CashDeskModelCode.Value = "M1"
            .CashDeskCode.Value = Desk
        End With
        ' The desk must have no open shift yet. Each test uses its own desk (D1, D4), so creating
        ' a shift here cannot find one left by another test.
        Assert.False(GSL.IsExistCurrentSCashState(Company, GSL.SCashState.UserCode, GSL.SCashState.CashDeskModelCode, GSL.SCashState.CashDeskCode))
        Assert.True(GSL.CreateCurrentSCashState(Company, GSL.SCashState.UserCode, GSL.SCashState.CashDeskModelCode, GSL.SCashState.CashDeskCode), GBGlobal.GB.Error.ToString())
        Assert.True(GSL.SCashState.VerifySignature())

        ' InternalRefs run 1 to 4: transaction, sale, voucher, payment. The read-back test expects
        ' 2 and 3 as the lines of the transaction.
        Assert.True(GSL.BeginTransaction())
        Assert.True(Operation(EOperation.TRANSACTION, 1, 0, 0).AddNew())
        Dim Sale As GSOperation = Operation(EOperation.OpeSale, 2, 2, 24)
        Assert.True(Sale.AddNew())
        ' One serial per ticket of the two-ticket sale, numbered in order as SN1 and SN2.
        For i As Integer = 1 To 2
            Dim Serial As New GSSaleMoreInfo
            Serial.Code.Value = "CTNUM"
            Serial.Info.Value = "SN" & i
            Serial.NumOrder = i
            Serial.Quantity = 1
            Assert.True(Sale.AddNewSSaleMoreInfo(Serial))
        Next
        Assert.True(Operation(EOperation.OpeVoucher, 3, 1, 6).AddNew())
        Dim Payment As GSOperation = Operation(EOperation.PAYMENT, 4, 0, 24)
        Assert.True(Payment.AddNew())
        Dim Receipt As New GSPaymentMoreInfo
        Receipt.Code.Value = "SBRE1"
        Receipt.Info.Value = "Receipt"
        Assert.True(Payment.AddNewSPaymentMoreInfo(Receipt))
        ' The last ticket number is set before UpdateSignature, so the stored signature covers it
        ' and VerifySignature holds after the shift is reopened.
        GSL.SCashState.NumLastTicket = 2
        Assert.True(GSL.SCashState.UpdateSignature() AndAlso GSL.SCashState.Update(False))
        Assert.True(GSL.EndTransaction(True))
    End Sub

    Private Shared Function CloseAndList(ByVal Desk As String) As GCollectionGSCashState
        ' The status is set to CLOSED before StopCashDesk closes the shift under Day.
        GSL.SCashState.Status = ECashStateStatus.CLOSED
        Assert.True(GSL.StopCashDesk(Day, True), GBGlobal.GB.Error.ToString())
        Dim List As New GCollectionGSCashState
        Dim FileName As String = Nothing
        Dim SCS As New GSCashState
        ' FileName carries the search position from FindFirst to each FindNext. Each find fills a
        ' new GSCashState, and only the desk's own shifts are kept, keyed by InternalRef, because
        ' other desks of the company may have closed shifts on the same day.
        Dim Found As Boolean = GSL.FindFirstSCashStateWithDate(Company, Day, True, FileName, SCS)
        While Found
            If SCS.CashDeskCode.Value = Desk Then List.Add(SCS, SCS.InternalRef.Value)
            SCS = New GSCashState
            Found = GSL.FindNextSCashStateWithDate(Company, Day, True, FileName, SCS)
        End While
        ' Listing leaves a shift connected, so it is disconnected before returning.
        GSL.DisconnectSCashState()
        Return List
    End Function

    <Fact>
    Public Sub ASaleWrittenThroughGSLIsReadBackAndItsShiftClosesUnderItsDay()
        WriteSale("D1")
        ' The shift's ref is kept to check that the reopened and the closed shift are the same
        ' one.
        Dim Ref As String = GSL.SCashState.InternalRef.Value

        Dim Lines As List(Of GSOperation) = Nothing, Payments As List(Of GSOperation) = Nothing, Serials As List(Of GSSaleMoreInfo) = Nothing
        ' Asked for transaction 1, this returns the sale and voucher lines (refs 2 and 3). The
        ' payment is read separately just below.
        Assert.True(GSL.SCashState.FindAllSOperationsFromTransactionEx(1, FindFirstSOperationFromTransactionModeEnum.EarlyFirst, Lines))
        Assert.Equal({2.0, 3.0}, Lines.Select(Function(o) o.InternalRef))
        Assert.Equal(24.0, Lines(0).Amount.Value)
        Assert.Equal(EOperation.OpeSale, Lines(0).OperationType)
        Assert.True(GSL.SCashState.FindAllPaymentOperationsFromTransaction(1, Payments))
        Assert.Equal("CASH", Payments.Single().PaymentTypeCode.Value)
        Assert.True(Lines(0).FindAllSSaleMoreInfos(Serials, False, New GBString("CTNUM"), 0))
        Assert.Equal({"SN1", "SN2"}, Serials.Select(Function(m) m.Info.Value))
        Dim Pending As GSOperation = Nothing
        Assert.True(GSL.FindNextOperation(Pending))
        Assert.Equal(EOperation.TRANSACTION, Pending.OperationType)

        ' The automat's own queries on the connected shift (GAut.GetNumberOfPrintedTickets, GetNumberOfProducts).
        Dim RS As DAO.Recordset = Nothing, N As Integer
        Assert.True(GSL.ExecuteQueryWithResult("SELECT NumFirstTicket, NumLastTicket FROM SCashState", RS, N))
        Assert.Equal(1, N)
        ' Last − first + 1 = 2, with NumLastTicket set to 2 by WriteSale.
        Assert.Equal(2, CInt(RS.Fields("NumLastTicket").Value) - CInt(RS.Fields("NumFirstTicket").Value) + 1)
        ' Only sale and rebate quantities are summed, giving the sale's 2 tickets.
        Assert.True(GSL.ExecuteQueryWithResult("SELECT Sum(Quantity) as Qty FROM SOperation WHERE OperationType IN (?, ?)", RS, N, CInt(EOperationType.IT_Sale), CInt(EOperationType.IT_Rebate)))
        Assert.Equal(2, CInt(RS.Fields("Qty").Value))
        ' With values bound to its "?" (GACPermission's look-up of a sale operation).
        Assert.True(GSL.ExecuteQueryWithResult("SELECT PaymentTypeCode FROM SOperation WHERE OperationType=?", RS, N, CInt(EOperation.PAYMENT)))
        Assert.Equal("CASH", Trim(RS.Fields("PaymentTypeCode").Value))
        Dim TurnOver, Term As Double
        Assert.True(GSL.CalculateTurnOver(Nothing, Nothing, TurnOver, Term, False))
        Assert.Equal(24.0, TurnOver)

        ' Reopened as the automat does after a restart: the shift is still open and certified.
        GSL.DisconnectSCashState()
        Assert.True(GSL.IsExistCurrentSCashState(Company, GSL.SCashState.UserCode, GSL.SCashState.CashDeskModelCode, GSL.SCashState.CashDeskCode))
        Assert.True(GSL.GetCurrentSCashState(Company, GSL.SCashState.UserCode, GSL.SCashState.CashDeskModelCode, GSL.SCashState.CashDeskCode))
        Assert.Equal(Ref, GSL.SCashState.InternalRef.Value)
        Assert.True(GSL.SCashState.VerifySignature())
        Assert.True(GSL.ExistAnyCurrentSCashState(Company))

        ' Closing leaves exactly one shift for D1, the same ref, at position 1, and no current
        ' shift for the company.
        Dim Closed As GCollectionGSCashState = CloseAndList("D1")
        Assert.Equal(1, Closed.Count)
        Assert.Equal(Ref, Closed(1).InternalRef.Value)
        Assert.Equal(1S, Closed(1).PositionNumber)
        Assert.False(GSL.ExistAnyCurrentSCashState(Company))
        Dim User As New GBString, Model As New GBString, Desk As New GBString, Code As New GBString, Position As Short
        Assert.True(GSL.GetSCashState(Company, Day, Closed(1).UserCode, Closed(1).CashDeskModelCode, Closed(1).CashDeskCode, 1))
        ' UnCodeFileName splits the shift's file name back into company, user, model, desk and
        ' position.
        GSL.UnCodeFileName(GSL.SCashState.GetFileName(), Code, User, Model, Desk, Position)
        Assert.Equal({Company.Value, "U1", "M1", "D1"}, {Code.Value, User.Value, Model.Value, Desk.Value})
        Assert.Equal(1S, Position)
        GSL.DisconnectSCashState()
    End Sub

    ''' <summary>A shift of the desk written, closed and loaded into accounting: its accounting cash state.</summary>
    Private Shared Function LoadShift(ByVal Desk As String) As GCashState
        ' Writes a sale, closes the shift and loads the closed list into accounting. The loaded
        ' shift is then found by day, user, model, desk and position 1.
        WriteSale(Desk)
        Dim Loaded, Failed, Sales, Payments, Orders As Integer
        Assert.True(GA.LoadSCashStates(CloseAndList(Desk), False, Loaded, Failed, Sales, Payments, Orders), GBGlobal.GB.Error.ToString())
        Dim CS As New GCashState
        Assert.True(GA.FindCashStateWithOutKey(Company, Day, New GBString("U1"), New GBString("M1"), New GBString(Desk), 1, CS))
        Return CS
    End Function

    <Fact>
    Public Sub AValidatedDayShowsItsStateAndKeepsItsShiftsLoaded()
        Dim CS As GCashState = LoadShift("D4")
        Assert.True(GA.ValidateDay(Company, Day))
        Assert.True(GA.FindCashState(Company, CS.InternalRef, CS))
        ' Status is a set of flags, so And keeps only EVSCashValidate, and the result equals it
        ' when that flag is set.
        Assert.Equal(CInt(GAccount.GDeclaration.ECashStateStatus.EVSCashValidate), CS.Status And GAccount.GDeclaration.ECashStateStatus.EVSCashValidate)
        Dim CSList As New GCollectionGCashState, Unloaded As Integer
        CSList.Add(CS, CS.InternalRef.Value)
        ' Once the day is validated, unloading its shift is refused and nothing is unloaded.
        Assert.False(GA.UnLoadCashStates(CSList, Unloaded))
        Assert.Equal(0, Unloaded)

        ' The month and the season, as the calendar's Validator reads them back.
        Dim GD As GData.GGData = New GData.GDGlobal().GD
        ' The season dates are set before ValidateSeason. Day (5 Jan 2024) lies inside December
        ' 2023 to April 2024.
        GD.GDConfig.StartDate.Value = New Date(2023, 12, 1)
        GD.GDConfig.EndDate.Value = New Date(2024, 4, 30)
        Assert.True(GA.ValidateMonth(Company, Day.StartOfMonth) AndAlso GA.ValidateSeason(Company))
        Dim Accounting As New GMDB, RS As GMDBResultSet = Nothing, N As Integer
        Assert.True(Accounting.Init("GAccount"))
        ' Two journal rows of type RowValidation exist for the company. Ordered by ValidationType,
        ' the first is the month's, starting on the first of January.
        Assert.True(Accounting.ExecuteQueryWithResult("SELECT ValidationType, StartDate FROM ValidationJournal WHERE CompanyCode=? AND RowType=? ORDER BY ValidationType", RS, N, Company.Value, CInt(GAccount.GDeclaration.ERowType.RowValidation)))
        Assert.Equal(2, N)
        Assert.Equal(CInt(GAccount.GDeclaration.EValidationJournalType.EMonthValidation), CInt(RS.rdoColumns("ValidationType").Value))
        Assert.Equal(Day.StartOfMonth.Value, CDate(RS.rdoColumns("StartDate").Value))
    End Sub
End Class
