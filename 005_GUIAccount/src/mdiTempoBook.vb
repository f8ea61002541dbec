' Lets the user build a filtered report: a company, a date period, up to three grouping choices, a
' detail flag and a grid of criteria of five kinds (user, cash desk model, cash desk, card
' company, card number), which can be run as a report or saved as a report model. Load fills
' captions, the grouping lists and the grid's dropdowns, then LoadList loads an existing model's
' stored criteria into the grid when Create is False. The grid rows are the working copy of the
' criteria: cmdReport_Click and SaveData both call InitCollections first, which rebuilds the
' per-kind collections from those rows. The form adds itself to the main form's MDIs collection
' under MDIKey when constructed and removes itself on close.
Option Strict Off
Option Explicit On
Imports GReport.GDeclaration
Friend Class mdiTempoBook
	Inherits GGlobal.AbstractMDIForm

    ''' <summary>
    ''' The report model being edited: filled by FindReport on Load when Create is False, written
    ''' back by SaveData, and handed to frmNewModel when a code and label must be chosen.
    ''' </summary>
    Private Report As New GUIReport

    ''' <summary>
    ''' These values are message indexes within EUIADTempoBook.
    ''' </summary>
    Private Enum ELabel
        ETitle = 0
        ELClose = 1
        EColCrit = 2
        EColvalue = 3
        EcmdNew = 4
        EcmdSup = 5
        Elblexp = 6
        EColName = 7
        ''' <summary>
        ''' Indexes 8 and 9 are not used here; the tab captions start at 10.
        ''' </summary>
        ETab1 = 10
        ETab2 = 11
        EcmdReport = 12
        EFraDates = 13
        EDateDeb = 14
        EDateFin = 15
        E1 = 16
        E2 = 17
        EcmdSave = 18
        EchkDetail = 19
        EcmdSaveTo = 20
    End Enum

	'local variable(s) to hold property value(s)
	Private MDIKey As String
	'UPGRADE_NOTE: Declaring a class as New in Visual Basic can cause unintended instantiation. Click for details: ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="FE5882B6-41FE-479A-A84F-ACFE477C77A5"'
	Private X As New GUI.GXArray
	
	''' <summary>
	''' Column indexes of the criterion grid List; the same four values are the column argument of
	''' every X.Value call in this form.
	''' </summary>
	Private Const CCRIT As Short = 0
	Private Const CEGAL As Short = 1
	Private Const CVALUE As Short = 2
	Private Const CNAME As Short = 3
	''' <summary>
	''' Number of criterion rows in the grid, so valid row indexes run from 0 to nbList - 1;
	''' cmdNew_Click and cmdDelete_Click keep it in step with the rows, and InitCollections loops
	''' over it.
	''' </summary>
	Private nbList As Short
	Private SLoad As String
	Private SHalfLoad As String
	''' <summary>
	''' nbrcomp receives the row count of the company query in LoadList; a count of 1 disables the
	''' company list.
	''' </summary>
	Private nbrcomp, nbrUser, nbrPV, nbrCD As Short
	''' <summary>
	''' se1 and se2 hold the messages that cmdReport_Click shows when the period falls outside the
	''' configured range or ends before it starts.
	''' </summary>
	Private se1 As String
	Private se2 As String
    ''' <summary>
    ''' Selected company code; an empty value means SaveData links no company criterion.
    ''' </summary>
    Private companys As GBasic.GBString
	''' <summary>
	''' One criteria collection per criterion kind; LoadList and InitCollections replace them with
	''' new collections, and gr.Make, gr.Header and SaveData read them.
	''' </summary>
	Private Users, CDs, PVs, CardCompanys, CardNumbers As GReport.GCollectionGCriteria
	''' <summary>
	''' These text fields are passed to FillColCrit and CheckColCrit alongside the matching
	''' collection and are cleared by InitCollections; SCompanys also gets the company list's text
	''' and goes to gr.Header.
	''' </summary>
	Private SCompanys As String
	Private SUsers As String
	Private SCDs As String
	Private SPVs As String
	Private SCardCompanys As String
	Private SCardNumbers As String
	''' <summary>
	''' Stays False while Load sets the date masks and lists, so the Change handlers calling
	''' UpdateContext change nothing until setup is complete.
	''' </summary>
	Private frmLoaded As Boolean
	
	''' <summary>
	''' The controls must exist before the main form is set as parent, and Form_Initialize_Renamed
	''' registers this instance in the main form's MDIs collection.
	''' </summary>
	Public Sub New()
		MyBase.New()
        InitializeComponent()
        ' The main form is shown so this child has a visible container.
        Me.MDIParent = GGlobal.mdiMainForm
		GGlobal.mdiMainForm.Show()
		Form_Initialize_Renamed()
	End Sub
	
    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
	End Sub
	
    ''' <summary>
    ''' Opens frmCriteria on a default criterion (user kind, equality on, empty value and name) and
    ''' adds a row only when the dialog returns OK. For a first row the storage is sized to row 0
    ''' and columns 0 to 3; otherwise the new index is nbList - 1, so with two rows already present
    ''' nbList becomes 3 and the new values go to index 2.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
        Dim GCriteria As New GReport.GCriteria
        GCriteria.Criteria.Value = EReportCriteria.ERCUser
        GCriteria.Egality.Value = True
        GCriteria.Value.Value = vbNullString
        GCriteria.Name.Value = vbNullString
        Dim frm As New frmCriteria
        frm.Init(GCriteria, List.Columns(CCRIT).ValueItems)
        If (frm.ShowDialog = Windows.Forms.DialogResult.OK) Then
            nbList = nbList + 1
            If nbList <> 1 Then
                ' Commits the grid's pending cell edit before the row set changes, so an
                ' unfinished edit is kept.
                List.UpdateData()
                X.Insert(1, nbList - 1)
            Else
                X.Redim(0, nbList - 1, 0, 3)
            End If
            X.Value(nbList - 1, CCRIT) = CLng(GCriteria.Criteria.Value)
            ' The equality flag is stored as an EEgalCriteria number; List_FetchRowStyle compares
            ' against EEgal to pick the row colour.
            X.Value(nbList - 1, CEGAL) = CLng(IIf(GCriteria.Egality.Value, EEgalCriteria.EEgal, EEgalCriteria.ENoEgal))
            X.Value(nbList - 1, CVALUE) = GCriteria.Value.Value
            X.Value(nbList - 1, CNAME) = GCriteria.Name.Value
            ' Selects the new row so a following edit or delete acts on it.
            List.Bookmark = nbList - 1
            List.Refresh()
            cmdDelete.Enabled = True
            UpdateContext()
        End If
    End Sub
	
    ''' <summary>
    ''' Deletes the selected row after confirmation. Any runtime error jumps to L0, which ends the
    ''' handler quietly and skips UpdateContext.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        On Error GoTo L0
        ' The selected index is read before the confirmation dialog so the row being asked about
        ' is the one removed.
        Dim I As Short = List.Bookmark
        If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = vbYes Then
            nbList = nbList - 1
            ' UpdateData is skipped when the last row is being removed.
            If nbList <> 0 Then
                List.UpdateData()
            End If
            X.Delete(1, I)
            ' Selection moves to the previous row, or to row 0 when the first row was deleted:
            ' deleting index 3 of five rows selects index 2.
            If nbList > 0 Then
                If I > 0 Then
                    List.Bookmark = I - 1
                Else
                    List.Bookmark = 0
                End If
            End If
            List.Refresh()
            ' The delete button is only disabled once no row is left.
            If nbList = 0 Then
                cmdDelete.Enabled = False
            End If
        End If
        UpdateContext()
L0: 
    End Sub
	
    ''' <summary>
    ''' A new model first needs a code and label from frmNewModel; if that dialog is cancelled
    ''' (frm.cal) nothing is saved. An existing model is saved in place without a prompt.
    ''' </summary>
    Private Sub CmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSave.Click
        Dim frm As New frmNewModel
        If Create Then
            frm.Report = Report
            frm.RType = EReportType.ERTTempoBook
            frm.ShowDialog()
            If frm.cal Then
                Exit Sub
            End If
        End If
        SaveData()
    End Sub
    ''' <summary>
    ''' Always prompts, prefilled with the current code and label; frm.Create then decides whether
    ''' SaveData adds a new model or updates the current one. A cancelled dialog saves nothing.
    ''' </summary>
    Private Sub CmdSaveTo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSaveTo.Click
        Dim frm As New frmNewModel
        frm.Report = Report
        frm.RType = EReportType.ERTTempoBook
        frm.RDefaultCode = RCode.Value
        frm.RDefaultLabel = RLabel.Value
        frm.ShowDialog()

        If Not frm.cal Then
            Create = frm.Create
            SaveData()
        End If
    End Sub

    ''' <summary>
    ''' On every activation the start date gets focus and the report button's click is handed to the
    ''' inherited HandleShowReport.
    ''' </summary>
    Private Sub mdiTempoBook_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        mskDateDeb.Focus()
        Me.HandleShowReport(AddressOf Me.cmdReport.PerformClick, Nothing)
    End Sub
	
	''' <summary>
	''' The key is the main form's counter as trimmed text; incrementing the counter after adding
	''' gives each child a distinct key, which mdiTempoBook_Closed uses to remove this form.
	''' </summary>
	Private Sub Form_Initialize_Renamed()
		MDIKey = Trim(Str(GGlobal.mdiMainForm.MDIKey))
		GGlobal.mdiMainForm.MDIs.Add(Me, MDIKey, Nothing, Nothing)
		GGlobal.mdiMainForm.MDIKey = GGlobal.mdiMainForm.MDIKey + 1
    End Sub

    ''' <summary>
    ''' Order matters: captions, grouping lists and dropdown items are prepared before LoadList
    ''' binds the grid, and for an existing model FindReport fills Report before its detail flag,
    ''' grouping choices and criteria are read. frmLoaded turns True only after LoadList, so
    ''' UpdateContext sets the button states once everything is in place.
    ''' </summary>
    Private Sub mdiTempoBook_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        frmLoaded = False
        GGlobal.mdiMainForm.Cursor = Windows.Forms.Cursors.WaitCursor
        GGlobal.mdiMainForm.CenterMDI(Me)
        ' Setting the masks raises their Change events, which are ignored here because frmLoaded
        ' is still False.
        mskDateDeb.Text = UI.StartDate.DateFormatString
        mskDateEnd.Text = UI.EndDate.DateFormatString
        LoadMessage()
        LoadGRPList()
        InitList()
        If Not Create Then
            GGlobal.MGUIAccount.FindReport(UI.company.Code, EReportType.ERTTempoBook, Me.RCode, Report)
            If Report.detail.Value Then
                chkDetail.CheckState = System.Windows.Forms.CheckState.Checked
            Else
                chkDetail.CheckState = System.Windows.Forms.CheckState.Unchecked
            End If
            'UPGRADE_ISSUE: Control lstgrp.ItemData was not upgraded. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9EE778E1-7964-476B-8097-01E83677A1AB"'
            lstgrp.BoundText = Report.CumulType
            'UPGRADE_ISSUE: Control lstgrp2.ItemData was not upgraded. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9EE778E1-7964-476B-8097-01E83677A1AB"'
            lstgrp2.BoundText = Report.CumulType2
            'UPGRADE_ISSUE: Control lstgrp3.ItemData was not upgraded. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9EE778E1-7964-476B-8097-01E83677A1AB"'
            lstgrp3.BoundText = Report.CumulType3
            ' The caption becomes the translated title followed by " - " and the model code.
            Me.Text = Me.Text & " - " & Report.Code.Value
        Else
            Me.chkDetail.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If
        LoadList()
        frmLoaded = True
        UpdateContext()
        GGlobal.mdiMainForm.Cursor = Windows.Forms.Cursors.Default
    End Sub
	
    ''' <summary>
    ''' Errors while closing the three grouping lists' connections are ignored; error handling is
    ''' then restored so a failure to remove the form from MDIs is not hidden.
    ''' </summary>
    Private Sub mdiTempoBook_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed
		On Error Resume Next
        lstgrp.GConnectClose()
        lstgrp2.GConnectClose()
        lstgrp3.GConnectClose()

        On Error GoTo 0
        GGlobal.mdiMainForm.MDIs.Remove(MDIKey)
    End Sub
    ''' <summary>
    ''' Captions come from the EUIADTempoBook message domain at the ELabel indexes; the edit button
    ''' uses a global message instead. The equality column's caption is not set here.
    ''' </summary>
    Private Sub LoadMessage()
        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.ETitle)
        Me.cmdClose.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.ELClose)
        Me.lblexp.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.Elblexp)
        Me.SSTab1.TabPages(0).Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.ETab1)
        Me.SSTab1.TabPages(1).Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.ETab2)
        Me.cmdReport.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.EcmdReport)
        Me.CmdSave.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.EcmdSave)
        Me.fraDate.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.EFraDates)
        Me.lblDeb.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.EDateDeb)
        Me.lblEnd.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.EDateFin)
        ' These two messages are kept in fields rather than shown as captions; cmdReport_Click
        ' displays them on period errors.
        se1 = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.E1)
        se2 = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.E2)
        Me.List.Columns(CCRIT).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.EColCrit)
        Me.List.Columns(CVALUE).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.EColvalue)
        Me.List.Columns(CNAME).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.EColName)
        Me.chkDetail.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.EchkDetail)
        Me.cmdNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.EcmdNew)
        Me.cmdDelete.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.EcmdSup)
        Me.CmdSaveTo.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.EcmdSaveTo)
        Me.cmdEdit.Text = GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EEdit)
    End Sub
	
	''' <summary>
	''' Starts with an empty company and fresh, empty collections; for an existing model LoadReport
	''' fills them from the saved criteria. It then binds the company list, sizes the grid storage
	''' to the total criteria count and loads the collections into rows, before binding the storage
	''' to List.
	''' </summary>
	Private Sub LoadList()
		Dim SQL As String
		Dim RC As GBasic.GMDBResultSet = Nothing
		Dim NumLine As Integer
		companys = New GBasic.GBString
		companys.Value = vbNullString
		Users = New GReport.GCollectionGCriteria
		CDs = New GReport.GCollectionGCriteria
		PVs = New GReport.GCollectionGCriteria
		CardCompanys = New GReport.GCollectionGCriteria
		CardNumbers = New GReport.GCollectionGCriteria
        If Not Create Then
            LoadReport()
        End If
        SQL = " SELECT LTRIM(RTRIM(Code)) AS CCode, Name"
        SQL = SQL & " FROM Company "
		SQL = SQL & " ORDER BY Code, Name"
		lstExp.DSN = GDataGDGlobal_definst.GD.DSN
		lstExp.SQL = SQL
		lstExp.BoundColumn = "CCode"
		lstExp.ListField = "Name"
		' The same query is run once more to get its row count for nbrcomp.
		GDataGDGlobal_definst.GD.ExecuteQueryWithResult(SQL, RC, NumLine)
		nbrcomp = NumLine
        If nbrcomp = 1 Then
            lstExp.GEnabled = False
        End If
        ' A new model defaults to the current company; an existing one shows its stored company
        ' criterion, which stays empty if none was saved.
        If Create Then
            lstExp.BoundText = UI.company.Code.Value
        Else
            lstExp.BoundText = companys.Value
        End If

        nbList = 0
        nbList = Users.Count + PVs.Count + CDs.Count + CardCompanys.Count + CardNumbers.Count
        ' Two users and one card number give nbList 3 and rows 0 to 2; with no criteria the upper
        ' bound passed is -1.
        X.Redim(0, nbList - 1, 0, 3)
        ' nbList is reset before the five LoadCriteria calls, which take the kinds in a fixed
        ' order: users, cash desk models, cash desks, card companies, card numbers.
        nbList = 0
        LoadCriteria(X, nbList, EReportCriteria.ERCUser, Users)
        LoadCriteria(X, nbList, EReportCriteria.ERCCashDeskModel, PVs)
        LoadCriteria(X, nbList, EReportCriteria.ERCCashDesk, CDs)
        LoadCriteria(X, nbList, EReportCriteria.ERCCardCompany, CardCompanys)
        LoadCriteria(X, nbList, EReportCriteria.ERCCardNumber, CardNumbers)
		' The delete button is enabled only when at least one row was loaded.
		cmdDelete.Enabled = nbList > 0
		X.BindToGrid(List)
    End Sub

    ''' <summary>
    ''' Reads the saved criteria kind by kind into the form's collections. Only the first company
    ''' criterion's value is used. Each later read runs only if the previous one succeeded, so after
    ''' a failure the remaining collections stay empty and no error is shown.
    ''' </summary>
    Private Sub LoadReport()
        Dim MyColCriteria As New GReport.GCollectionGCriteria
        Dim success As Boolean
        success = True
        If success Then
            success = Report.LoadCriteria(EReportCriteria.ERCCompany, MyColCriteria)
            If success AndAlso MyColCriteria.Count <> 0 Then
                Me.companys.Value = MyColCriteria.Item(1).Value.Value
            End If
        End If
        If success Then success = Report.LoadCriteria(EReportCriteria.ERCCashDeskModel, PVs)
        If success Then success = Report.LoadCriteria(EReportCriteria.ERCUser, Users)
        If success Then success = Report.LoadCriteria(EReportCriteria.ERCCashDesk, CDs)
        If success Then success = Report.LoadCriteria(EReportCriteria.ERCCardCompany, CardCompanys)
        If success Then success = Report.LoadCriteria(EReportCriteria.ERCCardNumber, CardNumbers)
    End Sub

    ''' <summary>
    ''' The three grouping lists share the same database, language and message domain and start at
    ''' bound value 0; Load replaces that value with the model's stored choices when editing.
    ''' </summary>
    Private Sub LoadGRPList()
        lstgrp.DatabaseName = UI.MDataBaseName
        lstgrp.Language = GBasicGBGlobal_definst.GB.Language
        lstgrp.Domain = EUIAccountDomain.EUIADTempoBookGrpCriteria
        lstgrp.BoundText = 0
        lstgrp2.DatabaseName = UI.MDataBaseName
        lstgrp2.Language = GBasicGBGlobal_definst.GB.Language
        lstgrp2.Domain = EUIAccountDomain.EUIADTempoBookGrpCriteria
        lstgrp2.BoundText = 0
        lstgrp3.DatabaseName = UI.MDataBaseName
        lstgrp3.Language = GBasicGBGlobal_definst.GB.Language
        lstgrp3.Domain = EUIAccountDomain.EUIADTempoBookGrpCriteria
        lstgrp3.BoundText = 0
    End Sub
	
    Private Sub mskDateDeb_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateDeb.Change
        UpdateContext()
    End Sub

    Private Sub mskDateEnd_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateEnd.Change
        UpdateContext()
    End Sub
	
	''' <summary>
	''' Does nothing until Load has finished. The report button is enabled only when
	''' IsPeriodFieldValid accepts both dates, and the edit button only when the grid has rows.
	''' </summary>
	Private Sub UpdateContext()
        If frmLoaded Then
            cmdReport.Enabled = GUIGUIGlobal_definst.GU.IsPeriodFieldValid(mskDateDeb.Text, mskDateEnd.Text, lblDeb, lblEnd)
            cmdEdit.Enabled = nbList > 0
        End If
	End Sub
	
    ''' <summary>
    ''' Checks the period, rebuilds the criteria from the grid, then calls gr.Make with the
    ''' collections, the period, the three grouping choices and the detail flag. Only when Make
    ''' succeeds are the header set, the report shown in a window and the period remembered;
    ''' otherwise the stored error is displayed.
    ''' </summary>
    Private Sub cmdReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReport.Click
        Dim gr As New GReport.GReportTempoBook
        Dim Bdebhour As New GBasic.GBDate
        Dim Bendhour As New GBasic.GBDate
        Dim gpreselect1, gpreselect2, gpreselect3 As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim detail As Boolean
        Dim TitleR As New GBasic.GBString
        Dim success As Boolean
        Me.Refresh()
        ' Commits any pending cell edit before the dates and rows are read.
        List.UpdateData()
        Bdebhour.Value = CDate(mskDateDeb.Text)
        Bendhour.Value = CDate(mskDateEnd.Text)
        ' A start earlier than the configured start, or an end later than the configured end,
        ' gives se1: a start one day before the configured start makes DateDiff return 86400
        ' seconds, which is positive. Only within that range is an end earlier than the start
        ' checked, giving se2.
        If DateDiff(DateInterval.Second, Bdebhour.Value, GDataGDGlobal_definst.GD.GDConfig.StartDate.Value) > 0 Or DateDiff(DateInterval.Second, Bendhour.Value, GDataGDGlobal_definst.GD.GDConfig.EndDate.Value) < 0 Then
            GUI.GErrorMessage.DisplaySingleMessage(se1)
            Exit Sub
        Else
            If DateDiff(DateInterval.Second, Bendhour.Value, Bdebhour.Value) > 0 Then
                GUI.GErrorMessage.DisplaySingleMessage(se2)
                Exit Sub
            End If
        End If
        GGlobal.mdiMainForm.Cursor = Windows.Forms.Cursors.WaitCursor
        ' Extends the end to the last second of its day: midnight of the chosen end date plus one
        ' day minus one second gives 23:59:59 of that same date.
        Bendhour.Value = DateAdd(DateInterval.Day, 1, Bendhour.Value)
        Bendhour.Value = DateAdd(DateInterval.Second, -1, Bendhour.Value)

        ' Rebuilds companys and the five collections from the grid rows and the company list.
        InitCollections()
        'UPGRADE_ISSUE: Control lstgrp.ItemData was not upgraded. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9EE778E1-7964-476B-8097-01E83677A1AB"'
        gpreselect1 = CShort(lstgrp.BoundText)
        'UPGRADE_ISSUE: Control lstgrp2.ItemData was not upgraded. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9EE778E1-7964-476B-8097-01E83677A1AB"'
        gpreselect2 = CShort(lstgrp2.BoundText)
        'UPGRADE_ISSUE: Control lstgrp3.ItemData was not upgraded. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9EE778E1-7964-476B-8097-01E83677A1AB"'
        gpreselect3 = CShort(lstgrp3.BoundText)
        ' The detail flag is True only when the box is fully checked.
        detail = chkDetail.CheckState = System.Windows.Forms.CheckState.Checked

        success = gr.Make(companys, Users, PVs, CDs, CardCompanys, CardNumbers, Bdebhour, Bendhour, gpreselect1, gpreselect2, gpreselect3, detail)
        If success Then
            ' The header and the remembered end date use the date as typed, not the extended
            ' 23:59:59 value.
            Bendhour.Value = CDate(mskDateEnd.Text)
            gr.Header(UI.company, SCompanys, Users, CDs, PVs, CardCompanys, CardNumbers, Bdebhour, Bendhour)
            ' A model title "Label (Code)" is passed only when the model has a label and the
            ' ReportNameFromModel setting is on; otherwise TitleR stays as created.
            If Report.Label.Value <> vbNullString And UI.ReportNameFromModel Then TitleR.Value = Report.Label.Value & " (" & Report.Code.Value & ")"
            gr.Edit(GUI.GReportViewer.DestinationEnum.EWindow, gpreselect1, gpreselect2, gpreselect3, detail, TitleR)
            ' The period is remembered only after a successful report.
            UI.StartDate.Value = Bdebhour.Value
            UI.EndDate.Value = Bendhour.Value
        End If
        GGlobal.mdiMainForm.Cursor = Windows.Forms.Cursors.Default
        If Not success Then
            GUI.GErrorMessage.Display(GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Resets the company, the five collections and their text fields, commits pending grid edits,
    ''' then passes each row to FillColCrit once for each of the five kinds, with that kind's
    ''' collection and text field. The company is then taken from the company list, and each
    ''' collection goes through CheckColCrit with its text.
    ''' </summary>
    Private Sub InitCollections()
        companys.Value = vbNullString
        Users = Nothing
        CDs = Nothing
        PVs = Nothing
        CardCompanys = Nothing
        CardNumbers = Nothing
        Users = New GReport.GCollectionGCriteria
        CDs = New GReport.GCollectionGCriteria
        PVs = New GReport.GCollectionGCriteria
        CardCompanys = New GReport.GCollectionGCriteria
        CardNumbers = New GReport.GCollectionGCriteria
        SCompanys = vbNullString
        SUsers = vbNullString
        SPVs = vbNullString
        SCDs = vbNullString
        SCardCompanys = vbNullString
        SCardNumbers = vbNullString
        List.UpdateData()
        Dim J As Short
        For J = 0 To nbList - 1 Step 1
            ' A row whose value is blank or "*" after trimming is left out entirely; a user row
            ' with value "  *  " adds no user criterion.
            If Not (Trim(X.Value(J, CVALUE)) = vbNullString Or Trim(X.Value(J, CVALUE)) = "*") Then
                FillColCrit(X.Value(J, CCRIT), X.Value(J, CEGAL), X.Value(J, CVALUE), X.Value(J, CNAME), EReportCriteria.ERCUser, Users, SUsers, False)
                FillColCrit(X.Value(J, CCRIT), X.Value(J, CEGAL), X.Value(J, CVALUE), X.Value(J, CNAME), EReportCriteria.ERCCashDeskModel, PVs, SPVs, False)
                FillColCrit(X.Value(J, CCRIT), X.Value(J, CEGAL), X.Value(J, CVALUE), X.Value(J, CNAME), EReportCriteria.ERCCashDesk, CDs, SCDs, False)
                FillColCrit(X.Value(J, CCRIT), X.Value(J, CEGAL), X.Value(J, CVALUE), X.Value(J, CNAME), EReportCriteria.ERCCardCompany, CardCompanys, SCardCompanys, False)
                FillColCrit(X.Value(J, CCRIT), X.Value(J, CEGAL), X.Value(J, CVALUE), X.Value(J, CNAME), EReportCriteria.ERCCardNumber, CardNumbers, SCardNumbers, False)
            End If
        Next J
        SCompanys = SCompanys & lstExp.defText
        companys.Value = lstExp.BoundText
        CheckColCrit(Users, SUsers)
        CheckColCrit(PVs, SPVs)
        CheckColCrit(CDs, SCDs)
        CheckColCrit(CardCompanys, SCardCompanys)
        CheckColCrit(CardNumbers, SCardNumbers)
    End Sub
	
	''' <summary>
	''' Fills the dropdown value items of the criterion column (five kinds, with messages 1, 2, 3,
	''' 20 and 21 of EUIADReportCriteria) and of the equality column (two values). Translate is set
	''' so the grid shows the message text for the stored numeric value.
	''' </summary>
	Private Sub InitList()
		Dim vitm As C1.Win.C1TrueDBGrid.ValueItems = List.Columns(CCRIT).ValueItems
		Dim vitem As C1.Win.C1TrueDBGrid.ValueItem
		
		vitem = New C1.Win.C1TrueDBGrid.ValueItem
		vitem.Value = EReportCriteria.ERCUser
        vitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 1)
		vitm.Values.Add(vitem)
		
		vitem = New C1.Win.C1TrueDBGrid.ValueItem
		vitem.Value = EReportCriteria.ERCCashDeskModel
        vitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 2)
		vitm.Values.Add(vitem)
		
		vitem = New C1.Win.C1TrueDBGrid.ValueItem
		vitem.Value = EReportCriteria.ERCCashDesk
        vitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 3)
		vitm.Values.Add(vitem)
		
		vitem = New C1.Win.C1TrueDBGrid.ValueItem
		vitem.Value = EReportCriteria.ERCCardCompany
        vitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 20) ' cardCompany
		vitm.Values.Add(vitem)
		
		vitem = New C1.Win.C1TrueDBGrid.ValueItem
		vitem.Value = EReportCriteria.ERCCardNumber
        vitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 21)
		vitm.Values.Add(vitem)

		vitm.Translate = True
		
		' The same variable is reused for the equality column's items.
		vitm = List.Columns(CEGAL).ValueItems
		
		vitem = New C1.Win.C1TrueDBGrid.ValueItem
		vitem.Value = EEgalCriteria.EEgal
        vitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, 0)
		vitm.Values.Add(vitem)
		
		vitem = New C1.Win.C1TrueDBGrid.ValueItem
		vitem.Value = EEgalCriteria.ENoEgal
        vitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, 1)
		vitm.Values.Add(vitem)
		vitm.Translate = True
	End Sub
	
    ''' <summary>
    ''' Colours rows whose equality value is EEgal in blue and all others in red; nothing is done
    ''' when the storage has no rows.
    ''' </summary>
    Private Sub List_FetchRowStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles List.FetchRowStyle
        If X.NumberOfRows <> 0 Then
            If X.Value(e.Row, CEGAL) = EEgalCriteria.EEgal Then
                e.CellStyle.ForeColor = System.Drawing.Color.Blue
            Else
                e.CellStyle.ForeColor = System.Drawing.Color.Red
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the edit dialog only when a row exists, so cmdEdit_Click never reads a row that is not
    ''' there.
    ''' </summary>
    Private Sub List_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles List.DoubleClick
        If nbList > 0 Then cmdEdit_Click(Me, System.EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Opens the shared period picker; the chosen dates are copied into the masks only when bc
    ''' comes back False.
    ''' </summary>
    Private Sub cmdPeriod_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPeriod.Click
		Dim Bd As New GBasic.GBDate
		Dim Be As New GBasic.GBDate
		Dim bc As New GBasic.GBBoolean
        GUIGeskiGUIGlobal_definst.GUG.ShowPeriod(Bd, Be, bc)
		If Not bc.Value Then
			mskDateDeb.Text = Bd.DateFormatString
			mskDateEnd.Text = Be.DateFormatString
		End If
	End Sub
	
	''' <summary>
	''' Rebuilds the criteria from the grid, then inside one transaction: for an existing model
	''' deletes all its criteria, stores the grouping choices and detail flag, adds or updates the
	''' model, then links the company and each collection's criteria. The first failure skips every
	''' later step, and EndTransaction receives the final success value.
	''' </summary>
	Private Sub SaveData()
		Dim rcrit As GReport.GCriteria
		Dim Cr As GReport.GDeclaration.EReportCriteria
		Dim [ctype] As GReport.GDeclaration.ECriteriaType
		Dim success As Boolean
        success = True
		GGlobal.mdiMainForm.Cursor = Windows.Forms.Cursors.WaitCursor
        Me.InitCollections()

        MDB.BeginTransaction()
		Dim i As Short

        ' Old criteria are removed first so that the links added below replace them instead of
        ' adding to them.
        If Not Create Then success = Report.DeleteAllCriteria(False)

        If success Then
            'UPGRADE_ISSUE: Control lstgrp.ItemData was not upgraded. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9EE778E1-7964-476B-8097-01E83677A1AB"'
            Report.CumulType = CShort(lstgrp.BoundText)
            'UPGRADE_ISSUE: Control lstgrp2.ItemData was not upgraded. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9EE778E1-7964-476B-8097-01E83677A1AB"'
            Report.CumulType2 = CShort(lstgrp2.BoundText)
            'UPGRADE_ISSUE: Control lstgrp3.ItemData was not upgraded. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9EE778E1-7964-476B-8097-01E83677A1AB"'
            Report.CumulType3 = CShort(lstgrp3.BoundText)
            If chkDetail.CheckState = System.Windows.Forms.CheckState.Checked Then
                Report.detail.Value = True
            Else
                Report.detail.Value = False
            End If
            
            ' Create picks between adding a new model and updating the loaded one.
            If Create Then
                success = Report.AddNew(False)
            Else
                success = Report.Update(False)
            End If
            If success Then
                ' The company criterion is stored only when a company is selected, always with
                ' equality set.
                If companys.Value <> vbNullString Then
                    rcrit = New GReport.GCriteria
                    rcrit.Egality.Value = True
                    rcrit.Value.Value = companys.Value
                    Cr = EReportCriteria.ERCCompany
                    [ctype] = ECriteriaType.ECTGeneral
                    success = Report.AddLinkCriteria(Cr, rcrit, [ctype], False)
                End If
                Dim ipv As Short
                If success Then
                    If Not PVs Is Nothing Then
                        ipv = PVs.Count
                        ' Collections are indexed from 1 to Count; the loop stops at the first
                        ' failed link.
                        For i = 1 To ipv
                            Cr = EReportCriteria.ERCCashDeskModel
                            rcrit = PVs.Item(i)
                            [ctype] = ECriteriaType.ECTGeneral
                            success = Report.AddLinkCriteria(Cr, rcrit, [ctype], False)
                            If Not success Then Exit For
                        Next i
                    End If
                End If
                If success Then
                    If Not Users Is Nothing Then
                        Dim iuser As Short
                        iuser = Users.Count
                        For i = 1 To iuser
                            Cr = EReportCriteria.ERCUser
                            rcrit = Users.Item(i)
                            [ctype] = ECriteriaType.ECTGeneral
                            success = Report.AddLinkCriteria(Cr, rcrit, [ctype], False)
                            If Not success Then Exit For
                        Next i
                    End If
                End If
                If success Then
                    If Not CDs Is Nothing Then
                        Dim iCD As Short
                        iCD = CDs.Count
                        For i = 1 To iCD
                            Cr = EReportCriteria.ERCCashDesk
                            rcrit = CDs.Item(i)
                            [ctype] = ECriteriaType.ECTGeneral
                            success = Report.AddLinkCriteria(Cr, rcrit, [ctype], False)
                            If Not success Then Exit For
                        Next i
                    End If
                End If
                If success Then
                    If Not CardCompanys Is Nothing Then
                        Dim iCardCompanys As Short
                        iCardCompanys = CardCompanys.Count
                        For i = 1 To iCardCompanys
                            Cr = EReportCriteria.ERCCardCompany
                            rcrit = CardCompanys.Item(i)
                            [ctype] = ECriteriaType.ECTGeneral
                            success = Report.AddLinkCriteria(Cr, rcrit, [ctype], False)
                            If Not success Then Exit For
                        Next i
                    End If
                End If
                If success Then
                    If Not CardNumbers Is Nothing Then
                        Dim iCardNumbers As Short
                        iCardNumbers = CardNumbers.Count
                        For i = 1 To iCardNumbers
                            Cr = EReportCriteria.ERCCardNumber
                            rcrit = CardNumbers.Item(i)
                            [ctype] = ECriteriaType.ECTGeneral
                            success = Report.AddLinkCriteria(Cr, rcrit, [ctype], False)
                            If Not success Then Exit For
                        Next i
                    End If
                End If
            End If
        End If
		
		' Receives success so a failure anywhere above is passed to EndTransaction instead of
		' being committed.
		MDB.EndTransaction(success)
		If Not success Then
			GGlobal.mdiMainForm.Cursor = Windows.Forms.Cursors.Default
			GUI.GErrorMessage.Display(GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)
			Exit Sub
		End If
		' After a successful save the model exists, so later saves from this form update it rather
		' than adding another.
		Create = False
		' The period is remembered only when both masks hold valid dates.
		If IsDate(mskDateDeb.Text) And IsDate(mskDateEnd.Text) Then
			UI.StartDate.Value = CDate(mskDateDeb.Text)
			UI.EndDate.Value = CDate(mskDateEnd.Text)
		End If
		' The caption is rebuilt so it shows the code chosen in frmNewModel.
		Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.ETitle)
		Me.Text = Me.Text & " - " & Report.Code.Value
		GGlobal.mdiMainForm.Cursor = Windows.Forms.Cursors.Default
	End Sub
	
    ''' <summary>
    ''' Loads the selected row into a criterion, shows frmCriteria, and writes the four columns back
    ''' only when the dialog leaves GCriteria.Label set to True; otherwise the row is unchanged.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click
		Dim i As Short
		Dim GCriteria As New GReport.GCriteria
		' The row index comes from the grid's current bookmark.
		i = List.Bookmark
		
		GCriteria.Criteria.Value = X.Value(i, CCRIT)
		GCriteria.Value.Value = X.Value(i, CVALUE)
		'UPGRADE_WARNING: Couldn't resolve default property of object ColonneCritere(CEgalite). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		GCriteria.Egality.Value = X.Value(i, CEGAL) = 0
		GCriteria.Name.Value = X.Value(i, CNAME)
		Dim frm As New frmCriteria
		frm.Init(GCriteria, List.Columns(CCRIT).ValueItems)
		frm.ShowDialog()
        If GCriteria.Label.Value = True Then
            X.Value(i, CCRIT) = CLng(GCriteria.Criteria.Value)
            X.Value(i, CEGAL) = CLng(IIf(GCriteria.Egality.Value, EEgalCriteria.EEgal, EEgalCriteria.ENoEgal))
            X.Value(i, CVALUE) = GCriteria.Value.Value
            X.Value(i, CNAME) = GCriteria.Name.Value
            List.Refresh()
        End If
    End Sub

    Private Sub Panel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel1.Paint

    End Sub
End Class
