''' <summary>
''' Key cards read on the kiosk's antenna (the access control of the example kiosk: the server
''' stand-in's permission store), reloaded, extended and their pay-later account reloaded.
''' </summary>
Public Class CardTests
    ''' <summary>
    ''' Reads, reloads and extends a key card, and sells a day pass on a privilege card, all on the
    ''' shared automat. Each key-card test first calls PrepareKeyCard, which rewrites the card file
    ''' and the server's permission store, so earlier tests leave nothing behind. A test then starts
    ''' a sale, reads the card, sells through KioskFixture.Sell and checks the server's permissions
    ''' or the card file. The privilege-card test writes its own card file, resets the card's
    ''' quantity in the database, sells, writes the card back and reads the quantity again.
    ''' </summary>
    Private ReadOnly Aut As GAut = KioskFixture.Aut

    <Fact>
    Public Sub KeyCardIsReadAndReloaded()
        KioskFixture.PrepareKeyCard()
        Assert.True(Aut.InitSale(), Aut.GetLastError())
        Dim kc As ReadKCView = Aut.ReadKC(ELanguageAutomat.en)
        Assert.Equal(CheckKCStatus.Success, kc.ReadStatus.Status)
        Assert.True(kc.CanReload)
        ' The prepared card holds exactly one permission, UP000001 for ticket KDAY.
        Assert.Equal({"KDAY"}, Array.ConvertAll(kc.Permissions, Function(p) p.TicketCode))
        Dim reload As GTicketInfo = KioskFixture.Product(Aut.GetPriceCategoriesFromContext(EContext.EContextReload)(0), "KDAY")
        KioskFixture.Sell(reload)
        ' The reload adds a permission on the server: one prepared plus one sold makes 2.
        Assert.Equal(2, KioskFixture.ServerPermissions().Count)
        ' Each permission on the card is one "Layer=1;" line, so the reload leaves two.
        Assert.Equal(2, File.ReadAllLines(Path.Combine(KioskFixture.Work, "Devices", "COM1.card")).Count(Function(l) l.StartsWith("Layer=1;")))
    End Sub

    <Fact>
    Public Sub KeyCardIsExtendedAndItsPayLaterAccountReloaded()
        KioskFixture.PrepareKeyCard()
        Assert.True(Aut.InitSale(), Aut.GetLastError())
        Dim kc As ReadKCView = Aut.ReadKC(ELanguageAutomat.en)
        Assert.Equal(1, kc.NumberOfExtendablePermissions)
        Dim withLinks, unit As Decimal
        KioskFixture.Sell(KioskFixture.Product(kc.GetExtensionPriceCategories()(0), "KEXT", withLinks, unit))
        Assert.Equal(35D, unit)
        ' The prepared permission ends at Today+1 day-1s, and the extension adds one day, giving
        ' Today+2 days-1s.
        Assert.Equal(Today.AddDays(2).AddSeconds(-1), KioskFixture.ServerPermissions()(0).ValidTo)

        ' A new sale re-reads the card so that the pay-later state reflects the extension just
        ' sold.
        Assert.True(Aut.InitSale(), Aut.GetLastError())
        kc = Aut.ReadKC(ELanguageAutomat.en)
        Assert.Equal(PayLaterStatusEnum.NeedToBeExtended, kc.PaylaterStatus)
        Assert.Equal(5, kc.PayLaterCreditToBeReloaded)
        KioskFixture.Sell(KioskFixture.Product(kc.GetPayLaterPriceCategory(), "ACCT"))
        ' The prepared credit of -2 plus the 5 reloaded gives 3.
        Assert.Equal(3, KioskFixture.ServerPermissions()(0).Credit)
    End Sub

    ''' <summary>
    ''' A club member's privilege card on the kiosk's card reader buys a day pass: the card's
    ''' price group sells it, and the card is written back with one more ticket taken.
    ''' </summary>
    <Fact>
    Public Sub PrivilegeCardSaleWritesTheCard()
        File.WriteAllText(Path.Combine(KioskFixture.Work, "Devices", "PRIVILEGE.card"), "SKI;C100")
        ' Resets TotQuantity to 2 so that the count after the sale is known: 2 becomes 3.
        KioskFixture.Query("GGCLient", "UPDATE MoneticCard SET TotQuantity = ?, DayQuantity = ? WHERE OwnerCompanyCode = ? AND CardNumber = ?", 2, 0, "SKI", "C100")
        Assert.True(Aut.InitSale(), Aut.GetLastError())
        Dim info As New GCardInfo, err As String = ""
        Assert.Equal(ECheckMagCard.EMC_OK, Aut.CheckMagCard(ELanguageAutomat.en, "", info, Now, err))
        Assert.Equal(EAutCardType.ECLUB, info.CardType)
        Assert.Equal(2S, info.CardTotQuantity)
        Assert.True(KioskFixture.Product(Aut.GetPriceCategoriesFromContext(EContext.EContextMagn)(0), "DAY").PrepareSale().ValidateSale(1, ""), Aut.GetLastError())
        Dim track As String = "", swallow As Boolean
        Assert.True(Aut.UpdateMagCard(track, True, swallow))
        ' The track handed back is exactly the card file's content.
        Assert.Equal("SKI;C100", track)
        KioskFixture.Issue()
        Assert.True(Aut.WriteTransactionEx(EWriteTransactionMode.EWTM_Cash, ""), Aut.GetLastError())
        Assert.True(Aut.WriteKeyCard(), Aut.GetLastError())
        Aut.EndSale()
        ' The card is written back only by WriteKeyCard after the transaction, and the stored
        ' quantity then reads 3.
        Assert.Equal(3, CInt(KioskFixture.Query("GGCLient", "SELECT TotQuantity FROM MoneticCard WHERE OwnerCompanyCode = ? AND CardNumber = ?", "SKI", "C100").Rows(0)(0)))
    End Sub
End Class
