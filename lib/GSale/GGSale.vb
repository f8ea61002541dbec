''' <summary>
''' The sale library (GSL): the sale database (DSN GSale) and the shift (sale cash state) it is
''' connected to. Each shift is a schema of its own (see GSCashState.SchemaName and db/gsale.sql);
''' connecting to a shift points the connection's search path at it, so that the operations and
''' the callers' SQL read and write that shift's tables. A failure is recorded in GB.Error.
''' </summary>
Public Class GGSale

    Public Const DSN As String = "GSale"

    Private ReadOnly mDB As New GMDBDAO
    Private mConnected As Boolean
    ''' <summary>The schema of the connected shift; Nothing when none is connected.</summary>
    Private mSchema As String
    ''' <summary>The shifts of FindFirstSCashStateWithDate, and the one FindNext... reached.</summary>
    Private mFound As New List(Of String)
    Private mFoundIndex As Integer

    ''' <summary>
    ''' The connected shift; between shifts it keeps the company, user and desk of the last one,
    ''' which the next CreateCurrentSCashState opens again.
    ''' </summary>
    Public Property SCashState As New GSCashState

    Public Function Init() As Boolean
        mConnected = mDB.Init(DSN)
        Return mConnected
    End Function

    ''' <summary>Whether the sale database answered the last time it was opened or tested.</summary>
    Public ReadOnly Property IsConnected() As Boolean
        Get
            Return mConnected
        End Get
    End Property

    ''' <summary>Asks the sale database for an answer; a failure is traced by GMDB.</summary>
    Public Function TestConnection(ByVal bTrace As Boolean) As Boolean
        mConnected = mDB.Query("SELECT 1", Nothing) IsNot Nothing
        Return mConnected
    End Function

    ''' <summary>Opens the sale database again, and the shift that was connected.</summary>
    Public Function Reconnect() As Boolean
        Dim Schema As String = mSchema
        If Init() AndAlso Schema IsNot Nothing Then mConnected = Connect(Schema) IsNot Nothing
        Return mConnected
    End Function

    Public Function BeginTransaction() As Boolean
        Return mDB.BeginTransaction()
    End Function

    Public Function EndTransaction(ByVal OK As Boolean) As Boolean
        Return mDB.EndTransaction(OK)
    End Function

    ''' <summary>Runs a query on the connected shift, each "?" bound in order to Values(i).</summary>
    Public Function ExecuteQueryWithResult(ByVal SQL As String, ByRef RS As DAO.Recordset, ByRef Number As Integer, ByVal ParamArray Values As Object()) As Boolean
        Return mDB.ExecuteQueryWithResult(SQL, RS, Number, Values)
    End Function

    Friend Function Query(ByVal SQL As String, ByVal ParamArray Parameters As Object()) As DataTable
        Return mDB.Query(SQL, Parameters)
    End Function

    Friend Function Write(ByVal GCommit As Boolean, ByVal Action As Func(Of GMDB, Boolean)) As Boolean
        Return GRecord.Write(mDB, GCommit, Action)
    End Function

    Private Sub Fail(ByVal Method As String, ByVal Text As String, ByVal Info As String)
        GBGlobal.GB.Error.InitWithString(Text, GBasic.GDeclaration.EErrorLevel.ELError, "GGSale", Method, Info)
    End Sub

#Region "Shifts"

    ''' <summary>
    ''' Connects to the shift of a schema and reads it into SCashState; its row, or Nothing when
    ''' the shift can't be read.
    ''' </summary>
    Private Function Connect(ByVal Schema As String) As DataRow
        Dim Rows As DataTable = Nothing
        If Query("SELECT set_config('search_path', quote_ident(?) || ',public', false)", Schema) IsNot Nothing Then
            mSchema = Schema
            Rows = Query("SELECT * FROM SCashState")
        End If
        If Rows Is Nothing OrElse Rows.Rows.Count <> 1 Then
            DisconnectSCashState()
            Fail("Connect", "Sale cash state not found", Schema)
            Return Nothing
        End If
        SCashState = New GSCashState
        GRecord.Read(Rows.Rows(0), SCashState, GSCashState.Fields)
        Return Rows.Rows(0)
    End Function

    Public Sub DisconnectSCashState()
        mSchema = Nothing
        Query("SELECT set_config('search_path', 'public', false)")
    End Sub

    Public Function IsSCashStateConnected() As Boolean
        Return mSchema IsNot Nothing
    End Function

    ''' <summary>The shift schemas whose name starts with Prefix, in name order.</summary>
    Private Function FindSchemas(ByVal Prefix As String) As List(Of String)
        Dim Schemas As New List(Of String)
        Dim Rows As DataTable = Query("SELECT nspname FROM pg_namespace WHERE starts_with(nspname, ?) ORDER BY nspname", Prefix)
        If Rows IsNot Nothing Then
            For Each Row As DataRow In Rows.Rows
                Schemas.Add(CStr(Row(0)))
            Next
        End If
        Return Schemas
    End Function

    ''' <summary>Whether the desk has an open shift.</summary>
    Public Function IsExistCurrentSCashState(ByVal CompanyCode As GBString, ByVal UserCode As GBString, ByVal CashDeskModelCode As GBString, ByVal CashDeskCode As GBString) As Boolean
        Dim Name As String = GSCashState.ShiftName(CompanyCode, UserCode, CashDeskModelCode, CashDeskCode)
        Return FindSchemas(Name).Contains(Name)
    End Function

    ''' <summary>Whether any desk of the company has an open shift.</summary>
    Public Function ExistAnyCurrentSCashState(ByVal CompanyCode As GBString) As Boolean
        Return FindSchemas(CompanyCode.Value & "-").Exists(Function(s) Not s.Contains("/"))
    End Function

    ''' <summary>Connects to the desk's open shift.</summary>
    Public Function GetCurrentSCashState(ByVal CompanyCode As GBString, ByVal UserCode As GBString, ByVal CashDeskModelCode As GBString, ByVal CashDeskCode As GBString) As Boolean
        Return Connect(GSCashState.ShiftName(CompanyCode, UserCode, CashDeskModelCode, CashDeskCode)) IsNot Nothing
    End Function

    ''' <summary>Connects to a closed shift.</summary>
    Public Function GetSCashState(ByVal CompanyCode As GBString, ByVal AccountingDate As GBDate, ByVal UserCode As GBString, ByVal CashDeskModelCode As GBString, ByVal CashDeskCode As GBString, ByVal PositionNumber As Short) As Boolean
        Return Connect(GSCashState.ShiftName(CompanyCode, UserCode, CashDeskModelCode, CashDeskCode, AccountingDate, PositionNumber)) IsNot Nothing
    End Function

    ''' <summary>
    ''' Opens a new shift on the desk and connects to it: its schema, made from the model, and its
    ''' row, signed with no operation and no ticket yet.
    ''' </summary>
    Public Function CreateCurrentSCashState(ByVal CompanyCode As GBString, ByVal UserCode As GBString, ByVal CashDeskModelCode As GBString, ByVal CashDeskCode As GBString) As Boolean
        Dim State As New GSCashState
        State.CompanyCode.Value = CompanyCode.Value
        State.UserCode.Value = UserCode.Value
        State.CashDeskModelCode.Value = CashDeskModelCode.Value
        State.CashDeskCode.Value = CashDeskCode.Value
        State.InternalRef.Value = CashDeskCode.Value & "-" & GBGlobal.GB.InternalRef().ToString("0")
        State.CreationDate.Value = Now
        State.Status = ECashStateStatus.ECSS_PRECLOSE
        ' No ticket yet: the range from 1 to 0 is empty, the first one handed out is NumLastTicket + 1.
        State.NumFirstTicket = 1

        Dim Schema As String = State.SchemaName
        If Not mDB.BeginTransaction() Then Return False
        Dim OK As Boolean = Query("SELECT model.CreateSCashStateSchema(?)", Schema) IsNot Nothing _
            AndAlso Query("SELECT set_config('search_path', quote_ident(?) || ',public', false)", Schema) IsNot Nothing _
            AndAlso State.UpdateSignature() _
            AndAlso GRecord.Insert(mDB, "SCashState", State, GSCashState.Fields)
        OK = mDB.EndTransaction(OK) AndAlso OK
        If Not OK Then
            DisconnectSCashState()
            Return False
        End If
        mSchema = Schema
        SCashState = State
        Return True
    End Function

    ''' <summary>
    ''' Closes the connected shift on an accounting date: it takes the next position of the day
    ''' on its desk, is saved and its schema takes the closed name.
    ''' </summary>
    Public Function StopCashDesk(ByVal AccountingDate As GBDate, ByVal Disconnect As Boolean) As Boolean
        If mSchema Is Nothing Then
            Fail("StopCashDesk", "No sale cash state is connected", String.Empty)
            Return False
        End If
        With SCashState
            .AccountingDate.Value = AccountingDate.Value.Date
            If .Status = ECashStateStatus.ECSS_PRECLOSE Then .Status = ECashStateStatus.CLOSED
            Dim Prefix As String = GSCashState.ShiftName(.CompanyCode, .UserCode, .CashDeskModelCode, .CashDeskCode, .AccountingDate, 0)
            Prefix = Prefix.Substring(0, Prefix.Length - 1)
            Dim Position As Short = 0
            For Each Schema As String In FindSchemas(Prefix)
                Dim p As Short
                If Short.TryParse(Schema.Substring(Prefix.Length), p) Then Position = Math.Max(Position, p)
            Next
            .PositionNumber = Position + 1S
        End With

        Dim NewSchema As String = SCashState.SchemaName
        If Not mDB.BeginTransaction() Then Return False
        Dim OK As Boolean = SCashState.Update(False) _
            AndAlso Query("SELECT model.RenameSCashStateSchema(?, ?)", mSchema, NewSchema) IsNot Nothing _
            AndAlso Query("SELECT set_config('search_path', quote_ident(?) || ',public', false)", NewSchema) IsNot Nothing
        OK = mDB.EndTransaction(OK) AndAlso OK
        If Not OK Then Return False
        mSchema = NewSchema
        If Disconnect Then DisconnectSCashState()
        Return True
    End Function

    ''' <summary>
    ''' The first closed shift of the company on an accounting date: its file name and, with
    ''' ReadCashState, the shift read into SCS (GSL is then connected to it).
    ''' </summary>
    Public Function FindFirstSCashStateWithDate(ByVal CompanyCode As GBString, ByVal AccountingDate As GBDate, ByVal ReadCashState As Boolean, ByRef FileName As String, ByRef SCS As GSCashState) As Boolean
        mFound = FindSchemas(AccountingDate.DateFormatStringRevDB & "/" & CompanyCode.Value & "-")
        mFoundIndex = -1
        Return FindNextSCashStateWithDate(CompanyCode, AccountingDate, ReadCashState, FileName, SCS)
    End Function

    Public Function FindNextSCashStateWithDate(ByVal CompanyCode As GBString, ByVal AccountingDate As GBDate, ByVal ReadCashState As Boolean, ByRef FileName As String, ByRef SCS As GSCashState) As Boolean
        mFoundIndex += 1
        If mFoundIndex >= mFound.Count Then Return False
        Dim Schema As String = mFound(mFoundIndex)
        FileName = GBGlobal.GB.GPath & "\DB\" & CompanyCode.Value & "\" & Schema.Replace("/", "\") & ".mdb"
        If ReadCashState Then
            Dim Row As DataRow = Connect(Schema)
            If Row Is Nothing Then Return False
            If SCS Is Nothing Then SCS = New GSCashState
            GRecord.Read(Row, SCS, GSCashState.Fields)
        End If
        Return True
    End Function

    ''' <summary>
    ''' The key of a shift from its file name "C-U-M-D[-position]": company, user, cash desk model,
    ''' cash desk and position.
    ''' </summary>
    Public Sub UnCodeFileName(ByVal FileName As String, ByRef CompanyCode As GBString, ByRef UserCode As GBString, ByRef CashDeskModelCode As GBString, ByRef CashDeskCode As GBString, ByRef PositionNumber As Short)
        Dim Parts As String() = IO.Path.GetFileNameWithoutExtension(FileName.Replace("\", "/")).Split("-"c)
        If Parts.Length < 4 Then Return
        CompanyCode.Value = Parts(0)
        UserCode.Value = Parts(1)
        CashDeskModelCode.Value = Parts(2)
        CashDeskCode.Value = Parts(3)
        PositionNumber = 0
        If Parts.Length > 4 Then Short.TryParse(Parts(4), PositionNumber)
    End Sub

#End Region

#Region "Operations of the connected shift"

    Friend Function FindSOperations(ByVal Where As String, ByRef List As List(Of GSOperation), ByVal ParamArray Parameters As Object()) As Boolean
        Dim Rows As DataTable = Query("SELECT * FROM SOperation WHERE " & Where & " ORDER BY InternalRef", Parameters)
        If Rows Is Nothing Then Return False
        List = GRecord.ReadAll(Of GSOperation)(Rows, GSOperation.Fields)
        Return True
    End Function

    Private Function FindSOperation(ByVal Where As String, ByRef SOperation As GSOperation, ByVal ParamArray Parameters As Object()) As Boolean
        Dim List As List(Of GSOperation) = Nothing
        If Not FindSOperations(Where, List, Parameters) OrElse List.Count = 0 Then Return False
        SOperation = List(List.Count - 1)
        Return True
    End Function

    ''' <summary>
    ''' The shift's pending transaction, the one the next sale fills: its last transaction
    ''' operation, which holds the highest internal reference.
    ''' </summary>
    Public Function FindNextOperation(ByRef SOperation As GSOperation) As Boolean
        Return FindSOperation("InternalRef=(SELECT MAX(InternalRef) FROM SOperation WHERE OperationType=?)", SOperation, EOperation.TRANSACTION)
    End Function

    Public Function FindSOperationTransaction(ByVal TransactionCode As Integer, ByRef SOperation As GSOperation) As Boolean
        Return FindSOperation("TransactionCode=? AND OperationType=?", SOperation, TransactionCode, EOperation.TRANSACTION)
    End Function

    ''' <summary>
    ''' The shift's turnover: the sum of its payments (with their differences when
    ''' WithDifference), of one payment type when PaymentTypeCode is given; TermAmount is the part
    ''' paid on account (the term payment type of GData's configuration).
    ''' </summary>
    Public Function CalculateTurnOver(ByVal Currency As GData.GCurrency, ByVal PaymentTypeCode As GBString, ByRef TurnOver As Double, ByRef TermAmount As Double, ByVal WithDifference As Boolean) As Boolean
        TurnOver = 0
        TermAmount = 0
        Dim Rows As DataTable = Query("SELECT PaymentTypeCode, Amount, Difference FROM SOperation WHERE OperationType=?", EOperation.PAYMENT)
        If Rows Is Nothing Then Return False
        Dim TermCode As String = Trim(GD.GDConfig.TermPayment_Code.Value)
        For Each Row As DataRow In Rows.Rows
            Dim Code As String = Trim(CStr(Row("PaymentTypeCode")))
            If PaymentTypeCode IsNot Nothing AndAlso Code <> Trim(PaymentTypeCode.Value) Then Continue For
            Dim Amount As Double = CDbl(Row("Amount")) + If(WithDifference, CDbl(Row("Difference")), 0)
            TurnOver += Amount
            If Code = TermCode Then TermAmount += Amount
        Next
        If Currency IsNot Nothing Then
            TurnOver = Currency.RoundCurrencyPrecision(TurnOver)
            TermAmount = Currency.RoundCurrencyPrecision(TermAmount)
        End If
        Return True
    End Function

    ''' <summary>The part of the shift's turnover paid on account.</summary>
    Public Function CalculateTurnOverTermOnly() As Double
        Dim TurnOver, TermAmount As Double
        CalculateTurnOver(GD.MainCurrency, Nothing, TurnOver, TermAmount, False)
        Return TermAmount
    End Function

    Public Function IsCancelOperation(ByVal OperationType As EOperation) As Boolean
        Return OperationType = GsaleNS.EOperationType.EOPSaleCancel
    End Function

    Public Function IsLinkOperation(ByVal OperationType As EOperation) As Boolean
        Return OperationType = EOperation.OpeSaleLink OrElse OperationType = EOperation.OpeVoucherLink
    End Function

    ''' <summary>The type of an operation linked to one of the given type (a link or a caution).</summary>
    Public Function LinkToMainOperation(ByVal OperationType As EOperation) As EOperation
        If OperationType = EOperation.OpeVoucher OrElse OperationType = EOperation.OpeVoucherLink Then Return EOperation.OpeVoucherLink
        Return EOperation.OpeSaleLink
    End Function

#End Region

End Class
