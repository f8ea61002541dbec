''' <summary>
''' The accounting library (GA): the accounting database (DSN GAccount, one for all companies,
''' each row under its CompanyCode), the loading of the sale cash states into it and their
''' validation. A failure is recorded in Error (GB.Error, where GMDB records its own).
''' </summary>
Public Class GGAccount

    ''' <summary>
    ''' Init opens this same DSN for every company, so the company code only decides whether Init
    ''' proceeds.
    ''' </summary>
    Public Const DSN As String = "GAccount"

    ''' <summary>
    ''' There is one GMDB per GGAccount. GAGlobal holds the single instance, so every caller shares
    ''' this connection and its transaction.
    ''' </summary>
    Private ReadOnly mDB As New GMDB
    ''' <summary>The rows of FindFirstCashState, and the one FindNextCashState reached.</summary>
    Private mCashStates As DataTable
    ''' <summary>
    ''' The index points at the row last returned, and starts at -1 so the first FindNextCashState
    ''' reads row 0.
    ''' </summary>
    Private mCashStateIndex As Integer

    ''' <summary>The cashier at work, who signs the validations.</summary>
    Public Property ConnectingUser As GData.GCashier

    Friend ReadOnly Property DB() As GMDB
        Get
            Return mDB
        End Get
    End Property

    Public ReadOnly Property [Error]() As GError
        Get
            ' Errors are not held here. They are read from GB.Error, where Fail and GMDB both
            ' record theirs.
            Return GBGlobal.GB.Error
        End Get
    End Property

    Public ReadOnly Property BaseType() As GBasic.GDeclaration.EDBDriverType
        Get
            Return mDB.BaseType
        End Get
    End Property

    ''' <summary>Opens the accounting database for a company of the main database.</summary>
    Public Function Init(ByVal CompanyCode As GBString) As Boolean
        Dim Company As New GData.GCompany
        ' The lookup only checks that the company exists; nothing read from it is used afterwards.
        If Not GD.FindCompany(CompanyCode, Company) Then
            Fail("Init", "Unknown company", CompanyCode.Value)
            Return False
        End If
        Return mDB.Init(DSN)
    End Function

    Private Sub Fail(ByVal Method As String, ByVal Text As String, ByVal Info As String)
        ' Fail records the message at error level, with the class and method names and the
        ' offending value as extra info.
        GBGlobal.GB.Error.InitWithString(Text, GBasic.GDeclaration.EErrorLevel.ELError, "GGAccount", Method, Info)
    End Sub

    Public Function BeginTransaction() As Boolean
        Return mDB.BeginTransaction()
    End Function

    Public Function EndTransaction(ByVal OK As Boolean) As Boolean
        Return mDB.EndTransaction(OK)
    End Function

    ''' <summary>
    ''' The lambda receives the database to act on. GCommit is handed to GRecord.Write along with
    ''' it.
    ''' </summary>
    Friend Function Write(ByVal GCommit As Boolean, ByVal Action As Func(Of GMDB, Boolean)) As Boolean
        Return GRecord.Write(mDB, GCommit, Action)
    End Function

    Public Function ExecuteQueryWithResult(ByVal SQL As String, ByRef RS As GMDBResultSet, ByRef Number As Integer) As Boolean
        Return mDB.ExecuteQueryWithResult(SQL, RS, Number)
    End Function

    Public Function ExecuteQueryWithResultNoNbr(ByVal SQL As String, ByRef RS As GMDBResultSet) As Boolean
        Return mDB.ExecuteQueryWithResultNoNbr(SQL, RS)
    End Function

    ''' <summary>
    ''' The parameters fill the SQL's "?" markers by position.
    ''' </summary>
    Private Function Execute(ByVal SQL As String, ByVal ParamArray Parameters As Object()) As Boolean
        Return mDB.ExecuteQuery(SQL, Parameters)
    End Function

#Region "Cash states"

    ''' <summary>The company's cash states of an accounting date; FindNextCashState gives the next.</summary>
    Public Function FindFirstCashState(ByVal CompanyCode As GBString, ByVal AccountingDate As GBDate, ByRef CS As GCashState) As Boolean
        ' The accounting date is matched as a whole day: from its midnight (included) to the next
        ' midnight (excluded). A time of day stored in AccountingDate therefore does not drop the
        ' row.
        mCashStates = mDB.Query("SELECT * FROM CashState WHERE CompanyCode=? AND AccountingDate>=? AND AccountingDate<? ORDER BY InternalRef",
            {CompanyCode.Value, AccountingDate.Value.Date, AccountingDate.Value.Date.AddDays(1)})
        mCashStateIndex = -1
        Return FindNextCashState(CompanyCode, AccountingDate, CS)
    End Function

    Public Function FindNextCashState(ByVal CompanyCode As GBString, ByVal AccountingDate As GBDate, ByRef CS As GCashState) As Boolean
        mCashStateIndex += 1
        ' Nothing here means the query failed or FindFirstCashState was never called. That is
        ' reported as False, like the end of the rows.
        If mCashStates Is Nothing OrElse mCashStateIndex >= mCashStates.Rows.Count Then Return False
        ' A CS passed in is filled in place. A new one is created only when the caller passes
        ' Nothing.
        If CS Is Nothing Then CS = New GCashState
        GRecord.Read(mCashStates.Rows(mCashStateIndex), CS, GSCashState.Fields)
        Return True
    End Function

    Private Function FindOneCashState(ByVal Where As String, ByRef CS As GCashState, ByVal ParamArray Parameters As Object()) As Boolean
        ' Where is concatenated into the SQL, so callers keep values out of it and pass them as
        ' Parameters.
        Dim Rows As DataTable = mDB.Query("SELECT * FROM CashState WHERE " & Where, Parameters)
        If Rows Is Nothing OrElse Rows.Rows.Count = 0 Then Return False
        If CS Is Nothing Then CS = New GCashState
        ' Only the first matching row is read, even when several match.
        GRecord.Read(Rows.Rows(0), CS, GSCashState.Fields)
        Return True
    End Function

    Public Function FindCashState(ByVal CompanyCode As GBString, ByVal InternalRef As GBString, ByRef CS As GCashState) As Boolean
        Return FindOneCashState("CompanyCode=? AND InternalRef=?", CS, CompanyCode.Value, InternalRef.Value)
    End Function

    ''' <summary>The cash state loaded from a sale cash state, found by its key rather than its reference.</summary>
    Public Function FindCashStateWithOutKey(ByVal CompanyCode As GBString, ByVal AccountingDate As GBDate, ByVal UserCode As GBString, ByVal CashDeskModelCode As GBString, ByVal CashDeskCode As GBString, ByVal PositionNumber As Short, ByRef CS As GCashState) As Boolean
        ' The same whole-day range as FindFirstCashState applies to AccountingDate. The other
        ' columns must match exactly.
        Return FindOneCashState("CompanyCode=? AND AccountingDate>=? AND AccountingDate<? AND UserCode=? AND CashDeskModelCode=? AND CashDeskCode=? AND PositionNumber=?", CS,
            CompanyCode.Value, AccountingDate.Value.Date, AccountingDate.Value.Date.AddDays(1), UserCode.Value, CashDeskModelCode.Value, CashDeskCode.Value, PositionNumber)
    End Function

#End Region

#Region "Load and unload"

    ''' <summary>
    ''' These columns are copied as they are from the sale operation into SaleOperation or
    ''' OrderOperation.
    ''' </summary>
    Private Shared ReadOnly SaleFields As String() = {"CompanyCode", "InternalRef", "OperationType", "OperationDate", "TransactionCode", "Label", "TicketCompanyCode", "TicketCode", "TicketLabel",
        "TicketMinUnit", "TicketPrice", "Amount", "DiscountRate", "Deposit", "CurrencyCode", "PriceGroupCode", "StartValidityDate", "EndValidityDate", "NumFirstTicket", "NumControlTicket",
        "Voucher", "ExternalRef", "ClientCompanyCode", "ClientCode", "ContractCustomerCode", "OrderCode"}
    ''' <summary>
    ''' These columns are filled by position from the value array in LoadSCashState. In order they
    ''' take the cash state's reference, MainInternalRef, Usage, Quantity, TaxRate and the computed
    ''' tax amount.
    ''' </summary>
    Private Shared ReadOnly SaleExtraFields As String() = {"CashState_InternalRef", "MSaleOperation_InternalRef", "TicketUsage", "TicketQuantity", "RateTax", "TaxAmount"}
    Private Shared ReadOnly PaymentFields As String() = {"CompanyCode", "InternalRef", "OperationType", "OperationDate", "TransactionCode", "PaymentTypeCode", "Amount", "Difference",
        "CurrencyCode", "CurrencyAmount", "Voucher", "ExternalRef", "ClientCompanyCode", "ClientCode", "ContractCustomerCode"}

    ''' <summary>
    ''' Loads sale cash states into accounting: each one's row, its sale, order (voucher) and
    ''' payment operations and their more-infos; the sale cash state is then marked loaded. With
    ''' AutomaticMoreInfoCancel a cancel without more-infos takes those of the sale it cancels.
    ''' The counters: cash states loaded, cash states that failed, then the sale, payment and order
    ''' operations written. True when none failed.
    ''' </summary>
    Public Function LoadSCashStates(ByVal SCashStates As GCollectionGSCashState, ByVal AutomaticMoreInfoCancel As Boolean, ByRef Loaded As Integer, ByRef Failed As Integer,
                                    ByRef SaleOperations As Integer, ByRef PaymentOperations As Integer, ByRef OrderOperations As Integer) As Boolean
        ' The counters restart at zero, and each cash state adds to them only after a successful
        ' commit.
        Loaded = 0 : Failed = 0 : SaleOperations = 0 : PaymentOperations = 0 : OrderOperations = 0
        For Each SCS As GSCashState In SCashStates
            ' A failed cash state is counted, and the loop goes on with the next one.
            If LoadSCashState(SCS, AutomaticMoreInfoCancel, SaleOperations, PaymentOperations, OrderOperations) Then Loaded += 1 Else Failed += 1
        Next
        ' The sale library is disconnected once, after the last cash state, since GetSCashState
        ' leaves it connected.
        GSLGlobal.GSL.DisconnectSCashState()
        Return Failed = 0
    End Function

    Private Function LoadSCashState(ByVal SCS As GSCashState, ByVal AutomaticMoreInfoCancel As Boolean, ByRef SaleOperations As Integer, ByRef PaymentOperations As Integer, ByRef OrderOperations As Integer) As Boolean
        Dim GSL As GGSale = GSLGlobal.GSL
        ' GetSCashState connects GSL to that shift. The SOperation and more-info queries below
        ' carry no cash-state filter and read what this connection exposes.
        If Not GSL.GetSCashState(SCS.CompanyCode, SCS.AccountingDate, SCS.UserCode, SCS.CashDeskModelCode, SCS.CashDeskCode, SCS.PositionNumber) Then Return False
        Dim State As GSCashState = GSL.SCashState
        ' A shift already carrying the loaded flag is refused, so it is never loaded into
        ' accounting twice.
        If (State.Status And ECashStateStatus.EStatusLoaded) <> 0 Then
            Fail("LoadSCashStates", "The sale cash state is already loaded", State.InternalRef.Value)
            Return False
        End If
        Dim Operations As DataTable = GSL.Query("SELECT * FROM SOperation ORDER BY InternalRef")
        ' Only more-infos marked Store are loaded, ordered by operation and then NumOrder.
        Dim SaleMoreInfos As DataTable = GSL.Query("SELECT * FROM SSaleMoreInfo WHERE Store ORDER BY SOperation_InternalRef, NumOrder")
        Dim PaymentMoreInfos As DataTable = GSL.Query("SELECT * FROM SPaymentMoreInfo")
        If Operations Is Nothing OrElse SaleMoreInfos Is Nothing OrElse PaymentMoreInfos Is Nothing Then Return False

        Dim Sales, Payments, Orders As Integer
        ' The flag is set before the insert, so the accounting row is written already marked
        ' loaded. The same Status is saved back to the sale side at State.Update.
        State.Status = State.Status Or ECashStateStatus.EStatusLoaded
        If Not mDB.BeginTransaction() Then Return False
        Dim OK As Boolean = GRecord.Insert(mDB, "CashState", State, GSCashState.Fields)
        For Each Row As DataRow In Operations.Rows
            ' After the first failed write, the remaining operations are skipped and the
            ' transaction is rolled back below.
            If Not OK Then Exit For
            Dim Ope As New GSOperation
            GRecord.Read(Row, Ope, GSOperation.Fields)
            ' The key holds the company, the shift's reference and the operation's reference,
            ' which are the first three columns of every more-info row written below.
            Dim Key As Object() = {Ope.CompanyCode.Value, State.InternalRef.Value, Ope.InternalRef}
            Select Case Ope.OperationType
                ' TRANSACTION operations are not copied into accounting.
                Case EOperation.TRANSACTION
                Case EOperation.PAYMENT
                    OK = GRecord.Insert(mDB, "PaymentOperation", Ope, PaymentFields, {"CashState_InternalRef"}, {State.InternalRef.Value})
                    For Each MoreInfo As DataRow In PaymentMoreInfos.Select("SOperation_InternalRef=" & Ope.InternalRef)
                        ' Each insert runs only while OK holds, so one failure skips the rest.
                        If OK Then OK = Execute("INSERT INTO PaymentMoreInfo (PaymentOperation_CompanyCode,PaymentOperation_CashStateRef,PaymentOperation_InternalRef,MoreInfoCompanyCode,MoreInfoCode,Info) VALUES (?,?,?,?,?,?)",
                            Key.Concat({Ope.CompanyCode.Value, MoreInfo("Code"), MoreInfo("Info")}).ToArray())
                    Next
                    ' Payments, Sales and Orders are local. They reach the ByRef totals only after
                    ' both transactions succeed.
                    Payments += 1
                Case Else
                    Dim Table As String = "SaleOperation"
                    If Ope.OperationType = EOperation.OpeVoucher OrElse Ope.OperationType = EOperation.OpeVoucherLink Then Table = "OrderOperation"
                    ' Amount includes tax, so the tax is Amount minus its pre-tax part, rounded to
                    ' cents. For example, Amount 108 at 8 % gives 108 - 108/1.08 = 8.00, and a
                    ' rate of 0 gives 0.
                    Dim TaxAmount As Double = Math.Round(Ope.Amount.Value - Ope.Amount.Value / (1 + Ope.TaxRate.Value / 100), 2)
                    OK = GRecord.Insert(mDB, Table, Ope, SaleFields, SaleExtraFields, {State.InternalRef.Value, Ope.MainInternalRef, Ope.Usage, Ope.Quantity, Ope.TaxRate.Value, TaxAmount})
                    Dim MoreInfos As DataRow() = SaleMoreInfos.Select("SOperation_InternalRef=" & Ope.InternalRef)
                    ' For a cancel with no more-infos of its own, this falls back to those of the
                    ' operation named by MainInternalRef.
                    If MoreInfos.Length = 0 AndAlso AutomaticMoreInfoCancel AndAlso GSL.IsCancelOperation(Ope.OperationType) Then MoreInfos = SaleMoreInfos.Select("SOperation_InternalRef=" & Ope.MainInternalRef)
                    For Each MoreInfo As DataRow In MoreInfos
                        ' The INSERT has no column list, so its eight values depend on the table's
                        ' column order: the three key values, then company, Code, NumOrder,
                        ' Quantity and Info.
                        If OK Then OK = Execute("INSERT INTO " & If(Table = "SaleOperation", "SaleMoreInfo", "OrderMoreInfo") & " VALUES (?,?,?,?,?,?,?,?)",
                            Key.Concat({Ope.CompanyCode.Value, MoreInfo("Code"), MoreInfo("NumOrder"), MoreInfo("Quantity"), MoreInfo("Info")}).ToArray())
                    Next
                    If Table = "SaleOperation" Then Sales += 1 Else Orders += 1
            End Select
        Next
        ' The sale transaction starts only if every accounting insert succeeded.
        OK = OK AndAlso GSL.BeginTransaction()
        OK = OK AndAlso State.Update(False)
        ' EndTransaction is on the left, so it always runs. It commits the accounting transaction
        ' only when OK and rolls it back otherwise.
        OK = mDB.EndTransaction(OK) AndAlso OK
        ' The sale side then ends with the same outcome.
        GSL.EndTransaction(OK)
        If Not OK Then Return False
        SaleOperations += Sales : PaymentOperations += Payments : OrderOperations += Orders
        Return True
    End Function

    ''' <summary>
    ''' Removes loaded cash states from accounting, each with its operations and more-infos, and
    ''' makes their sale cash states loadable again. A validated cash state stays. Unloaded counts
    ''' those removed; True when all were.
    ''' </summary>
    Public Function UnLoadCashStates(ByVal CashStates As GCollectionGCashState, ByRef Unloaded As Integer) As Boolean
        Unloaded = 0
        For Each CS As GCashState In CashStates
            If UnLoadCashState(CS) Then Unloaded += 1
        Next
        GSLGlobal.GSL.DisconnectSCashState()
        ' Any cash state that failed leaves Unloaded below the count, which makes the result
        ' False.
        Return Unloaded = CashStates.Count
    End Function

    Private Function UnLoadCashState(ByVal CS As GCashState) As Boolean
        ' A cash state whose day has been validated is refused, and its rows are kept.
        If (CS.Status And GDeclaration.ECashStateStatus.EVSCashValidate) <> 0 Then
            Fail("UnLoadCashStates", "The cash state's day is validated", CS.InternalRef.Value)
            Return False
        End If
        Dim GSL As GGSale = GSLGlobal.GSL
        If Not GSL.GetSCashState(CS.CompanyCode, CS.AccountingDate, CS.UserCode, CS.CashDeskModelCode, CS.CashDeskCode, CS.PositionNumber) Then Return False
        ' Clearing the flag in memory makes the sale cash state loadable again once
        ' SCashState.Update saves it.
        GSL.SCashState.Status = GSL.SCashState.Status And Not ECashStateStatus.EStatusLoaded

        If Not mDB.BeginTransaction() Then Return False
        Dim OK As Boolean = True
        ' The deletes run from more-infos to operations to the cash state row, so child rows go
        ' before the rows they refer to.
        For Each SQL As String In {"DELETE FROM SaleMoreInfo WHERE SaleOperation_CompanyCode=? AND SaleOperation_CashStateRef=?",
                                   "DELETE FROM OrderMoreInfo WHERE OrderOperation_CompanyCode=? AND OrderOperation_CashStateRef=?",
                                   "DELETE FROM PaymentMoreInfo WHERE PaymentOperation_CompanyCode=? AND PaymentOperation_CashStateRef=?",
                                   "DELETE FROM SaleOperation WHERE CompanyCode=? AND CashState_InternalRef=?",
                                   "DELETE FROM OrderOperation WHERE CompanyCode=? AND CashState_InternalRef=?",
                                   "DELETE FROM PaymentOperation WHERE CompanyCode=? AND CashState_InternalRef=?",
                                   "DELETE FROM CashState WHERE CompanyCode=? AND InternalRef=?"}
            ' The first failure short-circuits the remaining deletes, and the transaction is
            ' rolled back.
            OK = OK AndAlso Execute(SQL, CS.CompanyCode.Value, CS.InternalRef.Value)
        Next
        OK = OK AndAlso GSL.BeginTransaction()
        OK = OK AndAlso GSL.SCashState.Update(False)
        OK = mDB.EndTransaction(OK) AndAlso OK
        GSL.EndTransaction(OK)
        Return OK
    End Function

#End Region

#Region "Validation"

    ''' <summary>Validates the company's cash states of a day: their Status takes EVSCashValidate.</summary>
    Public Function ValidateDay(ByVal CompanyCode As GBString, ByVal Day As GBDate) As Boolean
        ' Status is OR-ed with the flag, so other status bits are kept and validating the same day
        ' twice changes nothing more.
        Return Execute("UPDATE CashState SET Status = Status | ? WHERE CompanyCode=? AND AccountingDate>=? AND AccountingDate<?",
            CInt(GDeclaration.ECashStateStatus.EVSCashValidate), CompanyCode.Value, Day.Value.Date, Day.Value.Date.AddDays(1))
    End Function

    ''' <summary>Journals the validation of the month that starts on StartOfMonth.</summary>
    Public Function ValidateMonth(ByVal CompanyCode As GBString, ByVal StartOfMonth As GBDate) As Boolean
        ' The journalled range runs from StartOfMonth to the value EndOfMonth gives for it.
        Return Journal(CompanyCode, GDeclaration.EValidationJournalType.EMonthValidation, StartOfMonth.Value, StartOfMonth.EndOfMonth.Value)
    End Function

    ''' <summary>Journals the validation of the season of GData's configuration.</summary>
    Public Function ValidateSeason(ByVal CompanyCode As GBString) As Boolean
        ' The season's range is read from the configuration's StartDate and EndDate, not passed
        ' in.
        With GD.GDConfig
            Return Journal(CompanyCode, GDeclaration.EValidationJournalType.ESeasonValidation, .StartDate.Value, .EndDate.Value)
        End With
    End Function

    Private Function Journal(ByVal CompanyCode As GBString, ByVal ValidationType As GDeclaration.EValidationJournalType, ByVal StartDate As Date, ByVal EndDate As Date) As Boolean
        ' With no ConnectingUser, UserCode is written as Nothing.
        Return Execute("INSERT INTO ValidationJournal (CompanyCode,RowType,ValidationType,StartDate,EndDate,CreationDate,UserCode) VALUES (?,?,?,?,?,?,?)",
            CompanyCode.Value, CInt(GDeclaration.ERowType.RowValidation), CInt(ValidationType), StartDate, EndDate, Now, If(ConnectingUser Is Nothing, Nothing, ConnectingUser.Code.Value))
    End Function

#End Region

#Region "More-infos and incidents"

    ''' <summary>
    ''' Replaces a value of a more-info by another in the loaded sale and order more-infos.
    ''' </summary>
    Public Function UpdateMoreInfo(ByVal MoreInfo As GData.GMoreInfo, ByVal OldValue As GBString, ByVal NewValue As GBString, Optional ByVal GCommit As Boolean = True) As Boolean
        ' Stored values are compared after trimming trailing spaces, so a value saved as "ABC"
        ' followed by spaces matches an OldValue of "ABC". The order table is updated only if the
        ' sale table update succeeded.
        Return Write(GCommit, Function(DB) _
            Execute("UPDATE SaleMoreInfo SET Info=? WHERE MoreInfoCompanyCode=? AND MoreInfoCode=? AND rtrim(Info)=?", NewValue.Value, MoreInfo.CompanyCode.Value, MoreInfo.Code.Value, RTrim(OldValue.Value)) _
            AndAlso Execute("UPDATE OrderMoreInfo SET Info=? WHERE MoreInfoCompanyCode=? AND MoreInfoCode=? AND rtrim(Info)=?", NewValue.Value, MoreInfo.CompanyCode.Value, MoreInfo.Code.Value, RTrim(OldValue.Value)))
    End Function

    ''' <summary>
    ''' Deletes the loaded values of a personal more-info from the operations made between two
    ''' dates (both included).
    ''' </summary>
    Public Function DeletePersonalMoreInfo(ByVal CompanyCode As String, ByVal Code As String, ByVal StartDate As GBDate, ByVal EndDate As GBDate) As Boolean
        ' Write(True) commits these deletes itself. OperationDate <= EndDate includes the end only
        ' up to EndDate's own time of day.
        Return Write(True, Function(DB) _
            Execute("DELETE FROM SaleMoreInfo WHERE MoreInfoCompanyCode=? AND MoreInfoCode=? AND EXISTS (SELECT 1 FROM SaleOperation S WHERE S.CompanyCode=SaleOperation_CompanyCode AND S.CashState_InternalRef=SaleOperation_CashStateRef AND S.InternalRef=SaleOperation_InternalRef AND S.OperationDate>=? AND S.OperationDate<=?)",
                CompanyCode, Code, StartDate.Value, EndDate.Value) _
            AndAlso Execute("DELETE FROM OrderMoreInfo WHERE MoreInfoCompanyCode=? AND MoreInfoCode=? AND EXISTS (SELECT 1 FROM OrderOperation S WHERE S.CompanyCode=OrderOperation_CompanyCode AND S.CashState_InternalRef=OrderOperation_CashStateRef AND S.InternalRef=OrderOperation_InternalRef AND S.OperationDate>=? AND S.OperationDate<=?)",
                CompanyCode, Code, StartDate.Value, EndDate.Value))
    End Function

    ''' <summary>The incidents of the company's cash states whose accounting date is in Period.</summary>
    Public Function FindCertifiedCashStateIncidents(ByVal CompanyCode As GBString, ByVal Period As GBTimePeriod, ByRef List As List(Of GCashStateIncident)) As Boolean
        ' The end day is included whole by comparing against the next midnight.
        Return FindIncidents("I.CompanyCode=? AND C.AccountingDate>=? AND C.AccountingDate<?", List, CompanyCode.Value, Period.StartDate.Value.Date, Period.EndDate.Value.Date.AddDays(1))
    End Function

    Public Function FindCertifiedCashStateIncident(ByVal CompanyCode As GBString, ByVal SCashState_InternalRef As GBString, ByRef Incident As GCashStateIncident) As Boolean
        Dim List As List(Of GCashStateIncident) = Nothing
        ' An empty result counts as not found. Otherwise the first incident returned is taken.
        If Not FindIncidents("I.CompanyCode=? AND I.SCashState_InternalRef=?", List, CompanyCode.Value, SCashState_InternalRef.Value) OrElse List.Count = 0 Then Return False
        Incident = List(0)
        Return True
    End Function

    Private Function FindIncidents(ByVal Where As String, ByRef List As List(Of GCashStateIncident), ByVal ParamArray Parameters As Object()) As Boolean
        ' The join with CashState means an incident is found only while its cash state is loaded
        ' in accounting.
        Dim Rows As DataTable = mDB.Query("SELECT I.* FROM CashStateIncident I, CashState C WHERE C.CompanyCode=I.CompanyCode AND C.InternalRef=I.SCashState_InternalRef AND " & Where, Parameters)
        If Rows Is Nothing Then Return False
        ' The matching rows are read into a new list, which replaces the caller's.
        List = GRecord.ReadAll(Of GCashStateIncident)(Rows, GCashStateIncident.Fields)
        Return True
    End Function

#End Region

End Class
