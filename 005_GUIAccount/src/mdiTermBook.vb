' Edits and runs a "term book" report model in an MDI child window. The user sets a period or
' picks a calendar, and builds a grid of criteria rows that are kept in the GXArray X and counted
' by nbList. mdiTermBook_Load fills the calendar list, the captions and the grid value lists. For
' a saved model it then loads the model into Report, and LoadReport and LoadList copy its criteria
' into sixteen typed collections and then into X. Before a report or a save, InitCollections
' rebuilds those collections from X. DisplayReport then passes them to GReportTermBook, and
' SaveData writes them back to Report inside one MDB transaction.
Imports System.Windows.Forms
Imports GUI.GUIRessourcesTranslator
Imports GUI
Imports GAccount
Imports GData
Imports GBasic
Imports GXCombo
Imports GXMask
Imports GReport
Imports GLaunch
Imports GSale

Imports GGlobal
Imports GUIGeski
Imports CalObjX

''' <summary>
''' The form's state lives in X and nbList, which every grid handler keeps in step, and in the
''' per-category collections rebuilt from them. Create tells SaveData and the load path whether
''' Report is a new model or an existing one.
''' </summary>
Friend Class mdiTermBook
    Inherits GGlobal.AbstractMDIForm
#Region "Declaration"
    ''' <summary>
    ''' Each value is a message number looked up in group EUIADTermBook by FindMessage, so changing
    ''' a value changes the text a control gets. The numbers jump from 7 to 10 at ETab1.
    ''' </summary>
    Private Enum ELabel
        ''' <summary>
        ''' ETitle takes the implicit value 0, so the entries up to EColName run 0 to 7.
        ''' </summary>
        ETitle
        ELClose
        EColCrit
        EColvalue
        EcmdNew
        EcmdSup
        Elblexp
        EColName
        ETab1 = 10
        ETab2 = 11
        EcmdReport = 12
        EFraDates = 13
        EDateDeb = 14
        EDateFin = 15
        E1 = 16
        E2 = 17
        EcmdSave = 18
        echkcmd = 19
        efralim = 20
        ElblCalendar = 21
        EchkDetailGroup = 22
        EcmdGraphic = 23
        EcmdSaveTo = 24
    End Enum
    ''' <summary>
    ''' When Create is False, mdiTermBook_Load fills this from the model RCode. SaveData writes the
    ''' calendar, the flags and the criteria back into it. DisplayReport reads its Label and Code to
    ''' build the viewer title.
    ''' </summary>
    Dim Report As GUIReport = New GUIReport 'nouvelle configuration
    Private MDIKey As String
    ''' <summary>
    ''' Backing store bound to List: one row per criterion and five columns, indexed by the
    ''' constants below. nbList must always equal its row count.
    ''' </summary>
    Private X As GUI.GXArray = New GUI.GXArray 'Le tableaux des valeurs
    ''' <summary>
    ''' CVALUE holds the text shown in the grid. For ERCContractType rows, CCODE holds the codes and
    ''' CVALUE holds the labels from GetContractTypeLabels. Every other row leaves CCODE empty.
    ''' </summary>
    Private Const CCRIT As Short = 0, CEGAL As Short = 1, CVALUE As Short = 2, CNAME As Short = 3, CCODE As Short = 4
    ''' <summary>
    ''' nbList is the number of grid rows. nbrcomp receives the row count of the company query in
    ''' LoadList.
    ''' </summary>
    Private nbList, nbrcomp, nbrUser, nbrPV, nbrCD As Short
    ''' <summary>
    ''' se1 is shown when the period falls outside the configured range, and se2 when the start is
    ''' after the end.
    ''' </summary>
    Private se1, se2 As String 'message de Test de date

    ''' <summary>
    ''' Filled from the saved model by LoadReport, or from the grid by InitCollections.
    ''' DisplayReport and SaveData always use the copy that InitCollections rebuilds.
    ''' </summary>
    Dim companys As GBasic.GBString
    Dim Stats As GReport.GCollectionGCriteria 'collection des états
    Dim shifts As GReport.GCollectionGCriteria 'collection des vacations
    Dim Users As GReport.GCollectionGCriteria 'collection des utilisateurs
    Dim CDs As GReport.GCollectionGCriteria 'collection des caisses
    Dim PVs As GReport.GCollectionGCriteria 'collection des points de vente
    Dim Tickets As GReport.GCollectionGCriteria 'collection des titres
    Dim ProductTypes As GReport.GCollectionGCriteria 'collection des types produit
    Dim CustomerTypes As GReport.GCollectionGCriteria 'collection des types client
    Dim Units As GReport.GCollectionGCriteria 'collection des unités
    Dim Validities As GReport.GCollectionGCriteria 'collection des validités
    Dim Types As GReport.GCollectionGCriteria 'collection des types du titre
    Dim Accs As GReport.GCollectionGCriteria 'collection des accès
    Dim CCS As GReport.GCollectionGCriteria 'collection des clients de contrat
    Dim TCCS As GReport.GCollectionGCriteria 'collection des types client de contrat
    Dim TCS As GReport.GCollectionGCriteria 'collection des types de contrat
    Dim CS As GReport.GCollectionGCriteria 'collection des contrats

    ''' <summary>
    ''' Each string is handed by reference to FillColCrit and CheckColCrit together with its
    ''' collection. InitCollections clears them before each use. Only SCompanys is read back, by the
    ''' report header.
    ''' </summary>
    Dim SCompanys As String
    Dim SStats As String
    Dim sShifts As String
    Dim SUsers As String
    Dim SPVs As String
    Dim SCDs As String
    Dim STickets As String
    Dim SProductTypes As String
    Dim SCustomerTypes As String
    Dim SUnits As String
    Dim SValidities As String
    Dim SAccs As String
    Dim STypes As String
    Dim SCCS As String
    Dim STCCS As String
    Dim STCS As String
    Dim SCS As String

    ''' <summary>
    ''' Stays False while mdiTermBook_Load sets control values. This stops the Change and
    ''' CheckStateChanged handlers from acting on a half-built form.
    ''' </summary>
    Dim frmLoaded As Boolean
#End Region

#Region "Contrôles du formulaire"
    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Close()
    End Sub

    ''' <summary>
    ''' frmGraphic is modal, so its GType holds the chosen chart type once ShowDialog returns.
    ''' </summary>
    Private Sub cmdGraphic_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGraphic.Click
        Dim F As frmGraphic
        Dim Value As GReport.GDeclaration.EGraphicType

        F = New frmGraphic
        Cursor = Cursors.WaitCursor
        F.ShowDialog()
        Value = F.GType

        ' EGTNone means no chart type was chosen, and nothing is shown.
        If Value <> GReport.GDeclaration.EGraphicType.EGTNone Then
            DisplayReport(Value)
        End If

        ' The cursor is restored whether or not a chart was produced.
        Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' A new row defaults to contract customer with equality true. The dialog edits the criteria
    ''' object in place, and a row is added only when it returns OK.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
        Dim criteria As GReport.GCriteria
        Dim frmCriteria As frmCriteria

        criteria = New GReport.GCriteria
        criteria.Criteria.Value = EReportCriteria.ERCContractCustomer
        criteria.Egality.Value = True
        criteria.Value.Value = ""
        criteria.Name.Value = ""

        frmCriteria = New frmCriteria

        InitFrmCriteriaForDate(criteria, frmCriteria)

        If frmCriteria.ShowDialog() = Windows.Forms.DialogResult.OK Then

            ' The first row needs a fresh one-row, five-column array. Later rows first commit
            ' pending cell edits with UpdateData and then insert a slot. Example: with 3 rows,
            ' nbList becomes 4 and the new data is written at index 3.
            nbList = nbList + 1

            If nbList <> 1 Then
                List.UpdateData()
                X.Insert(1, nbList - 1)
            Else
                X.Redim(0, nbList - 1, 0, 4)
            End If

            X.VALUE(nbList - 1, CCRIT) = CLng(criteria.Criteria.Value)
            X.VALUE(nbList - 1, CEGAL) = CLng(IIf(criteria.Egality.Value, EEgalCriteria.EEgal, EEgalCriteria.ENoEgal))
            X.VALUE(nbList - 1, CNAME) = criteria.Name.Value
            ' Contract type rows keep the raw codes in CCODE and show their labels in CVALUE. All
            ' other kinds keep the value itself and clear CCODE.
            If CLng(criteria.Criteria.Value) <> EReportCriteria.ERCContractType Then
                X.VALUE(nbList - 1, CVALUE) = criteria.Value.Value
                X.VALUE(nbList - 1, CCODE) = ""
            Else
                X.VALUE(nbList - 1, CCODE) = criteria.Value.Value
                X.VALUE(nbList - 1, CVALUE) = GetContractTypeLabels(criteria.Value.Value)
            End If
            ' Selects the new last row, so an immediate Edit or Delete applies to it.
            List.Bookmark = nbList - 1
            List.Refresh()

            cmdDelete.Enabled = True
            UpdateContext()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected row after confirmation. Any runtime error jumps to the empty handler,
    ''' which ends the method silently and skips UpdateContext.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        Dim book As Integer

        On Error GoTo ErrorHandler

        ' The bookmark is read before the confirmation dialog, so the row selected at click time
        ' is the one removed.
        book = List.Bookmark

        If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then
            nbList = nbList - 1
            ' Pending grid edits are committed only while rows remain after the removal.
            If nbList <> 0 Then List.UpdateData()
            X.Delete(1, book)
            ' The selection moves to the row above the deleted one, or stays at 0. Example:
            ' deleting row 2 of 4 selects row 1, and deleting row 0 of 3 selects the new row 0.
            If nbList > 0 Then
                If book > 0 Then
                    List.Bookmark = book - 1
                Else
                    List.Bookmark = 0
                End If
            End If
            List.Refresh()
            If nbList = 0 Then cmdDelete.Enabled = False
        End If

        UpdateContext()

        Exit Sub
ErrorHandler: 'Traitement sur erreur 
    End Sub

    ''' <summary>
    ''' For a new model, frmNewModel asks for its identity first. If F.cal is set, nothing is saved.
    ''' An existing model is saved directly.
    ''' </summary>
    Private Sub CmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
        Dim F As frmNewModel

        F = New frmNewModel
        If Create Then
            F.Report = Report
            F.RType = EReportType.ERTTermBook

            F.ShowDialog()
            If F.cal Then
                Exit Sub
            End If
        End If

        SaveData()

    End Sub

    ''' <summary>
    ''' Always shows the dialog, prefilled with the current code and label. Its Create result
    ''' decides whether SaveData adds a new model or updates one.
    ''' </summary>
    Private Sub CmdSaveTo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSaveTo.Click
        Dim F As frmNewModel
        F = New frmNewModel

        F.Report = Report
        F.RType = EReportType.ERTTermBook
        F.RDefaultCode = RCode.VALUE
        F.RDefaultLabel = RLabel.VALUE

        F.ShowDialog()

        If F.cal Then
            Exit Sub
        End If

        ' Copied before SaveData, which reads Create to choose between AddNew and Update.
        Create = F.Create

        SaveData()
    End Sub
#End Region

#Region "Gestion de la fenêtre"
    ''' <summary>
    ''' Runs on every activation, so the report and graphic callbacks passed to HandleShowReport
    ''' always point at this window's buttons.
    ''' </summary>
    Private Sub mdiTermBook_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        mskDateDeb.Focus()

        'Creation dynamique de l’evenement qui cliquera sur le bouton que nous voulons
        HandleShowReport(AddressOf cmdReport.PerformClick, AddressOf cmdGraphic.PerformClick)
    End Sub

    ''' <summary>
    ''' Takes the main form's running counter as this window's key, registers under it, and bumps
    ''' the counter so the next window gets another key. mdiTermBook_Closed removes the entry with
    ''' the same key.
    ''' </summary>
    Private Sub Form_Initialize_Renamed()
        MDIKey = Trim(Str(mdiMainForm.MDIKey))
        mdiMainForm.MDIs.Add(Me, MDIKey)
        mdiMainForm.MDIKey = mdiMainForm.MDIKey + 1
    End Sub

    ''' <summary>
    ''' The parent is set and shown before registration, so the window joins the MDI list already
    ''' attached to mdiMainForm.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Cet appel est requis par Windows Form Designer.
        InitializeComponent()

        Me.MdiParent = mdiMainForm
        mdiMainForm.Show()
        Form_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' The order matters. InitList must fill the column value lists before LoadList binds data.
    ''' FindReport must fill Report before LoadList reads its criteria through LoadReport. frmLoaded
    ''' is raised only at the end, so UpdateContext runs once on a complete form.
    ''' </summary>
    Private Sub mdiTermBook_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        frmLoaded = False

        mdiMainForm.Cursor = Cursors.WaitCursor
        mdiMainForm.CenterMDI(Me)

        ' The masks start with the period last used, which DisplayReport and SaveData store back
        ' into UI.
        mskDateDeb.Text = UI.StartDate.DateFormatString
        mskDateEnd.Text = UI.EndDate.DateFormatString

        LoadGcmbCalendar()

        LoadMessage()
        InitList()

        If Create = False Then
            MGUIAccount.FindReport(UI.company.Code, EReportType.ERTTermBook, RCode, Report)
            GcmbCalendar.BoundText = Report.CalendarCode.Value
            ' These mappings mirror SaveData: chkDetailGroup comes from Report.Check and chkCmd
            ' from Report.detail.
            chkDetailGroup.CheckState = IIf(Report.Check.Value = True, CheckState.Checked, CheckState.Unchecked)
            chkCmd.CheckState = IIf(Report.detail.Value = True, CheckState.Checked, CheckState.Unchecked)
            Text = Text & " - " & Report.Code.Value
        Else
            ' A new model starts with detail checked.
            chkCmd.CheckState = CheckState.Checked
        End If
        LoadList()

        frmLoaded = True

        UpdateContext()

        mdiMainForm.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Errors from closing the calendar combo's connection are ignored. Error trapping is then
    ''' restored, so a failing removal from MDIs is not hidden.
    ''' </summary>
    Private Sub mdiTermBook_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        On Error Resume Next
        GcmbCalendar.GConnectClose()
        On Error GoTo 0

        ' fermeture de la fenêtre
        mdiMainForm.MDIs.Remove(MDIKey)

    End Sub
#End Region

#Region "Chargement des données du formulaire"
    ''' <summary>
    ''' Captions come from message group EUIADTermBook by ELabel number. Column 1 gets no caption
    ''' here, and cmdEdit uses the global message set instead.
    ''' </summary>
    Private Sub LoadMessage()

        Text = MMessage.FindMessage(EUIAccountDomain.EUIADTermBook, CInt(ELabel.ETitle))
        cmdClose.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTermBook, CInt(ELabel.ELClose))
        lblexp.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTermBook, CInt(ELabel.Elblexp))

        cmdReport.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTermBook, CInt(ELabel.EcmdReport))
        cmdSave.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTermBook, CInt(ELabel.EcmdSave))
        fraDate.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTermBook, CInt(ELabel.EFraDates))
        lblDeb.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTermBook, CInt(ELabel.EDateDeb))
        lblEnd.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTermBook, CInt(ELabel.EDateFin))
        se1 = MMessage.FindMessage(EUIAccountDomain.EUIADTermBook, CInt(ELabel.E1))
        se2 = MMessage.FindMessage(EUIAccountDomain.EUIADTermBook, CInt(ELabel.E2))

        List.Columns(0).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADTermBook, CInt(ELabel.EColCrit))
        ' Column 2 is CVALUE and column 3 is CNAME, matching the indices of X.
        List.Columns(2).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADTermBook, CInt(ELabel.EColvalue))
        List.Columns(3).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADTermBook, CInt(ELabel.EColName))
        chkCmd.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTermBook, CInt(ELabel.echkcmd))

        cmdNew.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTermBook, CInt(ELabel.EcmdNew))
        cmdDelete.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTermBook, CInt(ELabel.EcmdSup))

        lblCalendar.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTermBook, CInt(ELabel.ElblCalendar))
        chkDetailGroup.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTermBook, CInt(ELabel.EchkDetailGroup))
        CmdSaveTo.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTermBook, CInt(ELabel.EcmdSaveTo))
        cmdEdit.Text = UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EEdit)
        cmdGraphic.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTermBook, CInt(ELabel.EcmdGraphic))
        FraLim.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTermBook, CInt(ELabel.efralim))

    End Sub

    ''' <summary>
    ''' Builds X from the saved model: LoadReport fills the collections, then LoadCriteria appends
    ''' each category's rows in turn. Contract types are handled by the loop below, because they
    ''' need both a code and a label.
    ''' </summary>
    Private Sub LoadList()
        Dim sSelect As String
        Dim rs As GBasic.GMDBResultSet = Nothing
        Dim i As Short

        ' Fresh, empty collections, so a new model starts with no criteria, and a failed
        ' LoadReport step leaves later categories empty.
        companys = New GBasic.GBString
        companys.VALUE = ""

        'collection des états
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
        CCS = New GReport.GCollectionGCriteria
        TCCS = New GReport.GCollectionGCriteria
        TCS = New GReport.GCollectionGCriteria
        CS = New GReport.GCollectionGCriteria

        'chargement des listes
        If Create = False Then
            LoadReport()
        End If

        'chargement des sociétés
        sSelect = " Select ltrim(rtrim(Code)) as CCode,Name"
        sSelect = sSelect & " from Company "
        sSelect = sSelect & " order by Code,Name"

        lstExp.DSN = UpgradeSupport.GDataGDGlobal_definst.GD.DSN
        lstExp.SQL = sSelect
        lstExp.BoundColumn = "CCode"
        lstExp.ListField = "Name"
        Call UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResult(sSelect, rs, nbrcomp)

        ' With exactly one company there is nothing to choose, so the list is locked.
        If nbrcomp = 1 Then
            lstExp.GEnabled = False
        End If

        ' A new model defaults to the current company. A saved one uses the company criterion read
        ' by LoadReport, which stays empty if none was stored.
        If Create = True Then ' création d'une fiche
            lstExp.BoundText = UI.company.Code.VALUE
        Else
            lstExp.BoundText = companys.VALUE
        End If

        nbList = 0
        ' The first pass only sizes the array to the total number of rows. nbList is then reset so
        ' that each LoadCriteria call can append and advance it. No company row is counted or
        ' loaded here.
        nbList = Stats.Count + shifts.Count + Users.Count + PVs.Count + CDs.Count + Tickets.Count + Units.Count + ProductTypes.Count + CustomerTypes.Count + Validities.Count + Accs.Count + Types.Count + CCS.Count + TCCS.Count + TCS.Count + CS.Count

        X.Redim(0, nbList - 1, 0, 4)
        nbList = 0

        ' This call order sets the row order in the grid. Statistic groups come last among these,
        ' although they come first in the count.
        LoadCriteria(X, nbList, EReportCriteria.ERCShift, shifts)
        LoadCriteria(X, nbList, EReportCriteria.ERCUser, Users)
        LoadCriteria(X, nbList, EReportCriteria.ERCCashDeskModel, PVs)
        LoadCriteria(X, nbList, EReportCriteria.ERCCashDesk, CDs)
        LoadCriteria(X, nbList, EReportCriteria.ERCTicket, Tickets)
        LoadCriteria(X, nbList, EReportCriteria.ERCProductType, ProductTypes)
        LoadCriteria(X, nbList, EReportCriteria.ERCCustomerType, CustomerTypes)
        LoadCriteria(X, nbList, EReportCriteria.ERCUnit, Units)
        LoadCriteria(X, nbList, EReportCriteria.ERCValidity, Validities)
        LoadCriteria(X, nbList, EReportCriteria.ERCGRPTicketAcc, Accs)
        LoadCriteria(X, nbList, EReportCriteria.ERCGRPTicketType, Types)
        LoadCriteria(X, nbList, EReportCriteria.ERCContractCustomer, CCS)
        LoadCriteria(X, nbList, EReportCriteria.ERCContractCustomerType, TCCS)
        LoadCriteria(X, nbList, EReportCriteria.ERCContract, CS)
        LoadCriteria(X, nbList, EReportCriteria.ERCStatGroup, Stats)

        ' Appends contract type rows after the others. TCS is indexed from 1, hence i - nbList +
        ' 1. Example: after 5 rows and with 2 contract types, rows 5 and 6 take items 1 and 2, the
        ' loop ends with i = 7, and nbList becomes 7. With none, the loop is skipped and i =
        ' nbList.
        For i = nbList To nbList + TCS.Count - 1
            X.VALUE(i, 0) = CLng(EReportCriteria.ERCContractType)
            If TCS.Item(i - nbList + 1).Egality.VALUE = True Then
                X.VALUE(i, 1) = CLng(EEgalCriteria.EEgal)
            Else
                X.VALUE(i, 1) = CLng(EEgalCriteria.ENoEgal)
            End If
            X.VALUE(i, 3) = TCS.Item(i - nbList + 1).Name.VALUE
            X.VALUE(i, 4) = TCS.Item(i - nbList + 1).VALUE.VALUE
            X.VALUE(i, 2) = GetContractTypeLabels(TCS.Item(i - nbList + 1).VALUE.VALUE)
        Next
        nbList = i
        cmdDelete.Enabled = (nbList) > 0

        ' From here the grid edits X directly. UpdateData commits pending edits into it.
        X.BindToGrid(List)

    End Sub

    ''' <summary>
    ''' Each category loads only if every earlier one succeeded. The first failure leaves the
    ''' remaining collections empty and reports no error. Only the first company criterion is kept.
    ''' </summary>
    Private Sub LoadReport()
        Dim criterias As GReport.GCollectionGCriteria
        Dim succes As Boolean = True

        'chargement de la société
        If succes = True Then
            criterias = New GReport.GCollectionGCriteria
            succes = Report.LoadCriteria(EReportCriteria.ERCCompany, criterias)
            If succes = True AndAlso criterias.Count <> 0 Then
                companys.VALUE = criterias.Item(1).Value.Value
            End If
        End If

        'chargement des vacations
        If succes = True Then
            succes = Report.LoadCriteria(EReportCriteria.ERCShift, shifts)
        End If

        'chargement des points de vente
        If succes = True Then
            succes = Report.LoadCriteria(EReportCriteria.ERCCashDeskModel, PVs)
        End If

        'chargement des utilisateurs
        If succes = True Then
            succes = Report.LoadCriteria(EReportCriteria.ERCUser, Users)
        End If

        'chargement des états
        If succes = True Then
            succes = Report.LoadCriteria(EReportCriteria.ERCStatGroup, Stats)
        End If

        'chargement des caisses
        If succes = True Then
            succes = Report.LoadCriteria(EReportCriteria.ERCCashDesk, CDs)
        End If

        'chargement des titres
        If succes = True Then
            succes = Report.LoadCriteria(EReportCriteria.ERCTicket, Tickets)
        End If

        'chargement des types de produit
        If succes = True Then
            succes = Report.LoadCriteria(EReportCriteria.ERCProductType, ProductTypes)
        End If

        'chargement des types de client
        If succes = True Then
            succes = Report.LoadCriteria(EReportCriteria.ERCCustomerType, CustomerTypes)
        End If

        'chargement des unités 
        If succes = True Then
            succes = Report.LoadCriteria(EReportCriteria.ERCUnit, Units)
        End If

        'chargement des validités 
        If succes = True Then
            succes = Report.LoadCriteria(EReportCriteria.ERCValidity, Validities)
        End If

        'chargement des accès 
        If succes = True Then
            succes = Report.LoadCriteria(EReportCriteria.ERCGRPTicketAcc, Accs)
        End If

        'chargement des types 
        If succes = True Then
            succes = Report.LoadCriteria(EReportCriteria.ERCGRPTicketType, Types)
        End If

        'chargement des clients de contrat
        If succes = True Then
            succes = Report.LoadCriteria(EReportCriteria.ERCContractCustomer, CCS)
        End If

        'chargement des types client de contrat
        If succes = True Then
            succes = Report.LoadCriteria(EReportCriteria.ERCContractCustomerType, TCCS)
        End If

        'chargement des types de contrat
        If succes = True Then
            succes = Report.LoadCriteria(EReportCriteria.ERCContractType, TCS)
        End If

        'chargement des contrats
        If succes = True Then
            succes = Report.LoadCriteria(EReportCriteria.ERCContract, CS)
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Any period change re-checks whether Report and Graphic may be enabled.
    ''' </summary>
    Private Sub mskDateDeb_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateDeb.Change
        UpdateContext()
    End Sub

    Private Sub mskDateEnd_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateEnd.Change
        UpdateContext()
    End Sub

    ''' <summary>
    ''' EGTNone asks for the plain report with no chart.
    ''' </summary>
    Private Sub cmdReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReport.Click
        Call DisplayReport(GReport.GDeclaration.EGraphicType.EGTNone)
    End Sub

    ''' <summary>
    ''' Rebuilds every collection and string from the grid so the report and the save use what is on
    ''' screen. Rows whose value is empty or "*" are skipped, so they add no criterion.
    ''' </summary>
    Private Sub InitCollections()
        Dim i As Short

        companys = New GBasic.GBString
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
        Types = New GReport.GCollectionGCriteria
        Accs = New GReport.GCollectionGCriteria
        CCS = New GReport.GCollectionGCriteria
        TCCS = New GReport.GCollectionGCriteria
        TCS = New GReport.GCollectionGCriteria
        CS = New GReport.GCollectionGCriteria

        SStats = ""
        SCompanys = ""
        sShifts = ""
        SUsers = ""
        SPVs = ""
        SCDs = ""
        STickets = ""
        SProductTypes = ""
        SCustomerTypes = ""
        SUnits = ""
        SValidities = ""
        SAccs = ""
        STypes = ""
        SCCS = ""
        STCCS = ""
        STCS = ""
        SCS = ""

        'Mise à jour de la collection des critères
        List.UpdateData()
        For i = 0 To nbList - 1

            If Not (Trim(CStr(X.VALUE(i, 2))) = "" Or Trim(CStr(X.VALUE(i, 2))) = "*") Then
                ' Each row is offered to FillColCrit once per category, with that category's
                ' collection and string. Only the contract type call passes CCODE instead of
                ' CVALUE and True as the last argument.
                FillColCrit(CType(X.VALUE(i, CCRIT), EReportCriteria), CType(X.VALUE(i, CEGAL), EEgalCriteria), CStr(X.VALUE(i, CVALUE)), CStr(X.VALUE(i, CNAME)), EReportCriteria.ERCStatGroup, Stats, SStats, False)
                FillColCrit(CType(X.VALUE(i, CCRIT), EReportCriteria), CType(X.VALUE(i, CEGAL), EEgalCriteria), CStr(X.VALUE(i, CVALUE)), CStr(X.VALUE(i, CNAME)), EReportCriteria.ERCShift, shifts, sShifts, False)
                FillColCrit(CType(X.VALUE(i, CCRIT), EReportCriteria), CType(X.VALUE(i, CEGAL), EEgalCriteria), CStr(X.VALUE(i, CVALUE)), CStr(X.VALUE(i, CNAME)), EReportCriteria.ERCUser, Users, SUsers, False)
                FillColCrit(CType(X.VALUE(i, CCRIT), EReportCriteria), CType(X.VALUE(i, CEGAL), EEgalCriteria), CStr(X.VALUE(i, CVALUE)), CStr(X.VALUE(i, CNAME)), EReportCriteria.ERCCashDeskModel, PVs, SPVs, False)
                FillColCrit(CType(X.VALUE(i, CCRIT), EReportCriteria), CType(X.VALUE(i, CEGAL), EEgalCriteria), CStr(X.VALUE(i, CVALUE)), CStr(X.VALUE(i, CNAME)), EReportCriteria.ERCCashDesk, CDs, SCDs, False)
                FillColCrit(CType(X.VALUE(i, CCRIT), EReportCriteria), CType(X.VALUE(i, CEGAL), EEgalCriteria), CStr(X.VALUE(i, CVALUE)), CStr(X.VALUE(i, CNAME)), EReportCriteria.ERCTicket, Tickets, STickets, False)
                FillColCrit(CType(X.VALUE(i, CCRIT), EReportCriteria), CType(X.VALUE(i, CEGAL), EEgalCriteria), CStr(X.VALUE(i, CVALUE)), CStr(X.VALUE(i, CNAME)), EReportCriteria.ERCProductType, ProductTypes, SProductTypes, False)
                FillColCrit(CType(X.VALUE(i, CCRIT), EReportCriteria), CType(X.VALUE(i, CEGAL), EEgalCriteria), CStr(X.VALUE(i, CVALUE)), CStr(X.VALUE(i, CNAME)), EReportCriteria.ERCCustomerType, CustomerTypes, SCustomerTypes, False)
                FillColCrit(CType(X.VALUE(i, CCRIT), EReportCriteria), CType(X.VALUE(i, CEGAL), EEgalCriteria), CStr(X.VALUE(i, CVALUE)), CStr(X.VALUE(i, CNAME)), EReportCriteria.ERCUnit, Units, SUnits, False)
                FillColCrit(CType(X.VALUE(i, CCRIT), EReportCriteria), CType(X.VALUE(i, CEGAL), EEgalCriteria), CStr(X.VALUE(i, CVALUE)), CStr(X.VALUE(i, CNAME)), EReportCriteria.ERCValidity, Validities, SValidities, False)
                FillColCrit(CType(X.VALUE(i, CCRIT), EReportCriteria), CType(X.VALUE(i, CEGAL), EEgalCriteria), CStr(X.VALUE(i, CVALUE)), CStr(X.VALUE(i, CNAME)), EReportCriteria.ERCGRPTicketAcc, Accs, SAccs, False)
                FillColCrit(CType(X.VALUE(i, CCRIT), EReportCriteria), CType(X.VALUE(i, CEGAL), EEgalCriteria), CStr(X.VALUE(i, CVALUE)), CStr(X.VALUE(i, CNAME)), EReportCriteria.ERCGRPTicketType, Types, STypes, False)
                FillColCrit(CType(X.VALUE(i, CCRIT), EReportCriteria), CType(X.VALUE(i, CEGAL), EEgalCriteria), CStr(X.VALUE(i, CVALUE)), CStr(X.VALUE(i, CNAME)), EReportCriteria.ERCContractCustomer, CCS, SCCS, False)
                FillColCrit(CType(X.VALUE(i, CCRIT), EReportCriteria), CType(X.VALUE(i, CEGAL), EEgalCriteria), CStr(X.VALUE(i, CVALUE)), CStr(X.VALUE(i, CNAME)), EReportCriteria.ERCContractCustomerType, TCCS, STCCS, False)
                FillColCrit(CType(X.VALUE(i, CCRIT), EReportCriteria), CType(X.VALUE(i, CEGAL), EEgalCriteria), CStr(X.VALUE(i, CCODE)), CStr(X.VALUE(i, CNAME)), EReportCriteria.ERCContractType, TCS, STCS, True)
                FillColCrit(CType(X.VALUE(i, CCRIT), EReportCriteria), CType(X.VALUE(i, CEGAL), EEgalCriteria), CStr(X.VALUE(i, CVALUE)), CStr(X.VALUE(i, CNAME)), EReportCriteria.ERCContract, CS, SCS, False)
            End If
        Next

        ' The company comes from the list, not from the grid. SCompanys feeds the report header.
        SCompanys = lstExp.defText
        companys.VALUE = lstExp.BoundText

        'Collection des critères vides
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
        CheckColCrit(CCS, SCCS)
        CheckColCrit(TCCS, STCCS)
        CheckColCrit(TCS, STCS)
        CheckColCrit(CS, SCS)
    End Sub

    ''' <summary>
    ''' The grid stores numeric codes. With Translate on, these value items make it show translated
    ''' names instead. The column 0 list is also the one handed to frmCriteria.Init.
    ''' </summary>
    Private Sub InitList()
        Dim item As C1.Win.C1TrueDBGrid.ValueItem

        With List.Columns(0).ValueItems
            item = New C1.Win.C1TrueDBGrid.ValueItem
            item.Value = CStr(EReportCriteria.ERCStatGroup)
            item.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCStatGroup)
            .Values.Add(item)

            item = New C1.Win.C1TrueDBGrid.ValueItem
            item.Value = CStr(EReportCriteria.ERCShift)
            item.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCShift)
            .Values.Add(item)

            item = New C1.Win.C1TrueDBGrid.ValueItem
            item.Value = CStr(EReportCriteria.ERCUser)
            item.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCUser)
            .Values.Add(item)

            item = New C1.Win.C1TrueDBGrid.ValueItem
            item.Value = CStr(EReportCriteria.ERCCashDeskModel)
            item.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCCashDeskModel)
            .Values.Add(item)

            item = New C1.Win.C1TrueDBGrid.ValueItem
            item.Value = CStr(EReportCriteria.ERCCashDesk)
            item.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCCashDesk)
            .Values.Add(item)

            item = New C1.Win.C1TrueDBGrid.ValueItem
            item.Value = CStr(EReportCriteria.ERCTicket)
            item.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCTicket)
            .Values.Add(item)

            item = New C1.Win.C1TrueDBGrid.ValueItem
            item.Value = CStr(EReportCriteria.ERCUnit)
            item.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCUnit)
            .Values.Add(item)

            item = New C1.Win.C1TrueDBGrid.ValueItem
            item.Value = CStr(EReportCriteria.ERCProductType)
            item.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCProductType)
            .Values.Add(item)

            item = New C1.Win.C1TrueDBGrid.ValueItem
            item.Value = CStr(EReportCriteria.ERCCustomerType)
            item.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCCustomerType)
            .Values.Add(item)

            item = New C1.Win.C1TrueDBGrid.ValueItem
            item.Value = CStr(EReportCriteria.ERCValidity)
            item.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCValidity)
            .Values.Add(item)

            item = New C1.Win.C1TrueDBGrid.ValueItem
            item.Value = CStr(EReportCriteria.ERCGRPTicketType)
            item.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCGRPTicketType)
            .Values.Add(item)

            item = New C1.Win.C1TrueDBGrid.ValueItem
            item.Value = CStr(EReportCriteria.ERCGRPTicketAcc)
            item.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCGRPTicketAcc)
            .Values.Add(item)

            item = New C1.Win.C1TrueDBGrid.ValueItem
            item.Value = CStr(EReportCriteria.ERCContractCustomer)
            item.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCContractCustomer)
            .Values.Add(item)

            item = New C1.Win.C1TrueDBGrid.ValueItem
            item.Value = CStr(EReportCriteria.ERCContractCustomerType)
            item.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCContractCustomerType)
            .Values.Add(item)

            item = New C1.Win.C1TrueDBGrid.ValueItem
            item.Value = CStr(EReportCriteria.ERCContractType)
            item.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCContractType)
            .Values.Add(item)

            item = New C1.Win.C1TrueDBGrid.ValueItem
            item.Value = CStr(EReportCriteria.ERCContract)
            item.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCContract)
            .Values.Add(item)

            .Translate = True
        End With

        ' The equality column shows translated text for EEgal and ENoEgal.
        With List.Columns(1).ValueItems
            item = New C1.Win.C1TrueDBGrid.ValueItem
            item.Value = CStr(EEgalCriteria.EEgal)
            item.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, CInt(EEgalCriteria.EEgal))
            .Values.Add(item)

            item = New C1.Win.C1TrueDBGrid.ValueItem
            item.Value = CStr(EEgalCriteria.ENoEgal)
            item.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, CInt(EEgalCriteria.ENoEgal))
            .Values.Add(item)
            .Translate = True
        End With

    End Sub

    ''' <summary>
    ''' Inclusion rows are drawn in blue and exclusion rows in red. An empty array has no row to
    ''' read, so it is skipped.
    ''' </summary>
    Private Sub List_FetchRowStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles List.FetchRowStyle
        If X.NumberOfRows = 0 Then Exit Sub

        If X.VALUE(e.Row, CEGAL) = CLng(EEgalCriteria.EEgal) Then
            e.CellStyle.ForeColor = Color.Blue
        Else
            e.CellStyle.ForeColor = Color.Red
        End If
    End Sub

    ''' <summary>
    ''' Editing needs a selected row, so an empty grid ignores double clicks.
    ''' </summary>
    Private Sub List_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles List.DoubleClick
        If nbList > 0 Then cmdEdit_Click(Me, System.EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The period dialog reports through shared objects. Cancel left False means the dates are
    ''' used, and writing the masks fires their Change handlers.
    ''' </summary>
    Private Sub cmdPeriod_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPeriod.Click
        Dim StartD, EndD As GBasic.GBDate
        Dim Cancel As GBasic.GBBoolean

        StartD = New GBasic.GBDate
        EndD = New GBasic.GBDate
        Cancel = New GBasic.GBBoolean

        UpgradeSupport.GUIGeskiGUIGlobal_definst.GUG.ShowPeriod(StartD, EndD, Cancel)

        If Cancel.VALUE = False Then
            mskDateDeb.Text = StartD.DateFormatString
            mskDateEnd.Text = EndD.DateFormatString
        End If
    End Sub

    ''' <summary>
    ''' Lists only the current company's calendars of type ECTDaySaturneHoliday. Each is bound by
    ''' its trimmed code and shown as its code followed by its label.
    ''' </summary>
    Private Sub LoadGcmbCalendar()
        Dim SelectQuery As String

        SelectQuery = "SELECT ltrim(rtrim(Code)) AS SCode, Code + ' ' + Label AS SLabel"
        SelectQuery = SelectQuery & " FROM Calendar"
        SelectQuery = SelectQuery & " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal
        SelectQuery = SelectQuery & " AND Type=" & CStr(CalendarType.ECTDaySaturneHoliday)

        GcmbCalendar.DSN = UpgradeSupport.GDataGDGlobal_definst.GD.DSN
        GcmbCalendar.SQL = SelectQuery
        GcmbCalendar.BoundColumn = "SCode"
        GcmbCalendar.ListField = "SLabel"

    End Sub

    Private Sub GcmbCalendar_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GcmbCalendar.Change
        UpdateContext()
    End Sub

    ''' <summary>
    ''' A chosen calendar replaces the manual period. The date fields and the period button are
    ''' disabled, and the detail-group option becomes available. Without a calendar, detail group is
    ''' forced on. Report and Graphic still depend on the masks holding a valid period.
    ''' </summary>
    Private Sub UpdateContext()

        If frmLoaded = False Then Exit Sub

        mskDateDeb.GEnabled = (GcmbCalendar.BoundText = "")
        mskDateEnd.GEnabled = (GcmbCalendar.BoundText = "")
        cmdPeriod.Enabled = (GcmbCalendar.BoundText = "")
        chkDetailGroup.Enabled = (GcmbCalendar.BoundText <> "")
        If GcmbCalendar.BoundText = "" Then
            ' Setting Checked fires chkDetailGroup_CheckStateChanged only on a real change. The
            ' nested UpdateContext finds it already checked, so the calls stop there.
            chkDetailGroup.CheckState = CheckState.Checked
        End If

        cmdReport.Enabled = UpgradeSupport.GUIGUIGlobal_definst.GU.IsPeriodFieldValid(mskDateDeb.Text, mskDateEnd.Text, lblDeb, lblEnd)
        cmdGraphic.Enabled = cmdReport.Enabled
        cmdEdit.Enabled = (nbList > 0)

    End Sub

    ''' <summary>
    ''' Detail (chkCmd) makes sense only with detail group, so unchecking detail group also clears
    ''' and locks chkCmd.
    ''' </summary>
    Private Sub chkDetailGroup_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkDetailGroup.CheckStateChanged
        If frmLoaded = False Then Exit Sub

        chkCmd.Enabled = (chkDetailGroup.CheckState = CheckState.Checked)
        If chkDetailGroup.CheckState = CheckState.Unchecked Then
            chkCmd.CheckState = CheckState.Unchecked
        End If
        UpdateContext()
    End Sub

    'affiche le rapport
    Private Sub DisplayReport(ByRef Graph As GReport.GDeclaration.EGraphicType)

        Dim TermBook As GReport.GReportTermBook
        Dim StartDate As GBasic.GBDate
        Dim EndDate As GBasic.GBDate
        Dim bDetail As Boolean
        Dim DetailGroup As Boolean
        Dim Success As Boolean
        Dim CalendarCode As GBasic.GBString = Nothing
        Dim ModelLabel As GBasic.GBString = New GBasic.GBString

        TermBook = New GReport.GReportTermBook

        ' Repaints and commits grid edits before the slow report work begins.
        Refresh() 'Mise à jour de l’écran
        List.UpdateData()

        'Test des dates 
        StartDate = New GBasic.GBDate
        EndDate = New GBasic.GBDate

        'Lecture des dates
        StartDate.VALUE = CDate(mskDateDeb.Text)
        EndDate.VALUE = CDate(mskDateEnd.Text)
        ' DateDiff(Second, a, b) > 0 means b is later than a. se1 is therefore shown when the
        ' start is before the configured start, or the end is after the configured end.
        If DateDiff(Microsoft.VisualBasic.DateInterval.Second, StartDate.VALUE, UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.StartDate.VALUE) > 0 Or DateDiff(Microsoft.VisualBasic.DateInterval.Second, EndDate.VALUE, UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.EndDate.VALUE) < 0 Then
            GUI.GErrorMessage.DisplaySingleMessage(se1)
            Exit Sub
        End If

        ' se2 is shown when the start is later than the end.
        If DateDiff(Microsoft.VisualBasic.DateInterval.Second, EndDate.VALUE, StartDate.VALUE) > 0 Then
            GUI.GErrorMessage.DisplaySingleMessage(se2)
            Exit Sub
        End If

        mdiMainForm.Cursor = Cursors.WaitCursor

        ' Moves the end to the last second of its day so the whole day is included. Example: an
        ' end of 31 March 00:00:00 becomes 1 April 00:00:00, then 31 March 23:59:59.
        EndDate.VALUE = DateAdd(Microsoft.VisualBasic.DateInterval.Day, 1, EndDate.VALUE)
        EndDate.VALUE = DateAdd(Microsoft.VisualBasic.DateInterval.Second, -1, EndDate.VALUE)

        'Chargement des critères
        InitCollections()

        'Indique s il y a un détail par groupe
        DetailGroup = (chkDetailGroup.CheckState = CheckState.Checked)

        'Indique s il y a un détail
        bDetail = (chkCmd.CheckState = CheckState.Checked)

        'chargement du code du calendrier
        If GcmbCalendar.BoundText = "" Then
        Else
            CalendarCode = New GBasic.GBString
            CalendarCode.VALUE = GcmbCalendar.BoundText
        End If

        Success = TermBook.Make(UI.company, Stats, shifts, Users, PVs, CDs, Tickets, Units, ProductTypes, CustomerTypes, Validities, Types, Accs, CCS, TCCS, TCS, CS, StartDate, EndDate, bDetail, CalendarCode, mdiMainForm.MyStatusBar)

        'Envoi sur l'écran
        If Success Then
            ' The header and the stored UI period use the end day as typed, not the 23:59:59 value
            ' given to Make.
            EndDate.VALUE = CDate(mskDateEnd.Text)
            TermBook.Header(UI.company, SCompanys, Stats, shifts, Users, PVs, CDs, Tickets, Units, ProductTypes, CustomerTypes, Validities, Types, Accs, CCS, TCCS, TCS, CS, StartDate, EndDate, CalendarCode)
            ' The viewer title gets the model's label and code only when the model has a label and
            ' UI.ReportNameFromModel is set. Otherwise ModelLabel stays empty.
            If Report.Label.VALUE <> "" And UI.ReportNameFromModel Then
                ModelLabel.VALUE = Report.Label.VALUE & " (" & Report.Code.VALUE & ")"
            End If
            TermBook.Edit(UI.company, GUI.GReportViewer.DestinationEnum.EWindow, bDetail, DetailGroup, ModelLabel, CalendarCode, Graph)
            UI.StartDate.VALUE = StartDate.VALUE
            UI.EndDate.VALUE = EndDate.VALUE
        End If
        ' The status bar is reset to ready whether or not Make succeeded.
        mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, "")

        mdiMainForm.Cursor = Cursors.Default
        ' The error is shown after the cursor is restored, so the message box does not appear
        ' under a wait cursor.
        If Success = False Then GUI.GErrorMessage.Display(UpgradeSupport.GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)
    End Sub

    ''' <summary>
    ''' Writes the model and all criteria inside one MDB transaction. An existing model first loses
    ''' all its stored criteria and then gets the current set. Any failing step stops the following
    ''' ones, and its result is passed to EndTransaction.
    ''' </summary>
    Private Sub SaveData()
        Dim count As Short
        Dim criteria As GReport.GCriteria
        Dim Success As Boolean = True

        Success = True
        mdiMainForm.Cursor = Cursors.WaitCursor

        'Chargement des critères
        InitCollections()

        MDB.BeginTransaction()

        'suppression des critères de l'état
        If Create = False Then
            Success = Report.DeleteAllCriteria(False)
        End If

        ' The calendar and both check boxes are stored on Report before AddNew or Update writes
        ' it. mdiTermBook_Load reads them back the same way.
        If Success = True Then
            Report.CalendarCode.VALUE = GcmbCalendar.BoundText
            Report.detail.VALUE = (chkCmd.CheckState = CheckState.Checked)
            Report.Check.VALUE = (chkDetailGroup.CheckState = CheckState.Checked)

            If Create = True Then
                Success = Report.AddNew(False) 'création d'une nouveau état
            Else
                Success = Report.Update(False) 'modification d'un état
            End If

            'Par défaut l'état n'a aucun critères
            'Enregistrement des vacations
            If Success = True AndAlso (Not shifts Is Nothing) Then
                For count = 1 To shifts.Count
                    Success = Report.AddLinkCriteria(EReportCriteria.ERCShift, shifts.Item(count), ECriteriaType.ECTGeneral, False)
                    If Not Success Then Exit For
                Next count
            End If

            'Enregistrement de la société
            If (Success = True) AndAlso Not companys.VALUE = "" Then
                criteria = New GReport.GCriteria
                criteria.VALUE.VALUE = companys.VALUE
                criteria.Egality.Value = True

                Success = Report.AddLinkCriteria(EReportCriteria.ERCCompany, criteria, ECriteriaType.ECTGeneral, False)
            End If

            'Enregistrement des points de vente
            If Success = True AndAlso (Not PVs Is Nothing) Then
                For count = 1 To PVs.Count
                    Success = Report.AddLinkCriteria(EReportCriteria.ERCCashDeskModel, PVs.Item(count), ECriteriaType.ECTGeneral, False)
                    If Not Success Then Exit For
                Next count
            End If

            'Enregistrement des utilisateurs
            If Success = True AndAlso (Not Users Is Nothing) Then
                For count = 1 To Users.Count
                    Success = Report.AddLinkCriteria(EReportCriteria.ERCUser, Users.Item(count), ECriteriaType.ECTGeneral, False)
                    If Not Success Then Exit For
                Next count
            End If

            'Enregistrement des états
            If Success = True AndAlso (Not Stats Is Nothing) Then
                For count = 1 To Stats.Count
                    Success = Report.AddLinkCriteria(EReportCriteria.ERCStatGroup, Stats.Item(count), ECriteriaType.ECTGeneral, False)
                    If Not Success Then Exit For
                Next count
            End If

            'Enregistrement des caisses
            If Success = True AndAlso (Not CDs Is Nothing) Then
                For count = 1 To CDs.Count
                    Success = Report.AddLinkCriteria(EReportCriteria.ERCCashDesk, CDs.Item(count), ECriteriaType.ECTGeneral, False)
                    If Not Success Then Exit For
                Next count
            End If


            'Enregistrement des titres
            If Success = True AndAlso (Not Tickets Is Nothing) Then
                For count = 1 To Tickets.Count
                    Success = Report.AddLinkCriteria(EReportCriteria.ERCTicket, Tickets.Item(count), ECriteriaType.ECTGeneral, False)
                    If Not Success Then Exit For
                Next count
            End If

            'Enregistrement des types de produit 
            If Success = True AndAlso (Not ProductTypes Is Nothing) Then
                For count = 1 To ProductTypes.Count
                    Success = Report.AddLinkCriteria(EReportCriteria.ERCProductType, ProductTypes.Item(count), ECriteriaType.ECTGeneral, False)
                    If Not Success Then Exit For
                Next count
            End If

            'Enregistrement des types de client
            If Success = True AndAlso (Not CustomerTypes Is Nothing) Then
                For count = 1 To CustomerTypes.Count
                    Success = Report.AddLinkCriteria(EReportCriteria.ERCCustomerType, CustomerTypes.Item(count), ECriteriaType.ECTGeneral, False)
                    If Not Success Then Exit For
                Next count
            End If

            'Enregistrement des unités
            If Success = True AndAlso (Not Units Is Nothing) Then
                For count = 1 To Units.Count
                    Success = Report.AddLinkCriteria(EReportCriteria.ERCUnit, Units.Item(count), ECriteriaType.ECTGeneral, False)
                    If Not Success Then Exit For
                Next count
            End If

            'Enregistrement des validités
            If Success = True AndAlso (Not Validities Is Nothing) Then
                For count = 1 To Validities.Count
                    Success = Report.AddLinkCriteria(EReportCriteria.ERCValidity, Validities.Item(count), ECriteriaType.ECTGeneral, False)
                    If Not Success Then Exit For
                Next count
            End If

            'Enregistrement des accès 
            If Success = True AndAlso (Not Accs Is Nothing) Then
                For count = 1 To Accs.Count
                    Success = Report.AddLinkCriteria(EReportCriteria.ERCGRPTicketAcc, Accs.Item(count), ECriteriaType.ECTGeneral, False)
                    If Not Success Then Exit For
                Next count
            End If

            'Enregistrement des types de titre
            If Success = True AndAlso (Not Types Is Nothing) Then
                For count = 1 To Types.Count
                    Success = Report.AddLinkCriteria(EReportCriteria.ERCGRPTicketType, Types.Item(count), ECriteriaType.ECTGeneral, False)
                    If Not Success Then Exit For
                Next count
            End If

            'Enregistrement des clients de contrat
            If Success = True AndAlso (Not CCS Is Nothing) Then
                For count = 1 To CCS.Count
                    Success = Report.AddLinkCriteria(EReportCriteria.ERCContractCustomer, CCS.Item(count), ECriteriaType.ECTGeneral, False)
                    If Not Success Then Exit For
                Next count
            End If

            'Enregistrement des types client de contrat
            If Success = True AndAlso (Not TCCS Is Nothing) Then
                For count = 1 To TCCS.Count
                    Success = Report.AddLinkCriteria(EReportCriteria.ERCContractCustomerType, TCCS.Item(count), ECriteriaType.ECTGeneral, False)
                    If Not Success Then Exit For
                Next count
            End If

            'Enregistrement des types de contrat
            If Success = True AndAlso (Not TCS Is Nothing) Then
                For count = 1 To TCS.Count
                    Success = Report.AddLinkCriteria(EReportCriteria.ERCContractType, TCS.Item(count), ECriteriaType.ECTGeneral, False)
                    If Not Success Then Exit For
                Next count
            End If

            'Enregistrement des contrats
            If Success = True AndAlso (Not CS Is Nothing) Then
                For count = 1 To CS.Count
                    Success = Report.AddLinkCriteria(EReportCriteria.ERCContract, CS.Item(count), ECriteriaType.ECTGeneral, False)
                    If Not Success Then Exit For
                Next count
            End If

        End If

        ' Success decides how the transaction ends. On failure the error is shown and the form
        ' keeps its unsaved state, including Create.
        MDB.EndTransaction(Success)
        If Not Success Then
            mdiMainForm.Cursor = Cursors.Default
            GUI.GErrorMessage.Display(UpgradeSupport.GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)
            Exit Sub
        End If

        ' After a successful save, later saves update this model instead of creating another. The
        ' title is rebuilt with the model code.
        Create = False
        ' The period is stored in UI only when both masks hold dates, unlike DisplayReport, which
        ' stores it only after a report is produced.
        If IsDate(mskDateDeb.Text) And IsDate(mskDateEnd.Text) Then
            UI.StartDate.VALUE = CDate(mskDateDeb.Text)
            UI.EndDate.VALUE = CDate(mskDateEnd.Text)
        End If
        Text = MMessage.FindMessage(EUIAccountDomain.EUIADTermBook, CInt(ELabel.ETitle))
        Text = Text & " - " & Report.Code.Value

        mdiMainForm.Cursor = Cursors.Default
    End Sub

    Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click
        Dim criteria As GReport.GCriteria
        Dim book As Short
        Dim frmCriteria As frmCriteria

        ' Edits the selected row. List_DoubleClick calls this handler only while rows exist.
        book = List.Bookmark

        ' The row is copied into a criteria object. Contract type rows send their codes from
        ' CCODE, not their labels.
        criteria = New GReport.GCriteria
        criteria.Criteria.Value = CStr(X.VALUE(book, CCRIT))
        criteria.Egality.Value = (X.VALUE(book, CEGAL) = CLng(EEgalCriteria.EEgal))
        criteria.Name.Value = CStr(X.VALUE(book, CNAME))
        If CLng(criteria.Criteria.Value) <> EReportCriteria.ERCContractType Then
            criteria.Value.Value = CStr(X.VALUE(book, CVALUE))
        Else
            criteria.Value.Value = CStr(X.VALUE(book, CCODE))
        End If

        frmCriteria = New frmCriteria
        InitFrmCriteriaForDate(criteria, frmCriteria)
        ' The dialog's result is not read. The row changes only when criteria.Label.VALUE is true
        ' after it closes.
        frmCriteria.ShowDialog()

        If criteria.Label.VALUE Then
            X.VALUE(book, CCRIT) = CLng(criteria.Criteria.Value)
            X.VALUE(book, CEGAL) = CLng(IIf(criteria.Egality.Value, EEgalCriteria.EEgal, EEgalCriteria.ENoEgal))
            X.VALUE(book, CNAME) = criteria.Name.Value

            ' Same split as in cmdNew: contract types keep the codes in CCODE and show labels in
            ' CVALUE, while other kinds clear CCODE.
            If CLng(criteria.Criteria.Value) <> EReportCriteria.ERCContractType Then
                X.VALUE(book, CCODE) = ""
                X.VALUE(book, CVALUE) = criteria.Value.Value
            Else
                X.VALUE(book, CCODE) = criteria.Value.Value
                X.VALUE(book, CVALUE) = GetContractTypeLabels(criteria.Value.Value)
            End If

            List.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Gives frmCriteria the period in the same form DisplayReport uses: start at 00:00:00 of the
    ''' first day, end at 23:59:59 of the last. A mask that holds no valid date gives the period
    ''' last used (UI).
    ''' </summary>
    Private Sub InitFrmCriteriaForDate(ByVal criteria As GReport.GCriteria, ByRef frmCriteria As frmCriteria)
        Dim StartDate As GBasic.GBDate
        Dim EndDate As GBasic.GBDate

        StartDate = New GBasic.GBDate(CDate(IIf(IsDate(mskDateDeb.Text), mskDateDeb.Text, UI.StartDate.Value)).Date)
        ' Example: an end mask of 31 March gives 31 March 00:00:00, then 1 April 00:00:00, then 31
        ' March 23:59:59.
        EndDate = New GBasic.GBDate(CDate(IIf(IsDate(mskDateEnd.Text), mskDateEnd.Text, UI.EndDate.Value)).Date.AddDays(1).AddSeconds(-1))

        frmCriteria.Init(criteria, List.Columns(0).ValueItems, StartDate, EndDate)
    End Sub

End Class
