''' <summary>
''' Orders picked up at the kiosk (the CRM's web shop orders of the example kiosk).
''' </summary>
Public Class ReservationTests
    Private ReadOnly Aut As GAut = KioskFixture.Aut

    <Fact>
    Public Sub UnknownReservationNumberIsNotFound()
        Assert.True(Aut.InitSale(), Aut.GetLastError())
        Assert.Equal(GetReservationsStatus.ErrNoExist, Aut.GetReservations(EReservationNumberType.WebShopReservationNumber, "NOPE"))
        Assert.Empty(Aut.GetSaleOperations())
        Aut.EndSale()
    End Sub
End Class
