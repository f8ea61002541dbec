<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The accounting program of a station of its own (db/gdata.sql, gsale.sql, gaccount.sql): company
''' Company without licence dongle and DongleCompany with one, each with an admin (and super admin)
''' ADM and a cashier USR, password pw, with the accounting rights. Its windows run on one thread of
''' their own, as the program runs them, in French (the dates it shows and reads are dd/MM/yyyy).
''' </summary>
Friend Module Station
    Public ReadOnly Company As String = "A" & Now.ToString("HHmmssff")
    Public ReadOnly DongleCompany As String = "B" & Now.ToString("HHmmssff")
    Private ReadOnly Work As New BlockingCollection(Of Action)
    Private ReadOnly Worker As Thread = StartWorker()
    Private Started As Boolean
    Private DeskNumber As Integer

    Private Function StartWorker() As Thread
        Dim T As New Thread(Sub()
                                Thread.CurrentThread.CurrentCulture = New CultureInfo("fr-FR")
                                For Each A As Action In Work.GetConsumingEnumerable()
                                    A()
                                Next
                            End Sub)
        T.SetApartmentState(ApartmentState.STA)
        T.IsBackground = True
        T.Start()
        Return T
    End Function

    ''' <summary>Does Body on the windows' thread, once the program has started (UI.Init).</summary>
    Public Sub Run(ByVal Body As Action)
        Dim Failure As ExceptionDispatchInfo = Nothing
        Using Done As New ManualResetEventSlim
            Work.Add(Sub()
                         Try
                             Start()
                             Body()
                         Catch ex As Exception
                             Failure = ExceptionDispatchInfo.Capture(ex)
                         End Try
                         Done.Set()
                     End Sub)
            Done.Wait()
        End Using
        If Failure IsNot Nothing Then Failure.Throw()
    End Sub

    Private Sub Start()
        If Started Then Exit Sub
        Dim Main As New GMDB
        Assert.True(Main.Init("GData"), GBGlobal.GB.Error.ToString())
        For Each Code As String In {Company, DongleCompany}
            Assert.True(Main.ExecuteQuery("INSERT INTO Company (Code, Name, WithDongle) VALUES (?, ?, ?)", Code, "Station " & Code, Code = DongleCompany))
            Assert.True(Main.ExecuteQuery("INSERT INTO Cashier (Code, CompanyCode, Name, Password, Admin, SuperAdmin) VALUES ('ADM', ?, 'Admin', 'pw', true, true), ('USR', ?, 'User', 'pw', false, false)", Code, Code))
            For Each RightCode As String In {"SAccount", "SALoadUnLoad", "SAValidateDay", "SAReportAcc", "SAReportStat", "SAUpdateMoreInfo"}
                Assert.True(Main.ExecuteQuery("INSERT INTO CashierRight (CompanyCode, Cashier_Code, RightCode) VALUES (?, 'ADM', ?), (?, 'USR', ?)", Code, RightCode, Code, RightCode))
            Next
        Next
        ' Serial numbers of the tickets: a personal more-info.
        Assert.True(Main.ExecuteQuery("INSERT INTO MoreInfo (CompanyCode, Code, Label, Type, PersonalData) VALUES (?, 'CTNUM', 'Serial', 0, true)", Company))
        GGlobal.UI = New GGUIAccount()
        Assert.True(GGlobal.UI.Init(False), GBGlobal.GB.Error.ToString())
        ' Accounting, as a login opens it: the tests read it before any login.
        Assert.True(UpgradeSupport.GAccountGAGlobal_definst.GA.Init(New GBString(Company)), GBGlobal.GB.Error.ToString())
        Started = True
    End Sub

    ''' <summary>
    ''' Logs in through frmConnect as a user types it: the dialog's result, Nothing while it stays
    ''' open for another try (then closed); Boxes counts the messages it showed.
    ''' </summary>
    Public Function Login(ByVal CompanyCode As String, ByVal User As String, ByVal Password As String, Optional ByRef Boxes As Integer = 0) As DialogResult?
        Dim Dialog As New frmConnect()
        Dialog.Show()
        Dialog.GComboExp.BoundText = CompanyCode
        Dialog.mskUserCode.Text = User
        Dialog.mskPassword.Text = Password
        Boxes = Answering(Sub() Dialog.cmdOK.PerformClick())
        If Dialog.Visible Then
            Dialog.Close()
            Return Nothing
        End If
        Return Dialog.DialogResult
    End Function

    ''' <summary>The main window of the admin of Company, as the program opens it after the login.</summary>
    Public Function MainWindow() As frmAccount
        Assert.Equal(DialogResult.OK, Login(Company, "ADM", "pw"))
        If GGlobal.mdiMainForm Is Nothing Then
            GGlobal.mdiMainForm = New frmAccount()
            GGlobal.mdiMainForm.Show()
        End If
        Return GGlobal.mdiMainForm
    End Function

    ''' <summary>Does Action while answering each message box or dialog it opens; how many it opened.</summary>
    Public Function Answering(ByVal Action As Action, Optional ByVal Answer As DialogResult = DialogResult.Yes) As Integer
        Dim Count As Integer
        Dim Open As List(Of Form) = Application.OpenForms.Cast(Of Form)().ToList()
        Using Tick As New System.Windows.Forms.Timer With {.Interval = 200}
            AddHandler Tick.Tick, Sub()
                                      For Each Box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(F) F.Modal AndAlso Not Open.Contains(F)).ToList()
                                          Box.DialogResult = Answer
                                          Count += 1
                                      Next
                                  End Sub
            Tick.Start()
            Action()
        End Using
        Return Count
    End Function

    ''' <summary>
    ''' A closed sale shift of a new cash desk on Day, as the sale automat writes it (lib/GSale):
    ''' two tickets sold for 24 with their serial numbers SN1, SN2 (more-info CTNUM), paid cash.
    ''' Its reference.
    ''' </summary>
    Public Function SaleShift(ByVal Day As Date) As String
        Dim GSL As GSale.GGSale = UpgradeSupport.GSaleGSLGlobal_definst.GSL
        Dim Code As New GBString(Company)
        DeskNumber += 1
        With GSL.SCashState
            .CompanyCode.Value = Company
            .UserCode.Value = "USR"
            .CashDeskModelCode.Value = "M1"
            .CashDeskCode.Value = "T" & DeskNumber
            Assert.True(GSL.CreateCurrentSCashState(Code, .UserCode, .CashDeskModelCode, .CashDeskCode), GBGlobal.GB.Error.ToString())
        End With
        Assert.True(GSL.BeginTransaction())
        Operation(GSale.EOperation.TRANSACTION, 1, 0, 0).AddNew()
        Dim Sale As GSale.GSOperation = Operation(GSale.EOperation.OpeSale, 2, 2, 24)
        Assert.True(Sale.AddNew())
        For i As Integer = 1 To 2
            Dim Serial As New GSale.GSSaleMoreInfo
            Serial.Code.Value = "CTNUM"
            Serial.Info.Value = "SN" & i
            Serial.NumOrder = i
            Serial.Quantity = 1
            Assert.True(Sale.AddNewSSaleMoreInfo(Serial))
        Next
        Assert.True(Operation(GSale.EOperation.PAYMENT, 3, 0, 24).AddNew())
        GSL.SCashState.NumLastTicket = 2
        Assert.True(GSL.SCashState.UpdateSignature() AndAlso GSL.SCashState.Update(False))
        Assert.True(GSL.EndTransaction(True))
        Dim Ref As String = GSL.SCashState.InternalRef.Value
        GSL.SCashState.Status = GSale.ECashStateStatus.CLOSED
        Assert.True(GSL.StopCashDesk(New GBDate(Day), True), GBGlobal.GB.Error.ToString())
        Return Ref
    End Function

    Private Function Operation(ByVal Type As GSale.EOperation, ByVal Ref As Integer, ByVal Quantity As Integer, ByVal Amount As Double) As GSale.GSOperation
        Dim Ope As New GSale.GSOperation
        Ope.CompanyCode.Value = Company
        Ope.OperationType = Type
        Ope.TransactionCode = 1
        Ope.InternalRef = Ref
        Ope.TicketCode.Value = "AD"
        Ope.Quantity = Quantity
        Ope.TicketPrice.Value = Amount / Math.Max(Quantity, 1)
        Ope.Amount.Value = Amount
        Ope.TaxRate.Value = 20
        Ope.PaymentTypeCode.Value = If(Type = GSale.EOperation.PAYMENT, "CASH", "")
        Return Ope
    End Function

    ''' <summary>Loads the shifts of Day through the day detail of the loading calendar, as the user does.</summary>
    Public Sub LoadDay(ByVal Day As Date)
        Dim Detail As New frmDateLoading With {.LoadingUnloadingAllowed = True}
        Detail.Day.Value = Day
        Detail.Show()
        Answering(Sub() Detail.cmdLoad.PerformClick())
        Detail.Close()
    End Sub

    ''' <summary>The references of the company's accounting cash states of Day.</summary>
    Public Function Loaded(ByVal Day As Date) As List(Of String)
        Dim GA As GAccount.GGAccount = UpgradeSupport.GAccountGAGlobal_definst.GA
        Dim Refs As New List(Of String)
        Dim CS As New GAccount.GCashState
        Dim Found As Boolean = GA.FindFirstCashState(New GBString(Company), New GBDate(Day), CS)
        While Found
            Refs.Add(CS.InternalRef.Value)
            CS = New GAccount.GCashState
            Found = GA.FindNextCashState(New GBString(Company), New GBDate(Day), CS)
        End While
        Return Refs
    End Function

    ''' <summary>
    ''' Runs GUIAccount.exe unattended with Args, on a copy of the install folder whose season holds
    ''' today; the text of the log it wrote.
    ''' </summary>
    Public Function RunUnattended(ByVal ParamArray Args() As String) As String
        Dim Install As String = Path.Combine(Path.GetTempPath(), "GUIAccount.Tests." & Guid.NewGuid().ToString("N"))
        Dim Source As String = Environment.GetEnvironmentVariable("GPATH")
        For Each F As String In Directory.GetFiles(Source, "*", SearchOption.AllDirectories)
            Dim Target As String = Path.Combine(Install, F.Substring(Source.Length).TrimStart("/"c))
            Directory.CreateDirectory(Path.GetDirectoryName(Target))
            File.Copy(F, Target)
        Next
        File.WriteAllText(Path.Combine(Install, "ini", "GBasic.ini"), "[Season]" & vbLf & "Code=T" & vbLf & "Label=Test" & vbLf &
                          "StartDate=" & Today.AddDays(-60).ToString("dd/MM/yyyy") & vbLf & "EndDate=" & Today.AddDays(60).ToString("dd/MM/yyyy") & vbLf)
        Dim Start As New ProcessStartInfo("mono", """" & New Uri(GetType(GGUIAccount).Assembly.CodeBase).LocalPath & """ " & String.Join(" ", Args))
        Start.UseShellExecute = False
        Start.EnvironmentVariables("GPATH") = Install
        Start.EnvironmentVariables("LANG") = "fr_FR.UTF-8"
        Try
            Using P As Process = Process.Start(Start)
                Assert.True(P.WaitForExit(120000))
            End Using
            Dim Logs As String() = Directory.GetFiles(Path.Combine(Install, "History", "LoadShift"), "log.txt", SearchOption.AllDirectories)
            Return File.ReadAllText(Logs.Single())
        Finally
            Directory.Delete(Install, True)
        End Try
    End Function

    ''' <summary>Does Open while Act answers the first dialog of type T that it opens, then closes that dialog if Act left it open.</summary>
    Public Sub OnDialog(Of T As Form)(ByVal Act As Action(Of T), ByVal Open As Action)
        Using Tick As New System.Windows.Forms.Timer With {.Interval = 200}
            AddHandler Tick.Tick, Sub()
                                      Dim Dialog As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(F) F.Visible)
                                      If Dialog Is Nothing Then Exit Sub
                                      Tick.Stop()
                                      Act(Dialog)
                                      If Dialog.Visible Then Dialog.Close()
                                  End Sub
            Tick.Start()
            Open()
        End Using
    End Sub

    ''' <summary>Raises the form's Activated, as a window manager does when it gets the focus (Xvfb runs none).</summary>
    Public Sub Activated(ByVal Window As Form)
        GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Window, {EventArgs.Empty})
    End Sub

    ''' <summary>The rows of the report the renderer showed last.</summary>
    Public Function Report() As DataTable
        Dim Viewer As GUI.GReportViewer = Application.OpenForms.OfType(Of GUI.GReportViewer)().Last()
        Return CType(Viewer.Controls.OfType(Of DataGridView)().Single().DataSource, DataTable)
    End Function
End Module
