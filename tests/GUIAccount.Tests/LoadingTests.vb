''' <summary>
''' Loading the sale shifts into accounting: the unattended daily run (GUIAccount.exe company
''' accdate=N) and the day detail of the loading calendar (frmDateLoading).
''' </summary>
Public Class LoadingTests

    <Fact>
    Public Sub TheUnattendedRunLoadsYesterdaysShiftsAndLogsThem()
        Dim Shifts As New List(Of String)
        ' Each SaleShift call opens a new desk and returns its own reference, so the two
        ' references can be compared with the loaded ones as sorted lists.
        Run(Sub() Shifts.AddRange({SaleShift(Today.AddDays(-1)), SaleShift(Today.AddDays(-1))}))
        ' The program runs as a separate process on a copied install, so its work is checked only
        ' through the log text that RunUnattended returns.
        Dim Log As String = RunUnattended(Company, "accdate=-1")
        Run(Sub()
                Assert.Equal(Shifts.OrderBy(Function(S) S), Loaded(Today.AddDays(-1)).OrderBy(Function(S) S))
                ' The message must be followed by the count 2, one for each shift written above.
                Assert.Contains(GGlobal.MMessage.FindMessage(4, 15) & "2", Log)
                ' The company names no mail sender: no mail, and the log says why.
                Assert.Contains(GGlobal.MMessage.FindMessage(86, 2), Log)
            End Sub)
    End Sub

    <Fact>
    Public Sub UnderTheFrenchFiscalRuleAValidatedDayStopsTheUnattendedRun()
        Dim Day As Date = Today.AddDays(-3)
        Dim Late As String = Nothing
        Dim Main As New GMDB
        Run(Sub()
                Dim Shifts As New GSale.GCollectionGSCashState, FileName As String = Nothing
                Dim GA As GAccount.GGAccount = UpgradeSupport.GAccountGAGlobal_definst.GA
                SaleShift(Day)
                Dim SCS As New GSale.GSCashState
                ' The shift is read back as that day's first sale cash state and added to a
                ' collection keyed by its reference, the form LoadSCashStates takes.
                Assert.True(UpgradeSupport.GSaleGSLGlobal_definst.GSL.FindFirstSCashStateWithDate(New GBString(Company), New GBDate(Day), True, FileName, SCS))
                Shifts.Add(SCS, SCS.InternalRef.Value)
                Dim Counts(4) As Integer
                ' The five counters are not checked afterwards; only the load's success is
                ' asserted before the day is validated.
                Assert.True(GA.LoadSCashStates(Shifts, False, Counts(0), Counts(1), Counts(2), Counts(3), Counts(4)))
                Assert.True(GA.ValidateDay(New GBString(Company), New GBDate(Day)))
                Late = SaleShift(Day)
                Assert.True(Main.Init("GData"))
            End Sub)
        ' The rule is the station's setting (Config): set for this run, then as it was.
        Dim RS As GMDBResultSet = Nothing, N As Integer
        ' N tells whether a Config row 1 already existed, so the Finally block either deletes the
        ' row it added or puts back the saved flag.
        Assert.True(Main.ExecuteQueryWithResult("SELECT FrenchFiscalRule FROM Config WHERE Id=1", RS, N))
        Dim Before As Boolean = N > 0 AndAlso CBool(RS.rdoColumns(0).Value)
        Assert.True(Main.ExecuteQuery("INSERT INTO Config (Id, StartDate, EndDate, FrenchFiscalRule) VALUES (1, ?, ?, true) ON CONFLICT (Id) DO UPDATE SET FrenchFiscalRule=true",
                                      Today.AddDays(-60), Today.AddDays(60)))
        Dim Log As String
        Try
            ' The Try/Finally restores the station's setting even when the run fails or times out.
            Log = RunUnattended(Company, "accdate=-3")
        Finally
            If N = 0 Then Main.ExecuteQuery("DELETE FROM Config WHERE Id=1") Else Main.ExecuteQuery("UPDATE Config SET FrenchFiscalRule=? WHERE Id=1", Before)
        End Try
        Assert.Contains("Journée validée", Log)
        ' Only the late shift is checked, because the first one was loaded before the day was
        ' validated.
        Run(Sub() Assert.DoesNotContain(Late, Loaded(Day)))
    End Sub

    <Fact>
    Public Sub TheDayDetailLoadsTheDaysShiftsAndUnloadsTheChosenOne()
        ' Each test uses its own day offset, so Loaded on this day sees only the two shifts
        ' written here.
        Dim Day As Date = Today.AddDays(-5)
        Run(Sub()
                MainWindow()
                SaleShift(Day)
                SaleShift(Day)
                Dim Detail As New frmDateLoading With {.LoadingUnloadingAllowed = True}
                Detail.Day.Value = Day
                Detail.Show()
                Assert.True(Detail.cmdLoad.Enabled)
                Answering(Sub() Detail.cmdLoad.PerformClick())
                Assert.Equal(2, Loaded(Day).Count)

                ' The user ticks the first loaded shift, then unloads.
                Dim View As DataGridView = Detail.List.Controls.OfType(Of DataGridView)().Single()
                ' With the current cell on column 0, writing True ticks the first loaded shift for
                ' unloading, which is what enables cmdUnload.
                View.CurrentCell = View(0, 0)
                View(0, 0).Value = "True"
                Assert.True(Detail.cmdUnload.Enabled)
                Answering(Sub() Detail.cmdUnload.PerformClick())
                Assert.Equal(1, Loaded(Day).Count)
                Detail.cmdClose.PerformClick()
                Assert.Equal(1S, Detail.State)
            End Sub)
    End Sub
End Class
