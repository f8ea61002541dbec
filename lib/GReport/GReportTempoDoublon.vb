''' <summary>
''' The tempo duplicates check: the customer cards used in more than one sale on the same day of
''' the period, per card and day, with the sales themselves when asked.
''' </summary>
Public Class GReportTempoDoublon
    Inherits GReportBook

    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            Return EReportType.ERTTempoDoublon
        End Get
    End Property

    ''' <summary>
    ''' Tags each card sale with a card number, keeps the sales on a card used more than once in a
    ''' day, then groups them.
    ''' </summary>
    Public Function Make(ByVal Company As GBString, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal Detail As Boolean) As Boolean
        ' Only card operations other than cancels are read.
        If Not Load("SaleOperation", Company.Value, StartDate, EndDate, Nothing, " AND COALESCE(O.ClientCode, '') <> '' AND O.OperationType <> ?", {CInt(GsaleNS.EOperationType.EOPSaleCancel)}) Then Return False
        mRows.Columns.Add("CardNumber", GetType(String))
        For Each Row As DataRow In mRows.Rows
            ' The card number joins the company code and the client code, so the same client code
            ' under two companies counts as two cards.
            Row("CardNumber") = Text(Row("ClientCompanyCode")) & " " & Text(Row("ClientCode"))
        Next
        ' Groups rows by card and day and keeps each group of two or more whole. A card used twice
        ' in a day keeps both sales; a card used once keeps none.
        Dim Twice = mRows.Rows.Cast(Of DataRow)().GroupBy(Function(R) Text(R("CardNumber")) & "|" & CDate(R("Day")).Ticks).Where(Function(G) G.Count() > 1).SelectMany(Function(G) G).ToList()
        ' A row belongs to one table, so ImportRow copies the rows into the clone.
        Dim Kept As DataTable = mRows.Clone()
        For Each Row As DataRow In Twice
            Kept.ImportRow(Row)
        Next
        mRows = Kept
        Return Build({ESaleBookGrpCriteria.ESBGCardNumber, ESaleBookGrpCriteria.ESBGDate}, Detail, False, {"OperationDate", "Shift", "TicketCode", "TicketLabel"}, {"Quantity", "SAmount"})
    End Function

    Public Function Header(ByVal Company As GData.GCompany, ByVal SCompanys As String, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal Detail As Boolean) As Boolean
        HeaderStart(Company, SCompanys, StartDate, EndDate)
        Return True
    End Function

    Public Function Edit(ByVal Destination As Integer, ByVal Detail As Boolean) As Boolean
        Return Show(Nothing)
    End Function
End Class
