' Runs a report form for building, saving and running report models of type ERTCrowdsBook. Load
' fills captions, default grouping and frequency settings, then overrides them from a stored model
' unless Create is set, and lists that model's criteria in the grid. The grid rows, kept in X, are
' the editable state: cmdNew, cmdEdit and cmdDelete change them, and InitCollections rebuilds the
' Users, PVs and CDs collections from them before either SaveData or DisplayReport runs.
' UpdateContext enables the action buttons from the period and frequency fields, but only after
' Load has set frmLoaded. ChkFrequency applies extra limits when a graph is requested.
Imports VB = Microsoft.VisualBasic

Partial Friend Class mdiCrowdsBook
    Inherits GGlobal.AbstractMDIForm

    ''' <summary>
    ''' Each member's value is the message index passed to FindMessage in domain EUIADCrowdsBook, so
    ''' captions, the two date error texts and the frequency warnings all depend on this order.
    ''' </summary>
    Private Enum ELabel
        ETitle
        ELClose
        EColCrit
        EColValu
        EcmdNew
        EcmdDelete
        Elblpay
        ElblUsers
        elblpv
        EColName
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
        ElblCalendar
        EchkDetailGroup
        EcmdGraphic
        EcmdEchantillon
        EcmdSaveTo
        EMsgPasDeDate
        EMsgFrqUnitEchantillon
        EMsgPasLesMinutes
        EMsgQueLesJours
        EMsgNbMinutes
        EMsgNbHeures
    End Enum

    ''' <summary>
    ''' Column indexes of the criterion grid rows: criterion kind, equality flag, value and name.
    ''' cmdEdit uses these names, while the other methods write the same columns as the literals 0
    ''' to 3.
    ''' </summary>
    Private Const CCRIT As Short = 0
    Private Const CEGAL As Short = 1
    Private Const CVALUE As Short = 2
    Private Const CNAME As Short = 3

    ''' <summary>
    ''' Number of criterion rows currently in the grid. It bounds the loops over X, and the add,
    ''' delete and edit paths keep it in step with the rows.
    ''' </summary>
    Private nbList As Short
    Private SLoad As String
    Private SHalfLoad As String
    Private nbrcomp As Short
    Private Report As New GUIAccount.GUIReport
    Private Users As GReport.GCollectionGCriteria
    Private CDs As GReport.GCollectionGCriteria
    Private PVs As GReport.GCollectionGCriteria
    ''' <summary>
    ''' Working strings passed with each collection to FillColCrit and CheckColCrit. InitCollections
    ''' clears them before each rebuild.
    ''' </summary>
    Private SUsers As String
    Private SPVs As String
    Private SCDs As String
    Private MDIKey As String
    Private X As New GUI.GXArray
    Private nbrpay As Short
    Private nbrUser As Short
    Private nbrPV As Short
    Private nbrCD As Short
    ''' <summary>
    ''' Error texts for DisplayReport: se1 when the period falls outside the configured bounds, se2
    ''' when the start date is after the end date.
    ''' </summary>
    Private se1 As String
    Private se2 As String
    ''' <summary>
    ''' Stays False while Load fills the controls, so the Change events raised by that filling do
    ''' not run UpdateContext before the form is complete.
    ''' </summary>
    Private frmLoaded As Boolean

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The form is attached to the main MDI window and registered in its MDIs collection before
        ' Load runs.
        Me.MdiParent = GGlobal.mdiMainForm
        GGlobal.mdiMainForm.Show()
        Form_Initialize_Renamed()
    End Sub

    'UPGRADE_WARNING: Event cmdClose.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        ' Closing raises Closed, which removes this form from the MDIs collection.
        Close()
    End Sub

    'UPGRADE_WARNING: Event cmdGraphic.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub cmdGraphic_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGraphic.Click
        ' frmGraphic is shown modally and its GType tells which graph to build.
        Dim frmGraph As New frmGraphic ' Variable de graphisme
        Dim Rep As GReport.GDeclaration.EGraphicType
        Dim FrequencyChecked As Boolean

        ' The graph limits on frequency and unit apply here. Cancelling the graph type dialog
        ' returns EGTNone, and nothing is built.
        FrequencyChecked = ChkFrequency(True)

        If FrequencyChecked Then

            Cursor = Cursors.WaitCursor
            frmGraph.ShowDialog()
            Rep = frmGraph.GType
            If Rep <> GReport.GDeclaration.EGraphicType.EGTNone Then
                DisplayReport(Rep)
            End If
            Cursor = Cursors.Default

        End If

    End Sub

    'UPGRADE_WARNING: Event cmdSaveTo.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub CmdSaveTo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSaveTo.Click
        ' Unlike CmdSave, this path always opens the model dialog. It offers the current code and
        ' label as defaults and takes Create from the dialog, so the user can either save under a
        ' new model or keep the current one.
        Dim FNewModel As New frmNewModel

        FNewModel.Report = Report
        FNewModel.RType = GReport.GDeclaration.EReportType.ERTCrowdsBook
        FNewModel.RDefaultCode = RCode.Value
        FNewModel.RDefaultLabel = RLabel.Value
        FNewModel.ShowDialog()
        ' A set cal flag means the dialog was cancelled, so nothing is saved.
        If Not FNewModel.cal Then
            Create = FNewModel.Create

            SaveData()

        End If
    End Sub

    'UPGRADE_WARNING: Event mdiCrowdsBook.Activate may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub mdiCrowdsBook_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        ' HandleShowReport receives the PerformClick methods of the report and graph buttons, so
        ' it can start either action as if the user had clicked it.
        mskDateDeb.Focus()

        HandleShowReport(AddressOf cmdReport.PerformClick, AddressOf cmdGraphic.PerformClick)

    End Sub

    ''' <summary>
    ''' Builds this form's key from the main form's counter and then increments the counter, so each
    ''' open form gets its own key. For example, a counter of 4 gives key "4", and Trim strips the
    ''' leading space that Str adds. The next form then gets "5". Closed removes the entry by this
    ''' same key.
    ''' </summary>
    Private Sub Form_Initialize_Renamed()

        MDIKey = Trim(Str(GGlobal.mdiMainForm.MDIKey))
        GGlobal.mdiMainForm.MDIs.Add(Me, MDIKey, Nothing, Nothing)
        GGlobal.mdiMainForm.MDIKey = GGlobal.mdiMainForm.MDIKey + 1

    End Sub

    'UPGRADE_WARNING: Event mdiCrowdsBook.Load may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub mdiCrowdsBook_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' The order of the calls below matters. LoadMessage sets the base title that the model
        ' code is appended to. InitList defines the grid value items before LoadList binds the
        ' rows. The defaults from LoadEchantillon and LoadGRPList are set first so that a stored
        ' model can override them.
        frmLoaded = False

        GGlobal.mdiMainForm.Cursor = Cursors.WaitCursor
        GGlobal.mdiMainForm.CenterMDI(Me)

        mskDateDeb.Text = GGlobal.UI.StartDate.DateFormatString
        mskDateEnd.Text = GGlobal.UI.EndDate.DateFormatString
        LoadGcmbCalendar()
        LoadMessage()
        InitList()
        LoadEchantillon()

        LoadGRPList()

        ' When an existing model is opened, FindReport fills Report from RCode for the current
        ' company.
        If Not Create Then
            GGlobal.MGUIAccount.FindReport(GGlobal.UI.company.Code, GReport.GDeclaration.EReportType.ERTCrowdsBook, RCode, Report)
            ' CalendarCode holds the frequency followed by a two-character unit code. For example,
            ' "1518" is split into frequency 15 and unit 18. This is the reverse of the value that
            ' SaveData builds.
            mskFrqEchantillon.Text = CInt(VB.Left(Report.CalendarCode.Value, Len(Report.CalendarCode.Value) - 2))
            GComboUniteEchantillon.BoundText = CShort(VB.Right(Report.CalendarCode.Value, 2))
            lstGrp1.BoundText = Report.CumulType
            lstGrp2.BoundText = Report.CumulType2
            lstGrp3.BoundText = Report.CumulType3

            chkDetail.CheckState = IIf(Report.detail.Value, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
            Me.Text = Me.Text & " - " & Report.Code.Value
        End If

        LoadList()
        ' The flag is set only here, and UpdateContext is then called once by hand, because the
        ' Change events raised during loading were skipped.
        frmLoaded = True

        UpdateContext()

        GGlobal.mdiMainForm.Cursor = Cursors.Default

    End Sub

    'UPGRADE_WARNING: Event mdiCrowdsBook.Closed may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub mdiCrowdsBook_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed
        GGlobal.mdiMainForm.MDIs.Remove(MDIKey)
        ' Closes the connection that the calendar combo opened from the DSN and SQL set in
        ' LoadGcmbCalendar.
        GcmbCalendar.GConnectClose()
    End Sub

    Private Sub LoadMessage()

        ' All captions come from message group EUIADCrowdsBook, indexed by the ELabel value. The order of the
        ' enum must therefore match the stored messages.
        cmdNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.EcmdNew)
        cmdDelete.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.EcmdDelete)
        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.ETitle)
        cmdClose.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.ELClose)
        SSTab1.TabPages(0).Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.ETab1)
        SSTab1.TabPages(1).Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.ETab2)
        cmdReport.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.EcmdReport)
        cmdGraphic.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.EcmdGraphic)
        fraDate.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.EFraDates)
        lblDeb.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.EDateDeb)
        lblEnd.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.EDateFin)
        ' se1 and se2 are not shown in any control. They are kept for the error messages in
        ' DisplayReport.
        se1 = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.E1)
        se2 = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.E2)
        CmdSave.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.esave)
        chkDetail.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.EchkDetail)
        ' Only columns 0, 2 and 3 get captions. Column 1, the equality column, shows translated
        ' values from InitList instead.
        List.Columns(0).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.EColCrit)
        List.Columns(2).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.EColValu)
        List.Columns(3).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.EColName)
        Me.lblCalendar.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.ElblCalendar)
        Me.chkDetailGroup.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.EchkDetailGroup)
        Me.lblEchantillon.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.EcmdEchantillon)
        Me.cmdSaveTo.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.EcmdSaveTo)
        ' The Edit caption comes from the global message set, not from the EUIADCrowdsBook domain.
        Me.cmdEdit.Text = UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EEdit)

    End Sub

    ''' <summary>
    ''' Replaces the three collections with empty ones. LoadReport then fills them only for an
    ''' existing model, and their combined count sets the size of X.
    ''' </summary>
    Private Sub LoadList()
        'UPGRADE_WARNING: Couldn't resolve default property of object Users. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        Users = New GReport.GCollectionGCriteria
        'UPGRADE_WARNING: Couldn't resolve default property of object CDs. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        CDs = New GReport.GCollectionGCriteria
        'UPGRADE_WARNING: Couldn't resolve default property of object PVs. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        PVs = New GReport.GCollectionGCriteria

        If Not Create Then
            LoadReport()
        End If

        nbList = Users.Count + PVs.Count + CDs.Count
        X.Redim(0, nbList - 1, 0, 3)

        ' nbList is reset to 0 before the three LoadCriteria calls, which receive it with X. Its
        ' value after those calls decides whether Delete is enabled. The order of the calls sets
        ' the row order: users, then cash desk models, then cash desks.
        nbList = 0

        LoadCriteria(X, nbList, GReport.GDeclaration.EReportCriteria.ERCUser, Users)
        LoadCriteria(X, nbList, GReport.GDeclaration.EReportCriteria.ERCCashDeskModel, PVs)
        LoadCriteria(X, nbList, GReport.GDeclaration.EReportCriteria.ERCCashDesk, CDs)

        cmdDelete.Enabled = Not nbList = 0

        X.BindToGrid(List)

    End Sub

    ''' <summary>
    ''' All three grouping lists share the domain EUIADCrowdsBookGrpCriteria and start on the same
    ''' default, which Load replaces with CumulType, CumulType2 and CumulType3 for an existing
    ''' model.
    ''' </summary>
    Private Sub LoadGRPList()
        With lstGrp1
            .Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
            .DatabaseName = UI.MDataBaseName
            .Domain = EUIAccountDomain.EUIADCrowdsBookGrpCriteria
            .BoundText = 8 'Date
        End With

        With lstGrp2
            .Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
            .DatabaseName = UI.MDataBaseName
            .Domain = EUIAccountDomain.EUIADCrowdsBookGrpCriteria
            .BoundText = 8 'Date
        End With

        With lstGrp3
            .Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
            .DatabaseName = UI.MDataBaseName
            .Domain = EUIAccountDomain.EUIADCrowdsBookGrpCriteria
            .BoundText = 8 'Date
        End With

    End Sub

    ''' <summary>
    ''' The default frequency of 15 is combined with the default unit, and a stored model's
    ''' CalendarCode replaces both when Load runs.
    ''' </summary>
    Private Sub LoadEchantillon()

        mskFrqEchantillon.Text = 15

        With GComboUniteEchantillon
            .Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
            .DatabaseName = UI.MDataBaseName
            .Domain = EUIAccountDomain.EUIADCrowdsBookEchantillon
            .BoundText = 18 'Jour
        End With

    End Sub


    'UPGRADE_WARNING: Event mskDateDeb.TextChanged may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub mskDateDeb_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateDeb.Change
        ' Both date fields and the frequency field re-check the form on every change. During Load,
        ' frmLoaded turns these calls into no-ops.
        UpdateContext()
    End Sub


    'UPGRADE_WARNING: Event mskDateEnd.TextChanged may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub mskDateEnd_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateEnd.Change
        UpdateContext()
    End Sub


    'UPGRADE_WARNING: Event cmdReport.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub cmdReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReport.Click

        ' EGTNone asks DisplayReport for the plain report with no graph.
        DisplayReport(GReport.GDeclaration.EGraphicType.EGTNone)

    End Sub

    Private Sub InitList()
        Dim V As C1.Win.C1TrueDBGrid.ValueItem

        ' Codes 1 to 3 display as criterion labels from message group EUIADReportCriteria. Translate makes the grid
        ' show those labels instead of the raw codes. These same items are the choices offered in
        ' frmCriteria.
        With List.Columns(0).ValueItems
            V = New C1.Win.C1TrueDBGrid.ValueItem
            V.Value = 1
            V.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 1)
            .Values.Add(V)
            V = New C1.Win.C1TrueDBGrid.ValueItem
            V.Value = 2
            V.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 2)
            .Values.Add(V)
            V = New C1.Win.C1TrueDBGrid.ValueItem
            V.Value = 3
            V.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 3)
            .Values.Add(V)
            .Translate = True
        End With

        ' The equality column shows 0 and 1 as labels from message group EUIADEgalCriteria.
        With List.Columns(1).ValueItems
            V = New C1.Win.C1TrueDBGrid.ValueItem
            V.Value = 0
            V.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, 0)
            .Values.Add(V)
            V = New C1.Win.C1TrueDBGrid.ValueItem
            V.Value = 1
            V.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, 1)
            .Values.Add(V)
            .Translate = True
        End With

    End Sub


    'UPGRADE_WARNING: Event cmdNew.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
        ' A new criterion defaults to a user criterion with equality set and an empty value and
        ' name, and these defaults prefill the dialog.
        Dim Crit As New GReport.GCriteria

        Crit.Criteria.Value = GReport.GDeclaration.EReportCriteria.ERCUser
        Crit.Egality.Value = True
        Crit.Value.Value = ""
        Crit.Name.Value = ""

        Dim FCriteria As New frmCriteria

        ' The dialog gets the same ValueItems that label column 0, so it offers exactly the
        ' criterion kinds 1 to 3.
        FCriteria.Init(Crit, List.Columns(0).ValueItems)

        With FCriteria
            If .ShowDialog() = DialogResult.OK Then
                nbList = nbList + 1
                ' When rows already exist, UpdateData commits any pending cell edit before
                ' X.Insert adds the row. The first row instead goes through X.Redim, which sizes X
                ' for one row.
                If nbList <> 1 Then
                    List.UpdateData()
                    X.Insert(1, nbList - 1)
                Else
                    X.Redim(0, nbList - 1, 0, 3)
                End If
                X.Value(nbList - 1, 0) = CLng(Crit.Criteria.Value)
                ' Column 1 stores EEgal or ENoEgal. FetchRowStyle colours a row from this value,
                ' and cmdEdit reads it back as equality only when it is 0.
                X.Value(nbList - 1, 1) = CLng(IIf(Crit.Egality.Value, GDeclaration.EEgalCriteria.EEgal, GDeclaration.EEgalCriteria.ENoEgal))
                X.Value(nbList - 1, 2) = Crit.Value.Value
                X.Value(nbList - 1, 3) = Crit.Name.Value

                ' The bookmark is moved to the new last row so that it is selected after the
                ' refresh.
                List.Bookmark = nbList - 1
                List.Refresh()
                cmdDelete.Enabled = True

                UpdateContext()

            End If
        End With

    End Sub


    'UPGRADE_WARNING: Event cmdDelete.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        ' Offset is read from the grid before confirmation, so the row selected at click time is
        ' the one deleted.
        Dim Offset As Short
        ' Any error jumps to the label at the end and skips the remaining steps, including
        ' UpdateContext.
        On Error GoTo Err_CmdDeleteTvaCode
        Offset = List.Bookmark

        If GUI.GMessageBox.Display() = MsgBoxResult.Yes Then

            nbList = nbList - 1
            ' UpdateData is skipped when the last row is being deleted.
            If nbList <> 0 Then
                List.UpdateData()
            End If
            X.Delete(1, Offset)
            If nbList > 0 Then
                ' The selection moves to the previous row. For example, deleting the row at offset
                ' 2 selects offset 1, and deleting offset 0 leaves offset 0 selected.
                If Offset > 0 Then
                    List.Bookmark = Offset - 1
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
Err_CmdDeleteTvaCode:
    End Sub

    ''' <summary>
    ''' Rebuilds Users, PVs and CDs from the grid as it currently stands, so a save or a report
    ''' reflects unsaved edits. SaveData and DisplayReport both call this before using the
    ''' collections.
    ''' </summary>
    Private Sub InitCollections()

        'UPGRADE_NOTE: Object Users may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
        Users = Nothing
        'UPGRADE_NOTE: Object CDs may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
        CDs = Nothing
        'UPGRADE_NOTE: Object PVs may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
        PVs = Nothing

        Users = New GReport.GCollectionGCriteria
        CDs = New GReport.GCollectionGCriteria
        PVs = New GReport.GCollectionGCriteria

        SUsers = ""
        SPVs = ""
        SCDs = ""

        ' Commits any cell edit still pending in the grid, so X holds what the user sees.
        List.UpdateData()

        Dim I As Integer
        For I = 0 To nbList - 1

            ' Rows whose value is blank or just "*" are skipped, so they add nothing to any
            ' collection.
            If Not (Trim(X.Value(I, 2)) = "" Or Trim(X.Value(I, 2)) = "*") Then
                ' Each row is passed once per criterion kind, each time with that kind's
                ' collection and string.
                FillColCrit(X.Value(I, 0), X.Value(I, 1), X.Value(I, 2), X.Value(I, 3), GReport.GDeclaration.EReportCriteria.ERCUser, Users, SUsers, False)
                FillColCrit(X.Value(I, 0), X.Value(I, 1), X.Value(I, 2), X.Value(I, 3), GReport.GDeclaration.EReportCriteria.ERCCashDeskModel, PVs, SPVs, False)
                FillColCrit(X.Value(I, 0), X.Value(I, 1), X.Value(I, 2), X.Value(I, 3), GReport.GDeclaration.EReportCriteria.ERCCashDesk, CDs, SCDs, False)
            End If

        Next I

        ' CheckColCrit runs on all three collections after the loop has finished.
        CheckColCrit(Users, SUsers)
        CheckColCrit(PVs, SPVs)
        CheckColCrit(CDs, SCDs)

    End Sub

    ''' <summary>
    ''' Loads the criteria of the model in Report into the three collections, stopping at the first
    ''' kind that fails. The result is not returned, so a failure just leaves the remaining
    ''' collections empty in LoadList.
    ''' </summary>
    Private Sub LoadReport()
        Dim Ok As Boolean = True

        If Ok Then
            Ok = Report.LoadCriteria(GReport.GDeclaration.EReportCriteria.ERCCashDeskModel, PVs)
        End If

        If Ok Then
            Ok = Report.LoadCriteria(GReport.GDeclaration.EReportCriteria.ERCUser, Users)
        End If

        If Ok Then
            Ok = Report.LoadCriteria(GReport.GDeclaration.EReportCriteria.ERCCashDesk, CDs)
        End If

    End Sub

    ''' <summary>
    ''' Writes the model and its criteria between MDB.BeginTransaction and MDB.EndTransaction(Ok).
    ''' Ok is threaded through every step, and the first failure skips all later steps.
    ''' </summary>
    Private Sub SaveData()
        Dim Ok As Boolean = True
        Dim i As Short
        Dim Max As Short

        GGlobal.mdiMainForm.Cursor = Cursors.WaitCursor

        ' The collections are rebuilt from the grid before anything is written.
        InitCollections()

        MDB.BeginTransaction()

        ' For an existing model, the stored criteria are deleted first, so the links added below
        ' replace them instead of adding duplicates.
        If Not Create Then
            Ok = Report.DeleteAllCriteria(False)
        End If

        If Ok Then
            Report.CumulType = lstGrp1.BoundText
            Report.CumulType2 = lstGrp2.BoundText
            Report.CumulType3 = lstGrp3.BoundText
            Report.detail.Value = chkDetail.CheckState = System.Windows.Forms.CheckState.Checked
            Report.Check.Value = chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked

            ' The code keeps at most the last three characters of the frequency, followed by the
            ' unit code. For example, frequency "15" with unit "18" gives "1518", which Load
            ' splits back using the last two characters as the unit.
            Report.CalendarCode.Value = VB.Right(Trim(mskFrqEchantillon.Text), 3) & GComboUniteEchantillon.BoundText

            If Create Then
                Ok = Report.AddNew(False)
            Else
                Ok = Report.Update(False)
            End If

            If Ok Then
                ' The collections are 1-based. Each kind is linked in order: cash desk models,
                ' then users, then cash desks.
                If PVs IsNot Nothing Then
                    Max = PVs.Count
                    i = 1
                    While i <= Max
                        Ok = Report.AddLinkCriteria(GReport.GDeclaration.EReportCriteria.ERCCashDeskModel, PVs(i), GReport.GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not Ok Then
                            Exit While
                        End If
                        i = i + 1
                    End While
                End If
            End If

            If Ok Then
                If Users IsNot Nothing Then
                    Max = Users.Count
                    i = 1
                    While i <= Max
                        Ok = Report.AddLinkCriteria(GReport.GDeclaration.EReportCriteria.ERCUser, Users(i), GReport.GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not Ok Then
                            Exit While
                        End If
                        i = i + 1
                    End While
                End If
            End If

            If Ok Then
                If CDs IsNot Nothing Then
                    Max = CDs.Count
                    i = 1
                    While i <= Max
                        Ok = Report.AddLinkCriteria(GReport.GDeclaration.EReportCriteria.ERCCashDesk, CDs(i), GReport.GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not Ok Then
                            Exit While
                        End If
                        i = i + 1
                    End While
                End If
            End If
        End If
        ' After a successful save the form treats the model as existing, so a later save updates
        ' it instead of adding it again.
        If Ok Then Create = False
        ' The Ok value decides how MDB.EndTransaction handles all the writes above.
        MDB.EndTransaction(Ok)
        ' On failure the dates and the title are left unchanged, and the error text comes from
        ' GA.Error.
        If Not Ok Then
            GGlobal.mdiMainForm.Cursor = Cursors.Default
            GUI.GErrorMessage.Display(UpgradeSupport.GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)
            Exit Sub
        End If

        ' After a successful save, the dates on screen become the global start and end dates.
        GGlobal.UI.StartDate.Value = mskDateDeb.Text
        GGlobal.UI.EndDate.Value = mskDateEnd.Text

        ' The title is rebuilt from the base caption so the model code is not appended a second
        ' time.
        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.ETitle)
        Me.Text = Me.Text & " - " & Report.Code.Value

        GGlobal.mdiMainForm.Cursor = Cursors.Default

    End Sub

    'UPGRADE_WARNING: Event CmdSave.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub CmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSave.Click
        Dim FNewModel As New frmNewModel

        ' A new model first goes through frmNewModel to get its identity, and cancelling there
        ' skips the save. An existing model is saved in place.
        If Create Then
            FNewModel.Report = Report
            FNewModel.RType = GReport.GDeclaration.EReportType.ERTCrowdsBook
            FNewModel.ShowDialog()
            If Not FNewModel.cal Then SaveData()
        Else
            SaveData()
        End If

    End Sub

    'UPGRADE_WARNING: Event List.FetchRowStyle may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub List_FetchRowStyle(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles List.FetchRowStyle
        ' With no rows in X there is nothing to style.
        If X.NumberOfRows = 0 Then Return
        ' Rows with 0 in the equality column are drawn in blue, and all other rows in red.
        If X.Value(e.Row, 1) = 0 Then
            e.CellStyle.ForeColor = System.Drawing.Color.Blue
        Else
            e.CellStyle.ForeColor = System.Drawing.Color.Red
        End If
    End Sub

    'UPGRADE_WARNING: Event List.DoubleClick may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub List_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles List.DoubleClick
        ' Double-click edits the selected row, but only when the grid has rows.
        If nbList > 0 Then cmdEdit_Click(Me, System.EventArgs.Empty)
    End Sub

    'UPGRADE_WARNING: Event cmdPeriod.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub cmdPeriod_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPeriod.Click
        Dim StartDate As New GBasic.GBDate
        Dim EndDate As New GBasic.GBDate
        Dim Cancel As New GBasic.GBBoolean

        ' ShowPeriod fills StartDate and EndDate and sets Cancel. The date fields change only when
        ' the dialog was not cancelled, and their Change events then re-run UpdateContext.
        UpgradeSupport.GUIGeskiGUIGlobal_definst.GUG.ShowPeriod(StartDate, EndDate, Cancel)

        If Not Cancel.Value Then
            mskDateDeb.Text = StartDate.DateFormatString
            mskDateEnd.Text = EndDate.DateFormatString
        End If

    End Sub

    ''' <summary>
    ''' The combo lists the current company's calendars of type ECART. It binds the trimmed code and
    ''' shows the code followed by the label.
    ''' </summary>
    Private Sub LoadGcmbCalendar()
        Dim SSQL As String

        SSQL = "SELECT LTRIM(rtrim(Code)) AS SCode, Code + ' ' + Label AS SLabel"
        SSQL = SSQL & " FROM Calendar"
        SSQL = SSQL & " WHERE CompanyCode=" & GGlobal.UI.company.Code.VBtoSQL
        SSQL = SSQL & " AND Type=" & CInt(GReport.GCriteriaQueries.ECalendarType.ECART)

        GcmbCalendar.DSN = UpgradeSupport.GDataGDGlobal_definst.GD.DSN
        GcmbCalendar.SQL = SSQL
        GcmbCalendar.BoundColumn = "SCode"
        GcmbCalendar.ListField = "SLabel"
    End Sub

    'UPGRADE_WARNING: Event GcmbCalendar.Change may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub GcmbCalendar_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GcmbCalendar.Change
        UpdateContext()
    End Sub
    ''' <summary>
    ''' Applies the form's enabling rules. While no calendar is chosen, the dates and the period
    ''' button are editable and the group option is locked on. Once a calendar is chosen, the dates
    ''' are locked and the group option can be changed. The report, graph and both save buttons are
    ''' enabled only when the period is valid and the frequency is an integer that passes
    ''' ChkFrequency.
    ''' </summary>
    Private Sub UpdateContext()
        Dim ok As Boolean = True

        If frmLoaded Then
            mskDateDeb.GEnabled = GcmbCalendar.BoundText = ""
            mskDateEnd.GEnabled = GcmbCalendar.BoundText = ""
            cmdPeriod.Enabled = GcmbCalendar.BoundText = ""

            chkDetailGroup.Enabled = GcmbCalendar.BoundText <> ""
            ' Forcing the box to Checked fires chkDetailGroup_CheckStateChanged only when the
            ' state actually changes, and that handler calls back here. The second pass sets the
            ' same state and ends the cycle.
            If GcmbCalendar.BoundText = "" Then
                chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked
            End If

            cmdEdit.Enabled = nbList > 0

            ok = ok And UpgradeSupport.GUIGUIGlobal_definst.GU.IsPeriodFieldValid(mskDateDeb.Text, mskDateEnd.Text, lblDeb, lblEnd)

            ' AndAlso makes sure ChkFrequency runs only on a text that is a valid integer, so its
            ' conversion to Short is reached only for integer text. When the frequency is 0,
            ' ChkFrequency shows its warning on every pass.
            ok = ok And UpgradeSupport.GUIGUIGlobal_definst.GU.IsFieldValid(UpgradeSupport.GUIGUIGlobal_definst.GU.IsIntegerFieldValid(mskFrqEchantillon.Text) AndAlso ChkFrequency(), lblEchantillon)

            cmdReport.Enabled = ok
            cmdGraphic.Enabled = ok
            CmdSave.Enabled = ok
            cmdSaveTo.Enabled = ok
        End If


    End Sub

    'UPGRADE_WARNING: Event chkDetailGroup.CheckStateChanged may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub chkDetailGroup_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkDetailGroup.CheckStateChanged

        ' The three grouping lists and the detail box follow the group option. Unchecking the
        ' option also clears the detail box.
        If frmLoaded Then
            lstGrp1.GEnabled = chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked
            lstGrp2.GEnabled = chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked
            lstGrp3.GEnabled = chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked
            chkDetail.Enabled = chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked
            If chkDetailGroup.CheckState = 0 Then
                chkDetail.CheckState = System.Windows.Forms.CheckState.Unchecked
            End If

            UpdateContext()
        End If

    End Sub

    ''' <summary>
    ''' Checks the period, rebuilds the criteria from the grid, then passes everything to
    ''' GReportCrowdsBook.Make and, on success, to Header and Edit. GType selects a graph, and
    ''' EGTNone selects the plain report.
    ''' </summary>
    Private Sub DisplayReport(ByRef GType As GReport.GDeclaration.EGraphicType)
        Dim r As New GReport.GReportCrowdsBook
        Dim StartDate As New GBasic.GBDate
        Dim EndDate As New GBasic.GBDate
        Dim Grp1 As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim Grp2 As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim Grp3 As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim DetailRequired As Boolean
        Dim GroupRequired As Boolean
        Dim title As New GBasic.GBString
        Dim PeriodLabel As GBasic.GBString = Nothing
        Dim ok As Boolean


        Me.Refresh()

        ' Commits a pending grid edit before the dates and criteria are read.
        List.UpdateData()

        StartDate.Value = mskDateDeb.Text
        EndDate.Value = mskDateEnd.Text

        ' Rejects a start before the configured start or an end after the configured end, using
        ' se1. Both comparisons are made to the second.
        If DateDiff(Microsoft.VisualBasic.DateInterval.Second, StartDate.Value, UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.StartDate.Value) > 0 Or _
        DateDiff(Microsoft.VisualBasic.DateInterval.Second, EndDate.Value, UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.EndDate.Value) < 0 Then
            GUI.GErrorMessage.DisplaySingleMessage(se1)
            Exit Sub
        End If

        ' Rejects a start date later than the end date, using se2.
        If DateDiff(Microsoft.VisualBasic.DateInterval.Second, EndDate.Value, StartDate.Value) > 0 Then
            GUI.GErrorMessage.DisplaySingleMessage(se2)
            Exit Sub
        End If

        GGlobal.mdiMainForm.Cursor = Cursors.WaitCursor

        ' Moves the end to the last second of the chosen day so that the whole day is included.
        ' For example, midnight of the end day plus one day, minus one second, gives 23:59:59 of
        ' that same day.
        EndDate.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Day, 1, EndDate.Value)
        EndDate.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Second, -1, EndDate.Value)

        InitCollections()

        DetailRequired = chkDetail.CheckState = System.Windows.Forms.CheckState.Checked
        GroupRequired = chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked

        Grp1 = lstGrp1.BoundText
        Grp2 = lstGrp2.BoundText
        Grp3 = lstGrp3.BoundText

        ' PeriodLabel stays Nothing unless a calendar is chosen. That Nothing is what Make, Header
        ' and Edit receive when no calendar is set.
        If GcmbCalendar.BoundText <> "" Then
            PeriodLabel = New GBasic.GBString
            PeriodLabel.Value = GcmbCalendar.BoundText
        End If

        ok = r.Make(UI.company.Code, Users, PVs, CDs, StartDate, EndDate, PeriodLabel, Grp1, Grp2, Grp3, DetailRequired, GroupRequired, GGlobal.mdiMainForm.MyStatusBar, mskFrqEchantillon.Text, GComboUniteEchantillon.BoundText, mskDateDeb.Text)
        If ok Then
            ' After Make, the end date is set back to the typed value so that Header shows the day
            ' the user entered, not the extended time.
            EndDate.Value = mskDateEnd.Text
            r.Header(UI.company, Users, PVs, CDs, StartDate, EndDate, PeriodLabel)
            ' A custom title is built only when the model has a label and UI.ReportNameFromModel
            ' is set. Otherwise title stays empty.
            If Not Report.Label.Value = "" And UI.ReportNameFromModel Then
                title.Value = Report.Label.Value & " (" & Report.Code.Value & ")"
            End If
            r.Edit(GUI.GReportViewer.DestinationEnum.EWindow, Grp1, Grp2, Grp3, DetailRequired, GroupRequired, title, PeriodLabel, GType, mskFrqEchantillon.Text, GComboUniteEchantillon.BoundText)

            ' Only a successful run stores the dates in UI.
            UI.StartDate.Value = StartDate.Value
            UI.EndDate.Value = EndDate.Value
        End If

        ' The status bar is reset to ready and the cursor restored whether Make succeeded or not.
        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, "")
        GGlobal.mdiMainForm.Cursor = Cursors.Default


        If Not ok Then
            GUI.GErrorMessage.Display(UpgradeSupport.GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Returns True when the frequency and unit fit the period. A frequency of 0 is always refused
    ''' with a warning. Only when booGraph is set are the graph limits checked, in this order: hours
    ''' or minutes over more than two days, minutes over more than one day, more than 90 minutes, or
    ''' more than 8 hours. For example, a two-day period with minutes fails the second rule, while a
    ''' two-day period with 6 hours passes.
    ''' </summary>
    Private Function ChkFrequency(Optional ByRef booGraph As Boolean = False) As Boolean
        Dim Max As Short
        Dim Frequency As Short
        Dim Unite As Short
        Dim title As String
        Dim msg As String

        'Calcul du nombre de jours
        Try
            ' Max counts the days of the period including both ends. For example, a start and end
            ' one day apart give 2. Dates that cannot be parsed return False without any message.
            Max = DateDiff(Microsoft.VisualBasic.DateInterval.Day, CDate(mskDateDeb.Text), CDate(mskDateEnd.Text)) + 1
        Catch ex As Exception
            Return False
        End Try

        Frequency = mskFrqEchantillon.Text

        Unite = CInt(Trim(Str(CDbl(GComboUniteEchantillon.BoundText))))

        ChkFrequency = False

        If Frequency = 0 Then

            msg = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.EMsgFrqUnitEchantillon)
            title = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.ETitle)
            GUI.GMessageBox.Exclamation(msg, title)

        Else

            If booGraph Then
                If Max > 2 And (Unite = GReport.GDeclaration.ECalendarUnite.ECATHours Or Unite = GReport.GDeclaration.ECalendarUnite.ECATMinutes) Then
                    title = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.EMsgQueLesJours)
                    msg = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.ETitle)
                    GUI.GMessageBox.Exclamation(title, msg)
                    ' Focus is moved to the unit combo for the two period-length rules, where
                    ' changing the unit is the way to pass.
                    GComboUniteEchantillon.Focus()
                ElseIf Max > 1 And Unite = GReport.GDeclaration.ECalendarUnite.ECATMinutes Then
                    msg = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.EMsgPasLesMinutes)
                    title = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.ETitle)
                    GUI.GMessageBox.Exclamation(msg, title)
                    GComboUniteEchantillon.Focus()
                ElseIf Unite = GReport.GDeclaration.ECalendarUnite.ECATMinutes And Frequency > 90 Then
                    title = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.EMsgNbMinutes)
                    msg = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.ETitle)
                    GUI.GMessageBox.Exclamation(title, msg)
                ElseIf Unite = GReport.GDeclaration.ECalendarUnite.ECATHours And Frequency > 8 Then
                    msg = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.EMsgNbHeures)
                    title = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBook, ELabel.ETitle)
                    GUI.GMessageBox.Exclamation(msg, title)
                Else
                    ChkFrequency = True
                End If

            Else
                ChkFrequency = True
            End If
        End If

    End Function

    'UPGRADE_WARNING: Event cmdEdit.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click
        ' The row to edit is the one selected in the grid, and its four columns prefill the
        ' dialog.
        Dim Offset As Short

        Offset = List.Bookmark

        Dim Crit As New GReport.GCriteria

        Crit.Criteria.Value = X.Value(Offset, CCRIT)
        Crit.Value.Value = X.Value(Offset, CVALUE)
        ' Equality is read as true only when column 1 holds 0.
        Crit.Egality.Value = X.Value(Offset, CEGAL) = 0
        Crit.Name.Value = X.Value(Offset, CNAME)

        Dim FCriteria As New frmCriteria

        FCriteria.Init(Crit, List.Columns(0).ValueItems)
        FCriteria.ShowDialog()

        ' The row is rewritten only when Crit.Label.Value is true after the dialog closes. The
        ' dialog's own return value is not checked here.
        If Crit.Label.Value Then
            X.Value(Offset, CCRIT) = CLng(Crit.Criteria.Value)
            X.Value(Offset, CEGAL) = CLng(IIf(Crit.Egality.Value, GDeclaration.EEgalCriteria.EEgal, GDeclaration.EEgalCriteria.ENoEgal))
            X.Value(Offset, CVALUE) = Crit.Value.Value
            X.Value(Offset, CNAME) = Crit.Name.Value
            List.Refresh()
        End If

    End Sub

    'UPGRADE_WARNING: Event mskFrqEchantillon.TextChanged may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub mskFrqEchantillon_Change(ByVal Sender As Object, ByVal e As System.EventArgs) Handles mskFrqEchantillon.Change
        ' Frequency edits re-check the form, so the action buttons follow the frequency's
        ' validity.
        UpdateContext()
    End Sub

End Class
