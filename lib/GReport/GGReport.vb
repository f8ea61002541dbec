''' <summary>
''' The report library (GR): the reports of a company, made from its accounting database (the
''' operations that the loading wrote, GAccount's DSN) and the reference data of the main database
''' (GData's DSN). Texts come from the library's message database (DSN GMGReport). A failure is
''' recorded in GB.Error, which the callers show as GA.Error.
''' </summary>
Public Class GGReport

    Public Const MessageDSN As String = "GMGReport"

    ''' <summary>Message domains of the library's texts.</summary>
    Friend Enum EMessageDomain
        ECriteria = 1
        EGrouping = 2
        ETitle = 3
        EColumn = 4
        EText = 5
        EAnomaly = 6
    End Enum

    ''' <summary>Texts of domain EText.</summary>
    Friend Enum EText
        ECompany = 1
        EPeriod = 2
        ETo = 3
        ECalendar = 4
        ETotal = 5
        EStatGroupTwice = 6
        ENotInitialised = 7
        ETestGrouping = 8
        ETestFailed = 9
        EEndDate = 10
        ESample = 11
    End Enum

    Private ReadOnly mDB As New GMDB
    Private ReadOnly mRefDB As New GMDB
    Private ReadOnly mMessage As New GMMessage
    Private ReadOnly mCompanyCode As New GBString
    Private ReadOnly mLabels As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly mTickets As New Dictionary(Of String, DataRow)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly mGroups As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly mCustomers As New Dictionary(Of String, DataRow)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly mUnits As New Dictionary(Of String, DataRow)(StringComparer.OrdinalIgnoreCase)
    Private mRefCompany As String

    ''' <summary>The company InitAccount was called for: the accounting the reports read.</summary>
    Public ReadOnly Property CompanyCode() As GBString
        Get
            Return mCompanyCode
        End Get
    End Property

    ''' <summary>Opens the accounting database for the reports of a company of the main database.</summary>
    Public Function InitAccount(ByVal CompanyCode As GBString) As Boolean
        Dim Company As New GData.GCompany
        If Not New GData.GDGlobal().GD.FindCompany(CompanyCode, Company) Then
            GBGlobal.GB.Error.InitWithString("Unknown company", GBasic.GDeclaration.EErrorLevel.ELError, "GGReport", "InitAccount", CompanyCode.Value)
            Return False
        End If
        mCompanyCode.Value = CompanyCode.Value
        mRefCompany = Nothing
        mMessage.Init(MessageDSN)
        Return mDB.Init(GAccount.GGAccount.DSN) AndAlso mRefDB.Init(New GData.GDGlobal().GD.DSN)
    End Function

    Friend Function Text(ByVal Domain As EMessageDomain, ByVal Code As Integer, ByVal Fallback As String) As String
        Dim Found As String = mMessage.FindMessage(Domain, Code)
        Return If(Found = String.Empty, Fallback, Found)
    End Function

    Friend Function Text(ByVal Code As EText) As String
        Return Text(EMessageDomain.EText, Code, Code.ToString().Substring(1))
    End Function

    Friend Function Fail(ByVal Method As String, ByVal Message As String, Optional ByVal Info As String = "") As Boolean
        GBGlobal.GB.Error.InitWithString(Message, GBasic.GDeclaration.EErrorLevel.ELError, "GReport", Method, Info)
        Return False
    End Function

    ''' <summary>Rows of the accounting database; Nothing (and GB.Error) when InitAccount was not made or the query failed.</summary>
    Friend Function Query(ByVal SQL As String, ByVal ParamArray Parameters As Object()) As DataTable
        If mCompanyCode.Value = String.Empty Then
            Fail("Query", Text(EText.ENotInitialised))
            Return Nothing
        End If
        Return mDB.Query(SQL, Parameters)
    End Function

    ''' <summary>Rows of the main database.</summary>
    Friend Function QueryReference(ByVal SQL As String, ByVal ParamArray Parameters As Object()) As DataTable
        Return mRefDB.Query(SQL, Parameters)
    End Function

#Region "Reference data"

    ''' <summary>The label of a code of a reference table of a company (Name for the cashiers and customers; TGroup: the groups of GroupType).</summary>
    Friend Function Label(ByVal Table As String, ByVal Company As String, ByVal Code As String, Optional ByVal GroupType As String = Nothing) As String
        Dim Key As String = Table & "|" & Company & "|" & GroupType
        Dim Labels As Dictionary(Of String, String) = Nothing
        If Not mLabels.TryGetValue(Key, Labels) Then
            Labels = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim Col As String = If(Table = "Cashier" OrElse Table = "ContractCustomer", "Name", "Label")
            Dim Rows As DataTable = If(GroupType Is Nothing, QueryReference("SELECT Code, " & Col & " FROM " & Table & " WHERE CompanyCode=?", Company),
                QueryReference("SELECT Code, Label FROM TGroup WHERE CompanyCode=? AND GroupType_Code=?", Company, GroupType))
            If Rows IsNot Nothing Then
                For Each Row As DataRow In Rows.Rows
                    Labels(Trim(CStr(Row(0)))) = If(IsDBNull(Row(1)), String.Empty, CStr(Row(1)))
                Next
            End If
            mLabels(Key) = Labels
        End If
        Dim Found As String = Nothing
        If Code IsNot Nothing AndAlso Labels.TryGetValue(Code.Trim(), Found) Then Return Found
        Return String.Empty
    End Function

    ''' <summary>Reads the tickets, their groups and the contract customers of a company once.</summary>
    Private Sub LoadReference(ByVal Company As String)
        If mRefCompany = Company Then Exit Sub
        mTickets.Clear() : mGroups.Clear() : mCustomers.Clear() : mUnits.Clear()
        Dim Rows As DataTable = QueryReference("SELECT Code, MinUnit, Label, Unit_Code, ProductType_Code, CustomerType_Code FROM Ticket WHERE CompanyCode=?", Company)
        If Rows IsNot Nothing Then
            For Each Row As DataRow In Rows.Rows
                mTickets(Trim(CStr(Row("Code"))) & "|" & CStr(Row("MinUnit"))) = Row
                If Not mTickets.ContainsKey(Trim(CStr(Row("Code")))) Then mTickets(Trim(CStr(Row("Code")))) = Row
            Next
        End If
        Rows = QueryReference("SELECT Group_Type, Group_Code, Ticket_Code FROM GroupTicket WHERE CompanyCode=? ORDER BY Group_Code", Company)
        If Rows IsNot Nothing Then
            For Each Row As DataRow In Rows.Rows
                Dim Key As String = Trim(CStr(Row("Group_Type"))) & "|" & Trim(CStr(Row("Ticket_Code")))
                Dim Codes As String = Nothing
                mGroups.TryGetValue(Key, Codes)
                mGroups(Key) = If(Codes Is Nothing, String.Empty, Codes & ",") & Trim(CStr(Row("Group_Code")))
            Next
        End If
        Rows = QueryReference("SELECT Code, Name, CustomerType, ContractType, Contract_Code FROM ContractCustomer WHERE CompanyCode=?", Company)
        If Rows IsNot Nothing Then
            For Each Row As DataRow In Rows.Rows
                mCustomers(Trim(CStr(Row("Code")))) = Row
            Next
        End If
        Rows = QueryReference("SELECT Code, RefUnit, NumberOfRefUnit FROM Unit WHERE CompanyCode=?", Company)
        If Rows IsNot Nothing Then
            For Each Row As DataRow In Rows.Rows
                mUnits(Trim(CStr(Row("Code")))) = Row
            Next
        End If
        mRefCompany = Company
    End Sub

    Friend Function Unit(ByVal Company As String, ByVal UnitCode As String) As DataRow
        LoadReference(Company)
        Dim Row As DataRow = Nothing
        mUnits.TryGetValue(If(UnitCode, String.Empty).Trim(), Row)
        Return Row
    End Function

    ''' <summary>The groups of a type (GData's EGroupTypeCode) that a ticket belongs to, comma-separated.</summary>
    Friend Function TicketGroups(ByVal Company As String, ByVal GroupType As GData.GDeclaration.EGroupTypeCode, ByVal TicketCode As String) As String
        LoadReference(Company)
        Dim Codes As String = Nothing
        mGroups.TryGetValue(CStr(CInt(GroupType)) & "|" & TicketCode.Trim(), Codes)
        Return If(Codes, String.Empty)
    End Function

    ''' <summary>
    ''' The papers (table Paper) the tickets of a company are printed on, by ticket code: through
    ''' the ticket's support (Support.Paper_Code). Nothing when they can't be read.
    ''' </summary>
    Friend Function TicketPapers(ByVal Company As String) As Dictionary(Of String, String)
        Dim Rows As DataTable = QueryReference("SELECT T.Code, S.Paper_Code FROM Ticket T JOIN Support S ON S.CompanyCode=T.CompanyCode AND S.Code=T.Support_Code WHERE T.CompanyCode=?", Company)
        If Rows Is Nothing Then Return Nothing
        Dim Papers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each Row As DataRow In Rows.Rows
            Papers(Str(Row(0))) = Str(Row(1))
        Next
        Return Papers
    End Function

    ''' <summary>
    ''' The more-info codes under which the company's sale points record the card a sale was made
    ''' on (table CardMoreInfo of the client database), by what they hold: OwnerCompanyCode,
    ''' CardType, CardNumber. Nothing (and GB.Error) when they can't be read.
    ''' </summary>
    Friend Function CardMoreInfos() As Dictionary(Of String, String)
        Using DB As New GMDB
            Dim Rows As DataTable = If(DB.Init(GGCLient.GGGCLient.DSN, False), DB.Query("SELECT CardMoreInfo, MoreInfoCode FROM CardMoreInfo WHERE CompanyCode=?", {mCompanyCode.Value}), Nothing)
            If Rows Is Nothing Then Return Nothing
            Return Rows.Rows.Cast(Of DataRow)().ToDictionary(Function(R) Str(R(0)), Function(R) Str(R(1)), StringComparer.OrdinalIgnoreCase)
        End Using
    End Function

#End Region

#Region "Operations"

    Private Shared Function Str(ByVal Value As Object) As String
        Return If(IsDBNull(Value) OrElse Value Is Nothing, String.Empty, Trim(CStr(Value)))
    End Function

    ''' <summary>
    ''' The operations of the accounting company whose cash state's accounting date lies in the
    ''' period, for Company (the company of their tickets; empty: every one), with the columns the
    ''' reports select and group by: those of the table and of its cash state (UserCode,
    ''' CashDeskModelCode, CashDeskCode, Shift, Day, Month, Hour) and, for the sales, those of the
    ''' ticket and the contract customer (Unit, ProductType, CustomerType, Validity, StatGroup,
    ''' TicketType, TicketAcc, ContractCustomerType, ContractType, Contract). Quantity and Amount
    ''' count a cancel as negative.
    ''' </summary>
    Friend Function Operations(ByVal Table As String, ByVal Company As String, ByVal StartDate As Date, ByVal EndDate As Date, Optional ByVal Where As String = "", Optional ByVal WhereValues As Object() = Nothing) As DataTable
        Dim Rows As DataTable = Query("SELECT O.*, C.UserCode, C.CashDeskModelCode, C.CashDeskCode, C.PositionNumber, C.AccountingDate FROM " & Table & " O JOIN CashState C ON C.CompanyCode=O.CompanyCode AND C.InternalRef=O.CashState_InternalRef " &
            "WHERE O.CompanyCode=? AND C.AccountingDate>=? AND C.AccountingDate<=?" & Where & " ORDER BY C.AccountingDate, C.InternalRef, O.InternalRef",
            New Object() {mCompanyCode.Value, StartDate, EndDate}.Concat(If(WhereValues, New Object() {})).ToArray())
        If Rows Is Nothing Then Return Nothing
        Dim IsSale As Boolean = Rows.Columns.Contains("TicketCode")
        For Each Name As String In {"Shift", "Month", "Unit", "ProductType", "CustomerType", "Validity", "StatGroup", "TicketType", "TicketAcc", "ContractCustomerType", "ContractType", "Contract", "OperationKind"}
            Rows.Columns.Add(Name, GetType(String))
        Next
        Rows.Columns.Add("Day", GetType(Date))
        Rows.Columns.Add("Hour", GetType(Integer))
        Rows.Columns.Add("Quantity", GetType(Double))
        Rows.Columns.Add("SAmount", GetType(Double))
        Dim Kept As New List(Of DataRow)
        For Each Row As DataRow In Rows.Rows
            Dim TicketCompany As String = If(IsSale, Str(Row("TicketCompanyCode")), String.Empty)
            If TicketCompany = String.Empty Then TicketCompany = mCompanyCode.Value
            If Company <> String.Empty AndAlso Not String.Equals(Company.Trim(), TicketCompany, StringComparison.OrdinalIgnoreCase) Then Continue For
            Dim Cancel As Boolean = CInt(Row("OperationType")) = GsaleNS.EOperationType.EOPSaleCancel
            Row("Shift") = Str(Row("CashDeskCode")) & "-" & Str(Row("CashDeskModelCode")) & "-" & Str(Row("UserCode")) & "-" & Str(Row("PositionNumber"))
            Row("Day") = CDate(Row("AccountingDate")).Date
            Row("Month") = CDate(Row("AccountingDate")).ToString("yyyy-MM")
            Row("Hour") = If(IsDBNull(Row("OperationDate")), 0, CDate(Row("OperationDate")).Hour)
            Row("OperationKind") = If(Cancel, "0", "1")
            Row("SAmount") = If(Cancel, -Math.Abs(CDbl(Row("Amount"))), CDbl(Row("Amount")))
            If IsSale Then
                LoadReference(TicketCompany)
                Dim Ticket As DataRow = Nothing
                If Not mTickets.TryGetValue(Str(Row("TicketCode")) & "|" & Str(Row("TicketMinUnit")), Ticket) Then mTickets.TryGetValue(Str(Row("TicketCode")), Ticket)
                If Ticket IsNot Nothing Then
                    Row("Unit") = Str(Ticket("Unit_Code"))
                    Row("ProductType") = Str(Ticket("ProductType_Code"))
                    Row("CustomerType") = Str(Ticket("CustomerType_Code"))
                End If
                Row("Validity") = Str(Row("TicketUsage"))
                Row("StatGroup") = TicketGroups(TicketCompany, GData.GDeclaration.EGroupTypeCode.EGroupStatCode, Str(Row("TicketCode")))
                Row("TicketType") = TicketGroups(TicketCompany, GData.GDeclaration.EGroupTypeCode.EGroupTicketType, Str(Row("TicketCode")))
                Row("TicketAcc") = TicketGroups(TicketCompany, GData.GDeclaration.EGroupTypeCode.EGroupAccountCode, Str(Row("TicketCode")))
                Row("Quantity") = If(Cancel, -Math.Abs(CDbl(Row("TicketQuantity"))), CDbl(Row("TicketQuantity")))
            Else
                Row("Quantity") = If(Cancel, -1, 1)
            End If
            Dim Customer As DataRow = Nothing
            If Rows.Columns.Contains("ContractCustomerCode") AndAlso mCustomers.TryGetValue(Str(Row("ContractCustomerCode")), Customer) Then
                Row("ContractCustomerType") = Str(Customer("CustomerType"))
                Row("ContractType") = Str(Customer("ContractType"))
                Row("Contract") = Str(Customer("Contract_Code"))
            End If
            Kept.Add(Row)
        Next
        Dim Result As DataTable = Rows.Clone()
        For Each Row As DataRow In Kept
            Result.ImportRow(Row)
        Next
        Return Result
    End Function

    ''' <summary>The more-infos of the operations of a table (SaleMoreInfo, PaymentMoreInfo), by "cash state|operation".</summary>
    Friend Function MoreInfos(ByVal Table As String, ByVal StartDate As Date, ByVal EndDate As Date) As Dictionary(Of String, List(Of DataRow))
        Dim Prefix As String = If(Table = "PaymentMoreInfo", "PaymentOperation", "SaleOperation")
        Dim Rows As DataTable = Query("SELECT M.* FROM " & Table & " M JOIN CashState C ON C.CompanyCode=M." & Prefix & "_CompanyCode AND C.InternalRef=M." & Prefix & "_CashStateRef " &
            "WHERE M." & Prefix & "_CompanyCode=? AND C.AccountingDate>=? AND C.AccountingDate<=?", mCompanyCode.Value, StartDate, EndDate)
        Dim Result As New Dictionary(Of String, List(Of DataRow))
        If Rows Is Nothing Then Return Nothing
        For Each Row As DataRow In Rows.Rows
            Dim Key As String = Str(Row(Prefix & "_CashStateRef")) & "|" & Str(Row(Prefix & "_InternalRef"))
            If Not Result.ContainsKey(Key) Then Result(Key) = New List(Of DataRow)
            Result(Key).Add(Row)
        Next
        Return Result
    End Function

#End Region

    ''' <summary>
    ''' Whether the statistic groups are apart, so that grouping by them counts each operation
    ''' once: with a grouping level on the statistic groups, no ticket may belong to two of the
    ''' groups the criteria keep (all the company's when none is named). Else the error names the
    ''' ticket.
    ''' </summary>
    Public Function IsStatGroupDisconnected(ByVal CompanyCode As GBString, ByVal Grp1 As ESaleBookGrpCriteria, ByVal Grp2 As ESaleBookGrpCriteria, ByVal Grp3 As ESaleBookGrpCriteria, ByVal Stats As GCollectionGCriteria) As Boolean
        If Not {Grp1, Grp2, Grp3}.Contains(ESaleBookGrpCriteria.ESBGStatGroup) Then Return True
        mRefCompany = Nothing
        LoadReference(CompanyCode.Value)
        For Each Entry As KeyValuePair(Of String, String) In mGroups
            If Not Entry.Key.StartsWith(CStr(CInt(GData.GDeclaration.EGroupTypeCode.EGroupStatCode)) & "|") Then Continue For
            Dim Kept As String() = Entry.Value.Split(","c).Where(Function(G) GCollectionGCriteria.Pass(Stats, G)).ToArray()
            If Kept.Length > 1 Then Return Fail("IsStatGroupDisconnected", Text(EText.EStatGroupTwice), Entry.Key.Split("|"c)(1) & ": " & String.Join(", ", Kept))
        Next
        Return True
    End Function

    ''' <summary>
    ''' The values the accounting data of the period holds for a criterion typed as free text
    ''' (frmCriteria's lists of shifts, card companies and numbers, ticket numbers, vouchers,
    ''' external references, more-info values); Nothing for a criterion it holds no values of.
    ''' </summary>
    Public Function MakeItemListAccount(ByVal Criterion As EReportCriteria, ByVal StartDate As GBDate, ByVal EndDate As GBDate) As GItemList
        Dim Period As String = " JOIN CashState C ON C.CompanyCode=O.CompanyCode AND C.InternalRef=O.CashState_InternalRef WHERE O.CompanyCode=? AND C.AccountingDate>=? AND C.AccountingDate<?"
        Dim InfoPeriod As String = " M JOIN CashState C ON C.CompanyCode=M.SaleOperation_CompanyCode AND C.InternalRef=M.SaleOperation_CashStateRef WHERE M.SaleOperation_CompanyCode=? AND C.AccountingDate>=? AND C.AccountingDate<?"
        Dim Values As New List(Of Object) From {mCompanyCode.Value, StartDate.Value.Date, EndDate.Value.Date.AddDays(1)}
        Dim SQL As String
        Select Case Criterion
            Case EReportCriteria.ERCShift
                SQL = "SELECT DISTINCT O.CashDeskCode, O.CashDeskModelCode, O.UserCode, O.PositionNumber FROM CashState O WHERE O.CompanyCode=? AND O.AccountingDate>=? AND O.AccountingDate<?"
            Case EReportCriteria.ERCCardCompany, EReportCriteria.ERCCardNumber
                ' The customers of the sales, and the cards the sale points recorded on them (GReportBook.AddCards).
                Dim OfCompany As Boolean = Criterion = EReportCriteria.ERCCardCompany
                Dim Cards As Dictionary(Of String, String) = If(CardMoreInfos(), New Dictionary(Of String, String))
                Dim Code As String = String.Empty
                Cards.TryGetValue(If(OfCompany, "OwnerCompanyCode", "CardNumber"), Code)
                SQL = "SELECT DISTINCT O." & If(OfCompany, "ClientCompanyCode", "ClientCode") & " FROM SaleOperation O" & Period & " UNION SELECT M.Info FROM SaleMoreInfo" & InfoPeriod & " AND M.MoreInfoCode=?"
                Values.AddRange(Values.ToArray())
                Values.Add(Code)
            Case EReportCriteria.ERCTicketNumber : SQL = "SELECT DISTINCT O.NumFirstTicket FROM SaleOperation O" & Period & " AND O.NumFirstTicket > 0"
            Case EReportCriteria.ERCVoucher : SQL = "SELECT DISTINCT O.Voucher FROM SaleOperation O" & Period
            Case EReportCriteria.ERCExternalref : SQL = "SELECT DISTINCT O.ExternalRef FROM SaleOperation O" & Period
            Case EReportCriteria.ERCRecycledDate
                SQL = "SELECT DISTINCT C.AccountingDate FROM SaleOperation O" & Period & " AND O.Deposit AND O.OperationType = ?"
                Values.Add(CInt(GsaleNS.EOperationType.EOPSaleCancel))
            Case EReportCriteria.ERCSerialNumber, EReportCriteria.ERCMoreInfoPerDate : SQL = "SELECT DISTINCT M.Info FROM SaleMoreInfo" & InfoPeriod
            Case EReportCriteria.ERCPaymentMoreInfo
                SQL = "SELECT DISTINCT M.Info FROM PaymentMoreInfo" & InfoPeriod.Replace("SaleOperation_", "PaymentOperation_")
            Case EReportCriteria.ERCFreeInfo1, EReportCriteria.ERCFreeInfo2
                Dim Company As New GData.GCompany
                Call New GData.GDGlobal().GD.FindCompany(mCompanyCode, Company)
                SQL = "SELECT DISTINCT M.Info FROM SaleMoreInfo" & InfoPeriod & " AND M.MoreInfoCode=?"
                Values.Add(If(Criterion = EReportCriteria.ERCFreeInfo1, Company.FreeBookInfo1_Code, Company.FreeBookInfo2_Code).Value)
            Case Else
                Return Nothing
        End Select
        Dim Rows As DataTable = Query(SQL, Values.ToArray())
        If Rows Is Nothing Then Return Nothing
        Dim List As New GItemList(True, True)
        For Each Row As DataRow In Rows.Rows
            Dim Value As String = String.Join("-", Row.ItemArray.Select(Function(V) If(TypeOf V Is Date, New GBDate(CDate(V)).DateFormatString(), Str(V))))
            If Value.Trim("-"c) <> String.Empty Then List.Add(New GItem(Value, String.Empty, Value))
        Next
        Return List
    End Function

    ''' <summary>The anomalies a criterion of the anomalies book may name.</summary>
    Public Function MakeErrorItemList() As GItemList
        Dim List As New GItemList(False, True)
        For Each Code As EAnomaly In [Enum].GetValues(GetType(EAnomaly))
            List.Add(New GItem(CStr(CInt(Code)), String.Empty, Text(EMessageDomain.EAnomaly, Code, Code.ToString())))
        Next
        Return List
    End Function

End Class
