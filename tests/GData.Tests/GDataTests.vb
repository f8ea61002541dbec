''' <summary>
''' GData against the main database (DSN GData), which the other programs' tests share: each test
''' starts with its company's rows removed and made again (the company, its currency, two cashiers
''' and a price group), and with a configuration row (another program's, when one is there).
''' </summary>
Public Class GDataTests
    Private Const COMPANY As String = "RES"
    Private ReadOnly GD As GData.GGData = New GData.GDGlobal().GD

    Private Shared Sub Run(ByVal db As GMDB, ByVal sql As String, ParamArray values() As Object)
        Assert.True(db.ExecuteQuery(sql, values), GBGlobal.GB.Error.ToString())
    End Sub

    Public Sub New()
        Dim db As New GMDB
        Assert.True(db.Init("GData"), GBGlobal.GB.Error.ToString())
        For Each row As DataRow In db.Query("SELECT table_name, string_agg(column_name || ' = ?', ' OR ') FROM information_schema.columns WHERE table_schema = 'public' AND column_name LIKE '%companycode' AND table_name <> 'config' AND table_name IN (SELECT tablename FROM pg_tables WHERE schemaname = 'public') GROUP BY table_name", New Object() {}).Rows
            Run(db, "DELETE FROM " & CStr(row(0)) & " WHERE " & CStr(row(1)), Enumerable.Repeat(Of Object)(COMPANY, CStr(row(1)).Split("?"c).Length - 1).ToArray())
        Next
        Run(db, "DELETE FROM Company WHERE Code = ?", COMPANY)
        Run(db, "INSERT INTO Company (Code, Name) VALUES (?, 'Resort')", COMPANY)
        Run(db, "INSERT INTO TCurrency (CompanyCode, Code, Label, CodeAlpha, CFormat, CurrencyPrecision, Rate) VALUES (?, 'EUR', 'Euro', 'EUR', '0.00', 0.05, 1)", COMPANY)
        Run(db, "INSERT INTO Config (Id, StartDate, EndDate, MainCurrency_CompanyCode, MainCurrency_Code) VALUES (1, ?, ?, ?, 'EUR') ON CONFLICT (Id) DO NOTHING", #11/1/2024#, #5/1/2025#, COMPANY)
        Run(db, "INSERT INTO Cashier (CompanyCode, Code, Name, Password, Mail, ComptaMailAlert) VALUES (?, 'ANN', 'Ann', 'secret', 'ann@resort', 2), (?, 'BOB', 'Bob', 'pw', 'bob@resort', 1), (?, 'EVE', 'Eve', 'pw', NULL, 3)", COMPANY, COMPANY, COMPANY)
        Run(db, "INSERT INTO CashierRight (CompanyCode, Cashier_Code, RightCode) VALUES (?, 'ANN', 'SAccount')", COMPANY)
        Run(db, "INSERT INTO PriceGroup (CompanyCode, Code, Label, PGType) VALUES (?, 'PUB', 'Public', 0)", COMPANY)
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

        Assert.False(GD.Connect(New GBString(COMPANY), New GBString("ANN"), New GBString("Secret"), True, New GData.GCashier, desk))
        Assert.Contains("password", GD.Error.message.Message)
        Assert.False(GD.Connect(New GBString(COMPANY), New GBString("ZED"), New GBString("secret"), True, New GData.GCashier, desk))
    End Sub

    <Fact>
    Public Sub ATicketIsAddedFoundUpdatedAndSoldInItsPriceGroup()
        Dim ticket As New GData.GTicket With {.MinUnit = 1, .MaxUnit = 3, .ValidityDateType = GData.GDeclaration.EValidityDateMode.Duration, .DurationUnit = GData.GDeclaration.ERefUnit.day}
        ticket.CompanyCode.Value = COMPANY
        ticket.Code.Value = "DAY"
        ticket.Label.Value = "Day"
        ticket.Valid.Value = True
        ticket.Duration.Value = 1
        Assert.True(ticket.AddNew(False), GD.Error.ToString())
        Assert.False(ticket.AddNew(False))
        ticket.Label.Value = "Day pass"
        Assert.True(ticket.Update(False))

        Dim found As New GData.GTicket
        Assert.True(GD.FindTicket(New GBString(COMPANY), New GBString("DAY"), 1, found))
        Assert.Equal("Day pass", found.Label.Value)
        Assert.Equal(3S, found.MaxUnit)
        Assert.True(found.ValidityDate.DateIsNull)
        Assert.False(GD.FindTicketWithoutKeyInPG(New GBString(COMPANY), New GBString("PUB"), New GBString(COMPANY), New GBString("DAY"), 2, found))

        Dim param As New GData.GParamTicket With {.Ticket_MinUnit = 1, .ValidityDateType = GData.GDeclaration.EValidityDateMode.Duration, .DurationUnit = GData.GDeclaration.ERefUnit.day}
        param.PriceGroup_CompanyCode.Value = COMPANY
        param.PriceGroup_Code.Value = "PUB"
        param.Ticket_CompanyCode.Value = COMPANY
        param.Ticket_Code.Value = "DAY"
        param.Valid.Value = True
        param.Duration.Value = 2
        Assert.True(param.AddNew(False), GD.Error.ToString())
        Assert.True(GD.FindTicketWithoutKeyInPG(New GBString(COMPANY), New GBString("PUB"), New GBString(COMPANY), New GBString("DAY"), 2, found))
        Assert.Equal(2, found.Duration.Value)

        ' Bought for 2 units of its group's 2 days from 10 Jan 10:00: valid to the evening of 13 Jan.
        Dim stopDate As New GBDate
        Assert.True(found.CalculateStopValidityDateInPG(GData.GDataProxy.GetPriceGroup(New GBString(COMPANY), New GBString("PUB")), New GBDate(#1/10/2025 10:00:00 AM#), 2, stopDate))
        Assert.Equal(#1/13/2025 11:59:59 PM#, stopDate.Value)
    End Sub

    <Fact>
    Public Sub ATicketSoldByCalendarIsRefusedOutsideItsPeriods()
        Dim db As New GMDB
        Assert.True(db.Init("GData"))
        Run(db, "INSERT INTO Period (CompanyCode, Calendar_Code, Calendar_Type, PeriodType_Code, StartDate, EndDate) VALUES (?, 'CAL', 1, 'OPEN', ?, ?)", COMPANY, #1/1/2025#, #1/31/2025 11:59:59 PM#)
        db.Dispose()
        Dim ticket As New GData.GTicket With {.SaleValidityRule = GData.GDeclaration.ESaleValidityRule.Calendar}
        ticket.Valid.Value = True
        ticket.Calendar_CompanyCode.Value = COMPANY
        ticket.Calendar_Code.Value = "CAL"
        ticket.Calendar_Type.Value = 1
        Assert.True(ticket.ValidateSale(New GBDate(#1/15/2025#)))
        Assert.False(ticket.ValidateSale(New GBDate(#2/1/2025#)))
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

    ''' <summary>
    ''' Seeding needs a database with no company: it runs on a schema of its own (gdata_seed, made
    ''' from db/gdata.sql in the main database), which the connections take first through PGOPTIONS.
    ''' </summary>
    <Fact>
    Public Sub AnEmptyDatabaseIsSeededForTheAutomatOnce()
        Dim script As String = IO.Path.Combine(IO.Path.GetDirectoryName(Environment.GetEnvironmentVariable("ODBCINI")), "gdata.sql")
        Environment.SetEnvironmentVariable("PGOPTIONS", "-c search_path=gdata_seed,public")
        Try
            Dim make As Process = Process.Start(New ProcessStartInfo("psql", String.Format("-X -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U postgres -d gdata -c ""DROP SCHEMA IF EXISTS gdata_seed CASCADE"" -c ""CREATE SCHEMA gdata_seed"" -f ""{0}""", script)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            make.StandardOutput.ReadToEnd()
            make.WaitForExit()
            Assert.Equal(0, make.ExitCode)
            Assert.True(GD.Init(), GD.Error.ToString())
            Assert.Equal(0, GD.NumberOfCompany())
            Assert.True(GD.InitSkibadgeDTA(), GD.Error.ToString())
            Assert.Equal("00001", GD.CompanyCode.Value)
            Assert.NotNull(GD.MainCurrency)
            Dim key As New GBString, desk As New GData.GCashDesk
            Assert.True(GBGlobal.GB.LockKey(key))
            Assert.True(GD.FindCashDeskWithLockKey(GD.CompanyCode, key, desk))
            ' The desk sells with the sale profile that the catalogue import makes first.
            Dim company As New GData.GCompany, model As String = ""
            Assert.True(GD.FindCompany(GD.CompanyCode, company))
            Assert.True(GData.GCodeGenerator.GetNextCashDeskModelCode(company, model))
            Assert.Equal(desk.AutomatCaskDeskModelCode.Value, model)
            Assert.True(New GData.GDataPresentation().Find(GD.CompanyCode.Value, GData.GDeclaration.EDataType.Period))
            Assert.True(GD.InitSkibadgeDTA())
            Assert.Equal(1, GD.NumberOfCompany())
        Finally
            Environment.SetEnvironmentVariable("PGOPTIONS", Nothing)
            GD.DisconnectDB()
            Dim db As New GMDB
            If db.Init("GData") Then db.ExecuteQuery("DROP SCHEMA IF EXISTS gdata_seed CASCADE", New Object() {})
            db.Dispose()
        End Try
    End Sub
End Class
