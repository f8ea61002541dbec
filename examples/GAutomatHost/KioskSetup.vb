''' <summary>
''' The kiosk's DTA set-up (GAutomatHost - setup &lt;catalogue file&gt;), as the kiosk's set-up does
''' it through GDTAConfigurator before the kiosk starts: a new model, the devices (a one-stack
''' CO Unlimited ticket printer and key card encoder), the contractor's catalogues, the check, the
''' import, the check again, the catalogues put on sale and the sale channel read back. The
''' contractor's service is the catalogue file. The importer's messages are printed as they come.
''' </summary>
Module KioskSetup
    Private Sub Check(ByVal ok As Boolean, ByVal what As String)
        If Not ok Then Throw New ApplicationException(what & ": " & GDTAConfigurator.GetLastError())
    End Sub

    Private Sub Show(ByVal message As String)
        Console.WriteLine("  " & message)
    End Sub

    Sub Run(ByVal catalogueFile As String)
        AddHandler GDTAConfigurator.ImportEvent, AddressOf Show
        Check(GDTAConfigurator.CreateModel(), "CreateModel")
        Console.WriteLine("model created")
        Dim devices As New DeviceConfig With {.PrinterType = EAutPrinterType.EPTCoUnlimited1S}
        Check(GDTAConfigurator.ChangeDeviceConfig(devices, False), "ChangeDeviceConfig")
        Dim channel As New SaleChannelConfig("RES", "kiosk", "secret", catalogueFile, False, "Kiosk 1", "", False)
        Dim catalogs As Catalog() = Nothing
        Console.WriteLine("catalogues: {0} {1}", GDTAConfigurator.GetCatalogInfos(channel, catalogs), String.Join(", ", Array.ConvertAll(If(catalogs, {}), Function(c) c.ToString())))
        Console.WriteLine("check: {0}", GDTAConfigurator.CheckImportNeeded())
        Check(GDTAConfigurator.Import(False, devices, channel, False), "Import")
        Console.WriteLine("check again: {0}", GDTAConfigurator.CheckImportNeeded())
        catalogs = GDTAConfigurator.GetCatalogs()
        Check(catalogs IsNot Nothing AndAlso GDTAConfigurator.SetCatalogsEnabledForSale(Array.ConvertAll(catalogs, Function(c) c.Id)), "SetCatalogsEnabledForSale")
        For Each c As Catalog In GDTAConfigurator.GetCatalogs()
            Console.WriteLine("catalogue {0} on sale: {1}", c, c.SaleEnabled)
        Next
        ShowChannel()
    End Sub

    ''' <summary>
    ''' The sale channel read back (GAutomatHost - channel): only a company that holds the DTA
    ''' control option (a CompanyOption row "SDTAControl") gets it.
    ''' </summary>
    Sub ShowChannel()
        Dim read As SaleChannelConfig = GDTAConfigurator.GetSaleChannelConfig()
        Console.WriteLine("sale channel: {0}", If(read Is Nothing, "none (the company does not hold the DTA control option)", read.ToExtendedString()))
    End Sub
End Module
