''' <summary>
''' The sale/cancel reconciliation: each cancel of the period beside the sale of its shift that it
''' cancels (its date and amount, and what is left of it), per day; a cancel whose sale is not in
''' its shift stands as such.
''' </summary>
Public Class GReportSaleCancel
    Inherits GReportBook

    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            Return EReportType.ERTSaleCancel
        End Get
    End Property

    ''' <summary>
    ''' Indexes the period's sales, copies each cancel into a new table beside its matched sale,
    ''' then applies the criteria and groups by day.
    ''' </summary>
    Public Function Make(ByVal Company As GBString, ByVal Users As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, ByVal StartDate As GBDate,
                         ByVal EndDate As GBDate, ByVal Detail As Boolean, ByVal StatusBar As GUI.GStatusBar) As Boolean
        If Not Load("SaleOperation", Company.Value, StartDate, EndDate, StatusBar, GReportSaleBook.SaleWhere) Then Return False
        ' The key is the shift reference, a bar, then the sale's reference: shift "S7" and sale
        ' "120" give "S7|120". A duplicate key keeps the last row read.
        Dim Sales As New Dictionary(Of String, DataRow)
        For Each Row As DataRow In mRows.Rows
            If Text(Row("OperationKind")) = "1" Then Sales(Text(Row("CashState_InternalRef")) & "|" & Text(Row("InternalRef"))) = Row
        Next
        ' Clone copies the columns but no rows. The added columns come last, so the shorter
        ' ItemArray leaves them null until they are set below.
        Dim Cancels As DataTable = mRows.Clone()
        Cancels.Columns.Add("Anomaly", GetType(String))
        Cancels.Columns.Add("SaleDate", GetType(Date))
        Cancels.Columns.Add("Value", GetType(Double))
        Cancels.Columns.Add("Missing", GetType(Double))
        For Each Row As DataRow In mRows.Rows
            If Text(Row("OperationKind")) <> "0" Then Continue For
            Dim Line As DataRow = Cancels.Rows.Add(Row.ItemArray)
            Dim Sale As DataRow = Nothing
            ' The lookup uses the cancel's own shift, so a sale with the same reference in another
            ' shift never matches.
            If Sales.TryGetValue(Text(Row("CashState_InternalRef")) & "|" & Text(Row("MSaleOperation_InternalRef")), Sale) Then
                Line("SaleDate") = Sale("OperationDate")
                Line("Value") = CDbl(Sale("SAmount"))
                ' The result is rounded to cents. With the cancel carried negative, a 50.00 sale
                ' and a -30.00 cancel leave 20.00, and a full cancel leaves 0.
                Line("Missing") = Math.Round(CDbl(Sale("SAmount")) + CDbl(Row("SAmount")), 2)
            Else
                Line("Anomaly") = CInt(EAnomaly.EANCancelWithoutSale) & " " & GR.Text(GGReport.EMessageDomain.EAnomaly, EAnomaly.EANCancelWithoutSale, EAnomaly.EANCancelWithoutSale.ToString())
                Line("Value") = 0
                ' When no sale is found, the cancel's whole amount counts as left, so the day's
                ' totals still carry it.
                Line("Missing") = CDbl(Row("SAmount"))
            End If
        Next
        ' The criteria are applied after matching, so a cancel still finds a sale whose user or
        ' desk is filtered out.
        mRows = Cancels
        KeepAll(Users:=Users, PVs:=PVs, CDs:=CDs)
        Return Build({ESaleBookGrpCriteria.ESBGDate}, Detail, False, {"Shift", "TicketCode", "TicketLabel", "OperationDate", "SaleDate", "Anomaly"}, {"Quantity", "Value", "SAmount", "Missing"})
    End Function

    Public Function Header(ByVal Company As GData.GCompany, ByVal SCompany As String, ByVal Users As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria,
                           ByVal StartDate As GBDate, ByVal EndDate As GBDate) As Boolean
        HeaderStart(Company, SCompany, StartDate, EndDate)
        HeaderCriteria(EReportCriteria.ERCUser, Users) : HeaderCriteria(EReportCriteria.ERCCashDeskModel, PVs) : HeaderCriteria(EReportCriteria.ERCCashDesk, CDs)
        Return True
    End Function

    Public Function Edit(ByVal Destination As Integer, ByVal Title As GBString) As Boolean
        Return Show(Title)
    End Function
End Class
