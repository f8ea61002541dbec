' MDI child form that collects report criteria (users, cash desk models and cash desks) in a grid,
' runs the start book report over a typed period, and saves the criteria as a report model. The
' grid is bound to the array X, and nbList mirrors its row count; adding, editing and deleting
' rows go through frmCriteria and keep the two in step. Before a run or a save, InitCollections
' rebuilds the company code and the three criteria collections from X, so both paths use what the
' grid currently shows. The global Create flag decides whether Load reads an existing model and
' whether SaveData adds a model or rewrites one.
Option Strict Off
Option Explicit On
Imports GUIGeski.GUIGeskiGlobal
Imports GUIGeski
Imports GReport
Imports GSale.GSaleGlobal
Imports GAccount.GAccountGlobal
Imports GData.GDataGlobal
Imports GBasic.GBasicGlobal
Imports GUI.GUIGlobal
Imports GUIAccount.GUIAccountGlobal
Friend Class mdiStartBook
	Inherits GGlobal.AbstractMDIForm
	
    ''' <summary>
    ''' Report model shared with frmNewModel when saving. When Create is off at load, FindReport
    ''' fills it and its criteria seed the grid.
    ''' </summary>
    Dim Report As New GUIReport
	Dim MDIKey As String
	''' <summary>
	''' Backing store of the List grid: one row per criterion, with columns indexed by CCRIT, CEGAL,
	''' CVALUE and CNAME below.
	''' </summary>
	Dim X As New GUI.GXArray
	
	Private Const CCRIT As Short = 0
	Private Const CEGAL As Short = 1
	Private Const CVALUE As Short = 2
	Private Const CNAME As Short = 3
	''' <summary>
	''' nbList must always equal the number of rows in X, since the loops, the bookmarks and the
	''' enabling of Edit and Delete all rely on it.
	''' </summary>
	Dim nbList, nbrcomp, nbrUser, nbrPV, nbrCD As Short
	''' <summary>
	''' Localised error texts shown by cmdReport_Click: se1 when the period leaves the configured
	''' range, se2 when the end date precedes the start date.
	''' </summary>
	Dim se1, se2 As String

    Dim companys As GBasic.GBString
    ''' <summary>
    ''' Criteria collections passed to the report and to the save, rebuilt by InitCollections; the
    ''' S-strings receive text built alongside them by FillColCrit.
    ''' </summary>
    Dim Users, CDs, PVs As GReport.GCollectionGCriteria
    Dim SCompanys, SUsers, SPVs, SCDs As String

	Public Sub New()
		MyBase.New()
		InitializeComponent()
		Me.MdiParent = mdiMainForm
		mdiMainForm.Show()
		' Registers the form under a unique key in the main form's MDI list; mdiStartBook_Closed
		' removes it with the same key.
		Form_Initialize_Renamed()
	End Sub
	
	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub
	
    Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
		Dim oCriteria As New GReport.GCriteria
		
		' Defaults for a new row: criterion kind 1, equality on, empty value and name.
		oCriteria.Criteria.Value = CStr(1)
		oCriteria.Egality.Value = True
		oCriteria.Value.Value = ""
		oCriteria.Name.Value = ""
		Dim fCriteria As New frmCriteria
		fCriteria.Init(oCriteria, List.Columns.Item(0).ValueItems)
		If  fCriteria.ShowDialog() = Windows.Forms.DialogResult.OK Then
			nbList = nbList + 1
			' An existing grid must commit pending cell edits before X grows. The first row
			' instead redimensions X to one row of four columns, because X may still have no rows.
			If nbList <> 1 Then 
				List.UpdateData()
				' Appends one row at index nbList - 1; for example, with 2 rows already present,
				' nbList becomes 3 and row 2 is added.
				X.Insert(1, nbList - 1)
			Else
				X.Redim(0, nbList - 1, 0, 3)
			End If
			X.Value(nbList - 1, 0) = CLng(oCriteria.Criteria.Value)
			' The equality flag is stored as the numeric EEgal/ENoEgal value, which FetchRowStyle
			' and cmdEdit_Click later compare with 0.
			X.Value(nbList - 1, 1) = CLng(IIf(oCriteria.Egality.Value, GDeclaration.EEgalCriteria.EEgal, GDeclaration.EEgalCriteria.ENoEgal))
			X.Value(nbList - 1, 2) = oCriteria.Value.Value
			X.Value(nbList - 1, 3) = oCriteria.Name.Value
			List.Bookmark = nbList - 1
			List.Refresh()
			cmdDelete.Enabled = True
			UpdateContext()
		End If
		
	End Sub
	
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
		' Any runtime error jumps to L0 and ends the handler silently, skipping UpdateContext.
		On Error GoTo L0
		
		Dim lIndex As Short
		lIndex = List.Bookmark
		If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then 
			nbList = nbList - 1
			' Pending grid edits are committed only while rows remain after the delete.
			If nbList <> 0 Then List.UpdateData()
			X.Delete(1, lIndex)
			If nbList > 0 Then 
				' Selection moves to the row above the deleted one, or stays on row 0 when the
				' first row was removed.
				If lIndex > 0 Then 
					List.Bookmark = lIndex - 1
				Else
					List.Bookmark = 0
				End If
			End If
			List.Refresh()
			If nbList = 0 Then cmdDelete.Enabled = False
		End If
		UpdateContext()
		Exit Sub
L0:
	End Sub
	
    Private Sub CmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
		Dim fNewModel As New frmNewModel
		' A new model first needs a name from frmNewModel; if that dialog is cancelled (cal),
		' nothing is saved.
		If Create Then
			fNewModel.Report = Report
			fNewModel.RType = GDeclaration.EReportType.ERTStartBook
			fNewModel.ShowDialog()
			If fNewModel.cal Then Exit Sub
		End If
		SaveData()
	End Sub
	
    Private Sub CmdSaveTo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSaveTo.Click
		Dim fNewModel As New frmNewModel
		fNewModel.Report = Report
		fNewModel.RType = GDeclaration.EReportType.ERTStartBook
		fNewModel.ShowDialog()
		' Save To always asks for a model, and frmNewModel's Create value decides whether SaveData
		' adds a new model or updates an existing one.
		If Not fNewModel.cal Then
			Create = fNewModel.Create
			SaveData()
		End If
	End Sub
	
    Private Sub mdiStartBook_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
		mskDateDeb.Focus()
        ' Passes the report button's PerformClick to HandleShowReport each time the form is
        ' activated.
        HandleShowReport(AddressOf Me.cmdReport.PerformClick, Nothing)
	End Sub
	
	Private Sub Form_Initialize_Renamed()
		' The main form's counter gives the key and is then incremented, so each open instance
		' gets a different key.
		MDIKey = Trim(Str(mdiMainForm.MDIKey))
		mdiMainForm.MDIs.Add(Me, MDIKey, Nothing, Nothing)
		mdiMainForm.MDIKey = mdiMainForm.MDIKey + 1
	End Sub
	
    Private Sub mdiStartBook_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        mdiMainForm.Cursor = Cursors.WaitCursor
        mdiMainForm.CenterMDI(Me)

		mskDateDeb.Text = UI.StartDate.DateFormatString
        mskDateEnd.Text = UI.EndDate.DateFormatString

        Call Me.LoadMessage()
        ' InitList must run before LoadList binds the grid, so that the criterion and equality
        ' columns have their display values.
        Call Me.InitList()

        If Not Create Then
            ' Editing an existing model: looks it up by company code, report type and RCode, then
            ' shows its code in the caption.
            MGUIAccount.FindReport((UI.company.Code), (GDeclaration.EReportType.ERTStartBook), RCode, Report)
            Me.Text = Me.Text & " - " & Report.Code.Value
        End If

        Call Me.LoadList()

        mdiMainForm.Cursor = Cursors.Default
	End Sub
	
	Private Sub mdiStartBook_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		mdiMainForm.MDIs.Remove(MDIKey)
    End Sub

    ''' <summary>
    ''' Message identifiers within the EUIADStartBook domain, used by LoadMessage and SaveData to
    ''' fetch localised captions.
    ''' </summary>
    Private Enum ELabel
        ETitle = 0
        ELClose = 1
        EColCrit = 2
        EColvalue = 3
        EcmdNew = 4
        EcmdSup = 5
        Elblexp = 6
        EcmdReport = 7
        EFraDates = 8
        EDateDeb = 9
        EDateFin = 10
        E1 = 11
        E2 = 12
        EcmdSave = 13
        efralim = 14
        ELblSaveTo = 15
        EColName = 16
    End Enum

    Private Sub LoadMessage()
        Text = MMessage.FindMessage(EUIAccountDomain.EUIADStartBook, ELabel.ETitle)
        cmdClose.Text = MMessage.FindMessage(EUIAccountDomain.EUIADStartBook, ELabel.ELClose)
        fraLim.Text = MMessage.FindMessage(EUIAccountDomain.EUIADStartBook, ELabel.efralim)
        cmdReport.Text = MMessage.FindMessage(EUIAccountDomain.EUIADStartBook, ELabel.EcmdReport)
        cmdSave.Text = MMessage.FindMessage(EUIAccountDomain.EUIADStartBook, ELabel.EcmdSave)
        fraDate.Text = MMessage.FindMessage(EUIAccountDomain.EUIADStartBook, ELabel.EFraDates)
        lblDeb.Text = MMessage.FindMessage(EUIAccountDomain.EUIADStartBook, ELabel.EDateDeb)
        lblEnd.Text = MMessage.FindMessage(EUIAccountDomain.EUIADStartBook, ELabel.EDateFin)
        se1 = MMessage.FindMessage(EUIAccountDomain.EUIADStartBook, ELabel.E1)
        se2 = MMessage.FindMessage(EUIAccountDomain.EUIADStartBook, ELabel.E2)
        List.Columns(0).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADStartBook, ELabel.EColCrit)
        List.Columns(2).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADStartBook, ELabel.EColvalue)
        List.Columns(3).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADStartBook, ELabel.EColName)
        cmdNew.Text = MMessage.FindMessage(EUIAccountDomain.EUIADStartBook, ELabel.EcmdNew)
        cmdDelete.Text = MMessage.FindMessage(EUIAccountDomain.EUIADStartBook, ELabel.EcmdSup)
        CmdSaveTo.Text = MMessage.FindMessage(EUIAccountDomain.EUIADStartBook, ELabel.ELblSaveTo)
        ' The Edit caption comes from the global message table rather than the start book domain.
        cmdEdit.Text = GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EEdit)
    End Sub

    Private Sub LoadList()
        companys = New GBasic.GBString
        companys.Value = String.Empty
        Users = New GReport.GCollectionGCriteria
        CDs = New GReport.GCollectionGCriteria
        PVs = New GReport.GCollectionGCriteria
        ' With Create on, the collections stay empty and the grid starts without rows.
        If Not Create Then LoadReport()

        nbList = 0
        nbList = Users.Count + PVs.Count + CDs.Count
        ' X is sized to the total of all loaded criteria. nbList is then reset so that each
        ' LoadCriteria call can append its rows in order: users, then cash desk models, then cash
        ' desks.
        X.Redim(0, nbList - 1, 0, 3)
        nbList = 0
        Call GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCUser, Users)
        Call GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCCashDeskModel, PVs)
        Call GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCCashDesk, CDs)

        cmdDelete.Enabled = nbList > 0
        cmdEdit.Enabled = nbList > 0
        X.BindToGrid(List)
    End Sub
	
	Private Sub LoadReport()
		'load rcritres ------------------
		Dim bresult As Boolean
		Dim oColl As New GReport.GCollectionGCriteria
		' Each load runs only if the previous one succeeded, so a failure leaves the remaining
		' collections empty. The company criterion supplies only the value of its first item.
		bresult = True
		If bresult Then 
			bresult = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCompany, oColl)
			If bresult Then companys.Value = oColl.Item(1).Value.Value
		End If
		If bresult Then bresult = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCashDeskModel, PVs)
		If bresult Then bresult = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCUser, Users)
		If bresult Then bresult = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCashDesk, CDs)
	End Sub
	
	Private Sub mskDateDeb_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateDeb.Change
		UpdateContext()
	End Sub
	
	Private Sub mskDateEnd_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateEnd.Change
		UpdateContext()
	End Sub
	
	Private Sub UpdateContext()
		' The Report button is enabled only while both date fields form a valid period; the label
		' controls are passed along with the text.
		cmdReport.Enabled = GUIGUIGlobal_definst.GU.IsPeriodFieldValid(mskDateDeb.Text, mskDateEnd.Text, lblDeb, lblEnd)
		cmdEdit.Enabled = nbList > 0
	End Sub
	
    Private Sub cmdReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReport.Click
		Dim rStartBook As New GReport.GReportStartBook
		Dim dtStart, dtEnd As New GBasic.GBDate
		Dim sTitle As New GBasic.GBString
		Dim bresult As Boolean
		
		Me.Refresh()
		' Commits pending grid edits so that InitCollections reads the latest values from X.
		List.UpdateData()
		dtStart.Value = CDate(mskDateDeb.Text)
		dtEnd.Value = CDate(mskDateEnd.Text)
		
		' Rejects a period that starts before or ends after the configured data range. A positive
		' DateDiff means the configured start comes later than dtStart; a negative one means the
		' configured end comes before dtEnd.
		If (DateDiff(Microsoft.VisualBasic.DateInterval.Second, dtStart.Value, GDataGDGlobal_definst.GD.GDConfig.StartDate.Value) > 0) Or (DateDiff(Microsoft.VisualBasic.DateInterval.Second, dtEnd.Value, GDataGDGlobal_definst.GD.GDConfig.EndDate.Value) < 0) Then
			GUI.GErrorMessage.DisplaySingleMessage(se1)
			Exit Sub
		End If
		
		' A positive difference here means dtStart is later than dtEnd.
		If DateDiff(Microsoft.VisualBasic.DateInterval.Second, dtEnd.Value, dtStart.Value) > 0 Then
			GUI.GErrorMessage.DisplaySingleMessage(se2)
			Exit Sub
		End If

        mdiMainForm.Cursor = Cursors.WaitCursor
		
		' Extends the end to the last second of its day so that the whole day is included; for
		' example, 31/03 00:00:00 becomes 01/04 00:00:00 and then 31/03 23:59:59.
		dtEnd.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Day, 1, dtEnd.Value)
		dtEnd.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Second, - 1, dtEnd.Value)
        Me.InitCollections()
		bresult = rStartBook.Make(companys, Users, PVs, CDs, dtStart, dtEnd, True, mdiMainForm.MyStatusBar)
		If bresult Then
			' The header gets the date as typed rather than the extended 23:59:59 value.
			dtEnd.Value = CDate(mskDateEnd.Text)
			rStartBook.Header(UI.company, SCompanys, Users, PVs, CDs, dtStart, dtEnd)
			' The model's label and code become the viewer title only when the label is not empty
			' and UI.ReportNameFromModel is set; otherwise sTitle stays empty.
			If Report.Label.Value <> "" And UI.ReportNameFromModel Then sTitle.Value = Report.Label.Value & " (" & Report.Code.Value & ")"
			rStartBook.Edit(GUI.GReportViewer.DestinationEnum.EWindow, True, sTitle)
			' A successful run stores the period as the default dates for later forms.
			UI.StartDate.Value = dtStart.Value
			UI.EndDate.Value = dtEnd.Value
		End If
		
        mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, "")

        mdiMainForm.Cursor = Cursors.Default
		
		' The error is shown after the cursor is restored, so the wait cursor does not stay on
		' during the message.
		If Not bresult Then GUI.GErrorMessage.Display(GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)
		
	End Sub
	
	Private Sub InitCollections()
		companys = Nothing
		Users = Nothing
		CDs = Nothing
		PVs = Nothing
		
		companys = New GBasic.GBString
		companys.Value = String.Empty
		Users = New GReport.GCollectionGCriteria
		CDs = New GReport.GCollectionGCriteria
		PVs = New GReport.GCollectionGCriteria
		SCompanys = String.Empty
		SUsers = String.Empty
		SPVs = String.Empty
		SCDs = String.Empty
		' Commits grid edits before reading X, because SaveData calls this method without
		' committing first.
		List.UpdateData()
		For i As Integer = 0 To nbList - 1
			' Rows whose value is blank or "*" add no criterion. Every other row is passed three
			' times with selectors 1, 2 and 3, paired with Users, PVs and CDs.
			If Not (Trim(CStr(X.Value(i, 2))) = "" Or Trim(CStr(X.Value(i, 2))) = "*") Then
				Call GGlobal.FillColCrit(CInt(X.Value(i, 0)), CInt(X.Value(i, 1)), CStr(X.Value(i, 2)), CStr(X.Value(i, 3)), 1, Users, SUsers, False)
				Call GGlobal.FillColCrit(CInt(X.Value(i, 0)), CInt(X.Value(i, 1)), CStr(X.Value(i, 2)), CStr(X.Value(i, 3)), 2, PVs, SPVs, False)
				Call GGlobal.FillColCrit(CInt(X.Value(i, 0)), CInt(X.Value(i, 1)), CStr(X.Value(i, 2)), CStr(X.Value(i, 3)), 3, CDs, SCDs, False)
			End If
		Next i
		
		' The company criterion is always the current company's code, whatever value the saved
		' model held.
		companys.Value = UI.company.Code.Value
		Call CheckColCrit(Users, SUsers)
		Call CheckColCrit(PVs, SPVs)
		Call CheckColCrit(CDs, SCDs)
		
	End Sub
	
	Private Sub InitList()
		' Fills the display lists of the criterion column (values 1 to 3) and the equality column
		' (values 0 and 1) from the report and equality criteria message domains.
		Dim oValueItem As C1.Win.C1TrueDBGrid.ValueItem
		
		With List.Columns(CCRIT).ValueItems
			
			oValueItem = New C1.Win.C1TrueDBGrid.ValueItem
			
			oValueItem.Value = CStr(1)
			oValueItem.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 1)
			.Values.Add(oValueItem)
			
			oValueItem = New C1.Win.C1TrueDBGrid.ValueItem
			
			oValueItem.Value = CStr(2)
			oValueItem.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 2)
			.Values.Add(oValueItem)

            oValueItem = New C1.Win.C1TrueDBGrid.ValueItem

            oValueItem.Value = CStr(3)
            oValueItem.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 3)
            .Values.Add(oValueItem)
			
			.Translate = True
		End With
		
		With List.Columns(CEGAL).ValueItems
			
			oValueItem = New C1.Win.C1TrueDBGrid.ValueItem
			
			oValueItem.Value = CStr(0)
			oValueItem.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, 0)
			.Values.Add(oValueItem)
			
			oValueItem = New C1.Win.C1TrueDBGrid.ValueItem
			
			oValueItem.Value = CStr(1)
			oValueItem.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, 1)
			.Values.Add(oValueItem)
			
			.Translate = True
		End With
	End Sub
	
	Private Sub List_FetchRowStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles List.FetchRowStyle
        ' An empty X is skipped so that no row is read. Rows whose equality column holds 0 are
        ' drawn blue, and all others red.
        If X.NumberOfRows = 0 Then
        ElseIf X.Value(e.Row, 1) = 0L Then
            e.CellStyle.ForeColor = Color.Blue
        Else
            e.CellStyle.ForeColor = Color.Red
        End If
	End Sub
	
    Private Sub List_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles List.DoubleClick
        ' Opening the editor requires at least one row, because cmdEdit_Click reads X at the
        ' bookmark.
        If nbList > 0 Then Me.cmdEdit_Click(Me, System.EventArgs.Empty)
    End Sub
	
    Private Sub cmdPeriod_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPeriod.Click
		Dim StartDate, EndDate As New GBasic.GBDate
		Dim bCancel As New GBasic.GBBoolean
		
		' The period picker returns its result through bCancel; the date fields change only when
		' it was not cancelled.
		GUIGeskiGUIGlobal_definst.GUG.ShowPeriod(StartDate, EndDate, bCancel)
		If Not bCancel.Value Then
			mskDateDeb.Text = StartDate.DateFormatString
			mskDateEnd.Text = EndDate.DateFormatString
		End If
       
	End Sub
	
	Private Sub SaveData()
		Dim oCriteria As GReport.GCriteria
		Dim bresult As Boolean
		Dim i, j As Short
		
		bresult = True
		mdiMainForm.Cursor = Cursors.WaitCursor
        ' Rebuilds the collections from the grid so that the save matches what is displayed.
        Me.InitCollections()
		MDB.BeginTransaction()
		' An existing model has all its criteria deleted first and is then re-linked in full from
		' the collections, all inside one transaction.
		If Not Create Then bresult = Report.DeleteAllCriteria(False)
		If bresult Then 
			If Create Then
				bresult = Report.AddNew(False)
			Else
				bresult = Report.Update(False)
			End If
			If bresult Then 
				' After InitCollections the company value is the current company code, so this
				' link is written whenever that code is not empty.
				If companys.Value <> String.Empty Then 
					oCriteria = New GReport.GCriteria
					oCriteria.Value.Value = companys.Value
					oCriteria.Egality.Value = True
					bresult = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCompany, oCriteria, GDeclaration.ECriteriaType.ECTGeneral, False)
				End If
				If bresult Then 
					If (Not PVs Is Nothing) Then
                        ' Collections are 1-based. Each loop stops at the first failed link, and
                        ' later groups are skipped because bresult is then false.
                        j = PVs.Count
                        i = 1
                        Do While i <= j
                            bresult = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCashDeskModel, PVs(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                            If Not bresult Then Exit Do
                            i = i + 1
                        Loop
                    End If
                End If
                If bresult Then
                    If (Not Users Is Nothing) Then
                        j = Users.Count
                        i = 1
						Do While i <= j
							bresult = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCUser, Users.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
							If Not bresult Then Exit Do
							i = i + 1
						Loop
					End If
				End If
				If bresult Then 
					If (Not CDs Is Nothing) Then
                        j = CDs.Count
                        i = 1
						Do While i <= j
							bresult = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCashDesk, CDs.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
							If Not bresult Then Exit Do
							i = i + 1
						Loop
					End If
				End If
			End If
		End If
		
		' The outcome is passed to EndTransaction, so a failure anywhere above is reported for the
		' whole save.
		MDB.EndTransaction(bresult)
		If Not bresult Then
			mdiMainForm.Cursor = Cursors.Default
			GUI.GErrorMessage.Display(GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)
			Exit Sub
		End If
		' Once saved, further saves on this form update the same model instead of adding another.
		Create = False
		
		If IsDate(mskDateDeb.Text) And IsDate(mskDateEnd.Text) Then
			UI.StartDate.Value = CDate(mskDateDeb.Text)
			UI.EndDate.Value = CDate(mskDateEnd.Text)
		End If
		
		' The caption is rebuilt from the base title so that the code is not appended again on
		' repeated saves.
		Me.Text = MMessage.FindMessage(EUIAccountDomain.EUIADStartBook, ELabel.ETitle)
		Me.Text = Me.Text & " - " & Report.Code.Value
		
		mdiMainForm.Cursor = Cursors.Default
	End Sub
	
	Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click
		
		Dim lIndex As Short
        Dim oCriteria As New GReport.GCriteria
		
		lIndex = List.Bookmark
		
		' Loads the selected row into a criterion; equality is on when the stored flag equals 0,
		' matching FetchRowStyle.
		oCriteria.Criteria.Value = CStr(X.Value(lIndex, 0))
		oCriteria.Value.Value = CStr(X.Value(lIndex, 2))
		oCriteria.Egality.Value = X.Value(lIndex, 1) = 0L
		oCriteria.Name.Value = CStr(X.Value(lIndex, 3))
		Dim fCriteria As New frmCriteria
		fCriteria.Init(oCriteria, List.Columns(0).ValueItems)
		
		fCriteria.ShowDialog()
        ' The dialog's return value is not checked. The row is rewritten only when
        ' oCriteria.Label.Value is true after the dialog closes, and the row count stays the same.
        If oCriteria.Label.Value Then
            X.Value(lIndex, 0) = CLng(oCriteria.Criteria.Value)
            X.Value(lIndex, 1) = CLng(IIf(oCriteria.Egality.Value, GDeclaration.EEgalCriteria.EEgal, GDeclaration.EEgalCriteria.ENoEgal))
            X.Value(lIndex, 2) = oCriteria.Value.Value
            X.Value(lIndex, 3) = oCriteria.Name.Value
            List.Refresh()
        End If
        
	End Sub
	
End Class
