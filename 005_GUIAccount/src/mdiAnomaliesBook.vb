' Edits and runs an anomalies book report: the user builds a grid of criteria rows (criterion
' code, equal or not-equal flag, value, name), then picks a company, a period or a calendar, and
' three grouping levels. On load, an existing report is found by its code, and its stored criteria
' are read into five collections and laid out as grid rows. Both running and saving call
' InitCollections first, which rebuilds the five collections and their display strings from the
' grid. cmdReport hands these to GReportAnomaliesBook for Make, Header and Edit. SaveData writes
' them as report criteria inside one database transaction. nbList must always equal the number of
' grid rows, and frmLoaded keeps UpdateContext idle until Load has finished filling the controls.
Option Strict Off
Option Explicit On
Imports GSale.GSaleRC
Imports GBasic.GBDeclaration
Imports GGlobal.UI
Imports GGlobal.MMessage
Imports GGlobal.MScreen
Imports GGlobal.MDB
Imports GGlobal.BatchType
Imports C1.Win.C1TrueDBGrid
Friend Class mdiAnomaliesBook
	Inherits GGlobal.AbstractMDIForm
	''' <summary>
	''' Report model. Load fills it through FindReport when the Create flag is off; CmdSave and
	''' CmdSaveTo pass it to frmNewModel, and SaveData writes it back.
	''' </summary>
	Private Report As New GUIReport
	''' <summary>
	''' Key under which this form sits in mdiMainForm.MDIs. It is set once at construction and
	''' removed again in the Closed handler.
	''' </summary>
	Private MDIKey As String
	Private X As New GUI.GXArray
	
	''' <summary>
	''' Codes used to look up this form's texts. E1 and E2 are not shown on any control: they become
	''' se1 and se2, the two period errors raised by cmdReport.
	''' </summary>
	Private Enum ELabel
		ETitle = 0
		ELClose = 1
		
		EColCrit = 2
		EColvalue = 3
		EcmdNew = 4
		EcmdSup = 5
		
		Elblexp = 6
		
		ETab1 = 7
		ETab2 = 8
		
		EcmdReport = 9
		EFraDates = 10
		EDateDeb = 11
		EDateFin = 12
		E1 = 13
		E2 = 14
		EcmdSave = 15
		ElblCalendar = 16
        ELblSaveTo = 17
        EColName = 18
    End Enum

    ''' <summary>
    ''' Column positions in each criteria row. cmdEdit and List_FetchRowStyle use the literals 0 to
    ''' 3 for these same columns, so renumbering them means changing those methods as well.
    ''' </summary>
    Const CCRIT As Short = 0, CEGAL As Short = 1, CVALUE As Short = 2, CNAME As Short = 3
    ''' <summary>
    ''' Count of criteria rows. cmdNew and cmdDelete keep it in step with the rows, InitCollections
    ''' loops over rows 0 to nbList-1, and UpdateContext enables Edit only when it is above zero.
    ''' </summary>
    Private nbList As Short
    Private SLoad As String, SHalfLoad As String
    Private nbrcomp As Short, nbrUser As Short, nbrPV As Short, nbrCD As Short, se1 As String, se2 As String
    Private companys As GBasic.GBString
    ''' <summary>
    ''' One collection per criterion kind. LoadReport fills them from the stored report, and
    ''' InitCollections replaces them with what the grid holds before a run or a save.
    ''' </summary>
    Private Users As GReport.GCollectionGCriteria, CDs As GReport.GCollectionGCriteria, PVs As GReport.GCollectionGCriteria, TNs As GReport.GCollectionGCriteria, Errs As GReport.GCollectionGCriteria
    ''' <summary>
    ''' Display texts built next to each collection by FillColCrit and CheckColCrit; cmdReport reads
    ''' SCompanys for the report header.
    ''' </summary>
    Private SCompanys As String, SUsers As String, SPVs As String, SCDs As String, STNs As String, SErrs As String
    ''' <summary>
    ''' Load sets controls whose Change events call UpdateContext; this flag stays False until Load
    ''' ends, so those early events do nothing.
    ''' </summary>
    Private frmLoaded As Boolean
    ''' <summary>
    ''' Makes the form a child of mdiMainForm, shows the main form, then registers this form under a
    ''' new key.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        MdiParent = mdiMainForm
        mdiMainForm.Show()
        Form_Initialize_Renamed()
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Me.Close()
	End Sub
	
    ''' <summary>
    ''' Opens frmCriteria on a default row (criterion code 3, equality on, empty value and name).
    ''' Only on OK does it grow nbList and fill the new last row.
    ''' </summary>
    Private Sub cmdNew_Click(sender As Object, e As EventArgs) Handles cmdNew.Click
        Dim myCriteria As New GReport.GCriteria
        myCriteria.Criteria.Value = CStr(3)
        myCriteria.Egality.Value = True
        myCriteria.Value.Value = String.Empty
        myCriteria.Name.Value = String.Empty

        Dim MyFrmCriteria As New frmCriteria
        MyFrmCriteria.Init(myCriteria, Me.List.Columns(0).ValueItems)
        If MyFrmCriteria.ShowDialog() = Windows.Forms.DialogResult.OK Then
            nbList = nbList + 1
            ' A grid edit still in progress is committed before the row count changes. The first
            ' row instead sizes the storage to one row of four columns.
            If nbList <> 1 Then
                Me.List.UpdateData()
                X.Insert(1, nbList - 1)
            Else
                X.Redim(0, nbList - 1, 0, 3)
            End If
            X.Value(nbList - 1, CCRIT) = CLng(myCriteria.Criteria.Value)
            ' The equality flag is stored as a number. cmdEdit reads a stored 0 back as equality,
            ' so this conversion and cmdEdit's test must stay in step.
            X.Value(nbList - 1, CEGAL) = CLng(IIf(myCriteria.Egality.Value, GDeclaration.EEgalCriteria.EEgal, GDeclaration.EEgalCriteria.ENoEgal))
            X.Value(nbList - 1, CVALUE) = myCriteria.Value.Value
            X.Value(nbList - 1, CNAME) = myCriteria.Name.Value
            ' Selects the new row, so an immediate Delete or Edit acts on it.
            Me.List.Bookmark = nbList - 1
            Me.List.Refresh()
            Me.cmdDelete.Enabled = True
            Me.UpdateContext()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected row after confirmation, then selects the row above it, or row 0.
    ''' Example: with 3 rows and row 2 selected, nbList drops to 2 and row 1 becomes selected. Any
    ''' runtime error jumps to L0, which also skips UpdateContext.
    ''' </summary>
    Private Sub cmdDelete_Click(sender As Object, e As EventArgs) Handles cmdDelete.Click
        On Error GoTo L0
        Dim i As Short
        ' The row index is read before the confirmation box opens, so the row that was selected
        ' when Delete was clicked is the one removed.
        i = CShort(Me.List.Bookmark)

        If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then
            nbList = nbList - 1
            If nbList <> 0 Then
                Me.List.UpdateData()
            End If
            X.Delete(1, i)
            If nbList > 0 Then
                If i > 0 Then
                    Me.List.Bookmark = i - 1
                Else
                    Me.List.Bookmark = 0
                End If
            End If
            Me.List.Refresh()
            If nbList = 0 Then
                Me.cmdDelete.Enabled = False
            End If
        End If
        UpdateContext()
L0:
    End Sub

    ''' <summary>
    ''' Asks for a period and copies both dates into the masked fields unless the dialog reports a
    ''' cancel.
    ''' </summary>
    Private Sub cmdPeriod_Click(sender As Object, e As EventArgs) Handles cmdPeriod.Click
        Dim myDateDeb As New GBasic.GBDate, myDateEnd As New GBasic.GBDate, cancel As New GBasic.GBBoolean
        GUIGeskiGUIGlobal_definst.GUG.ShowPeriod(myDateDeb, myDateEnd, cancel)
        If cancel.Value = False Then
            Me.mskDateDeb.Text = myDateDeb.DateFormatString
            Me.mskDateEnd.Text = myDateEnd.DateFormatString
        End If
    End Sub

	''' <summary>
	''' A report not yet stored first needs a code and label from frmNewModel; if that dialog sets
	''' cal, nothing is saved. An existing report is saved at once.
	''' </summary>
	Private Sub CmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
        Dim MNewModel As New frmNewModel
        If Create Then
            MNewModel.Report = Report
            MNewModel.RType = GDeclaration.EReportType.ERTAnomaliesBook
            MNewModel.ShowDialog()
            If MNewModel.cal Then Return
        End If
        Me.SaveData()
	End Sub
	
	''' <summary>
	''' Always opens frmNewModel, prefilled with the current code and label. Its Create value then
	''' decides whether SaveData adds a new report or updates the existing one.
	''' </summary>
	Private Sub CmdSaveTo_Click(sender As Object, e As EventArgs) Handles CmdSaveTo.Click
        Dim MNewModel As New frmNewModel
        MNewModel.Report = Report
        MNewModel.RType = GDeclaration.EReportType.ERTAnomaliesBook
        MNewModel.RDefaultCode = RCode.Value
        MNewModel.RDefaultLabel = RLabel.Value
        MNewModel.ShowDialog()

        If MNewModel.cal Then Return
        Me.Create = MNewModel.Create
        Me.SaveData()
	End Sub
	
    ''' <summary>
    ''' Runs on every activation, not only the first: focus returns to the start date, and
    ''' HandleShowReport receives a delegate that clicks cmdReport.
    ''' </summary>
    Private Sub mdiAnomaliesBook_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        mskDateDeb.Focus()
        HandleShowReport(New GUI.GLaunch.LaunchEventHandler(AddressOf Me.cmdReport.PerformClick), Nothing)
    End Sub

    ''' <summary>
    ''' Str puts a leading space before a positive number and Trim removes it. Example: counter 7
    ''' gives key "7", and the counter moves on to 8 for the next form.
    ''' </summary>
    Private Sub Form_Initialize_Renamed()
        MDIKey = Trim(Str(mdiMainForm.MDIKey))
        mdiMainForm.MDIs.Add(Me, MDIKey)
        mdiMainForm.MDIKey = mdiMainForm.MDIKey + 1
    End Sub

    ''' <summary>
    ''' Order matters here. InitList must fill the column value items before rows are bound.
    ''' FindReport must fill Report before LoadList, because LoadReport reads its criteria from
    ''' Report. The grouping lists get their default of 11 in LoadGRPList; a stored report then
    ''' overwrites them with its own values.
    ''' </summary>
    Private Sub mdiAnomaliesBook_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.frmLoaded = False
        mdiMainForm.Cursor = Cursors.WaitCursor
        mdiMainForm.CenterMDI(Me)
        mskDateDeb.Text = StartDate.DateFormatString
        mskDateEnd.Text = EndDate.DateFormatString
        Call LoadGcmbCalendar()
        Call LoadMessage()
        Call LoadGRPList()
        Call InitList()
        If Create = False Then
            Call MGUIAccount.FindReport(company.Code, GDeclaration.EReportType.ERTAnomaliesBook, RCode, Report)
            Me.GcmbCalendar.BoundText = Report.CalendarCode.Value
            Me.lstGrp1.BoundText = Report.CumulType
            Me.lstGrp2.BoundText = Report.CumulType2
            Me.lstGrp3.BoundText = Report.CumulType3
            Me.Text = Me.Text & " - " & Report.Code.Value
        End If
        Call LoadList()
        Me.frmLoaded = True
        Me.UpdateContext()
        mdiMainForm.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Closing the list connections ignores errors. Error trapping is switched back on before the
    ''' key is removed, so a failure there is not hidden.
    ''' </summary>
    Private Sub mdiAnomaliesBook_Closed(sender As Object, e As EventArgs) Handles MyBase.Closed
        On Error Resume Next
        Me.lstGrp1.GConnectClose()
        Me.lstGrp2.GConnectClose()
        Me.lstGrp3.GConnectClose()
        Me.GcmbCalendar.GConnectClose()
        On Error GoTo 0
        mdiMainForm.MDIs.Remove(MDIKey)
    End Sub

    ''' <summary>
    ''' Sets the captions from message codes. The Edit button alone takes the global Edit text
    ''' instead of this form's message group.
    ''' </summary>
    Private Sub LoadMessage()
        ' Message group EUIADAnomaliesBook is indexed by ELabel values, so renumbering the enum changes which text
        ' lands on which control.
        Me.Text = FindMessage(EUIAccountDomain.EUIADAnomaliesBook, ELabel.ETitle)
        Me.cmdClose.Text = FindMessage(EUIAccountDomain.EUIADAnomaliesBook, ELabel.ELClose)
        Me.lblexp.Text = FindMessage(EUIAccountDomain.EUIADAnomaliesBook, ELabel.Elblexp)
        Me.SSTab1.TabPages(0).Text = FindMessage(EUIAccountDomain.EUIADAnomaliesBook, ELabel.ETab1)
        Me.SSTab1.TabPages(1).Text = FindMessage(EUIAccountDomain.EUIADAnomaliesBook, ELabel.ETab2)
        Me.cmdReport.Text = FindMessage(EUIAccountDomain.EUIADAnomaliesBook, ELabel.EcmdReport)
        Me.cmdSave.Text = FindMessage(EUIAccountDomain.EUIADAnomaliesBook, ELabel.EcmdSave)
        Me.fraDate.Text = FindMessage(EUIAccountDomain.EUIADAnomaliesBook, ELabel.EFraDates)
        Me.lblDeb.Text = FindMessage(EUIAccountDomain.EUIADAnomaliesBook, ELabel.EDateDeb)
        Me.lblEnd.Text = FindMessage(EUIAccountDomain.EUIADAnomaliesBook, ELabel.EDateFin)
        se1 = FindMessage(EUIAccountDomain.EUIADAnomaliesBook, ELabel.E1)
        se2 = FindMessage(EUIAccountDomain.EUIADAnomaliesBook, ELabel.E2)
        Me.List.Columns(CCRIT).Caption = FindMessage(EUIAccountDomain.EUIADAnomaliesBook, ELabel.EColCrit)
        Me.List.Columns(CVALUE).Caption = FindMessage(EUIAccountDomain.EUIADAnomaliesBook, ELabel.EColvalue)
        Me.List.Columns(CNAME).Caption = FindMessage(EUIAccountDomain.EUIADAnomaliesBook, ELabel.EColName)
        cmdNew.Text = FindMessage(EUIAccountDomain.EUIADAnomaliesBook, ELabel.EcmdNew)
        cmdDelete.Text = FindMessage(EUIAccountDomain.EUIADAnomaliesBook, ELabel.EcmdSup)
        lblCalendar.Text = FindMessage(EUIAccountDomain.EUIADAnomaliesBook, ELabel.ElblCalendar)
        CmdSaveTo.Text = FindMessage(EUIAccountDomain.EUIADAnomaliesBook, ELabel.ELblSaveTo)
        Me.cmdEdit.Text = GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EEdit)

    End Sub

	''' <summary>
	''' Resets the company value and all five collections. For a stored report it reloads them, then
	''' binds the company list, sizes the rows to the total criteria count and appends each
	''' collection as rows. Example: 2 users and 1 anomaly code give rows 0 to 2.
	''' </summary>
	Private Sub LoadList()
		Dim ssql As String
		Dim R As GBasic.GMDBResultSet
		Dim Nb As Integer
        R = Nothing
        companys = New GBasic.GBString
		companys.Value = String.Empty
        Users = New GReport.GCollectionGCriteria
		CDs = New GReport.GCollectionGCriteria
		PVs = New GReport.GCollectionGCriteria
        TNs = New GReport.GCollectionGCriteria
        Errs = New GReport.GCollectionGCriteria
		If Create = False Then
			Call LoadReport()
		End If
        ssql = " SELECT LTRIM(rtrim(Code)) AS CCode,Name"
        ssql = ssql & " FROM Company "
        ssql = ssql & " ORDER BY Code, Name"
        Me.lstExp.DSN = GDataGDGlobal_definst.GD.DSN
        Me.lstExp.SQL = ssql
        Me.lstExp.BoundColumn = "CCode"
        Me.lstExp.ListField = "Name"
        ' The query runs only to count companies; only the count is read afterwards. With exactly
        ' one company, the list cannot be changed.
        GDataGDGlobal_definst.GD.ExecuteQueryWithResult(ssql, R, Nb)
		nbrcomp = Nb
		If nbrcomp = 1 Then
			Me.lstExp.GEnabled = False
		End If
		' A new report shows the current company. A stored one shows the company saved with it,
		' which stays empty if none was stored.
		If Create Then
			Me.lstExp.BoundText = company.Code.Value
		Else
			Me.lstExp.BoundText = companys.Value
		End If
		nbList = 0
		nbList = CShort(Users.Count + PVs.Count + CDs.Count + TNs.Count + Errs.Count)
		X.Redim(0, nbList - 1, 0, 3)
		' nbList goes back to 0 and is handed to each LoadCriteria call in this order (user, cash
		' desk model, cash desk, ticket number, anomaly code). Its final value decides whether
		' Delete starts enabled.
		nbList = 0
        LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCUser, Users)
        LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCCashDeskModel, PVs)
        LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCCashDesk, CDs)
        LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCTicketNumber, TNs)
        LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ECRAnomalieCode, Errs)
        cmdDelete.Enabled = nbList > 0
        X.BindToGrid(List)
    End Sub

    ''' <summary>
    ''' Reads each stored criterion kind into its collection. The chain stops at the first
    ''' LoadCriteria that returns False, leaving the later collections empty. For the company, only
    ''' the first stored item's value is kept.
    ''' </summary>
    Private Sub LoadReport()
        Dim myCollection As GReport.GCollectionGCriteria
        Dim b As Boolean = True
        If b Then
            myCollection = New GReport.GCollectionGCriteria
            b = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCompany, myCollection)
            If b AndAlso myCollection.Count <> 0 Then
                companys.Value = myCollection.Item(1).Value.Value
            End If
        End If
        If b Then
            b = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCashDeskModel, PVs)
        End If
        If b Then
            b = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCUser, Users)
        End If
        If b Then
            b = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCashDesk, CDs)
        End If
        If b Then
            b = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCTicketNumber, TNs)
        End If
        If b Then
            b = Report.LoadCriteria(GDeclaration.EReportCriteria.ECRAnomalieCode, Errs)
        End If
    End Sub
	
	''' <summary>
	''' Binds the three grouping lists to the same message domain and sets each to code 11.
	''' </summary>
	Private Sub LoadGRPList()
        lstGrp1.DatabaseName = UI.MDataBaseName
        lstGrp1.Language = GBasicGBGlobal_definst.GB.Language
        ' All three grouping lists share domain EUIADAnomaliesBookGrpCriteria and start at 11.
        lstGrp1.Domain = EUIAccountDomain.EUIADAnomaliesBookGrpCriteria
        lstGrp1.BoundText = 11
        lstGrp2.DatabaseName = UI.MDataBaseName
        lstGrp2.Language = GBasicGBGlobal_definst.GB.Language
        lstGrp2.Domain = EUIAccountDomain.EUIADAnomaliesBookGrpCriteria
        lstGrp2.BoundText = 11
        lstGrp3.DatabaseName = UI.MDataBaseName
        lstGrp3.Language = GBasicGBGlobal_definst.GB.Language
        lstGrp3.Domain = EUIAccountDomain.EUIADAnomaliesBookGrpCriteria
        lstGrp3.BoundText = 11
	End Sub
	
    ''' <summary>
    ''' Checks the period, widens the end date to the day's last second, rebuilds the criteria, then
    ''' builds, titles and shows the report. It remembers the period only on success, and shows
    ''' GA.Error on failure after restoring the cursor and status bar.
    ''' </summary>
    Private Sub cmdReport_Click(sender As Object, e As EventArgs) Handles cmdReport.Click
        Dim MReport As New GReport.GReportAnomaliesBook
        Dim TDate As New GBasic.GBDate
        Dim FDate As New GBasic.GBDate
        Dim Grp1 As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim Grp2 As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim Grp3 As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim TemplateLabel As New GBasic.GBString, TCalendarcode As GBasic.GBString = Nothing

        Me.Refresh()
        Me.List.UpdateData()
        ' CDate would throw on a bad text, but this button is enabled only while
        ' IsPeriodFieldValid accepts both fields.
        TDate.Value = CDate(mskDateDeb.Text)
        FDate.Value = CDate(mskDateEnd.Text)
        ' DateDiff returns a positive value when its second date is later than its first. So se1
        ' means the start is before the configured start or the end is after the configured end,
        ' and se2 means the end is before the start.
        If (DateDiff(Microsoft.VisualBasic.DateInterval.Second, TDate.Value, GDataGDGlobal_definst.GD.GDConfig.StartDate.Value) > 0) Or (DateDiff(Microsoft.VisualBasic.DateInterval.Second, FDate.Value, GDataGDGlobal_definst.GD.GDConfig.EndDate.Value) < 0) Then
            GUI.GErrorMessage.DisplaySingleMessage(se1)
            Exit Sub
        End If
        If DateDiff(Microsoft.VisualBasic.DateInterval.Second, FDate.Value, TDate.Value) > 0 Then
            GUI.GErrorMessage.DisplaySingleMessage(se2)
            Exit Sub
        End If
        mdiMainForm.Cursor = Cursors.WaitCursor
        ' Example: end date 31/03 00:00:00 becomes 01/04 00:00:00 and then 31/03 23:59:59, so
        ' records from the whole last day are included.
        FDate.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Day, 1, FDate.Value)
        FDate.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Second, -1, FDate.Value)
        Me.InitCollections()
        Grp1 = CShort(Me.lstGrp1.BoundText)
        Grp2 = CShort(Me.lstGrp2.BoundText)
        Grp3 = CShort(Me.lstGrp3.BoundText)
        ' With no calendar selected, Make receives Nothing for the calendar code.
        If Me.GcmbCalendar.BoundText <> String.Empty Then
            TCalendarcode = New GBasic.GBString
            TCalendarcode.Value = Me.GcmbCalendar.BoundText
        End If
        Dim Result As Boolean = MReport.Make(companys, Users, PVs, CDs, TNs, Errs, TDate, FDate, TCalendarcode, Grp1, Grp2, Grp3, mdiMainForm.MyStatusBar)
        If Result Then
            ' The header and the remembered end date use the date as typed, not the widened one
            ' that Make received.
            FDate.Value = CDate(mskDateEnd.Text)
            MReport.Header(company, SCompanys, Users, PVs, CDs, TNs, Errs, TDate, FDate, TCalendarcode)
            ' The title comes from the model only when the model has a label and
            ' ReportNameFromModel is set; it reads as "Label (Code)".
            If (Report.Label.Value <> String.Empty) And ReportNameFromModel Then
                TemplateLabel.Value = Report.Label.Value & " (" & Report.Code.Value & ")"
            End If
            MReport.Edit(GUI.GReportViewer.DestinationEnum.EWindow, Grp1, Grp2, Grp3, TemplateLabel, TCalendarcode)
            UI.StartDate.Value = TDate.Value
            UI.EndDate.Value = FDate.Value
        End If
        mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
        mdiMainForm.Cursor = Cursors.Default
        If Not Result Then GUI.GErrorMessage.Display(GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)
    End Sub

    ''' <summary>
    ''' Rebuilds all collections and display strings from the grid. A row whose value is blank or
    ''' "*" adds no criterion. Each other row is offered to FillColCrit five times, with kinds 1, 2,
    ''' 3, 30 and 42, the same codes InitList gives column 0; every call gets values read afresh
    ''' from the row. The company comes from the company list, and CheckColCrit then runs on each
    ''' collection.
    ''' </summary>
    Private Sub InitCollections()
        Dim CNT As Short, i As Short
        Dim Crit As Integer, Egal As Integer, valeur As String, vname As String
        companys.Value = String.Empty
        Users = New GReport.GCollectionGCriteria
        CDs = New GReport.GCollectionGCriteria
        PVs = New GReport.GCollectionGCriteria
        TNs = New GReport.GCollectionGCriteria
        Errs = New GReport.GCollectionGCriteria
        SCompanys = String.Empty
        SUsers = String.Empty
        SPVs = String.Empty
        SCDs = String.Empty
        STNs = String.Empty
        SErrs = String.Empty
        ' Commits a grid edit still in progress, so the row values read below include it.
        Me.List.UpdateData()
        CNT = nbList - 1
        For i = 0 To CNT
            If Not ((Trim(X.Value(i, CVALUE)) = String.Empty) Or (Trim(X.Value(i, CVALUE)) = "*")) Then
                Crit = X.Value(i, CCRIT)
                Egal = X.Value(i, CEGAL)
                valeur = X.Value(i, CVALUE)
                vname = X.Value(i, CNAME)
                FillColCrit(Crit, Egal, valeur, vname, 1, Users, SUsers, False)
                Crit = X.Value(i, CCRIT)
                Egal = X.Value(i, CEGAL)
                valeur = X.Value(i, CVALUE)
                vname = X.Value(i, CNAME)
                FillColCrit(Crit, Egal, valeur, vname, 2, PVs, SPVs, False)
                Crit = X.Value(i, CCRIT)
                Egal = X.Value(i, CEGAL)
                valeur = X.Value(i, CVALUE)
                vname = X.Value(i, CNAME)
                FillColCrit(Crit, Egal, valeur, vname, 3, CDs, SCDs, False)
                Crit = X.Value(i, CCRIT)
                Egal = X.Value(i, CEGAL)
                valeur = X.Value(i, CVALUE)
                vname = X.Value(i, CNAME)
                FillColCrit(Crit, Egal, valeur, vname, 30, TNs, STNs, False)
                Crit = X.Value(i, CCRIT)
                Egal = X.Value(i, CEGAL)
                valeur = X.Value(i, CVALUE)
                vname = X.Value(i, CNAME)
                FillColCrit(Crit, Egal, valeur, vname, 42, Errs, SErrs, False)
            End If
        Next i
        ' The header text takes the selected company's displayed name, and the criterion takes its
        ' bound code.
        SCompanys = SCompanys & lstExp.defText
        companys.Value = lstExp.BoundText
        CheckColCrit(Users, SUsers)
        CheckColCrit(PVs, SPVs)
        CheckColCrit(CDs, SCDs)
        CheckColCrit(TNs, STNs)
        CheckColCrit(Errs, SErrs)
    End Sub

    ''' <summary>
    ''' Column 0 maps criterion codes 1, 2, 3, 30 and 42 to their texts, and column 1 maps equality
    ''' codes 0 and 1. Translate makes the grid show these texts instead of the stored numbers.
    ''' frmCriteria receives the column 0 list, so these codes and the kinds used in InitCollections
    ''' must match.
    ''' </summary>
    Private Sub InitList()
        Dim i As ValueItem
        With Me.List.Columns(0).ValueItems
            i = New ValueItem
            i.Value = CStr(1)
            i.DisplayValue = FindMessage(EUIAccountDomain.EUIADReportCriteria, 1)
            .Values.Add(i)
            i = New ValueItem
            i.Value = CStr(2)
            i.DisplayValue = FindMessage(EUIAccountDomain.EUIADReportCriteria, 2)
            .Values.Add(i)
            i = New ValueItem
            i.Value = CStr(3)
            i.DisplayValue = FindMessage(EUIAccountDomain.EUIADReportCriteria, 3)
            .Values.Add(i)
            i = New ValueItem
            i.Value = CStr(30)
            i.DisplayValue = FindMessage(EUIAccountDomain.EUIADReportCriteria, 30)
            .Values.Add(i)
            i = New ValueItem
            i.Value = CStr(42)
            i.DisplayValue = FindMessage(EUIAccountDomain.EUIADReportCriteria, 42)
            .Values.Add(i)
            .Translate = True
        End With
        With Me.List.Columns(1).ValueItems
            i = New ValueItem
            i.Value = CStr(0)
            i.DisplayValue = FindMessage(EUIAccountDomain.EUIADEgalCriteria, 0)
            .Values.Add(i)
            i = New ValueItem
            i.Value = CStr(1)
            i.DisplayValue = FindMessage(EUIAccountDomain.EUIADEgalCriteria, 1)
            .Values.Add(i)
            .Translate = True
        End With
    End Sub

    ''' <summary>
    ''' Rows with equality code 0 are drawn blue and all others red. The guard avoids reading a row
    ''' while no rows exist.
    ''' </summary>
    Private Sub List_FetchRowStyle(sender As Object, e As FetchRowStyleEventArgs) Handles List.FetchRowStyle
        If Me.X.NumberOfRows = 0 Then Return
        If Me.X.Value(e.Row, 1) = 0 Then
            e.CellStyle.ForeColor = Color.Blue
        Else
            e.CellStyle.ForeColor = Color.Red
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking edits the selected row only when rows exist.
    ''' </summary>
    Private Sub List_DoubleClick(sender As Object, e As EventArgs) Handles List.DoubleClick
        If nbList > 0 Then cmdEdit_Click(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Lists only calendars of the current company whose Type is 3. The trimmed code is bound, and
    ''' "Code Label" is shown.
    ''' </summary>
    Private Sub LoadGcmbCalendar()
        Dim ssql As String
        ssql = "SELECT LTRIM(rtrim(Code)) AS SCode, Code + ' ' + Label AS SLabel"
        ssql = ssql & " FROM Calendar"
        ssql = ssql & " WHERE CompanyCode" & company.Code.VBtoSQLEgal
        ssql = ssql & " AND Type=" & CStr(3)
        GcmbCalendar.DSN = GDataGDGlobal_definst.GD.DSN
        GcmbCalendar.SQL = ssql
        GcmbCalendar.BoundColumn = "SCode"
        GcmbCalendar.ListField = "SLabel"
	End Sub

    Private Sub GcmbCalendar_Change(sender As Object, e As EventArgs) Handles GcmbCalendar.Change
		Me.UpdateContext()
	End Sub
	
	''' <summary>
	''' A selected calendar disables both date fields and the period button. Report depends on
	''' IsPeriodFieldValid for the typed dates, and Edit needs at least one row.
	''' </summary>
	Private Sub UpdateContext()
        If Not frmLoaded Then Return
		Me.mskDateDeb.GEnabled = Me.GcmbCalendar.BoundText = String.Empty
		Me.mskDateEnd.GEnabled = Me.GcmbCalendar.BoundText = String.Empty
		Me.cmdPeriod.Enabled = Me.GcmbCalendar.BoundText = String.Empty
		Me.cmdReport.Enabled = GUIGUIGlobal_definst.GU.IsPeriodFieldValid(Me.mskDateDeb.Text, Me.mskDateEnd.Text, Me.lblDeb, Me.lblEnd)
		Me.cmdEdit.Enabled = nbList > 0
	End Sub
	
	''' <summary>
	''' InitCollections runs first, so the saved criteria match the grid. Inside one transaction, a
	''' stored report loses all its criteria and is updated, while a new one is added. Then the
	''' company and each collection are linked in order; the first failure stops all later steps and
	''' rolls back through EndTransaction(result).
	''' </summary>
	Private Sub SaveData()
        Dim myCriteria As GReport.GCriteria
        Dim l As Short
        Dim result As Boolean = True
        mdiMainForm.Cursor = Cursors.WaitCursor
        Call Me.InitCollections()
        MDB.BeginTransaction()
        If Create = False Then
            result = Report.DeleteAllCriteria(False)
        End If
        If result Then
            Report.CumulType = CShort(Me.lstGrp1.BoundText)
            Report.CumulType2 = CShort(Me.lstGrp2.BoundText)
            Report.CumulType3 = CShort(Me.lstGrp3.BoundText)
            Report.detail.Value = False
            Report.Check.Value = False
            Report.CalendarCode.Value = Me.GcmbCalendar.BoundText
            ' detail and Check are always saved as False for this report type.
            If Create Then
                result = Report.AddNew(False)
            Else
                result = Report.Update(False)
            End If
            If result Then
                If (companys.Value <> String.Empty) Then
                    myCriteria = New GReport.GCriteria
                    myCriteria.Egality.Value = True
                    myCriteria.Value.Value = companys.Value
                    result = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCompany, myCriteria, GDeclaration.ECriteriaType.ECTGeneral, False)
                End If
            End If
            If result Then
                If Not (PVs Is Nothing) Then
                    For l = 1 To PVs.Count
                        result = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCashDeskModel, PVs.Item(l), GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not result Then Exit For
                    Next l
                End If
            End If
            If result Then
                If Not (Users Is Nothing) Then
                    For l = 1 To Users.Count
                        result = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCUser, Users.Item(l), GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not result Then Exit For
                    Next l
                End If
            End If
            If result Then
                If Not (CDs Is Nothing) Then
                    For l = 1 To CDs.Count
                        result = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCashDesk, CDs.Item(l), GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not result Then Exit For
                    Next l
                End If
            End If
            If result Then
                If Not (TNs Is Nothing) Then
                    For l = 1 To TNs.Count
                        result = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCTicketNumber, TNs.Item(l), GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not result Then Exit For
                    Next l
                End If
            End If
            If result Then
                If Not (Errs Is Nothing) Then
                    For l = 1 To Errs.Count
                        result = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ECRAnomalieCode, Errs.Item(l), GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not result Then Exit For
                    Next l
                End If
            End If
        End If
        MDB.EndTransaction(result)
        ' On failure Create keeps its value, so a retry repeats the same add or update.
        If Not result Then
            mdiMainForm.Cursor = Cursors.Default
            GUI.GErrorMessage.Display(GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)
            Return
        End If
        ' The period is remembered only when both masked fields hold a valid date.
        If IsDate(mskDateDeb.Text) And IsDate(mskDateEnd.Text) Then
            StartDate.Value = CDate(mskDateDeb.Text)
            EndDate.Value = CDate(mskDateEnd.Text)
        End If
        mdiMainForm.Cursor = Cursors.Default
        ' After a successful save, later saves update this report rather than adding another.
        Me.Create = False
        Me.Text = FindMessage(EUIAccountDomain.EUIADAnomaliesBook, ELabel.ETitle) & " - " & Report.Code.Value
	End Sub
	
    ''' <summary>
    ''' Returns True only when the text converts to a Short. Example: "40000" is above the Short
    ''' range, so it returns False, as does "abc".
    ''' </summary>
    Private Function isInteger(ByRef chaine As String) As Boolean
        On Error GoTo L0
        Dim valeur As Short = CShort(chaine)
        isInteger = True
        Exit Function
L0:
        isInteger = False
	End Function
	
    Private Sub mskDateDeb_Change(sender As Object, e As EventArgs) Handles mskDateDeb.Change
        Me.UpdateContext()
	End Sub
	
    Private Sub mskDateEnd_Change(sender As Object, e As EventArgs) Handles mskDateEnd.Change
        Me.UpdateContext()
	End Sub
	
	''' <summary>
	''' Loads the selected row into a criterion, opens frmCriteria, and writes the row back only
	''' when the criterion's Label value converts to True. That value, not the dialog result,
	''' decides whether the row changes.
	''' </summary>
	Private Sub cmdEdit_Click(sender As Object, e As EventArgs) Handles cmdEdit.Click
        Dim i As Short
        i = Me.List.Bookmark
        Dim myCriteria As New GReport.GCriteria
        myCriteria.Criteria.Value = Me.X.Value(i, 0)
        myCriteria.Value.Value = Me.X.Value(i, 2)
        ' A stored 0 in column 1 is read as equality, matching the blue rows in
        ' List_FetchRowStyle.
        myCriteria.Egality.Value = Me.X.Value(i, 1) = 0
        myCriteria.Name.Value = Me.X.Value(i, 3)
        Dim MyFrmCriteria As New frmCriteria
        MyFrmCriteria.Init(myCriteria, Me.List.Columns(0).ValueItems)
        MyFrmCriteria.ShowDialog()
        If CBool(myCriteria.Label.Value) Then
            Me.X.Value(i, 0) = CLng(myCriteria.Criteria.Value)
            Me.X.Value(i, 1) = CLng(IIf(myCriteria.Egality.Value, GDeclaration.EEgalCriteria.EEgal, GDeclaration.EEgalCriteria.ENoEgal))
            Me.X.Value(i, 2) = myCriteria.Value.Value
            Me.X.Value(i, 3) = myCriteria.Name.Value
            Me.List.Refresh()
        End If
	End Sub
    ' The file imports GGlobal.UI and GGlobal.MMessage to name their members bare (company,
    ' StartDate, EndDate, ReportNameFromModel, FindMessage): an import does not reach the members
    ' of an object, so these hand them on.
    Private ReadOnly Property company() As GData.GCompany
        Get
            Return UI.company
        End Get
    End Property

    Private ReadOnly Property StartDate() As GBasic.GBDate
        Get
            Return UI.StartDate
        End Get
    End Property

    Private ReadOnly Property EndDate() As GBasic.GBDate
        Get
            Return UI.EndDate
        End Get
    End Property

    Private ReadOnly Property ReportNameFromModel() As Boolean
        Get
            Return UI.ReportNameFromModel
        End Get
    End Property

    Private Function FindMessage(ByVal Domain As Integer, ByVal Code As Integer) As String
        Return MMessage.FindMessage(Domain, Code)
    End Function

End Class
