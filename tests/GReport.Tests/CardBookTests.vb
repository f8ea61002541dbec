''' <summary>
''' The card books and the tempo book on a third day of AccountingData's company, 07/01/2024,
''' shift D3-M1-U1-1: 2 AD (60) for customer CL1 on club card SKI C100, 1 CH (20) on counter-mark
''' card SKI M5, 1 AD (30) for customer CL2 on no card; each card as the sale point records it, in
''' the more-infos that the company's CardMoreInfo names (CARDOWN, CARDTYPE, CARDNUM).
''' </summary>
Public Class CardBookTests
    ''' <summary>
    ''' 07/01/2024, the day after AccountingData's second day, so the two-day books above never see
    ''' these rows.
    ''' </summary>
    Private Shared ReadOnly Day3 As Date = AccountingData.Day2.AddDays(1)
    Private Shared ReadOnly StartDate As New GBDate(Day3)
    ''' <summary>
    ''' The end is 23:59:59 of that same day.
    ''' </summary>
    Private Shared ReadOnly EndDate As New GBDate(Day3.AddDays(1).AddSeconds(-1))
    ''' <summary>
    ''' Shared, so the third day's rows are written once even though xUnit makes a new instance for
    ''' each test.
    ''' </summary>
    Private Shared Done As Boolean

    Public Sub New()
        AccountingData.Ensure()
        If Done Then Exit Sub
        Dim Acc As New GMDB, Cards As New GMDB
        Assert.True(Acc.Init("GAccount") AndAlso Cards.Init("GGCLient"), GBGlobal.GB.Error.ToString())
        ' Tells the card books which sale more-info codes hold the card's owner company, type and
        ' number.
        Assert.True(Cards.ExecuteQuery("INSERT INTO CardMoreInfo (CompanyCode, CardMoreInfo, MoreInfoCode) VALUES (?, 'OwnerCompanyCode', 'CARDOWN'), (?, 'CardType', 'CARDTYPE'), (?, 'CardNumber', 'CARDNUM')",
                                       AccountingData.Company.Value, AccountingData.Company.Value, AccountingData.Company.Value), GBGlobal.GB.Error.ToString())
        AccountingData.Shift(Acc, "S3", Day3, "U1", "D3")
        ' The Card argument goes into ClientCode, with ClientCompanyCode CARDCO, so CL1 and CL2
        ' are client codes. The CH sale has none.
        AccountingData.Sale(Acc, "S3", 1, 1, 0, "AD", 2, 30, 60, 300, "", "CL1", "", False)
        AccountingData.Sale(Acc, "S3", 2, 1, 0, "CH", 1, 20, 20, 302, "", "", "", False)
        AccountingData.Sale(Acc, "S3", 3, 1, 0, "AD", 1, 30, 30, 303, "", "CL2", "", False)
        ' Each array is a sale reference, a card type and a card number: sale 1 gets type 3 and
        ' C100, sale 2 gets type 0 and M5, and sale 3 gets no card more-infos.
        For Each Card As String() In {New String() {"1", "3", "C100"}, New String() {"2", "0", "M5"}}
            AccountingData.MoreInfo(Acc, "SaleMoreInfo", "S3", CInt(Card(0)), "CARDOWN", "SKI")
            AccountingData.MoreInfo(Acc, "SaleMoreInfo", "S3", CInt(Card(0)), "CARDTYPE", Card(1))
            AccountingData.MoreInfo(Acc, "SaleMoreInfo", "S3", CInt(Card(0)), "CARDNUM", Card(2))
        Next
        Done = True
    End Sub

    ''' <summary>
    ''' Maps each first-level group label to its amount, for the card type asked for.
    ''' </summary>
    Private Shared Function CardBook(ByVal CardType As GCardBook.ECBCardTypeConst) As Dictionary(Of String, Double)
        Dim Book As New GReportCardBook
        Assert.True(Book.Make(AccountingData.Company, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                              StartDate, EndDate, CardType, ESaleBookGrpCriteria.ESBGCardNumber, 0, 0, False, Nothing), GBGlobal.GB.Error.ToString())
        Return AccountingData.Groups(Book.Table, "G1", "Group1", "SAmount")
    End Function

    <Fact>
    Public Sub EachCardBookListsTheSalesMadeOnCardsOfItsType()
        ' The club book holds only the type-3 sale (60), the counter-mark book only the type-0
        ' sale (20), and the actions book holds nothing.
        Assert.Equal(New Dictionary(Of String, Double) From {{"SKI C100", 60}}, CardBook(GCardBook.ECBCardTypeConst.ECBCTClub))
        Assert.Equal(New Dictionary(Of String, Double) From {{"SKI M5", 20}}, CardBook(GCardBook.ECBCardTypeConst.ECBCTMkt))
        Assert.Empty(CardBook(GCardBook.ECBCardTypeConst.ECBCTActions))
    End Sub

    <Fact>
    Public Sub TempoBookLeavesTheSalesMadeOnACardOfACardBook()
        Dim Book As New GReportTempoBook
        Assert.True(Book.Make(AccountingData.Company, Nothing, Nothing, Nothing, Nothing, Nothing, StartDate, EndDate, ESaleBookGrpCriteria.ESBGCardNumber, 0, 0, False), GBGlobal.GB.Error.ToString())
        ' Sales 1 and 2 carry card more-infos and are left out. Sale 3 remains, grouped by client
        ' company and client code.
        Assert.Equal(New Dictionary(Of String, Double) From {{"CARDCO CL2", 30}}, AccountingData.Groups(Book.Table, "G1", "Group1", "SAmount"))
    End Sub
End Class
