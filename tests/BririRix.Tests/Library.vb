' The tests share the process's one export library (as a host does), so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The export library started as a host starts it (Init, Cashier, Company,
''' ConnectDBUnderCompany) under a company made for the run in the main database: its cashier
''' may update and takes export mails, its mail server is the SMTP sink below. Dates are read
''' and written day first, as the library writes them (en-GB).
''' </summary>
Public Class Library
    Public Shared ReadOnly Company As String = "E" & Now.ToString("HHmmssff")
    Public Shared ReadOnly Sink As New SmtpSink
    Public Shared ReadOnly Exp As GBririRix
    Public Shared ReadOnly Accounting As New GMDB
    Public Shared ReadOnly Invoicing As New GMDB
    Public Shared ReadOnly Client As New GMDB

    Shared Sub New()
        Globalization.CultureInfo.DefaultThreadCurrentCulture = New Globalization.CultureInfo("en-GB")
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.DefaultThreadCurrentCulture
        Dim Main As New GMDB
        Assert.True(Main.Init("GData") AndAlso Accounting.Init("GAccount") AndAlso Invoicing.Init("GInvoicing") AndAlso Client.Init("GGCLient"), GBGlobal.GB.Error.ToString())
        Assert.True(Main.ExecuteQuery("INSERT INTO TCurrency (Code, CompanyCode, Label, CodeAlpha) VALUES ('EUR', ?, 'Euro', 'EUR')", Company))
        Assert.True(Main.ExecuteQuery("INSERT INTO Config (Id, StartDate, EndDate, MainCurrency_Code, MainCurrency_CompanyCode) VALUES (1, ?, ?, 'EUR', ?) ON CONFLICT DO NOTHING", Today.AddMonths(-6), Today.AddMonths(6), Company))
        Assert.True(Main.ExecuteQuery("INSERT INTO Company (Code, Name, Mail, MailServerName, MailServerPort) VALUES (?, 'Test', 'export@test', '127.0.0.1', ?)", Company, Sink.Port))
        Assert.True(Main.ExecuteQuery("INSERT INTO Cashier (Code, CompanyCode, Name, Mail, ExportMailAlert) VALUES ('ADM', ?, 'Admin', 'adm@test', 3)", Company))
        Assert.True(Main.ExecuteQuery("INSERT INTO CashierRight (CompanyCode, Cashier_Code, RightCode) VALUES (?, 'ADM', 'SEUpdate')", Company))
        Exp = New BririRixGlobal().GGEXP
        Assert.True(Exp.Init(True), GBGlobal.GB.Error.ToString())
        Assert.True(GData.GDGlobal.GD.FindCompany(New GBString(Company), Exp.Company))
        Assert.True(GData.GDGlobal.GD.FindCashier(Exp.Company.Code, New GBString("ADM"), Exp.Cashier))
        Assert.True(Exp.ConnectDBUnderCompany(), GBGlobal.GB.Error.ToString())
    End Sub

    Public Shared Function Code(ByVal Prefix As String) As GBString
        Static n As Integer
        n += 1
        Return New GBString(Prefix & n)
    End Function
End Class

''' <summary>An SMTP server on 127.0.0.1 that keeps the mails it is sent (their raw text).</summary>
Public Class SmtpSink
    Public ReadOnly Mails As New List(Of String)
    Private ReadOnly Listener As New TcpListener(IPAddress.Loopback, 0)

    Public ReadOnly Property Port() As Integer
        Get
            Return CType(Listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Public Sub New()
        Listener.Start()
        Dim T As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        T.Start()
    End Sub

    Private Sub Serve()
        Do
            Using C As TcpClient = Listener.AcceptTcpClient(), S As NetworkStream = C.GetStream(),
                  R As New IO.StreamReader(S), W As New IO.StreamWriter(S) With {.AutoFlush = True, .NewLine = vbCrLf}
                W.WriteLine("220 sink")
                Dim Mail As New Text.StringBuilder
                Do
                    Dim Line As String = R.ReadLine()
                    If Line Is Nothing OrElse Line.ToUpper().StartsWith("QUIT") Then W.WriteLine("221 bye") : Exit Do
                    If Line.ToUpper().StartsWith("DATA") Then
                        W.WriteLine("354 go")
                        Line = R.ReadLine()
                        Do While Line IsNot Nothing AndAlso Line <> "."
                            Mail.AppendLine(Line)
                            Line = R.ReadLine()
                        Loop
                        SyncLock Mails
                            Mails.Add(Mail.ToString())
                        End SyncLock
                        Mail.Clear()
                    End If
                    W.WriteLine("250 ok")
                Loop
            End Using
        Loop
    End Sub
End Class
