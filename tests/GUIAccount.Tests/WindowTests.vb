''' <summary>
''' The report windows and the loading calendar as the main window's menus open them: a book run
''' and its model saved and opened again from the model list, a single-shot report, the Test
''' menu's self-test, the month calendar's validations, and the books' criteria grids and models
''' on input that once failed them.
''' </summary>
Public Class WindowTests

    ''' <summary>
    ''' Does Body with the station's season (its configuration) on the month of Day, the active
    ''' season running from that month to today, and the French fiscal rule as given; then puts them back.
    ''' </summary>
    Private Shared Sub InSeason(ByVal Day As Date, ByVal FrenchFiscalRule As Boolean, ByVal Body As Action)
        Dim Config As GData.GDConfig = UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig, GB As GGBasic = UpgradeSupport.GBasicGBGlobal_definst.GB
        ' All five settings are saved before any of them is changed, so the Finally block can
        ' restore them even if Body throws.
        Dim Before() As Date = {Config.StartDate.Value, Config.EndDate.Value, GB.SeasonStartDate, GB.SeasonEndDate}, Rule As Boolean = Config.FrenchFiscalRule
        ' The configured season covers exactly the month of Day: for 15/03 it runs from 01/03 to
        ' 31/03, because adding a month and then removing a day gives the month's last day.
        Config.StartDate.Value = New Date(Day.Year, Day.Month, 1)
        Config.EndDate.Value = Config.StartDate.Value.AddMonths(1).AddDays(-1)
        Config.FrenchFiscalRule = FrenchFiscalRule
        GB.SeasonStartDate = Config.StartDate.Value
        ' The active season ends at today or at the month's end, whichever is later, so both Day
        ' and today fall inside it; for a day three months back, the end is today.
        GB.SeasonEndDate = If(Today > Config.EndDate.Value, Today, Config.EndDate.Value)
        Try
            Body()
        Finally
            Config.StartDate.Value = Before(0)
            Config.EndDate.Value = Before(1)
            GB.SeasonStartDate = Before(2)
            GB.SeasonEndDate = Before(3)
            Config.FrenchFiscalRule = Rule
        End Try
    End Sub

    <Fact>
    Public Sub ASaleBookRunsFromItsWindowAndItsModelOpensFromTheModelList()
        Dim Day As Date = Today.AddDays(-12)
        Run(Sub()
                Dim Main As frmAccount = MainWindow()
                SaleShift(Day)
                LoadDay(Day)
                InSeason(Day, False, Sub()
                                         Main.mnuSaleBookNew.PerformClick()
                                         Dim Book As mdiSaleBook = Application.OpenForms.OfType(Of mdiSaleBook)().Last()
                                         Book.mskDateDeb.Text = New GBDate(Day).DateFormatString()
                                         Book.mskDateEnd.Text = Book.mskDateDeb.Text
                                         ' Grouping by user puts the day's sales into one G1 row
                                         ' labelled with the cashier's code and name, and
                                         ' SaleShift writes every sale as USR for 24.
                                         Book.lstGrp1.BoundText = CStr(GReport.GDeclaration.ESaleBookGrpCriteria.ESBGUser)
                                         Book.cmdReport.PerformClick()
                                         ' Single fails when the group row is missing or repeated;
                                         ' with one shift on Day, the amount is that shift's 24.
                                         Assert.Equal(24.0, CDbl(Report().Select("RowType='G1' AND Group1='USR User'").Single()("SAmount")))
                                         SaveAsNewModel(Sub() Book.cmdSave.PerformClick(), "USERS", "By user")
                                         Book.Close()

                                         ' The model list opens through its menu, and its current
                                         ' model (the one just saved) is opened, so the window
                                         ' title then ends with the model code.
                                         OpenFromModelList(Of frmSaleBookList)(Main.mnuModelSaleBook)
                                         Dim Model As mdiSaleBook = Application.OpenForms.OfType(Of mdiSaleBook)().Last()
                                         Assert.EndsWith(" - USERS", Model.Text)
                                         ' The model brings back the period and the grouping, so
                                         ' the same 24 appears without setting them again.
                                         Model.cmdReport.PerformClick()
                                         Assert.Equal(24.0, CDbl(Report().Select("RowType='G1' AND Group1='USR User'").Single()("SAmount")))
                                         Model.Close()
                                     End Sub)
            End Sub)
    End Sub

    <Fact>
    Public Sub TheTicketNumberCheckFindsTheNumberSkippedBetweenTwoShifts()
        ' The accounting connection is opened on the test thread before Run and used inside it to
        ' rewrite ticket numbers after each load.
        Dim Day As Date = Today.AddDays(-14), Accounting As New GMDB
        Assert.True(Accounting.Init("GAccount"))
        Run(Sub()
                Dim Main As frmAccount = MainWindow()
                ' Each pass writes and loads one shift of two tickets and then sets its first
                ' ticket number: 1 gives tickets 1-2 and 4 gives tickets 4-5.
                For Each First As Integer In {1, 4}
                    Dim Ref As String = SaleShift(Day)
                    LoadDay(Day)
                    Assert.True(Accounting.ExecuteQuery("UPDATE SaleOperation SET NumFirstTicket=? WHERE CompanyCode=? AND CashState_InternalRef=?", First, Company, Ref))
                Next
                InSeason(Day, False, Sub()
                                         Main.mnuCheckTicketNumber.PerformClick()
                                         Dim Check As mdiCheckTicketNumber = Application.OpenForms.OfType(Of mdiCheckTicketNumber)().Last()
                                         Check.mskDateDeb.Text = New GBDate(Day).DateFormatString()
                                         Check.mskDateEnd.Text = Check.mskDateDeb.Text
                                         Check.cmdReport.PerformClick()
                                         Check.Close()
                                     End Sub)
                ' Tickets 1-2 and 4-5: number 3 is missing.
                Assert.Equal(1.0, CDbl(Report().Select("RowType='T'").Single()("Missing")))
            End Sub)
    End Sub

    <Fact>
    Public Sub TheTestMenuChecksTheGroupingsOfTheBooksOnTheirTestSeason()
        ' Day is a fixed date rather than one relative to today, for the test season the Test menu
        ' runs on, and its one shift provides the 24 that the log must show.
        Dim Day As New Date(2005, 1, 15)
        Dim Log As String = Path.GetFullPath("TestGReport.log")
        Run(Sub()
                Dim Main As frmAccount = MainWindow()
                SaleShift(Day)
                LoadDay(Day)
                Assert.Equal(1, Answering(Sub() Main.mnuTest.PerformClick()))
            End Sub)
        ' The sale book, the payment list and the cancel book, each checked in every grouping.
        Dim Lines As String() = File.ReadAllLines(Log)
        ' Lines containing " = " carry a total after the equals sign: 24 for the sale book, 24 for
        ' the payment list and 0 for the cancel book, in that order.
        Assert.Equal({"24", "24", "0"}, Lines.Where(Function(L) L.Contains(" = ")).Select(Function(L) L.Split("="c).Last().Trim()))
        ' Every other line is a grouping check and must end with OK.
        Assert.All(Lines.Where(Function(L) Not L.Contains(" = ")), Sub(L) Assert.EndsWith(" OK", L))
    End Sub

    <Fact>
    Public Sub TheMonthCalendarValidatesADayAndItsMonthThenUnvalidatesTheDay()
        ' Day lies three months back, in a month used by no other test; InSeason makes that month
        ' the station's season and stretches the active season to today.
        Dim Day As Date = Today.AddMonths(-3), Journal As New GMDB
        Run(Sub()
                Dim Main As frmAccount = MainWindow()
                SaleShift(Day)
                LoadDay(Day)
                ' With the French fiscal rule on, OnDialog waits for the calendar that mnuLoading
                ' opens, picks Day by its yyyyMMdd string, and validates first the day and then
                ' its month, each with one box answered Yes.
                InSeason(Day, True, Sub() OnDialog(Of mdiLoading)(Sub(Calendar)
                                                                      Calendar.fpCalendar.CurrentDate = Day.ToString("yyyyMMdd")
                                                                      Assert.Equal(1, Answering(Sub() Calendar.cmdValidateDay.PerformClick()))
                                                                      Assert.Equal(1, Answering(Sub() Calendar.cmdValidateSeasonMonth.PerformClick()))
                                                                      Calendar.Close()
                                                                  End Sub, Sub() Main.mnuLoading.PerformClick()))
                Assert.True(Journal.Init("GAccount"))
                Dim RS As GMDBResultSet = Nothing, N As Integer
                ' Month validation must write one journal row whose start date is the first of
                ' Day's month.
                Assert.True(Journal.ExecuteQueryWithResult("SELECT StartDate FROM ValidationJournal WHERE CompanyCode=? AND ValidationType=?", RS, N, Company, CInt(GAccount.GDeclaration.EValidationJournalType.EMonthValidation)))
                Assert.Equal(1, N)
                Assert.Equal(New Date(Day.Year, Day.Month, 1), CDate(RS.rdoColumns("StartDate").Value))

                ' With the rule off again, the validated day must show cmdUnvalidateDay enabled,
                ' and after unvalidating, the button turns off.
                InSeason(Day, False, Sub() OnDialog(Of mdiLoading)(Sub(Calendar)
                                                                       Calendar.fpCalendar.CurrentDate = Day.ToString("yyyyMMdd")
                                                                       Assert.True(Calendar.cmdUnvalidateDay.Enabled)
                                                                       Calendar.cmdUnvalidateDay.PerformClick()
                                                                       Assert.False(Calendar.cmdUnvalidateDay.Enabled)
                                                                       Calendar.Close()
                                                                   End Sub, Sub() Main.mnuLoading.PerformClick()))
            End Sub)
    End Sub

    ''' <summary>Does Save, answering the new-model dialog it opens with Code and Label.</summary>
    Private Shared Sub SaveAsNewModel(ByVal Save As Action, ByVal Code As String, ByVal Label As String)
        ' OnDialog stops its timer as soon as it finds the visible frmNewModel, so the code and
        ' label are typed only once; Save is the action that opens the dialog.
        OnDialog(Of frmNewModel)(Sub(Dialog)
                                     Dialog.mskCode.Text = Code
                                     Dialog.mskLabel.Text = Label
                                     Dialog.cmdOK.PerformClick()
                                 End Sub, Save)
    End Sub

    ''' <summary>Opens the model list of Menu and opens its current model, as a user does.</summary>
    Private Shared Sub OpenFromModelList(Of T As Form)(ByVal Menu As MenuItem)
        ' Activated is raised by hand before cmdOpen is clicked, and cmdOpen is searched for
        ' through all of the list's nested controls.
        OnDialog(Of T)(Sub(List)
                           Activated(List)
                           CType(List.Controls.Find("cmdOpen", True).Single(), Button).PerformClick()
                       End Sub, AddressOf Menu.PerformClick)
    End Sub

    <Fact>
    Public Sub ADoubleClickOnAnEmptyCriteriaGridOfABookEditsNothing()
        Run(Sub()
                Dim Main As frmAccount = MainWindow()
                For Each Menu As MenuItem In {Main.mnuActionNew, Main.mnuAnomaliesNew, Main.mnuCrowdsBookNew, Main.mnuRecycledKeycardNew, Main.mnuVATBookNew,
                                              Main.mnuStartCashNew, Main.mnuMIPaymentBookNew, Main.mnuSkiBookNew, Main.mnuPaymentNew, Main.mnuCancelNew,
                                              Main.mnuCheckTicketNumber, Main.mnuFreeNew, Main.mnuMoreInfoBookNew, Main.mnuRefUnitBookNew,
                                              Main.mnuStockControlNew, Main.mnuTempoNew, Main.mnuTermBookNew, Main.mnuTermPaymentNew}
                    Menu.PerformClick()
                    Dim Book As Form = Main.MdiChildren.Last()
                    ' The more-info books have a second criteria grid, of the more-infos.
                    For Each Grid As Control In Book.Controls.Find("List", True).Concat(Book.Controls.Find("ListInfo", True))
                        ' OnDoubleClick is protected, so it is called through reflection to raise
                        ' each grid's DoubleClick without a mouse; a book with no ListInfo grid
                        ' gets only its List grid double-clicked.
                        GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Grid, {EventArgs.Empty})
                    Next
                    ' After every grid of the book has been double-clicked, no frmCriteria may be
                    ' open.
                    Assert.Empty(Application.OpenForms.OfType(Of frmCriteria)())
                    Book.Close()
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub ABookModelIsSavedWhileADateOfItsPeriodIsBeingRetyped()
        Run(Sub()
                Dim Main As frmAccount = MainWindow()
                ' The end date that GGlobal.UI remembers is read before the field is emptied, so
                ' the test can show that saving with a half-typed date leaves it unchanged.
                Dim Remembered As Date = GGlobal.UI.EndDate.Value
                Main.mnuVATBookNew.PerformClick()
                Dim Book As mdiVATBook = Application.OpenForms.OfType(Of mdiVATBook)().Last()
                Book.mskDateEnd.Text = ""
                SaveAsNewModel(Sub() Book.cmdSave.PerformClick(), "VAT", "VAT")
                Assert.EndsWith(" - VAT", Book.Text)
                Assert.Equal(Remembered, GGlobal.UI.EndDate.Value)
                Book.Close()
            End Sub)
    End Sub

    <Fact>
    Public Sub ABookModelKeepsItsShiftCriterionWhenOpenedAndSavedAgain()
        Dim Models As New GMDB, RS As GMDBResultSet = Nothing
        Assert.True(Models.Init("GUIAccount"))
        Dim Shift As Integer = GUIAccount.GDeclaration.EReportCriteria.ERCShift
        Run(Sub()
                Dim Main As frmAccount = MainWindow()
                ' Each tuple gives a book's new-window menu, the way to reopen its model from the
                ' model list, its report type and a model code unique to that book.
                For Each Book As (NewMenu As MenuItem, OpenModel As Action, Type As GUIAccount.GDeclaration.EReportType, Code As String) In
                        {(Main.mnuVATBookNew, Sub() OpenFromModelList(Of frmVATBookList)(Main.mnuModelVATBook), GUIAccount.GDeclaration.EReportType.ERTVATBook, "ASHFT"),
                         (Main.mnuTermPaymentNew, Sub() OpenFromModelList(Of frmTermPaymentList)(Main.mnuModelTermPayment), GUIAccount.GDeclaration.EReportType.ERTTermPayment, "TSHFT")}
                    Book.NewMenu.PerformClick()
                    Dim Window As Form = Main.MdiChildren.Last()
                    SaveAsNewModel(Sub() CType(Window.Controls.Find("cmdSave", True).Single(), Button).PerformClick(), Book.Code, "By shift")
                    Window.Close()
                    ' A shift criterion with value T1 is inserted straight into the saved model's
                    ' rows, so the reopened window must load it and the second save must write it
                    ' back.
                    Assert.True(Models.ExecuteQuery("INSERT INTO ReportCriteria (Report_CompanyCode, Report_Type, Report_Code, InternalRef, Criteria, Egality, CValue, CriteriaType) VALUES (?, ?, ?, '1', ?, true, 'T1', 0)",
                                                    Company, CInt(Book.Type), Book.Code, Shift))

                    Book.OpenModel()
                    Dim Model As Form = Main.MdiChildren.Last()
                    Assert.EndsWith(" - " & Book.Code, Model.Text)
                    ' Saving the reopened model rewrites its criteria; the select then finds the
                    ' T1 row and checks its Criteria value on the first row only, because the
                    ' count argument is a literal 0.
                    CType(Model.Controls.Find("cmdSave", True).Single(), Button).PerformClick()
                    Model.Close()
                    Assert.True(Models.ExecuteQueryWithResult("SELECT Criteria FROM ReportCriteria WHERE Report_CompanyCode=? AND Report_Code=? AND CValue='T1'", RS, 0, Company, Book.Code))
                    Assert.Equal(Shift, CInt(RS.rdoColumns("Criteria").Value))
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub AMoreInfoCriterionOfABookStartsOnTheCompanysOnlyVisibleMoreInfo()
        Dim Reference As New GMDB
        Assert.True(Reference.Init("GData"))
        Run(Sub()
                Dim Main As frmAccount = MainWindow()
                ' NAT is added as a visible more-info of Company next to CTNUM from Start, which
                ' was inserted without a Visible value.
                Assert.True(Reference.ExecuteQuery("INSERT INTO MoreInfo (CompanyCode, Code, Label, Type, Visible) VALUES (?, 'NAT', 'Nationality', 0, true)", Company))
                For Each Menu As MenuItem In {Main.mnuMoreInfoBookNew, Main.mnuMIPaymentBookNew}
                    Menu.PerformClick()
                    Dim Book As Form = Main.MdiChildren.Last()
                    Dim Picked As String = Nothing
                    ' The handler only reads the criteria combo's text, and OnDialog then closes
                    ' the dialog because the handler leaves it open.
                    OnDialog(Of frmCriteria)(Sub(Dialog) Picked = Dialog.cmbCriteria.Text, Sub() CType(Book.Controls.Find("cmdNewInfo", True).Single(), Button).PerformClick())
                    Assert.Equal("Nationality", Picked)
                    Book.Close()
                Next
            End Sub)
    End Sub
End Class
