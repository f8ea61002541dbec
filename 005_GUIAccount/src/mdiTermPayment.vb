' Builds filter criteria for a term-payment report and either shows the report, as a table or a
' chart, or saves the settings as a named report model. The criteria are shift, user, cash desk
' model, cash desk and contract customer, plus company, a date range or calendar, grouping and
' detail options. Criterion rows live in the four-column array X, which is bound to the grid List,
' and nbList counts them. InitCollections turns those rows into one typed collection per criterion
' kind. DisplayReport passes the collections to GReportTermPayment, and SaveData writes them as
' linked criteria inside one transaction. When Create is false, Load fetches the stored model
' first, and LoadReport fills the collections before LoadList flattens them into X.
Option Strict Off
Option Explicit On
Imports GBasic
Imports GReport
Imports GData
Imports System.Windows.Forms
Imports GUI

Friend Class mdiTermPayment
	Inherits GGlobal.AbstractMDIForm
	
	''' <summary>
	''' Each member's ordinal is the message index looked up in group EUIADtermPayment, so inserting or reordering
	''' members shifts every later caption.
	''' </summary>
	Private Enum ELabel
		ETitle
		ELClose
		EColCrit
		EColval
		EcmdNew
		EcmdDelete
		Elblpay
		ElblUsers
		elblpv
		ElblCashDesk
		ETab1
		ETab2
		EcmdReport
		EFraDates
		EDateDeb
		EDateFin
		E1
		E2
		esave
		EchkDetail
		Elblexp
        ElblCalendar
        EchkDetailGroup
		EcmdGraphic
		EcmdSaveTo
		EColName
	End Enum
	
	''' <summary>
	''' Report is the model record: FindReport fills it when an existing model is opened, SaveData
	''' writes it, and DisplayReport reads its Label and Code for the title.
	''' </summary>
	Private Report As New GUIReport
	
	''' <summary>
	''' Column indexes shared by X and the grid: criterion kind, equal/not-equal flag, criterion
	''' value and name.
	''' </summary>
	Private Const CCRIT As Short = 0
	Private Const CEGAL As Short = 1
	Private Const CVALUE As Short = 2
	Private Const CNAME As Short = 3
	
	''' <summary>
	''' nbList is the number of criterion rows in X. cmdNew and cmdDelete keep it in step with X,
	''' LoadList rebuilds it, and InitCollections uses it as its loop bound.
	''' </summary>
	Private nbList As Short
	Private SLoad As String
	Private SHalfLoad As String
	''' <summary>
	''' Number of rows the company query returns; exactly one company disables the company list.
	''' </summary>
	Private nbrcomp As Short
	Private companys As GBasic.GBString
	
	''' <summary>
	''' One collection per criterion kind, rebuilt by InitCollections before each report or save.
	''' Each S-prefixed string below is the matching text built by FillColCrit and CheckColCrit.
	''' </summary>
	Private shifts As GReport.GCollectionGCriteria
	Private Users As GReport.GCollectionGCriteria
	Private CDs As GReport.GCollectionGCriteria
	Private PVs As GReport.GCollectionGCriteria
	Private CCS As GReport.GCollectionGCriteria
	''' <summary>
	''' Display text of the selected company, taken from lstExp.defText and passed to the report
	''' header.
	''' </summary>
	Private SCompanys As String
	Private sShifts As String
	Private SUsers As String
	Private SPVs As String
	Private SCDs As String
	Private SCCS As String
	''' <summary>
	''' Key under which this form is registered in mdiMainForm.MDIs; the Closed handler removes the
	''' form under the same key.
	''' </summary>
	Private MDIKey As String
	
	Private X As New GUI.GXArray
	Private nbrpay As Short
	Private nbrUser As Short
	Private nbrPV As Short
	Private nbrCD As Short
	''' <summary>
	''' se1 and se2 are error texts loaded by LoadMessage. DisplayReport shows se1 when the dates
	''' fall outside the configured range and se2 when the start date is after the end date.
	''' </summary>
	Private se1 As String
	Private se2 As String
	''' <summary>
	''' frmLoaded stays False while Load fills the controls, so UpdateContext and the check-box
	''' handler do nothing until every control holds its final value.
	''' </summary>
	Private frmLoaded As Boolean

    Public Sub New()
        MyBase.New()

        InitializeComponent()
        ' The MDI parent is set and shown before the form registers itself under a new key in
        ' Form_Initialize_Renamed.
        Me.MdiParent = GGlobal.mdiMainForm
        GGlobal.mdiMainForm.Show()

        Form_Initialize_Renamed()
    End Sub
	
	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub
	
	Private Sub cmdGraphic_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGraphic.Click
		Dim F As frmGraphic
		Dim GType As GReport.GDeclaration.EGraphicType
		F = New frmGraphic
		' The wait cursor covers both the modal chooser and the report build, and is reset even
		' when no graphic is chosen.
		Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
		F.ShowDialog()
		GType = F.GType
		' EGTNone means no graphic was chosen; cmdReport_Click passes it for the plain report.
		If GType <> GReport.GDeclaration.EGraphicType.EGTNone Then
			DisplayReport(GType)
		End If
		Me.Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	
	Private Sub CmdSaveTo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSaveTo.Click
		Dim F As frmNewModel
		F = New frmNewModel
		F.Report = Report
		F.RType = GDeclaration.EReportType.ERTTermPayment
		F.RDefaultCode = RCode.Value
		F.RDefaultLabel = RLabel.Value
		F.ShowDialog()
		' cal set means the dialog was cancelled. Otherwise Create is taken from the dialog, so a
		' save-as can add a new model instead of updating the current one.
		If Not F.cal Then
			Create = F.Create
			SaveData()
		End If
	End Sub
	
	'cette ligne de code permet d'avoir tout le temps
	'les event clic
	Private Sub mdiTermPayment_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        mskDateDeb.Focus()
        ' On each activation, the PerformClick methods of the report and graphic buttons are
        ' handed to HandleShowReport as callbacks.
        HandleShowReport(AddressOf cmdReport.PerformClick, AddressOf Me.cmdGraphic.PerformClick)
	End Sub
	
	Private Sub Form_Initialize_Renamed()
        ' Str puts a leading space before a positive number and Trim removes it. For example, a
        ' counter of 7 gives the key "7" and leaves the counter at 8 for the next form.
        MDIKey = Trim(Str(GGlobal.mdiMainForm.MDIKey))
        GGlobal.mdiMainForm.MDIs.Add(Me, MDIKey)
        GGlobal.mdiMainForm.MDIKey = GGlobal.mdiMainForm.MDIKey + 1
	End Sub
	
	Private Sub mdiTermPayment_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		frmLoaded = False
		GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor
		GGlobal.mdiMainForm.CenterMDI(Me)
        mskDateDeb.Text = GGlobal.UI.StartDate.DateFormatString()
        mskDateEnd.Text = GGlobal.UI.EndDate.DateFormatString()
		' Order matters here. The calendar source, captions, group list and grid value items are
		' set up first. The stored model is read next, because LoadList relies on Report being
		' filled. frmLoaded becomes True only afterwards, so UpdateContext runs once, at the end.
		LoadGcmbCalendar()
		LoadMessage()
		LoadGRPList()
		InitList()
		If Not Create Then
			' FindReport looks up the model by company, report type and RCode and fills Report.
			' Its calendar, group-detail flag (held in Check), detail flag and cumulation type are
			' then copied into the controls.
			GGlobal.MGUIAccount.FindReport(GGlobal.UI.company.Code, GDeclaration.EReportType.ERTTermPayment, RCode, Report)
            GcmbCalendar.BoundText = Report.CalendarCode.Value
			chkDetailGroup.CheckState = IIf(Report.Check.Value, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
			chkDetail.CheckState = IIf(Report.detail.Value, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
			lstGrp.BoundText = Report.CumulType
			Me.Text = Me.Text & " - " & Report.Code.Value
		End If
		LoadList()
		frmLoaded = True
		UpdateContext()
		GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	
	Private Sub mdiTermPayment_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        ' Errors while closing the two list connections are ignored, so the form is still removed
        ' from MDIs.
        On Error Resume Next

        lstGrp.GConnectClose()
        GcmbCalendar.GConnectClose()
        On Error GoTo 0

        GGlobal.mdiMainForm.MDIs.Remove(MDIKey)
    End Sub
	
	''' <summary>
	''' Each caption comes from message group EUIADtermPayment at its ELabel index. Grid column 1
	''' gets no caption here, and the Edit button uses the global message table instead.
	''' </summary>
	Private Sub LoadMessage()
        cmdNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADtermPayment, ELabel.EcmdNew)
        cmdDelete.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADtermPayment, ELabel.EcmdDelete)
        lblCalendar.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADtermPayment, ELabel.ElblCalendar)
        chkDetailGroup.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADtermPayment, ELabel.EchkDetailGroup)

        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADtermPayment, ELabel.ETitle)
        cmdClose.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADtermPayment, ELabel.ELClose)
        Me.SSTab1.TabPages(0).Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADtermPayment, ELabel.ETab1)
        Me.SSTab1.TabPages(1).Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADtermPayment, ELabel.ETab2)
        cmdReport.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADtermPayment, ELabel.EcmdReport)
        cmdGraphic.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADtermPayment, ELabel.EcmdGraphic)
        fraDate.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADtermPayment, ELabel.EFraDates)
        lblDeb.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADtermPayment, ELabel.EDateDeb)
        lblEnd.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADtermPayment, ELabel.EDateFin)
        se1 = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADtermPayment, ELabel.E1)
        se2 = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADtermPayment, ELabel.E2)
        cmdSave.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADtermPayment, ELabel.esave)
        chkDetail.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADtermPayment, ELabel.EchkDetail)
        List.Columns(0).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADtermPayment, ELabel.EColCrit)
        List.Columns(2).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADtermPayment, ELabel.EColval)
        List.Columns(3).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADtermPayment, ELabel.EColName)
        lblexp.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADtermPayment, ELabel.Elblexp)
        CmdSaveTo.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADtermPayment, ELabel.EcmdSaveTo)
        cmdEdit.Text = UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EEdit)
    End Sub

    ''' <summary>
    ''' Recreates the collections and loads the saved criteria when editing. It then configures the
    ''' company list and sizes X to the total number of criteria, and LoadCriteria copies each kind
    ''' into consecutive rows.
    ''' </summary>
    Private Sub LoadList()
        Dim SQL As String
        Dim R As GBasic.GMDBResultSet
        R = Nothing

        companys = New GBasic.GBString
        shifts = New GReport.GCollectionGCriteria
        Users = New GReport.GCollectionGCriteria
        CDs = New GReport.GCollectionGCriteria
        PVs = New GReport.GCollectionGCriteria
        CCS = New GReport.GCollectionGCriteria

        If Not Create Then
            LoadReport()
        End If

        SQL = " Select ltrim(rtrim(Code)) as CCode,Name"
        SQL = SQL & " from Company "
        SQL = SQL & " order by Code,Name"

        lstExp.DSN = UpgradeSupport.GDataGDGlobal_definst.GD.DSN
        lstExp.SQL = SQL
        lstExp.BoundColumn = "CCode"
        lstExp.ListField = "Name"

        ' The same company query is run directly to get its row count into nbrcomp.
        UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResult((SQL), R, nbrcomp)
        If nbrcomp = 1 Then
            lstExp.GEnabled = False
        End If
        If Create Then
            lstExp.BoundText = GGlobal.UI.company.Code.Value
        Else
            ' When editing, the company shown is the one stored in the model; companys is empty if
            ' the model had no company criterion.
            lstExp.BoundText = companys.Value
        End If
        nbList = 0
        ' Example: 2 users, 1 shift and nothing else give nbList 3, so X gets rows 0 to 2. With no
        ' criteria the row upper bound is -1.
        nbList = CShort(Users.Count + shifts.Count + PVs.Count + CDs.Count + CCS.Count)
        X.Redim(0, nbList - 1, 0, 3)
        ' nbList is reset so LoadCriteria can use it as the next free row. Rows come out grouped
        ' in the order shift, user, cash desk model, cash desk, contract customer, and nbList ends
        ' at the row count that enables Delete.
        nbList = 0


        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCShift, shifts)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCUser, Users)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCCashDeskModel, PVs)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCCashDesk, CDs)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCContractCustomer, CCS)

        cmdDelete.Enabled = (nbList > 0)
        X.BindToGrid(List)
    End Sub
	
	Private Sub LoadGRPList()
        lstGrp.DatabaseName = GGlobal.UI.MDataBaseName
        lstGrp.Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
        lstGrp.Domain = CStr(EUIAccountDomain.EUIADTermPaymentGrpCriteria)
        ' "0" is the default grouping; Load replaces it with Report.CumulType when an existing
        ' model is opened.
        lstGrp.BoundText = CStr(0)
    End Sub

    Private Sub mskDateDeb_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateDeb.Change
        ' Each date edit re-checks the period so the report buttons follow its validity.
        UpdateContext()
    End Sub

    Private Sub mskDateEnd_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateEnd.Change
        UpdateContext()
    End Sub

    Private Sub cmdReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReport.Click
        'Transfert les valeurs dans la liste et les dates dans de-#-a
        'teste les criteres
        'Affichage des résultats
        DisplayReport(GReport.GDeclaration.EGraphicType.EGTNone)
    End Sub

    Private Sub InitList()
        Dim VI As C1.Win.C1TrueDBGrid.ValueItem

        ' Criterion codes are stored as strings of the enum value; the grid shows the translated
        ' text from message group EUIADReportCriteria.
        With List.Columns(CCRIT).ValueItems
            VI = New C1.Win.C1TrueDBGrid.ValueItem
            VI.Value = CStr(GReport.GDeclaration.Critere.ECTermCode)
            VI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GReport.GDeclaration.Critere.ECTermCode)
            .Values.Add(VI)
            VI = New C1.Win.C1TrueDBGrid.ValueItem
            VI.Value = CStr(GReport.GDeclaration.Critere.ECUserCode)
            VI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GReport.GDeclaration.Critere.ECUserCode)
            .Values.Add(VI)
            VI = New C1.Win.C1TrueDBGrid.ValueItem
            VI.Value = CStr(GReport.GDeclaration.Critere.ECCashDeskModel)
            VI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GReport.GDeclaration.Critere.ECCashDeskModel)
            .Values.Add(VI)
            VI = New C1.Win.C1TrueDBGrid.ValueItem
            VI.Value = CStr(GReport.GDeclaration.Critere.ECCashDeskCode)
            VI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GReport.GDeclaration.Critere.ECCashDeskCode)
            .Values.Add(VI)
            VI = New C1.Win.C1TrueDBGrid.ValueItem
            VI.Value = CStr(GReport.GDeclaration.Critere.ECContractCustomer)
            VI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GReport.GDeclaration.Critere.ECContractCustomer)
            .Values.Add(VI)
            .Translate = True
        End With

        'Gestion du deuxiéme Combo (égal/différent)
        With List.Columns(CEGAL).ValueItems
            ' The equality column stores "0" or "1" and shows the translated text from group
            ' EUIADEgalCriteria.
            VI = New C1.Win.C1TrueDBGrid.ValueItem
            VI.Value = CStr(0)
            VI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, 0)
            .Values.Add(VI)
            VI = New C1.Win.C1TrueDBGrid.ValueItem
            VI.Value = CStr(1)
            VI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, 1)
            .Values.Add(VI)
            .Translate = True
        End With
    End Sub

    Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
        Dim CDefault As GReport.GCriteria
        CDefault = New GReport.GCriteria

        ' A new criterion starts as contract customer, equal, with empty value and name. The
        ' dialog receives this object, and its fields are read back after OK.
        CDefault.Criteria.Value = CStr(GReport.GDeclaration.Critere.ECContractCustomer)
        CDefault.Egality.Value = True
        CDefault.Value.Value = String.Empty
        CDefault.Name.Value = String.Empty

        Dim f As frmCriteria
        f = New frmCriteria
        Me.InitFrmCriteriaForDate(CDefault, f)

        If f.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            nbList = nbList + 1
            ' The first row needs X to be redimensioned to one row. Later rows first commit any
            ' pending grid edit into X, then insert a row at the end. Example: with 3 rows, nbList
            ' becomes 4 and the row is inserted at index 3.
            If nbList <> 1 Then
                List.UpdateData()
                X.Insert(1, nbList - 1)
            Else
                X.Redim(0, nbList - 1, 0, 3)
            End If
            X.Value(nbList - 1, 0) = CLng(CDefault.Criteria.Value)
            ' The dialog's boolean equality is stored as EEgal or ENoEgal, the form FetchRowStyle
            ' compares against.
            X.Value(nbList - 1, 1) = CLng(IIf(CDefault.Egality.Value, GDeclaration.EEgalCriteria.EEgal, GDeclaration.EEgalCriteria.ENoEgal))
            X.Value(nbList - 1, 2) = CDefault.Value.Value
            X.Value(nbList - 1, 3) = CDefault.Name.Value
            ' Selects the new row, so Edit and Delete act on it.
            List.Bookmark = nbList - 1
            List.Refresh()
            cmdDelete.Enabled = True
            UpdateContext()
        End If
    End Sub

    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        ' Any error jumps to L0 and leaves silently, skipping UpdateContext.
        On Error GoTo L0

        Dim bm As Integer

        ' The selected row is read before the confirmation box, and that row is the one deleted.
        bm = List.Bookmark
        If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then
            nbList = nbList - 1
            If nbList <> 0 Then
                ' Pending grid edits are committed only when rows will remain after the delete.
                List.UpdateData()
            End If
            X.Delete(1, bm)
            If nbList > 0 Then
                ' Selection moves to the previous row; for example, deleting row 2 selects row 1,
                ' while deleting row 0 keeps row 0.
                If bm > 0 Then
                    List.Bookmark = CInt(bm - 1)
                Else
                    List.Bookmark = 0
                End If
            End If
            List.Refresh()
            If nbList = 0 Then
                cmdDelete.Enabled = False
            End If
        End If
        UpdateContext()
        Exit Sub
L0:
    End Sub
		
	''' <summary>
	''' Rebuilds every collection and text from X, so DisplayReport and SaveData work from the same
	''' filtered view. Each row is offered to all five FillColCrit calls, one per criterion kind,
	''' each with its own collection and text. The company comes from lstExp, and CheckColCrit is
	''' then run on each collection.
	''' </summary>
	Private Sub InitCollections()
        Dim i As Short
		
		companys = New GBasic.GBString
		shifts = New GReport.GCollectionGCriteria
		Users = New GReport.GCollectionGCriteria
		CDs = New GReport.GCollectionGCriteria
		PVs = New GReport.GCollectionGCriteria
        CCS = New GReport.GCollectionGCriteria

        SCompanys = String.Empty
        sShifts = String.Empty
        SPVs = String.Empty
        SCDs = String.Empty
        SCCS = String.Empty
		SUsers = String.Empty

		' Commits any cell still being edited into X before the rows are read.
		List.UpdateData()

        For i = 0 To nbList - 1
            ' Rows whose value is empty or "*" are skipped and never reach a collection.
            If Not (Trim(CStr(X.Value(i, CVALUE))) = String.Empty Or Trim(CStr(X.Value(i, CVALUE))) = "*") Then
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GReport.GDeclaration.Critere.ECTermCode, shifts, sShifts, False)
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GReport.GDeclaration.Critere.ECUserCode, Users, SUsers, False)
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GReport.GDeclaration.Critere.ECCashDeskModel, PVs, SPVs, False)
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GReport.GDeclaration.Critere.ECCashDeskCode, CDs, SCDs, False)
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GReport.GDeclaration.Critere.ECContractCustomer, CCS, SCCS, False)
            End If
        Next i

		SCompanys = lstExp.defText
		companys.Value = lstExp.BoundText
		GGlobal.CheckColCrit(shifts, sShifts)
		GGlobal.CheckColCrit(Users, SUsers)
		GGlobal.CheckColCrit(PVs, SPVs)
		GGlobal.CheckColCrit(CDs, SCDs)
        GGlobal.CheckColCrit(CCS, SCCS)
	End Sub
		
	''' <summary>
	''' Loads the company and then each criterion kind in turn, stopping at the first failure; kinds
	''' after a failure stay empty because LoadList has just recreated them. Only the first company
	''' criterion is used.
	''' </summary>
	Private Sub LoadReport()
        Dim Result As Boolean
        Dim SResult As New GReport.GCollectionGCriteria

		Result = True
		If Result Then
			Result = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCompany, SResult)
			If Result AndAlso SResult.Count <> 0 Then
				companys.Value = SResult.Item(1).Value.Value
			End If
		End If
		If Result Then
			Result = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCShift, shifts)
		End If
		If Result Then
			Result = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCashDeskModel, PVs)
		End If
		If Result Then
			Result = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCUser, Users)
		End If
		If Result Then
			Result = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCashDesk, CDs)
		End If
		If Result Then
			Result = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCContractCustomer, CCS)
        End If
    End Sub
	
	Private Sub CmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
		Dim F As frmNewModel
		
		F = New frmNewModel
		' A new model must first get its code and label from frmNewModel, and cancelling aborts
		' the save. An existing model is saved over itself with no dialog.
		If Create Then
			F.Report = Report
			F.RType = GDeclaration.EReportType.ERTTermPayment
			F.ShowDialog()
            If F.cal Then
                Exit Sub
            End If
        End If

        SaveData()
	End Sub
	
	Private Sub List_FetchRowStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles List.FetchRowStyle
        ' Guards the empty array, since the grid can still request a style with no rows.
        If X.NumberOfRows = 0 Then
            Exit Sub
        End If

        ' Equal criteria are drawn in blue, not-equal criteria in red.
        If X.Value(e.Row, CEGAL) = CLng(GDeclaration.EEgalCriteria.EEgal) Then
            e.CellStyle.ForeColor = Drawing.Color.Blue
        Else
            e.CellStyle.ForeColor = Drawing.Color.Red
        End If
    End Sub
	
	Private Sub List_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles List.DoubleClick
		' Editing needs a selected row, so double-clicks on an empty grid are ignored.
		If nbList > 0 Then cmdEdit_Click(Me, System.EventArgs.Empty)
		
	End Sub
	
    Private Sub cmdPeriod_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPeriod.Click
        Dim StartDate As GBasic.GBDate
        Dim EndDate As GBasic.GBDate
        StartDate = New GBasic.GBDate
        EndDate = New GBasic.GBDate
        Dim Cancel As GBasic.GBBoolean
        Cancel = New GBasic.GBBoolean

        UpgradeSupport.GUIGeskiGUIGlobal_definst.GUG.ShowPeriod(StartDate, EndDate, Cancel)
        ' Cancel is set by the period dialog, and the date fields change only when it was not
        ' cancelled.
        If Not Cancel.Value Then
            mskDateDeb.Text = StartDate.DateFormatString()
            mskDateEnd.Text = EndDate.DateFormatString()
        End If
    End Sub
	
    Private Sub LoadGcmbCalendar()
        Dim SQL As String

        ' Lists only calendars of the current company with the term-payment type. The bound code
        ' is trimmed, and the shown label is the code followed by the label.
        SQL = "SELECT ltrim(rtrim(Code)) AS SCode, Code + ' ' + Label AS SLabel"
        SQL = SQL & " FROM Calendar"
        SQL = SQL & " WHERE CompanyCode" & GGlobal.UI.company.Code.VBtoSQLEgal()
        SQL = SQL & " AND Type=" & CStr(GUI.ECalendarType.ETermPayment)
        GcmbCalendar.DSN = UpgradeSupport.GDataGDGlobal_definst.GD.DSN
        GcmbCalendar.SQL = SQL
        GcmbCalendar.BoundColumn = "SCode"
        GcmbCalendar.ListField = "SLabel"
    End Sub

    Private Sub GcmbCalendar_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GcmbCalendar.Change
        UpdateContext()
    End Sub

    ''' <summary>
    ''' A selected calendar replaces the manual dates, so those fields and the period button are
    ''' disabled. Without a calendar, group detail is forced on and locked. Checking it raises
    ''' chkDetailGroup_CheckStateChanged, which calls back here; on that pass the box is already
    ''' checked, so nothing fires again.
    ''' </summary>
    Private Sub UpdateContext()
        If Not frmLoaded Then
            Exit Sub
        End If

        mskDateDeb.GEnabled = (GcmbCalendar.BoundText = String.Empty)
        mskDateEnd.GEnabled = (GcmbCalendar.BoundText = String.Empty)
        cmdPeriod.Enabled = (GcmbCalendar.BoundText = String.Empty)
        chkDetailGroup.Enabled = (GcmbCalendar.BoundText <> String.Empty)
        If GcmbCalendar.BoundText = String.Empty Then
            chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked
        End If
        ' The group list is white when enabled and the system control colour when disabled.
        lstGrp.BackColor = System.Drawing.ColorTranslator.FromOle(IIf(lstGrp.Enabled, System.Drawing.ColorTranslator.ToOle(Color.White), System.Drawing.ColorTranslator.ToOle(SystemColors.Control)))

        ' Report and graphic buttons are enabled only while IsPeriodFieldValid accepts both date
        ' texts.
        cmdReport.Enabled = UpgradeSupport.GUIGUIGlobal_definst.GU.IsPeriodFieldValid(mskDateDeb.Text, mskDateEnd.Text, lblDeb, lblEnd)
        cmdGraphic.Enabled = cmdReport.Enabled
        cmdEdit.Enabled = nbList > 0
    End Sub
		
	Private Sub chkDetailGroup_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkDetailGroup.CheckStateChanged
		If Not frmLoaded Then
			Exit Sub
		End If
		
		' The group list and detail box follow the group-detail check, and unchecking it also
		' clears detail.
		lstGrp.GEnabled = (chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked)
		chkDetail.Enabled = (chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked)
		
		If chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Unchecked Then
			chkDetail.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		UpdateContext()
	End Sub
	
    ''' <summary>
    ''' Checks the dates and stretches the end date to the end of its day. It then rebuilds the
    ''' collections, runs Make with the grouping, detail and calendar choices, and fills the header.
    ''' Finally it opens the report in a window with the chosen graphic type; EGTNone gives the
    ''' plain table.
    ''' </summary>
    Private Sub DisplayReport(ByRef GType As GReport.GDeclaration.EGraphicType)
        Dim Result As Boolean
        Dim R As GReport.GReportTermPayment
        Dim ListGrp As GReport.GDeclaration.EListPayGrpCriteria
        Dim GD1 As New GBasic.GBDate
        Dim GD2 As New GBasic.GBDate
        Dim detail As Boolean
        Dim GStitle As New GBasic.GBString
        Dim detailgroup As Boolean
        Dim CalendarCode As GBasic.GBString = Nothing

        R = New GReport.GReportTermPayment

        Me.Refresh()

        List.UpdateData()

        GD1.Value = CDate(mskDateDeb.Text)
        GD2.Value = CDate(mskDateEnd.Text)
        ' se1 is shown if the start date is before the configured StartDate or the end date is
        ' after the configured EndDate. Example: a configured start of 1 January and an entered
        ' start in December fails here.
        If DateDiff(DateInterval.Second, GD1.Value, UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.StartDate.Value) > 0 Or DateDiff(DateInterval.Second, GD2.Value, UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.EndDate.Value) < 0 Then
            GUI.GErrorMessage.DisplaySingleMessage(se1)
            Exit Sub
        ElseIf DateDiff(DateInterval.Second, GD2.Value, GD1.Value) > 0 Then
            GUI.GErrorMessage.DisplaySingleMessage(se2)
            Exit Sub
        End If

        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor

        ' Makes the end date inclusive. Example: 31/03 00:00:00 becomes 01/04 00:00:00, then 31/03
        ' 23:59:59.
        GD2.Value = DateAdd(DateInterval.Day, 1, GD2.Value)
        GD2.Value = DateAdd(DateInterval.Second, -1, GD2.Value)

        InitCollections()

        ListGrp = lstGrp.BoundText
        detailgroup = (chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked)
        detail = chkDetail.CheckState = System.Windows.Forms.CheckState.Checked


        ' CalendarCode stays Nothing when no calendar is selected, and Nothing is what Make and
        ' Header receive then.
        If GcmbCalendar.BoundText <> String.Empty Then
            CalendarCode = New GBasic.GBString
            CalendarCode.Value = GcmbCalendar.BoundText
        End If
        Result = R.Make(companys, CCS, shifts, Users, PVs, CDs, GD1, GD2, CalendarCode, ListGrp, detail, detailgroup, GGlobal.mdiMainForm.MyStatusBar)

        If Result Then
            ' The header shows the end date as typed, not the 23:59:59 value used to fetch data.
            GD2.Value = CDate(mskDateEnd.Text)
            R.Header(GGlobal.UI.company, SCompanys, shifts, Users, PVs, CDs, CCS, GD1, GD2, CalendarCode)

            ' A custom title is used only when the model has a label and ReportNameFromModel is
            ' on; otherwise GStitle stays empty.
            If Report.Label.Value <> String.Empty And GGlobal.UI.ReportNameFromModel = True Then
                GStitle.Value = CStr(Report.Label.Value) & " " & "(" & Report.Code.Value & ")"
            End If

            R.Edit(GUI.GReportViewer.DestinationEnum.EWindow, ListGrp, detail, detailgroup, GStitle, CalendarCode, GType)
            ' The period just used becomes the default start and end dates for the next form
            ' opened.
            GGlobal.UI.StartDate.Value = GD1.Value
            GGlobal.UI.EndDate.Value = GD2.Value
        End If

        ' The status bar is reset to ready whether or not Make succeeded.
        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)

        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default

        If Not Result Then
            GUI.GErrorMessage.Display(UpgradeSupport.GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)
            Exit Sub
        End If
    End Sub
		
	''' <summary>
	''' Everything is written inside one transaction. An existing model first loses all its
	''' criteria, then its options are written and the model is added or updated. The company and
	''' each criterion kind are then linked in order. The first failure skips all later writes, and
	''' the final Result is handed to EndTransaction.
	''' </summary>
	Private Sub SaveData()
		Dim Result As Boolean
		Dim i As Short
		Dim C As GReport.GCriteria
		
		Result = True
		GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor
		InitCollections()
		GGlobal.MDB.BeginTransaction()
		If Not Create Then
			Result = Report.DeleteAllCriteria(False)
		End If
		If Result Then
			Report.CumulType = CShort(lstGrp.BoundText)
			Report.detail.Value = (chkDetail.CheckState = System.Windows.Forms.CheckState.Checked)
			Report.Check.Value = (chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked)
            Report.CalendarCode.Value = GcmbCalendar.BoundText
			
			If Create Then
				Result = Report.AddNew(False)
			Else
				Result = Report.Update(False)
			End If
			
			If Result Then
				' A company criterion is written only when a company is selected.
				If companys.Value <> String.Empty Then
					C = New GReport.GCriteria
					
					C.Egality.Value = True
					C.Value.Value = companys.Value
					
					Result = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCompany, C, GDeclaration.ECriteriaType.ECTGeneral, False)
				End If
			End If
			If Result AndAlso Not shifts Is Nothing Then
				For i = 1 To shifts.Count
					Result = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCShift, shifts.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
					If Not Result Then
						Exit For
					End If
				Next i
			End If
			If Result AndAlso Not PVs Is Nothing Then
				For i = 1 To PVs.Count
					Result = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCashDeskModel, PVs.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
					If Not Result Then
						Exit For
					End If
				Next i
			End If
			If Result AndAlso Not Users Is Nothing Then
				For i = 1 To Users.Count
					Result = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCUser, Users.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
					If Not Result Then
						Exit For
					End If
				Next i
			End If
			If Result AndAlso Not CDs Is Nothing Then
				For i = 1 To CDs.Count
					Result = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCashDesk, CDs.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
					If Not Result Then
						Exit For
					End If
				Next i
			End If
			If Result AndAlso Not CCS Is Nothing Then
				For i = 1 To CCS.Count
					Result = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCContractCustomer, CCS.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
					If Not Result Then
						Exit For
					End If
				Next i
			End If
		End If
		GGlobal.MDB.EndTransaction(Result)
		
		If Not Result Then
			GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default
			GUI.GErrorMessage.Display(UpgradeSupport.GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)
			Exit Sub
		End If
		
		' Create is cleared once the model is saved, so the next save takes the Update path.
		Create = False
        ' Default dates are updated only when both fields parse; unlike DisplayReport, the end
        ' date is not stretched to the end of its day.
        If IsDate(mskDateDeb.Text) And IsDate(mskDateEnd.Text) Then
            GGlobal.UI.StartDate.Value = CDate(mskDateDeb.Text)
            GGlobal.UI.EndDate.Value = CDate(mskDateEnd.Text)
        End If
		
		' The title is rebuilt from the base caption, so repeated saves do not append the code
		' twice.
		Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADtermPayment, ELabel.ETitle)
		Me.Text = Me.Text & " - " & Report.Code.Value
		GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	
    ''' <summary>
    ''' Copies the selected row into a criterion object, lets frmCriteria edit it, and writes it
    ''' back. C.Label.Value is used as the confirmation flag after the dialog; the dialog result
    ''' itself is not checked.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click
        Dim r As Short
        Dim C As GReport.GCriteria

        r = CShort(List.Bookmark)
        C = New GReport.GCriteria
        C.Criteria.Value = X.Value(r, CCRIT)
        C.Value.Value = X.Value(r, CVALUE)
        C.Egality.Value = X.Value(r, CEGAL) = CLng(GDeclaration.EEgalCriteria.EEgal)
        C.Name.Value = X.Value(r, CNAME)

        Dim f As frmCriteria
        f = New frmCriteria

        Me.InitFrmCriteriaForDate(C, f)
        f.ShowDialog()
        If C.Label.Value Then
            X.Value(r, CCRIT) = CLng(C.Criteria.Value)
            X.Value(r, CEGAL) = CLng(IIf(C.Egality.Value, GDeclaration.EEgalCriteria.EEgal, GDeclaration.EEgalCriteria.ENoEgal))
            X.Value(r, CVALUE) = C.Value.Value
            X.Value(r, CNAME) = C.Name.Value
            List.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' The limits fall back to the shared UI dates when a field does not parse. The end limit is
    ''' the last second of its day, for example 31/03 23:59:59. Column 0's value items are passed so
    ''' the dialog offers the same criterion kinds as the grid.
    ''' </summary>
    Private Sub InitFrmCriteriaForDate(ByVal criteria As GReport.GCriteria, ByRef frmCriteria As frmCriteria)
        Dim dateLimit1 As GBasic.GBDate
        Dim dateLimit2 As GBasic.GBDate
        dateLimit1 = New GBasic.GBDate(CDate(IIf(IsDate(mskDateDeb.Text), mskDateDeb.Text, GGlobal.UI.StartDate.Value)).Date)
        dateLimit2 = New GBasic.GBDate(CDate(IIf(IsDate(mskDateEnd.Text), mskDateEnd.Text, GGlobal.UI.EndDate.Value)).Date.AddDays(1).AddSeconds(-1))
        frmCriteria.Init(criteria, List.Columns(0).ValueItems, dateLimit1, dateLimit2)
    End Sub
End Class
