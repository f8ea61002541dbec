''' <summary>
''' The books of the "Etats" menu, each made through its Make on the accounting data of
''' AccountingData, as their windows call it: the period of the two days (the end at 23:59:59),
''' the company, grouping levels and a criterion.
''' </summary>
Public Class BookTests
    ''' <summary>
    ''' Both books' periods cover the two days of AccountingData.
    ''' </summary>
    Private Shared ReadOnly StartDate As New GBDate(AccountingData.Day1)
    ''' <summary>
    ''' Day2 plus one day minus one second gives 06/01/2024 23:59:59, so every operation of the
    ''' second day is included.
    ''' </summary>
    Private Shared ReadOnly EndDate As New GBDate(AccountingData.Day2.AddDays(1).AddSeconds(-1))

    Public Sub New()
        ' Ensure writes the shared accounting rows only once per run, under a lock, however many
        ' test classes call it.
        AccountingData.Ensure()
    End Sub

    <Fact>
    Public Sub SaleBookGroupsTheSalesAndCancelsOfThePeriodThatPassTheCriteria()
        Dim Book As New GReportSaleBook
        ' Criteria("CH", False) leaves the CH ticket out. The grouping levels are user, then date,
        ' then none.
        Assert.True(Book.Make(AccountingData.Company, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, AccountingData.Criteria("CH", False), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                              Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, StartDate, EndDate, Nothing,
                              ESaleBookGrpCriteria.ESBGUser, ESaleBookGrpCriteria.ESBGDate, ESaleBookGrpCriteria.ESBGNone, False, True, Nothing), GBGlobal.GB.Error.ToString())
        ' Everything but the CH sale and the start cash: 60 - 30 + 0 + 30 + 90 - 5.
        Assert.Equal(145.0, AccountingData.Total(Book.Table, "SAmount"))
        ' Counted like the amounts, 2 - 1 + 1 + 1 + 3 - 1 = 5, with the cancel and the deposit
        ' refund taken off.
        Assert.Equal(5.0, AccountingData.Total(Book.Table, "Quantity"))
        Dim Users As DataRow() = AccountingData.Rows(Book.Table, "G1")
        ' U1 totals 60 - 30 + 0 + 30 = 60, and U2 totals 90 - 5 = 85.
        Assert.Equal({"U1", "U2"}, Users.Select(Function(R) CStr(R("Group1"))).ToArray())
        Assert.Equal({60.0, 85.0}, Users.Select(Function(R) CDbl(R("SAmount"))).ToArray())
        ' The first second-level group is U1's date, written day/month/year.
        Assert.Equal("05/01/2024", CStr(AccountingData.Rows(Book.Table, "G2")(0)("Group2")))
        ' With these arguments the table holds group and total rows only, with no rows of type D.
        Assert.Empty(AccountingData.Rows(Book.Table, "D"))
    End Sub

    <Fact>
    Public Sub VATBookSplitsTheAmountsIntoNetAndTax()
        Dim Book As New GReportVATBook
        ' Criteria("20") matches the 20 rate that Sale writes on every operation, and the first
        ' criterion keeps stat group S1.
        Assert.True(Book.Make(AccountingData.Company, AccountingData.Criteria("S1"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                              Nothing, Nothing, Nothing, AccountingData.Criteria("20"), Nothing, StartDate, EndDate, Nothing, ESaleBookGrpCriteria.ESBGVATRate, 0, 0, True, False, Nothing), GBGlobal.GB.Error.ToString())
        ' The AD operations (stat group S1): 150 with tax, of which 25 tax.
        Assert.Equal(150.0, AccountingData.Total(Book.Table, "SAmount"))
        ' Sale stores the tax as the amount minus the amount divided by 1.2, rounded. This gives
        ' 10 - 5 + 0 + 5 + 15 = 25.
        Assert.Equal(25.0, AccountingData.Total(Book.Table, "TaxAmount"))
        ' Net is the amount less the tax: 150 - 25.
        Assert.Equal(125.0, AccountingData.Total(Book.Table, "NetAmount"))
        ' One D row per AD operation: sale, cancel, free and contract on the first day, and the
        ' sale on the second.
        Assert.Equal(5, AccountingData.Rows(Book.Table, "D").Length)
    End Sub

    <Fact>
    Public Sub TermBookKeepsTheSalesOnACustomersAccount()
        Dim Company As New GData.GCompany
        Company.Code.Value = AccountingData.Company.Value
        Dim Book As New GReportTermBook
        Assert.True(Book.Make(Company, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, AccountingData.Criteria("2"), Nothing,
                              StartDate, EndDate, True, Nothing, Nothing), GBGlobal.GB.Error.ToString())
        ' Only the contract sale of CC1 (30) is kept.
        Assert.Equal(30.0, AccountingData.Total(Book.Table, "SAmount"))
        ' The group label starts with the customer's code followed by its name.
        Assert.StartsWith("CC1 Hotel", CStr(AccountingData.Rows(Book.Table, "G1")(0)("Group1")))
    End Sub

    <Fact>
    Public Sub CancelBookShowsTheCancelsOnly()
        Dim Book As New GReportCancelBook
        ' Criteria("U1") keeps the first shift's user, whose single cancel of one AD is shown as a
        ' negative amount.
        Assert.True(Book.Make(AccountingData.Company, Nothing, Nothing, AccountingData.Criteria("U1"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                              Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, StartDate, EndDate, Nothing, ESaleBookGrpCriteria.ESBGTicket, ESaleBookGrpCriteria.ESBGDate, 0, True, False, Nothing), GBGlobal.GB.Error.ToString())
        ' The cancel's stored amount of 30 comes out negative.
        Assert.Equal(-30.0, AccountingData.Total(Book.Table, "SAmount"))
        Assert.Equal(1, AccountingData.Rows(Book.Table, "D").Length)
    End Sub

    <Fact>
    Public Sub FreeBookShowsTheGivenTicketsWithTheirReasonAndValue()
        Dim Company As New GData.GCompany
        Company.Code.Value = AccountingData.Company.Value
        ' This sets which more-info goes into Info1; the test expects Info1 to show the free
        ' sale's ADULT value "yes".
        Company.FreeBookInfo1_Code.Value = "ADULT"
        Dim Book As New GReportFreeBook
        ' Criteria("FR") matches the FREASON more-info stored on the free sale.
        Assert.True(Book.Make(Company, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, AccountingData.Criteria("FR"), Nothing, Nothing,
                              StartDate, EndDate, Nothing, ESaleBookGrpCriteria.ESBGFree, 0, 0, True, False, Nothing), GBGlobal.GB.Error.ToString())
        ' The free sale's amount is 0, yet its value is the ticket price of 30.
        Assert.Equal(30.0, AccountingData.Total(Book.Table, "Value"))
        Dim Line As DataRow = AccountingData.Rows(Book.Table, "D").Single()
        Assert.Equal("yes", CStr(Line("Info1")))
        Assert.Equal("FR", CStr(AccountingData.Rows(Book.Table, "G1")(0)("Group1")))
    End Sub

    <Fact>
    Public Sub PaymentListGroupsThePaymentsByType()
        Dim Book As New GReportListPayment
        Assert.True(Book.Make(AccountingData.Company, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, StartDate, EndDate, Nothing,
                              ESaleBookGrpCriteria.ESBGPaymentType, 0, 0, False, False, Nothing), GBGlobal.GB.Error.ToString())
        ' The groups come in code order, CARD before CASH. The total is 80 + 85 + 40 = 205.
        Assert.Equal({"CARD", "CASH"}, AccountingData.Rows(Book.Table, "G1").Select(Function(R) CStr(R("Group1"))).ToArray())
        Assert.Equal(205.0, AccountingData.Total(Book.Table, "SAmount"))
    End Sub

    <Fact>
    Public Sub TermPaymentKeepsThePaymentsOnACustomersAccount()
        Dim Book As New GReportTermPayment
        Assert.True(Book.Make(AccountingData.Company, Nothing, Nothing, Nothing, Nothing, Nothing, StartDate, EndDate, Nothing, EListPayGrpCriteria.ELPGContractCustomer, True, False, Nothing), GBGlobal.GB.Error.ToString())
        ' Only the card payment names a contract customer (CC1), so the book totals 85.
        Assert.Equal(85.0, AccountingData.Total(Book.Table, "SAmount"))
    End Sub
End Class
