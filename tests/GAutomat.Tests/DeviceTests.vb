''' <summary>
''' The kiosk's fiscal printer (its journal file) through the shift, and a barcode read at the
''' kiosk (the access-control server stand-in's permission store), on the example kiosk's data.
''' </summary>
Public Class DeviceTests
    ''' <summary>
    ''' Checks that the fiscal device's shift-open, shift-close and end-of-day calls each append one
    ''' line to its journal file. The test counts only the lines added after those already present.
    ''' It also checks barcode reading against the server's permission file: a known code returns
    ''' its permission and an unknown one is refused.
    ''' </summary>
    Private ReadOnly Aut As GAut = KioskFixture.Aut

    <Fact>
    Public Sub FiscalDeviceOpensTheShiftOfTheCashDeskClosesItAndEndsTheDay()
        Dim journal As String = Path.Combine(KioskFixture.Work, "fiscal-journal.txt")
        ' Lines already in the journal are counted so that only this test's three lines are
        ' checked; if there is no file, the count is 0.
        Dim before As Integer = If(File.Exists(journal), File.ReadAllLines(journal).Length, 0)
        ' The shift reference is trimmed because the first journal line must end with it exactly.
        Dim shift As String = CStr(KioskFixture.Query("GSale", "SELECT InternalRef FROM ""SKI-AUT-KIOSK-K1"".SCashState").Rows(0)(0)).Trim()
        Dim fiscal As SkiData.FiscalDevices.IFiscalDevice = Aut.GetFiscalDeviceFromG7Config()
        Assert.True(Aut.FiscalDeviceOpenShift(fiscal), Aut.GetLastError())
        Assert.True(Aut.FiscalDeviceCloseShift(fiscal), Aut.GetLastError())
        Assert.True(Aut.FiscalDeviceEndOfDay(fiscal), Aut.GetLastError())
        Dim lines As String() = File.ReadAllLines(journal).Skip(before).ToArray()
        Assert.Equal(3, lines.Length)
        Assert.EndsWith(" shift=" & shift, lines(0))
        Assert.EndsWith(" SHIFT CLOSE", lines(1))
        Assert.EndsWith(" END OF DAY", lines(2))
    End Sub

    <Fact>
    Public Sub BarcodeIsReadWithItsPermissionAndAnUnknownOneRefused()
        ' PrepareKeyCard rewrites permissions.xml, so the barcode permission is added to a fresh
        ' store.
        KioskFixture.PrepareKeyCard()
        Dim server As New SDControlServer.PermissionServer(Path.Combine(KioskFixture.Work, "Devices", "permissions.xml"))
        ' The carrier id is BarcodeKind, then "-", then the code, which is what
        ' ReadBarcode("4711") is matched against.
        server.AddPermission(New SDControlServer.ServerPermission With {.DataCarrierId = GSDControl.DataCarrierIdView.BarcodeKind & "-4711", .CompanyCode = "SKI",
            .TicketCode = "KDAY", .TicketUsage = 1, .PriceGroupCode = "STD", .PriceGroupCompanyCode = "SKI", .ValidFrom = Today, .ValidTo = Today.AddDays(1).AddSeconds(-1), .Units = 1})
        Assert.True(Aut.InitSale(), Aut.GetLastError())
        Dim read As ReadKCView = Aut.ReadBarcode("4711", ELanguageAutomat.en)
        Assert.Equal(CheckKCStatus.Success, read.ReadStatus.Status)
        Assert.Equal({"KDAY"}, Array.ConvertAll(read.Permissions, Function(p) p.TicketCode))
        ' No permission exists for 4712, so the read fails with InvalidBarcode.
        Assert.Equal(CheckKCStatus.InvalidBarcode, Aut.ReadBarcode("4712", ELanguageAutomat.en).ReadStatus.Status)
        Aut.EndSale()
    End Sub
End Class
