' Shows a calendar and a season/month tree where the user sees the loading and validation state of
' each day's cash states, and from which they load, validate and unvalidate days and validate
' months or the season. frmDay_Load sets up the calendar, the localized captions and the tree,
' then LoadCalendar paints every day cell of the shown month with one of six states taken from
' CashState rows and SCash states. The nested Validator reads ValidationJournal and CashState once
' when it is built, caching which months and days are validated and whether the season is. Its
' Validate methods return a GError for the first rule that fails, or Nothing. The handlers share
' curDate, the month-scoped Days collection and the frmLoaded flag, and most paths that walk SCash
' states end with DisconnectSCashState.
Imports VB = Microsoft.VisualBasic

Imports GBasic
Imports GReport
Imports GData
Imports GAccount
Imports GSale
Imports GUI
Imports GXEList
Imports GBasicCS
Imports Skidata.Internationalization
Imports GAccount.GDeclaration.EValidationJournalType

Partial Friend Class mdiLoading
	Inherits GGlobal.AbstractMDIForm

    ''' <summary>
    ''' Key under which Form_Initialize_Renamed adds this form to the main form's MDIs collection;
    ''' mdiLoading_Closed removes the form with the same key.
    ''' </summary>
    Private MDIKey As String

    ''' <summary>
    ''' Accounting dates that have at least one CashState row in the month the calendar shows, keyed
    ''' by DateFormatStringDB. LoadCalendar replaces it on every call, and FindDay tests membership
    ''' in it.
    ''' </summary>
    Private Days As New GCollectionGBDate
    ''' <summary>
    ''' Localized status captions shown under the day number in calendar cells. They are set by
    ''' LoadMessage, which frmDay_Load calls before LoadCalendar so the captions exist when the
    ''' first month is painted.
    ''' </summary>
    Private SLoad As String
    Private SHalfLoad As String
    Private SToLoad As String
    Private SValid As String
    ''' <summary>
    ''' Day last picked in the calendar. fpCalendar1_Change sets it, and the double-click, validate,
    ''' unvalidate and UpdateContext paths all act on it.
    ''' </summary>
    Private curDate As New GBDate(New GBDate().StartOfDay)

    ''' <summary>
    ''' Stays False while frmDay_Load sets up the calendar, so that any Change event raised during
    ''' setup is ignored by fpCalendar1_Change.
    ''' </summary>
    Private frmLoaded As Boolean
    ''' <summary>
    ''' OLE color value for validated days; every use goes through ColorTranslator.FromOle.
    ''' </summary>
    Const COLOR_VALID As Short = &H7700&

    ''' <summary>
    ''' Applied by InitFPCalendar to the calendar headers, the date grid and the month title label.
    ''' </summary>
    Private CELL_FORECOLOR As Color = Color.FromArgb(252, 195, 0)
    Private CAL_BACKCOLOR As Color = Color.FromArgb(56, 63, 70)

    ''' <summary>
    ''' Each member's position is the message number passed to FindMessage for EUIADLoading.
    ''' Inserting, removing or reordering a member shifts every message that follows it, so new
    ''' labels belong at the end.
    ''' </summary>
    Private Enum ELabel
        ETitle
        ELClose
        ELoad
        EHalfLoad
        EtoLoad
        EValid
        ELValidate
        ELUnvalidate
        ELDateLocked
        ELDateLockedTitle
        EDayValidationWarningText
        EDayValidationTitle
        ELoadAll
        ELLoadingCS
        ELErrOnDay
        ELCSLoaded
        ELLoadEnd

        ''' <summary>
        ''' Titles and confirmation texts for the month and season validation dialogs in
        ''' ValidateSeason_Click.
        ''' </summary>
        ELMonthValidationTitle
        ELMonthValidationWarningText
        ELSeasonValidationTitle
        ELSeasonValidationWarningText

        ''' <summary>
        ''' Specific reasons that MakeError appends below the ELValidationNotPossible line; each one
        ''' names the validation rule that failed.
        ''' </summary>
        ELVErrSeasonIsNotFCurrent
        ELVErrSeasonAlreadyValidated
        ELVErrMonthAlreadyValidated
        ELVErrDayAlreadyValidated
        ELVErrDayInFuture
        ELVErrPreviousMonthNotValidated
        ELVErrNextMonthAlreadyValidated
        ELVErrNoSCashState
        ELVErrSomeSCashStatesNotAcounted
        ELVErrPreviousDayNotValidated
        ELVErrNextDayAlreadyValidated
        ELVErrMonthInFuture
        ELVErrSomeDaysNotValidated
        ELVErrSomeMonthsNotValidated
        ELValidationNotPossible
        ELVErrSomeCurrentSCashStates
    End Enum


	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub

	''' <summary>
	''' Loads every day of the configured season. The configuration dates are copied into new GBDate
	''' objects, so LoadCSFromTo, which takes its dates ByRef, works on objects separate from the
	''' configuration's.
	''' </summary>
	Private Sub CmdLoadAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdLoadAll.Click
        Dim StartDate As New GBDate
        Dim EndDate As New GBDate

        StartDate.Value = GDataGDGlobal_definst.GD.GDConfig.StartDate.Value
        EndDate.Value = GDataGDGlobal_definst.GD.GDConfig.EndDate.Value
        LoadCSFromTo(StartDate, EndDate)
    End Sub

	''' <summary>
	''' The main form's counter becomes this form's key, and the counter is then incremented so the
	''' next form gets a different key. For example, a counter of 7 gives Str = " 7", Trim makes the
	''' key "7", and the counter becomes 8.
	''' </summary>
	Private Sub Form_Initialize_Renamed()
        MDIKey = Trim(Str(GGlobal.mdiMainForm.MDIKey))
        GGlobal.mdiMainForm.MDIs.Add(Me, MDIKey)
        GGlobal.mdiMainForm.MDIKey += 1
    End Sub

    ''' <summary>
    ''' Colors the calendar, shows the month of the season end (or today, if the season ends later),
    ''' bolds the shown day's cell while keeping its caption, and limits navigation to whole
    ''' calendar years. frmDay_Load calls it both before and after LoadMonths and LoadCalendar.
    ''' </summary>
    Private Sub InitFPCalendar()
        Dim OriginalText As String
        Dim OriginalColor As Integer
        Dim ShownDate As Date

        With fpCalendar

            ' Set font attributes for WeekDayHdr
            .Element = CalObjXLib.ElementConstants.WeekDayHdr
            .ElementForeColor = CELL_FORECOLOR
            .ElementBackColor = CAL_BACKCOLOR

            ' Set font attributes for Calendar
            .Element = CalObjXLib.ElementConstants.Calendar
            .ElementForeColor = CELL_FORECOLOR
            .ElementBackColor = CAL_BACKCOLOR

            ' Set font attributes for MonthYearHdr
            .Element = CalObjXLib.ElementConstants.MonthYearHdr
            .ElementForeColor = CELL_FORECOLOR
            .ElementBackColor = CAL_BACKCOLOR

        End With

        ' Set font attributes for the month title
        With lblMonthTitle
            .BackColor = CAL_BACKCOLOR
            .ForeColor = CELL_FORECOLOR
        End With

        ' trick to force the calendar to show by default the month of the last CS.
        If GDataGDGlobal_definst.GD.GDConfig.EndDate.Value > Now Then
            ShownDate = Now
        Else
            ShownDate = GDataGDGlobal_definst.GD.GDConfig.EndDate.Value
        End If
        ' The calendar control takes its current date as a yyyyMMdd string.
        fpCalendar.CurrentDate = ShownDate.ToString("yyyyMMdd")

        ' Change the Header Font attributes to bold
        ' We use this step to pass the values for Foreground 
        ' and background color to the DateCell in which the current
        ' date is displayed.
        Dim day As Short
        With fpCalendar
            ' The caption and color already painted on the shown day's DateCellLabel are read here
            ' and written back onto its DateCell with bold, wrapped text. The color passes through
            ' an OLE integer for this round trip.
            .Element = CalObjXLib.ElementConstants.DateCellLabel
            day = ShownDate.Day
            .ElementIndex = day
            ' Save the original text and color 
            ' We use this step to retain the original 
            ' text and to also pass the 
            ' background color and forgrounf color
            OriginalText = .ElementText
            OriginalColor = System.Drawing.ColorTranslator.ToOle(.ElementForeColor)
            ' Select DateCell and Change the TextStyle
            .Element = CalObjXLib.ElementConstants.DateCell
            .ElementTextStyle = CalObjXLib.ElementTextStyleConstants.fpBold
            ' Set the WrapElement to True so that both the day and the
            ' text will be dispalyed
            .ElementTextWrap = True
            .ElementForeColor = System.Drawing.ColorTranslator.FromOle(OriginalColor)
            .ElementText = OriginalText
            ' Requery the Calendar ....

            Dim startDate, EndDate As GBDate

            ' The allowed range is widened to whole years. For example, a season running from
            ' December of one year to April of the next can be browsed from January 1 of the first
            ' year to December 31 of the second.
            startDate = New GBDate(New Date(GDataGDGlobal_definst.GD.GDConfig.StartDate.Value.Year, 1, 1))
            EndDate = New GBDate(New Date(GDataGDGlobal_definst.GD.GDConfig.EndDate.Value.Year, 12, 31))
            .DateMax = EndDate.DateFormatStringRevDB
            .DateMin = startDate.DateFormatStringRevDB
            ' Change the display format
            .DisplayFormat = CalObjXLib.FormatConstants.fpSmallDate
            ' Change the Weekdat Header .....
            .WeekDayHeader = CalObjXLib.WeekDayHdrConstants.fpShortName
            ' Sets the day for the first day of the Week
            .FirstDayOfWeek = CalObjXLib.FirstDayOfWeekConstants.vbSunday
        End With
    End Sub

	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Me.Close()
	End Sub

	''' <summary>
	''' Setup order matters. LoadMessage fills the captions LoadCalendar writes, and LoadMonths
	''' selects a tree node whose Tag LoadCalendar reads for the month title. frmLoaded is switched
	''' on only after all calendar changes are done.
	''' </summary>
	Private Sub frmDay_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        frmLoaded = False
        GGlobal.mdiMainForm.Cursor = Cursors.WaitCursor
        GGlobal.mdiMainForm.CenterMDI(Me)
        InitFPCalendar()
        LoadMessage()
        ' Selecting the month node here raises treeSeasonMonth_AfterSelect, which moves the
        ' calendar to that month before LoadCalendar paints it.
        LoadMonths()
        LoadCalendar()
        InitFPCalendar()
        ' Button visibility depends on the user's rights and the FrenchFiscalRule setting.
        ' Load-all and unvalidate need admin rights and are hidden under the rule. Month/season
        ' validation needs the SAValidateDay right and is shown only under the rule.
        cmdLoadAll.Visible = (GGlobal.UI.Cashier.IsAdmin Or GGlobal.UI.UserAdmin) And Not GDataGDGlobal_definst.GD.GDConfig.FrenchFiscalRule
        cmdValidateDay.Visible = GGlobal.UI.Cashier.Allow("SAValidateDay")
        cmdValidateSeasonMonth.Visible = GGlobal.UI.Cashier.Allow("SAValidateDay") AndAlso GDataGDGlobal_definst.GD.GDConfig.FrenchFiscalRule

        cmdUnvalidateDay.Visible = GGlobal.UI.Cashier.IsAdmin And Not GDataGDGlobal_definst.GD.GDConfig.FrenchFiscalRule
        frmLoaded = True
        ' Sets the enabled state of the unvalidate button for the initial curDate.
        UpdateContext()
        GGlobal.mdiMainForm.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Unregisters the form from the main form and releases the SCash state connection.
    ''' </summary>
    Private Sub mdiLoading_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed

        GGlobal.mdiMainForm.MDIs.Remove((MDIKey))
        GSaleGSLGlobal_definst.GSL.DisconnectSCashState()

    End Sub


	''' <summary>
	''' Fills the window title, the calendar's month and day names, the tooltips and button
	''' captions, and the four status captions, all from the EUIADLoading message domain indexed by
	''' ELabel.
	''' </summary>
	Private Sub LoadMessage()
        With Me
            .Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADLoading, ELabel.ETitle)
            ' Month names are indexed by EMonth and day names by the VB FirstDayOfWeek values,
            ' with the text coming from the UI translator.
            .fpCalendar.LongMonthName(EMonth.EMJanuary) = GUIGUIGlobal_definst.GU.Translator.GetMonthLabel(EGUIMonthLabel.EMLJanuary)
            .fpCalendar.LongMonthName(EMonth.EMFebruary) = GUIGUIGlobal_definst.GU.Translator.GetMonthLabel(EGUIMonthLabel.EMLFebruary)
            .fpCalendar.LongMonthName(EMonth.EMMars) = GUIGUIGlobal_definst.GU.Translator.GetMonthLabel(EGUIMonthLabel.EMLMars)
            .fpCalendar.LongMonthName(EMonth.EMApril) = GUIGUIGlobal_definst.GU.Translator.GetMonthLabel(EGUIMonthLabel.EMLApril)
            .fpCalendar.LongMonthName(EMonth.EMMay) = GUIGUIGlobal_definst.GU.Translator.GetMonthLabel(EGUIMonthLabel.EMLMay)
            .fpCalendar.LongMonthName(EMonth.EMJune) = GUIGUIGlobal_definst.GU.Translator.GetMonthLabel(EGUIMonthLabel.EMLJune)
            .fpCalendar.LongMonthName(EMonth.EMJuly) = GUIGUIGlobal_definst.GU.Translator.GetMonthLabel(EGUIMonthLabel.EMLJuly)
            .fpCalendar.LongMonthName(EMonth.EMAugust) = GUIGUIGlobal_definst.GU.Translator.GetMonthLabel(EGUIMonthLabel.EMLAugust)
            .fpCalendar.LongMonthName(EMonth.EMSeptember) = GUIGUIGlobal_definst.GU.Translator.GetMonthLabel(EGUIMonthLabel.EMLSeptember)
            .fpCalendar.LongMonthName(EMonth.EMOctober) = GUIGUIGlobal_definst.GU.Translator.GetMonthLabel(EGUIMonthLabel.EMLOctober)
            .fpCalendar.LongMonthName(EMonth.EMNovember) = GUIGUIGlobal_definst.GU.Translator.GetMonthLabel(EGUIMonthLabel.EMLNovember)
            .fpCalendar.LongMonthName(EMonth.EMDecember) = GUIGUIGlobal_definst.GU.Translator.GetMonthLabel(EGUIMonthLabel.EMLDecember)

            .fpCalendar.ShortMonthName(EMonth.EMJanuary) = GUIGUIGlobal_definst.GU.Translator.GetMonthShortLabel(EGUIMonthLabel.EMLJanuary)
            .fpCalendar.ShortMonthName(EMonth.EMFebruary) = GUIGUIGlobal_definst.GU.Translator.GetMonthShortLabel(EGUIMonthLabel.EMLFebruary)
            .fpCalendar.ShortMonthName(EMonth.EMMars) = GUIGUIGlobal_definst.GU.Translator.GetMonthShortLabel(EGUIMonthLabel.EMLMars)
            .fpCalendar.ShortMonthName(EMonth.EMApril) = GUIGUIGlobal_definst.GU.Translator.GetMonthShortLabel(EGUIMonthLabel.EMLApril)
            .fpCalendar.ShortMonthName(EMonth.EMMay) = GUIGUIGlobal_definst.GU.Translator.GetMonthShortLabel(EGUIMonthLabel.EMLMay)
            .fpCalendar.ShortMonthName(EMonth.EMJune) = GUIGUIGlobal_definst.GU.Translator.GetMonthShortLabel(EGUIMonthLabel.EMLJune)
            .fpCalendar.ShortMonthName(EMonth.EMJuly) = GUIGUIGlobal_definst.GU.Translator.GetMonthShortLabel(EGUIMonthLabel.EMLJuly)
            .fpCalendar.ShortMonthName(EMonth.EMAugust) = GUIGUIGlobal_definst.GU.Translator.GetMonthShortLabel(EGUIMonthLabel.EMLAugust)
            .fpCalendar.ShortMonthName(EMonth.EMSeptember) = GUIGUIGlobal_definst.GU.Translator.GetMonthShortLabel(EGUIMonthLabel.EMLSeptember)
            .fpCalendar.ShortMonthName(EMonth.EMOctober) = GUIGUIGlobal_definst.GU.Translator.GetMonthShortLabel(EGUIMonthLabel.EMLOctober)
            .fpCalendar.ShortMonthName(EMonth.EMNovember) = GUIGUIGlobal_definst.GU.Translator.GetMonthShortLabel(EGUIMonthLabel.EMLNovember)
            .fpCalendar.ShortMonthName(EMonth.EMDecember) = GUIGUIGlobal_definst.GU.Translator.GetMonthShortLabel(EGUIMonthLabel.EMLDecember)

            .fpCalendar.LongDayName(VB.FirstDayOfWeek.Monday) = GUIGUIGlobal_definst.GU.Translator.GetDayLabel(EGUIDaylabel.EDLMonday)
            .fpCalendar.LongDayName(VB.FirstDayOfWeek.Tuesday) = GUIGUIGlobal_definst.GU.Translator.GetDayLabel(EGUIDaylabel.EDLTuesday)
            .fpCalendar.LongDayName(VB.FirstDayOfWeek.Wednesday) = GUIGUIGlobal_definst.GU.Translator.GetDayLabel(EGUIDaylabel.EDLWednesday)
            .fpCalendar.LongDayName(VB.FirstDayOfWeek.Thursday) = GUIGUIGlobal_definst.GU.Translator.GetDayLabel(EGUIDaylabel.EDLThursday)
            .fpCalendar.LongDayName(VB.FirstDayOfWeek.Friday) = GUIGUIGlobal_definst.GU.Translator.GetDayLabel(EGUIDaylabel.EDLFriday)
            .fpCalendar.LongDayName(VB.FirstDayOfWeek.Saturday) = GUIGUIGlobal_definst.GU.Translator.GetDayLabel(EGUIDaylabel.EDLSaturday)
            .fpCalendar.LongDayName(VB.FirstDayOfWeek.Sunday) = GUIGUIGlobal_definst.GU.Translator.GetDayLabel(EGUIDaylabel.EDLSunday)


            ' Both validation buttons share the ELValidate tooltip.
            ToolTip1.SetToolTip(cmdValidateDay, GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADLoading, ELabel.ELValidate))
            ToolTip1.SetToolTip(cmdValidateSeasonMonth, GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADLoading, ELabel.ELValidate))

            cmdUnvalidateDay.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADLoading, ELabel.ELUnvalidate)

            cmdLoadAll.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADLoading, ELabel.ELoadAll)

            cmdClose.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADLoading, ELabel.ELClose)
        End With
        ' These cached captions are reused by LoadCalendar, fpCalendar1_DblClick and
        ' cmdValidateDay_Click, so the message lookup runs once per form.
        SLoad = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADLoading, ELabel.ELoad)
        SHalfLoad = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADLoading, ELabel.EHalfLoad)
        SToLoad = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADLoading, ELabel.EtoLoad)
        SValid = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADLoading, ELabel.EValid)
    End Sub

    ''' <summary>
    ''' Keeps curDate in step with the calendar. The month is repainted only when the month or year
    ''' changes, then the new day's cell is bolded and the unvalidate button state is refreshed.
    ''' </summary>
    Private Sub fpCalendar1_Change(ByVal eventSender As System.Object, ByVal eventArgs As AxCalObjXLib._DfpCalendarEvents_ChangeEvent) Handles fpCalendar.Change
        ' Ignores Change events raised while frmDay_Load is still setting up the calendar.
        If Not frmLoaded Then Exit Sub

        Dim OriginalText As String
        Dim OriginalColor As Integer
        Cursor = Cursors.WaitCursor

        ' Moving to another day in the same month keeps the labels already painted; only a month
        ' or year change needs LoadCalendar to query and repaint.
        If Not eventArgs.oldMonth = eventArgs.newMonth Or Not eventArgs.oldYear = eventArgs.newYear Then
            LoadCalendar()
        End If

        With fpCalendar
            .Element = CalObjXLib.ElementConstants.DateCellLabel
            ' ElementIndex is left on the new day. fpCalendar1_DblClick and cmdValidateDay_Click
            ' paint the label at this index without setting it again.
            .ElementIndex = eventArgs.newDay
            ' Save the original text and color 
            ' We use this step to retain the original 
            ' text and to also pass the 
            ' background color and forground color
            OriginalText = .ElementText
            OriginalColor = System.Drawing.ColorTranslator.ToOle(.ElementForeColor)

            ' Select DateCell and Change the TextStyle
            .Element = CalObjXLib.ElementConstants.DateCell
            .ElementTextStyle = CalObjXLib.ElementTextStyleConstants.fpBold
            .ElementTextWrap = True
            ' Remove the current font attributes
            .ElementForeColor = System.Drawing.ColorTranslator.FromOle(OriginalColor)
            .ElementText = OriginalText

        End With
        ' Built from the event's year, month and day, so curDate holds the picked day with no time
        ' part.
        curDate.Value = DateSerial(eventArgs.newYear, eventArgs.newMonth, eventArgs.newDay)
        UpdateContext()
        Cursor = Cursors.Default
    End Sub


	''' <summary>
	''' Opens the loading dialog for curDate and repaints that day's cell from the dialog's State.
	''' Days outside the season and users without the SALoadUnload right get nothing.
	''' </summary>
	Private Sub fpCalendar1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As AxCalObjXLib._DfpCalendarEvents_DblClickEvent) Handles fpCalendar.DblClick
        Dim OriginalText As String
        Dim OriginalColor As Integer

        ' Double-clicking a day after the season end or before the season start does nothing.
        If curDate.IsDaySupTo(GDataGDGlobal_definst.GD.GDConfig.EndDate) Then Exit Sub
        If curDate.IsInfTo(GDataGDGlobal_definst.GD.GDConfig.StartDate) Then Exit Sub

        Dim f As frmDateLoading = New frmDateLoading

        If GGlobal.UI.Cashier.Allow("SALoadUnload") Then
            Dim _val As New Validator

            ' A fresh Validator rereads the journal, so the dialog allows loading or unloading
            ' only when ValidateLoadingUnloading finds no broken rule for the day right now.
            f.LoadingUnloadingAllowed = _val.ValidateLoadingUnloading(curDate) Is Nothing
            f.DayIsValidated = Validator.AreCashStatesValidated(curDate)
            f.Day = curDate
            f.Owner = Me
            f.ShowDialog()
            ' Refreshes the unvalidate button, since the dialog may have changed the day's cash
            ' states.
            UpdateContext()

            With fpCalendar

                ' Paints the label at the ElementIndex that fpCalendar1_Change left on the
                ' selected day.
                .Element = CalObjXLib.ElementConstants.DateCellLabel
                .ElementTextStyle = CalObjXLib.ElementTextStyleConstants.fpBold
                .ElementTextWrap = True

                ' The State values use the same meanings as LoadCalendar's DayState: 0 empty, 1
                ' half loaded, 2 loaded, 3 to load, 4 validated, 5 outside the season. Any other
                ' value leaves the label unchanged.
                If f.State = 2 Then
                    .ElementForeColor = Color.Blue
                    .ElementText = ControlChars.NewLine + SLoad
                End If

                If f.State = 1 Then
                    .ElementForeColor = Color.Red
                    .ElementText = ControlChars.NewLine + SHalfLoad
                End If

                If f.State = 0 Then
                    .ElementForeColor = Color.Black
                    .ElementText = String.Empty
                End If

                If f.State = 3 Then
                    .ElementForeColor = Color.Magenta
                    .ElementText = ControlChars.NewLine + SToLoad
                End If

                If f.State = 4 Then
                    .ElementForeColor = System.Drawing.ColorTranslator.FromOle(COLOR_VALID)
                    .ElementText = ControlChars.NewLine + SValid
                End If

                If f.State = 5 Then
                    .ElementForeColor = Color.Gray
                    .ElementText = String.Empty
                End If

                ' Copies the new caption and color onto the DateCell, the same step used by
                ' InitFPCalendar and fpCalendar1_Change.
                OriginalText = .ElementText
                OriginalColor = System.Drawing.ColorTranslator.ToOle(.ElementForeColor)

                ' Select DateCell and Change the TextStyle
                .Element = CalObjXLib.ElementConstants.DateCell
                .ElementTextStyle = CalObjXLib.ElementTextStyleConstants.fpBold
                .ElementTextWrap = True
                ' Remove the current font attributes

                .ElementForeColor = System.Drawing.ColorTranslator.FromOle(OriginalColor)
                .ElementText = OriginalText

            End With

        End If
    End Sub
    ''' <summary>
    ''' Builds a tree with one root node for the active season and one child per month the season
    ''' touches, with validated flags from a single Validator. It selects the current month, or else
    ''' the last month, then expands and reveals the selection.
    ''' </summary>
    Private Sub LoadMonths()
        Dim DayOfMonth As New GBDate
        Dim isCurrentMonthSet As Boolean
        Dim Validator As New Validator
        Dim SeasonNode As New TreeItem(GBasicGBGlobal_definst.GB.ActiveSeasonLabel)
        ' The loop ends past the last day of the season-end month, so that month is included even
        ' though DayOfMonth keeps the season start's day of the month. For example, a season from
        ' the 15th of December to the 10th of April visits the 15th of December through the 15th
        ' of April, giving five month nodes.
        Dim LastMonthEndDate As Date = Validator.SeasonPeriod.EndDate.EndOfMonth().Value
        Dim CurrentMonthStartDate As Date = New GBDate(Now).StartOfMonth.Value

        SeasonNode.Validated = Validator.IsSeasonValidated()
        Me.treeSeasonMonth.Nodes.Add(SeasonNode.Node)

        DayOfMonth.Value = Validator.SeasonPeriod.StartDate.Value

        ' Do ... Loop Until runs at least once, so the season node always gets at least one month
        ' child.
        Do
            Dim mNode As New MonthItem(DayOfMonth.Value)

            mNode.Validated = Validator.IsMonthValidated(DayOfMonth)
            SeasonNode.Node.Nodes.Add(mNode.Node)
            ' A month node is selected when its first day equals the first day of today's month.
            If CurrentMonthStartDate = DayOfMonth.StartOfMonth.Value Then
                Me.treeSeasonMonth.SelectedNode = mNode.Node
                isCurrentMonthSet = True
            End If
            ' DateAdd clamps a day beyond the next month's length to that month's last day. The
            ' day of the month can drift down, but each month is still visited once.
            DayOfMonth.Value = VB.DateAdd(DateInterval.Month, 1, DayOfMonth.Value)
        Loop Until DayOfMonth.Value > LastMonthEndDate

        ' If today falls outside the season's months, the last month of the season is selected.
        If Not isCurrentMonthSet Then
            treeSeasonMonth.SelectedNode = SeasonNode.Node.LastNode
        End If

        If treeSeasonMonth.SelectedNode Is Nothing Then
            treeSeasonMonth.SelectedNode = SeasonNode.Node
        End If
        treeSeasonMonth.SelectedNode.ExpandAll()
        treeSeasonMonth.SelectedNode.EnsureVisible()
    End Sub

    ''' <summary>
    ''' Paints each day cell of the month the calendar shows with a DayState. Days with CashState
    ''' rows are classed from their SCash states or cash states as half loaded, loaded or validated;
    ''' other days are to load if an SCash state exists, else empty; days outside the season are
    ''' gray.
    ''' </summary>
    Private Sub LoadCalendar()
        Dim day, Month, Year As Short
        Dim DayPick As New GBDate
        Dim SCS As GSCashState = Nothing
        Dim CS As New GCashState
        Dim CompanyCode As New GBString
        Dim StoreCode As New GBString
        Dim CashCode1 As New GBString
        Dim CashCode2 As New GBString
        Dim FileName As String = String.Empty
        Dim CashStateFound, AllCSsAreValidated As Boolean
        Dim FileType As Short
        Dim DayState As Short

        ' Searching for any CS updated (valued or status-wise) between
        ' December and mid-january. They are actually in the year X+ 1.
        Dim CSIsUpdated As Boolean
        Dim SelectedNodeEndDate As New GBDate
        Dim SelectedNodeStartDate As New GBDate
        Dim sqlQuery As String
        Dim rdoResultSet As GBasic.GMDBResultSet = Nothing
        Dim nbTuples As Integer
        Dim DayDate As GBDate
        ' Month and year come from the calendar, not from curDate, so painting follows whichever
        ' month is displayed.
        Month = fpCalendar.Month
        Year = fpCalendar.Year
        SelectedNodeStartDate.Value = DateSerial(Year, Month, 1)
        ' The end date is the first day of the next month and is used as an exclusive bound. For
        ' example, month 3 queries accounting dates from March 1 up to but not including April 1.
        SelectedNodeEndDate.Value = DateAdd(DateInterval.Month, 1, SelectedNodeStartDate.Value)


        sqlQuery = "SELECT DISTINCT(AccountingDate) AS ADate FROM CashState"
        sqlQuery = sqlQuery & " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal
        sqlQuery = sqlQuery & " AND AccountingDate>=" & SelectedNodeStartDate.DateVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
        sqlQuery = sqlQuery & " AND AccountingDate<" & SelectedNodeEndDate.DateVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)

        CSIsUpdated = GAccountGAGlobal_definst.GA.ExecuteQueryWithResult(sqlQuery, rdoResultSet, nbTuples)

        ' Days is rebuilt for the shown month only. If the query fails it stays empty, and every
        ' day is then treated as having no CashState rows.
        Days = New GCollectionGBDate

        If CSIsUpdated Then
            ' Rows are read in order with MoveNext, and nbTuples gives the row count; day serves
            ' here as the row counter.
            For day = 0 To nbTuples - 1
                DayDate = New GBDate
                DayDate.Value = rdoResultSet.rdoColumns("ADate").Value
                Days.Add((DayDate), DayDate.DateFormatStringDB)
                rdoResultSet.MoveNext()
            Next
            rdoResultSet.Close()
        End If


        For day = 1 To 31

            DayState = 0
            DayPick.Value = DateSerial((Year), (Month), (day))
            If IsDate((DayPick.Value)) Then

                If FindDay(DayPick.DateFormatStringDB) Then

                    CashStateFound = True
                    AllCSsAreValidated = True

                    ' For a day with CashState rows, its SCash states are walked first. The walk
                    ' stops at the first SCash state whose decoded key has no matching cash state.
                    CashStateFound = GSaleGSLGlobal_definst.GSL.FindFirstSCashStateWithDate(UI.company.Code, DayPick, False, FileName, SCS)

                    ' If SCash is found ....
                    If CashStateFound Then

                        ' Search for Cash State ....
                        While CashStateFound And AllCSsAreValidated
                            ' The SCash file name is decoded into company, store, two cash codes
                            ' and file type, which together identify the matching cash state.
                            GSaleGSLGlobal_definst.GSL.UnCodeFileName(FileName, CompanyCode, StoreCode, CashCode1, CashCode2, FileType)
                            AllCSsAreValidated = GAccountGAGlobal_definst.GA.FindCashStateWithOutKey(CompanyCode, DayPick, StoreCode, CashCode1, CashCode2, FileType, CS)
                            CashStateFound = GSaleGSLGlobal_definst.GSL.FindNextSCashStateWithDate(UI.company.Code, DayPick, False, FileName, SCS)
                        End While

                        If AllCSsAreValidated Then
                            ' The validated bit is read from CS as filled by the last successful
                            ' lookup in the walk above.
                            If (CS.Status And ECashStateStatus.EVSCashValidate) = ECashStateStatus.EVSCashValidate Then
                                DayState = 4
                            Else
                                DayState = 2
                            End If
                        Else
                            ' CASHLOADING
                            DayState = 1
                        End If

                    Else

                        CashStateFound = True
                        AllCSsAreValidated = True

                        ' With no SCash states for the day, the state comes from the cash states
                        ' alone. Every one must carry the validate bit for the day to show as
                        ' validated.
                        CashStateFound = GAccountGAGlobal_definst.GA.FindFirstCashState(UI.company.Code, DayPick, CS)

                        If CashStateFound Then

                            While CashStateFound And AllCSsAreValidated
                                ' The loop stops at the first cash state without the validate bit.
                                AllCSsAreValidated = AllCSsAreValidated And ((CS.Status And ECashStateStatus.EVSCashValidate) = ECashStateStatus.EVSCashValidate)
                                ' If you found one of the previous day, it don't matter here
                                CashStateFound = GAccountGAGlobal_definst.GA.FindNextCashState(UI.company.Code, DayPick, CS)
                            End While

                            If AllCSsAreValidated Then
                                DayState = 4
                            Else
                                DayState = 2
                            End If
                        Else
                            ' CashState rows exist for the date but FindFirstCashState found none,
                            ' so the day is shown as loaded.
                            DayState = 2
                        End If
                    End If

                Else
                    ' Without CashState rows, an existing SCash state means data waiting to be
                    ' loaded; otherwise the day is empty.
                    If GSaleGSLGlobal_definst.GSL.FindFirstSCashStateWithDate(UI.company.Code, DayPick, False, FileName, SCS) Then
                        DayState = 3
                    Else
                        DayState = 0
                    End If
                End If

                ' Days outside the configured season are shown gray with no caption, whatever
                ' state was found above.
                If DayPick.IsDaySupTo(GDataGDGlobal_definst.GD.GDConfig.EndDate) OrElse DayPick.IsInfTo(GDataGDGlobal_definst.GD.GDConfig.StartDate) Then
                    DayState = 5
                End If

                With fpCalendar
                    .Element = CalObjXLib.ElementConstants.DateCellLabel
                    .ElementIndex = day
                    .ElementTextStyle = CalObjXLib.ElementTextStyleConstants.fpBold
                    .ElementTextWrap = True
                    Select Case DayState
                        Case 0
                            .ElementForeColor = Color.Black
                            .ElementText = String.Empty
                        Case 1
                            .ElementForeColor = Color.Red
                            .ElementText = ControlChars.NewLine & SHalfLoad
                        Case 2
                            .ElementForeColor = Color.Blue
                            .ElementText = ControlChars.NewLine & SLoad
                        Case 3
                            .ElementForeColor = Color.Magenta
                            .ElementText = ControlChars.NewLine & SToLoad
                        Case 4
                            .ElementForeColor = System.Drawing.ColorTranslator.FromOle(COLOR_VALID)
                            .ElementText = ControlChars.NewLine & SValid
                        Case 5
                            .ElementForeColor = Color.Gray
                            .ElementText = String.Empty
                    End Select
                End With

            End If

        Next day

        ' Releases the SCash state connection used by the lookups above. The month title then
        ' comes from the selected tree node, so LoadMonths must have run and left a node selected.
        GSaleGSLGlobal_definst.GSL.DisconnectSCashState()
        With CType(treeSeasonMonth.SelectedNode.Tag, TreeItem)
            lblMonthTitle.Text = .Text
        End With

    End Sub

    ''' <summary>
    ''' Looking up a missing key in Days raises an error, which On Error turns into False; a key
    ''' that is found returns True.
    ''' </summary>
    Private Function FindDay(ByRef k As String) As Boolean

        On Error GoTo SearchError

        Dim tmp As GBasic.GBDate

        tmp = Days.Item(k)
        Return True

SearchError:

        Return False

    End Function

    ''' <summary>
    ''' Enables unvalidate only when the button is visible and curDate has at least one cash state,
    ''' all of them carrying the validate bit. It then releases the SCash state connection.
    ''' </summary>
    Private Sub UpdateContext()
        If cmdUnvalidateDay.Visible Then
            cmdUnvalidateDay.Enabled = Validator.AreCashStatesValidated(curDate)
        End If
        GSaleGSLGlobal_definst.GSL.DisconnectSCashState()
    End Sub

    ''' <summary>
    ''' Validates curDate after rechecking the rules with a fresh Validator and asking the user to
    ''' confirm. On success the selected day's cell is repainted as validated.
    ''' </summary>
    Private Sub cmdValidateDay_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdValidateDay.Click

        Dim err As GError
        Dim cs As New GCashState
        Dim collist As New GCollectionGBString
        Dim OriginalText As String
        Dim OriginalColor As Integer

        ' The wait cursor covers only the rule check, which queries the database and walks the
        ' SCash states.
        Cursor = Cursors.WaitCursor

        err = New Validator().ValidateDayValidation(curDate)
        Cursor = Cursors.Default

        ' The error dialog title joins the day-validation title and the checked date.
        If Not err Is Nothing Then
            Validator.DisplayError _
                (GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADLoading, ELabel.EDayValidationTitle) _
                    & " - " & curDate.DateFormatString, Icon, err)
            Exit Sub
        End If

        ' DefaultButton2 makes No the default answer, so pressing Enter does not validate the day.
        If MsgBox(GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADLoading, ELabel.EDayValidationWarningText), _
                  MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, _
                  GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADLoading, ELabel.EDayValidationTitle)) <> MsgBoxResult.Yes Then Exit Sub

        ' If the validation call fails, the method returns without repainting or refreshing the
        ' buttons.
        If Not Validator.ApplyDayValidation(curDate) Then Exit Sub

        With fpCalendar

            ' As in fpCalendar1_DblClick, the label painted is the one at the ElementIndex last
            ' set for the selected day.
            .Element = CalObjXLib.ElementConstants.DateCellLabel
            .ElementTextStyle = CalObjXLib.ElementTextStyleConstants.fpBold
            .ElementTextWrap = True
            .ElementForeColor = System.Drawing.ColorTranslator.FromOle(COLOR_VALID)
            .ElementText = ControlChars.NewLine & SValid

            OriginalText = .ElementText
            OriginalColor = System.Drawing.ColorTranslator.ToOle(.ElementForeColor)

            ' Select DateCell and Change the TextStyle
            .Element = CalObjXLib.ElementConstants.DateCell
            .ElementTextStyle = CalObjXLib.ElementTextStyleConstants.fpBold
            .ElementTextWrap = True
            ' Remove the current font attributes

            .ElementForeColor = System.Drawing.ColorTranslator.FromOle(OriginalColor)
            .ElementText = OriginalText
        End With

        UpdateContext()
    End Sub


	''' <summary>
	''' Clears the validate bit on every cash state of curDate, then repaints the whole month and
	''' refreshes the buttons.
	''' </summary>
	Private Sub cmdUnvalidate_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUnvalidateDay.Click

        Dim CS As New GCashState
        Dim CSList As New GCollectionGBString

        Dim Status As Boolean
        Dim Found As Boolean
        Dim i As Short

        ' All InternalRefs are collected before the transaction starts, and each cash state is
        ' read again by its ref inside the transaction. A new GCashState is created for each
        ' lookup, so each stored ref comes from its own object.
        Found = GAccountGAGlobal_definst.GA.FindFirstCashState(UI.company.Code, curDate, CS)
        While Found
            CSList.Add(CS.InternalRef)
            CS = New GCashState
            Found = GAccountGAGlobal_definst.GA.FindNextCashState(UI.company.Code, curDate, CS)
        End While

        ' Status carries the success of each step. Once it turns False, the remaining refs are
        ' neither looked up nor updated, and the final value goes to EndTransaction.
        Status = GAccountGAGlobal_definst.GA.BeginTransaction

        For i = 1 To CSList.Count
            If Status Then Status = GAccountGAGlobal_definst.GA.FindCashState(UI.company.Code, CSList.Item(i), CS)
            ' Clearing with And Not removes only the validate bit and keeps every other status
            ' flag. For example, a status holding the validate bit plus one other bit keeps only
            ' the other bit.
            CS.Status = CS.Status And Not GSale.GDeclaration.ECashStateStatus.EVSCashValidate
            If Status Then Status = CS.Update()
        Next

        GAccountGAGlobal_definst.GA.EndTransaction(Status)

        LoadCalendar()
        UpdateContext()
    End Sub

    ''' <summary>
    ''' Loads SCash states one day at a time from StartDate through EndDate inclusive, logging each
    ''' day to LoadAccount.log under G7Path and showing progress in the main form's status bar. A
    ''' failing day shows its error and is logged, and the loop continues with the next day.
    ''' </summary>
    Private Sub LoadCSFromTo(ByRef StartDate As GBDate, ByRef EndDate As GBDate)
        Dim CSLoaded As Integer
        Dim CSAlreadyLoaded As Integer
        Dim CSOutside As Integer
        Dim CSInError As Integer
        Dim CSLoadedSome As Integer
        Dim Status As Boolean
        Dim FileName As String = String.Empty
        Dim CSL As GCollectionGCashState
        Dim SCSL As GCollectionGSCashState
        Dim CS As GCashState
        Dim SCS As GSCashState
        Dim CurrentDay As New GBDate
        Dim FileLoaded As GLogFile = New GLogFile
        Dim hText As String
        Dim DateText As String

        hText = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADLoading, ELabel.ELLoadingCS)
        DateText = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADLoading, ELabel.ELCSLoaded)

        CurrentDay.Value = StartDate.Value

        FileLoaded.Init(IO.Path.Combine(GBasicGBGlobal_definst.GB.G7Path, "LoadAccount.log"))
        ' The log opens with the range being loaded.
        FileLoaded.Log(hText & StartDate.DateFormatString & " -> " & EndDate.DateFormatString)

        Cursor = Cursors.WaitCursor

        While CurrentDay.IsInfOrEgalTo(EndDate)

            SCSL = New GCollectionGSCashState
            CSL = New GCollectionGCashState

            GGlobal.mdiMainForm.MyStatusBar.State(GGlobal.mdiMainForm.hWndMain.StatusPanel.StatusPanelPanel1, hText & CurrentDay.DateFormatString)

            CS = New GCashState
            Status = GAccountGAGlobal_definst.GA.FindFirstCashState(UI.company.Code, CurrentDay, CS)
            While Status
                CSL.Add((CS), CS.InternalRef.Value)
                ' Load  Recent Cash State instead ....
                CS = New GCashState
                Status = GAccountGAGlobal_definst.GA.FindNextCashState(UI.company.Code, CurrentDay, CS)
            End While

            SCS = New GSCashState
            ' Gathers the day's SCash states into SCSL, which is then handed to LoadSCashStates.
            Status = GSaleGSLGlobal_definst.GSL.FindFirstSCashStateWithDate(UI.company.Code, CurrentDay, True, FileName, SCS)
            While Status
                ' Already loaded cash states
                If (SCS.Status And ECashStateStatus.EStatusLoaded) <> ECashStateStatus.EStatusLoaded Then
                    SCSL.Add((SCS), SCS.InternalRef.Value)
                End If
                '
                SCS = New GSCashState
                Status = GSaleGSLGlobal_definst.GSL.FindNextSCashStateWithDate(UI.company.Code, CurrentDay, True, FileName, SCS)
            End While
            ' Load scash ....

            Status = GAccountGAGlobal_definst.GA.LoadSCashStates(SCSL, UI.company.AutomaticMoreInfoCancel.Value, CSInError, CSAlreadyLoaded, CSLoaded, CSLoadedSome, CSOutside)

            FileLoaded.Log("-----> " & CurrentDay.DateFormatString & DateText & CSInError)


            If Not Status Then
                GUI.GErrorMessage.Display(GAccountGAGlobal_definst.GA.Error, True)
                FileLoaded.Log(GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADLoading, ELabel.ELErrOnDay) & CurrentDay.DateFormatString)
                FileLoaded.Log(GAccountGAGlobal_definst.GA.Error.message.Message)
            End If
            ' Refresh repaints the form between days during this long loop.
            Me.Refresh()
            ' Advances one day; the loop runs until CurrentDay passes EndDate.
            CurrentDay.Value = DateAdd(DateInterval.Day, 1, CurrentDay.Value)
        End While

        hText = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADLoading, ELabel.ELLoadEnd)
        ' Clears the progress text from the status bar before the final message.
        GGlobal.mdiMainForm.MyStatusBar.State(GGlobal.mdiMainForm.hWndMain.StatusPanel.StatusPanelPanel1, "")
        FileLoaded.Log(hText)
        FileLoaded.CloseLog()
        Cursor = Cursors.Default
        MsgBox(hText)

    End Sub

    ''' <summary>
    ''' Validates the month of the selected tree node, or the season when the root node is selected.
    ''' Each branch checks the rules first, shows the first broken one, and asks for confirmation
    ''' before applying.
    ''' </summary>
    Private Sub ValidateSeason_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdValidateSeasonMonth.Click

        ' Nothing happens when no tree node is selected.
        If treeSeasonMonth.SelectedNode Is Nothing Then Exit Sub

        Dim status As Boolean = True
        Dim selectedItem As TreeItem = CType(treeSeasonMonth.SelectedNode.Tag, TreeItem)


        ' Month nodes are MonthItem instances; the season root is a plain TreeItem.
        If TypeOf selectedItem Is MonthItem Then

            Dim errtitle As String = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADLoading, ELabel.ELMonthValidationTitle) & " - " & selectedItem.Text
            Dim err As GError = New Validator().ValidateMonthValidation(curDate)

            If Not err Is Nothing Then
                Validator.DisplayError(errtitle, Me.Icon, err)
                Exit Sub
            End If

            If MsgBox(GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADLoading, ELabel.ELMonthValidationWarningText), _
                      MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, _
                      errtitle) <> MsgBoxResult.Yes Then Exit Sub


            ' The month is taken from the selected node's DateInMonth, and ApplyMonthValidation
            ' passes its first day on.
            status = Validator.ApplyMonthValidation(New GBDate(CType(selectedItem, MonthItem).DateInMonth))

        Else
            Dim errtitle As String = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADLoading, ELabel.ELSeasonValidationTitle) & " - " & selectedItem.Text

            Dim err As GError = New Validator().ValidateSeasonValidation()

            If Not err Is Nothing Then
                Validator.DisplayError(errtitle, Me.Icon, err)
                Exit Sub
            End If
            If MsgBox(GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADLoading, ELabel.ELSeasonValidationWarningText), _
                      MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, _
                      errtitle) <> MsgBoxResult.Yes Then Exit Sub
            status = Validator.ApplySeasonValidation()

        End If

        ' The node's icon follows the outcome. The early exits above leave it unchanged, and on
        ' failure GA.Error is displayed.
        selectedItem.Validated = status
        If Not status Then
            GUI.GErrorMessage.Display(GAccountGAGlobal_definst.GA.Error, True)

        End If


    End Sub

    ''' <summary>
    ''' Holds a snapshot of the validation state taken when the instance is built. Callers create a
    ''' new Validator to see changes made since then. Its shared members query the database
    ''' directly, without the snapshot.
    ''' </summary>
    Private Class Validator

        ''' <summary>
        ''' The season period is built from the configured start and end dates when the Validator is
        ''' created.
        ''' </summary>
        Private mvarSeasonPeriod As New GBTimePeriod(GDataGDGlobal_definst.GD.GDConfig.StartDate, GDataGDGlobal_definst.GD.GDConfig.EndDate)

        Public ReadOnly Property SeasonPeriod() As GBTimePeriod
            Get
                Return mvarSeasonPeriod
            End Get
        End Property

        ''' <summary>
        ''' Returns the configured FrenchFiscalRule flag, which decides whether the stricter
        ''' ordering rules apply in each Validate method.
        ''' </summary>
        Public ReadOnly Property FrenchFiscalRule
            Get
                Return GDataGDGlobal_definst.GD.GDConfig.FrenchFiscalRule
            End Get
        End Property


        ''' <summary>
        ''' _SeasonValidated is True when the journal holds a season validation row.
        ''' _MonthValidations holds the StartDate of each month validation row. _DayValidations
        ''' holds the accounting dates whose cash states all carry the validate bit.
        ''' </summary>
        Private _SeasonValidated As Boolean
        Private _MonthValidations As New List(Of Date)
        Private _DayValidations As New List(Of Date)
        Public Sub New()
            ' Select the relevant information for validations, in ValidationJournal and cashstate entries
            'month validation
            'season validation
            'day validation

            'The following query has for purpose to select every line of ValidationJournal which concern either Season or Month validations
            Dim sqlQuery As String = "SELECT ValidationType, StartDate, EndDate, RowType"
            sqlQuery &= " FROM ValidationJournal"
            sqlQuery &= " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal
            ' Only validation rows of the month or season type are selected.
            sqlQuery &= " AND RowType=" & CInt(GAccount.GDeclaration.ERowType.RowValidation)
            sqlQuery &= " AND (ValidationType=" & CInt(EMonthValidation)
            sqlQuery &= " OR ValidationType=" & CInt(ESeasonValidation)
            sqlQuery &= ")"
            Dim rdoResult As GBasic.GMDBResultSet = Nothing
            Dim nbLines As Integer
            Dim ValidationType As GAccount.GDeclaration.EValidationJournalType

            ' If this query fails, no month counts as validated and neither does the season.
            If GAccountGAGlobal_definst.GA.ExecuteQueryWithResult(sqlQuery, rdoResult, nbLines) Then

                While Not rdoResult.EOF
                    ' According to validation type, register the month as validated or the season as validated.
                    ValidationType = CInt(rdoResult.rdoColumns("ValidationType").Value)
                    Select Case ValidationType
                        Case GAccount.GDeclaration.EValidationJournalType.EMonthValidation
                            ' Register the month as validated
                            _MonthValidations.Add(rdoResult.rdoColumns("StartDate").Value)
                        Case GAccount.GDeclaration.EValidationJournalType.ESeasonValidation
                            ' Register the season as validated
                            _SeasonValidated = True

                    End Select
                    rdoResult.MoveNext()
                End While
            End If
            ' The result set is closed before rdoResult is reused for the next query.
            If Not rdoResult Is Nothing Then
                rdoResult.Close()
            End If

            'The following query has for purpose to select every line of CashState and aggregating them by accounting date, in order to create statistics about all the cash states for each day.
            'A day is then added to the _DayValidations collection only if all the cashstates of that day are already validated.
            sqlQuery = "SELECT InternalRef, AccountingDate, Status"
            sqlQuery &= " FROM CashState "
            sqlQuery &= " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal
            sqlQuery &= " AND AccountingDate>=" & SeasonPeriod.StartDate.DateVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            sqlQuery &= " AND AccountingDate<=" & SeasonPeriod.EndDate.DateVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            sqlQuery &= " ORDER BY AccountingDate"

            ' If this query fails, no day counts as validated.
            If GAccountGAGlobal_definst.GA.ExecuteQueryWithResult(sqlQuery, rdoResult, nbLines) Then

                Dim DayToCashStateValidity As New Dictionary(Of Date, Boolean)
                Dim _cashstateStatus As Integer
                Dim _date As Date
                Dim _isValidated As Boolean

                While Not rdoResult.EOF
                    ' For each cash state calculate if it is already validated
                    _cashstateStatus = rdoResult.rdoColumns("Status").Value
                    _date = rdoResult.rdoColumns("AccountingDate").Value
                    _isValidated = (_cashstateStatus And GAccount.GDeclaration.ECashStateStatus.EVSCashValidate) = GAccount.GDeclaration.ECashStateStatus.EVSCashValidate

                    'If the day is not created yet, add it.
                    'If the day is already on the list and the currently calculated CS validity is false,
                    'force the day to be set to false.
                    'So as a result, the day (accounting date) dictionary, concerning day validity, is only set to true when 
                    'all the cashstates of a day are validated.
                    If Not DayToCashStateValidity.ContainsKey(_date) Then
                        ' For example, a day whose three cash states are validated, not validated
                        ' and validated is set True, then False, and stays False.
                        DayToCashStateValidity(_date) = _isValidated
                    ElseIf DayToCashStateValidity(_date) AndAlso Not _isValidated Then
                        DayToCashStateValidity(_date) = False
                    End If
                    rdoResult.MoveNext()
                End While
                If Not rdoResult Is Nothing Then
                    rdoResult.Close()
                End If
                ' Register the days whose cash states are all validated.
                For Each _date In DayToCashStateValidity.Keys
                    If DayToCashStateValidity(_date) Then
                        ' Register the day as validated
                        _DayValidations.Add(_date)
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' Any day of the month maps to the month's first day, which must match a stored StartDate
        ''' exactly.
        ''' </summary>
        Public Function IsMonthValidated(ByVal DayInMonth As GBDate) As Boolean

            Return _MonthValidations.Contains(DayInMonth.StartOfMonth.Value)

        End Function

        ''' <summary>
        ''' Exact Date equality with the stored accounting dates, so a Day with a time part finds no
        ''' match.
        ''' </summary>
        Public Function IsDayValidated(ByVal Day As GBDate) As Boolean

            Return _DayValidations.Contains(Day.Value)

        End Function

        Public Function IsSeasonValidated() As Boolean

            Return _SeasonValidated

        End Function

        ''' <summary>
        ''' Queries the cash states directly instead of the snapshot. The count returned through
        ''' percentage must be above zero, so a day without cash states is not treated as validated.
        ''' </summary>
        Public Shared Function AreCashStatesValidated(ByVal Day As GBDate) As Boolean
            Dim percentage As Integer
            Return HaveAllCashStatesStatus(Day, GAccount.GDeclaration.ECashStateStatus.EVSCashValidate, percentage) _
                                AndAlso percentage > 0
        End Function

#Region "Validation"

        ''' <summary>
        ''' Returns an error for the first rule that fails for validating Day, or Nothing. The rules
        ''' are: not already validated; at least one SCash state, all accounted. Under
        ''' FrenchFiscalRule also: current season; season and month not validated; not in the
        ''' future; earlier months validated; no later month or day validated; earlier days with
        ''' SCash states validated.
        ''' </summary>
        Public Function ValidateDayValidation(ByVal Day As GBDate) As GError

            If IsDayValidated(Day) Then
                Return MakeError(ELabel.ELVErrDayAlreadyValidated)
            End If

            Dim _state As Boolean = True

            ' _state ends True only when the day has no SCash states at all. haveAllStates is
            ' False exactly when an SCash state lacks EStatusAccounted. For example, with two
            ' SCash states where the second lacks the bit, that state is returned, _state is
            ' False, and the not-accounted error follows.
            Dim haveAllStates As Boolean = If(FindFirstSCashStateWithoutStatus(Day, ECashStateStatus.EStatusAccounted, _state) Is Nothing, True, _state)

            If _state Then
                Return MakeError(ELabel.ELVErrNoSCashState)
            ElseIf Not haveAllStates Then
                Return MakeError(ELabel.ELVErrSomeSCashStatesNotAcounted)
            End If


            If FrenchFiscalRule Then

                If Not GBasicGBGlobal_definst.GB.IsSeasonCurrent Then
                    Return MakeError(ELabel.ELVErrSeasonIsNotFCurrent)
                End If
                If IsSeasonValidated() Then
                    Return MakeError(ELabel.ELVErrSeasonAlreadyValidated)
                End If
                If IsMonthValidated(Day) Then
                    Return MakeError(ELabel.ELVErrMonthAlreadyValidated)
                End If
                If Day.IsSupTo(New GBDate(Now)) Then
                    Return MakeError(ELabel.ELVErrDayInFuture)
                End If


                ' currentMonth runs from the first to the last day of Day's month.
                Dim currentMonth = GetMonth(Day)

                ' Verify that every previous month of the season is validated
                Dim _Month = FindFirstNotValidatedMonthBefore(currentMonth)

                If Not _Month Is Nothing Then
                    Return MakeError(ELabel.ELVErrPreviousMonthNotValidated, New MonthItem(_Month.StartDate.Value).Text)
                End If


                ' Verify that no following month is validated
                _Month = FindFirstValidatedMonthAfter(currentMonth)

                If Not _Month Is Nothing Then
                    Return MakeError(ELabel.ELVErrNextMonthAlreadyValidated, New MonthItem(_Month.StartDate.Value).Text)
                End If

                ' Verify that the previous days of the month are already validated
                Dim day2 As New GBDate(Day.StartOfMonth.Value)
                ' Walks from the first of the month up to the day before Day. An unvalidated day
                ' matters only if it has an SCash state.
                While day2.IsInfTo(Day)
                    If Not IsDayValidated(day2) Then
                        If ExistSCashState(day2) Then ' Verify If day2 is a cashstateDay
                            Return MakeError(ELabel.ELVErrPreviousDayNotValidated, day2.Value)
                        End If
                    End If
                    day2.Value = day2.Value.AddDays(1)
                End While
                ' Verify that no other succeeding days are validated
                Dim _day As Object = FindFirstValidatedDayAfter(Day)

                If Not _day Is Nothing Then
                    Return MakeError(ELabel.ELVErrNextDayAlreadyValidated, _day.Value)
                End If
            End If
            ' Everything's verified
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns an error for the first rule that fails for validating the month containing
        ''' DayInMonth, or Nothing. Season and month must not be validated, and every day of the
        ''' month with an SCash state must be validated. Under FrenchFiscalRule the checks also
        ''' cover the current season, the future, month order and later validated days.
        ''' </summary>
        Public Function ValidateMonthValidation(ByVal DayInMonth As GBDate) As GError

            Dim Month = GetMonth(DayInMonth)

            If IsSeasonValidated() Then

                Return MakeError(ELabel.ELVErrSeasonAlreadyValidated)
            End If

            If IsMonthValidated(DayInMonth) Then
                Return MakeError(ELabel.ELVErrMonthAlreadyValidated)
            End If

            Dim _date As New GBDate(Month.StartDate.Value)

            ' verify that every day of the month with a cash state is already validated
            While _date.IsInfOrEgalTo(Month.EndDate)
                If Not IsDayValidated(_date) Then
                    If ExistSCashState(_date) Then ' Verify if the day has a cash state
                        Return MakeError(ELabel.ELVErrSomeDaysNotValidated, _date.Value)
                    End If

                End If

                _date.Value = _date.Value.AddDays(1)

            End While


            If FrenchFiscalRule Then
                If Not GBasicGBGlobal_definst.GB.IsSeasonCurrent Then
                    Return MakeError(ELabel.ELVErrSeasonIsNotFCurrent)
                End If


                If Month.StartDate.IsSupTo(New GBDate(Now)) Then
                    Return MakeError(ELabel.ELVErrMonthInFuture)
                End If


                ' Verify that every previous month of the season is validated
                Dim _Month = FindFirstNotValidatedMonthBefore(Month)

                If Not _Month Is Nothing Then
                    Return MakeError(ELabel.ELVErrPreviousMonthNotValidated, New MonthItem(_Month.StartDate.Value).Text)
                End If


                ' Verify that no following month is validated
                _Month = FindFirstValidatedMonthAfter(Month)

                If Not _Month Is Nothing Then
                    Return MakeError(ELabel.ELVErrNextMonthAlreadyValidated, New MonthItem(_Month.StartDate.Value).Text)
                End If

                ' No day after the month's last day may already be validated.
                Dim _Day As Object = FindFirstValidatedDayAfter(DayInMonth.EndOfMonth)

                If Not _Day Is Nothing Then
                    Return MakeError(ELabel.ELVErrNextDayAlreadyValidated, _Day.Value)
                End If
            End If

            ' Everthing's verified
            Return Nothing
        End Function
        ''' <summary>
        ''' Returns an error if the season is already validated, if any month touched by the season
        ''' is not validated, or, under FrenchFiscalRule, if a current SCash state still exists or
        ''' the season is not current.
        ''' </summary>
        Public Function ValidateSeasonValidation() As GError
            ' if the Season is already validated, don't validate.


            If IsSeasonValidated() Then
                Return MakeError(ELabel.ELVErrSeasonAlreadyValidated)
            End If


            ' Verify that every month of the season is validated


            Dim _month = GetMonth(SeasonPeriod.StartDate)
            ' Walks month by month from the month holding the season start while months overlap
            ' the season. For example, a season from mid-December to mid-April checks December,
            ' January, February, March and April.
            While _month.EndDate.IsSupOrEgalTo(SeasonPeriod.StartDate) AndAlso _month.StartDate.IsInfOrEgalTo(SeasonPeriod.EndDate)
                If Not IsMonthValidated(_month.StartDate) Then
                    Return MakeError(ELabel.ELVErrSomeMonthsNotValidated, New MonthItem(_month.StartDate.Value).Text)
                End If
                _month = GetMonth(New GBDate(_month.EndDate.Value.AddDays(1)))
            End While

            If FrenchFiscalRule Then

                ' Verify that there is no CS that currently "works" anymore
                If GSaleGSLGlobal_definst.GSL.ExistAnyCurrentSCashState(UI.company.Code) Then
                    Return MakeError(ELabel.ELVErrSomeCurrentSCashStates)
                End If


                If Not GBasicGBGlobal_definst.GB.IsSeasonCurrent Then
                    Return MakeError(ELabel.ELVErrSeasonIsNotFCurrent)
                End If

            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Rules for loading or unloading Day, as used by the double-click dialog. The day must not
        ''' be validated. Under FrenchFiscalRule the season and month must also not be validated,
        ''' the season must be current, and no later day may be validated.
        ''' </summary>
        Public Function ValidateLoadingUnloading(ByVal Day As GBDate) As GError
            If IsDayValidated(Day) Then
                Return MakeError(ELabel.ELVErrDayAlreadyValidated)
            End If

            If FrenchFiscalRule Then
                If IsSeasonValidated() Then
                    Return MakeError(ELabel.ELVErrSeasonAlreadyValidated)
                End If
                If IsMonthValidated(Day) Then
                    Return MakeError(ELabel.ELVErrMonthAlreadyValidated)
                End If
                If Not GBasicGBGlobal_definst.GB.IsSeasonCurrent Then
                    Return MakeError(ELabel.ELVErrSeasonIsNotFCurrent)
                End If
                Dim _Day As Object = FindFirstValidatedDayAfter(Day)

                If Not _Day Is Nothing Then
                    Return MakeError(ELabel.ELVErrNextDayAlreadyValidated, _Day.Value)
                End If
            End If

            Return Nothing
        End Function

#End Region

#Region "Validations methods"

        ''' <summary>
        ''' These shared calls write the validation for the form's company. The month validation is
        ''' keyed by the month's first day.
        ''' </summary>
        Public Shared Function ApplyMonthValidation(ByVal DayInMonth As GBDate) As Boolean
            Return GAccountGAGlobal_definst.GA.ValidateMonth(UI.company.Code, DayInMonth.StartOfMonth)
        End Function

        Public Shared Function ApplyDayValidation(ByVal Day As GBDate) As Boolean
            Return GAccountGAGlobal_definst.GA.ValidateDay(UI.company.Code, Day)
        End Function

        Public Shared Function ApplySeasonValidation() As Boolean
            Return GAccountGAGlobal_definst.GA.ValidateSeason(UI.company.Code)
        End Function

#End Region

#Region "toolsMethod"
        Public Shared Sub DisplayError(ByVal Title As String, ByVal Icon As System.Drawing.Icon, ByVal Err As GError)
            GUI.GErrorMessage.Display(Err, True, , Title, Icon)
        End Sub

        ''' <summary>
        ''' The error text is the generic ELValidationNotPossible line followed by the specific
        ''' reason on a new line. Info carries the date or month label, when one applies, as extra
        ''' detail.
        ''' </summary>
        Private Shared Function MakeError(ByVal message As ELabel, Optional ByVal Info As String = "") As GError
            Dim err As New GError

            Dim errText As String = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADLoading, ELabel.ELValidationNotPossible) _
                                    & vbNewLine & GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADLoading, message)
            err.InitWithString(errText, GBasic.GDeclaration.EErrorLevel.ErrorInformation, , , Info)

            Return err
        End Function

        ''' <summary>
        ''' Period from the first to the last day of the month containing DayInMonth.
        ''' </summary>
        Private Shared Function GetMonth(ByVal DayInMonth As GBDate) As GBTimePeriod
            Return New GBTimePeriod(DayInMonth.StartOfMonth, DayInMonth.EndOfMonth)
        End Function

        ''' <summary>
        ''' Returns True when every cash state of Day has all bits of status, including when the day
        ''' has none. Count is incremented per cash state and never reset, so callers start it at
        ''' zero.
        ''' </summary>
        Private Shared Function HaveAllCashStatesStatus(ByVal Day As GBDate, ByVal status As GSale.GDeclaration.ECashStateStatus, ByRef Count As Integer) As Boolean

            Dim CS As New GCashState

            Dim Status_ As Boolean = True
            Dim CSFound As Boolean

            CSFound = GAccountGAGlobal_definst.GA.FindFirstCashState(UI.company.Code, Day, CS)
            While CSFound
                Count = Count + 1
                Status_ = Status_ AndAlso (CS.Status And status) = status
                CSFound = GAccountGAGlobal_definst.GA.FindNextCashState(UI.company.Code, Day, CS)

            End While

            Return Status_
        End Function

        ''' <summary>
        ''' Returns the first SCash state of Day missing any bit of status, or Nothing. Empty stays
        ''' True only when no SCash state exists. The Finally block disconnects on every exit,
        ''' including the early Return.
        ''' </summary>
        Private Shared Function FindFirstSCashStateWithoutStatus(ByVal Day As GBDate, ByVal status As GSale.GDeclaration.ECashStateStatus, ByRef Empty As Boolean) As GSCashState
            Dim SCS As New GSCashState
            Dim SCSFound As Boolean
            Dim FileName As String = String.Empty

            Try

                Empty = True

                SCSFound = GSaleGSLGlobal_definst.GSL.FindFirstSCashStateWithDate(UI.company.Code, Day, True, FileName, SCS)

                While SCSFound
                    Empty = False
                    If (SCS.Status And status) <> status Then
                        Return SCS
                    End If

                    SCS = New GSCashState

                    SCSFound = GSaleGSLGlobal_definst.GSL.FindNextSCashStateWithDate(UI.company.Code, Day, True, FileName, SCS)

                End While

            Finally
                GSaleGSLGlobal_definst.GSL.DisconnectSCashState()
            End Try
            ' So it must return nothing
            Return Nothing

        End Function
        ''' <summary>
        ''' Reports whether Day has any SCash state, disconnecting afterwards whatever the outcome.
        ''' </summary>
        Private Shared Function ExistSCashState(ByVal Day As GBDate) As Boolean
            Dim SCS As New GSCashState
            Dim FileName As String = String.Empty

            Try
                Return GSaleGSLGlobal_definst.GSL.FindFirstSCashStateWithDate(UI.company.Code, Day, False, FileName, SCS)
            Finally
                GSaleGSLGlobal_definst.GSL.DisconnectSCashState()
            End Try
        End Function

        ''' <summary>
        ''' Scans day by day from the day after Day up to the season end and returns the first day
        ''' in _DayValidations, or Nothing.
        ''' </summary>
        Private Function FindFirstValidatedDayAfter(ByVal Day As GBDate) As GBDate
            ' find the first validated day after the Day
            Dim DateCandidiate As New GBDate(Day.Value.AddDays(1))

            While DateCandidiate.IsInfOrEgalTo(SeasonPeriod.EndDate)
                If IsDayValidated(DateCandidiate) Then
                    Return DateCandidiate
                End If
                DateCandidiate.Value = DateCandidiate.Value.AddDays(1)

            End While

            Return Nothing
        End Function

        ''' <summary>
        ''' Scans whole months after Month while their first day is within the season and returns
        ''' the first one validated, or Nothing.
        ''' </summary>
        Private Function FindFirstValidatedMonthAfter(ByVal Month As GBTimePeriod) As GBTimePeriod
            ' find the first validated month after the Month
            Dim DateCandidiate As GBTimePeriod = GetMonth(New GBDate(Month.EndDate.Value.AddDays(1)))

            While DateCandidiate.StartDate.IsInfOrEgalTo(SeasonPeriod.EndDate)
                If IsMonthValidated(DateCandidiate.StartDate) Then
                    Return DateCandidiate
                End If
                DateCandidiate = GetMonth(New GBDate(DateCandidiate.EndDate.Value.AddDays(1)))

            End While

            Return Nothing
        End Function

        ''' <summary>
        ''' Walks backward from the month before Month while months still reach into the season,
        ''' returning the nearest earlier unvalidated month. For example, if December and February
        ''' are both unvalidated, checking March returns February.
        ''' </summary>
        Private Function FindFirstNotValidatedMonthBefore(ByVal Month As GBTimePeriod) As GBTimePeriod
            ' find the first not validated month before the Month
            Dim DateCandidiate As GBTimePeriod = GetMonth(New GBDate(Month.StartDate.Value.AddDays(-1)))

            While DateCandidiate.EndDate.IsSupOrEgalTo(SeasonPeriod.StartDate)
                If Not IsMonthValidated(DateCandidiate.StartDate) Then
                    Return DateCandidiate
                End If
                DateCandidiate = GetMonth(New GBDate(DateCandidiate.StartDate.Value.AddDays(-1)))

            End While

            Return Nothing
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Wraps a TreeNode and stores itself in the node's Tag, which lets handlers get the item back
    ''' from treeSeasonMonth.SelectedNode.
    ''' </summary>
    Private Class TreeItem

        Public Sub New(ByVal Text As String)

            Me.Text = Text
            Node = New TreeNode(Text)
            Node.Tag = Me

        End Sub

        Public ReadOnly Text As String
        Public ReadOnly Node As TreeNode

        Private _validated As Boolean
        ''' <summary>
        ''' The setter puts the same image index on the normal, state and selected images, so the
        ''' validated icon does not change when the node is selected.
        ''' </summary>
        Public Property Validated() As Boolean
            Get
                Return _validated
            End Get
            Set(ByVal value As Boolean)
                Me.Node.ImageIndex = CInt(IIf(value, ValidationImageEnum.Validated, ValidationImageEnum.None))
                Me.Node.StateImageIndex = Me.Node.ImageIndex
                Me.Node.SelectedImageIndex = Me.Node.ImageIndex
                _validated = value
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return Text
        End Function

    End Class

    ''' <summary>
    ''' Image indexes used by TreeItem.Validated: None is 0 and Validated is 1.
    ''' </summary>
    Private Enum ValidationImageEnum
        None
        Validated
    End Enum

    ''' <summary>
    ''' Tree item for one month. Its text is the translated month label followed by the year, and
    ''' DateInMonth keeps the date it was created from.
    ''' </summary>
    Private Class MonthItem
        Inherits TreeItem

        Public DateInMonth As DateTime

        Public Sub New(ByVal DateInMonth As DateTime)
            MyBase.New(FormatMonthTitle(DateInMonth))
            Me.DateInMonth = DateInMonth
        End Sub

        Private Shared Function FormatMonthTitle(ByVal d As DateTime)
            Return GUIGUIGlobal_definst.GU.Translator.GetMonthLabel(d.Month) & " " & d.Year
        End Function

    End Class

    ''' <summary>
    ''' A month node moves the calendar to that month and shows the calendar panel. The season node
    ''' hides the panel and refreshes the unvalidate button state.
    ''' </summary>
    Private Sub treeSeasonMonth_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeSeasonMonth.AfterSelect
        If TypeOf treeSeasonMonth.SelectedNode.Tag Is MonthItem Then
            ' update fpcalendar month date.
            Dim d As MonthItem = CType(treeSeasonMonth.SelectedNode.Tag, MonthItem)
            ' Once frmLoaded is True, any Change event raised by this assignment goes through
            ' fpCalendar1_Change, which repaints the month and updates curDate.
            fpCalendar.CurrentDate = d.DateInMonth.ToString("yyyyMMdd")
            SplitContainer1.Panel2.Visible = True
        Else
            SplitContainer1.Panel2.Visible = False
            UpdateContext()
        End If
    End Sub

    ''' <summary>
    ''' Collapsing is always cancelled, so the tree stays fully expanded after LoadMonths.
    ''' </summary>
    Private Sub treeSeasonMonth_BeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles treeSeasonMonth.BeforeCollapse
        e.Cancel = True
    End Sub
End Class
