''' <summary>
''' A web shop order of the CRM sold at the kiosk with its order part's ticket usage (the example
''' kiosk's order WEB-1: a day pass of usage 1).
''' </summary>
Public Class CRMOrderTests
    Private ReadOnly Aut As GAut = KioskFixture.Aut

    <Fact>
    Public Sub WebShopOrderPartIsSoldWithItsUsagesTaxRateAndValidity()
        ' The order as the web shop leaves it: not yet produced.
        KioskFixture.Query("GGCLient", "UPDATE TOrder SET WorkTable = 0 WHERE CompanyCode = ? AND Code = ?", "SKI", "ORD1")
        KioskFixture.Query("GGCLient", "UPDATE SOOrder SET WorkTable = 0, RealNumberOfPrinted = 0, NumFirstTicket = 0, NumControlTicket = 0 WHERE CompanyCode = ? AND Order_Code = ?", "SKI", "ORD1")
        Assert.True(Aut.InitSale(), Aut.GetLastError())
        Assert.Equal(GetReservationsStatus.Success, Aut.GetReservations(EReservationNumberType.WebShopReservationNumber, "WEB-1"))
        KioskFixture.Issue()
        Dim transaction As Integer
        Assert.True(Aut.WriteTransactionEx(EWriteTransactionMode.EWTM_CreditCard, "", Nothing, transaction), Aut.GetLastError())
        Aut.EndSale()
        Dim sale As DataRow = KioskFixture.Query("GSale", "SELECT Usage, TaxRate, StartValidityDate, EndValidityDate FROM ""SKI-AUT-KIOSK-K1"".SOperation WHERE TransactionCode = ? AND TicketCode = ?", transaction, "DAY").Rows(0)
        Assert.Equal(1, CInt(sale("Usage")))
        Assert.Equal(20.0, CDbl(sale("TaxRate")))
        Assert.True(CDate(sale("EndValidityDate")) >= CDate(sale("StartValidityDate")))
    End Sub
End Class
