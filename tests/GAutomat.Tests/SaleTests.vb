''' <summary>
''' The kiosk's jobs through GAut, on the example kiosk's data (KioskFixture).
''' </summary>
Public Class SaleTests
    ''' <summary>
    ''' Every test uses the same GAut instance from KioskFixture. A sale or cash desk state left
    ''' open by one test is seen by the next, which is why the tests end with EndSale or reopen the
    ''' desk.
    ''' </summary>
    Private ReadOnly Aut As GAut = KioskFixture.Aut

    <Fact>
    Public Sub InitReadsTheCashDeskAndWritesTheSupervisionFile()
        ' The cash desk code, the two languages and the supervision file K1.txt all come from
        ' initialising the fixture. None of them is set in this test.
        Assert.Equal("K1", Aut.GetCashDeskCode())
        Assert.Equal(New ELanguageAutomat() {ELanguageAutomat.en, ELanguageAutomat.fr}, KioskFixture.Config.Languages)
        Assert.Contains("K1", Aut.FindAutomatCashDesks())
        Assert.True(File.Exists(Path.Combine(KioskFixture.Work, "SupervisionAutomat", "K1.txt")))
    End Sub

    <Fact>
    Public Sub CatalogueGivesPricesWithAdditionalProductsAndRefusesWhatIsNotOnSale()
        Assert.True(Aut.InitSale(), Aut.GetLastError())
        ' EndSale sits in Finally, so the sale is closed even when an assertion fails. Otherwise
        ' the shared GAut would still hold it when the next test calls InitSale.
        Try
            Dim codes As String() = Array.ConvertAll(Aut.GetPriceCategoriesFromContext(EContext.EContextCB), Function(c) c.Code)
            ' The codes are sorted before the comparison because the order of the returned
            ' categories is not relied on.
            Array.Sort(codes)
            Assert.Equal(New String() {"LOW", "STD"}, codes)
            Dim withLinks, unit As Decimal
            ' Product fills unit with the product's own price and withLinks with the price
            ' including its additional products. For DAY that is 38 plus the 3 of its linked INS,
            ' giving 41.
            Dim day As GTicketInfo = KioskFixture.Product(KioskFixture.Category("LOW"), "DAY", withLinks, unit)
            Assert.Equal(38D, unit)
            Assert.Equal(41D, withLinks)
            Assert.Equal({"INS"}, Array.ConvertAll(day.GetAdditionalProducts(), Function(l) l.TicketCode))
            Assert.True(day.IsTicketOKForSale(Now, Now))
            ' NIGHT of the STD category is in the catalogue but is refused for sale at the current
            ' time, unlike DAY.
            Assert.False(KioskFixture.Product(KioskFixture.Category("STD"), "NIGHT").IsTicketOKForSale(Now, Now))
        Finally
            Aut.EndSale()
        End Try
    End Sub

    ''' <summary>
    ''' A day pass that asks for a more-info other than the control photo asks for no photo.
    ''' </summary>
    <Fact>
    Public Sub ProductWithAnotherMoreInfoThanThePhotoAsksNoPhoto()
        KioskFixture.Query("GData", "INSERT INTO MoreInfo (Code, CompanyCode, Label, Type) VALUES ('BIRTH', 'SKI', 'Birth date', 0)")
        ' The row links BIRTH to DAY in price group LOW with Prompt and Control set. It is the
        ' only more-info DAY gets here, so any photo request would have to come from this row.
        KioskFixture.Query("GData", "INSERT INTO TicketMoreInfo (PriceGroup_CompanyCode, PriceGroup_Code, Ticket_CompanyCode, Ticket_Code, Ticket_MinUnit, MoreInfo_CompanyCode, MoreInfo_Code, Prompt, Control) VALUES ('SKI', 'LOW', 'SKI', 'DAY', 1, 'SKI', 'BIRTH', true, true)")
        Assert.True(Aut.InitSale(), Aut.GetLastError())
        Try
            Dim day As GTicketInfo = KioskFixture.Product(KioskFixture.Category("LOW"), "DAY")
            Assert.False(day.IsWithPhoto())
            Assert.False(day.IsPhotoMandatory)
        Finally
            Aut.EndSale()
            ' The link row is deleted before the MoreInfo row it names. The inserts ran in the
            ' reverse order.
            KioskFixture.Query("GData", "DELETE FROM TicketMoreInfo WHERE Ticket_CompanyCode = 'SKI' AND MoreInfo_Code = 'BIRTH'")
            KioskFixture.Query("GData", "DELETE FROM MoreInfo WHERE CompanyCode = 'SKI' AND Code = 'BIRTH'")
        End Try
    End Sub

    ''' <summary>
    ''' A customer buys a day pass (with its insurance) and an insurance, pays cash: both are
    ''' printed, the sale and its payment are in the shift, the fiscal receipt in the journal.
    ''' </summary>
    <Fact>
    Public Sub SaleIsIssuedRecordedAndReceipted()
        Assert.True(Aut.InitSale(), Aut.GetLastError())
        Dim low As GPriceCategory = KioskFixture.Category("LOW")
        For Each code As String In {"DAY", "INS"}
            ' Each product gets its own PrepareSale and is validated with quantity 1.
            Assert.True(KioskFixture.Product(low, code).PrepareSale().ValidateSale(1, ""), Aut.GetLastError())
        Next
        Dim count As Short, cash, customer As Decimal
        ' GetInfoTransaction returns its figures through the ByRef arguments. count is 2 for the
        ' two validated products, and cash is 44: DAY 38, plus 3 for its linked INS, plus 3 for
        ' the INS bought on its own.
        Aut.GetInfoTransaction(True, count, cash, customer)
        Assert.Equal(2S, count)
        Assert.Equal(44D, cash)
        Assert.Equal(7.34D, Aut.GetVATAmount(True, False))

        KioskFixture.Issue()
        Dim main As GSaleOpeMain = Aut.GetSaleOperations()(0).GetStatusMainProduct()
        ' The printed ticket's file name is built from the cash desk code and the main product's
        ' first ticket number, which is written twice. The file must exist under PRINT/PRINTED
        ' after Issue.
        Dim printed As String = Path.Combine(KioskFixture.Work, "PRINT", "PRINTED", "K1_999999-" & main.TicketNumbers(0) & "-" & main.TicketNumbers(0) & ".txt")
        Assert.Contains("Day pass", File.ReadAllText(printed))

        Dim transaction As Integer
        ' The Nothing argument fills a parameter position only. The last argument receives the new
        ' transaction's code, which the queries below select on.
        Assert.True(Aut.WriteTransactionEx(EWriteTransactionMode.EWTM_Cash, "CASH 44.00", Nothing, transaction), Aut.GetLastError())
        ' The schema name is double-quoted because it contains hyphens.
        Dim rows As DataTable = KioskFixture.Query("GSale", "SELECT OperationType, TicketCode, Amount, PaymentTypeCode FROM ""SKI-AUT-KIOSK-K1"".SOperation WHERE TransactionCode = ? ORDER BY InternalRef", transaction)
        ' The three ticket rows are DAY, the INS linked to it and the INS sold alone, in
        ' InternalRef order. The payment row carries no ticket code and is filtered out.
        Assert.Equal({"DAY", "INS", "INS"}, (From r As DataRow In rows.Rows Where r("TicketCode") IsNot DBNull.Value AndAlso CStr(r("TicketCode")) <> "" Select CStr(r("TicketCode"))).ToArray())
        Assert.Equal(44.0, (From r As DataRow In rows.Rows Where CStr(If(r("PaymentTypeCode"), "")) = "CASH" Select CDbl(r("Amount"))).Single())

        ' The fiscal receipt goes to the device named in the configuration. The journal it writes
        ' is read back as text.
        Assert.True(Aut.FiscalDeviceWriteReceipt(Aut.GetFiscalDeviceFromG7Config(), False), Aut.GetLastError())
        Dim journal As String = File.ReadAllText(Path.Combine(KioskFixture.Work, "fiscal-journal.txt"))
        Assert.Contains("ITEM DAY1 'Day pass' qty=1 unit=38.00 amount=38.00", journal)
        Assert.Contains("PAYMENT Cash CASH 'Cash' amount=44.00", journal)
        Aut.EndSale()
    End Sub

    ''' <summary>
    ''' An insurance paid by bank card: the terminal's receipt, one line longer than an entry
    ''' holds, is kept with the payment.
    ''' </summary>
    <Fact>
    Public Sub CardPaymentKeepsTheTerminalsReceipt()
        Assert.True(Aut.InitSale(), Aut.GetLastError())
        Assert.True(KioskFixture.Product(KioskFixture.Category("LOW"), "INS").PrepareSale().ValidateSale(1, ""), Aut.GetLastError())
        KioskFixture.Issue()
        ' The receipt is longer than one payment info entry can hold. The query below expects it
        ' stored in the two entries SBRE1 and SBRE2.
        Dim receipt As String = "VISA CONTACTLESS  CARD ************1234  TERMINAL 00012345  MERCHANT 987654  AUTH 123456  AMOUNT EUR 3.00  DATE 17/12/2026 10:15  THANK YOU FOR YOUR VISIT"
        Dim transaction As Integer
        Assert.True(Aut.WriteTransactionEx(EWriteTransactionMode.EWTM_CreditCard, receipt, Nothing, transaction), Aut.GetLastError())
        Aut.EndSale()
        ' The rows are ordered by code, so SBRE1 comes before SBRE2. Concatenating their Info
        ' rebuilds the receipt only in that order.
        Dim rows As DataTable = KioskFixture.Query("GSale", "SELECT m.Info FROM ""SKI-AUT-KIOSK-K1"".SPaymentMoreInfo m JOIN ""SKI-AUT-KIOSK-K1"".SOperation o ON o.InternalRef = m.SOperation_InternalRef WHERE o.TransactionCode = ? AND m.Code IN ('SBRE1', 'SBRE2') ORDER BY m.Code", transaction)
        Assert.Equal(receipt, String.Concat(From r As DataRow In rows.Rows Select CStr(r("Info"))))
    End Sub

    ''' <summary>
    ''' Closing a shift whose control record was lost makes one with the shift's turnover.
    ''' </summary>
    <Fact>
    Public Sub ShiftClosesWithItsTurnover()
        Dim turnOver, b2b As Decimal
        ' The turnover is read before the desk is closed. It is the value the rebuilt control
        ' record must carry.
        Aut.GetCashDeskAmount(turnOver, b2b)
        Assert.True(Aut.IsCashDeskNotClosed())
        ' Deleting the control rows of company SKI makes StopCashDesk create a new record instead
        ' of updating one.
        KioskFixture.Query("GuiSale", "DELETE FROM SCashStateControl WHERE CompanyCode = ?", "SKI")
        Assert.True(Aut.StopCashDesk(), Aut.GetLastError())
        Assert.False(Aut.IsCashDeskNotClosed())
        Dim control As DataRow = KioskFixture.Query("GuiSale", "SELECT Status, TurnOver FROM SCashStateControl WHERE CompanyCode = ?", "SKI").Rows(0)
        Assert.Equal(CInt(GSale.GDeclaration.ECashStateStatus.CLOSED), CInt(control("Status")))
        Assert.Equal(CDbl(turnOver), CDbl(control("TurnOver")))
        ' The desk is reopened because the other tests share the same GAut and its open cash desk.
        Assert.True(Aut.OpenCashDesk(), Aut.GetLastError())
    End Sub

    ''' <summary>
    ''' The supervision file: the feeder states the automat writes are the ones it reads back.
    ''' </summary>
    <Fact>
    Public Sub SupervisionKeepsTheFeederStates()
        Dim state As New GStateInfo
        Assert.True(state.Init("K1"))
        state.Write_FeederState1(EFeederState.EFS_NEAR_EMPTY)
        state.Write_FeederState2(EFeederState.EFS_EMPTY)
        ' With feeder 1 written as near empty and feeder 2 as empty, the state read back is near
        ' empty.
        Assert.Equal(EFeederState.EFS_NEAR_EMPTY, state.Read_FeederState())
        ' The pause message contains a CRLF. GetPause must return it unchanged, line break
        ' included.
        state.SetPause(True, "Out of paper" & vbCrLf & "Call staff")
        Dim pause As Boolean, msg As String = ""
        state.GetPause(pause, msg)
        Assert.True(pause)
        Assert.Equal("Out of paper" & vbCrLf & "Call staff", msg)
    End Sub

    <Fact>
    Public Sub MonitoringAnswersWithoutDTA()
        Assert.True(Aut.CheckConnectionRemoteDB(), Aut.GetLastError())
        Assert.True(Aut.CheckConnectionCRM(), Aut.GetLastError())
        Assert.True(Aut.CheckOnlineServer(), Aut.GetLastError())
        Assert.Equal(ETransmissionAutomat.ECTNone, Aut.GetConfigTransmission())
        Assert.Equal(GetNotificationsResult.NotConfigured, Aut.GetNotifications(Now, ELanguageAutomat.en).Result)
        Dim file As String = Path.Combine(KioskFixture.Work, "WorkTrans", "DataToReceive.dat")
        Assert.False(Aut.IsDataToReceive())
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        ' Only the file's presence is changed between the two calls: IsDataToReceive turns True
        ' once WorkTrans/DataToReceive.dat exists.
        IO.File.WriteAllText(file, "data")
        Assert.True(Aut.IsDataToReceive())
    End Sub
End Class
