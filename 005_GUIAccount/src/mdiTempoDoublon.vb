' An MDI child window that takes a company and a date period and shows a report built by
' GReportTempoDoublon. The constructor registers the form in the main window's MDIs collection,
' and the Closed handler removes it under the same key. On load, the date fields are filled from
' the saved UI period, captions and error texts are read from the message table, and the company
' list is bound. When either date is edited, the report button is enabled or disabled. A report
' click checks the period, runs Make, Header and Edit in that order, and then saves the period
' back into UI.
Imports GBasic
Imports GData
Imports GReport

Partial Friend Class mdiTempoDoublon
	Inherits GGlobal.AbstractMDIForm
	
	''' <summary>
	''' Each value is a message number passed to FindMessage in the EUIADTempoBook domain, so
	''' renumbering a member changes which text a control shows.
	''' </summary>
	Private Enum ELabel
		ETitle = 0
		ELClose = 1
		EColCrit = 2
		EColvalue = 3
		EcmdNew = 4
		EcmdSup = 5
		Elblexp = 6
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
	End Enum
	
	''' <summary>
	''' The key for this form in the main window's MDIs collection; it is written once during
	''' construction and used again on close.
	''' </summary>
	Private MDIKey As String
	Private SCompanys As String
	''' <summary>
	''' Error texts read by LoadMessage: se1 is shown when the period falls outside the configured
	''' bounds, and se2 when the start date is after the end date.
	''' </summary>
	Private se1 As String
	Private se2 As String

	Public Sub New()
		MyBase.New()
		InitializeComponent()
		Me.MdiParent = GGlobal.mdiMainForm
		GGlobal.mdiMainForm.Show()
		Form_Initialize_Renamed()
	End Sub
	
	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click

		Me.Close()

	End Sub
	
	Private Sub mdiTempoDoublon_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated

		mskDateDeb.Focus()

        HandleShowReport(AddressOf Me.cmdReport.PerformClick, Nothing)

	End Sub
    Private Sub Form_Initialize_Renamed()
        ' The key is the main window's current counter as text; Trim drops the leading space that
        ' Str gives positive numbers, so a counter of 7 gives "7". The counter is then increased
        ' so the next form gets a new key.
        MDIKey = Trim(Str(GGlobal.mdiMainForm.MDIKey))
        GGlobal.mdiMainForm.MDIs.Add(Me, MDIKey)
        GGlobal.mdiMainForm.MDIKey = GGlobal.mdiMainForm.MDIKey + 1
    End Sub

	Private Sub mdiTempoDoublon_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim RSExp As GMDBResultSet
        Dim SSQL As String
		Dim ModPb As Integer
		
		GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor

	
        RSExp = Nothing
		
        GGlobal.mdiMainForm.CenterMDI(Me)

		mskDateDeb.Text = UI.StartDate.DateFormatString
		mskDateEnd.Text = UI.EndDate.DateFormatString
		
		LoadMessage()

		chkDetail.CheckState = System.Windows.Forms.CheckState.Unchecked
		
		
		SSQL = " Select ltrim(rtrim(Code)) as CCode,Name"
		SSQL = SSQL & " from Company "
		SSQL = SSQL & " order by Code,Name"

		lstExp.DSN = UpgradeSupport.GDataGDGlobal_definst.GD.DSN
		lstExp.SQL = SSQL
		lstExp.BoundColumn = "CCode"
        lstExp.ListField = "Name"

		' The query runs again here only to read ModPb; a value of 1 disables the company list.
		UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResult(SSQL,RSExp,ModPb)
		
		If ModPb = 1 Then lstExp.GEnabled = False

		' Preselects the company currently held in UI.
		lstExp.BoundText = UI.company.Code.Value

		GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default


    End Sub
	
	Private Sub mdiTempoDoublon_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed

        GGlobal.mdiMainForm.MDIs.Remove(MDIKey)

	End Sub
	
	Private Sub LoadMessage()
        Text = MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.ETitle)
        cmdClose.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.ELClose)
        lblexp.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.Elblexp)
        cmdReport.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.EcmdReport)
        fraDate.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.EFraDates)
        lblDeb.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.EDateDeb)
        lblEnd.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.EDateFin)
        se1 = MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.E1)
        se2 = MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.E2)
        chkDetail.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTempoBook, ELabel.EchkDetail)
	End Sub
	
	Private Sub mskDateDeb_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateDeb.Change

		Call UpdateContext()

	End Sub
	
	Private Sub mskDateEnd_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateEnd.Change

		Call UpdateContext()

	End Sub
	
	Private Sub UpdateContext()
        ' The report button is enabled only while both texts form a valid period according to
        ' IsPeriodFieldValid, which is also given the two labels.
        cmdReport.Enabled = UpgradeSupport.GUIGUIGlobal_definst.GU.IsPeriodFieldValid(mskDateDeb.Text, mskDateEnd.Text, lblDeb, lblEnd)
	End Sub
	
	Private Sub cmdReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReport.Click
		Dim GReport As New GReportTempoDoublon
		Dim BDateD As New GBDate
		Dim BDateF As New GBDate
        Dim DetailMode As Boolean

        Me.Refresh()

        BDateD.Value = CDate(mskDateDeb.Text)
		BDateF.Value = CDate(mskDateEnd.Text)
		
        ' DateDiff(Second, a, b) > 0 means b is later than a. The first test rejects a start
        ' before the configured start or an end after the configured end. The ElseIf rejects a
        ' start later than the end.
        If (DateDiff(Microsoft.VisualBasic.DateInterval.Second, BDateD.Value, UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.StartDate.Value) > 0) Or (DateDiff(Microsoft.VisualBasic.DateInterval.Second, BDateF.Value, UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.EndDate.Value) < 0) Then

			Call GUI.GErrorMessage.DisplaySingleMessage(se1)
			Exit Sub
        ElseIf DateDiff(Microsoft.VisualBasic.DateInterval.Second, BDateF.Value, BDateD.Value) > 0 Then

			Call GUI.GErrorMessage.DisplaySingleMessage(se2)
			Exit Sub
		End If
	
		GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor
		
		' Moves the end to the last second of its day so the report covers the whole final day:
		' 31/01 00:00 becomes 01/02 00:00, then 31/01 23:59:59.
		BDateF.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Day, 1, BDateF.Value)
        BDateF.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Second, -1, BDateF.Value)
		
		DetailMode = chkDetail.CheckState = System.Windows.Forms.CheckState.Checked

		'call report functios for overview

        GReport.Make(UI.company.Code, BDateD, BDateF, DetailMode)

		' Resets the end to the date as entered, so the header and the saved UI.EndDate hold the
		' day itself and not 23:59:59.
		BDateF.Value = CDate(mskDateEnd.Text)
		
		SCompanys = lstExp.defText

        GReport.Header(UI.company, SCompanys, BDateD, BDateF, DetailMode)

        'affichage de l'État
        GReport.Edit(GUI.GReportViewer.DestinationEnum.EWindow, DetailMode)

		'Sauvegarde des paramètres généraux

		UI.StartDate.Value = BDateD.Value
		UI.EndDate.Value = BDateF.Value

		GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default

	End Sub
	
	Private Sub cmdPeriod_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPeriod.Click
		Dim BDDate As New GBDate
		Dim BDEnd As New GBDate
		Dim BBCancel As New GBBoolean

        ' ShowPeriod fills both dates and the cancel flag; the date fields are overwritten only
        ' when the user did not cancel.
        UpgradeSupport.GUIGeskiGUIGlobal_definst.GUG.ShowPeriod(BDDate, BDEnd, BBCancel)
		
		'// Affectation des dates choisies par l'utilisateur

		If Not BBCancel.Value Then
			
			mskDateDeb.Text = BDDate.DateFormatString
			mskDateEnd.Text = BDEnd.DateFormatString

		End If

	End Sub

End Class
