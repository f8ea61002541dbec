' Lets the user set up and run a payment list report from an MDI child form, and save those
' settings as a report model. The user picks a date range or a period calendar, builds a grid of
' selection criteria (criterion code, equal or not equal, value, name), and chooses up to three
' grouping levels. The grid rows live in the matrix X bound to List, with nbList as the row count.
' InitCollections splits the rows into eight typed criteria collections, and both DisplayReport
' and SaveData use them. On load, an existing model is read into Report and its criteria are
' loaded into X before frmLoaded is set. UpdateContext and the detail-group handler do nothing
' until frmLoaded is set.
Option Strict Off
Option Explicit On
Imports C1.Win.C1TrueDBGrid
''' <summary>
''' Each instance adds itself to mdiMainForm.MDIs under its own MDIKey when constructed and removes
''' itself in the Closed handler, so the main form's table lists only open forms.
''' </summary>
Friend Class mdiListPayment
    Inherits GGlobal.AbstractMDIForm

    ''' <summary>
    ''' Report model behind the form: FindReport fills it for an existing model, LoadReport reads
    ''' its criteria, SaveData writes it back, and its Label and Code feed the window title and the
    ''' report title.
    ''' </summary>
    Private Report As New GUIReport
	
	'-----
	'Constantes liées aux libellés
	'-----
	Private Enum ELabel
		''' <summary>
		''' These values are message indexes in group EUIADListPayment used by LoadMessage. Renumbering them
		''' changes which texts appear.
		''' </summary>
		ETitle = 0
		ELClose = 1
		EColCrit = 2
		EColValu = 3
		EcmdNew = 4
		EcmdDelete = 5
		Elblpay = 6
		ElblUsers = 7
		elblpv = 8
		EColName = 9
		ETab1 = 10
		ETab2 = 11
		EcmdReport = 12
		EFraDates = 13
		EDateDeb = 14
		EDateFin = 15
		E1 = 16
		E2 = 17
		esave = 18
		EchkDetail = 19
		ElblCalendar = 20
		EchkDetailGroup = 21
		EcmdGraphic = 22
		EcmdSaveTo = 23
	End Enum
	'-----
	'Constantes liées aux colonnes des listes
	'-----
	Private Const CCRIT As Short = 0
	''' <summary>
	''' CCRIT, CEGAL, CVALUE and CNAME index the four columns of both X and List. Column CEGAL holds
	''' the equality code, and FetchRowStyle and cmdEdit read 0 there as "equal".
	''' </summary>
	Private Const CEGAL As Short = 1
	Private Const CVALUE As Short = 2
	Private Const CNAME As Short = 3
	
	'-----
	'Propriétés privées du formulaire
	'------
	
	'Nombre de ligne de la liste
	Private nbList As Short
	
	'Chaînes de caractères pour le chargement
	Private SLoad As String
	Private sHalfLoad As String
	Dim nbrcomp As Short
	
	'Collection des critères de type "Caisse" sélectionnés
	Private shifts As GReport.GCollectionGCriteria
	
	'Collection des critères de type "Caissier" sélectionnés
	Private Users As GReport.GCollectionGCriteria
	
	'Collection des critères de type "caisse" sélectionnés
	Private CDs As GReport.GCollectionGCriteria
	
	'Collection des critères de type "Point de ventes" sélectionnés
	Private PVs As GReport.GCollectionGCriteria
	
	'Collection des critères de type "type de règlement" sélectionnés
	Private Pays As GReport.GCollectionGCriteria
	
	'Collection des critères de type "contrat/client" sélectionnés
	Private CCS As GReport.GCollectionGCriteria
	
	'Collection de critères de type "type opération" sélectionnés
	Private OperationTypes As GReport.GCollectionGCriteria
	
	'Collection des critères de type "Références externes" sélectionnés
	Private ExternalRefs As GReport.GCollectionGCriteria
	
	'Chaínes de caractères concaténées
	Private sShifts As String
	''' <summary>
	''' Text companions of the eight collections: InitCollections empties them, FillColCrit builds
	''' them up row by row, and CheckColCrit receives each collection with its string.
	''' </summary>
	Private SUsers As String
	Private SPVs As String
	Private SCDs As String
	Private SPays As String
	Private SCCS As String
	Private SOperationTypes As String
	Private SExternalRefs As String
	
	'Clé d'identification du formulaire
	Private MDIKey As String
	
	''' <summary>
	''' Rows are criteria, and columns follow CCRIT..CNAME. nbList must match the number of rows,
	''' because the add, delete, edit and InitCollections loops index X with it.
	''' </summary>
	Private X As New GUI.GXArray 'Matrice contenant les données de la grille
	Private nbrpay As Short
	Private nbrUser As Short
	Private nbrPV As Short
	Private nbrCD As Short
	''' <summary>
	''' Message E1, shown by DisplayReport when the chosen period falls outside the company period.
	''' </summary>
	Private se1 As String
	''' <summary>
	''' Message E2, shown by DisplayReport when the start date is after the end date.
	''' </summary>
	Private se2 As String
	''' <summary>
	''' Stays False while Load fills the controls, so Change and CheckStateChanged events raised
	''' during loading do not run UpdateContext or the detail-group logic early.
	''' </summary>
	Dim frmLoaded As Boolean

    ''' <summary>
    ''' MdiParent is set before the main form is shown and before the form registers itself, so the
    ''' form already belongs to its container when it enters the MDIs table.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Cet appel est requis par le Concepteur Windows Form.
        InitializeComponent()

        'Positionnement du formulaire par rapport au mainform
        Me.MdiParent = GGlobal.mdiMainForm

        GGlobal.mdiMainForm.Show()

        'Initialisation de la table MDIs
        Form_Initialize_Renamed()

    End Sub

    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    'Click sur le bouton "Close"
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        ' Closing raises the Closed event, whose handler removes the form from MDIs and closes the
        ' calendar combo.
        Close()
    End Sub
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    'Click sur le bouton "Graphique"
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    Private Sub cmdGraphic_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGraphic.Click
        ' The chart dialog is modal, and its GType property reports the chart chosen.
        Dim frm As New frmGraphic
        Dim GType As GReport.GDeclaration.EGraphicType
	
        ' The wait cursor covers both the dialog and the report build, and is reset at the end in
        ' every case.
        Me.Cursor = Cursors.WaitCursor
	
        frm.ShowDialog()
        GType = frm.GType
	
        ' EGTNone means the dialog was closed without choosing a chart, so no report is
        ' built.
        If GType <> GReport.GDeclaration.EGraphicType.EGTNone Then
            DisplayReport(GType)
        End If
	
        Me.Cursor = Cursors.Default
	
    End Sub
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    'Click sur le bouton "Enregistrer sous"
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    Private Sub CmdSaveTo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSaveTo.Click
        ' Unlike CmdSave, this always opens the model dialog, prefilled with the current RCode and
        ' RLabel, so the settings can be stored under another code.
        Dim frmNewModel As New frmNewModel
	
        frmNewModel.Report = Report
        frmNewModel.RType = GDeclaration.EReportType.ERTListPayment
        frmNewModel.RDefaultCode = RCode.Value
        frmNewModel.RDefaultLabel = RLabel.Value
        frmNewModel.ShowDialog()
        ' When frmNewModel.cal is set, the save is dropped. Otherwise the dialog's Create decides
        ' whether SaveData adds a new model or updates the existing one.
        If frmNewModel.cal Then Exit Sub
        Create = frmNewModel.Create
        SaveData()
	
    End Sub
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    'Activation de la fenêtre
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    Private Sub mdiListPayment_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        ' The start date gets focus, and the base form receives the report and chart button clicks
        ' as callbacks through HandleShowReport.
        mskDateDeb.Focus()
        HandleShowReport(AddressOf cmdReport.PerformClick, AddressOf cmdGraphic.PerformClick)
    End Sub
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    ' Initialisation des variables de la fenêtre
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    Private Sub Form_Initialize_Renamed()
	
        ' Str puts a leading space before a positive number and Trim removes it, so key 5 becomes
        ' "5".
        MDIKey = Trim(Str(mdiMainForm.MDIKey))
	
        'Entre le formulaire dans la table des MDIs ouverts
        mdiMainForm.MDIs.Add(Me, MDIKey)
	
        'Incrémentation de la clé
        mdiMainForm.MDIKey = mdiMainForm.MDIKey + 1
	
    End Sub
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    ' Chargement du formulaire
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    Private Sub mdiListPayment_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Load order matters: the controls are filled first, then FindReport overwrites them for
        ' an existing model, and LoadList must run after FindReport because LoadReport reads
        ' criteria from Report.
        frmLoaded = False

        GGlobal.mdiMainForm.Cursor = Cursors.WaitCursor

        'Centre le formulaire par rapport au MDI
        GGlobal.mdiMainForm.CenterMDI(Me)

        ' The dates start from the last period remembered in UI.StartDate/EndDate, which
        ' DisplayReport and SaveData update.
        mskDateDeb.Text = UI.StartDate.DateFormatString
        mskDateEnd.Text = UI.EndDate.DateFormatString

        LoadGcmbCalendar()

        LoadMessage()

        LoadGRPList()

        InitList()

        If Not Create Then
            ' FindReport looks up the model by company, report type and RCode, and fills Report.
            ' The calendar, detail flags and the three group codes are then copied from it into
            ' the controls.
            MGUIAccount.FindReport(UI.company.Code, GDeclaration.EReportType.ERTListPayment, RCode, Report)
            GcmbCalendar.BoundText = Report.CalendarCode.Value
            chkDetailGroup.CheckState = IIf(Report.Check.Value, Windows.Forms.CheckState.Checked, Windows.Forms.CheckState.Unchecked)
            lstGrp1.BoundText = CStr(Report.CumulType)
            lstGrp2.BoundText = CStr(Report.CumulType2)
            lstGrp3.BoundText = CStr(Report.CumulType3)
            chkDetail.CheckState = IIf(Report.detail.Value, Windows.Forms.CheckState.Checked, Windows.Forms.CheckState.Unchecked)
            Me.Text = Me.Text & " - " & Report.Code.Value
        End If

        ' Builds the criteria grid: empty for a new model, or loaded from Report's saved criteria
        ' for an existing one.
        LoadList()

        frmLoaded = True

        ' Runs once after frmLoaded is True so the enabled states reflect the loaded values. Calls
        ' made during loading returned at once.
        UpdateContext()

        GGlobal.mdiMainForm.Cursor = Cursors.Default

    End Sub
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    ' Fermeture du formulaire
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    Private Sub mdiListPayment_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
	
        'Enlève le formulaire de la table des MDIs ouverts
        mdiMainForm.MDIs.Remove(MDIKey)
        ' Closes the calendar combo, whose DSN and SQL were set in LoadGcmbCalendar.
        GcmbCalendar.GConnectClose()
	
    End Sub
	
    ''' <summary>
    ''' Every caption comes from group EUIADListPayment by ELabel index, except cmdEdit, which uses
    ''' a global message. se1 and se2 are stored here for later error display rather than shown.
    ''' </summary>
    Private Sub LoadMessage()

        cmdNew.Text = MMessage.FindMessage(EUIAccountDomain.EUIADListPayment, ELabel.EcmdNew)
        cmdDelete.Text = MMessage.FindMessage(EUIAccountDomain.EUIADListPayment, ELabel.EcmdDelete)
        Me.Text = MMessage.FindMessage(EUIAccountDomain.EUIADListPayment, ELabel.ETitle) 'Liste des règlements
        cmdClose.Text = MMessage.FindMessage(EUIAccountDomain.EUIADListPayment, ELabel.ELClose)
        SSTab1.TabPages.Item(0).Text = MMessage.FindMessage(EUIAccountDomain.EUIADListPayment, ELabel.ETab1) 'Critère de sélection
        SSTab1.TabPages.Item(1).Text = MMessage.FindMessage(EUIAccountDomain.EUIADListPayment, ELabel.ETab2) 'Critère de regroupement
        cmdReport.Text = MMessage.FindMessage(EUIAccountDomain.EUIADListPayment, ELabel.EcmdReport)
        cmdGraphic.Text = MMessage.FindMessage(EUIAccountDomain.EUIADListPayment, ELabel.EcmdGraphic)
        fraDate.Text = MMessage.FindMessage(EUIAccountDomain.EUIADListPayment, ELabel.EFraDates)
        lblDeb.Text = MMessage.FindMessage(EUIAccountDomain.EUIADListPayment, ELabel.EDateDeb)
        lblEnd.Text = MMessage.FindMessage(EUIAccountDomain.EUIADListPayment, ELabel.EDateFin)
        se1 = MMessage.FindMessage(EUIAccountDomain.EUIADListPayment, ELabel.E1)
        se2 = MMessage.FindMessage(EUIAccountDomain.EUIADListPayment, ELabel.E2)
        CmdSave.Text = MMessage.FindMessage(EUIAccountDomain.EUIADListPayment, ELabel.esave)
        chkDetail.Text = MMessage.FindMessage(EUIAccountDomain.EUIADListPayment, ELabel.EchkDetail)
        ' Only the CCRIT, CVALUE and CNAME columns get captions here; column CEGAL gets none.
        List.Columns(CCRIT).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADListPayment, ELabel.EColCrit)
        List.Columns(CVALUE).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADListPayment, ELabel.EColValu)
        List.Columns(CNAME).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADListPayment, ELabel.EColName)
        lblCalendar.Text = MMessage.FindMessage(EUIAccountDomain.EUIADListPayment, ELabel.ElblCalendar)
        chkDetailGroup.Text = MMessage.FindMessage(EUIAccountDomain.EUIADListPayment, ELabel.EchkDetailGroup)
        CmdSaveTo.Text = MMessage.FindMessage(EUIAccountDomain.EUIADListPayment, ELabel.EcmdSaveTo)
        cmdEdit.Text = UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EEdit)

    End Sub
    ''' <summary>
    ''' Recreates all eight collections, fills them from Report for an existing model, sizes X to
    ''' their total, then copies them into X in a fixed order. Example: 2 shifts and 1 user give a
    ''' total of 3, rows 0-1 hold the shifts, row 2 holds the user, and nbList ends at 3.
    ''' </summary>
    Private Sub LoadList()

        'Initialisation des collections
        shifts = New GReport.GCollectionGCriteria
        Users = New GReport.GCollectionGCriteria
        CDs = New GReport.GCollectionGCriteria
        PVs = New GReport.GCollectionGCriteria
        Pays = New GReport.GCollectionGCriteria
        CCS = New GReport.GCollectionGCriteria
        OperationTypes = New GReport.GCollectionGCriteria
        ExternalRefs = New GReport.GCollectionGCriteria

        'Chargement des données
        If Not Create Then
            LoadReport()
        End If

        'Chargement de la liste
        nbList = CShort(shifts.Count + Users.Count + PVs.Count + CDs.Count + Pays.Count + CCS.Count + OperationTypes.Count + ExternalRefs.Count)

        ' Rows run from 0 to nbList - 1, and columns from 0 to 3 match CCRIT..CNAME.
        X.Redim(0, nbList - 1, 0, 3)

        ' LoadCriteria takes nbList as the next free row and advances it, so it restarts at 0 and
        ' ends as the row count that cmdDelete and later handlers use.
        nbList = 0

        'Charge les caisses
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCShift, shifts)

        'Charge les caissiers
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCUser, Users)

        'Charge les points de ventes
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCCashDeskModel, PVs)

        'Charge les caisses
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCCashDesk, CDs)

        'Charge les contrats/clients
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCContractCustomer, CCS)

        'Charge les types de règlement
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCPaymentType, Pays)

        'Charge les types d'opération
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCOperationType, OperationTypes)

        'Charge les références externes
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCExternalref, ExternalRefs)

        ' Delete is only possible when at least one row was loaded.
        cmdDelete.Enabled = nbList <> 0

        X.BindToGrid(List)

    End Sub
	
    ''' <summary>
    ''' The three lists share one domain and start at code 8. DisplayReport later reads their
    ''' BoundText as grouping codes, and SaveData stores them as bytes.
    ''' </summary>
    Private Sub LoadGRPList()
	
        lstGrp1.Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
        lstGrp1.DatabaseName = UI.MDataBaseName
        ' All three lists share domain EUIADListPaymentGrpCriteria with a default of 8. For an existing model, Load then
        ' replaces that default with the saved group codes.
        lstGrp1.Domain = EUIAccountDomain.EUIADListPaymentGrpCriteria
        lstGrp1.BoundText = 8
	
        lstGrp2.Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
        lstGrp2.DatabaseName = UI.MDataBaseName
        lstGrp2.Domain = EUIAccountDomain.EUIADListPaymentGrpCriteria
        lstGrp2.BoundText = 8
	
        lstGrp3.Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
        lstGrp3.DatabaseName = UI.MDataBaseName
        lstGrp3.Domain = EUIAccountDomain.EUIADListPaymentGrpCriteria
        lstGrp3.BoundText = 8

    End Sub

    ''' <summary>
    ''' Any date edit revalidates the period, which decides whether the report and chart buttons are
    ''' enabled.
    ''' </summary>
    Private Sub mskDateDeb_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateDeb.Change
        UpdateContext()
    End Sub

    Private Sub mskDateEnd_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateEnd.Change
        UpdateContext()
    End Sub

    Private Sub cmdReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReport.Click
        ' Passing EGTNone asks for the tabular report instead of a chart.
        DisplayReport(GReport.GDeclaration.EGraphicType.EGTNone)
    End Sub

    Private Sub InitList()
        With List.Columns(CCRIT).ValueItems
            Dim vi As ValueItem
            ' The code stored in column CCRIT is also the message index in group EUIADReportCriteria. With
            ' Translate set, a code missing from this list appears raw in the grid.
            vi = New ValueItem : vi.Value = CStr(19) : vi.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 19)
            .Values.Add(vi)
            vi = New ValueItem : vi.Value = CStr(1) : vi.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 1)
            .Values.Add(vi)
            vi = New ValueItem : vi.Value = CStr(2) : vi.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 2)
            .Values.Add(vi)
            vi = New ValueItem : vi.Value = CStr(3) : vi.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 3)
            .Values.Add(vi)
            vi = New ValueItem : vi.Value = CStr(7) : vi.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 7)
            .Values.Add(vi)
            vi = New ValueItem : vi.Value = CStr(8) : vi.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 8)
            .Values.Add(vi)
            vi = New ValueItem : vi.Value = CStr(23) : vi.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 23)
            .Values.Add(vi)
            vi = New ValueItem : vi.Value = CStr(44) : vi.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 44)
            .Values.Add(vi)
            .Translate = True
        End With
        ' Equality codes 0 and 1 are shown through EUIADEgalCriteria texts. Rows with 0 are drawn
        ' blue and others red in FetchRowStyle.
        With List.Columns(CEGAL).ValueItems
            Dim vi As ValueItem
            vi = New ValueItem : vi.Value = CStr(0) : vi.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, 0)
            .Values.Add(vi)
            vi = New ValueItem : vi.Value = CStr(1) : vi.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, 1)
            .Values.Add(vi)
            .Translate = True
        End With
    End Sub

    Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
        Dim frm As frmCriteria
        Dim criteria As GReport.GCriteria
	
        'Crée le critère à initialiser
        criteria = New GReport.GCriteria
        ' Code 7 is one of the criterion codes listed in InitList, so the dialog opens on a value
        ' the grid can display.
        criteria.Criteria.Value = CStr(7) 'Critère par défaut "Caisse"
        criteria.Egality.Value = True 'Egal par défaut
        criteria.Value.Value = String.Empty
        criteria.Name.Value = String.Empty
	
        'Crée le formulaire de critère associé
        frm = New frmCriteria
        ' The dialog receives the criterion, the criterion value list and the current period, so a
        ' cancelled dialog leaves the grid untouched.
        InitFrmCriteriaForDate(criteria, frm)
	
        'Affiche le formulaire de critère
        If frm.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
	
        'Met à jour la liste avec les informations issues du critère
        nbList = nbList + 1
        If nbList <> 1 Then
            ' Commits any edit still pending in the grid into X before the row insert changes X.
            List.UpdateData()
            X.Insert(1, nbList - 1)
        Else
            X.Redim(0, nbList - 1, 0, 3)
        End If
        X.Value(nbList - 1, 0) = CLng(criteria.Criteria.Value)
        ' The dialog's Boolean Egality is stored as the EEgal/ENoEgal code in column CEGAL, the
        ' column that FetchRowStyle and cmdEdit read.
        X.Value(nbList - 1, 1) = CLng(IIf(criteria.Egality.Value, GDeclaration.EEgalCriteria.EEgal, GDeclaration.EEgalCriteria.ENoEgal))
        X.Value(nbList - 1, 2) = criteria.Value.Value
        X.Value(nbList - 1, 3) = criteria.Name.Value

        ' Selects the new last row so a following Edit or Delete applies to it.
        List.Bookmark = nbList - 1
        List.Refresh()
        cmdDelete.Enabled = True
	
        UpdateContext()
    End Sub
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    'Suppression d'un critère
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        Dim currentRow As Short
        Dim ret As Microsoft.VisualBasic.MsgBoxResult
	
        ' Any runtime error jumps to LocalError at the end, so the handler stops without a message
        ' and without calling UpdateContext.
        On Error GoTo LocalError
	
        If nbList = 0 Then Exit Sub
	
        'Récupère le numéro de la ligne à effacer
        currentRow = CShort(List.Bookmark)
	
        'Demande confirmation
        ret = GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete)
        If ret <> Microsoft.VisualBasic.MsgBoxResult.Yes Then Exit Sub
	
        'Efface de la grille
        nbList = nbList - 1
        ' Pending grid edits are committed before the delete only when rows will remain.
        If nbList <> 0 Then List.UpdateData()
        X.Delete(1, currentRow)
	
        ' The selection moves to the previous row, or stays at 0. Example: deleting row 2 of 3
        ' selects row 1, and deleting row 0 selects the new row 0.
        If nbList > 0 Then
            If currentRow > 0 Then
                List.Bookmark = currentRow - 1
            Else
                List.Bookmark = 0
            End If
        End If
        List.Refresh()
	
        If nbList = 0 Then cmdDelete.Enabled = False
	
        UpdateContext()
	
LocalError: 
	
    End Sub
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    'Constitution des collections de critères à partir de la grille
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    Private Sub InitCollections()
	
        'Initialisation des collections
        shifts = New GReport.GCollectionGCriteria
        Users = New GReport.GCollectionGCriteria
        CDs = New GReport.GCollectionGCriteria
        PVs = New GReport.GCollectionGCriteria
        Pays = New GReport.GCollectionGCriteria
        CCS = New GReport.GCollectionGCriteria
        OperationTypes = New GReport.GCollectionGCriteria
        ExternalRefs = New GReport.GCollectionGCriteria
	
        'Initialisation des chaînes de caractères
        sShifts = String.Empty
        SUsers = String.Empty
        SPVs = String.Empty
        SCDs = String.Empty
        SPays = String.Empty
        SCCS = String.Empty
        SOperationTypes = String.Empty
        SExternalRefs = String.Empty
	
        ' Commits any cell still being edited into X, so the loop reads what the user typed.
        List.UpdateData()
        For y As Integer = 0 To nbList - 1
            ' Rows with a blank value or "*" are skipped and add nothing to any collection.
            If Trim(CStr(X.Value(y, CVALUE))) = String.Empty Or Trim(CStr(X.Value(y, CVALUE))) = "*" Then GoTo NextRow
            'Ajoute un critère de type "Caisse"
            GGlobal.FillColCrit(CType(CInt(X.Value(y, CCRIT)), GDeclaration.EReportCriteria), CType(CInt(X.Value(y, CEGAL)), GDeclaration.EEgalCriteria), CStr(X.Value(y, CVALUE)), CStr(X.Value(y, CNAME)), GDeclaration.EReportCriteria.ERCShift, shifts, sShifts, False)
	
            'Ajoute un critère de type "Caissier"
            GGlobal.FillColCrit(CType(CInt(X.Value(y, CCRIT)), GDeclaration.EReportCriteria), CType(CInt(X.Value(y, CEGAL)), GDeclaration.EEgalCriteria), CStr(X.Value(y, CVALUE)), CStr(X.Value(y, CNAME)), GDeclaration.EReportCriteria.ERCUser, Users, SUsers, False)
	
            'Ajoute un critère de type "Point de vente"
            GGlobal.FillColCrit(CType(CInt(X.Value(y, CCRIT)), GDeclaration.EReportCriteria), CType(CInt(X.Value(y, CEGAL)), GDeclaration.EEgalCriteria), CStr(X.Value(y, CVALUE)), CStr(X.Value(y, CNAME)), GDeclaration.EReportCriteria.ERCCashDeskModel, PVs, SPVs, False)
	
            'Ajoute un critère de type "Caisse"
            GGlobal.FillColCrit(CType(CInt(X.Value(y, CCRIT)), GDeclaration.EReportCriteria), CType(CInt(X.Value(y, CEGAL)), GDeclaration.EEgalCriteria), CStr(X.Value(y, CVALUE)), CStr(X.Value(y, CNAME)), GDeclaration.EReportCriteria.ERCCashDesk, CDs, SCDs, False)
	
            'Ajoute un critère de type "Type de reglement"
            GGlobal.FillColCrit(CType(CInt(X.Value(y, CCRIT)), GDeclaration.EReportCriteria), CType(CInt(X.Value(y, CEGAL)), GDeclaration.EEgalCriteria), CStr(X.Value(y, CVALUE)), CStr(X.Value(y, CNAME)), GDeclaration.EReportCriteria.ERCPaymentType, Pays, SPays, False)
	
            'Ajoute un critère de type "Contrat/client"
            GGlobal.FillColCrit(CType(CInt(X.Value(y, CCRIT)), GDeclaration.EReportCriteria), CType(CInt(X.Value(y, CEGAL)), GDeclaration.EEgalCriteria), CStr(X.Value(y, CVALUE)), CStr(X.Value(y, CNAME)), GDeclaration.EReportCriteria.ERCContractCustomer, CCS, SCCS, False)
	
            'Ajoute un critère de type "type d'opération"
            GGlobal.FillColCrit(CType(CInt(X.Value(y, CCRIT)), GDeclaration.EReportCriteria), CType(CInt(X.Value(y, CEGAL)), GDeclaration.EEgalCriteria), CStr(X.Value(y, CVALUE)), CStr(X.Value(y, CNAME)), GDeclaration.EReportCriteria.ERCOperationType, OperationTypes, SOperationTypes, False)
	
            'Ajoute un critère de type "Références externes"
            GGlobal.FillColCrit(CType(CInt(X.Value(y, CCRIT)), GDeclaration.EReportCriteria), CType(CInt(X.Value(y, CEGAL)), GDeclaration.EEgalCriteria), CStr(X.Value(y, CVALUE)), CStr(X.Value(y, CNAME)), GDeclaration.EReportCriteria.ERCExternalref, ExternalRefs, SExternalRefs, False)
NextRow:
        Next 
	
        'Vérifie les collections
        GGlobal.CheckColCrit(Pays, SPays)
        GGlobal.CheckColCrit(shifts, sShifts)
        GGlobal.CheckColCrit(Users, SUsers)
        GGlobal.CheckColCrit(PVs, SPVs)
        GGlobal.CheckColCrit(CDs, SCDs)
        GGlobal.CheckColCrit(CCS, SCCS)
        GGlobal.CheckColCrit(OperationTypes, SOperationTypes)
        GGlobal.CheckColCrit(ExternalRefs, SExternalRefs)

    End Sub
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    'Chargement du report
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    Private Sub LoadReport()

        ' Loads the saved criteria of Report into the eight collections. The chain stops at the
        ' first LoadCriteria that returns False, leaving the later collections as LoadList created
        ' them.
        Dim ok As Boolean

        'INITIALISATION DES LISTES
        ok = True

        If ok Then ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCShift, shifts)
        If ok Then ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCashDeskModel, PVs)
        If ok Then ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCUser, Users)
        If ok Then ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCashDesk, CDs)
        If ok Then ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCPaymentType, Pays)
        If ok Then ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCContractCustomer, CCS)
        If ok Then ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCOperationType, OperationTypes)
        If ok Then ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCExternalref, ExternalRefs)

    End Sub
	
    ''' <summary>
    ''' A model still in creation first gets its code and label from frmNewModel, and stops if that
    ''' dialog sets cal. An existing model is saved directly.
    ''' </summary>
    Private Sub CmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSave.Click
        Dim frmNewModel As New frmNewModel
	
        If Create Then
            frmNewModel.Report = Report
            frmNewModel.RType = GDeclaration.EReportType.ERTListPayment
            frmNewModel.ShowDialog()
            If frmNewModel.cal Then Exit Sub
        End If
        SaveData()
	
    End Sub

    Private Sub List_FetchRowStyle(sender As Object, e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles List.FetchRowStyle
        ' The style event can fire with an empty matrix, so reading column 1 is skipped when X has
        ' no rows.
        If X.NumberOfRows = 0 Then
            Exit Sub
        End If
        ' Equality code 0 is drawn blue, and any other code red.
        If X.Value(e.Row, 1) = 0 Then
            e.CellStyle.ForeColor = System.Drawing.Color.Blue
        Else
            e.CellStyle.ForeColor = System.Drawing.Color.Red
        End If
    End Sub
    Private Sub List_DoubleClick(sender As Object, e As System.EventArgs) Handles List.DoubleClick
        ' Double-click edits the selected row, but only when the grid has rows.
        If nbList > 0 Then cmdEdit_Click(Me, EventArgs.Empty)
    End Sub

    Private Sub cmdPeriod_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPeriod.Click
	
        Dim StartD As New GBasic.GBDate
        Dim EndD As New GBasic.GBDate
        Dim cancel As New GBasic.GBBoolean
        ' ShowPeriod fills StartD, EndD and cancel by reference.
        UpgradeSupport.GUIGeskiGUIGlobal_definst.GUG.ShowPeriod(StartD, EndD, cancel)
	
        If cancel.Value Then Exit Sub
	
        ' Writing the mask text raises the Change handlers, which rerun UpdateContext.
        mskDateDeb.Text = StartD.DateFormatString
        mskDateEnd.Text = EndD.DateFormatString
	
    End Sub
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    'Chargement du combo Calendrier
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    Private Sub LoadGcmbCalendar()
	
        ' Lists only period-type calendars of the current company. SCode is the trimmed code bound
        ' to BoundText, and SLabel shows the code followed by the label.
        Dim sql As String
	
        sql = "SELECT LTRIM(rtrim(Code)) as SCode, code + ' ' + Label as SLabel"
        sql = sql & " FROM Calendar"
        ' VBtoSQLEgal supplies the comparison text for the company code.
        sql = sql & " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal
        sql = sql & " AND Type=" & CStr(GDeclaration.ECalendarType.ECTPeriod)
	
        GcmbCalendar.DSN = UpgradeSupport.GDataGDGlobal_definst.GD.DSN
        GcmbCalendar.SQL = sql
        GcmbCalendar.BoundColumn = "SCode"
        GcmbCalendar.ListField = "SLabel"
	
    End Sub
	
    Private Sub GcmbCalendar_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GcmbCalendar.Change
        UpdateContext()
    End Sub
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    'Met à jour l'écran en fonction des données saisies
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    Private Sub UpdateContext()
        ' Skipped until Load has finished.
        If frmLoaded = False Then Exit Sub

        ' A chosen calendar replaces the date range: the date fields and the period button are
        ' disabled, and the detail-group box becomes available.
        mskDateDeb.GEnabled = (GcmbCalendar.BoundText = String.Empty)
        mskDateEnd.GEnabled = (GcmbCalendar.BoundText = String.Empty)
        cmdPeriod.Enabled = (GcmbCalendar.BoundText = String.Empty)
        chkDetailGroup.Enabled = (GcmbCalendar.BoundText <> String.Empty)
        ' With no calendar, detail grouping is forced on and the box is disabled.
        If (GcmbCalendar.BoundText = String.Empty) Then chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked

        ' Report and chart are enabled only when IsPeriodFieldValid accepts both date texts. This
        ' check also runs when a calendar is chosen, so DisplayReport's CDate calls get valid
        ' text.
        cmdReport.Enabled = UpgradeSupport.GUIGUIGlobal_definst.GU.IsPeriodFieldValid(mskDateDeb.Text, mskDateEnd.Text, CType(lblDeb, System.Windows.Forms.Control), CType(lblEnd, System.Windows.Forms.Control))
        cmdGraphic.Enabled = cmdReport.Enabled

        ' Edit needs a selected row, so it follows the row count.
        cmdEdit.Enabled = nbList > 0

    End Sub
	
    ''' <summary>
    ''' The three group lists and the detail box are enabled only while detail grouping is checked,
    ''' and unchecking it also clears detail.
    ''' </summary>
    Private Sub chkDetailGroup_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkDetailGroup.CheckStateChanged
        If frmLoaded = False Then Exit Sub

        lstGrp1.GEnabled = chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked
        lstGrp2.GEnabled = chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked
        lstGrp3.GEnabled = chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked
        chkDetail.Enabled = chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked
        If chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Unchecked Then chkDetail.CheckState = System.Windows.Forms.CheckState.Unchecked

        UpdateContext()
    End Sub

    ''' <summary>
    ''' Checks the period against the company period, builds a GReportListPayment from the grid's
    ''' criteria and grouping options, then displays it as a table or as the chosen chart. On
    ''' success it remembers the period in UI.StartDate/EndDate.
    ''' </summary>
    Private Sub DisplayReport(ByRef GType As GReport.GDeclaration.EGraphicType)
        Dim ReportListPayment As GReport.GReportListPayment
        Dim StartDate As GBasic.GBDate
        Dim EndDate As GBasic.GBDate
        Dim cumul As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim cumul2 As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim cumul3 As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim detail As Boolean
        Dim detailGroup As Boolean
        Dim title As GBasic.GBString = New GBasic.GBString()
        Dim calendarCode As GBasic.GBString = Nothing
	
        Dim ret As Boolean
        Me.Refresh()
        ' Commits any pending grid edit into X before InitCollections reads it.
        List.UpdateData()
	
        'Détermine les dates de début et fin
        StartDate = New GBasic.GBDate(CDate(mskDateDeb.Text))
        EndDate = New GBasic.GBDate(CDate(mskDateEnd.Text))
	
        'Vérifie la cohérence des périodes fournies par rapport à la période de l'entreprise
        If DateDiff(Microsoft.VisualBasic.DateInterval.Second, StartDate.Value, UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.StartDate.Value) > 0 Or (DateDiff(Microsoft.VisualBasic.DateInterval.Second, EndDate.Value, UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.EndDate.Value) < 0) Then
            GUI.GErrorMessage.DisplaySingleMessage(se1)
            Exit Sub
        End If
	
        'Vérifie la cohérence de la période
        If DateDiff(Microsoft.VisualBasic.DateInterval.Second, EndDate.Value, StartDate.Value) > 0 Then
            GUI.GErrorMessage.DisplaySingleMessage(se2)
            Exit Sub
        End If
	
        Me.Cursor = Cursors.WaitCursor
	
        'Ajustement de la date de fin
        EndDate.Value = DateAdd(DateInterval.Day, 1, EndDate.Value)
        EndDate.Value = DateAdd(DateInterval.Second, -1, EndDate.Value)
	
        'Initialisation des collections
        InitCollections()
	
        'Cumul
        detail = (chkDetail.CheckState = System.Windows.Forms.CheckState.Checked)
	
        'DetailGroup
        detailGroup = (chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked)
	
        'Critères de regroupements
        cumul = CShort(lstGrp1.BoundText)
        cumul2 = CShort(lstGrp2.BoundText)
        cumul3 = CShort(lstGrp3.BoundText)
	
        'Collecte le calendrier
        If GcmbCalendar.BoundText <> String.Empty Then
            calendarCode = New GBasic.GBString(GcmbCalendar.BoundText)
        End If
	
        'Crée le report
        ReportListPayment = New GReport.GReportListPayment
        ' Make receives the collections in a different order than they appear in the grid, and the
        ' status bar for progress.
        ret = ReportListPayment.Make(UI.company.Code, Pays, shifts, Users, PVs, CDs, CCS, OperationTypes, ExternalRefs, StartDate, EndDate, calendarCode, cumul, cumul2, cumul3, detail, detailGroup, mdiMainForm.MyStatusBar)
	
        'Edite le report et met à jour les informations d'utilisation
        If ret Then
            ' The header shows the typed end date rather than the 23:59:59 value used for the
            ' query, and that same date is what gets remembered below.
            EndDate.Value = CDate(mskDateEnd.Text)
            ReportListPayment.Header(UI.company, shifts, Users, PVs, CDs, Pays, CCS, OperationTypes, ExternalRefs, StartDate, EndDate, calendarCode)
            ' Without a model label, or when UI.ReportNameFromModel is off, title stays an empty
            ' GBString.
            If Report.Label.Value <> String.Empty And UI.ReportNameFromModel Then
                title.Value = Report.Label.Value & " (" & Report.Code.Value & ")"
            End If
            ReportListPayment.Edit(GUI.GReportViewer.DestinationEnum.EWindow, cumul, cumul2, cumul3, detail, detailGroup, title, calendarCode, GType)
            ' Stored only after a successful report, so the next form opened starts from this
            ' period.
            UI.StartDate.Value = StartDate.Value
            UI.EndDate.Value = EndDate.Value
        End If
	
        'Fin de la création du report
        mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
	
        'Fin du traitement
        Me.Cursor = Cursors.Default
	
        If Not ret Then GUI.GErrorMessage.Display(UpgradeSupport.GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)
	
    End Sub
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    'Sauvegarde des données du report
    '----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------
    Private Sub SaveData()
        Dim Cpt As Short
        Dim ret As Boolean
	
        ret = True
	
        'Initialisation du pointeur sur la souris
        GGlobal.mdiMainForm.Cursor = Cursors.WaitCursor
	
        'Initialisation des collections
        InitCollections()
	
        ' Everything up to EndTransaction shares this transaction.
        MDB.BeginTransaction()
	
        'Efface les lignes du report
        If Not Create Then ret = Report.DeleteAllCriteria(False)
	
        If ret Then
            'Met à jour les informations communes au report
            Report.CumulType = CByte(CShort(lstGrp1.BoundText))
            Report.CumulType2 = CByte(CShort(lstGrp2.BoundText))
            Report.CumulType3 = CByte(CShort(lstGrp3.BoundText))
            Report.detail.Value = (chkDetail.CheckState = System.Windows.Forms.CheckState.Checked)
            Report.Check.Value = (chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked)
            ' An empty BoundText is stored when no calendar is chosen, and Load restores it the
            ' same way.
            Report.CalendarCode.Value = GcmbCalendar.BoundText
		
            'Crée le CR en base
            If Create Then
                ret = Report.AddNew(False)
            Else 'Met le CR à jour en base
                ret = Report.Update(False)
            End If
		
            'Crée les caisses
            If ret AndAlso Not shifts Is Nothing Then
                ' Collections are 1-based here, so the loop runs from 1 to Count.
                For Cpt = 1 To shifts.Count
                    ret = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCShift, shifts.Item(Cpt), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ret Then Exit For
                Next Cpt
            End If
		
            'Crée les points de vente
            If ret AndAlso Not PVs Is Nothing Then
                For Cpt = 1 To PVs.Count
                    ret = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCashDeskModel, PVs.Item(Cpt), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ret Then Exit For
                Next Cpt
            End If
		
            'Crée les caissiers
            If ret AndAlso Not Users Is Nothing Then
                For Cpt = 1 To Users.Count
                    ret = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCUser, Users.Item(Cpt), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ret Then Exit For
                Next Cpt
            End If
		
            'Crée les caisses
            If ret AndAlso Not CDs Is Nothing Then
                For Cpt = 1 To CDs.Count
                    ret = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCashDesk, CDs.Item(Cpt), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ret Then Exit For
                Next Cpt
            End If
		
            'Crée les types de règlement
            If ret AndAlso Not Pays Is Nothing Then
                For Cpt = 1 To Pays.Count
                    ret = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCPaymentType, Pays.Item(Cpt), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ret Then Exit For
                Next Cpt
            End If
		
            'Crée les contrats/clients
            If ret AndAlso Not CCS Is Nothing Then
                For Cpt = 1 To CCS.Count
                    ret = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCContractCustomer, CCS.Item(Cpt), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ret Then Exit For
                Next Cpt
            End If
		
            'Crée les références externes
            If ret AndAlso Not ExternalRefs Is Nothing Then
                For Cpt = 1 To ExternalRefs.Count
                    ret = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCExternalref, ExternalRefs.Item(Cpt), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ret Then Exit For
                Next Cpt
            End If
        End If
        'Crée les types d'opérations
        If ret AndAlso Not OperationTypes Is Nothing Then
            ' This block sits outside the If ret block above, but its own ret check keeps it from
            ' running after an earlier failure.
            For Cpt = 1 To OperationTypes.Count
                ret = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCOperationType, OperationTypes.Item(Cpt), GDeclaration.ECriteriaType.ECTGeneral, False)
                If Not ret Then Exit For
            Next Cpt
        End If
	
        'Le report n'est plus en création : il est créé
        If ret Then Create = False
	
        ' ret tells EndTransaction whether every step succeeded. On failure the cursor is restored
        ' and GA.Error is shown before leaving.
        MDB.EndTransaction(ret)
        If Not ret Then
            GGlobal.mdiMainForm.Cursor = Cursors.Default
            GUI.GErrorMessage.Display(UpgradeSupport.GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)
            Exit Sub
        End If
	
        'Met à jour les informations de la barre de statut (les dernières dates d'impression)
        If IsDate(mskDateDeb.Text) And IsDate(mskDateEnd.Text) Then
            UI.StartDate.Value = CDate(mskDateDeb.Text)
            UI.EndDate.Value = CDate(mskDateEnd.Text)
        End If
	
        ' The title is rebuilt from the base message so repeated saves do not stack code suffixes.
        Me.Text = MMessage.FindMessage(EUIAccountDomain.EUIADListPayment, ELabel.ETitle)
        Me.Text = Me.Text & " - " & Report.Code.Value
	
        'Initialisation du pointeur sur la souris
        GGlobal.mdiMainForm.Cursor = Cursors.Default
	
    End Sub
	
    ''' <summary>
    ''' Loads the selected row into a GCriteria and opens the criterion dialog. The row is
    ''' overwritten only when criteria.Label converts to True after the dialog.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click
        Dim currentRow As Short
        Dim criteria As GReport.GCriteria
        Dim frm As frmCriteria
	
        'Récupère le numéro de la ligne à éditer
        currentRow = CShort(List.Bookmark)
	
        'Crée le critère à éditer
        criteria = New GReport.GCriteria
        criteria.Criteria.Value = CStr(X.Value(currentRow, 0))
        criteria.Value.Value = CStr(X.Value(currentRow, 2))
        ' Column CEGAL holds 0 for "equal", which becomes Egality True.
        criteria.Egality.Value = (X.Value(currentRow, 1) = 0)
        criteria.Name.Value = CStr(X.Value(currentRow, 3))
	
        'Crée le formulaire de critère associé
        frm = New frmCriteria
        InitFrmCriteriaForDate(criteria, frm)
	
        'Affiche le formulaire de critère
        frm.ShowDialog()
	
        ' Label on the returned criterion is used as the flag that decides whether the row is
        ' written back.
        If CBool(criteria.Label.Value) Then
            'Met à jour la liste avec les informations issues du critère
            X.Value(currentRow, 0) = CLng(criteria.Criteria.Value)
            X.Value(currentRow, 1) = CLng(IIf(criteria.Egality.Value, GDeclaration.EEgalCriteria.EEgal, GDeclaration.EEgalCriteria.ENoEgal))
            X.Value(currentRow, 2) = criteria.Value.Value
            X.Value(currentRow, 3) = criteria.Name.Value
	
            List.Refresh()
        End If
	
    End Sub
    ''' <summary>
    ''' Gives the criterion dialog a period: the typed dates if valid, otherwise the remembered UI
    ''' dates. The start is cut to midnight and the end extended to the last second of its day.
    ''' Example: 15/01 becomes 15/01 00:00:00 to 15/01 23:59:59.
    ''' </summary>
    Private Sub InitFrmCriteriaForDate(criteria As GReport.GCriteria, ByRef frmCriteria As frmCriteria)
        Dim beginningDate As GBasic.GBDate = New GBasic.GBDate(CDate(IIf(IsDate(mskDateDeb.Text), mskDateDeb.Text, UI.StartDate.Value)).Date)
        Dim endDate As GBasic.GBDate = New GBasic.GBDate(CDate(IIf(IsDate(mskDateEnd.Text), mskDateEnd.Text, UI.EndDate.Value)).Date.AddDays(1).AddSeconds(-1))
        frmCriteria.Init(criteria, List.Columns(CCRIT).ValueItems, beginningDate, endDate)
    End Sub

End Class
