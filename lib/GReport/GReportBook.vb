''' <summary>
''' What every report of the library does: Make keeps the operations of the period that pass each
''' criterion collection and computes the report's rows (Table): grouped by the chosen levels,
''' each group with its totals, the operations themselves when the detail is asked, and the
''' grand total; Header gives the criteria their labels; Edit hands the rows, the title and the
''' header lines to the report renderer.
''' Table's RowType column tells the rows apart: D an operation, G1 to G3 the totals of a group
''' of that level, T the grand total.
''' </summary>
Public MustInherit Class GReportBook

    ''' <summary>The columns the books show, in the order of their captions (message domain EColumn).</summary>
    Friend Shared ReadOnly Columns As String() = {"Day", "Shift", "UserCode", "CashDeskModelCode", "CashDeskCode", "TicketCode", "TicketLabel", "Validity", "PriceGroupCode",
        "ContractCustomerCode", "PaymentTypeCode", "Quantity", "SAmount", "TaxAmount", "NetAmount", "RateTax", "NumFirstTicket", "Count", "Info", "Free", "Info1", "Info2",
        "Hour", "Paper", "CardNumber", "Anomaly", "SerialNumber", "RefUnits", "Units", "Voucher", "ExternalRef", "Label", "Stock", "Printed", "Sent", "Missing", "OperationDate", "Value", "Sample", "SaleDate", "Received", "Remaining", "LastNumber"}

    ''' <summary>The column each grouping level (ESaleBookGrpCriteria) groups by, with the table its labels come from.</summary>
    Friend Shared ReadOnly Levels As New Dictionary(Of Integer, String()) From {
        {ESaleBookGrpCriteria.ESBGUser, {"UserCode", "Cashier"}}, {ESaleBookGrpCriteria.ESBGCashDeskModel, {"CashDeskModelCode", "CashDeskModel"}},
        {ESaleBookGrpCriteria.ESBGCashDesk, {"CashDeskCode", "CashDesk"}}, {ESaleBookGrpCriteria.ESBGTicket, {"TicketCode", "Ticket"}},
        {ESaleBookGrpCriteria.ESBGUnit, {"Unit", "Unit"}}, {ESaleBookGrpCriteria.ESBGProductType, {"ProductType", "ProductType"}},
        {ESaleBookGrpCriteria.ESBGCustomerType, {"CustomerType", "CustomerType"}}, {ESaleBookGrpCriteria.ESBGDate, {"Day", ""}},
        {ESaleBookGrpCriteria.ESBGValidity, {"Validity", ""}}, {ESaleBookGrpCriteria.ESBGPriceGroup, {"PriceGroupCode", "PriceGroup"}},
        {ESaleBookGrpCriteria.ESBGStatGroup, {"StatGroup", "TGroup|1"}}, {ESaleBookGrpCriteria.ESBGTicketType, {"TicketType", "TGroup|3"}},
        {ESaleBookGrpCriteria.ESBGTicketAcc, {"TicketAcc", "TGroup|0"}}, {ESaleBookGrpCriteria.ESBGContractCustomer, {"ContractCustomerCode", "ContractCustomer"}},
        {ESaleBookGrpCriteria.ESBGShift, {"Shift", ""}}, {ESaleBookGrpCriteria.ESBGMonth, {"Month", ""}}, {ESaleBookGrpCriteria.ESBGOperationType, {"OperationType", ""}},
        {ESaleBookGrpCriteria.ESBGVATRate, {"RateTax", ""}}, {ESaleBookGrpCriteria.ESBGPaymentType, {"PaymentTypeCode", "PaymentType"}},
        {ESaleBookGrpCriteria.ESBGHour, {"Hour", ""}}, {ESaleBookGrpCriteria.ESBGPaper, {"Paper", "Paper"}}, {ESaleBookGrpCriteria.ESBGCardNumber, {"CardNumber", ""}},
        {ESaleBookGrpCriteria.ESBGAnomaly, {"Anomaly", ""}}, {ESaleBookGrpCriteria.ESBGSerialNumber, {"SerialNumber", ""}},
        {ESaleBookGrpCriteria.ESBGFree, {"Free", ""}}, {ESaleBookGrpCriteria.ESBGMoreInfo, {"Info", ""}}, {ESaleBookGrpCriteria.ESBGSample, {"Sample", ""}}, {ESaleBookGrpCriteria.ESBGOrder, {"OrderCode", ""}}}

    Protected ReadOnly GR As GGReport = GRGlobal.GR
    ''' <summary>The operations Make kept.</summary>
    Protected mRows As DataTable
    Protected mTable As DataTable
    Protected ReadOnly mHeader As New List(Of String)
    Private mCompany As String = String.Empty

    ''' <summary>The report's type: the code of its title (message domain ETitle).</summary>
    Protected MustOverride ReadOnly Property ReportType() As Integer

    ''' <summary>The rows Make computed (see the class note).</summary>
    Public ReadOnly Property Table() As DataTable
        Get
            Return mTable
        End Get
    End Property

    ''' <summary>The header lines Header gave.</summary>
    Public ReadOnly Property HeaderLines() As List(Of String)
        Get
            Return mHeader
        End Get
    End Property

#Region "Make"

    ''' <summary>Reads the operations of a table of the accounting database (see GGReport.Operations).</summary>
    Protected Function Load(ByVal Table As String, ByVal Company As String, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal StatusBar As GUI.GStatusBar, Optional ByVal Where As String = "", Optional ByVal WhereValues As Object() = Nothing) As Boolean
        If StatusBar IsNot Nothing Then StatusBar.State(1, Title(Nothing))
        mCompany = If(Company, String.Empty)
        mRows = GR.Operations(Table, mCompany, StartDate.Value, EndDate.Value, Where, WhereValues)
        Return mRows IsNot Nothing
    End Function

    ''' <summary>Keeps the operations whose Column passes the criteria (a comma-separated value passes when one of its parts does).</summary>
    Protected Sub Keep(ByVal Criteria As GCollectionGCriteria, ByVal Column As String)
        If Not mRows.Columns.Contains(Column) Then Exit Sub
        KeepWhere(Criteria, Function(Row, C) Text(Row(Column)).Split(","c).Any(Function(V) C.Values().Contains(V.Trim(), StringComparer.OrdinalIgnoreCase)))
    End Sub

    ''' <summary>Keeps the operations whose Column equals one of the criteria's numbers.</summary>
    Protected Sub KeepNumber(ByVal Criteria As GCollectionGCriteria, ByVal Column As String)
        KeepWhere(Criteria, Function(Row, C) C.Values().Any(Function(V) Math.Abs(Math.Abs(CDbl(Row(Column))) - Math.Abs(Number(V))) < 0.005))
    End Sub

    ''' <summary>Keeps the operations that Match tells to match each criterion, as GCollectionGCriteria.Pass.</summary>
    Protected Sub KeepWhere(ByVal Criteria As GCollectionGCriteria, ByVal Match As Func(Of DataRow, GCriteria, Boolean))
        If Criteria Is Nothing OrElse Criteria.Count = 0 Then Exit Sub
        KeepRows(Function(Row) GCollectionGCriteria.Pass(Criteria, Function(C) Match(Row, C)))
    End Sub

    ''' <summary>Keeps the operations that Match keeps.</summary>
    Protected Sub KeepRows(ByVal Match As Func(Of DataRow, Boolean))
        For i As Integer = mRows.Rows.Count - 1 To 0 Step -1
            If Not Match(mRows.Rows(i)) Then mRows.Rows.RemoveAt(i)
        Next
    End Sub

    ''' <summary>Keeps the operations that pass the criteria of each kind given (Nothing: no criterion of that kind).</summary>
    Protected Sub KeepAll(Optional ByVal Stats As GCollectionGCriteria = Nothing, Optional ByVal Vouchs As GCollectionGCriteria = Nothing, Optional ByVal Shifts As GCollectionGCriteria = Nothing,
                          Optional ByVal Users As GCollectionGCriteria = Nothing, Optional ByVal PVs As GCollectionGCriteria = Nothing, Optional ByVal CDs As GCollectionGCriteria = Nothing,
                          Optional ByVal Tickets As GCollectionGCriteria = Nothing, Optional ByVal Units As GCollectionGCriteria = Nothing, Optional ByVal ProductTypes As GCollectionGCriteria = Nothing,
                          Optional ByVal CustomerTypes As GCollectionGCriteria = Nothing, Optional ByVal Validities As GCollectionGCriteria = Nothing, Optional ByVal Types As GCollectionGCriteria = Nothing,
                          Optional ByVal Accs As GCollectionGCriteria = Nothing, Optional ByVal PGs As GCollectionGCriteria = Nothing, Optional ByVal CCS As GCollectionGCriteria = Nothing,
                          Optional ByVal TCCS As GCollectionGCriteria = Nothing, Optional ByVal TCS As GCollectionGCriteria = Nothing, Optional ByVal CS As GCollectionGCriteria = Nothing,
                          Optional ByVal VDs As GCollectionGCriteria = Nothing, Optional ByVal Amounts As GCollectionGCriteria = Nothing, Optional ByVal OperationTypes As GCollectionGCriteria = Nothing,
                          Optional ByVal Deposits As GCollectionGCriteria = Nothing, Optional ByVal Supers As GCollectionGCriteria = Nothing, Optional ByVal ExternalRefs As GCollectionGCriteria = Nothing,
                          Optional ByVal VATs As GCollectionGCriteria = Nothing, Optional ByVal TicketPrices As GCollectionGCriteria = Nothing, Optional ByVal Pays As GCollectionGCriteria = Nothing,
                          Optional ByVal CardCompanys As GCollectionGCriteria = Nothing, Optional ByVal CardNumbers As GCollectionGCriteria = Nothing)
        Keep(Stats, "StatGroup") : Keep(Vouchs, "Voucher") : Keep(Shifts, "Shift") : Keep(Users, "UserCode") : Keep(PVs, "CashDeskModelCode") : Keep(CDs, "CashDeskCode")
        Keep(Tickets, "TicketCode") : Keep(Units, "Unit") : Keep(ProductTypes, "ProductType") : Keep(CustomerTypes, "CustomerType") : Keep(Validities, "Validity")
        Keep(Types, "TicketType") : Keep(Accs, "TicketAcc") : Keep(PGs, "PriceGroupCode") : Keep(CCS, "ContractCustomerCode") : Keep(TCCS, "ContractCustomerType")
        Keep(TCS, "ContractType") : Keep(CS, "Contract") : Keep(OperationTypes, "OperationKind") : Keep(Supers, "SupervisorCode") : Keep(ExternalRefs, "ExternalRef")
        Keep(Pays, "PaymentTypeCode") : Keep(CardCompanys, "CardCompany") : Keep(CardNumbers, "CardCode")
        KeepNumber(Amounts, "Amount") : KeepNumber(VATs, "RateTax") : KeepNumber(TicketPrices, "TicketPrice")
        ' A deposit criterion keeps the deposits ("1") or the others ("0"), or the deposits taken ("A",
        ' entries) or given back ("I", exits).
        KeepWhere(Deposits, Function(Row, C) C.Values().Contains(If(CBool(Row("Deposit")), "1", "0")) OrElse
            (CBool(Row("Deposit")) AndAlso C.Values().Contains(If(Text(Row("OperationKind")) = "1", "A", "I"))))
        KeepWhere(VDs, Function(Row, C) C.Values().Any(Function(V) IsDay(V) AndAlso Not IsDBNull(Row("StartValidityDate")) AndAlso CDate(Row("StartValidityDate")).Date <= Day(V) AndAlso
            (IsDBNull(Row("EndValidityDate")) OrElse CDate(Row("EndValidityDate")).Date >= Day(V))))
    End Sub

    ''' <summary>
    ''' Fills Column of each kept operation with the values of its more-infos of the given codes
    ''' (SaleMoreInfo or PaymentMoreInfo; Nothing: every code), comma-separated, and each code's
    ''' values in a column "MI|code"; False when they could not be read.
    ''' </summary>
    Protected Function AddMoreInfo(ByVal Column As String, ByVal Codes As IEnumerable(Of String), ByVal Table As String, ByVal StartDate As GBDate, ByVal EndDate As GBDate) As Boolean
        Dim Infos As Dictionary(Of String, List(Of DataRow)) = GR.MoreInfos(Table, StartDate.Value, EndDate.Value)
        If Infos Is Nothing Then Return False
        If Not mRows.Columns.Contains(Column) Then mRows.Columns.Add(Column, GetType(String))
        Dim Wanted As HashSet(Of String) = If(Codes Is Nothing, Nothing, New HashSet(Of String)(Codes.Select(Function(C) C.Trim()), StringComparer.OrdinalIgnoreCase))
        For Each Row As DataRow In mRows.Rows
            Dim Found As List(Of DataRow) = Nothing
            Infos.TryGetValue(Text(Row("CashState_InternalRef")) & "|" & Text(Row("InternalRef")), Found)
            If Found Is Nothing Then Continue For
            Found = Found.Where(Function(I) Wanted Is Nothing OrElse Wanted.Contains(Text(I("MoreInfoCode")))).ToList()
            Row(Column) = String.Join(",", Found.Select(Function(I) Text(I("Info"))))
            For Each Info As DataRow In Found
                Dim Code As String = "MI|" & Text(Info("MoreInfoCode"))
                If Not mRows.Columns.Contains(Code) Then mRows.Columns.Add(Code, GetType(String))
                Row(Code) = If(IsDBNull(Row(Code)), String.Empty, Row(Code) & ",") & Text(Info("Info"))
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' Keeps the operations whose more-infos pass the more-info criteria: those of each more-info
    ''' code (GCriteria.Criteria) as one collection (AddMoreInfo must have read them).
    ''' </summary>
    Protected Sub KeepInfos(ByVal Infos As GCollectionGCriteria)
        If Infos Is Nothing Then Exit Sub
        For Each Code As String In Infos.Select(Function(C) C.Criteria.Value.Trim()).Distinct().ToList()
            Dim OfCode As New GCollectionGCriteria
            For Each C As GCriteria In Infos.Where(Function(I) I.Criteria.Value.Trim() = Code)
                OfCode.Add(C)
            Next
            Dim Column As String = "MI|" & Code
            KeepWhere(OfCode, Function(Row, C) mRows.Columns.Contains(Column) AndAlso Text(Row(Column)).Split(","c).Any(Function(V) C.Values().Contains(V.Trim(), StringComparer.OrdinalIgnoreCase)))
        Next
    End Sub

    ''' <summary>
    ''' Adds the card each kept sale was made on, as the sale point records it in the sale's
    ''' more-infos (those GR.CardMoreInfos names): CardType (empty: no card), CardCompany and CardCode
    ''' (the card's owner company and number, else the sale's customer), and CardNumber (both).
    ''' </summary>
    Protected Function AddCards(ByVal StartDate As GBDate, ByVal EndDate As GBDate) As Boolean
        Dim Codes As Dictionary(Of String, String) = GR.CardMoreInfos()
        If Codes Is Nothing OrElse Not AddMoreInfo("Card", Codes.Values, "SaleMoreInfo", StartDate, EndDate) Then Return False
        Dim Card As Func(Of DataRow, String, String) = Function(Row, Kind) If(Codes.ContainsKey(Kind) AndAlso mRows.Columns.Contains("MI|" & Codes(Kind)), Text(Row("MI|" & Codes(Kind))).Split(","c)(0), String.Empty)
        For Each Name As String In {"CardType", "CardCompany", "CardCode", "CardNumber"}
            mRows.Columns.Add(Name, GetType(String))
        Next
        For Each Row As DataRow In mRows.Rows
            Row("CardType") = Card(Row, "CardType")
            Row("CardCompany") = If(Text(Row("CardType")) = String.Empty, Text(Row("ClientCompanyCode")), Card(Row, "OwnerCompanyCode"))
            Row("CardCode") = If(Text(Row("CardType")) = String.Empty, Text(Row("ClientCode")), Card(Row, "CardNumber"))
            Row("CardNumber") = Text(Row("CardCompany")) & " " & Text(Row("CardCode"))
        Next
        Return True
    End Function

    ''' <summary>The levels a book's own grouping codes (those of its window's list) stand for; a code Codes lacks groups nothing.</summary>
    Protected Shared Function ToLevels(ByVal Codes As Dictionary(Of Integer, ESaleBookGrpCriteria), ByVal ParamArray Grp As Integer()) As Integer()
        Return Grp.Select(Function(G) If(Codes.ContainsKey(G), CInt(Codes(G)), 0)).ToArray()
    End Function

    ''' <summary>
    ''' Adds the column RefUnits: the reference units each sale gives (quantity x usage x the
    ''' number of reference units of the ticket's unit); RefUnit 0 or less counts every unit, a GData ERefUnit value
    ''' keeps only the sales whose unit is of that reference unit.
    ''' </summary>
    Protected Sub AddRefUnits(ByVal RefUnit As Integer)
        mRows.Columns.Add("RefUnits", GetType(Double))
        For i As Integer = mRows.Rows.Count - 1 To 0 Step -1
            Dim Row As DataRow = mRows.Rows(i)
            Dim Unit As DataRow = GR.Unit(GR.CompanyCode.Value, Text(Row("Unit")))
            If RefUnit > 0 AndAlso (Unit Is Nothing OrElse CInt(Unit("RefUnit")) <> RefUnit) Then
                mRows.Rows.RemoveAt(i)
                Continue For
            End If
            Row("RefUnits") = CDbl(Row("Quantity")) * Math.Max(1, CDbl(Row("TicketUsage"))) * If(Unit Is Nothing, 1, Math.Max(1, CInt(Unit("NumberOfRefUnit"))))
        Next
    End Sub

    ''' <summary>
    ''' The ticket-number anomalies of the kept sales: within each set of operations of the same
    ''' Scope (a cash desk, ...), sorted by first number, each uses its quantity of numbers from
    ''' NumFirstTicket; a number skipped gives a gap (Missing: how many), a number used twice an
    ''' overlap. Each anomaly is a copy of the operation it was found at, with Anomaly and Missing.
    ''' </summary>
    Protected Function TicketNumberAnomalies(ByVal Scope As Func(Of DataRow, String)) As DataTable
        Dim Found As DataTable = mRows.Clone()
        Found.Columns.Add("Anomaly", GetType(String))
        Found.Columns.Add("Missing", GetType(Double))
        Dim Numbered = mRows.Rows.Cast(Of DataRow)().Where(Function(R) CInt(R("NumFirstTicket")) > 0 AndAlso Text(R("OperationKind")) = "1" AndAlso CDbl(R("TicketQuantity")) > 0)
        For Each Part In Numbered.GroupBy(Scope)
            Dim NextNumber As Long = -1
            For Each Row As DataRow In Part.OrderBy(Function(R) CInt(R("NumFirstTicket")))
                Dim First As Long = CInt(Row("NumFirstTicket"))
                If NextNumber >= 0 AndAlso First <> NextNumber Then
                    Dim Kind As EAnomaly = If(First > NextNumber, EAnomaly.EANTicketNumberGap, EAnomaly.EANTicketNumberTwice)
                    Dim Line As DataRow = Found.Rows.Add(Row.ItemArray)
                    Line("Anomaly") = CInt(Kind) & " " & GR.Text(GGReport.EMessageDomain.EAnomaly, Kind, Kind.ToString())
                    Line("Missing") = Math.Abs(First - NextNumber)
                End If
                NextNumber = Math.Max(NextNumber, First + CLng(CDbl(Row("TicketQuantity"))))
            Next
        Next
        Return Found
    End Function

    Protected Shared Function Text(ByVal Value As Object) As String
        Return If(Value Is Nothing OrElse IsDBNull(Value), String.Empty, Trim(CStr(Value)))
    End Function

    ''' <summary>Whether a criterion's value is a day as the programs type it (GBDate's format).</summary>
    Protected Shared Function IsDay(ByVal Value As String) As Boolean
        Return Date.TryParseExact(Value, GBDate.StringFormatOfDate(), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, Nothing)
    End Function

    Protected Shared Function Day(ByVal Value As String) As Date
        Return Date.ParseExact(Value, GBDate.StringFormatOfDate(), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>A number typed in either culture ("5,5" or "5.5").</summary>
    Protected Shared Function Number(ByVal Value As String) As Double
        Dim Result As Double
        Double.TryParse(Value.Replace(",", "."), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, Result)
        Return Result
    End Function

    ''' <summary>
    ''' Computes Table from the kept operations: one group per value of each level (0: none; a level chosen twice counts once), its
    ''' totals of the Measures, the operations (Details columns) when Detail, the totals of the upper
    ''' levels too when DetailGroup, and the grand total.
    ''' </summary>
    Protected Function Build(ByVal Grp As Integer(), ByVal Detail As Boolean, ByVal DetailGroup As Boolean, ByVal Details As String(), ByVal Measures As String()) As Boolean
        Dim Used As Integer() = Grp.Where(Function(G) G <> 0 AndAlso Levels.ContainsKey(G)).Distinct().ToArray()
        mTable = New DataTable("Report")
        mTable.Columns.Add("RowType", GetType(String)).Caption = GR.Text(GGReport.EMessageDomain.EColumn, 0, "RowType")
        For n As Integer = 0 To Used.Length - 1
            mTable.Columns.Add("Group" & (n + 1), GetType(String)).Caption = GR.Text(GGReport.EMessageDomain.EGrouping, Used(n), Levels(Used(n))(0))
        Next
        If Detail Then
            For Each Name As String In Details
                mTable.Columns.Add(Name, GetType(String)).Caption = Caption(Name)
            Next
        End If
        For Each Name As String In Measures
            mTable.Columns.Add(Name, GetType(Double)).Caption = Caption(Name)
        Next
        For Each Name As String In Measures
            If Not mRows.Columns.Contains(Name) Then mRows.Columns.Add(Name, GetType(Double), "0")
        Next

        Dim Keys As Func(Of DataRow, String())= Function(Row) Used.Select(Function(G) GroupKey(Row, G)).ToArray()
        Dim Sorted As List(Of DataRow) = mRows.Rows.Cast(Of DataRow)().Select(Function(R, i) New With {R, i, .K = Keys(R)}).
            OrderBy(Function(X) String.Join(ChrW(1), X.K), StringComparer.Ordinal).ThenBy(Function(X) X.i).Select(Function(X) X.R).ToList()
        Dim Totals As Double()() = New Double(Used.Length)() {}
        For n As Integer = 0 To Used.Length
            Totals(n) = New Double(Measures.Length - 1) {}
        Next
        Dim Previous As String() = Nothing
        For Each Row As DataRow In Sorted
            Dim K As String() = Keys(Row)
            If Previous IsNot Nothing Then CloseGroups(Previous, K, Used, Totals, Measures, DetailGroup)
            If Detail Then
                Dim Line As DataRow = mTable.NewRow()
                Line("RowType") = "D"
                For n As Integer = 0 To Used.Length - 1
                    Line("Group" & (n + 1)) = Display(K(n), Used(n))
                Next
                For Each Name As String In Details
                    Line(Name) = If(mRows.Columns.Contains(Name), Format(Row(Name)), String.Empty)
                Next
                For m As Integer = 0 To Measures.Length - 1
                    Line(Measures(m)) = Value(Row(Measures(m)))
                Next
                mTable.Rows.Add(Line)
            End If
            For n As Integer = 0 To Used.Length
                For m As Integer = 0 To Measures.Length - 1
                    Totals(n)(m) += Value(Row(Measures(m)))
                Next
            Next
            Previous = K
        Next
        If Previous IsNot Nothing Then CloseGroups(Previous, Nothing, Used, Totals, Measures, DetailGroup)
        Dim Total As DataRow = mTable.NewRow()
        Total("RowType") = "T"
        If Used.Length > 0 Then Total("Group1") = GR.Text(GGReport.EText.ETotal)
        For m As Integer = 0 To Measures.Length - 1
            Total(Measures(m)) = Math.Round(Totals(0)(m), 2)
        Next
        mTable.Rows.Add(Total)
        Return True
    End Function

    ''' <summary>Adds the total rows of the groups that end between the keys Previous and Current (Nothing: the end).</summary>
    Private Sub CloseGroups(ByVal Previous As String(), ByVal Current As String(), ByVal Used As Integer(), ByVal Totals As Double()(), ByVal Measures As String(), ByVal DetailGroup As Boolean)
        Dim Changed As Integer = 0
        If Current IsNot Nothing Then
            While Changed < Used.Length AndAlso Previous(Changed) = Current(Changed)
                Changed += 1
            End While
        End If
        For n As Integer = Used.Length - 1 To Changed Step -1
            If n = Used.Length - 1 OrElse DetailGroup Then
                Dim Line As DataRow = mTable.NewRow()
                Line("RowType") = "G" & (n + 1)
                For l As Integer = 0 To n
                    Line("Group" & (l + 1)) = Display(Previous(l), Used(l))
                Next
                For m As Integer = 0 To Measures.Length - 1
                    Line(Measures(m)) = Math.Round(Totals(n + 1)(m), 2)
                Next
                mTable.Rows.Add(Line)
            End If
            Totals(n + 1) = New Double(Measures.Length - 1) {}
        Next
    End Sub

    Private Function GroupKey(ByVal Row As DataRow, ByVal Level As Integer) As String
        Dim Column As String = Levels(Level)(0)
        If Not Row.Table.Columns.Contains(Column) Then Return String.Empty
        If Column = "Day" AndAlso Not IsDBNull(Row(Column)) Then Return CDate(Row(Column)).ToString("yyyy-MM-dd")
        If Column = "Hour" AndAlso Not IsDBNull(Row(Column)) Then Return CInt(Row(Column)).ToString("00")
        Return Format(Row(Column))
    End Function

    ''' <summary>A group's code followed by its label; a day or a sample as dd/MM/yyyy [HH:mm] (their keys sort as yyyy-MM-dd).</summary>
    Private Function Display(ByVal Key As String, ByVal Level As Integer) As String
        Dim Source As String() = Levels(Level)(1).Split("|"c)
        If Levels(Level)(0) = "Day" AndAlso Key <> String.Empty Then Return Date.ParseExact(Key, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture).ToString("dd/MM/yyyy")
        If Levels(Level)(0) = "Sample" AndAlso Key <> String.Empty Then Return Date.ParseExact(Key, "yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture).ToString("dd/MM/yyyy HH:mm")
        If Source(0) = String.Empty OrElse Key = String.Empty Then Return Key
        Dim Label As String = GR.Label(Source(0), If(mCompany <> String.Empty, mCompany, GR.CompanyCode.Value), Key, If(Source.Length > 1, Source(1), Nothing))
        Return If(Label = String.Empty, Key, Key & " " & Label)
    End Function

    Protected Shared Function Value(ByVal Cell As Object) As Double
        If Cell Is Nothing OrElse IsDBNull(Cell) Then Return 0
        Return CDbl(Cell)
    End Function

    Private Shared Function Format(ByVal Cell As Object) As String
        If Cell Is Nothing OrElse IsDBNull(Cell) Then Return String.Empty
        If TypeOf Cell Is Date Then Return CDate(Cell).ToString(If(CDate(Cell).TimeOfDay.Ticks = 0, "dd/MM/yyyy", "dd/MM/yyyy HH:mm:ss"))
        If TypeOf Cell Is Double Then Return CDbl(Cell).ToString(Globalization.CultureInfo.InvariantCulture)
        Return Trim(CStr(Cell))
    End Function

    Protected Function Caption(ByVal Column As String) As String
        Return GR.Text(GGReport.EMessageDomain.EColumn, Array.IndexOf(Columns, Column) + 1, Column)
    End Function

#End Region

#Region "Header and Edit"

    ''' <summary>The first header lines: the company (and the one the operations are of), the period and the calendar.</summary>
    Protected Sub HeaderStart(ByVal Company As GData.GCompany, ByVal SCompany As String, ByVal StartDate As GBDate, ByVal EndDate As GBDate, Optional ByVal CalendarCode As GBString = Nothing)
        mHeader.Clear()
        Dim Line As String = GR.Text(GGReport.EText.ECompany) & " : " & Company.Code.Value & " " & Company.Name.Value
        If Not String.IsNullOrEmpty(SCompany) AndAlso Not {Company.Name.Value.Trim(), (Company.Code.Value & " " & Company.Name.Value).Trim()}.Contains(SCompany.Trim()) Then Line &= " (" & SCompany.Trim() & ")"
        mHeader.Add(Line)
        If StartDate IsNot Nothing Then
            mHeader.Add(GR.Text(GGReport.EText.EPeriod) & " : " & StartDate.Value.ToString("dd/MM/yyyy") & " " & GR.Text(GGReport.EText.ETo) & " " & EndDate.Value.ToString("dd/MM/yyyy"))
        ElseIf EndDate IsNot Nothing Then
            mHeader.Add(GR.Text(GGReport.EText.EEndDate) & " : " & EndDate.Value.ToString("dd/MM/yyyy"))
        End If
        If CalendarCode IsNot Nothing AndAlso CalendarCode.Value <> String.Empty Then
            mHeader.Add(GR.Text(GGReport.EText.ECalendar) & " : " & CalendarCode.Value & " " & GR.Label("Calendar", Company.Code.Value, CalendarCode.Value))
        End If
    End Sub

    ''' <summary>A header line for a criterion collection: its label and its values ("(-)" before an excluded one).</summary>
    Protected Sub HeaderCriteria(ByVal Criterion As EReportCriteria, ByVal Criteria As GCollectionGCriteria)
        If Criteria Is Nothing OrElse Criteria.Count = 0 Then Exit Sub
        Dim Values As New List(Of String)
        For Each C As GCriteria In Criteria
            Dim Shown As String = If(C.Name.Value <> String.Empty, C.Name.Value, C.Value.Value)
            Values.Add(If(C.Egality.Value, String.Empty, "(-)") & Shown)
        Next
        mHeader.Add(GR.Text(GGReport.EMessageDomain.ECriteria, Criterion, Criterion.ToString().Substring(3)) & " : " & String.Join(", ", Values))
    End Sub

    ''' <summary>A header line for the more-info criteria: each more-info with its values.</summary>
    Protected Sub HeaderInfos(ByVal Infos As GCollectionGCriteria)
        If Infos Is Nothing Then Exit Sub
        For Each C As GCriteria In Infos
            mHeader.Add(If(C.Label.Value <> String.Empty, C.Label.Value, C.Criteria.Value) & " : " & If(C.Egality.Value, String.Empty, "(-)") & C.Value.Value)
        Next
    End Sub

    Protected Function Title(ByVal Given As GBString) As String
        If Given IsNot Nothing AndAlso Given.Value <> String.Empty Then Return Given.Value
        Return GR.Text(GGReport.EMessageDomain.ETitle, ReportType, Me.GetType().Name.Substring(7))
    End Function

    ''' <summary>Shows the report in the renderer: its title, header lines and rows (a chart of them for a graphic type).</summary>
    Protected Function Show(ByVal Given As GBString, Optional ByVal GType As EGraphicType = EGraphicType.EGTNone) As Boolean
        If mTable Is Nothing Then Return GR.Fail("Edit", Title(Nothing))
        Dim Doc As New GUI.GReportDoc
        Doc.Reset()
        Doc.ReportTitle = Title(Given)
        Doc.WindowTitle = Doc.ReportTitle
        For i As Integer = 0 To mHeader.Count - 1
            Doc.set_FFormulas(i, "FRHInfo" & i & "='" & mHeader(i).Replace("'", "''") & "'")
        Next
        Doc.DataSource = mTable
        ' A chart shows the groups of the first level (or the lines), named by their group.
        If GType <> EGraphicType.EGTNone Then Doc.DataSource = ChartRows()
        Doc.GraphicType = GType
        Doc.Action = 1
        Return True
    End Function

    ''' <summary>The rows a chart draws: those of the first grouping level (else the lines), without their RowType.</summary>
    Private Function ChartRows() As DataTable
        Dim Kind As String = If(mTable.Columns.Contains("Group1"), "G1", "D")
        Dim Chart As DataTable = mTable.Clone()
        For Each Row As DataRow In mTable.Select("RowType='" & Kind & "'")
            Chart.ImportRow(Row)
        Next
        Chart.Columns.Remove("RowType")
        Return Chart
    End Function

#End Region

#Region "Test"

    ''' <summary>Makes the report of the period with one grouping level and no criteria (for Test).</summary>
    Protected Overridable Function MakeGrouped(ByVal CompanyCode As GBString, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal Grp As Integer, ByVal StatusBar As GUI.GStatusBar) As Boolean
        Return GR.Fail("Test", Me.GetType().Name)
    End Function

    ''' <summary>
    ''' Self-test: makes the report of the period without grouping, then once per grouping of the
    ''' list (the message codes of the window's grouping list), and checks that each grouping's
    ''' group totals add up to the same grand total. Each run is written to the log.
    ''' </summary>
    Public Function Test(ByVal CompanyCode As GBString, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal Groupings As GCollectionGMessage, ByVal LogFile As GLogFile, ByVal StatusBar As GUI.GStatusBar) As Boolean
        If Not MakeGrouped(CompanyCode, StartDate, EndDate, 0, StatusBar) Then
            LogFile.Log(Title(Nothing) & " : " & GBGlobal.GB.Error.ToString())
            Return False
        End If
        Dim Measure As String = mTable.Columns(mTable.Columns.Count - 1).ColumnName
        Dim Expected As Double = CDbl(mTable.Rows(mTable.Rows.Count - 1)(Measure))
        LogFile.Log(Title(Nothing) & " : " & Measure & " = " & Expected)
        Dim OK As Boolean = True
        For Each Grouping As GMessage In Groupings
            If Grouping.Code = 0 OrElse Not Levels.ContainsKey(Grouping.Code) Then Continue For
            Dim Done As Boolean = MakeGrouped(CompanyCode, StartDate, EndDate, Grouping.Code, StatusBar)
            Dim Sum As Double = 0
            If Done Then Sum = Math.Round(mTable.Select("RowType='G1'").Sum(Function(R) CDbl(R(Measure))), 2)
            Done = Done AndAlso Math.Abs(Sum - Expected) < 0.005
            LogFile.Log(GR.Text(GGReport.EText.ETestGrouping) & " " & Grouping.Message & " : " & Sum & If(Done, " OK", " " & GR.Text(GGReport.EText.ETestFailed)))
            OK = OK AndAlso Done
        Next
        Return OK
    End Function

#End Region

End Class
