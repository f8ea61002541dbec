''' <summary>
''' The anomalies book: what does not hold in the accounting data of the period (GDeclaration's
''' EAnomaly): ticket numbers skipped or used twice at a cash desk, cancels of no sale of their
''' shift, sales whose amount is not their price (a ticket given free is none), shifts whose
''' payments are not their sales.
''' </summary>
Public Class GReportAnomaliesBook
    Inherits GReportBook

    ''' <summary>The codes of its grouping list (EAnomaliesBookGrpCriteria): the level each gives.</summary>
    Private Shared ReadOnly Groupings As New Dictionary(Of Integer, ESaleBookGrpCriteria) From {
        {ESaleBookGrpCriteria.ESBGUser, ESaleBookGrpCriteria.ESBGUser}, {ESaleBookGrpCriteria.ESBGCashDeskModel, ESaleBookGrpCriteria.ESBGCashDeskModel},
        {ESaleBookGrpCriteria.ESBGCashDesk, ESaleBookGrpCriteria.ESBGCashDesk}, {ESaleBookGrpCriteria.ESBGDate, ESaleBookGrpCriteria.ESBGDate},
        {ESaleBookGrpCriteria.ESBGShift, ESaleBookGrpCriteria.ESBGShift}, {EAnomaliesBookGrpCriteria.EABGAnomaly, ESaleBookGrpCriteria.ESBGAnomaly}}

    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            Return EReportType.ERTAnomaliesBook
        End Get
    End Property

    ''' <summary>
    ''' Make first finds every anomaly in all the operations of the period, then applies the
    ''' criteria to the anomalies. As a result, a gap or an unbalanced shift is found even when its
    ''' neighbouring operations would be filtered out.
    ''' </summary>
    Public Function Make(ByVal Company As GBString, ByVal Users As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, ByVal TNs As GCollectionGCriteria,
                         ByVal Errs As GCollectionGCriteria, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal CalendarCode As GBString, ByVal Grp1 As ESaleBookGrpCriteria,
                         ByVal Grp2 As ESaleBookGrpCriteria, ByVal Grp3 As ESaleBookGrpCriteria, ByVal StatusBar As GUI.GStatusBar) As Boolean
        If Not Load("SaleOperation", Company.Value, StartDate, EndDate, StatusBar, GReportSaleBook.SaleWhere) Then Return False
        ' The payments are read only after Load has filled mRows. A read failure (Nothing) ends
        ' Make with False, and Table stays unbuilt.
        Dim Payments As DataTable = GR.Operations("PaymentOperation", Company.Value, StartDate.Value, EndDate.Value)
        If Payments Is Nothing Then Return False
        ' Gaps and overlaps are looked for within each cash desk separately, across all its
        ' shifts.
        Dim Found As DataTable = TicketNumberAnomalies(Function(R) Text(R("CashDeskCode")))
        ' A cancel matches its sale only within the same shift, through the key shift|ref. For
        ' example, a cancel in shift S2 of sale R5 looks up "S2|R5", so a sale made in S1 does not
        ' count.
        Dim Sales As New HashSet(Of String)(mRows.Rows.Cast(Of DataRow)().Where(Function(R) Text(R("OperationKind")) = "1").Select(Function(R) Text(R("CashState_InternalRef")) & "|" & Text(R("InternalRef"))))
        For Each Row As DataRow In mRows.Rows
            If Text(Row("OperationKind")) = "0" AndAlso Not Sales.Contains(Text(Row("CashState_InternalRef")) & "|" & Text(Row("MSaleOperation_InternalRef"))) Then
                Add(Found, Row, EAnomaly.EANCancelWithoutSale, Math.Abs(CDbl(Row("Amount"))))
            ElseIf Text(Row("OperationKind")) = "1" AndAlso CDbl(Row("TicketPrice")) > 0 AndAlso CDbl(Row("Amount")) <> 0 AndAlso CDbl(Row("DiscountRate")) = 0 AndAlso
                   Math.Abs(CDbl(Row("Amount")) - CDbl(Row("TicketPrice")) * CDbl(Row("TicketQuantity"))) > 0.005 Then
                ' Only priced sales with a non-zero amount and no discount are checked, with a
                ' tolerance of 0.005. Missing keeps its sign: price 10, quantity 3 and amount 25
                ' give -5.
                Add(Found, Row, EAnomaly.EANAmountNotPrice, CDbl(Row("Amount")) - CDbl(Row("TicketPrice")) * CDbl(Row("TicketQuantity")))
            End If
        Next
        For Each Shift In mRows.Rows.Cast(Of DataRow)().GroupBy(Function(R) Text(R("CashState_InternalRef")))
            ' Quotes in the shift key are doubled so the filter expression stays valid.
            Dim Paid As Double = Payments.Select("CashState_InternalRef='" & Shift.Key.Replace("'", "''") & "'").Sum(Function(P) CDbl(P("SAmount")))
            Dim Sold As Double = Shift.Sum(Function(R) CDbl(R("SAmount")))
            ' The anomaly is recorded on the shift's first operation. Sold 120 and paid 100 give
            ' Missing 20.
            If Math.Abs(Paid - Sold) > 0.005 Then Add(Found, Shift.First(), EAnomaly.EANShiftNotBalanced, Math.Round(Sold - Paid, 2))
        Next
        ' From here on, mRows holds the anomaly copies, so the criteria filters and Build work on
        ' anomalies rather than operations.
        mRows = Found
        ' A constant expression column makes each anomaly count 1 in the group totals, and Build
        ' leaves existing measures alone.
        mRows.Columns.Add("Count", GetType(Double), "1")
        KeepAll(Users:=Users, PVs:=PVs, CDs:=CDs)
        Keep(TNs, "NumFirstTicket")
        ' Anomaly starts with the anomaly's code and a space, so a criterion value is compared
        ' with that code alone.
        KeepWhere(Errs, Function(Row, C) C.Values().Contains(Text(Row("Anomaly")).Split(" "c)(0)))
        ' Grouping codes missing from Groupings become 0 and group nothing. With DetailGroup
        ' False, only the deepest level gets total rows.
        Return Build(ToLevels(Groupings, Grp1, Grp2, Grp3), True, False, {"Day", "Shift", "TicketCode", "NumFirstTicket", "Anomaly"}, {"Count", "Missing"})
    End Function

    Private Sub Add(ByVal Found As DataTable, ByVal Row As DataRow, ByVal Kind As EAnomaly, ByVal Missing As Double)
        ' Found has mRows' columns first, so the copied values fill those, and Anomaly and Missing
        ' are set just after.
        Dim Line As DataRow = Found.Rows.Add(Row.ItemArray)
        Line("Anomaly") = CInt(Kind) & " " & GR.Text(GGReport.EMessageDomain.EAnomaly, Kind, Kind.ToString())
        Line("Missing") = Missing
    End Sub

    Public Function Header(ByVal Company As GData.GCompany, ByVal SCompanys As String, ByVal Users As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria,
                           ByVal TNs As GCollectionGCriteria, ByVal Errs As GCollectionGCriteria, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal CalendarCode As GBString) As Boolean
        ' HeaderStart clears the header lines, so it must come before the criteria lines. An empty
        ' collection adds no line.
        HeaderStart(Company, SCompanys, StartDate, EndDate, CalendarCode)
        HeaderCriteria(EReportCriteria.ERCUser, Users) : HeaderCriteria(EReportCriteria.ERCCashDeskModel, PVs) : HeaderCriteria(EReportCriteria.ERCCashDesk, CDs)
        HeaderCriteria(EReportCriteria.ERCTicketNumber, TNs) : HeaderCriteria(EReportCriteria.ECRAnomalieCode, Errs)
        Return True
    End Function

    Public Function Edit(ByVal Destination As Integer, ByVal Grp1 As ESaleBookGrpCriteria, ByVal Grp2 As ESaleBookGrpCriteria, ByVal Grp3 As ESaleBookGrpCriteria, ByVal Title As GBString, ByVal CalendarCode As GBString) As Boolean
        ' Show fails through GR.Fail when Make has not built Table.
        Return Show(Title)
    End Function
End Class
