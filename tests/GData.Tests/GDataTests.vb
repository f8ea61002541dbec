''' <summary>
''' GData against the main database (DSN GData), which the other programs' tests share: each test
''' starts with its company's rows removed and made again (the company, its currency and its
''' cashiers), and with a configuration row (another program's, when one is there).
''' </summary>
Public Class GDataTests
    ''' <summary>
    ''' Every row the constructor removes and recreates carries this company code, so other
    ''' companies' rows in the shared database are left alone.
    ''' </summary>
    Private Const COMPANY As String = "RES"
    ''' <summary>
    ''' Built once per test instance; its Init is called only at the end of the constructor, after
    ''' the rows below are in place.
    ''' </summary>
    Private ReadOnly GD As GData.GGData = New GData.GDGlobal().GD

    ''' <summary>
    ''' The values fill the '?' placeholders in order, and a failed statement fails the test with
    ''' the text of GB.Error.
    ''' </summary>
    Private Shared Sub Run(ByVal db As GMDB, ByVal sql As String, ParamArray values() As Object)
        Assert.True(db.ExecuteQuery(sql, values), GBGlobal.GB.Error.ToString())
    End Sub

    Public Sub New()
        Dim db As New GMDB
        Assert.True(db.Init("GData"), GBGlobal.GB.Error.ToString())
        ' One row per public table (not views, and not config) that has columns ending in
        ' companycode, together with an OR of "column = ?" over them. For example, a table with
        ' CompanyCode and MainCurrency_CompanyCode gives "companycode = ? OR
        ' maincurrency_companycode = ?".
        For Each row As DataRow In db.Query("SELECT table_name, string_agg(column_name || ' = ?', ' OR ') FROM information_schema.columns WHERE table_schema = 'public' AND column_name LIKE '%companycode' AND table_name <> 'config' AND table_name IN (SELECT tablename FROM pg_tables WHERE schemaname = 'public') GROUP BY table_name", New Object() {}).Rows
            ' The number of placeholders is the number of Split parts minus one: "a = ? OR b = ?"
            ' splits into 3 parts, so COMPANY is passed twice.
            Run(db, "DELETE FROM " & CStr(row(0)) & " WHERE " & CStr(row(1)), Enumerable.Repeat(Of Object)(COMPANY, CStr(row(1)).Split("?"c).Length - 1).ToArray())
        Next
        ' Company keys on Code, which the LIKE '%companycode' filter does not match, so it needs
        ' its own delete.
        Run(db, "DELETE FROM Company WHERE Code = ?", COMPANY)
        Run(db, "INSERT INTO Company (Code, Name) VALUES (?, 'Resort')", COMPANY)
        Run(db, "INSERT INTO TCurrency (CompanyCode, Code, Label, CodeAlpha, CFormat, CurrencyPrecision, Rate) VALUES (?, 'EUR', 'Euro', 'EUR', '0.00', 0.05, 1)", COMPANY)
        ' Config is skipped by the delete loop, and ON CONFLICT DO NOTHING keeps any existing row
        ' 1, so its dates and main currency may belong to another program's tests.
        Run(db, "INSERT INTO Config (Id, StartDate, EndDate, MainCurrency_CompanyCode, MainCurrency_Code) VALUES (1, ?, ?, ?, 'EUR') ON CONFLICT (Id) DO NOTHING", #11/1/2024#, #5/1/2025#, COMPANY)
        ' The alert test expects ANN (alert 2) for OnError and BOB (alert 1) for
        ' OnEveryVerification. EVE, with alert 3 and no mail, is in neither list.
        Run(db, "INSERT INTO Cashier (CompanyCode, Code, Name, Password, Mail, ComptaMailAlert) VALUES (?, 'ANN', 'Ann', 'secret', 'ann@resort', 2), (?, 'BOB', 'Bob', 'pw', 'bob@resort', 1), (?, 'EVE', 'Eve', 'pw', NULL, 3)", COMPANY, COMPANY, COMPANY)
        ' ANN is the only cashier given a right, which the connect test checks with a lower-case
        ' "saccount".
        Run(db, "INSERT INTO CashierRight (CompanyCode, Cashier_Code, RightCode) VALUES (?, 'ANN', 'SAccount')", COMPANY)
        db.Dispose()
        Assert.True(GD.Init(), GD.Error.ToString())
    End Sub

    <Fact>
    Public Sub ConnectAcceptsTheCashiersPasswordOnly()
        Dim cashier As New GData.GCashier, desk As New GData.GCashDesk
        Assert.True(GD.Connect(New GBString(COMPANY), New GBString("ANN"), New GBString("secret"), True, cashier, desk), GD.Error.ToString())
        Assert.Equal("Ann", cashier.Name.Value)
        Assert.True(cashier.Allow("saccount"))
        Assert.False(cashier.Allow("SAReportAcc"))

        ' "Secret" differs from the stored password only in case and is refused. The error message
        ' then mentions "password".
        Assert.False(GD.Connect(New GBString(COMPANY), New GBString("ANN"), New GBString("Secret"), True, New GData.GCashier, desk))
        Assert.Contains("password", GD.Error.message.Message)
        ' An unknown cashier code is refused even with a real password.
        Assert.False(GD.Connect(New GBString(COMPANY), New GBString("ZED"), New GBString("secret"), True, New GData.GCashier, desk))
    End Sub

    <Fact>
    Public Sub ATicketSoldByCalendarIsRefusedOutsideItsPeriods()
        Dim db As New GMDB
        Assert.True(db.Init("GData"))
        ' Period has a CompanyCode column, so the constructor's loop removes it before the next
        ' test. The period runs to the last second of 31 January.
        Run(db, "INSERT INTO Period (CompanyCode, Calendar_Code, Calendar_Type, PeriodType_Code, StartDate, EndDate) VALUES (?, 'CAL', 1, 'OPEN', ?, ?)", COMPANY, #1/1/2025#, #1/31/2025 11:59:59 PM#)
        db.Dispose()
        Dim ticket As New GData.GTicket With {.SaleValidityRule = GData.GDeclaration.ESaleValidityRule.Calendar}
        ticket.Valid.Value = True
        ticket.Calendar_CompanyCode.Value = COMPANY
        ticket.Calendar_Code.Value = "CAL"
        ticket.Calendar_Type.Value = 1
        Assert.True(ticket.ValidateSale(New GBDate(#1/15/2025#)))
        ' 1 February is the first day after the period ends.
        Assert.False(ticket.ValidateSale(New GBDate(#2/1/2025#)))
        ' Once the ticket is not valid, a date inside the period is refused as well.
        ticket.Valid.Value = False
        Assert.False(ticket.ValidateSale(New GBDate(#1/15/2025#)))
    End Sub

    <Fact>
    Public Sub ComptaMailAlertsGoToTheCashiersWithAMailWhoAskedForThem()
        Dim onError As List(Of GData.GCashier) = GD.GetCashiersWithComptaMailAlert(New GBString(COMPANY), GData.GCashier.EMailAdvertType.OnError)
        Assert.Equal({"ANN"}, onError.ConvertAll(Function(c) c.Code.Value).ToArray())
        Dim everyVerification As List(Of GData.GCashier) = GD.GetCashiersWithComptaMailAlert(New GBString(COMPANY), GData.GCashier.EMailAdvertType.OnEveryVerification)
        Assert.Equal({"BOB"}, everyVerification.ConvertAll(Function(c) c.Code.Value).ToArray())
    End Sub
End Class
