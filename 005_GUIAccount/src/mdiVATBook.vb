' Edits and runs a VAT book report model as an MDI child form. The user sets a period or a
' calendar, up to three grouping levels, two detail options and a grid of selection criteria; each
' grid row holds a criterion type, an equal or different code, a value, a name and, for contract
' types only, a code. Load fills the lookup lists; for a saved model (Create False) FindReport and
' LoadReport then read it into one criteria collection per type, and LoadList writes those
' collections as rows of X, which it binds to the List grid. cmdNew, cmdEdit and cmdDelete change
' those rows and keep nbList equal to their count, and before any run or save InitCollections
' rebuilds every collection from the grid. DisplayReport passes the collections to GReportVATBook,
' SaveData writes them in one transaction, and frmLoaded holds back UpdateContext and the grouping
' checkbox handler until Load has finished.
Partial Friend Class mdiVATBook
Inherits GGlobal.AbstractMDIForm

	'---------------------------------------------------------
	' Gestion du livre de TVA et Annexe
	'---------------------------------------------------------
    Private Enum ELabel
        ''' <summary>
        ''' Each value is a message number in group EUIADVATBook passed to MMessage.FindMessage in LoadMessage
        ''' and SaveData, not a position, so values may skip and must match the message table.
        ''' </summary>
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
        E1 = 16
        E2 = 17
        EcmdSave = 18
        EchkDetail = 19
        ElblCalendar = 20
        EchkDetailGroup = 21
        EcmdGraphic = 22
        EcmdSaveTo = 23
    End Enum
    ''' <summary>
    ''' Holds the saved model being edited. Load fills it through FindReport when Create is False,
    ''' LoadReport reads its criteria, SaveData rewrites its settings and criteria, and
    ''' DisplayReport uses its Label and Code for the report name; both save buttons also hand this
    ''' same instance to frmNewModel.
    ''' </summary>
    Private Report As New GUIReport
    ''' <summary>
    ''' Key under which this form is stored in mdiMainForm.MDIs. It is set once in
    ''' Form_Initialize_Renamed and used again by Closed to remove the entry, so it must not change
    ''' while the form is open.
    ''' </summary>
    Private MDIKey As String
    ''' <summary>
    ''' LoadList binds X to the List grid with BindToGrid. Every handler reads and writes its cells
    ''' by row index and by the column constants below, while nbList tracks how many rows are in
    ''' use.
    ''' </summary>
    Private X As New GUI.GXArray
    ''' <summary>
    ''' Column layout of each criteria row. CCRIT holds the criterion type code and CEGAL holds 0
    ''' for equal or 1 for different, as LoadList writes and cmdEdit reads it. CVALUE holds the
    ''' value shown in the grid and CNAME the name, while CCODE holds the contract type code, filled
    ''' only on ERCContractType rows and left empty on all others.
    ''' </summary>
    Private Const CCRIT As Short = 0
    Private Const CEGAL As Short = 1
    Private Const CVALUE As Short = 2
    Private Const CNAME As Short = 3
    Private Const CCODE As Short = 4
    ''' <summary>
    ''' Number of criteria rows in use. cmdNew adds one, cmdDelete removes one and LoadList
    ''' recomputes it. InitCollections loops over rows 0 to nbList - 1, and UpdateContext and
    ''' List_DoubleClick allow editing only when it is above zero.
    ''' </summary>
    Private nbList As Short
    Private SLoad As String
    Private SHalfLoad As String
    ''' <summary>
    ''' Row count returned by the Company query in LoadList; when it is exactly 1, the company list
    ''' is disabled.
    ''' </summary>
    Private nbrcomp As Short
    Private nbrUser As Short
    Private nbrPV As Short
    Private nbrCD As Short
    ''' <summary>
    ''' Error texts fetched in LoadMessage from messages E1 and E2. DisplayReport shows se1 when the
    ''' period falls outside the configured start and end dates, and se2 when the start date is
    ''' after the end date.
    ''' </summary>
    Private se1 As String
    Private se2 As String
    Private companys As GBasic.GBString
    ''' <summary>
    ''' One criteria collection per criterion type. LoadList creates them and LoadReport fills them
    ''' from a saved model. InitCollections replaces each one with a new collection and refills it
    ''' from the grid before every run or save, so they match the grid only right after that call.
    ''' </summary>
    Private Stats As GReport.GCollectionGCriteria
    Private shifts As GReport.GCollectionGCriteria
    Private Users As GReport.GCollectionGCriteria
    Private CDs As GReport.GCollectionGCriteria
    Private PVs As GReport.GCollectionGCriteria
    Private Tickets As GReport.GCollectionGCriteria
    Private ProductTypes As GReport.GCollectionGCriteria
    Private CustomerTypes As GReport.GCollectionGCriteria
    Private Units As GReport.GCollectionGCriteria
    Private Validities As GReport.GCollectionGCriteria
    Private Types As GReport.GCollectionGCriteria
    Private Accs As GReport.GCollectionGCriteria
    Private PGs As GReport.GCollectionGCriteria
    Private CCS As GReport.GCollectionGCriteria
    Private TCCS As GReport.GCollectionGCriteria
    Private TCS As GReport.GCollectionGCriteria
    Private CS As GReport.GCollectionGCriteria
    Private VATs As GReport.GCollectionGCriteria
    Private OperationTypes As GReport.GCollectionGCriteria
    ''' <summary>
    ''' Strings that InitCollections clears and then passes, together with each collection, to
    ''' FillColCrit and CheckColCrit. Only SCompanys, to which the company list text is appended,
    ''' reaches the report header in DisplayReport.
    ''' </summary>
    Private SCompanys As String
    Private SStats As String
    Private sShifts As String
    Private SUsers As String
    Private SPVs As String
    Private SCDs As String
    Private STickets As String
    Private SProductTypes As String
    Private SCustomerTypes As String
    Private SUnits As String
    Private SValidities As String
    Private SAccs As String
    Private STypes As String
    Private SPGs As String
    Private SCCS As String
    Private STCCS As String
    Private STCS As String
    Private SCS As String
    Private SVATs As String
    Private SOperationTypes As String
    ''' <summary>
    ''' False while Load fills the controls. UpdateContext and chkDetailGroup_CheckStateChanged do
    ''' nothing until it turns True at the end of Load, so change events raised during that filling
    ''' don't toggle controls halfway through.
    ''' </summary>
    Private frmLoaded As Boolean

    ''' <summary>
    ''' The form becomes a child of mdiMainForm, which is shown first. Form_Initialize_Renamed then
    ''' adds the form to mdiMainForm.MDIs, so every instance is registered from construction on,
    ''' before Load runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Me.MdiParent = mdiMainForm
        mdiMainForm.Show()
        Form_Initialize_Renamed()
    End Sub

	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub
    ''' <summary>
    ''' Opens the chart type dialog modally and draws only if a type was chosen. This handler sets
    ''' the wait cursor on this form around the dialog and the run, while DisplayReport itself sets
    ''' and resets the main form's cursor.
    ''' </summary>
    Private Sub cmdGraphic_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGraphic.Click
        Dim frmG As New frmGraphic
        Dim GType As GReport.GDeclaration.EGraphicType

        Me.Cursor = Cursors.WaitCursor
        frmG.ShowDialog()
        ' Si un type de graphique a été choisit
        ' alors on l'affiche
        GType = frmG.GType
        ' Any type but EGTNone draws a chart. cmdReport passes EGTNone for the table view.
        If GType <> GReport.GDeclaration.EGraphicType.EGTNone Then DisplayReport(GType)
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Adds one criteria row from frmCriteria. The dialog starts on a ticket criterion with
    ''' equality and an empty value and name, and receives the current period through
    ''' InitFrmCriteriaForDate. Nothing changes unless the dialog closes with OK.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
        ' Sélection d'un nouveau critère
        Dim cr As New GReport.GCriteria

        cr.Criteria.Value = CStr(GDeclaration.EReportCriteria.ERCTicket)
        cr.Egality.Value = True
        cr.Value.Value = String.Empty
        cr.Name.Value = String.Empty

        Dim frmC As New frmCriteria
        ' Init the frmcriteria
        InitFrmCriteriaForDate(cr, frmC)

        ' For the first row, X goes through Redim with the same 0 to 4 column bounds that LoadList
        ' uses. For later rows, pending grid edits are first pushed back with UpdateData and
        ' X.Insert is then called. Either way, the new row is filled at index nbList - 1, the last
        ' one.
        If frmC.ShowDialog = DialogResult.OK Then
            nbList = nbList + 1
            If nbList <> 1 Then
                List.UpdateData()
                ' Insert an element in the collection
                X.Insert(1, nbList - 1)
            Else
                X.Redim(0, nbList - 1, 0, 4)
            End If
            ' fill the GXArray with the Staus List
            X.Value(nbList - 1, 0) = CLng(cr.Criteria.Value)
            ' Equality is stored as the EEgal or ENoEgal code. cmdEdit and List_FetchRowStyle
            ' compare this code with 0.
            X.Value(nbList - 1, 1) = CLng(IIf(cr.Egality.Value, GDeclaration.EEgalCriteria.EEgal, GDeclaration.EEgalCriteria.ENoEgal))
            X.Value(nbList - 1, 3) = cr.Name.Value
            ' Contract type rows keep the selected code in CCODE (column 4) and show
            ' GetContractTypeLabels of that code in CVALUE (column 2). Every other criterion shows
            ' its value directly and leaves CCODE empty, which is the layout InitCollections and
            ' cmdEdit read.
            If CLng(cr.Criteria.Value) <> GDeclaration.EReportCriteria.ERCContractType Then
                X.Value(nbList - 1, 2) = cr.Value.Value
                X.Value(nbList - 1, 4) = String.Empty
            Else
                X.Value(nbList - 1, 4) = cr.Value.Value
                X.Value(nbList - 1, 2) = GetContractTypeLabels(cr.Value.Value)
            End If
            ' The new row becomes the current one and cmdDelete is enabled. UpdateContext then
            ' enables cmdEdit, because nbList is now above zero.
            List.Bookmark = CType(nbList - 1, Short)
            List.Refresh()
            cmdDelete.Enabled = True
            Call UpdateContext()
        End If
    End Sub
    ''' <summary>
    ''' Removes the current row after a confirmation. Any runtime error jumps to eError at the end,
    ''' and the handler then returns without a message.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        ' Destruction d'un critère
        On Error GoTo eError
        ' The row to delete is taken from the grid's Bookmark before the confirmation box is
        ' shown.
        Dim selectedrow As Short = CType(List.Bookmark, Short)

        If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then
            nbList = nbList - 1
            ' Pending grid edits are pushed into X only while rows remain after the decrement.
            ' When the last row goes, nbList is 0 and this call is skipped.
            If nbList <> 0 Then List.UpdateData()
            X.Delete(1, selectedrow)
            ' Selection moves to the row above the deleted one, or stays at 0 when the first row
            ' was removed. Example: with rows 0 to 3 and row 2 deleted, the bookmark becomes 1;
            ' with row 0 deleted, it stays 0.
            If nbList > 0 Then
                If selectedrow > 0 Then
                    List.Bookmark = selectedrow - 1
                Else
                    List.Bookmark = 0
                End If
            End If
            List.Refresh()
            If nbList = 0 Then cmdDelete.Enabled = False
        End If
        ' Runs even when the user answers No, where it only re-evaluates which buttons are
        ' enabled.
        Call UpdateContext()
eError:
    End Sub
    ''' <summary>
    ''' For a new model (Create True), frmNewModel first collects the model's identity on Report,
    ''' and SaveData runs only when the dialog's cal flag is False. An existing model is saved
    ''' straight away. On success SaveData sets Create to False, so a second click updates the model
    ''' instead of creating another one.
    ''' </summary>
    Private Sub CmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSave.Click
        ' Editer la table
        Dim frmNewModel As New frmNewModel

        If Me.Create Then
            frmNewModel.Report = Me.Report
            frmNewModel.RType = GDeclaration.EReportType.ERTVATBook
            frmNewModel.ShowDialog()
            If Not frmNewModel.cal Then Call SaveData()
        Else
            Me.SaveData()
        End If
    End Sub
    ''' <summary>
    ''' Always opens frmNewModel prefilled with the current code and label. It then copies the
    ''' dialog's Create flag into the form before saving, so the dialog decides whether SaveData
    ''' adds a new model or updates the existing one. Nothing is saved when cal is True.
    ''' </summary>
    Private Sub CmdSaveTo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSaveTo.Click
        Dim frmNewModel As New frmNewModel

        frmNewModel.Report = Me.Report
        frmNewModel.RType = GDeclaration.EReportType.ERTVATBook
        frmNewModel.RDefaultCode = Me.RCode.Value
        frmNewModel.RDefaultLabel = Me.RLabel.Value
        frmNewModel.ShowDialog()
        If Not frmNewModel.cal Then
            Me.Create = frmNewModel.Create
            SaveData()
        End If
    End Sub

    Private Sub mdiVATBook_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        ' Focus goes to the start date each time the form is activated, not only when it is first
        ' shown.
        Me.mskDateDeb.Focus()
        ' Mise à jour du flag pour lancer les tâches différées
        ' (génération des rapports et des graphiques)
        MyBase.HandleShowReport(AddressOf Me.cmdReport.PerformClick, _
                                AddressOf Me.cmdGraphic.PerformClick)

	End Sub

    ''' <summary>
    ''' Registers the form under the current value of mdiMainForm.MDIKey and then increments that
    ''' counter, so each instance gets a distinct key. Closed removes the entry with the same key.
    ''' </summary>
    Private Sub Form_Initialize_Renamed()
        ' Str puts a leading space before a positive number, which Trim removes: a counter of 7
        ' gives the key "7".
        MDIKey = Trim(Str(mdiMainForm.MDIKey))
        mdiMainForm.MDIs.Add(Me, MDIKey, Nothing, Nothing)
        mdiMainForm.MDIKey = mdiMainForm.MDIKey + 1
    End Sub

    ''' <summary>
    ''' Order matters here. The calendar list, labels, grouping lists and grid value items are set
    ''' up before a saved model's values are bound to them, and LoadList runs last so the company
    ''' list and criteria rows see the loaded Report. frmLoaded stays False until everything is in
    ''' place, and a single UpdateContext then sets the enabled states.
    ''' </summary>
    Private Sub mdiVATBook_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        frmLoaded = False
        mdiMainForm.Cursor = Cursors.WaitCursor

        ' centre the form
        mdiMainForm.CenterMDI(Me)

        ' Initialisation of the dates
        Me.mskDateDeb.Text = UI.StartDate.DateFormatString
        ' Both masks start from the period in UI.StartDate and UI.EndDate, which DisplayReport and
        ' SaveData update after a successful run or save.
        Me.mskDateEnd.Text = UI.EndDate.DateFormatString

        ' on affiche les étiquettes du formulaire
        ' dans la bonne langue
        LoadGcmbCalendar()
        LoadMessage()

        ' Chargement des GRP
        LoadGRPList()
        ' Initialisation de la liste
        Call InitList()

        ' For a saved model, FindReport fills Report from the current company, the VAT book type
        ' and RCode. Its stored calendar, detail flags and three grouping levels then replace the
        ' defaults set by LoadGRPList; Report.Check holds the group detail flag and Report.detail
        ' the document detail flag, as SaveData writes them.
        If Not Me.Create Then
            Call MGUIAccount.FindReport(UI.company.Code, _
                GDeclaration.EReportType.ERTVATBook, Me.RCode, Me.Report)
            Me.GcmbCalendar.BoundText = Me.Report.CalendarCode.Value
            Me.chkDetail.CheckState = IIf(Report.detail.Value, System.Windows.Forms.CheckState.Checked, _
                                                                System.Windows.Forms.CheckState.Unchecked)
            Me.chkDetailGroup.CheckState = IIf(Report.Check.Value, System.Windows.Forms.CheckState.Checked, _
                                                                System.Windows.Forms.CheckState.Unchecked)
            ' These grouping codes were written as Short values by SaveData, and they are bound
            ' back to the lists as text.
            Me.lstGrp1.BoundText = Report.CumulType
            Me.lstGrp2.BoundText = Report.CumulType2
            Me.lstGrp3.BoundText = Report.CumulType3
            ' The model code is appended to the translated title, in the same format SaveData
            ' applies after a save.
            Me.Text = Me.Text & " - " & Report.Code.Value
        Else
            ' A new model starts without document detail; chkDetailGroup keeps its designer state
            ' until UpdateContext runs at the end of Load.
            chkDetail.CheckState = CheckState.Unchecked
        End If
        ' Chargement de la liste des critères
        LoadList()
        frmLoaded = True
        Call UpdateContext()

        mdiMainForm.Cursor = Cursors.Default

    End Sub
    ''' <summary>
    ''' The four list connections are closed under On Error Resume Next, so a failure in one doesn't
    ''' skip the others. Error handling is restored before the form is removed from
    ''' mdiMainForm.MDIs, so a failing removal raises normally.
    ''' </summary>
    Private Sub mdiVATBook_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        On Error Resume Next
        lstGrp1.GConnectClose()
        lstGrp2.GConnectClose()
        lstGrp3.GConnectClose()
        GcmbCalendar.GConnectClose()

        On Error GoTo 0
        mdiMainForm.MDIs.Remove(MDIKey)

    End Sub
    ''' <summary>
    ''' Every text comes from group EUIADVATBook by ELabel number, except cmdEdit, which takes a
    ''' global message. se1 and se2 are fetched here but only shown later by DisplayReport.
    ''' </summary>
    Private Sub LoadMessage()
        ' on affiche le libellé de la langue dans les boutons d'option
        Me.Text = MMessage.FindMessage(EUIAccountDomain.EUIADVATBook, ELabel.ETitle) ' "Livre de TVA et annexe"
        cmdClose.Text = MMessage.FindMessage(EUIAccountDomain.EUIADVATBook, ELabel.ELClose)  ' "&Fermer"
        lblexp.Text = MMessage.FindMessage(EUIAccountDomain.EUIADVATBook, ELabel.Elblexp) ' "Compte de"

        ' SSTab1.
        SSTab1.TabPages(0).Text = MMessage.FindMessage(EUIAccountDomain.EUIADVATBook, ELabel.ETab1) ' "&Critères de sélection"
        SSTab1.TabPages(1).Text = MMessage.FindMessage(EUIAccountDomain.EUIADVATBook, ELabel.ETab2) ' "Critères de re&groupement"

        cmdReport.Text = MMessage.FindMessage(EUIAccountDomain.EUIADVATBook, ELabel.EcmdReport) ' "E&xécuter"
        CmdSave.Text = MMessage.FindMessage(EUIAccountDomain.EUIADVATBook, ELabel.EcmdSave) ' "&Editer la table"

        fraDate.Text = MMessage.FindMessage(EUIAccountDomain.EUIADVATBook, ELabel.EFraDates) '"Dates d'application"
        lblDeb.Text = MMessage.FindMessage(EUIAccountDomain.EUIADVATBook, ELabel.EDateDeb) ' "Début :"
        lblEnd.Text = MMessage.FindMessage(EUIAccountDomain.EUIADVATBook, ELabel.EDateFin) ' "Fin :"
        se1 = MMessage.FindMessage(EUIAccountDomain.EUIADVATBook, ELabel.E1)
        se2 = MMessage.FindMessage(EUIAccountDomain.EUIADVATBook, ELabel.E2)

        'Headers of list
        List.Columns(CCRIT).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADVATBook, ELabel.EColCrit)
        List.Columns(CVALUE).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADVATBook, ELabel.EColvalue)
        List.Columns(CNAME).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADVATBook, ELabel.EColName)
        chkDetail.Text = MMessage.FindMessage(EUIAccountDomain.EUIADVATBook, ELabel.EchkDetail) ' "&Détailler les pièces"

        cmdNew.Text = MMessage.FindMessage(EUIAccountDomain.EUIADVATBook, ELabel.EcmdNew) '"Critères"
        cmdDelete.Text = MMessage.FindMessage(EUIAccountDomain.EUIADVATBook, ELabel.EcmdSup) '"Supprimer"

        lblCalendar.Text = MMessage.FindMessage(EUIAccountDomain.EUIADVATBook, ELabel.ElblCalendar) ' calendrier
        chkDetailGroup.Text = MMessage.FindMessage(EUIAccountDomain.EUIADVATBook, ELabel.EchkDetailGroup) ' Detailler par groupe
        CmdSaveTo.Text = MMessage.FindMessage(EUIAccountDomain.EUIADVATBook, ELabel.EcmdSaveTo) ' Enregistrer sous
        cmdEdit.Text = GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EEdit)

        cmdGraphic.Text = MMessage.FindMessage(EUIAccountDomain.EUIADVATBook, ELabel.EcmdGraphic)

    End Sub
    ''' <summary>
    ''' Rebuilds the criteria grid from the collections. It creates empty collections, fills them
    ''' from the saved model when Create is False, and counts all their items to size X. It then
    ''' writes the rows and binds X to List, so for a new model every collection is empty and the
    ''' grid starts with no rows.
    ''' </summary>
    Private Sub LoadList()

        Dim lstcmd As String

        Dim rs As GBasic.GMDBResultSet = Nothing

        ' En attendant de pouvoir libeller une exp dans plusieurs langues, on deroute
        ' le libelle du compte a exp vers le label compte
        ' Libellé du compte Exp
        companys = New GBasic.GBString
        ' companys starts empty and LoadReport may set it to the saved company code. SaveData
        ' later skips the company criterion when this value is empty.
        companys.Value = String.Empty

        ' Créations des collections de critères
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
        PGs = New GReport.GCollectionGCriteria
        CCS = New GReport.GCollectionGCriteria
        TCCS = New GReport.GCollectionGCriteria
        TCS = New GReport.GCollectionGCriteria
        CS = New GReport.GCollectionGCriteria
        VATs = New GReport.GCollectionGCriteria
        OperationTypes = New GReport.GCollectionGCriteria

        ' Chargement du compte associé au rapport
        If Not Me.Create Then LoadReport()

        ' Recherche des exploitants ayant un USer Status
        lstcmd = " Select ltrim(rtrim(Code)) as CCode,Name"
        ' The query feeds the company drop-down, with the trimmed code as bound value and the name
        ' as text. It is also run once here, only to count its rows into nbrcomp.
        lstcmd = lstcmd & " from Company "
        lstcmd = lstcmd & " order by Code,Name"

        Me.lstExp.DSN = GDataGDGlobal_definst.GD.DSN
        Me.lstExp.SQL = lstcmd
        Me.lstExp.BoundColumn = "CCode"
        Me.lstExp.ListField = "Name"

        GDataGDGlobal_definst.GD.ExecuteQueryWithResult(lstcmd, rs, nbrcomp)
        ' With a single company there is nothing to choose, so the list is disabled and keeps the
        ' value bound below.
        If nbrcomp = 1 Then lstExp.GEnabled = False

        ' Si on est en chargement les informations
        ' du rapport sont dans le tableau
        If Create Then
            ' A new model starts on the current company. A saved model shows the company read by
            ' LoadReport, or nothing when the model stored none.
            lstExp.BoundText = UI.company.Code.Value
        Else
            lstExp.BoundText = companys.Value
        End If

        ' Création d'un tableau des paramètres
        nbList = 0

        ' Calcul du nombre de ligne du tableau
        nbList = CType(Stats.Count _
                           + shifts.Count _
                           + Users.Count _
                           + PVs.Count _
                           + CDs.Count _
                           + Tickets.Count _
                           + Units.Count _
                           + ProductTypes.Count _
                           + CustomerTypes.Count _
                           + Validities.Count _
                           + Accs.Count _
                           + Types.Count _
                           + PGs.Count _
                           + CCS.Count _
                           + TCCS.Count _
                           + TCS.Count _
                           + CS.Count _
                           + VATs.Count _
                           + OperationTypes.Count, Short)
        ' Réinitialisation du tableau
        X.Redim(0, nbList - 1, 0, 4)

        ' nbList is reset to 0 before the LoadCriteria calls. The contract type loop below starts
        ' at whatever value nbList holds after those calls.
        nbList = 0
        LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCShift, shifts)
        LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCUser, Users)
        LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCCashDeskModel, PVs)
        LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCCashDesk, CDs)
        LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCTicket, Tickets)
        LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCProductType, ProductTypes)
        LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCCustomerType, CustomerTypes)
        LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCUnit, Units)
        LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCValidity, Validities)
        LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCGRPTicketAcc, Accs)
        LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCGRPTicketType, Types)
        LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCPriceGroup, PGs)
        LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCContractCustomer, CCS)
        LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCContractCustomerType, TCCS)
        LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCContract, CS)
        LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCStatGroup, Stats)
        LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCVATRate, VATs)
        LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCOperationType, OperationTypes)

        ' Initialize the type of contract
        Dim inc As Short
        ' Contract type rows are written here rather than through LoadCriteria, because they need
        ' the CCODE column and a label built by GetContractTypeLabels. Collection items are
        ' 1-based while rows are 0-based, hence inc - nbList + 1. Example: if nbList is 3 and TCS
        ' holds 2 items, rows 3 and 4 get items 1 and 2, the loop leaves inc at 5 and nbList
        ' becomes 5; with an empty TCS the loop is skipped, inc stays 3 and nbList is unchanged.
        For inc = nbList To nbList + TCS.Count - 1
            X.Value(inc, 0) = CLng(GDeclaration.EReportCriteria.ERCContractType)
            ' Equality is coded 0 and difference 1, matching the two value items of grid column 1.
            If TCS(inc - nbList + 1).Egality.Value Then
                X.Value(inc, 1) = 0L
            Else
                X.Value(inc, 1) = 1L
            End If
            X.Value(inc, 3) = TCS(inc - nbList + 1).Name.Value
            X.Value(inc, 4) = TCS(inc - nbList + 1).Value.Value
            X.Value(inc, 2) = GetContractTypeLabels(TCS(inc - nbList + 1).Value.Value)
        Next inc
        nbList = inc
        ' Delete is enabled only when rows exist; UpdateContext applies the same rule to cmdEdit.
        cmdDelete.Enabled = (nbList > 0)

        ' Binding de la grille et du tableau
        X.BindToGrid(List)

    End Sub
    ''' <summary>
    ''' Reads each criterion type of the saved model into its collection through
    ''' Report.LoadCriteria, as a chain. Once a call returns False, every later type is skipped and
    ''' its collection stays empty. The company criterion goes through a temporary collection, and
    ''' only its first item's value is kept in companys.
    ''' </summary>
    Private Sub LoadReport()
        ' Chargement du rapport----------------------------------------
        Dim i As Boolean
        Dim collComp As GReport.GCollectionGCriteria

        ' Chargement des critères de sélection
        ' Exploitants
        i = True
        If i Then
            collComp = New GReport.GCollectionGCriteria
            i = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCompany, collComp)
            ' AndAlso keeps Item(1) from being read when the model has no company criterion.
            If i AndAlso collComp.Count <> 0 Then companys.Value = collComp.Item(1).Value.Value
        End If

        ' User status
        If i Then i = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCShift, shifts)


        ' Points de vente
        If i Then i = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCashDeskModel, PVs)

        ' Utilisateurs
        If i Then i = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCUser, Users)

        ' Classes statistiques
        If i Then i = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCStatGroup, Stats)

        ' Caisses
        If i Then i = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCashDesk, CDs)

        ' Tickets
        If i Then i = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCTicket, Tickets)

        ' Type de produit
        If i Then i = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCProductType, ProductTypes)

        ' Type de client
        If i Then i = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCustomerType, CustomerTypes)

        ' Unité de perception
        If i Then i = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCUnit, Units)

        ' Validités
        If i Then i = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCValidity, Validities)

        ' Comptes CGT billets
        If i Then i = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCGRPTicketAcc, Accs)

        ' Type tickets
        If i Then i = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCGRPTicketType, Types)

        ' Groupe de vente
        If i Then i = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCPriceGroup, PGs)

        ' Client de contrat
        If i Then i = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCContractCustomer, CCS)

        ' Type de client de contrat
        If i Then i = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCContractCustomerType, TCCS)

        ' Type de contrat
        If i Then i = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCContractType, TCS)

        ' Contrats
        If i Then i = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCContract, CS)

        ' Taux de TVA
        If i Then i = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCVATRate, VATs)

        ' type d'opération
        If i Then i = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCOperationType, OperationTypes)


    End Sub
    Private Sub LoadGRPList()
        ' All three lists use the same VAT book domain and start on ESBGNone. A saved model
        ' replaces these values in Load.
        lstGrp1.DatabaseName = UI.MDataBaseName
        ' The bound texts of these lists must be numeric codes, because DisplayReport casts them
        ' to ESaleBookGrpCriteria and SaveData casts them to Short.
        lstGrp1.Language = GBasicGBGlobal_definst.GB.Language
        lstGrp1.Domain = EUIAccountDomain.EUIADVATBookGrpCriteria
        lstGrp1.BoundText = GReport.GDeclaration.ESaleBookGrpCriteria.ESBGNone  ' default value

        lstGrp2.DatabaseName = UI.MDataBaseName
        lstGrp2.Language = GBasicGBGlobal_definst.GB.Language
        lstGrp2.Domain = EUIAccountDomain.EUIADVATBookGrpCriteria
        lstGrp2.BoundText = GReport.GDeclaration.ESaleBookGrpCriteria.ESBGNone ' default value

        lstGrp3.DatabaseName = UI.MDataBaseName
        lstGrp3.Language = GBasicGBGlobal_definst.GB.Language
        lstGrp3.Domain = EUIAccountDomain.EUIADVATBookGrpCriteria
        lstGrp3.BoundText = GReport.GDeclaration.ESaleBookGrpCriteria.ESBGNone ' default value

    End Sub

    ''' <summary>
    ''' Any edit to either date re-evaluates whether the period is valid, and so whether cmdReport
    ''' and cmdGraphic are enabled.
    ''' </summary>
    Private Sub mskDateDeb_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateDeb.Change
        Call UpdateContext()
    End Sub
    Private Sub mskDateEnd_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateEnd.Change
        Call UpdateContext()
    End Sub
    Private Sub cmdReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReport.Click
        DisplayReport(GReport.GDeclaration.EGraphicType.EGTNone)
    End Sub
    ''' <summary>
    ''' Rebuilds every criteria collection and its string from the current grid. It must run before
    ''' DisplayReport or SaveData read the collections, since LoadList fills them only from the
    ''' saved model. UpdateData first pushes pending grid edits into X. Each row with a real value
    ''' is then handed to every FillColCrit call, each with its own target criterion type,
    ''' collection and string, and CheckColCrit then runs once per collection.
    ''' </summary>
    Private Sub InitCollections()
        companys.Value = String.Empty
        ' Librerations de la Collection
        Stats = New GReport.GCollectionGCriteria
        ' Libération de la collection pour les user status
        shifts = New GReport.GCollectionGCriteria
        ' Libération de la collection pour les utilisateurs
        Users = New GReport.GCollectionGCriteria
        ' Libération de la collection pour les caisses
        CDs = New GReport.GCollectionGCriteria
        ' Libération de la collection pour les points de vente
        PVs = New GReport.GCollectionGCriteria
        ' Libération de la collection pour les tickets
        Tickets = New GReport.GCollectionGCriteria
        ' Libération de la collection pour les types
        Types = New GReport.GCollectionGCriteria
        ' Libération de la collection pour les types de produit
        ProductTypes = New GReport.GCollectionGCriteria
        ' Libération de la collection pour les types de client
        CustomerTypes = New GReport.GCollectionGCriteria
        ' Libération de la collection pour les unites de perception
        Units = New GReport.GCollectionGCriteria
        ' Libération de la collection pour les validités
        Validities = New GReport.GCollectionGCriteria
        ' Libération de la collection pour les comptes ticket CGT
        Accs = New GReport.GCollectionGCriteria
        ' Libération de la collection pour les groupes de ventes
        PGs = New GReport.GCollectionGCriteria
        ' Libération de la collection pour les ClientS DE CONTRAT
        CCS = New GReport.GCollectionGCriteria
        ' Libération de la collection pour les types ClientS DE CONTRAT
        TCCS = New GReport.GCollectionGCriteria
        ' Libération de la collection pour les types DE CONTRAT
        TCS = New GReport.GCollectionGCriteria
        ' Libération de la collection pour les CONTRAT
        CS = New GReport.GCollectionGCriteria
        ' Libération de la collection pour les taux de TVA
        VATs = New GReport.GCollectionGCriteria
        ' Libération de la collection pour les types d'opération
        OperationTypes = New GReport.GCollectionGCriteria
        ' The strings are reset along with the collections, so SCompanys, which is built by
        ' appending, doesn't carry over the previous run's text.
        SCompanys = String.Empty
        SStats = String.Empty
        sShifts = String.Empty
        SUsers = String.Empty
        SPVs = String.Empty
        SCDs = String.Empty
        STickets = String.Empty
        SProductTypes = String.Empty             ' 01/06/07
        SCustomerTypes = String.Empty             ' 01/06/07
        SUnits = String.Empty             ' 01/06/07
        SValidities = String.Empty
        SAccs = String.Empty
        STypes = String.Empty
        SPGs = String.Empty
        SCCS = String.Empty
        STCCS = String.Empty
        STCS = String.Empty
        SCS = String.Empty
        SVATs = String.Empty
        SOperationTypes = String.Empty

        Call List.UpdateData()

        For ligneGrille As Integer = 0 To nbList - 1
            ' Rows whose value is blank or a lone "*" are left out, so they add nothing to any
            ' collection. For contract type rows, this test reads the label in CVALUE, not the
            ' code in CCODE.
            If Trim(CType(X.Value(ligneGrille, CVALUE), String)) = String.Empty _
                    Or Trim(CType(X.Value(ligneGrille, CVALUE), String)) = "*" Then
                ' on ne fait rien
            Else
                ' Critère sur les classes statistiques
                FillColCrit(CInt(X.Value(ligneGrille, CCRIT)), _
                            CInt(X.Value(ligneGrille, CEGAL)), _
                            CStr(X.Value(ligneGrille, CVALUE)), _
                            CStr(X.Value(ligneGrille, CNAME)), _
                            GDeclaration.EReportCriteria.ERCStatGroup, _
                            Stats, SStats, False)

                ' Critère sur les user status
                FillColCrit(CInt(X.Value(ligneGrille, CCRIT)), _
                        CInt(X.Value(ligneGrille, CEGAL)), _
                        CStr(X.Value(ligneGrille, CVALUE)), _
                        CStr(X.Value(ligneGrille, CNAME)), _
                        GDeclaration.EReportCriteria.ERCShift, _
                        shifts, sShifts, False)

                ' Critère sur les utilisateurs
                FillColCrit(CInt(X.Value(ligneGrille, CCRIT)), _
                            CInt(X.Value(ligneGrille, CEGAL)), _
                            CStr(X.Value(ligneGrille, CVALUE)), _
                            CStr(X.Value(ligneGrille, CNAME)), _
                            GDeclaration.EReportCriteria.ERCUser, _
                            Users, SUsers, False)

                ' Critère sur les points de vente
                FillColCrit(CInt(X.Value(ligneGrille, CCRIT)), _
                            CInt(X.Value(ligneGrille, CEGAL)), _
                            CStr(X.Value(ligneGrille, CVALUE)), _
                            CStr(X.Value(ligneGrille, CNAME)), _
                            GDeclaration.EReportCriteria.ERCCashDeskModel, _
                            PVs, SPVs, False)

                ' Critère sur les caisses
                FillColCrit(CInt(X.Value(ligneGrille, CCRIT)), _
                            CInt(X.Value(ligneGrille, CEGAL)), _
                            CStr(X.Value(ligneGrille, CVALUE)), _
                            CStr(X.Value(ligneGrille, CNAME)), _
                            GDeclaration.EReportCriteria.ERCCashDesk, _
                            CDs, SCDs, False)

                ' Critère sur les tickets
                FillColCrit(CInt(X.Value(ligneGrille, CCRIT)), _
                            CInt(X.Value(ligneGrille, CEGAL)), _
                            CStr(X.Value(ligneGrille, CVALUE)), _
                            CStr(X.Value(ligneGrille, CNAME)), _
                            GDeclaration.EReportCriteria.ERCTicket, _
                            Tickets, STickets, False)

                ' The product type call passes the CVALUE text like the other calls. Only the
                ' contract type call below passes CCODE and True as its last argument.
                FillColCrit(CInt(X.Value(ligneGrille, CCRIT)), _
                                CInt(X.Value(ligneGrille, CEGAL)), _
                                CStr(X.Value(ligneGrille, CVALUE)), _
                                CStr(X.Value(ligneGrille, CNAME)), _
                                GDeclaration.EReportCriteria.ERCProductType, _
                                ProductTypes, SProductTypes, False)

                ' Critère sur les types de client '01/06/07
                FillColCrit(CInt(X.Value(ligneGrille, CCRIT)), _
                            CInt(X.Value(ligneGrille, CEGAL)), _
                            CStr(X.Value(ligneGrille, CVALUE)), _
                            CStr(X.Value(ligneGrille, CNAME)), _
                            GDeclaration.EReportCriteria.ERCCustomerType, _
                            CustomerTypes, SCustomerTypes, False)

                ' Critère sur les unités de perception '01/06
                FillColCrit(CInt(X.Value(ligneGrille, CCRIT)), _
                            CInt(X.Value(ligneGrille, CEGAL)), _
                            CStr(X.Value(ligneGrille, CVALUE)), _
                            CStr(X.Value(ligneGrille, CNAME)), _
                            GDeclaration.EReportCriteria.ERCUnit, _
                            Units, SUnits, False)


                ' Critère sur les validités
                FillColCrit(CInt(X.Value(ligneGrille, CCRIT)), _
                            CInt(X.Value(ligneGrille, CEGAL)), _
                            CStr(X.Value(ligneGrille, CVALUE)), _
                            CStr(X.Value(ligneGrille, CNAME)), _
                            GDeclaration.EReportCriteria.ERCValidity, _
                            Validities, SValidities, False)

                ' Critère sur les comptes code CGT
                FillColCrit(CInt(X.Value(ligneGrille, CCRIT)), _
                            CInt(X.Value(ligneGrille, CEGAL)), _
                            CStr(X.Value(ligneGrille, CVALUE)), _
                            CStr(X.Value(ligneGrille, CNAME)), _
                            GDeclaration.EReportCriteria.ERCGRPTicketAcc, _
                            Accs, SAccs, False)

                ' Critère sur les types de tickets
                FillColCrit(CInt(X.Value(ligneGrille, CCRIT)), _
                            CInt(X.Value(ligneGrille, CEGAL)), _
                            CStr(X.Value(ligneGrille, CVALUE)), _
                            CStr(X.Value(ligneGrille, CNAME)), _
                            GDeclaration.EReportCriteria.ERCGRPTicketType, _
                            Types, STypes, False)

                ' Critère sur les groupes de ventes
                FillColCrit(CInt(X.Value(ligneGrille, CCRIT)), _
                            CInt(X.Value(ligneGrille, CEGAL)), _
                            CStr(X.Value(ligneGrille, CVALUE)), _
                            CStr(X.Value(ligneGrille, CNAME)), _
                            GDeclaration.EReportCriteria.ERCPriceGroup, _
                            PGs, SPGs, False)

                ' Critère sur les ClientS DE CONTRAT
                FillColCrit(CInt(X.Value(ligneGrille, CCRIT)), _
                            CInt(X.Value(ligneGrille, CEGAL)), _
                            CStr(X.Value(ligneGrille, CVALUE)), _
                            CStr(X.Value(ligneGrille, CNAME)), _
                            GDeclaration.EReportCriteria.ERCContractCustomer, _
                            CCS, SCCS, False)

                ' Critère sur les types de ClientS DE CONTRAT
                FillColCrit(CInt(X.Value(ligneGrille, CCRIT)), _
                            CInt(X.Value(ligneGrille, CEGAL)), _
                            CStr(X.Value(ligneGrille, CVALUE)), _
                            CStr(X.Value(ligneGrille, CNAME)), _
                            GDeclaration.EReportCriteria.ERCContractCustomerType, _
                            TCCS, STCCS, False)

                ' Critère sur les types DE CONTRAT
                FillColCrit(CInt(X.Value(ligneGrille, CCRIT)), _
                            CInt(X.Value(ligneGrille, CEGAL)), _
                            CStr(X.Value(ligneGrille, CCODE)), _
                            CStr(X.Value(ligneGrille, CNAME)), _
                            GDeclaration.EReportCriteria.ERCContractType, _
                            TCS, STCS, True)

                ' Critère sur les CONTRAT
                FillColCrit(CInt(X.Value(ligneGrille, CCRIT)), _
                            CInt(X.Value(ligneGrille, CEGAL)), _
                            CStr(X.Value(ligneGrille, CVALUE)), _
                            CStr(X.Value(ligneGrille, CNAME)), _
                            GDeclaration.EReportCriteria.ERCContract, _
                            CS, SCS, False)

                ' Critère sur les taux de TVA
                FillColCrit(CInt(X.Value(ligneGrille, CCRIT)), _
                            CInt(X.Value(ligneGrille, CEGAL)), _
                            CStr(X.Value(ligneGrille, CVALUE)), _
                            CStr(X.Value(ligneGrille, CNAME)), _
                            GDeclaration.EReportCriteria.ERCVATRate, _
                            VATs, SVATs, False)

                ' Critère sur les types d'opération
                FillColCrit(CInt(X.Value(ligneGrille, CCRIT)), _
                            CInt(X.Value(ligneGrille, CEGAL)), _
                            CStr(X.Value(ligneGrille, CVALUE)), _
                            CStr(X.Value(ligneGrille, CNAME)), _
                            GDeclaration.EReportCriteria.ERCOperationType, _
                            OperationTypes, SOperationTypes, False)
            End If
        Next ligneGrille
        ' The company is taken from the drop-down at run time, not from the grid. Its display text
        ' goes into SCompanys for the header, and its bound code goes into companys, which both
        ' Make and SaveData receive.
        SCompanys = SCompanys & lstExp.defText
        companys.Value = lstExp.BoundText
        CheckColCrit(Stats, SStats)
        CheckColCrit(Users, SUsers)
        CheckColCrit(shifts, sShifts)
        CheckColCrit(PVs, SPVs)
        CheckColCrit(CDs, SCDs)
        CheckColCrit(Accs, SAccs)
        CheckColCrit(Types, STypes)
        CheckColCrit(PGs, SPGs)
        CheckColCrit(CCS, SCCS)
        CheckColCrit(TCCS, STCCS)
        CheckColCrit(TCS, STCS)
        CheckColCrit(CS, SCS)
        CheckColCrit(VATs, SVATs)
        CheckColCrit(Tickets, STickets)                 ' 01/06/07
        CheckColCrit(ProductTypes, SProductTypes)       ' 01/06/07
        CheckColCrit(CustomerTypes, SCustomerTypes)     ' 01/06/07
        CheckColCrit(Units, SUnits)                     ' 01/06/07
        CheckColCrit(Validities, SValidities)
        CheckColCrit(OperationTypes, SOperationTypes)

    End Sub

    Private Sub InitList()
        ' Return information list
        With List.Columns(0).ValueItems
            ' Maps each criterion type code stored in column 0 to its translated name; with
            ' Translate on, the grid shows DisplayValue for each stored Value. The same value
            ' items are also handed to frmCriteria.Init by InitFrmCriteriaForDate.
            .Values.Add(New C1.Win.C1TrueDBGrid.ValueItem With {.Value = CStr(GDeclaration.EReportCriteria.ERCStatGroup), .DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GDeclaration.EReportCriteria.ERCStatGroup)})    ' "By stat group"
            .Values.Add(New C1.Win.C1TrueDBGrid.ValueItem With {.Value = CStr(GDeclaration.EReportCriteria.ERCUser), .DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GDeclaration.EReportCriteria.ERCUser)})    ' "By user"
            .Values.Add(New C1.Win.C1TrueDBGrid.ValueItem With {.Value = CStr(GDeclaration.EReportCriteria.ERCShift), .DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GDeclaration.EReportCriteria.ERCShift)})    ' "By user status"
            .Values.Add(New C1.Win.C1TrueDBGrid.ValueItem With {.Value = CStr(GDeclaration.EReportCriteria.ERCCashDeskModel), .DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GDeclaration.EReportCriteria.ERCCashDeskModel)})    ' "By point of sale"
            .Values.Add(New C1.Win.C1TrueDBGrid.ValueItem With {.Value = CStr(GDeclaration.EReportCriteria.ERCCashDesk), .DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GDeclaration.EReportCriteria.ERCCashDesk)})    ' "By cash desk"
            .Values.Add(New C1.Win.C1TrueDBGrid.ValueItem With {.Value = CStr(GDeclaration.EReportCriteria.ERCTicket), .DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GDeclaration.EReportCriteria.ERCTicket)})    ' "By thinket name"
            .Values.Add(New C1.Win.C1TrueDBGrid.ValueItem With {.Value = CStr(GDeclaration.EReportCriteria.ERCUnit), .DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GDeclaration.EReportCriteria.ERCUnit)})    ' '01/06/07
            .Values.Add(New C1.Win.C1TrueDBGrid.ValueItem With {.Value = CStr(GDeclaration.EReportCriteria.ERCProductType), .DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GDeclaration.EReportCriteria.ERCProductType)})    ' "By group type"       '01/06/07
            .Values.Add(New C1.Win.C1TrueDBGrid.ValueItem With {.Value = CStr(GDeclaration.EReportCriteria.ERCCustomerType), .DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GDeclaration.EReportCriteria.ERCCustomerType)})    ' "By group type"       '01/06/07
            .Values.Add(New C1.Win.C1TrueDBGrid.ValueItem With {.Value = CStr(GDeclaration.EReportCriteria.ERCValidity), .DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GDeclaration.EReportCriteria.ERCValidity)})    ' "By valid"
            .Values.Add(New C1.Win.C1TrueDBGrid.ValueItem With {.Value = CStr(GDeclaration.EReportCriteria.ERCGRPTicketType), .DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GDeclaration.EReportCriteria.ERCGRPTicketType)})    ' "By package type"
            .Values.Add(New C1.Win.C1TrueDBGrid.ValueItem With {.Value = CStr(GDeclaration.EReportCriteria.ERCGRPTicketAcc), .DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GDeclaration.EReportCriteria.ERCGRPTicketAcc)})    ' "By accounting folder"
            .Values.Add(New C1.Win.C1TrueDBGrid.ValueItem With {.Value = CStr(GDeclaration.EReportCriteria.ERCPriceGroup), .DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GDeclaration.EReportCriteria.ERCPriceGroup)})    ' "By price group"
            .Values.Add(New C1.Win.C1TrueDBGrid.ValueItem With {.Value = CStr(GDeclaration.EReportCriteria.ERCContractCustomer), .DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GDeclaration.EReportCriteria.ERCContractCustomer)})    ' "By contract customer"
            .Values.Add(New C1.Win.C1TrueDBGrid.ValueItem With {.Value = CStr(GDeclaration.EReportCriteria.ERCContractCustomerType), .DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GDeclaration.EReportCriteria.ERCContractCustomerType)})    ' "By ContractCustomer type"
            .Values.Add(New C1.Win.C1TrueDBGrid.ValueItem With {.Value = CStr(GDeclaration.EReportCriteria.ERCContractType), .DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GDeclaration.EReportCriteria.ERCContractType)})  '11/09/09
            .Values.Add(New C1.Win.C1TrueDBGrid.ValueItem With {.Value = CStr(GDeclaration.EReportCriteria.ERCContract), .DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GDeclaration.EReportCriteria.ERCContract)})    ' "By contract"
            .Values.Add(New C1.Win.C1TrueDBGrid.ValueItem With {.Value = CStr(GDeclaration.EReportCriteria.ERCOperationType), .DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GDeclaration.EReportCriteria.ERCOperationType)})    ' "By operation type"
            .Values.Add(New C1.Win.C1TrueDBGrid.ValueItem With {.Value = CStr(GDeclaration.EReportCriteria.ERCVATRate), .DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GDeclaration.EReportCriteria.ERCVATRate)})    ' "By VAT"
            .Translate = True
        End With

        ' Return information list
        With List.Columns(1).ValueItems
            ' Column 1 shows the texts of messages 0 and 1 of EUIADEgalCriteria for the equality
            ' codes 0 and 1.
            .Values.Add(New C1.Win.C1TrueDBGrid.ValueItem With {.Value = CStr(0), .DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, 0)})
            .Values.Add(New C1.Win.C1TrueDBGrid.ValueItem With {.Value = CStr(1), .DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, 1)})
            ' "Different"
            .Translate = True
        End With


    End Sub
    ''' <summary>
    ''' Colours each row by its equality code: 0 in blue, any other code in red. The row count test
    ''' keeps X from being read when it holds no rows.
    ''' </summary>
    Private Sub List_FetchRowStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles List.FetchRowStyle
        ' Affiche en bleu les lignes d'egalité
        If Not X.NumberOfRows = 0 Then
            If X.Value(e.Row, 1) = 0L Then
                e.CellStyle.ForeColor = Color.Blue
            Else
                e.CellStyle.ForeColor = Color.Red
            End If
        End If
    End Sub
    ''' <summary>
    ''' Double-click edits the current row, but only when at least one row exists.
    ''' </summary>
    Private Sub List_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles List.DoubleClick
        If nbList > 0 Then cmdEdit_Click(Me, System.EventArgs.Empty)
    End Sub
    Private Sub cmdPeriod_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPeriod.Click
        Dim StartDate As GBasic.GBDate
        Dim EndDate As GBasic.GBDate
        Dim Cancel As GBasic.GBBoolean

        StartDate = New GBasic.GBDate
        EndDate = New GBasic.GBDate
        Cancel = New GBasic.GBBoolean

        ' on charge le formulaire avec les valeurs
        GUIGeskiGUIGlobal_definst.GUG.ShowPeriod(StartDate, EndDate, Cancel)
        ' ShowPeriod fills the two dates and the cancel flag, and the masks change only when the
        ' dialog wasn't cancelled.
        If Cancel.Value = False Then
            ' Si on clique sur OK alors on met à jour les dates de la période
            mskDateDeb.Text = StartDate.DateFormatString
            mskDateEnd.Text = EndDate.DateFormatString
        End If
    End Sub
    ''' <summary>
    ''' Fills the calendar combo with the combined-type calendars of the current company; the bound
    ''' value is the trimmed code and the text is the code plus the label. Load calls this before
    ''' binding a saved model's CalendarCode, so the stored code has a list to match against.
    ''' </summary>
    Private Sub LoadGcmbCalendar()
        Dim cmd As String

        cmd = "SELECT ltrim(rtrim(Code)) AS SCode, Code + ' ' + Label AS SLabel"
        cmd = cmd & " FROM Calendar"
        cmd = cmd & " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal
        cmd = cmd & " AND Type=" & GData.ECalendarType.ETCombined

        Me.GcmbCalendar.DSN = GDataGDGlobal_definst.GD.DSN
        Me.GcmbCalendar.SQL = cmd
        Me.GcmbCalendar.BoundColumn = "SCode"
        Me.GcmbCalendar.ListField = "SLabel"
    End Sub
    Private Sub GcmbCalendar_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GcmbCalendar.Change
        ' Si on est en chargement du formulaire alors on
        ' ne met pas à jour le rapport
        Call UpdateContext()
    End Sub
    ''' <summary>
    ''' Choosing a calendar disables the manual dates and the period button and enables
    ''' chkDetailGroup. With no calendar, the dates take over and chkDetailGroup is forced to
    ''' Checked. The report and chart buttons follow IsPeriodFieldValid on the two masks even when a
    ''' calendar is chosen, and cmdEdit needs at least one row.
    ''' </summary>
    Private Sub UpdateContext()
        If frmLoaded Then
            mskDateDeb.GEnabled = (GcmbCalendar.BoundText = String.Empty)
            mskDateEnd.GEnabled = (GcmbCalendar.BoundText = String.Empty)
            cmdPeriod.Enabled = (GcmbCalendar.BoundText = String.Empty)
            chkDetailGroup.Enabled = (GcmbCalendar.BoundText <> String.Empty)
            ' When this changes the state, it raises chkDetailGroup_CheckStateChanged, which
            ' re-enables the grouping lists and chkDetail.
            If GcmbCalendar.BoundText = String.Empty Then chkDetailGroup.CheckState = CheckState.Checked

            cmdReport.Enabled = _
            GUIGUIGlobal_definst.GU.IsPeriodFieldValid(mskDateDeb.Text, mskDateEnd.Text, lblDeb, lblEnd)
            Me.cmdGraphic.Enabled = Me.cmdReport.Enabled
            cmdEdit.Enabled = (nbList > 0)
        End If
    End Sub

    ''' <summary>
    ''' Unchecking disables the three grouping lists and chkDetail and clears chkDetail, so document
    ''' detail can't stay on without group detail. It then calls UpdateContext, which checks the box
    ''' again when no calendar is selected.
    ''' </summary>
    Private Sub chkDetailGroup_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkDetailGroup.CheckStateChanged
        If frmLoaded Then
            lstGrp1.GEnabled = (chkDetailGroup.CheckState = CheckState.Checked)
            lstGrp2.GEnabled = (chkDetailGroup.CheckState = CheckState.Checked)
            lstGrp3.GEnabled = (chkDetailGroup.CheckState = CheckState.Checked)
            chkDetail.Enabled = (chkDetailGroup.CheckState = CheckState.Checked)
            If chkDetailGroup.CheckState = CheckState.Unchecked Then chkDetail.CheckState = CheckState.Unchecked
            UpdateContext()
        End If
    End Sub
    ''' <summary>
    ''' Runs the VAT book for the chosen period or calendar. It validates the dates, extends the end
    ''' date to the last second of its day and rebuilds the collections from the grid. It then calls
    ''' IsStatGroupDisconnected and, only if that returns True, Make; Header and Edit run only if
    ''' Make also succeeds. GType selects the chart type, with EGTNone giving the table.
    ''' </summary>
    Private Sub DisplayReport(ByRef GType As GReport.GDeclaration.EGraphicType)
        Dim SaleBook As New GReport.GReportVATBook
        Dim debut As New GBasic.GBDate
        Dim fin As New GBasic.GBDate
        Dim Grp1 As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim Grp2 As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim Grp3 As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim bDetail As Boolean
        Dim reportName As New GBasic.GBString
        Dim bDetailGroup As Boolean
        Dim pCalendarCode As GBasic.GBString = Nothing
        Dim bFound As Boolean

        ' for the display time of the form
        Me.Refresh()

        ' Pushes pending grid edits into X; InitCollections pushes them again later, after the
        ' date checks.
        List.UpdateData()

        ' CDate raises an error on text that isn't a date. UpdateContext enables cmdReport and
        ' cmdGraphic only when IsPeriodFieldValid accepts both masks.
        debut.Value = CDate(mskDateDeb.Text)

        fin.Value = CDate(mskDateEnd.Text)


        ' A start before the configured start date, or an end after the configured end date, shows
        ' se1. A start later than the end shows se2. Both checks return before the cursor is
        ' changed, and DateDiff(Second, a, b) is positive when b is later than a.
        If DateDiff(DateInterval.Second, debut.Value, GDataGDGlobal_definst.GD.GDConfig.StartDate.Value) > 0 _
                    Or DateDiff(DateInterval.Second, fin.Value, GDataGDGlobal_definst.GD.GDConfig.EndDate.Value) < 0 Then
            GUI.GErrorMessage.DisplaySingleMessage(se1)

            Return
        End If

        If DateDiff(DateInterval.Second, fin.Value, debut.Value) > 0 Then
            GUI.GErrorMessage.DisplaySingleMessage(se2)
            Return
        End If

        mdiMainForm.Cursor = Cursors.WaitCursor

        ' Adding a day and then removing one second makes the end inclusive. Example: an end date
        ' D at midnight becomes D plus one day at 00:00:00, then D at 23:59:59.
        fin.Value = DateAdd(DateInterval.Day, 1, fin.Value)
        fin.Value = DateAdd(DateInterval.Second, -1, fin.Value)

        InitCollections()
        Grp1 = CType(lstGrp1.BoundText, GReport.GDeclaration.ESaleBookGrpCriteria)
        Grp2 = CType(lstGrp2.BoundText, GReport.GDeclaration.ESaleBookGrpCriteria)
        Grp3 = CType(lstGrp3.BoundText, GReport.GDeclaration.ESaleBookGrpCriteria)
        bDetail = (chkDetail.CheckState = System.Windows.Forms.CheckState.Checked)
        bDetailGroup = (chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked)

        ' Make runs only if IsStatGroupDisconnected returns True for the current company, the
        ' three grouping levels and the stat group criteria. A False result skips Make and ends
        ' with the error display at the bottom.
        bFound = GReportGRGlobal_definst.GR.IsStatGroupDisconnected(UI.company.Code, _
                Grp1, Grp2, Grp3, Stats)

        If bFound Then
            ' pCalendarCode stays Nothing when no calendar is chosen, and the same reference goes
            ' to Make, Header and Edit.
            If Me.GcmbCalendar.BoundText <> String.Empty Then
                pCalendarCode = New GBasic.GBString
                pCalendarCode.Value = Me.GcmbCalendar.BoundText
            End If
            ' reading and calculating of the report
            bFound = SaleBook.Make(companys, Stats, shifts, Users, PVs, CDs, Tickets, _
                Units, ProductTypes, CustomerTypes, Validities, Types, Accs, _
                PGs, CCS, TCCS, TCS, CS, VATs, OperationTypes, debut, fin, _
                pCalendarCode, Grp1, Grp2, Grp3, bDetail, bDetailGroup, _
                mdiMainForm.MyStatusBar)
        End If

        If bFound Then
            ' The end is reset to the date the user typed, without the added time, both for the
            ' header and for UI.EndDate.
            fin.Value = CDate(mskDateEnd.Text)

            ' initialization of the header
            SaleBook.Header(UI.company,
                            SCompanys, Stats, shifts, Users, PVs, CDs, Tickets, _
                            Units, ProductTypes, CustomerTypes, Validities, Types, Accs, _
                                    PGs, CCS, TCCS, TCS, CS, VATs, OperationTypes, debut, fin, pCalendarCode)
            ' The model's label and code become the report name only when the model has a label
            ' and UI.ReportNameFromModel is on. Example: label Monthly and code M1 give "Monthly
            ' (M1)"; otherwise reportName stays empty.
            If Report.Label.Value <> String.Empty And UI.ReportNameFromModel Then
                reportName.Value = Report.Label.Value & " (" & Report.Code.Value & ")"
            End If
            ' Affichage du livre des ventes
            SaleBook.Edit(GUI.GReportViewer.DestinationEnum.EWindow, Grp1, _
                            Grp2, _
                                    Grp3, bDetail, bDetailGroup, reportName, pCalendarCode, GType)
            ' The period is kept only after a successful run. Forms loaded later start their masks
            ' from it, and InitFrmCriteriaForDate falls back to it when a mask is invalid.
            UI.StartDate.Value = debut.Value
            UI.EndDate.Value = fin.Value
        End If
        ' Modifier la barre d'état
        mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
        mdiMainForm.Cursor = Cursors.Default

        ' A False result from either IsStatGroupDisconnected or Make shows the error held in
        ' GAccountGAGlobal_definst.GA.Error.
        If Not bFound Then GUI.GErrorMessage.Display(GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)
    End Sub
    ''' <summary>
    ''' Writes the model and all its criteria in one transaction. InitCollections first rebuilds the
    ''' collections from the grid. An existing model then has all its criteria deleted and its
    ''' settings updated, while a new one is added; the company and every collection are then added
    ''' back item by item. Each step runs only while i is still True and each loop exits on its
    ''' first failure, so the first error stops the rest and the final i goes to EndTransaction.
    ''' </summary>
    Private Sub SaveData()
        Dim gRC As GReport.GCriteria = Nothing
        Dim i As Boolean = True
        Dim j As Short

        mdiMainForm.Cursor = Cursors.WaitCursor

        ' on ajoute une ligne dans la table rapport
        InitCollections()

        ' BeginTrans

        MDB.BeginTransaction()

        ' Deleting before re-adding means the saved model holds exactly the criteria currently in
        ' the grid.
        If Not Create Then i = Report.DeleteAllCriteria(False)
        ' on ajoute un rapport
        If i Then
            ' The bound texts of the grouping lists are cast to Short, so they must hold numeric
            ' codes.
            Report.CumulType = CShort(lstGrp1.BoundText)
            Report.CumulType2 = CShort(lstGrp2.BoundText)
            Report.CumulType3 = CShort(lstGrp3.BoundText)
            ' détailler par pièce
            Report.detail.Value = (chkDetail.CheckState = System.Windows.Forms.CheckState.Checked)

            ' 01/10/2009 - RG95
            Report.Check.Value = (chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked)
            ' An empty calendar code is stored when no calendar is chosen, and Load binds the
            ' stored value back to GcmbCalendar.
            Report.CalendarCode.Value = Me.GcmbCalendar.BoundText


            ' Create decides between inserting and updating the model row; it is set to False only
            ' after the transaction succeeds.
            If Create Then
                i = Report.AddNew(False)
            Else
                i = Report.Update(False)
            End If

            ' sauvegarde des critères de sélection
            ' d'abord la société exploitante
            If i AndAlso companys.Value <> String.Empty Then
                ' The company is saved as a single equality criterion, and only when one is
                ' selected.
                gRC = New GReport.GCriteria
                gRC.Egality.Value = True
                gRC.Value.Value = companys.Value
                i = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCompany, gRC, _
                                            GDeclaration.ECriteriaType.ECTGeneral, False)
            End If

            ' Les user status
            If i AndAlso Not shifts Is Nothing Then
                ' Collections are 1-based, so j runs from 1 to Count. An empty collection skips
                ' the loop and leaves i unchanged.
                For j = 1 To shifts.Count
                    i = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCShift, _
                                                shifts.Item(j), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not i Then Exit For
                Next
            End If
            ' Les points de vente
            If i AndAlso Not PVs Is Nothing Then
                For j = 1 To PVs.Count
                    i = Report.AddLinkCriteria( _
                                    GDeclaration.EReportCriteria.ERCCashDeskModel, _
                                    PVs.Item(j), _
                                    GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not i Then Exit For
                Next
            End If
            ' Les users
            If i AndAlso Not Users Is Nothing Then
                For j = 1 To Users.Count
                    i = Report.AddLinkCriteria( _
                            GDeclaration.EReportCriteria.ERCUser, _
                            Users.Item(j), _
                            GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not i Then Exit For
                Next
            End If
            ' Les classes statistiques
            If i AndAlso Not Stats Is Nothing Then
                For j = 1 To Stats.Count
                    i = Report.AddLinkCriteria( _
                            GDeclaration.EReportCriteria.ERCStatGroup, _
                            Stats.Item(j), _
                            GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not i Then Exit For
                Next
            End If
            ' Les caisses
            If i AndAlso Not CDs Is Nothing Then
                For j = 1 To CDs.Count
                    i = Report.AddLinkCriteria( _
                                    GDeclaration.EReportCriteria.ERCCashDesk, _
                                    CDs.Item(j), _
                                    GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not i Then Exit For
                Next
            End If
            ' Les types ticket
            If i AndAlso Not Tickets Is Nothing Then
                For j = 1 To Tickets.Count
                    i = Report.AddLinkCriteria( _
                            GDeclaration.EReportCriteria.ERCTicket, _
                            Tickets.Item(j), _
                            GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not i Then Exit For
                Next
            End If
            ' Les types de produit
            If i AndAlso Not ProductTypes Is Nothing Then
                For j = 1 To ProductTypes.Count
                    i = Report.AddLinkCriteria( _
                            GDeclaration.EReportCriteria.ERCProductType, _
                            ProductTypes.Item(j), _
                            GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not i Then Exit For
                Next
            End If
            ' Les types de client
            If i AndAlso Not CustomerTypes Is Nothing Then
                For j = 1 To CustomerTypes.Count
                    i = Report.AddLinkCriteria( _
                            GDeclaration.EReportCriteria.ERCCustomerType, _
                            CustomerTypes.Item(j), _
                            GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not i Then Exit For
                Next
            End If
            ' Les unités de perception
            If i AndAlso Not Units Is Nothing Then
                For j = 1 To Units.Count
                    i = Report.AddLinkCriteria( _
                            GDeclaration.EReportCriteria.ERCUnit, _
                            Units.Item(j), _
                            GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not i Then Exit For
                Next
            End If
            ' Les validités
            If i AndAlso Not Validities Is Nothing Then
                For j = 1 To Validities.Count
                    i = Report.AddLinkCriteria( _
                            GDeclaration.EReportCriteria.ERCValidity, _
                            Validities.Item(j), _
                            GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not i Then Exit For
                Next
            End If
            ' Les comptes ticket CGT
            If i AndAlso Not Accs Is Nothing Then
                For j = 1 To Accs.Count
                    i = Report.AddLinkCriteria( _
                            GDeclaration.EReportCriteria.ERCGRPTicketAcc, _
                            Accs.Item(j), _
                            GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not i Then Exit For
                Next
            End If
            ' Les types de tickets CGT
            If i AndAlso Not Types Is Nothing Then
                For j = 1 To Types.Count
                    i = Report.AddLinkCriteria( _
                            GDeclaration.EReportCriteria.ERCGRPTicketType, _
                            Types.Item(j), _
                            GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not i Then Exit For
                Next
            End If
            ' Les groupes de ventes
            If i AndAlso Not PGs Is Nothing Then
                For j = 1 To PGs.Count
                    i = Report.AddLinkCriteria( _
                            GDeclaration.EReportCriteria.ERCPriceGroup, _
                            PGs.Item(j), _
                                    GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not i Then Exit For
                Next
            End If

            ' Les Clients de contrat
            If i AndAlso Not CCS Is Nothing Then
                For j = 1 To CCS.Count
                    i = Report.AddLinkCriteria( _
                                        GDeclaration.EReportCriteria.ERCContractCustomer, _
                            CCS.Item(j), _
                                        GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not i Then Exit For
                Next
            End If

            ' Les types DE clients DE CONTRAT
            If i AndAlso Not TCCS Is Nothing Then
                For j = 1 To TCCS.Count
                    i = Report.AddLinkCriteria( _
                                        GDeclaration.EReportCriteria.ERCContractCustomerType, _
                            TCCS.Item(j), _
                                        GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not i Then Exit For
                Next
            End If

            ' Les types DE CONTRAT
            If i AndAlso Not TCS Is Nothing Then
                For j = 1 To TCS.Count
                    i = Report.AddLinkCriteria( _
                                        GDeclaration.EReportCriteria.ERCContractType, _
                            TCS.Item(j), _
                                        GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not i Then Exit For
                Next
            End If
            ' Les CONTRAT
            If i AndAlso Not CS Is Nothing Then
                For j = 1 To CS.Count
                    i = Report.AddLinkCriteria( _
                                        GDeclaration.EReportCriteria.ERCContract, _
                            CS.Item(j), _
                                        GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not i Then Exit For
                Next
            End If
            ' Les taux de TVA
            If i AndAlso Not VATs Is Nothing Then
                For j = 1 To VATs.Count
                    i = Report.AddLinkCriteria( _
                            GDeclaration.EReportCriteria.ERCVATRate, _
                            VATs.Item(j), _
                            GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not i Then Exit For
                Next
            End If

            ' Les types d'opérations
            If i AndAlso Not OperationTypes Is Nothing Then
                For j = 1 To OperationTypes.Count
                    i = Report.AddLinkCriteria( _
                            GDeclaration.EReportCriteria.ERCOperationType, _
                            OperationTypes.Item(j), _
                            GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not i Then Exit For
                Next
            End If
        End If

        ' commitTrans
        MDB.EndTransaction(i)
        ' On failure, Create and the title are left as they were, so saving again repeats the same
        ' add or update. The error shown is the one held in GA.Error.
        If Not i Then
            mdiMainForm.Cursor = Cursors.Default
            GUI.GErrorMessage.Display(GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)
            Exit Sub
        End If

        ' From now on the form edits the saved model, so CmdSave updates it instead of asking for
        ' a new identity.
        Create = False
        ' Store in UI the dates, when both masks hold a valid date
        If IsDate(mskDateDeb.Text) And IsDate(mskDateEnd.Text) Then
            ' The period is stored only when both masks hold dates; otherwise the previous UI
            ' period is kept.
            UI.StartDate.Value = CType(mskDateDeb.Text, Date)

            UI.EndDate.Value = CType(mskDateEnd.Text, Date)
        End If

        ' The title is rebuilt from the translated base text rather than appended to, so repeated
        ' saves don't stack codes.
        Me.Text = MMessage.FindMessage(EUIAccountDomain.EUIADVATBook, ELabel.ETitle)
        Me.Text = Me.Text & " - " & Report.Code.Value
        mdiMainForm.Cursor = Cursors.Default

    End Sub
    ''' <summary>
    ''' Opens frmCriteria on the current row and writes the result back into the same row. For
    ''' contract type rows, the dialog receives the code stored in CCODE rather than the label shown
    ''' in CVALUE, which is the same kind of value cmdNew stores from the dialog.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click
        ' Modification d'un critère
        Dim ligneGrille As Short = CType(List.Bookmark, Short)
        Dim cr As New GReport.GCriteria

        ' Init of the criteria
        cr.Criteria.Value = CStr(X.Value(ligneGrille, CCRIT))
        ' CEGAL holds 0 for equality, so any other code opens the dialog on different.
        cr.Egality.Value = CBool(X.Value(ligneGrille, CEGAL) = 0L)
        cr.Name.Value = CStr(X.Value(ligneGrille, CNAME))

        If CLng(cr.Criteria.Value) <> GDeclaration.EReportCriteria.ERCContractType Then
            cr.Value.Value = CStr(X.Value(ligneGrille, CVALUE))
        Else
            cr.Value.Value = CStr(X.Value(ligneGrille, CCODE))
        End If

        Dim frmC As New frmCriteria
        Call InitFrmCriteriaForDate(cr, frmC)
        frmC.ShowDialog()


        If cr.Label.Value Then
            X.Value(ligneGrille, CCRIT) = CLng(cr.Criteria.Value)
            X.Value(ligneGrille, CEGAL) = CLng(IIf(cr.Egality.Value, GDeclaration.EEgalCriteria.EEgal, GDeclaration.EEgalCriteria.ENoEgal))
            X.Value(ligneGrille, CNAME) = cr.Name.Value
            ' On write-back, the row is rebuilt in the same layout cmdNew uses. Contract types
            ' keep the code in CCODE and the labels in CVALUE, while other types clear CCODE, so
            ' changing a row's type away from contract type drops the old code.
            If CLng(cr.Criteria.Value) <> GDeclaration.EReportCriteria.ERCContractType Then
                X.Value(ligneGrille, CCODE) = String.Empty
                X.Value(ligneGrille, CVALUE) = cr.Value.Value
            Else                                                              ' ERCContractType
                X.Value(ligneGrille, CCODE) = cr.Value.Value
                X.Value(ligneGrille, CVALUE) = GetContractTypeLabels(cr.Value.Value)
            End If
            List.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Gives frmCriteria the period plus the criterion type value items of grid column CCRIT. Each
    ''' bound falls back to the UI period when its mask doesn't hold a date. The end runs to the
    ''' last second of its day, as in DisplayReport: an end date D becomes D at 23:59:59.
    ''' </summary>
    Private Sub InitFrmCriteriaForDate(ByVal criteria As GReport.GCriteria, ByRef frmCriteria As frmCriteria)

        ' IIf evaluates both branches and CDate converts whichever one is picked; .Date then drops
        ' any time part from the start.
        Dim debut As New GBasic.GBDate(CDate(IIf(IsDate(Me.mskDateDeb.Text), Me.mskDateDeb.Text, UI.StartDate.Value)).Date)

        Dim fin As New GBasic.GBDate(CDate(IIf(IsDate(Me.mskDateEnd.Text), Me.mskDateEnd.Text, UI.EndDate.Value)).Date.AddDays(1).AddSeconds(-1))

        frmCriteria.Init(criteria, List.Columns(CCRIT).ValueItems, debut, fin)
    End Sub
End Class
