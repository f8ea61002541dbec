' The automat is one per process: its tests run one after the other.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The example kiosk's try data (examples/GAutomatHost/setup.sh: company SKI, cash desk K1, two
''' price groups, three tickets, a scratch install folder), and the automat started on it as the
''' kiosk starts it: Init, then the shift opened. The automat keeps its state per process, so
''' every test works on this one automat, one after the other.
''' </summary>
Public Class KioskFixture
    Public Shared ReadOnly Aut As New GAut
    Public Shared ReadOnly Config As New GConfigAutomat
    Public Shared ReadOnly Work As String = Path.Combine(Path.GetTempPath(), "gautomat-tests" & Environment.GetEnvironmentVariable("PGPORT"))

    Shared Sub New()
        Setup("cards")
        Environment.SetEnvironmentVariable("GPATH", Work)
        Aut.SetSpecialFlags("K1", False, False, False)
        Assert.True(Aut.Init(False, True, Config), Aut.GetLastError())
        Assert.True(Aut.InitPrivilegeCards(True, True), Aut.GetLastError())
        Assert.True(Aut.OpenCashDesk(), Aut.GetLastError())
    End Sub

    ''' <summary>
    ''' Makes the example's try data of that mode (setup.sh) in the scratch install folder.
    ''' </summary>
    Public Shared Sub Setup(ByVal Mode As String)
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        While Not File.Exists(Path.Combine(root, "All.sln"))
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
        End While
        Dim run As Process = Process.Start(New ProcessStartInfo("bash", String.Format("""{0}"" ""{1}"" {2}", Path.Combine(root, "examples", "GAutomatHost", "setup.sh"), Work, Mode)) With {.UseShellExecute = False})
        run.WaitForExit()
        Assert.Equal(0, run.ExitCode)
    End Sub

    ''' <summary>
    ''' Puts a key card on the antenna's key detector holding one permission, a key card day pass
    ''' valid today whose pay-later account owes 2 units, as the access-control server holds it.
    ''' </summary>
    Public Shared Sub PrepareKeyCard()
        Dim devices As String = Path.Combine(Work, "Devices")
        File.WriteAllLines(Path.Combine(devices, "COM1.card"), {"SerialNumber=0A1B2C3D", "ChipId=7", "Layer=1;UP000001"})
        Dim store As New SDControlServer.ServerStore With {.LastNumber = 1}
        store.Permissions.Add(New SDControlServer.ServerPermission With {.Id = "UP000001", .SerialNumber = "PS000001", .DataCarrierId = "01-0A1B2C3D",
            .CompanyCode = "SKI", .TicketCode = "KDAY", .TicketUsage = 1, .PriceGroupCode = "STD", .PriceGroupCompanyCode = "SKI",
            .ValidFrom = Today, .ValidTo = Today.AddDays(1).AddSeconds(-1), .Units = 1, .Credit = -2})
        Using f As New FileStream(Path.Combine(devices, "permissions.xml"), FileMode.Create)
            Dim x As New Xml.Serialization.XmlSerializer(GetType(SDControlServer.ServerStore))
            x.Serialize(f, store)
        End Using
    End Sub

    ''' <summary>
    ''' The permissions the access-control server holds now.
    ''' </summary>
    Public Shared Function ServerPermissions() As List(Of SDControlServer.ServerPermission)
        Return New List(Of SDControlServer.ServerPermission)(New SDControlServer.PermissionServer(Path.Combine(Work, "Devices", "permissions.xml")).GetPermissions("01-0A1B2C3D"))
    End Function

    ''' <summary>
    ''' Sells the products (quantity 1 each) paid cash: basket, issue, transaction.
    ''' </summary>
    Public Shared Sub Sell(ByVal ParamArray Products() As GTicketInfo)
        For Each p As GTicketInfo In Products
            Assert.True(p.PrepareSale().ValidateSale(1, ""), Aut.GetLastError())
        Next
        Issue()
        Assert.True(Aut.WriteTransactionEx(EWriteTransactionMode.EWTM_Cash, ""), Aut.GetLastError())
        Aut.EndSale()
    End Sub

    ''' <summary>
    ''' Rows of a query on a database of db/odbc.ini; each ? takes the next value.
    ''' </summary>
    Public Shared Function Query(ByVal DSN As String, ByVal SQL As String, ByVal ParamArray Values() As Object) As DataTable
        Dim db As New GBasic.GMDB
        Assert.True(db.Init(DSN))
        Dim rows As DataTable = db.Query(SQL, Values)
        db.Dispose()
        Return rows
    End Function

    ''' <summary>
    ''' The price category of that code for a direct sale.
    ''' </summary>
    Public Shared Function Category(ByVal Code As String) As GPriceCategory
        Return Array.Find(Aut.GetPriceCategoriesFromContext(EContext.EContextCB), Function(c) c.Code = Code)
    End Function

    ''' <summary>
    ''' The product of a ticket code in a price category, priced for today.
    ''' </summary>
    Public Shared Function Product(ByVal Category As GPriceCategory, ByVal TicketCode As String, Optional ByRef WithLinks As Decimal = 0, Optional ByRef Unit As Decimal = 0) As GTicketInfo
        For i As Integer = 0 To Category.GetProductsCount() - 1
            Dim p As GTicketInfo = Category.GetProduct(i)
            If p IsNot Nothing AndAlso p.TicketCode = TicketCode Then
                Assert.True(p.GetPriceWithLinkTickets(Now, 1, WithLinks, Unit), Aut.GetLastError())
                Return p
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Issues every sale of the basket and waits for the print task.
    ''' </summary>
    Public Shared Sub Issue()
        For Each sale As GSaleInfo In Aut.GetSaleOperations()
            Dim state As EStatePrintTicket = sale.StartIssuing()
            Dim polls As Integer
            While state = EStatePrintTicket.EPrintingInProgress AndAlso polls < 300
                state = sale.UpdateIssuing()
                polls += 1
            End While
            Assert.Equal(EStatePrintTicket.EPrintingOK, state)
        Next
    End Sub
End Class
