''' <summary>
''' The books of the "Stat", "Control" and "Monetique" menus and the single-shot reports, each made
''' through its Make on the accounting data of AccountingData as its window calls it.
''' </summary>
Public Class ReportTests
    ''' <summary>
    ''' StartDate starts at Day1 as given. EndDate is one second before the day after Day2, so
    ''' anything on Day2 up to that last second falls inside the period.
    ''' </summary>
    Private Shared ReadOnly StartDate As New GBDate(AccountingData.Day1)
    Private Shared ReadOnly EndDate As New GBDate(AccountingData.Day2.AddDays(1).AddSeconds(-1))

    ''' <summary>
    ''' xUnit builds a new instance for each test, so Ensure runs before every test here.
    ''' </summary>
    Public Sub New()
        AccountingData.Ensure()
    End Sub

    <Fact>
    Public Sub MoreInfoBookGroupsBySaleMoreInfoThenByCriterionCodes()
        Dim Book As New GReportMoreInfoBook
        ' Make's arguments are positional. The error text of GBGlobal.GB is the assert message, so
        ' a Make that returns False shows why.
        Assert.True(Book.Make(AccountingData.Company, AccountingData.Criteria("FR", True, "FREASON"), 1, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                              Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, StartDate, EndDate, EReportCriteria.ERCUser, 0, 0, False, True, True, Nothing, Nothing), GBGlobal.GB.Error.ToString())
        ' Single fails unless exactly one G2 row comes out. That row carries the pair of groups,
        ' the criterion code first and the user second.
        Dim Line As DataRow = AccountingData.Rows(Book.Table, "G2").Single()
        Assert.Equal("FR", CStr(Line("Group1")))
        Assert.Equal("U1", CStr(Line("Group2")))
        Assert.Equal(1.0, CDbl(Line("RefUnits")))
    End Sub

    <Fact>
    Public Sub MIPaymentBookGroupsThePaymentsByTheirMoreInfo()
        Dim Book As New GReportMIPaymentBook
        Assert.True(Book.Make(AccountingData.Company, AccountingData.Criteria("R1", True, "RES"), 1, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                              StartDate, EndDate, 0, 0, False, Nothing, Nothing), GBGlobal.GB.Error.ToString())
        Assert.Equal(New Dictionary(Of String, Double) From {{"R1", 85}}, AccountingData.Groups(Book.Table, "G1", "Group1", "SAmount"))
    End Sub

    <Fact>
    Public Sub RefUnitBookCountsTheReferenceUnitsOfTheChosenKind()
        Dim Book As New GReportRefUnitBook
        ' Grouping by ESBGUnit keys each G1 row on the unit's code and label joined by a space.
        ' For D6 the sum 18 is 3 sales × 6 days.
        Assert.True(Book.Make(AccountingData.Company, 2, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                              Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, StartDate, EndDate, Nothing, ESaleBookGrpCriteria.ESBGUnit, 0, 0, False, False, Nothing), GBGlobal.GB.Error.ToString())
        ' D1: 2 - 1 + 1 + 1 + 3 days; D6: three sales of a six-day unit.
        Assert.Equal(New Dictionary(Of String, Double) From {{"D1 Day", 6}, {"D6 Six days", 18}}, AccountingData.Groups(Book.Table, "G1", "Group1", "RefUnits"))
    End Sub

    <Fact>
    Public Sub SkiBookCountsSkierDaysHalfForTheMorningUnit()
        Dim Book As New GReportSkiBook
        ' Grouping by customer type gives one row per type, including an empty key whose total is
        ' -1. CHI's 1.5 is not a whole number of days.
        Assert.True(Book.Make(AccountingData.Company, 0, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, StartDate, EndDate,
                              ESkiBookGrpCriteria.ESKGCustomerType, 0, False, "D6 Six days", "", "", Nothing), GBGlobal.GB.Error.ToString())
        Assert.Equal(New Dictionary(Of String, Double) From {{"", -1}, {"ADU", 6}, {"CHI", 1.5}}, AccountingData.Groups(Book.Table, "G1", "Group1", "Units"))
    End Sub

    <Fact>
    Public Sub CrowdsBookCountsTheTicketsOfEachSample()
        Dim Book As New GReportCrowdsBook
        ' The last three arguments give the sample size as text ("2"), its unit as the enum turned
        ' into text by CStr, and the origin. Steps of two hours from 00:00 give the keys 10:00 and
        ' 14:00.
        Assert.True(Book.Make(AccountingData.Company, Nothing, Nothing, Nothing, StartDate, EndDate, Nothing, ESaleBookGrpCriteria.ESBGDate, 0, 0, False, False, Nothing, "2",
                              CStr(ECalendarUnite.ECATHours), "05/01/2024 00:00"), GBGlobal.GB.Error.ToString())
        Dim Samples As Dictionary(Of String, Double) = AccountingData.Groups(Book.Table, "G2", "Group2", "Quantity")
        ' 10:00 (2 AD) and 11:00 (1 CH) fall in the 10:00 sample of two hours; 14:00 holds one AD.
        Assert.Equal(3.0, Samples("05/01/2024 10:00"))
        Assert.Equal(1.0, Samples("05/01/2024 14:00"))
        ' The second day is sampled from the same origin, so its tickets land under that day's
        ' 10:00 key as well.
        Assert.Equal(3.0, Samples("06/01/2024 10:00"))
    End Sub

    <Fact>
    Public Sub StartBookShowsTheStartCashOfEachShift()
        Dim Book As New GReportStartBook
        Assert.True(Book.Make(AccountingData.Company, Nothing, Nothing, Nothing, StartDate, EndDate, True, Nothing), GBGlobal.GB.Error.ToString())
        ' Only the shift of desk D2 comes out, keyed on the same shift code form that
        ' MakeItemListAccount lists in RuleTests.
        Assert.Equal(New Dictionary(Of String, Double) From {{"D2-M1-U2-1", 100}}, AccountingData.Groups(Book.Table, "G1", "Group1", "SAmount"))
    End Sub

    <Fact>
    Public Sub RecycledKeycardBookListsTheDepositsGivenBackWithTheirSerial()
        Dim Book As New GReportRecycledKeycard
        ' The fourth and sixth arguments are a serial and a date criterion. The one matching
        ' detail row is KC1, and the given-back deposit makes the total negative, at -5.
        Assert.True(Book.Make(AccountingData.Company, Nothing, Nothing, Nothing, AccountingData.Criteria("KC1"), AccountingData.Criteria("06/01/2024"), Nothing, StartDate, EndDate, 0, 0, 0, Nothing), GBGlobal.GB.Error.ToString())
        Assert.Equal("KC1", CStr(AccountingData.Rows(Book.Table, "D").Single()("SerialNumber")))
        Assert.Equal(-5.0, AccountingData.Total(Book.Table, "SAmount"))
    End Sub

    <Fact>
    Public Sub AnomaliesBookFindsTheSkippedNumberAndTheCancelWithoutSale()
        Dim Book As New GReportAnomaliesBook
        Assert.True(Book.Make(AccountingData.Company, Nothing, Nothing, Nothing, Nothing, Nothing, StartDate, EndDate, Nothing, EAnomaliesBookGrpCriteria.EABGAnomaly, 0, 0, Nothing), GBGlobal.GB.Error.ToString())
        ' Each Group1 label is cut at its first space, so only the leading anomaly numbers are
        ' compared, in the order the rows come back.
        Assert.Equal({"1", "3"}, AccountingData.Rows(Book.Table, "G1").Select(Function(R) CStr(R("Group1")).Split(" "c)(0)).ToArray())
        Dim Gap As New GReportAnomaliesBook
        ' This second book is made on the same data with criteria in the fourth and fifth places
        ' instead of a grouping. Exactly one number is missing across its whole table.
        Assert.True(Gap.Make(AccountingData.Company, Nothing, Nothing, Nothing, AccountingData.Criteria("103"), AccountingData.Criteria("1"), StartDate, EndDate, Nothing, 0, 0, 0, Nothing))
        Assert.Equal(1.0, AccountingData.Total(Gap.Table, "Missing"))
    End Sub

    <Fact>
    Public Sub TempoBookGroupsTheCardSalesByCard()
        Dim Book As New GReportTempoBook
        Assert.True(Book.Make(AccountingData.Company, Nothing, Nothing, Nothing, Nothing, Nothing, StartDate, EndDate, ESaleBookGrpCriteria.ESBGCardNumber, 0, 0, False), GBGlobal.GB.Error.ToString())
        Assert.Equal(New Dictionary(Of String, Double) From {{"CARDCO C7", 120}, {"CARDCO C8", 40}}, AccountingData.Groups(Book.Table, "G1", "Group1", "SAmount"))
    End Sub

    <Fact>
    Public Sub TempoDuplicatesFindTheCardUsedTwiceADay()
        Dim Book As New GReportTempoDoublon
        Assert.True(Book.Make(AccountingData.Company, StartDate, EndDate, True), GBGlobal.GB.Error.ToString())
        Assert.Equal("CARDCO C8", CStr(AccountingData.Rows(Book.Table, "G2").Single()("Group1")))
        ' The one G2 group for card C8 holds two detail rows, one for each of the card's sales on
        ' the same day.
        Assert.Equal(2, AccountingData.Rows(Book.Table, "D").Length)
    End Sub

    <Fact>
    Public Sub TicketNumberCheckFindsTheSkippedNumberAtItsCashDesk()
        Dim Book As New GReportCheckTicketNumber
        Assert.True(Book.Make(AccountingData.Company, Nothing, Nothing, Nothing, StartDate, EndDate, ECheckTicketNumberGrpCriteria.ECTNCashDesk, Nothing), GBGlobal.GB.Error.ToString())
        Assert.Equal(New Dictionary(Of String, Double) From {{"D1", 1}}, AccountingData.Groups(Book.Table, "G1", "Group1", "Missing"))
    End Sub

    <Fact>
    Public Sub DTAOrderCheckShowsTheSalesOfEachOrder()
        Dim Book As New GReportDTAOrder
        Assert.True(Book.Make(AccountingData.Company, StartDate, EndDate), GBGlobal.GB.Error.ToString())
        Assert.Equal(New Dictionary(Of String, Double) From {{"O1", 90}}, AccountingData.Groups(Book.Table, "G1", "Group1", "SAmount"))
    End Sub

    <Fact>
    Public Sub SaleCancelPutsEachCancelBesideItsSale()
        Dim Book As New GReportSaleCancel
        Assert.True(Book.Make(AccountingData.Company, Nothing, Nothing, Nothing, StartDate, EndDate, True, Nothing), GBGlobal.GB.Error.ToString())
        ' Lines(0) and Lines(1) depend on the order in which Rows returns the detail rows. The
        ' first pairs a 60 sale with a 30 cancel, and the second is flagged as anomaly 3.
        Dim Lines As DataRow() = AccountingData.Rows(Book.Table, "D")
        Assert.Equal(60.0, CDbl(Lines(0)("Value")))
        Assert.Equal(30.0, CDbl(Lines(0)("Missing")))
        Assert.StartsWith("3 ", CStr(Lines(1)("Anomaly")))
        ' With the cancels in, the amounts of the whole table sum to -35.
        Assert.Equal(-35.0, AccountingData.Total(Book.Table, "SAmount"))
    End Sub
End Class
