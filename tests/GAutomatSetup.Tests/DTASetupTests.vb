' The set-up works on the process's databases and settings: its tests run one after the other.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The kiosk's DTA set-up through GDTAConfigurator, in the order of the example kiosk's set-up
''' command (examples/GAutomatHost/KioskSetup.vb). Each test starts on a new kiosk: the scratch
''' install folder of setup.sh "setup" (the DTA access control, the contractor's catalogue file),
''' a new model, a virtual ticket printer and the contractor's service read with the sale channel.
''' </summary>
Public Class DTASetupTests
    Implements IDisposable

    ''' <summary>
    ''' PGPORT is part of the folder name, so runs against different database ports use different
    ''' install folders.
    ''' </summary>
    Private ReadOnly Work As String = Path.Combine(Path.GetTempPath(), "gautomat-setup-tests" & Environment.GetEnvironmentVariable("PGPORT"))
    Private ReadOnly CatalogueFile As String = Path.Combine(Work, "Devices", "catalogue.xml")
    Private ReadOnly Devices As New DeviceConfig With {.PrinterType = EAutPrinterType.EPTVirtualPrinter}
    Private ReadOnly Channel As New SaleChannelConfig("RES", "kiosk", "secret", CatalogueFile, False, "Kiosk 1", "", False)
    Private ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' The constructor fills Catalogs through GetCatalogInfos. CataloguesAreListedAndPutOnSale
    ''' checks it there, and the partial test file fills it again.
    ''' </summary>
    Private Catalogs As Catalog()

    Public Sub New()
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        ' The loop climbs from the test binaries' folder to the folder holding All.sln, where the
        ' examples folder with setup.sh lives.
        While Not File.Exists(Path.Combine(root, "All.sln"))
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
        End While
        ' The script path and the work folder are each wrapped in quotes, so a path with spaces
        ' reaches bash as one argument.
        Dim setup As Process = Process.Start(New ProcessStartInfo("bash", String.Format("""{0}"" ""{1}"" setup", Path.Combine(root, "examples", "GAutomatHost", "setup.sh"), Work)) With {.UseShellExecute = False})
        setup.WaitForExit()
        Assert.Equal(0, setup.ExitCode)
        ' GPATH is set to the scratch folder after setup.sh has filled it. The files the
        ' configurator writes are then found under Work, where the device test reads them.
        Environment.SetEnvironmentVariable("GPATH", Work)
        ' The handler collects the import messages in Messages, which
        ' ImportWritesTheCatalogueAndSetsUpTheCentralCashDesk searches.
        AddHandler GDTAConfigurator.ImportEvent, AddressOf Messages.Add
        ' The steps run in the order of the set-up command: new model, then device config, then
        ' the catalogue list. A failing step stops the constructor with the configurator's last
        ' error.
        Assert.True(GDTAConfigurator.CreateModel(), GDTAConfigurator.GetLastError())
        Assert.True(GDTAConfigurator.ChangeDeviceConfig(Devices, False), GDTAConfigurator.GetLastError())
        Assert.Equal(GDTAConfigurator.GetCatalogInfosStatusEnum.Success, GDTAConfigurator.GetCatalogInfos(Channel, Catalogs))
    End Sub

    ''' <summary>
    ''' Leaves the databases empty, as the model is: the other programs' tests enter their own
    ''' rows (and import the same catalogue for their company).
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' AddressOf on the same list's Add makes a delegate equal to the one added in the
        ' constructor, so this detaches it. Without it, the shared event would keep feeding the
        ' lists of finished test instances.
        RemoveHandler GDTAConfigurator.ImportEvent, AddressOf Messages.Add
        For Each dsn As String In {"GData", "GACDTA"}
            Using db As New GBasic.GMDB
                Assert.True(db.Init(dsn))
                For Each table As DataRow In db.Query("SELECT tablename FROM pg_tables WHERE schemaname = 'public'", New Object() {}).Rows
                    db.ExecuteQuery("TRUNCATE TABLE " & CStr(table(0)), New Object() {})
                Next
            End Using
        Next
    End Sub

    ''' <summary>
    ''' The first value of a query on a database of db/odbc.ini; each ? takes the next value.
    ''' </summary>
    Private Shared Function Scalar(ByVal DSN As String, ByVal SQL As String, ByVal ParamArray Values() As Object) As Object
        Using db As New GBasic.GMDB
            Assert.True(db.Init(DSN))
            ' Only the first column of the first row is returned. A query that returns no row
            ' throws.
            Return db.Query(SQL, Values).Rows(0)(0)
        End Using
    End Function

    <Fact>
    Public Sub CreateModelEmptiesTheDatabasesAndSeedsTheKiosksCompany()
        ' Importing first puts tickets and catalogue rows in both databases. The second
        ' CreateModel must then clear them.
        Assert.True(GDTAConfigurator.Import(False, Devices, Channel, False), GDTAConfigurator.GetLastError())
        Assert.True(GDTAConfigurator.CreateModel(), GDTAConfigurator.GetLastError())
        ' string_agg joins every company code. The result 00001 shows exactly one company is left
        ' after CreateModel.
        Assert.Equal("00001", Scalar("GData", "SELECT string_agg(Code, ',') FROM Company"))
        ' The central cash desk gets this machine's name as its lock key.
        Assert.Equal(Environment.MachineName, Scalar("GData", "SELECT LockKey FROM CashDesk WHERE Central"))
        Assert.Equal(0L, Scalar("GData", "SELECT COUNT(*) FROM Ticket"))
        Assert.Equal(0L, Scalar("GACDTA", "SELECT COUNT(*) FROM ContractorCatalogue"))
    End Sub

    <Fact>
    Public Sub ChangeDeviceConfigWritesThePrinterAndItsKeyDetector()
        Dim evolis As New DeviceConfig With {.PrinterType = EAutPrinterType.EPTEvolisSB, .SerialPortKeyDetector = 3, .EvolisKDModel = EvoKDModel.KDGate}
        Assert.True(GDTAConfigurator.ChangeDeviceConfig(evolis, True), GDTAConfigurator.GetLastError())
        ' The season code is the value after Code= in GBasic.ini. The device file is stored under
        ' LocalIni in a folder of that name.
        Dim season As String = File.ReadAllLines(Path.Combine(Work, "ini", "GBasic.ini")).First(Function(l) l.StartsWith("Code=")).Substring(5)
        Dim devices As String() = File.ReadAllLines(Path.Combine(Work, "LocalIni", season, "GDevice.ini"))
        Assert.Contains("Type=13", devices)
        Assert.Contains("Param=LPT1,", devices)
        Dim evo As String() = File.ReadAllLines(Path.Combine(Work, "LocalIni", "GEvoSB.ini"))
        Assert.Contains("Port=3", evo)
        Assert.Contains("KDModel=1", evo)
        Assert.Contains("ReadOnlyModeForCoder=1", File.ReadAllLines(Path.Combine(Work, "ini", "GSDControl.ini")))

        ' An unsupported printer type makes ChangeDeviceConfig return False, with the reason in
        ' GetLastError.
        Assert.False(GDTAConfigurator.ChangeDeviceConfig(New DeviceConfig With {.PrinterType = EAutPrinterType.EPTIER512}, False))
        Assert.Contains("PrinterType not supported", GDTAConfigurator.GetLastError())
    End Sub

    <Fact>
    Public Sub CheckImportNeededAsksTheContractorsService()
        ' On a new model nothing has been imported yet, so the contractor's service reports an
        ' import as needed.
        Assert.Equal(GDTAConfigurator.CheckImportNeededEnum.ImportNeeded, GDTAConfigurator.CheckImportNeeded())

        Dim doc As New Xml.XmlDocument
        doc.Load(CatalogueFile)
        Dim currencies As Xml.XmlNode = doc.SelectSingleNode("//Contractor/SupportedCurrencies")
        ' Removing SupportedCurrencies from the catalogue file makes the check end in ErrorOccured
        ' with a message naming the missing currency.
        currencies.ParentNode.RemoveChild(currencies)
        doc.Save(CatalogueFile)
        Assert.Equal(GDTAConfigurator.CheckImportNeededEnum.ErrorOccured, GDTAConfigurator.CheckImportNeeded())
        Assert.Contains("The contractor has no supported currency", GDTAConfigurator.GetLastError())

        ' With the catalogue file gone, the check reports ErrorConnectionConcentrator instead of
        ' ErrorOccured.
        File.Delete(CatalogueFile)
        Assert.Equal(GDTAConfigurator.CheckImportNeededEnum.ErrorConnectionConcentrator, GDTAConfigurator.CheckImportNeeded())
    End Sub

    <Fact>
    Public Sub ImportWritesTheCatalogueAndSetsUpTheCentralCashDesk()
        Assert.True(GDTAConfigurator.Import(False, Devices, Channel, True), GDTAConfigurator.GetLastError())
        Assert.Contains("Import of contractor Alpine Lifts", Messages)
        ' In LIKE the underscore matches one character, so WIN|PC_ counts the catalogue's price
        ' categories with a one-character suffix. There are 2.
        Assert.Equal(2L, Scalar("GData", "SELECT COUNT(*) FROM PriceGroup WHERE ExternalRef LIKE ?", "WIN|PC_"))
        Assert.Equal(6L, Scalar("GData", "SELECT COUNT(*) FROM Ticket WHERE Valid AND ExternalRef LIKE ?", "WIN|%"))
        Assert.Equal("00000 True", Scalar("GData", "SELECT AutomatCaskDeskModelCode || ' ' || CASE WHEN AutomatForceDeposit THEN 'True' ELSE 'False' END FROM CashDesk WHERE Central"))
        ' After a successful import, the same catalogue version reads as UpToDate.
        Assert.Equal(GDTAConfigurator.CheckImportNeededEnum.UpToDate, GDTAConfigurator.CheckImportNeeded())

        ' The same catalogue version again: nothing to do; after a reset of the inventory: all of it.
        Assert.True(GDTAConfigurator.Import(False, Devices, Channel, False), GDTAConfigurator.GetLastError())
        Assert.True(GDTAConfigurator.Import(True, Devices, Channel, False), GDTAConfigurator.GetLastError())
        ' The count has no Valid filter. Six tickets after a reset and full re-import shows the
        ' earlier rows were not kept alongside new ones.
        Assert.Equal(6L, Scalar("GData", "SELECT COUNT(*) FROM Ticket"))
    End Sub

    <Fact>
    Public Sub CataloguesAreListedAndPutOnSale()
        ' Before any import, a catalogue shows only its own name.
        Assert.Equal("[Winter] (WIN)", String.Join(";", Catalogs.Select(Function(c) c.ToString())))
        Assert.True(GDTAConfigurator.Import(False, Devices, Channel, False), GDTAConfigurator.GetLastError())
        Assert.True(GDTAConfigurator.SetCatalogsEnabledForSale({}))
        ' After import, the contractor's name is prefixed to the catalogue name. An empty list
        ' turns sale off for every catalogue.
        Assert.Equal("[Alpine Lifts-Winter] (WIN) False", String.Join(";", GDTAConfigurator.GetCatalogs().Select(Function(c) c.ToString() & " " & c.SaleEnabled)))
        Assert.True(GDTAConfigurator.SetCatalogsEnabledForSale({"WIN"}))
        Assert.True(GDTAConfigurator.GetCatalogs().Single().SaleEnabled)
    End Sub

    <Fact>
    Public Sub GetSaleChannelConfigNeedsTheCompanysDTAOption()
        ' The new model's company has no DTA option, and GetSaleChannelConfig returns Nothing
        ' rather than a config.
        Assert.Null(GDTAConfigurator.GetSaleChannelConfig())
    End Sub
End Class
