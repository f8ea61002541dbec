''' <summary>
''' GData against the main database (DSN GData): each test starts from an emptied database with
''' one company, its currency and configuration, two cashiers and a price group.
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
        For Each row As DataRow In db.Query("SELECT tablename FROM pg_tables WHERE schemaname = 'public'", New Object() {}).Rows
            Run(db, "TRUNCATE TABLE " & CStr(row(0)))
        Next
        Run(db, "INSERT INTO Company (Code, Name) VALUES (?, 'Resort')", COMPANY)
        Run(db, "INSERT INTO TCurrency (CompanyCode, Code, Label, CodeAlpha, CFormat, CurrencyPrecision, Rate) VALUES (?, 'EUR', 'Euro', 'EUR', '0.00', 0.05, 1)", COMPANY)
        Run(db, "INSERT INTO Config (Id, StartDate, EndDate, MainCurrency_CompanyCode, MainCurrency_Code) VALUES (1, ?, ?, ?, 'EUR')", #11/1/2024#, #5/1/2025#, COMPANY)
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
        ticket.ValidityDate.SetDateNull()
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
        param.ValidityDate.SetDateNull()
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
        ticket.ValidityDate.SetDateNull()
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

    <Fact>
    Public Sub AnEmptyDatabaseIsSeededForTheAutomatOnce()
        Dim db As New GMDB
        Assert.True(db.Init("GData"))
        Run(db, "DELETE FROM Company")
        Run(db, "DELETE FROM Config")
        db.Dispose()
        Assert.True(GD.Init(), GD.Error.ToString())
        Assert.Equal(0, GD.NumberOfCompany())
        Assert.True(GD.InitSkibadgeDTA(), GD.Error.ToString())
        Assert.Equal("00001", GD.CompanyCode.Value)
        Assert.NotNull(GD.MainCurrency)
        Dim key As New GBString, desk As New GData.GCashDesk
        Assert.True(GBGlobal.GB.LockKey(key))
        Assert.True(GD.FindCashDeskWithLockKey(GD.CompanyCode, key, desk))
        Assert.True(New GData.GDataPresentation().Find(GD.CompanyCode.Value, GData.GDeclaration.EDataType.Period))
        Assert.True(GD.InitSkibadgeDTA())
        Assert.Equal(1, GD.NumberOfCompany())
    End Sub
End Class
