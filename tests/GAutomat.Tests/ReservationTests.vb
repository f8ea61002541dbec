''' <summary>
''' A web shop order of the CRM picked up at the kiosk (the example kiosk's order WEB-1).
''' </summary>
Public Class ReservationTests
    Private ReadOnly Aut As GAut = KioskFixture.Aut

    <Fact>
    Public Sub WebShopOrderIsPickedUpAndItsPartMarkedPrinted()
        ' Both order tables are put back to their state before pickup, with work table 0 and the
        ' print counters of the order part at 0. This lets the test pass again after an earlier
        ' run has already picked up and printed the order.
        KioskFixture.Query("GGCLient", "UPDATE TOrder SET WorkTable = 0 WHERE CompanyCode = ? AND Code = ?", "SKI", "ORD1")
        KioskFixture.Query("GGCLient", "UPDATE SOOrder SET WorkTable = 0, RealNumberOfPrinted = 0, NumFirstTicket = 0, NumControlTicket = 0 WHERE CompanyCode = ? AND Order_Code = ?", "SKI", "ORD1")
        Assert.True(Aut.InitSale(), Aut.GetLastError())
        ' A number the CRM does not hold gives ErrNoExist rather than an empty success. The real
        ' number WEB-1 is looked up after it.
        Assert.Equal(GetReservationsStatus.ErrNoExist, Aut.GetReservations(EReservationNumberType.WebShopReservationNumber, "NOPE"))
        Assert.Equal(GetReservationsStatus.Success, Aut.GetReservations(EReservationNumberType.WebShopReservationNumber, "WEB-1"))
        ' Picking up WEB-1 loads exactly one sale operation, and its main product is DAY. Single
        ' throws if the order brought more or fewer operations.
        Assert.Equal("DAY", Aut.GetSaleOperations().Single().GetStatusMainProduct().ProductCode)
        KioskFixture.Issue()
        Assert.True(Aut.WriteTransactionEx(EWriteTransactionMode.EWTM_CreditCard, ""), Aut.GetLastError())
        Aut.EndSale()
        ' The order part is read back only after WriteTransactionEx and EndSale. The rows are
        ' expected to change only once the transaction has been written.
        Dim part As DataRow = KioskFixture.Query("GGCLient", "SELECT WorkTable, RealNumberOfPrinted FROM SOOrder WHERE CompanyCode = ? AND Order_Code = ?", "SKI", "ORD1").Rows(0)
        Assert.Equal(CInt(GGCLient.GDeclaration.EOrderWorkTable.EOrderW_TransferedFromWeb), CInt(part("WorkTable")))
        Assert.Equal(1, CInt(part("RealNumberOfPrinted")))
    End Sub
End Class
