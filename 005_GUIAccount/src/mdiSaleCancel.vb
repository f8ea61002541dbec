''' <summary>
''' Window of the sale/cancel reconciliation: a period, and whether each cancel is shown beside its
''' sale or only the totals of the days. Saved as a report model of type ERTSaleCancel.
''' </summary>
Friend Class mdiSaleCancel
	Inherits GGlobal.AbstractMDIForm

	''' <summary>
	''' The report model this window edits: filled by FindReport when an existing model is opened,
	''' written by SaveData, and its code and label title the window and the report.
	''' </summary>
	Dim Report As New GUIReport
	Dim MDIKey As String
	''' <summary>
	''' Error texts loaded by LoadMessage and shown by cmdReport_Click, se1 for a period outside the
	''' configured one and se2 for a start after the end.
	''' </summary>
	Dim se1, se2 As String

	''' <summary>Values are message numbers in group EUIADSaleCancel.</summary>
	Private Enum ELabel
		ETitle = 0
		ELClose = 1
		EcmdReport = 2
		EFraDates = 3
		EDateDeb = 4
		EDateFin = 5
		E1 = 6
		E2 = 7
		EcmdSave = 8
		ELblSaveTo = 9
		EchkDetail = 10
	End Enum

	Public Sub New()
		MyBase.New()
		InitializeComponent()
		Me.MdiParent = mdiMainForm
		mdiMainForm.Show()
		' Registered under the current MDI counter, removed by the same key when closed.
		MDIKey = Trim(Str(mdiMainForm.MDIKey))
		mdiMainForm.MDIs.Add(Me, MDIKey, Nothing, Nothing)
		mdiMainForm.MDIKey = mdiMainForm.MDIKey + 1
	End Sub

	Private Sub mdiSaleCancel_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		mdiMainForm.CenterMDI(Me)
		mskDateDeb.Text = UI.StartDate.DateFormatString
		mskDateEnd.Text = UI.EndDate.DateFormatString
		LoadMessage()
		' An existing model brings back its saved detail choice and its code for the title, while
		' the dates keep the shared period set above.
		If Not Create Then
			MGUIAccount.FindReport(UI.company.Code, GDeclaration.EReportType.ERTSaleCancel, RCode, Report)
			chkDetail.Checked = Report.detail.Value
			Me.Text = Me.Text & " - " & Report.Code.Value
		End If
	End Sub

	Private Sub mdiSaleCancel_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
		mskDateDeb.Focus()
		HandleShowReport(AddressOf Me.cmdReport.PerformClick, Nothing)
	End Sub

	Private Sub mdiSaleCancel_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		mdiMainForm.MDIs.Remove(MDIKey)
	End Sub

	Private Sub LoadMessage()
		Text = MMessage.FindMessage(EUIAccountDomain.EUIADSaleCancel, ELabel.ETitle)
		cmdClose.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSaleCancel, ELabel.ELClose)
		cmdReport.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSaleCancel, ELabel.EcmdReport)
		fraDate.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSaleCancel, ELabel.EFraDates)
		lblDeb.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSaleCancel, ELabel.EDateDeb)
		lblEnd.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSaleCancel, ELabel.EDateFin)
		se1 = MMessage.FindMessage(EUIAccountDomain.EUIADSaleCancel, ELabel.E1)
		se2 = MMessage.FindMessage(EUIAccountDomain.EUIADSaleCancel, ELabel.E2)
		cmdSave.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSaleCancel, ELabel.EcmdSave)
		CmdSaveTo.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSaleCancel, ELabel.ELblSaveTo)
		chkDetail.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSaleCancel, ELabel.EchkDetail)
	End Sub

	Private Sub mskDate_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateDeb.Change, mskDateEnd.Change
		' The report button stays disabled until both date fields hold a valid period.
		cmdReport.Enabled = GUIGUIGlobal_definst.GU.IsPeriodFieldValid(mskDateDeb.Text, mskDateEnd.Text, lblDeb, lblEnd)
	End Sub

	Private Sub cmdPeriod_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPeriod.Click
		Dim StartDate, EndDate As New GBasic.GBDate
		Dim bCancel As New GBasic.GBBoolean
		GUIGeski.GUIGlobal.GUG.ShowPeriod(StartDate, EndDate, bCancel)
		' The date fields change only when the period dialog was not cancelled.
		If Not bCancel.Value Then
			mskDateDeb.Text = StartDate.DateFormatString
			mskDateEnd.Text = EndDate.DateFormatString
		End If
	End Sub

	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub

	Private Sub cmdReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReport.Click
		Dim SaleCancel As New GReport.GReportSaleCancel
		Dim dtStart As New GBasic.GBDate(CDate(mskDateDeb.Text))
		Dim dtEnd As New GBasic.GBDate(CDate(mskDateEnd.Text))
		Dim sTitle As New GBasic.GBString
		Dim bresult As Boolean

		' The period must lie within the configured one (se1), its start not after its end (se2).
		If DateDiff(DateInterval.Second, dtStart.Value, GDataGDGlobal_definst.GD.GDConfig.StartDate.Value) > 0 Or DateDiff(DateInterval.Second, dtEnd.Value, GDataGDGlobal_definst.GD.GDConfig.EndDate.Value) < 0 Then
			GUI.GErrorMessage.DisplaySingleMessage(se1)
			Exit Sub
		End If
		' A start one day after the end gives a positive difference and is refused.
		If DateDiff(DateInterval.Second, dtEnd.Value, dtStart.Value) > 0 Then
			GUI.GErrorMessage.DisplaySingleMessage(se2)
			Exit Sub
		End If

		mdiMainForm.Cursor = Cursors.WaitCursor
		' The end day is counted whole: it ends at 23:59:59.
		dtEnd.Value = DateAdd(DateInterval.Second, -1, DateAdd(DateInterval.Day, 1, dtEnd.Value))
		bresult = SaleCancel.Make(UI.company.Code, Nothing, Nothing, Nothing, dtStart, dtEnd, chkDetail.Checked, mdiMainForm.MyStatusBar)
		If bresult Then
			' After the report is made, the end goes back to the day itself, so the header and the
			' shared end date keep whole days and not 23:59:59.
			dtEnd.Value = CDate(mskDateEnd.Text)
			SaleCancel.Header(UI.company, Nothing, Nothing, Nothing, Nothing, dtStart, dtEnd)
			' The title stays empty unless the model has a label and the setting asks for model
			' names; it then reads as the label followed by the code in brackets.
			If Report.Label.Value <> "" And UI.ReportNameFromModel Then sTitle.Value = Report.Label.Value & " (" & Report.Code.Value & ")"
			SaleCancel.Edit(GUI.GReportViewer.DestinationEnum.EWindow, sTitle)
			' The period of a successful run becomes the shared default that the next window's
			' Load puts in its date fields.
			UI.StartDate.Value = dtStart.Value
			UI.EndDate.Value = dtEnd.Value
		End If
		' The status bar and cursor are reset in both outcomes, before any error is shown.
		mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, "")
		mdiMainForm.Cursor = Cursors.Default
		If Not bresult Then GUI.GErrorMessage.Display(GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)
	End Sub

	Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
		Dim frm As New frmNewModel
		' A new model first asks for its code and label; nothing is saved when that is cancelled.
		If Create Then
			frm.Report = Report
			frm.RType = GDeclaration.EReportType.ERTSaleCancel
			frm.ShowDialog()
			If frm.cal Then Exit Sub
		End If
		SaveData()
	End Sub

	Private Sub CmdSaveTo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSaveTo.Click
		' Save as: the dialog starts from the current code and label, and its Create value tells
		' SaveData whether to add a new model or update this one.
		Dim frm As New frmNewModel
		frm.Report = Report
		frm.RType = GDeclaration.EReportType.ERTSaleCancel
		frm.RDefaultCode = RCode.Value
		frm.RDefaultLabel = RLabel.Value
		frm.ShowDialog()
		If Not frm.cal Then
			Create = frm.Create
			SaveData()
		End If
	End Sub

	Private Sub SaveData()
		Dim bresult As Boolean
		' The detail choice is copied into the model inside the transaction, and EndTransaction is
		' given the outcome of the add or update.
		MDB.BeginTransaction()
		Report.detail.Value = chkDetail.Checked
		If Create Then
			bresult = Report.AddNew(False)
		Else
			bresult = Report.Update(False)
		End If
		MDB.EndTransaction(bresult)
		' On failure Create, the code, the label and the title are left as they were, so the next
		' save tries the same way again.
		If Not bresult Then
			GUI.GErrorMessage.Display(GDataGDGlobal_definst.GD.Error)
			Exit Sub
		End If
		' From now on the model counts as existing, so Save updates it; the code and label kept
		' here are what Save as offers next.
		Create = False
		RCode.Value = Report.Code.Value
		RLabel.Value = Report.Label.Value
		Me.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSaleCancel, ELabel.ETitle) & " - " & Report.Code.Value
	End Sub
End Class
