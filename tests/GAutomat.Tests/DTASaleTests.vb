''' <summary>
''' The kiosk of the example's DTA run (setup.sh "dta": the contractor's access control, its
''' catalogue CAT1 as imported and the reservation DTA-1 in the sales stand-in's store): the
''' tests' automat closes its shift, starts again on that try data and, after each test, on the
''' other tests' kiosk.
''' </summary>
Public Class DTASaleTests
    Implements IDisposable

    Private ReadOnly Aut As GAut = KioskFixture.Aut
    Private ReadOnly Sales As String = Path.Combine(KioskFixture.Work, "Devices", "catalogue.xml.sales.xml")

    Public Sub New()
        Restart("dta")
    End Sub

    ''' <summary>
    ''' A kiosk process is of one access control: the DTA mode that GDTA.Init set stays on in this
    ''' one, so it is put back as a new process starts, before the other tests' kiosk starts.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        GetType(GAut).Assembly.GetType("GAutomat.GGlobal").GetField("bDTAMode").SetValue(Nothing, False)
        Restart("cards")
    End Sub

    Private Sub Restart(ByVal Mode As String)
        Assert.True(Aut.StopCashDesk(), Aut.GetLastError())
        KioskFixture.Setup(Mode)
        Assert.True(Aut.Init(False, True, KioskFixture.Config), Aut.GetLastError())
        If Mode = "cards" Then Assert.True(Aut.InitPrivilegeCards(True, True), Aut.GetLastError())
        Assert.True(Aut.OpenCashDesk(), Aut.GetLastError())
    End Sub

    <Fact>
    Public Sub DTAReservationIsPickedUpSoldAndProduced()
        Assert.True(Aut.InitSale(), Aut.GetLastError())
        Assert.Equal(GetReservationsStatus.ErrNoExist, Aut.GetReservations(EReservationNumberType.DTAReservationNumber, "NOPE"))
        Assert.Equal(GetReservationsStatus.Success, Aut.GetReservations(EReservationNumberType.DTAReservationNumber, "DTA-1"))
        Dim main As GSaleOpeMain = Aut.GetSaleOperations().Single().GetStatusMainProduct()
        Assert.Equal("DDAY", main.ProductCode)
        KioskFixture.Issue()
        Assert.True(Aut.WriteTransactionEx(EWriteTransactionMode.EWTM_Cash, ""), Aut.GetLastError())
        Aut.EndSale()
        Assert.Equal(2, main.TicketNumbers.Length)
        Dim store As New Xml.XmlDocument
        store.Load(Sales)
        Assert.Equal("Produced", store.SelectSingleNode("//Order[OrderId='RES-1']/@State").Value)
        Assert.True(Aut.InitSale(), Aut.GetLastError())
        Assert.Equal(GetReservationsStatus.ErrAlreadyProduced, Aut.GetReservations(EReservationNumberType.DTAReservationNumber, "DTA-1"))
        Aut.EndSale()
    End Sub

    ''' <summary>
    ''' A key card day pass of the contractor: the key card taken from the printer's stack holds
    ''' the permission that the contractor's order books for it; with a coder that only reads,
    ''' none.
    ''' </summary>
    <Fact>
    Public Sub KeyCardSoldIsEncodedAndItsPermissionBooked()
        KioskFixture.Query("GData", "INSERT INTO Support (Code, CompanyCode, Label) VALUES (?, ?, ?)", "KEYCARD", "SKI", "Key card")
        KioskFixture.Query("GData", "INSERT INTO PrintingFormat (Code, CompanyCode, Label, Support_Code, Support_CompanyCode, PrinterType_Code) VALUES (?, ?, ?, ?, ?, ?)", "KC26", "SKI", "Key card", "KEYCARD", "SKI", 26)
        For Each table As String In {"Ticket", "ParamTicket"}
            KioskFixture.Query("GData", "UPDATE " & table & " SET Support_Code = ? WHERE CompanyCode = ? AND ExternalRef = ?", "KEYCARD", "SKI", "CAT1|P-DAY")
        Next
        KioskFixture.Query("GData", "UPDATE TicketPrintingFormat SET PrintingFormat_Code = ? WHERE Ticket_CompanyCode = ? AND Ticket_Code = ?", "KC26", "SKI", "DDAY")
        Assert.True(Aut.InitSale(), Aut.GetLastError())
        Dim product As GTicketInfo = KioskFixture.Product(KioskFixture.Category("DTA"), "DDAY")
        Assert.True(product.PrepareSale().ValidateSale(1, ""), Aut.GetLastError())
        Dim main As GSaleOpeMain = Aut.GetSaleOperations().Single().GetStatusMainProduct()
        KioskFixture.Issue()
        Dim transaction As Integer
        Assert.True(Aut.WriteTransactionEx(EWriteTransactionMode.EWTM_Cash, "", Nothing, transaction), Aut.GetLastError())
        Assert.True(Aut.CreateOrder(transaction), Aut.GetLastError())
        Aut.EndSale()
        Dim card As String = Directory.GetFiles(Path.Combine(KioskFixture.Work, "Devices"), main.UTIDs(0).Substring(3) & ".card", SearchOption.AllDirectories).Single()
        Dim permission As String = File.ReadAllLines(card).Single(Function(l) l.StartsWith("Layer=1;")).Substring(8)
        Dim store As New Xml.XmlDocument
        store.Load(Sales)
        Dim item As Xml.XmlNode = store.SelectSingleNode("//Order[@State='Booked']//TicketItem")
        Assert.Equal(permission, item.SelectSingleNode("PermissionId").InnerText)
        Assert.Equal(main.UTIDs(0), item.SelectSingleNode("Identifications/Identification/DataCarrierId").InnerText)

        ' A coder that only reads key cards: the next card is issued as it was taken.
        Dim access As New GSDControl.GSDGlobal
        access.GGSDC.CommonConfig.ReadOnlyModeForCoder = True
        Assert.True(Aut.InitSale(), Aut.GetLastError())
        KioskFixture.Sell(product)
        Dim blank As String = Directory.GetFiles(Path.GetDirectoryName(card), "*.card").Single(Function(c) c <> card)
        Assert.DoesNotContain(File.ReadAllLines(blank), Function(l) l.StartsWith("Layer="))
    End Sub
End Class
