''' <summary>
''' The ski book (attendance): the skier-days the sales of the period give (quantity x usage; a
''' morning or afternoon unit counts half a day), grouped by up to two levels, with the morning
''' and afternoon units apart when asked.
''' </summary>
Public Class GReportSkiBook
    Inherits GReportBook

    ''' <summary>
    ''' Overrides the base report's kind with the ski-book value of EReportType.
    ''' </summary>
    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            Return EReportType.ERTSkiBook
        End Get
    End Property

    ''' <summary>
    ''' Loads and filters the period's sales, gives each row a Units figure of skier-days, then
    ''' groups them without detail lines.
    ''' </summary>
    Public Function Make(ByVal Company As GBString, ByVal Model As Short, ByVal Users As GCollectionGCriteria, ByVal Tickets As GCollectionGCriteria, ByVal Units As GCollectionGCriteria,
                         ByVal ProductTypes As GCollectionGCriteria, ByVal CustomerTypes As GCollectionGCriteria, ByVal Validities As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria,
                         ByVal PVs As GCollectionGCriteria, ByVal PGs As GCollectionGCriteria, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal Grp1 As ESkiBookGrpCriteria, ByVal Grp2 As ESkiBookGrpCriteria,
                         ByVal AMPM As Boolean, ByVal AMUnit As String, ByVal PMUnit As String, ByVal SeasonUnit As String, ByVal StatusBar As GUI.GStatusBar) As Boolean
        If Not Load("SaleOperation", Company.Value, StartDate, EndDate, StatusBar, GReportSaleBook.SaleWhere) Then Return False
        KeepAll(Users:=Users, Tickets:=Tickets, Units:=Units, ProductTypes:=ProductTypes, CustomerTypes:=CustomerTypes, Validities:=Validities, CDs:=CDs, PVs:=PVs, PGs:=PGs)
        ' These are the codes of the morning and afternoon units, taken from their shown "code
        ' label" text.
        Dim HalfDay As String() = {Code(AMUnit), Code(PMUnit)}
        mRows.Columns.Add("Units", GetType(Double))
        For Each Row As DataRow In mRows.Rows
            Dim Unit As String = Text(Row("Unit"))
            ' The season unit counts one day whatever its usage. Any other unit counts its
            ' TicketUsage raised to at least 1, so a usage of 0 still counts as a day.
            Dim Days As Double = If(Unit <> String.Empty AndAlso Unit = Code(SeasonUnit), 1, Math.Max(1, CDbl(Row("TicketUsage"))))
            ' Halves the days for a morning or afternoon unit. The non-empty check keeps a row
            ' with no unit from matching an empty code.
            If Unit <> String.Empty AndAlso HalfDay.Contains(Unit) Then Days /= 2
            ' For example, 4 tickets of a 1-day morning unit give 4 x 0.5 = 2, and 3 tickets of
            ' usage 6 give 18.
            Row("Units") = CDbl(Row("Quantity")) * Days
        Next
        ' The enum levels go in as integers. AMPM appends the sale-book unit level last, so
        ' morning and afternoon units stand apart.
        Dim Grp As New List(Of Integer) From {Grp1, Grp2}
        If AMPM Then Grp.Add(ESaleBookGrpCriteria.ESBGUnit)
        Return Build(Grp.ToArray(), False, False, {}, {"Quantity", "Units"})
    End Function

    ''' <summary>The code of a unit shown as "code label" in its list.</summary>
    Private Shared Function Code(ByVal Shown As String) As String
        ' A null becomes empty and leading spaces are trimmed, so " AM Morning" gives "AM" and a
        ' code on its own gives itself.
        Return If(Shown, String.Empty).Trim().Split(" "c)(0)
    End Function

    Public Function Header(ByVal Company As GData.GCompany, ByVal SCompany As String, ByVal Users As GCollectionGCriteria, ByVal Tickets As GCollectionGCriteria, ByVal Units As GCollectionGCriteria,
                           ByVal ProductTypes As GCollectionGCriteria, ByVal CustomerTypes As GCollectionGCriteria, ByVal Validities As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria,
                           ByVal PVs As GCollectionGCriteria, ByVal PGs As GCollectionGCriteria, ByVal SRefUnit As String, ByVal StartDate As GBDate, ByVal EndDate As GBDate) As Boolean
        HeaderStart(Company, SCompany, StartDate, EndDate)
        ' The reference unit line is added only when one is given, and it comes before the
        ' criteria lines.
        If Not String.IsNullOrEmpty(SRefUnit) Then mHeader.Add(Caption("Units") & " : " & SRefUnit)
        HeaderCriteria(EReportCriteria.ERCUser, Users) : HeaderCriteria(EReportCriteria.ERCTicket, Tickets) : HeaderCriteria(EReportCriteria.ERCUnit, Units)
        HeaderCriteria(EReportCriteria.ERCProductType, ProductTypes) : HeaderCriteria(EReportCriteria.ERCCustomerType, CustomerTypes) : HeaderCriteria(EReportCriteria.ERCValidity, Validities)
        HeaderCriteria(EReportCriteria.ERCCashDesk, CDs) : HeaderCriteria(EReportCriteria.ERCCashDeskModel, PVs) : HeaderCriteria(EReportCriteria.ERCPriceGroup, PGs)
        Return True
    End Function

    Public Function Edit(ByVal Destination As Integer, ByVal Grp1 As ESkiBookGrpCriteria, ByVal Grp2 As ESkiBookGrpCriteria, ByVal AMPM As Boolean, ByVal Title As GBString) As Boolean
        Return Show(Title)
    End Function
End Class
