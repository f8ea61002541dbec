' Holds one free book report definition: a grid of criteria rows, a date period or a financial
' calendar, three grouping choices and two detail check boxes. From these it either runs the
' report (as a table or a graphic) or saves them as a report model. On load, a saved model is read
' into per-kind criteria collections, which LoadList then copies into the row store X that is
' bound to the grid. All add, edit and delete actions work on X. Before running or saving,
' InitCollections rebuilds every collection from X, so the grid is the single source for both
' DisplayReport and SaveData. UpdateContext does nothing until frmLoaded is set at the end of
' Load, and after that it re-derives which controls are enabled after each relevant change.
Imports GBasic, GData, GUI, GUIGeski, GReport, GAccount, GUIAccount

Friend Class mdiFreeBook
    Inherits GGlobal.AbstractMDIForm
    Public TLabel As New GBasic.GBString
    ''' <summary>
    ''' Model being edited. FindReport fills it in Load when Create is false, LoadReport reads its
    ''' criteria, SaveData writes it back, and both save dialogs receive it.
    ''' </summary>
    Private Report As New GUIReport

    ''' <summary>
    ''' Key under which this form is stored in the main form's MDIs collection. It is set once in
    ''' Form_Initialize_Renamed and used again in Closed to remove the entry.
    ''' </summary>
    Private MDIKey As String

	''' <summary>
	''' Criteria rows shown in List: row index 0 to nbList - 1, column index one of the four
	''' constants below. cmdNew, cmdEdit and cmdDelete change it, and InitCollections reads it back.
	''' </summary>
	Private X As New GUI.GXArray
	''' <summary>
	''' Column indexes for X and List. Redim always spans CCRIT to CNAME, and cmdEdit uses the
	''' literals 0 to 3 for the same columns, so renumbering these means changing both.
	''' </summary>
	Const CCRIT As Short = 0
	Const CEGAL As Short = 1
	Const CVALUE As Short = 2
	Const CNAME As Short = 3
	''' <summary>
	''' Number of rows in X. cmdNew uses the count after its increment to choose Redim (first row)
	''' or Insert (later rows). UpdateContext and List_DoubleClick enable editing only when it is
	''' above zero.
	''' </summary>
	Private nbList As Short

	Private SLoad As String
	Private SHalfLoad As String

	''' <summary>
	''' Row count returned by the company query in LoadList. A value of 1 disables the company list.
	''' </summary>
	Private nbrcomp As Short
    Private nbrUser As Short
	Private nbrPV As Short
    Private nbrCD As Short

	''' <summary>
	''' Error texts from LoadMessage (E1 and E2). DisplayReport shows se1 when the period falls
	''' outside the configured start and end dates, and se2 when the end comes before the start.
	''' </summary>
	Private se1 As String
	Private se2 As String

	''' <summary>
	''' Selected company code. LoadReport takes it from the model, InitCollections takes it from
	''' lstExp, and SaveData stores it as an ERCCompany criterion only when it is not empty.
	''' </summary>
	Private companys As GBasic.GBString

	'Tableaux des critères par colonnes
    Private Stats As GReport.GCollectionGCriteria
    Private shifts As GReport.GCollectionGCriteria
    Private Users As GReport.GCollectionGCriteria
    Private CDs As GReport.GCollectionGCriteria
    Private PVs As GReport.GCollectionGCriteria
    Private PGs As GReport.GCollectionGCriteria
    Private Tickets As GReport.GCollectionGCriteria
    Private ProductTypes As GReport.GCollectionGCriteria
    Private CustomerTypes As GReport.GCollectionGCriteria
    Private Units As GReport.GCollectionGCriteria
    Private Validities As GReport.GCollectionGCriteria
    Private Types As GReport.GCollectionGCriteria
    Private Accs As GReport.GCollectionGCriteria
    Private Frees As GReport.GCollectionGCriteria
    Private Info1s As GReport.GCollectionGCriteria
    Private Info2s As GReport.GCollectionGCriteria

    ''' <summary>
    ''' Text companions of the criteria collections, each cleared and then filled through
    ''' FillColCrit and CheckColCrit in InitCollections. Of these, only SCompanys is passed further,
    ''' to ReportFreeBook.Header.
    ''' </summary>
    Private SCompanys As String
    Private SPriceGroup As String
    Private SStats As String
    Private sShifts As String
    Private SUsers As String
    Private SPVs As String
    Private SPGs As String
    Private SCDs As String
    Private STickets As String
    Private SProductTypes As String
    Private SCustomerTypes As String
    Private SUnits As String
    Private SValidities As String
    Private SAccs As String
    Private STypes As String
    Private SFrees As String
    Private SInfo1s As String
    Private SInfo2s As String

    ''' <summary>
    ''' False while Load fills the controls, so change events raised during filling leave enabling
    ''' alone. Load sets it to True just before its single UpdateContext call.
    ''' </summary>
    Private frmLoaded As Boolean


    ''' <summary>
    ''' Makes the main form the MDI parent and shows it, then registers this child under a fresh key
    ''' through Form_Initialize_Renamed.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()

        MdiParent = GGlobal.mdiMainForm
        GGlobal.mdiMainForm.Show()

        Form_Initialize_Renamed()
    End Sub


	''' <summary>
	''' These are message numbers within message group EUIADFreeBook. The values 8 and 9 are not used.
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
		ETab1 = 10
		ETab2 = 11
		EcmdReport = 12
		EFraDates = 13
		EDateDeb = 14
		EDateFin = 15
		''' <summary>
		''' E1 and E2 are the period error texts kept in se1 and se2.
		''' </summary>
		E1 = 16
		E2 = 17
		EcmdSave = 18
		EchkDetail = 19

		ElblCalendar = 20
		EchkDetailGroup = 21
		EcmdGraphic = 22

		EcmdSaveTo = 23
	End Enum

	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		' Closing raises Closed, which releases the list connections and removes this form from
		' MDIs.
		Me.Close()
	End Sub

    ''' <summary>
    ''' Opens the graphic type chooser modally, then passes the chosen type to DisplayReport.
    ''' EGTNone leaves the form as it is; cmdReport passes EGTNone itself to get a plain table.
    ''' </summary>
    Private Sub cmdGraphic_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGraphic.Click
        Dim frmGraph As New frmGraphic
        ' The wait cursor is set on this form for the whole dialog and report run, while
        ' DisplayReport sets the main form's cursor on its own.
        Cursor = Cursors.WaitCursor
        frmGraph.ShowDialog()

        Dim GType As GReport.GDeclaration.EGraphicType = frmGraph.GType
        Select Case GType
            Case GReport.GDeclaration.EGraphicType.EGTNone
            Case Else
                DisplayReport(GType)
        End Select

        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Prepares a blank criterion (ERCFree, equal, empty value and name) and edits it in
    ''' frmCriteria. Only an OK result appends it to X as the last row.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
        Dim Criteria As New GReport.GCriteria

        Criteria.Criteria.Value = GReport.GDeclaration.EReportCriteria.ERCFree
        Criteria.Egality.Value = True
        Criteria.Value.Value = String.Empty
        Criteria.Name.Value = String.Empty

        Dim CriteriaForm As New frmCriteria

        InitFrmCriteriaForDate(Criteria, CriteriaForm)

        If CriteriaForm.ShowDialog = Windows.Forms.DialogResult.OK Then
            nbList = nbList + 1

            ' The first row needs Redim to give X its four columns; later rows are inserted at the
            ' new last index. UpdateData commits any pending cell edit in List before X changes
            ' shape.
            If nbList <> 1 Then
                List.UpdateData()
                X.Insert(1, nbList - 1)
            Else
                X.Redim(0, nbList - 1, CCRIT, CNAME)
            End If

            X.Value(nbList - 1, CCRIT) = CLng(Criteria.Criteria.Value)
            ' The Boolean egality is stored as EEgal or ENoEgal. cmdEdit reads a stored 0 back as
            ' equal, and List_FetchRowStyle colours rows by that same 0 test.
            X.Value(nbList - 1, CEGAL) = CLng(IIf(Criteria.Egality.Value, GReport.GDeclaration.EEgalCriteria.EEgal, GReport.GDeclaration.EEgalCriteria.ENoEgal))
            X.Value(nbList - 1, CVALUE) = Criteria.Value.Value
            X.Value(nbList - 1, CNAME) = Criteria.Name.Value
            ' Moves the grid cursor to the new last row. For example, with 3 rows after the
            ' increment, the bookmark becomes 2.
            List.Bookmark = nbList - 1
            List.Refresh()

            cmdDelete.Enabled = True

            UpdateContext()
        End If
    End Sub

    ''' <summary>
    ''' Removes the row under the grid bookmark after confirmation. Any runtime error jumps to L0
    ''' and ends the handler with nothing further done, UpdateContext included.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        On Error GoTo L0
        Dim bo As Short

        bo = List.Bookmark

        If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then

            nbList = nbList - 1
            ' Pending edits are committed only while rows remain after the delete.
            If nbList <> 0 Then
                List.UpdateData()
            End If
            X.Delete(1, bo)

            ' The cursor moves to the row before the deleted one, or stays at row 0. For example,
            ' deleting row 2 of 3 leaves 2 rows with the bookmark at 1, and deleting row 0 keeps
            ' the bookmark at 0.
            If (nbList > 0) Then
                If bo > 0 Then
                    List.Bookmark = bo - 1
                Else
                    List.Bookmark = 0
                End If
            End If
            List.Refresh()
            ' Deleting the last row disables the delete button; cmdNew enables it again.
            If nbList = 0 Then
                cmdDelete.Enabled = False
            End If
        End If
        UpdateContext()
L0:
    End Sub

    ''' <summary>
    ''' A new model first goes through frmNewModel to get its code and label. If that dialog sets
    ''' cal, nothing is saved. An existing model is saved at once under its current code.
    ''' </summary>
    Private Sub CmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSave.Click

        Dim Frm As New GUIAccount.frmNewModel
        If Create Then
            Frm.Report = Report
            Frm.RType = GReport.GDeclaration.EReportType.ERTFreeBook
            Frm.ShowDialog()
            If Frm.cal Then
			Exit Sub
            End If
        End If
        SaveData()
    End Sub

    ''' <summary>
    ''' Always opens frmNewModel with the current code and label prefilled. Unless cal is set, the
    ''' dialog's Create value decides whether SaveData adds a model or updates one.
    ''' </summary>
    Private Sub CmdSaveTo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSaveTo.Click
        Dim frmSave As New GUIAccount.frmNewModel
        frmSave.Report = Report
        frmSave.RType = GReport.GDeclaration.EReportType.ERTFreeBook
        frmSave.RDefaultCode = RCode.Value
        frmSave.RDefaultLabel = RLabel.Value
        frmSave.ShowDialog()
        If Not frmSave.cal Then
            Me.Create = frmSave.Create
            SaveData()
        End If
    End Sub

    Private Sub mdiFreeBook_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        ' Each activation puts the focus on the start date, then hands the report and graphic
        ' button clicks to HandleShowReport.
        mskDateDeb.Focus()
        HandleShowReport(AddressOf cmdReport.PerformClick, AddressOf cmdGraphic.PerformClick)
    End Sub

    ''' <summary>
    ''' Uses the main form's counter as this form's key, then advances the counter so the next form
    ''' gets another key. For example, a counter of 7 gives Str " 7", which Trim turns into "7", and
    ''' the next form gets "8".
    ''' </summary>
    Private Sub Form_Initialize_Renamed()
        MDIKey = Trim(Str(GGlobal.mdiMainForm.MDIKey))
        GGlobal.mdiMainForm.MDIs.Add(Me, MDIKey)
        GGlobal.mdiMainForm.MDIKey = GGlobal.mdiMainForm.MDIKey + 1
    End Sub

    ''' <summary>
    ''' The order matters here. The calendar combo, captions, group lists and grid value items are
    ''' set up before a saved model's values are bound to them. LoadList runs after FindReport
    ''' because LoadReport reads Report.
    ''' </summary>
    Private Sub mdiFreeBook_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        frmLoaded = False

        GGlobal.mdiMainForm.Cursor = Cursors.WaitCursor
        GGlobal.mdiMainForm.CenterMDI(Me)

        ' The period defaults to the one last stored in UI.StartDate and UI.EndDate, which
        ' DisplayReport and SaveData update.
        mskDateDeb.Text = UI.StartDate.DateFormatString
        mskDateEnd.Text = UI.EndDate.DateFormatString

        LoadGcmbCalendar()
        LoadMessage()
        LoadGRPList()
        InitList()

        ' When editing an existing model, FindReport loads it by company, type and RCode. Its
        ' calendar, check boxes and three grouping values then override the defaults set above.
        If Not Create Then
            'Load Report
            MGUIAccount.FindReport(UI.company.Code, GReport.GDeclaration.EReportType.ERTFreeBook, RCode, Report)
            GcmbCalendar.BoundText = Report.CalendarCode.Value
            chkDetailGroup.CheckState = IIf(Report.Check.Value, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
            chkDetail.CheckState = IIf(Report.detail.Value, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
            lstGrp1.BoundText = Report.CumulType
            lstGrp2.BoundText = Report.CumulType2
            lstGrp3.BoundText = Report.CumulType3


            Text = Text & " - " & Report.Code.Value
        Else
            ' New models start with detail checked. The calendar stays empty, so UpdateContext
            ' leaves the period masks enabled.
            chkDetail.CheckState = System.Windows.Forms.CheckState.Checked
        End If

        LoadList()

        ' UpdateContext runs only once this is set, so the enabling reflects the fully loaded
        ' values.
        frmLoaded = True

        UpdateContext()

        GGlobal.mdiMainForm.Cursor = Cursors.Default
    End Sub

    Private Sub mdiFreeBook_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed

        ' Resume Next lets every GConnectClose run even if one fails. Error trapping is turned off
        ' again before the form is removed from MDIs.
        On Error Resume Next

        Me.lstGrp1.GConnectClose()
        Me.lstGrp2.GConnectClose()
        Me.lstGrp3.GConnectClose()
        Me.GcmbCalendar.GConnectClose()

        On Error GoTo 0

        GGlobal.mdiMainForm.MDIs.Remove(MDIKey)
    End Sub

    ''' <summary>
    ''' Every caption comes from message group EUIADFreeBook by ELabel number, except cmdEdit, which
    ''' uses a global message. Column CEGAL gets no caption here.
    ''' </summary>
    Private Sub LoadMessage()

        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADFreeBook, ELabel.ETitle)
	Me.cmdClose.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADFreeBook, ELabel.ELClose)
	Me.lblexp.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADFreeBook, ELabel.Elblexp)

        Me.SSTab1.TabPages.Item(0).Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADFreeBook, ELabel.ETab1)
	Me.SSTab1.TabPages.Item(1).Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADFreeBook, ELabel.ETab2)
	Me.cmdReport.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADFreeBook, ELabel.EcmdReport)
	Me.cmdGraphic.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADFreeBook, ELabel.EcmdGraphic)
	Me.CmdSave.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADFreeBook, ELabel.EcmdSave)

        Me.fraDate.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADFreeBook, ELabel.EFraDates)
	Me.lblDeb.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADFreeBook, ELabel.EDateDeb)
        Me.lblEnd.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADFreeBook, ELabel.EDateFin)
        ' These texts are not shown here; DisplayReport uses them as error messages.
        se1 = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADFreeBook, ELabel.E1)
        se2 = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADFreeBook, ELabel.E2)

        List.Columns(CCRIT).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADFreeBook, ELabel.EColCrit)
        List.Columns(CVALUE).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADFreeBook, ELabel.EColvalue)
        List.Columns(CNAME).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADFreeBook, ELabel.EColName)
        Me.chkDetail.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADFreeBook, ELabel.EchkDetail)
        Me.cmdNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADFreeBook, ELabel.EcmdNew)
        Me.cmdDelete.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADFreeBook, ELabel.EcmdSup)

        Me.lblCalendar.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADFreeBook, ELabel.ElblCalendar)
        Me.chkDetailGroup.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADFreeBook, ELabel.EchkDetailGroup)

        Me.CmdSaveTo.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADFreeBook, ELabel.EcmdSaveTo)
        Me.cmdEdit.Text = UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EEdit)

	End Sub

    ''' <summary>
    ''' Resets the company value and every criteria collection, then fills them from the model when
    ''' editing. After that it sets up the company list and copies each criteria kind into X.
    ''' </summary>
    Private Sub LoadList()

        Dim Rs As GBasic.GMDBResultSet = Nothing
        Dim SQL As String

        companys = New GBasic.GBString
        companys.Value = String.Empty

        PGs = New GReport.GCollectionGCriteria
        Stats = New GReport.GCollectionGCriteria
        shifts = New GReport.GCollectionGCriteria
        Users = New GReport.GCollectionGCriteria
        CDs = New GReport.GCollectionGCriteria
        PVs = New GReport.GCollectionGCriteria
        Tickets = New GReport.GCollectionGCriteria
        ProductTypes = New GReport.GCollectionGCriteria
        CustomerTypes = New GReport.GCollectionGCriteria
        Units = New GReport.GCollectionGCriteria
        Validities = New GReport.GCollectionGCriteria
        Accs = New GReport.GCollectionGCriteria
        Types = New GReport.GCollectionGCriteria
        Frees = New GReport.GCollectionGCriteria
        Info1s = New GReport.GCollectionGCriteria
        Info2s = New GReport.GCollectionGCriteria

        'Chargement de la liste (critères)
        If Not Create Then
            LoadReport()
        End If

        ' CCode is the trimmed code used as lstExp's bound value, and Name is the displayed text.
        SQL = " SELECT LTRIM(rtrim(Code)) AS CCode,Name"
        SQL = SQL & " FROM Company "
        SQL = SQL & " ORDER BY Code,Name"

        lstExp.DSN = UpgradeSupport.GDataGDGlobal_definst.GD.DSN
        lstExp.SQL = SQL
        lstExp.BoundColumn = "CCode"
        lstExp.ListField = "Name"
	' The query runs only to count companies. With exactly one company, the list is disabled so
	' the bound company cannot change.
	UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResult(SQL, Rs, nbrcomp)

        If nbrcomp = 1 Then
            lstExp.GEnabled = False
        End If

        ' A new model takes the current company. A saved model takes the company stored with it,
        ' which stays empty when LoadReport found none.
        If Create Then
            lstExp.BoundText = UI.company.Code.Value
        Else
            lstExp.BoundText = companys.Value
        End If

        nbList = 0

        ' X is sized to the total of all kinds, with the company counted apart. For example, 2
        ' shifts and 1 user give 3 rows, indexes 0 to 2. With no criteria, the upper bound is -1.
        nbList = Stats.Count + shifts.Count + Users.Count + PVs.Count + CDs.Count + Tickets.Count + Units.Count + ProductTypes.Count + CustomerTypes.Count + Validities.Count + Accs.Count + Types.Count + Frees.Count + PGs.Count + Info1s.Count + Info2s.Count

        X.Redim(0, nbList - 1, CCRIT, CNAME)

        nbList = 0
        ' nbList is reset before these calls. The call order sets the row order in the grid:
        ' shifts first, the Info2 criteria last.
        GGlobal.LoadCriteria(X, nbList, GReport.GDeclaration.EReportCriteria.ERCShift, shifts)
        GGlobal.LoadCriteria(X, nbList, GReport.GDeclaration.EReportCriteria.ERCUser, Users)
        GGlobal.LoadCriteria(X, nbList, GReport.GDeclaration.EReportCriteria.ERCCashDeskModel, PVs)
        GGlobal.LoadCriteria(X, nbList, GReport.GDeclaration.EReportCriteria.ERCCashDesk, CDs)
        GGlobal.LoadCriteria(X, nbList, GReport.GDeclaration.EReportCriteria.ERCTicket, Tickets)
        GGlobal.LoadCriteria(X, nbList, GReport.GDeclaration.EReportCriteria.ERCProductType, ProductTypes)
        GGlobal.LoadCriteria(X, nbList, GReport.GDeclaration.EReportCriteria.ERCCustomerType, CustomerTypes)
        GGlobal.LoadCriteria(X, nbList, GReport.GDeclaration.EReportCriteria.ERCUnit, Units)
        GGlobal.LoadCriteria(X, nbList, GReport.GDeclaration.EReportCriteria.ERCValidity, Validities)
        GGlobal.LoadCriteria(X, nbList, GReport.GDeclaration.EReportCriteria.ERCGRPTicketAcc, Accs)
        GGlobal.LoadCriteria(X, nbList, GReport.GDeclaration.EReportCriteria.ERCGRPTicketType, Types)
        GGlobal.LoadCriteria(X, nbList, GReport.GDeclaration.EReportCriteria.ERCPriceGroup, PGs)
        GGlobal.LoadCriteria(X, nbList, GReport.GDeclaration.EReportCriteria.ERCStatGroup, Stats)
        GGlobal.LoadCriteria(X, nbList, GReport.GDeclaration.EReportCriteria.ERCFree, Frees)
        GGlobal.LoadCriteria(X, nbList, GReport.GDeclaration.EReportCriteria.ERCFreeInfo1, Info1s)
        GGlobal.LoadCriteria(X, nbList, GReport.GDeclaration.EReportCriteria.ERCFreeInfo2, Info2s)

        ' The count left in nbList after the copies decides whether deletion is possible.
        cmdDelete.Enabled = nbList > 0
        X.BindToGrid(List)

    End Sub

    ''' <summary>
    ''' Reads each kind of criterion from Report into its collection, in a chain. The first
    ''' LoadCriteria that returns False stops every later read, so those collections stay as
    ''' LoadList created them.
    ''' </summary>
    Private Sub LoadReport()

        Dim bo As Boolean

	Dim lCriterias As New GReport.GCollectionGCriteria

        bo = True

        If bo Then
            bo = Report.LoadCriteria(GReport.GDeclaration.EReportCriteria.ERCCompany, lCriterias)

            ' Collections are indexed from 1, as SaveData's loops also show. Only the first
            ' company criterion is kept.
            If bo AndAlso lCriterias.Count <> 0 Then
                companys.Value = lCriterias.Item(1).Value.Value
            End If
        End If

        If bo Then
            bo = Report.LoadCriteria(GReport.GDeclaration.EReportCriteria.ERCShift, shifts)
        End If

        If bo Then
            bo = Report.LoadCriteria(GReport.GDeclaration.EReportCriteria.ERCCashDeskModel, PVs)
        End If

        If bo Then
            bo = Report.LoadCriteria(GReport.GDeclaration.EReportCriteria.ERCUser, Users)
        End If

        If bo Then
            bo = Report.LoadCriteria(GReport.GDeclaration.EReportCriteria.ERCStatGroup, Stats)
        End If

        If bo Then
            bo = Report.LoadCriteria(GReport.GDeclaration.EReportCriteria.ERCCashDesk, CDs)
        End If

        If bo Then
            bo = Report.LoadCriteria(GReport.GDeclaration.EReportCriteria.ERCTicket, Tickets)
        End If

        If bo Then
            bo = Report.LoadCriteria(GReport.GDeclaration.EReportCriteria.ERCProductType, ProductTypes)
        End If

        If bo Then
            bo = Report.LoadCriteria(GReport.GDeclaration.EReportCriteria.ERCCustomerType, CustomerTypes)
        End If

        If bo Then
            bo = Report.LoadCriteria(GReport.GDeclaration.EReportCriteria.ERCUnit, Units)
        End If

        If bo Then
            bo = Report.LoadCriteria(GReport.GDeclaration.EReportCriteria.ERCValidity, Validities)
        End If

        If bo Then
            bo = Report.LoadCriteria(GReport.GDeclaration.EReportCriteria.ERCGRPTicketAcc, Accs)
        End If

        If bo Then
            bo = Report.LoadCriteria(GReport.GDeclaration.EReportCriteria.ERCGRPTicketType, Types)
        End If

        If bo Then
            bo = Report.LoadCriteria(GReport.GDeclaration.EReportCriteria.ERCFree, Frees)
        End If

        If bo Then
            bo = Report.LoadCriteria(GReport.GDeclaration.EReportCriteria.ERCPriceGroup, PGs)
        End If

        If bo Then bo = Report.LoadCriteria(GReport.GDeclaration.EReportCriteria.ERCFreeInfo1, Info1s)
        If bo Then bo = Report.LoadCriteria(GReport.GDeclaration.EReportCriteria.ERCFreeInfo2, Info2s)

    End Sub

    ''' <summary>
    ''' All three grouping lists draw from the same domain, EUIADSaleBookGrpCriteria, and start at
    ''' ESBGNone. Load replaces these with CumulType, CumulType2 and CumulType3 when editing a
    ''' model.
    ''' </summary>
    Private Sub LoadGRPList()

	lstGrp1.DatabaseName = UI.MDataBaseName
        lstGrp1.Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
	lstGrp1.Domain = CType(EUIAccountDomain.EUIADSaleBookGrpCriteria, String)
        lstGrp1.BoundText = GReport.GDeclaration.ESaleBookGrpCriteria.ESBGNone
	lstGrp2.DatabaseName = UI.MDataBaseName
        lstGrp2.Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
	lstGrp2.Domain = CType(EUIAccountDomain.EUIADSaleBookGrpCriteria, String)
        lstGrp2.BoundText = GReport.GDeclaration.ESaleBookGrpCriteria.ESBGNone
	lstGrp3.DatabaseName = UI.MDataBaseName
	lstGrp3.Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
	lstGrp3.Domain = CType(EUIAccountDomain.EUIADSaleBookGrpCriteria, String)
	lstGrp3.BoundText = GReport.GDeclaration.ESaleBookGrpCriteria.ESBGNone

	End Sub

	''' <summary>
	''' A date change re-checks the period, which enables or disables the report and graphic
	''' buttons.
	''' </summary>
	Private Sub mskDateDeb_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateDeb.Change
		UpdateContext()
	End Sub

	Private Sub mskDateEnd_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateEnd.Change
		UpdateContext()
	End Sub

	Private Sub cmdReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReport.Click
        DisplayReport(GReport.GDeclaration.EGraphicType.EGTNone)
    End Sub

    ''' <summary>
    ''' Rebuilds every criteria collection and its text from the rows of X, then reads the company
    ''' from lstExp. DisplayReport and SaveData both call it first, so both always use what the grid
    ''' currently shows rather than what was loaded.
    ''' </summary>
    Private Sub InitCollections()

      companys = New GBasic.GBString
      Stats = New GReport.GCollectionGCriteria
      shifts = New GReport.GCollectionGCriteria
      Users = New GReport.GCollectionGCriteria
      CDs = New GReport.GCollectionGCriteria
      PVs = New GReport.GCollectionGCriteria
      PGs = New GReport.GCollectionGCriteria
      Tickets = New GReport.GCollectionGCriteria
      ProductTypes = New GReport.GCollectionGCriteria
      CustomerTypes = New GReport.GCollectionGCriteria
      Units = New GReport.GCollectionGCriteria
      Validities = New GReport.GCollectionGCriteria
      Types = New GReport.GCollectionGCriteria
      Accs = New GReport.GCollectionGCriteria
      Frees = New GReport.GCollectionGCriteria
      Info1s = New GReport.GCollectionGCriteria
      Info2s = New GReport.GCollectionGCriteria

      SCompanys = String.Empty
      SStats = String.Empty
      sShifts = String.Empty
      SUsers = String.Empty
      SPVs = String.Empty
      SPGs = String.Empty
      SCDs = String.Empty
      STickets = String.Empty
      SProductTypes = String.Empty
      SCustomerTypes = String.Empty
      SUnits = String.Empty
      SValidities = String.Empty
      SAccs = String.Empty
      STypes = String.Empty
      SFrees = String.Empty
      SInfo1s = String.Empty
      SInfo2s = String.Empty

      'Affectation des critères
      List.UpdateData()

      ' Each row is passed to FillColCrit with its criterion kind, egality, value and name.
      Dim i As Short
      For i = 0 To nbList - 1
	' Rows whose trimmed value is empty or "*" are skipped entirely. For example, a value of " * "
	' is not passed to any FillColCrit call.
	If Not (Trim(X.Value(i, CVALUE)) = String.Empty Or Trim(X.Value(i, CVALUE)) = "*") Then

	  ' Each kept row is offered to every FillColCrit call, each with its own number. These
	  ' numbers match the message numbers InitList passes to FindMessage(EUIAccountDomain.EUIADReportCriteria, n) for the same
	  ' criterion, so the two lists must stay in step.
	  FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), 35, Stats, SStats, False) 'Stat Group
	  FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), 19, shifts, sShifts, False) 'Shift
	  FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), 1, Users, SUsers, False) 'User
	  FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), 2, PVs, SPVs, False) 'CashDeskModel
	  FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), 3, CDs, SCDs, False) 'CashDesk
	  FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), 4, Tickets, STickets, False) 'Ticket

	  FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), 39, ProductTypes, SProductTypes, False) 'Product Type

	  FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), 40, CustomerTypes, SCustomerTypes, False) 'Customer Type

	  FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), 15, Units, SUnits, False) 'Unit

	  FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), 41, Validities, SValidities, False) 'Validity

	  FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), 6, Accs, SAccs, False) 'Account
	  FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), 5, Types, STypes, False) 'Account Type

	  FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), 12, PGs, SPGs, False) 'Price Group

	  FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), 9, Frees, SFrees, False) 'Free

	  FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), 13, Info1s, SInfo1s, False)
	  FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), 14, Info2s, SInfo2s, False)

      End If
    Next i

    ' SCompanys takes the list's displayed text for the report header, while companys takes the
    ' bound code used by Edit and SaveData.
    SCompanys = lstExp.defText
    companys.Value = lstExp.BoundText

    ' Once all rows are assigned, each collection is passed to CheckColCrit together with its
    ' text.
    CheckColCrit(Stats, SStats)
    CheckColCrit(Tickets, STickets)
    CheckColCrit(ProductTypes, SProductTypes)
    CheckColCrit(CustomerTypes, SCustomerTypes)
    CheckColCrit(Units, SUnits)
    CheckColCrit(Validities, SValidities)
    CheckColCrit(shifts, sShifts)
    CheckColCrit(Users, SUsers)
    CheckColCrit(PVs, SPVs)
    CheckColCrit(CDs, SCDs)
    CheckColCrit(Accs, SAccs)
    CheckColCrit(Types, STypes)
    CheckColCrit(PGs, SPGs)
    CheckColCrit(Frees, SFrees)
    CheckColCrit(Info1s, SInfo1s)
    CheckColCrit(Info2s, SInfo2s)

  End Sub

    ''' <summary>
    ''' Fills the grid's drop-down value items. Column 0 lists the criterion kinds, using the same
    ''' message numbers as InitCollections. Column 1 lists equal and not equal. The same column 0
    ''' items are later handed to frmCriteria, so the dialog offers the same kinds.
    ''' </summary>
    Private Sub InitList()
        With List.Columns(0).ValueItems

            Dim VItem As C1.Win.C1TrueDBGrid.ValueItem

            VItem = New C1.Win.C1TrueDBGrid.ValueItem
            VItem.Value = GReport.GDeclaration.EReportCriteria.ERCStatGroup
            VItem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 35)
            .Values.Add(VItem)

            VItem = New C1.Win.C1TrueDBGrid.ValueItem
            VItem.Value = GReport.GDeclaration.EReportCriteria.ERCShift
            VItem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 19)
            .Values.Add(VItem)

            VItem = New C1.Win.C1TrueDBGrid.ValueItem
            VItem.Value = GReport.GDeclaration.EReportCriteria.ERCUser
            VItem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 1)
            .Values.Add(VItem)

            VItem = New C1.Win.C1TrueDBGrid.ValueItem
            VItem.Value = GReport.GDeclaration.EReportCriteria.ERCCashDeskModel
            VItem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 2)
            .Values.Add(VItem)

            VItem = New C1.Win.C1TrueDBGrid.ValueItem
            VItem.Value = GReport.GDeclaration.EReportCriteria.ERCCashDesk
            VItem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 3)
            .Values.Add(VItem)

            VItem = New C1.Win.C1TrueDBGrid.ValueItem
            VItem.Value = GReport.GDeclaration.EReportCriteria.ERCTicket
            VItem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 4)
            .Values.Add(VItem)

	   VItem = New C1.Win.C1TrueDBGrid.ValueItem
            VItem.Value = GReport.GDeclaration.EReportCriteria.ERCUnit
            VItem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 15)
            .Values.Add(VItem)

	   VItem = New C1.Win.C1TrueDBGrid.ValueItem
	   VItem.Value = GReport.GDeclaration.EReportCriteria.ERCProductType
	   VItem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 39)
	   .Values.Add(VItem)

	   VItem = New C1.Win.C1TrueDBGrid.ValueItem
	   VItem.Value = GReport.GDeclaration.EReportCriteria.ERCCustomerType
	   VItem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 40)
	   .Values.Add(VItem)

	   VItem = New C1.Win.C1TrueDBGrid.ValueItem
	   VItem.Value = GReport.GDeclaration.EReportCriteria.ERCValidity
	   VItem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 41)
	   .Values.Add(VItem)

            VItem = New C1.Win.C1TrueDBGrid.ValueItem
            VItem.Value = GReport.GDeclaration.EReportCriteria.ERCGRPTicketType
            VItem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 5)
            .Values.Add(VItem)

            VItem = New C1.Win.C1TrueDBGrid.ValueItem
            VItem.Value = GReport.GDeclaration.EReportCriteria.ERCGRPTicketAcc
            VItem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 6)
            .Values.Add(VItem)

            VItem = New C1.Win.C1TrueDBGrid.ValueItem
            VItem.Value = GReport.GDeclaration.EReportCriteria.ERCFree
            VItem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 9)
            .Values.Add(VItem)

            VItem = New C1.Win.C1TrueDBGrid.ValueItem
            VItem.Value = GReport.GDeclaration.EReportCriteria.ERCPriceGroup
            VItem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 12)
            .Values.Add(VItem)

            ' Info1 and Info2 are offered only when the company defines the matching FreeBookInfo
            ' code, and that code is shown as their label. ERCCompany is never offered here,
            ' because the company comes from lstExp.
            If UI.company.FreeBookInfo1_Code.Value <> String.Empty Then
                VItem = New C1.Win.C1TrueDBGrid.ValueItem
                VItem.Value = GReport.GDeclaration.EReportCriteria.ERCFreeInfo1
                VItem.DisplayValue = UI.company.FreeBookInfo1_Code.Value
                .Values.Add(VItem)
            End If

            If UI.company.FreeBookInfo2_Code.Value <> String.Empty Then
                VItem = New C1.Win.C1TrueDBGrid.ValueItem
                VItem.Value = GReport.GDeclaration.EReportCriteria.ERCFreeInfo2
                VItem.DisplayValue = UI.company.FreeBookInfo2_Code.Value
                .Values.Add(VItem)
            End If

            ' With Translate set, the grid shows each stored numeric value as its DisplayValue
            ' text.
            .Translate = True
        End With

        With List.Columns(1).ValueItems

            Dim VItem As C1.Win.C1TrueDBGrid.ValueItem

            VItem = New C1.Win.C1TrueDBGrid.ValueItem
            VItem.Value = GReport.GDeclaration.EEgalCriteria.EEgal
            VItem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, 0)
            .Values.Add(VItem)

            VItem = New C1.Win.C1TrueDBGrid.ValueItem
            VItem.Value = GReport.GDeclaration.EEgalCriteria.ENoEgal
            VItem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, 1)
            .Values.Add(VItem)

            .Translate = True
        End With

    End Sub
	''' <summary>
	''' Rows whose CEGAL value is 0 (read as equal by cmdEdit) are drawn blue, and all others red.
	''' The guard stops the grid from reading X while X has no rows.
	''' </summary>
	Private Sub List_FetchRowStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles List.FetchRowStyle
		If X.NumberOfRows = 0 Then Exit Sub
		If X.Value(e.Row, CEGAL) = 0L Then
            e.CellStyle.ForeColor = Color.Blue
		Else
            e.CellStyle.ForeColor = Color.Red
		End If
	End Sub

    Private Sub List_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles List.DoubleClick

        ' Double-clicking edits the bookmarked row, and only when rows exist.
        If nbList > 0 Then cmdEdit_Click(Me, System.EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' Opens the shared period picker. When BBack comes back False, both masks take the chosen
    ''' dates, and their Change events then call UpdateContext.
    ''' </summary>
    Private Sub cmdPeriod_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPeriod.Click
        Dim DDate As New GBasic.GBDate
        Dim DDEnd As New GBasic.GBDate
        Dim BBack As New GBasic.GBBoolean

        UpgradeSupport.GUIGeskiGUIGlobal_definst.GUG.ShowPeriod(DDate, DDEnd, BBack)

        If Not BBack.Value Then
            mskDateDeb.Text = DDate.DateFormatString
            mskDateEnd.Text = DDEnd.DateFormatString
        End If
    End Sub

    ''' <summary>
    ''' Lists only the financial calendars of the current company. The bound value is the trimmed
    ''' code, and the shown text is the code followed by the label.
    ''' </summary>
    Private Sub LoadGcmbCalendar()
        Dim SQL As String
        SQL = "SELECT LTRIM(rtrim(Code)) AS SCode, Code + ' ' + Label AS SLabel"
        SQL = SQL & " FROM Calendar"
        SQL = SQL & " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal
        SQL = SQL & " AND Type=" & GCSCalendar.ECalendarType.ECTFinancial

        GcmbCalendar.DSN = UpgradeSupport.GDataGDGlobal_definst.GD.DSN
        GcmbCalendar.SQL = SQL
        GcmbCalendar.BoundColumn = "SCode"
        GcmbCalendar.ListField = "SLabel"
    End Sub

    Private Sub GcmbCalendar_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GcmbCalendar.Change
        UpdateContext()
    End Sub

    ''' <summary>
    ''' With a calendar chosen, the period masks and picker are disabled and the detail group check
    ''' box can be changed. Without one, the masks are enabled and the detail group is forced
    ''' checked. In both cases, report and graphic require a valid period in the masks.
    ''' </summary>
    Private Sub UpdateContext()

        If frmLoaded Then
            mskDateDeb.GEnabled = GcmbCalendar.BoundText = String.Empty
            mskDateEnd.GEnabled = GcmbCalendar.BoundText = String.Empty
            cmdPeriod.Enabled = GcmbCalendar.BoundText = String.Empty

            chkDetailGroup.Enabled = GcmbCalendar.BoundText <> String.Empty
            ' Forcing the check raises CheckStateChanged, which enables the group lists and detail
            ' box and calls UpdateContext again. That second pass finds the box already checked,
            ' so it does not set it again.
            If GcmbCalendar.BoundText = String.Empty Then
                chkDetailGroup.CheckState = Windows.Forms.CheckState.Checked
            End If

            cmdReport.Enabled = UpgradeSupport.GUIGUIGlobal_definst.GU.IsPeriodFieldValid(mskDateDeb.Text, mskDateEnd.Text, lblDeb, lblEnd)
            cmdGraphic.Enabled = cmdReport.Enabled

            cmdEdit.Enabled = nbList > 0
        End If

    End Sub

    ''' <summary>
    ''' The detail group check box governs the three grouping lists and the detail box. Unchecking
    ''' it also unchecks detail, so detail never stays on without groups.
    ''' </summary>
    Private Sub chkDetailGroup_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkDetailGroup.CheckStateChanged
        If frmLoaded Then

            lstGrp1.GEnabled = chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked
            lstGrp2.GEnabled = chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked
            lstGrp3.GEnabled = chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked

            chkDetail.Enabled = chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked

            If chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                chkDetail.CheckState = System.Windows.Forms.CheckState.Unchecked
            End If

            UpdateContext()
        End If
    End Sub

    ''' <summary>
    ''' Validates the period, rebuilds the criteria from the grid and calls GReportFreeBook in three
    ''' steps: Make builds the data, Header sets the heading and Edit shows the window. A failure in
    ''' a step skips the steps after it, and the shared error is shown at the end.
    ''' </summary>
    Private Sub DisplayReport(ByRef GType As GReport.GDeclaration.EGraphicType)

        Dim ReportFreeBook As New GReport.GReportFreeBook
        Dim mDateDeb As New GBasic.GBDate
        Dim DateEnd As New GBasic.GBDate
        Dim Grp1 As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim Grp2 As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim Grp3 As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim DetailFree As Boolean
        Dim DetailFreeGroup As Boolean
        Dim RTitle As New GBasic.GBString
        Dim CalendarCode As GBasic.GBString
        Dim bok As Boolean = True

        Me.Refresh()

        ' Commits any pending cell edit before the dates and criteria are read.
        List.UpdateData()

        mDateDeb.Value = mskDateDeb.Text
        DateEnd.Value = mskDateEnd.Text

        ' The first test rejects a start before the configured StartDate or an end after the
        ' configured EndDate, showing se1. The second rejects an end earlier than the start,
        ' showing se2. Both tests use the day values before the end-of-day shift, so equal start
        ' and end days pass.
        If DateDiff(DateInterval.Second, mDateDeb.Value, UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.StartDate.Value) > 0 Or DateDiff(DateInterval.Second, DateEnd.Value, UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.EndDate.Value) < 0 Then
            GUI.GErrorMessage.DisplaySingleMessage(se1)
            Exit Sub
        ElseIf (DateDiff(DateInterval.Second, DateEnd.Value, mDateDeb.Value) > 0) Then
            GUI.GErrorMessage.DisplaySingleMessage(se2)
            Exit Sub
        End If

        GGlobal.mdiMainForm.Cursor = Cursors.WaitCursor

        'Date de fin
        DateEnd.Value = DateAdd(DateInterval.Day, 1, DateEnd.Value)
        ' Together with the line above, this turns end day D into D 23:59:59, so the last day is
        ' fully included in Make.
        DateEnd.Value = DateAdd(DateInterval.Second, -1, DateEnd.Value)

        ' Must run before Make, since Make, Header and SaveData all read the rebuilt collections.
        InitCollections()

   	  ' The grouping lists hold numeric codes as bound text, and these are converted to
   	  ' ESaleBookGrpCriteria values here.
   	  Grp1 = CType(lstGrp1.BoundText, GReport.GDeclaration.ESaleBookGrpCriteria)
   	  Grp2 = CType(lstGrp2.BoundText, GReport.GDeclaration.ESaleBookGrpCriteria)
	  Grp3 = CType(lstGrp3.BoundText, GReport.GDeclaration.ESaleBookGrpCriteria)

	  DetailFree = (chkDetail.CheckState = System.Windows.Forms.CheckState.Checked)
	  DetailFreeGroup = (chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked)

        'Stat Family
        bok = UpgradeSupport.GReportGRGlobal_definst.GR.IsStatGroupDisconnected(UI.company.Code, Grp1, Grp2, Grp3, Stats)

        ' Make runs only when IsStatGroupDisconnected returns True for the three groupings and the
        ' stat group criteria. A False result goes straight to the error display at the end.
        If bok Then
            ' With no calendar chosen, CalendarCode stays Nothing, and Make, Header and Edit all
            ' receive Nothing.
            If GcmbCalendar.BoundText <> String.Empty Then
                CalendarCode = New GBasic.GBString
                CalendarCode.Value = GcmbCalendar.BoundText
            End If

	      bok = ReportFreeBook.Make(UI.company, _
              Stats, _
              shifts, _
              Users, _
              PVs, _
              PGs, _
              CDs, _
              Tickets, _
              Units, _
              ProductTypes, _
              CustomerTypes, _
              Validities, _
              Types, _
              Accs, Frees, _
              Info1s, Info2s, _
              mDateDeb, _
              DateEnd, _
              CalendarCode, _
              Grp1, _
              Grp2, _
              Grp3, _
              DetailFree, _
              DetailFreeGroup, GGlobal.mdiMainForm.MyStatusBar)
        End If

        If bok Then

            ' The end date goes back to the plain typed day for the header, so the heading shows
            ' day D rather than D 23:59:59. UI.EndDate stores this value as well.
            DateEnd.Value = mskDateEnd.Text

            ReportFreeBook.Header(UI.company, SCompanys, Stats, shifts, Users, PVs, PGs, CDs, Tickets, Units, ProductTypes, CustomerTypes, Validities, Types, Accs, Frees, Info1s, Info2s, mDateDeb, DateEnd, CalendarCode)

            'Edition
            If Report.Label.Value <> String.Empty And UI.ReportNameFromModel Then
			' The title is set only when the model has a label and ReportNameFromModel is on, for
			' example "Label (Code)". Otherwise RTitle stays empty.
			RTitle.Value = Report.Label.Value & " (" & Report.Code.Value & ")"

		End If

            ReportFreeBook.Edit(UI.company, GUI.GReportViewer.DestinationEnum.EWindow, Grp1, Grp2, Grp3, companys, DetailFree, DetailFreeGroup, RTitle, CalendarCode, GType)

		' The remembered period becomes the default in the next Load and the fallback in
		' InitFrmCriteriaForDate.
		UI.StartDate.Value = mDateDeb.Value
		UI.EndDate.Value = DateEnd.Value

		End If

		' The status bar and cursor are reset on both success and failure.
		GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
        GGlobal.mdiMainForm.Cursor = Cursors.Default

        If Not bok Then
		' Any False result, whether from the stat group check, Make or Edit setup, shows the error
		' held by GA.Error.
		GUI.GErrorMessage.Display(UpgradeSupport.GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)
	End If

    End Sub

	''' <summary>
	''' Writes the whole model in one transaction. On an update, the old criteria are deleted first.
	''' Then the model fields are stored, the model is added or updated, and the company and every
	''' criteria kind are linked in turn. Each step runs only while bo is True.
	''' </summary>
	Private Sub SaveData()

	  Dim bo As Boolean = True
        Dim i As Short

	  GGlobal.mdiMainForm.Cursor = Cursors.WaitCursor

	  ' The criteria are rebuilt from the grid so that the saved model matches what is on screen.
	  InitCollections()

	  'Debut de la Transaction
	  MDB.BeginTransaction()

      ' Removing all stored criteria first means the links added below replace the old set rather
      ' than adding to it.
      If Not Create Then 'Delete Report, if it's an update
          bo = Report.DeleteAllCriteria(False)
      End If

        If bo Then

            ' The grouping lists hold numeric codes as bound text, and they are stored as the
            ' model's three cumulation types.
            Report.CumulType = CShort(lstGrp1.BoundText)
            Report.CumulType2 = CShort(lstGrp2.BoundText)
            Report.CumulType3 = CShort(lstGrp3.BoundText)
            Report.detail.Value = (chkDetail.CheckState = System.Windows.Forms.CheckState.Checked)
            Report.Check.Value = (chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked)
            Report.CalendarCode.Value = GcmbCalendar.BoundText

            If Create Then
                bo = Report.AddNew(False)
            Else
                bo = Report.Update(False)
            End If

            If bo Then

                ' An empty company adds no company criterion, and LoadReport then leaves companys
                ' empty when the model is reopened.
                If companys.Value <> String.Empty Then

                    Dim cCritA As New GReport.GCriteria
                    cCritA.Egality.Value = True
                    cCritA.Value.Value = companys.Value

                    bo = Report.AddLinkCriteria(GReport.GDeclaration.EReportCriteria.ERCCompany, cCritA, GReport.GDeclaration.ECriteriaType.ECTGeneral, False)
                End If

            End If

            If bo Then
                ' Each kind is written with the same pattern: items 1 to Count, stopping at the
                ' first failed link. The others are skipped through bo.
                If Not shifts Is Nothing Then
                    Dim NC As Short = shifts.Count
                    For i = 1 To NC
                        bo = Report.AddLinkCriteria(GReport.GDeclaration.EReportCriteria.ERCShift, shifts.Item(i), GReport.GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not bo Then
                            Exit For
                        End If
                    Next i
                End If
            End If

            If bo Then
                If Not PVs Is Nothing Then
                    Dim NC As Short = PVs.Count
                    For i = 1 To NC
                        bo = Report.AddLinkCriteria(GReport.GDeclaration.EReportCriteria.ERCCashDeskModel, PVs.Item(i), GReport.GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not bo Then
                            Exit For
                        End If
                    Next i
                End If
            End If

            If bo Then
                If Not Users Is Nothing Then
                    Dim NC As Short = Users.Count
                    For i = 1 To NC
                        bo = Report.AddLinkCriteria(GReport.GDeclaration.EReportCriteria.ERCUser, Users.Item(i), GReport.GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not bo Then
                            Exit For
                        End If
                    Next i
                End If
            End If

            If bo Then
                If Not Stats Is Nothing Then
                    Dim NC As Short = Stats.Count
                    For i = 1 To NC
                        bo = Report.AddLinkCriteria(GReport.GDeclaration.EReportCriteria.ERCStatGroup, Stats.Item(i), GReport.GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not bo Then
                            Exit For
                        End If
                    Next i
                End If
            End If

            If bo Then
                If Not CDs Is Nothing Then
                    Dim NC As Short = CDs.Count
                    For i = 1 To NC
                        bo = Report.AddLinkCriteria(GReport.GDeclaration.EReportCriteria.ERCCashDesk, CDs.Item(i), GReport.GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not bo Then
                            Exit For
                        End If
                    Next i
                End If
            End If

            If bo Then
                If Not Tickets Is Nothing Then
                    Dim NC As Short = Tickets.Count
                    For i = 1 To NC
                        bo = Report.AddLinkCriteria(GReport.GDeclaration.EReportCriteria.ERCTicket, Tickets.Item(i), GReport.GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not bo Then
                            Exit For
                        End If
                    Next i
                End If
            End If

            If bo Then
                If Not ProductTypes Is Nothing Then
                    Dim NC As Short = ProductTypes.Count
                    For i = 1 To NC
                        bo = Report.AddLinkCriteria(GReport.GDeclaration.EReportCriteria.ERCProductType, ProductTypes.Item(i), GReport.GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not bo Then
                            Exit For
                        End If
                    Next i
                End If
            End If

            If bo Then
                If Not CustomerTypes Is Nothing Then
                    Dim NC As Short = CustomerTypes.Count
                    For i = 1 To NC
                        bo = Report.AddLinkCriteria(GReport.GDeclaration.EReportCriteria.ERCCustomerType, CustomerTypes.Item(i), GReport.GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not bo Then
                            Exit For
                        End If
                    Next i
                End If
            End If

            If bo Then
                If Not Units Is Nothing Then
                    Dim NC As Short = Units.Count
                    For i = 1 To NC
                        bo = Report.AddLinkCriteria(GReport.GDeclaration.EReportCriteria.ERCUnit, Units.Item(i), GReport.GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not bo Then
                            Exit For
                        End If
                    Next i
                End If
            End If

            If bo Then
                If Not Validities Is Nothing Then
                    Dim NC As Short = Validities.Count
                    For i = 1 To NC
                        bo = Report.AddLinkCriteria(GReport.GDeclaration.EReportCriteria.ERCValidity, Validities.Item(i), GReport.GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not bo Then
                            Exit For
                        End If
                    Next i
                End If
            End If

            If bo Then
                If Not Accs Is Nothing Then
                    Dim NC As Short = Accs.Count
                    For i = 1 To NC
                        bo = Report.AddLinkCriteria(GReport.GDeclaration.EReportCriteria.ERCGRPTicketAcc, Accs.Item(i), GReport.GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not bo Then
                            Exit For
                        End If
                    Next i
                End If
            End If

            If bo Then
                If Not Types Is Nothing Then
                    Dim NC As Short = Types.Count
                    For i = 1 To NC
                        bo = Report.AddLinkCriteria(GReport.GDeclaration.EReportCriteria.ERCGRPTicketType, Types.Item(i), GReport.GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not bo Then
                            Exit For
                        End If
                    Next i
                End If
            End If

            If bo Then
                If Not Frees Is Nothing Then
                    Dim NC As Short = Frees.Count
                    For i = 1 To NC
                        bo = Report.AddLinkCriteria(GReport.GDeclaration.EReportCriteria.ERCFree, Frees.Item(i), GReport.GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not bo Then
                            Exit For
                        End If
                    Next i
                End If
            End If

            If bo Then
                If Not PGs Is Nothing Then
                    Dim NC As Short = PGs.Count
                    For i = 1 To NC
                        bo = Report.AddLinkCriteria(GReport.GDeclaration.EReportCriteria.ERCPriceGroup, PGs.Item(i), GReport.GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not bo Then
                            Exit For
                        End If
                    Next i
                End If
            End If

            If bo Then
                If Not Info1s Is Nothing Then
                    Dim NC As Short = Info1s.Count
                    For i = 1 To NC
                        bo = Report.AddLinkCriteria(GReport.GDeclaration.EReportCriteria.ERCFreeInfo1, Info1s.Item(i), GReport.GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not bo Then
                            Exit For
                        End If
                    Next i
                End If
            End If

            If bo Then
                If Not Info2s Is Nothing Then
                    Dim NC As Short = Info2s.Count
                    For i = 1 To NC
                        bo = Report.AddLinkCriteria(GReport.GDeclaration.EReportCriteria.ERCFreeInfo2, Info2s.Item(i), GReport.GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not bo Then
                            Exit For
                        End If
                    Next i
                End If
            End If

        End If

        ' The final bo goes to EndTransaction, so the outcome of every step above reaches the
        ' transaction.
        MDB.EndTransaction(bo)

        ' On failure, Create, the remembered period and the title stay as they were.
        If Not bo Then
            GGlobal.mdiMainForm.Cursor = Cursors.Default
            GUI.GErrorMessage.Display(UpgradeSupport.GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)
            Exit Sub
        End If

        ' After the first successful save, the model exists, so later saves through CmdSave update
        ' it without asking for a code.
        Create = False
        ' The period is remembered only when both masks hold valid dates.
        If IsDate(mskDateDeb.Text) And IsDate(mskDateEnd.Text) Then
            UI.StartDate.Value = mskDateDeb.Text
            UI.EndDate.Value = mskDateEnd.Text
        End If
        ' The title is rebuilt from the base text so repeated saves never stack codes. For
        ' example, it becomes "title - CODE".
        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADFreeBook, ELabel.ETitle)
        Text = Text & " - " & Report.Code.Value
        GGlobal.mdiMainForm.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Copies the bookmarked row into a GCriteria, reading stored 0 as equal, and edits it in
    ''' frmCriteria. The row is written back only when Criteria.Label.Value is True after the
    ''' dialog; the dialog result is not checked.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click

        Dim bo As Short
        bo = List.Bookmark

        Dim Criteria As New GReport.GCriteria

        Criteria.Criteria.Value = X.Value(bo, 0)

        Criteria.Value.Value = X.Value(bo, 2)
        Criteria.Egality.Value = X.Value(bo, 1) = 0L
        Criteria.Name.Value = X.Value(bo, 3)

        Dim CriteriaForm As New frmCriteria

        InitFrmCriteriaForDate(Criteria, CriteriaForm)

        CriteriaForm.ShowDialog()

        If Criteria.Label.Value Then
            X.Value(bo, CCRIT) = CLng(Criteria.Criteria.Value)
            X.Value(bo, 1) = CLng(IIf(Criteria.Egality.Value, GReport.GDeclaration.EEgalCriteria.EEgal, GReport.GDeclaration.EEgalCriteria.ENoEgal))
            X.Value(bo, 2) = Criteria.Value.Value
            X.Value(bo, 3) = Criteria.Name.Value
            List.Refresh()
        End If

    End Sub

  Private Sub InitFrmCriteriaForDate(ByVal criteria As GReport.GCriteria, ByRef criteriaForm As frmCriteria)

    ' When the mask holds no valid date, the start falls back to UI.StartDate, truncated to
    ' midnight.
    Dim StartDate As New GBasic.GBDate(CDate(IIf(IsDate(mskDateDeb.Text), mskDateDeb.Text, UI.StartDate.Value)).Date)
    ' This uses the same end-of-day rule as DisplayReport, so the criteria dialog gets D 23:59:59
    ' for an end day D. A mask that holds no valid date gives the period last used (UI).
    Dim EndDate As New GBasic.GBDate(CDate(IIf(IsDate(mskDateEnd.Text), mskDateEnd.Text, UI.EndDate.Value)).Date.AddDays(1).AddSeconds(-1))

    ' The dialog gets the grid's column 0 value items, so it offers the same criterion kinds with
    ' the same texts.
    criteriaForm.Init(criteria, List.Columns(CCRIT).ValueItems, StartDate, EndDate)

  End Sub

End Class
