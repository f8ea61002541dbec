''' <summary>
''' The paper-stock reports through their Make: AD is printed on paper P1 (stocked at the desks),
''' CH on P2; the central stock received 1000 P1 and 500 P2 on 04/01/2024 and sent 100 P1
''' (numbers 100-199) to desk D1 and 300 P1 (200-499) to D2.
''' </summary>
Public Class StockTests
    ''' <summary>
    ''' EndDate is one second before the day after Day2, so stock is read as of the end of Day2.
    ''' </summary>
    Private Shared ReadOnly EndDate As New GBDate(AccountingData.Day2.AddDays(1).AddSeconds(-1))
    ''' <summary>
    ''' The constructor runs for every test, but the rows are seeded only once per process. Running
    ''' the INSERTs again would add the same paper movements twice.
    ''' </summary>
    Private Shared Done As Boolean

    Public Sub New()
        AccountingData.Ensure()
        If Done Then Exit Sub
        Dim Main As New GMDB
        Assert.True(Main.Init("GData"))
        ' The company code is the only value bound to the single "?" of each statement below.
        Dim C As String = AccountingData.Company.Value
        ' Setting Support_Code to 'S' || Code turns the company's tickets AD and CH into supports
        ' SAD and SCH, which the next two rows map to papers P1 and P2.
        For Each SQL As String In {"UPDATE Ticket SET Support_Code = 'S' || Code WHERE CompanyCode=?",
                                   "INSERT INTO Support (CompanyCode, Code, Paper_Code) VALUES (?, 'SAD', 'P1')",
                                   "INSERT INTO Support (CompanyCode, Code, Paper_Code) VALUES (?, 'SCH', 'P2')",
                                   "INSERT INTO Paper (CompanyCode, Code, Label, CashDeskStock) VALUES (?, 'P1', 'Card', true)",
                                   "INSERT INTO Paper (CompanyCode, Code, Label, CashDeskStock) VALUES (?, 'P2', 'Paper', false)",
                                   "INSERT INTO PaperMovement (CompanyCode, Paper_Code, MovementDate, Quantity) VALUES (?, 'P1', '2024-01-04', 1000)",
                                   "INSERT INTO PaperMovement (CompanyCode, Paper_Code, MovementDate, Quantity) VALUES (?, 'P2', '2024-01-04', 500)",
                                   "INSERT INTO PaperMovement (CompanyCode, Paper_Code, CashDeskCode, MovementDate, Quantity, FirstNumber, LastNumber) VALUES (?, 'P1', 'D1', '2024-01-04', 100, 100, 199)",
                                   "INSERT INTO PaperMovement (CompanyCode, Paper_Code, CashDeskCode, MovementDate, Quantity, FirstNumber, LastNumber) VALUES (?, 'P1', 'D2', '2024-01-04', 300, 200, 499)"}
            Assert.True(Main.ExecuteQuery(SQL, C), GBGlobal.GB.Error.ToString())
        Next
        Done = True
    End Sub

    ''' <summary>The table of a book whose Make returned OK.</summary>
    Private Shared Function Made(ByVal Book As GReportBook, ByVal OK As Boolean) As DataTable
        ' The assert comes before the table is used, so a failed Make reports GB's error instead
        ' of an empty or stale table.
        Assert.True(OK, GBGlobal.GB.Error.ToString())
        Return Book.Table
    End Function

    <Fact>
    Public Sub StockStateIsWhatWasReceivedLessWhatWasPrinted()
        Dim Book As New GReportStockStateBook
        ' P1: 2 + 1 + 1 + 3 AD printed; P2: 1 + 2 CH.
        Assert.Equal(New Dictionary(Of String, Double) From {{"P1 Card", 993}, {"P2 Paper", 497}},
                     AccountingData.Groups(Made(Book, Book.Make(AccountingData.Company, EndDate, Nothing)), "G1", "Group1", "Remaining"))
        Dim Desks As New GReportDeskStockStateBook
        ' Desk stock is what was sent less what the desk printed of P1: D1 96 = 100 − 4, D2 297 =
        ' 300 − 3, matching the counts checked in StockControlBook.
        Assert.Equal(New Dictionary(Of String, Double) From {{"D1", 96}, {"D2", 297}},
                     AccountingData.Groups(Made(Desks, Desks.Make(AccountingData.Company, EndDate, Nothing)), "G1", "Group1", "Remaining"))
    End Sub

    <Fact>
    Public Sub StockSentToTheDesksListsEachSending()
        Dim Book As New GReportSendOnDesk
        Dim Table As DataTable = Made(Book, Book.Make(AccountingData.Company, EndDate, Nothing))
        ' 400 = 100 sent to D1 + 300 sent to D2. The second detail row is the D2 sending, which
        ' ends at number 499.
        Assert.Equal(400.0, AccountingData.Total(Table, "Sent"))
        Assert.Equal("499", CStr(AccountingData.Rows(Table, "D")(1)("LastNumber")))
    End Sub

    <Fact>
    Public Sub StockPrintedPerDeskAndPerModel()
        Dim Desks As New GReportPrintedOnDesk
        ' Both papers count here. 5 + 5 = 10 is the same as the model total: 7 P1 plus 3 P2.
        Assert.Equal(New Dictionary(Of String, Double) From {{"D1", 5}, {"D2", 5}},
                     AccountingData.Groups(Made(Desks, Desks.Make(AccountingData.Company, EndDate, Nothing)), "G1", "Group1", "Printed"))
        Dim Models As New GReportModelStockStateBook
        Assert.Equal(10.0, AccountingData.Total(Made(Models, Models.Make(AccountingData.Company, EndDate, Nothing)), "Printed"))
    End Sub

    <Fact>
    Public Sub StockControlBookShowsThePrintedNumbersOfAPaper()
        Dim Book As New GReportStockControlBook
        Dim Table As DataTable = Made(Book, Book.Make(Nothing, AccountingData.Company, Nothing, Nothing, Nothing, AccountingData.Criteria("P1"), Nothing, New GBDate(AccountingData.Day1), EndDate,
                                                       ESaleBookGrpCriteria.ESBGCashDesk, 0, True, True, Nothing))
        ' Restricted to P1, the desks printed 4 and 3. D2's numbers start at 200, so its third
        ' ticket is 202, the last detail row.
        Assert.Equal(New Dictionary(Of String, Double) From {{"D1", 4}, {"D2", 3}}, AccountingData.Groups(Table, "G1", "Group1", "Printed"))
        Assert.Equal("202", CStr(AccountingData.Rows(Table, "D").Last()("LastNumber")))
    End Sub
End Class
