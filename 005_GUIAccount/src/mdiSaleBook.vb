' Runs a window for defining, running and saving sale-book report models. The user builds a list
' of filter criteria in a grid backed by the array X. InitCollections sorts those rows into one
' criteria collection per criterion kind; DisplayReport hands the collections to GReportSaleBook
' (Make, Header, Edit), and SaveData writes them into the Report model inside one database
' transaction. On load, FindReport and LoadReport read an existing model, and LoadList turns its
' collections back into grid rows. Once loading is done, UpdateContext and the frmLoaded flag keep
' the date fields, calendar, grouping options and buttons consistent, and the window stays
' registered with the main MDI form under a numeric key until it closes.
Imports GUI
Imports GReport.GDeclaration

Friend Class mdiSaleBook

    Public Save As Boolean 'Indique si l'état est sauvegardé

    ''' <summary>
    ''' Model being edited. FindReport fills it for an existing model, and it is handed to
    ''' frmNewModel for a new one. SaveData writes the grouping, detail and calendar settings and
    ''' all criteria into it.
    ''' </summary>
    Dim Report As New GUIReport 'Contient les critères de l'état
    ''' <summary>
    ''' Key under which this window is stored in the main form's MDIs collection.
    ''' Form_Initialize_Renamed sets it once, and mdiSaleBook_Closed uses it to remove the entry.
    ''' </summary>
    Dim MDIKey As String

    ''' <summary>
    ''' Backing array of the criteria grid, with one row per criterion and five columns addressed by
    ''' the constants below; LoadList binds it to List. Its row count must stay equal to nbList,
    ''' which every add, delete and loop relies on.
    ''' </summary>
    Dim X As New GUI.GXArray

    ''' <summary>
    ''' Column indices into X. CCRIT holds the criterion number and CEGAL holds 0 for an equality,
    ''' another value otherwise. CVALUE is the text shown and filtered on and CNAME a name. CCODE
    ''' holds a code only for criterion 33, whose CVALUE then holds labels from
    ''' GetContractTypeLabels.
    ''' </summary>
    Private Const CCRIT As Short = 0
    Private Const CEGAL As Short = 1
    Private Const CVALUE As Short = 2
    Private Const CNAME As Short = 3
    Private Const CCODE As Short = 4
    ''' <summary>
    ''' Number of rows in X and in the grid. cmdNew and cmdDelete adjust it before resizing X, and
    ''' InitCollections loops over rows 0 to nbList - 1.
    ''' </summary>
    Dim nbList As Short 'le nombre de critères
    Dim SLoad, SHalfLoad As String  'les chaines de caractère de Load 
    ''' <summary>
    ''' Number of companies returned by the company query in LoadList; when it is 1, the company
    ''' list is disabled.
    ''' </summary>
    Dim nbrcomp As Short 'Nombre de compagnie
    Dim nbrUser As Short 'Nombre d'utilisateur
    Dim nbrPV As Short 'Nombre de point de vente
    Dim nbrCD As Short 'Nombre de caisse
    ''' <summary>
    ''' Error texts loaded in LoadMessage: DisplayReport shows se1 when the period leaves the
    ''' configured date range and se2 when the end precedes the start.
    ''' </summary>
    Dim se1, se2 As String 'Chaine de message pour les tickets

    'Pour la sauvegarde
    Dim companys As GBasic.GBString

    ''' <summary>
    ''' One criteria collection per criterion kind, passed to SaleBook.Make and Header and linked to
    ''' the model by SaveData. LoadList creates them and LoadReport fills them from a saved model.
    ''' InitCollections replaces them with new ones built from the grid each time a report runs or a
    ''' model is saved. TCS holds the contract types that the grid shows as criterion 33 rows.
    ''' </summary>
    Dim Stats As GReport.GCollectionGCriteria
    Dim Vouchs As GReport.GCollectionGCriteria
    Dim shifts As GReport.GCollectionGCriteria
    Dim Users As GReport.GCollectionGCriteria
    Dim CDs As GReport.GCollectionGCriteria
    Dim PVs As GReport.GCollectionGCriteria
    Dim Tickets As GReport.GCollectionGCriteria
    Dim ProductTypes As GReport.GCollectionGCriteria
    Dim CustomerTypes As GReport.GCollectionGCriteria
    Dim Units As GReport.GCollectionGCriteria
    Dim Validities As GReport.GCollectionGCriteria
    Dim Types As GReport.GCollectionGCriteria
    Dim Accs As GReport.GCollectionGCriteria
    Dim PGs As GReport.GCollectionGCriteria
    Dim CCS As GReport.GCollectionGCriteria
    Dim TCCS As GReport.GCollectionGCriteria
    Dim TCS As GReport.GCollectionGCriteria
    Dim CS As GReport.GCollectionGCriteria
    Dim VDs As GReport.GCollectionGCriteria
    Dim OperationTypes As GReport.GCollectionGCriteria
    Dim Amounts As GReport.GCollectionGCriteria
    Dim Deposits As GReport.GCollectionGCriteria
    Dim Supers As GReport.GCollectionGCriteria
    Dim ExternalRefs As GReport.GCollectionGCriteria


    ''' <summary>
    ''' Receives the company text from lstExp.defText in InitCollections and is passed to
    ''' SaleBook.Header.
    ''' </summary>
    Dim SCompanys As String

    ''' <summary>
    ''' Text built next to each collection by FillColCrit and CheckColCrit; InitCollections empties
    ''' every one of them before each rebuild.
    ''' </summary>
    Dim SStats As String
    Dim SVouchs As String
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
    Dim SPGs As String
    Dim SCCS As String
    Dim STCCS As String
    Dim STCS As String
    Dim SCS As String
    Dim SOperationTypes As String
    Dim SVDs As String
    Dim SAmounts As String
    Dim SDeposits As String
    Dim SSupers As String
    Dim SExternalRefs As String

    ''' <summary>
    ''' False while mdiSaleBook_Load sets up the controls. This keeps UpdateContext and
    ''' chkDetailGroup_CheckStateChanged idle until all values, including a saved model's, are in
    ''' place.
    ''' </summary>
    Private frmLoaded As Boolean

    ''' <summary>
    ''' Values are message numbers in group EUIADSaleBook, read by LoadMessage. Changing one changes which text
    ''' is shown.
    ''' </summary>
    Private Enum ELabel
        ETitle = 0
        ELClose = 1
        EColCrit = 2 'Libellé du champ criteria
        EColvalue = 3    'Libellé du champ Value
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
        ElblCalendar = 20
        EchkDetailGroup = 21
        ELblSaveTo = 22
        EcmdGraphic = 23
        EColName = 24
    End Enum

    ''' <summary>
    ''' Makes the window a child of the main MDI form and shows that form. Registration in
    ''' Form_Initialize_Renamed then gives each instance its own MDI key before Load runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'Cet appel est requis par le Concepteur Windows Form.
        InitializeComponent()
        Me.MdiParent = GGlobal.mdiMainForm
        GGlobal.mdiMainForm.Show()

        'Lors de l'appel au constructeur, chaque formulaire se charge d'entrer la clé MDI qui le concerne
        'et de l'ajouter à la liste MDIs
        Form_Initialize_Renamed()
    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Edits the selected grid row through frmCriteria. The row is copied into a GCriteria, with
    ''' CEGAL 0 read as equality; for criterion 33 the dialog gets the stored code from CCODE rather
    ''' than the label text in CVALUE. Changes are written back only when Crit.Label converts to
    ''' True after the dialog, otherwise the row is left as it was.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click
        Dim Row As Short = CShort(List.Bookmark)
        Dim Crit As New GReport.GCriteria
        Crit.Criteria.Value = CStr(X.Value(Row, CCRIT))
        Crit.Egality.Value = X.Value(Row, CEGAL) = 0L
        Crit.Name.Value = CStr(X.Value(Row, CNAME))
        If CLng(Crit.Criteria.Value) <> 33 Then
            Crit.Value.Value = CStr(X.Value(Row, CVALUE))
        Else
            Crit.Value.Value = CStr(X.Value(Row, CCODE))
        End If
        Dim frm As New frmCriteria
        InitFrmCriteriaForDate(Crit, frm)
        frm.ShowDialog()
        If CBool(Crit.Label.Value) Then
            X.Value(Row, CCRIT) = CLng(Crit.Criteria.Value)
            X.Value(Row, CEGAL) = CLng(IIf(Crit.Egality.Value, GDeclaration.EEgalCriteria.EEgal, GDeclaration.EEgalCriteria.ENoEgal))
            X.Value(Row, CNAME) = Crit.Name.Value
            ' Switching a row away from criterion 33 clears CCODE, so an old contract-type code
            ' does not stay behind in a row that now filters on CVALUE. For 33, the visible value
            ' becomes the labels for the chosen code.
            If CLng(Crit.Criteria.Value) <> 33 Then
                X.Value(Row, CCODE) = String.Empty
                X.Value(Row, CVALUE) = Crit.Value.Value
            Else
                X.Value(Row, CCODE) = Crit.Value.Value
                X.Value(Row, CVALUE) = GGlobal.GetContractTypeLabels(Crit.Value.Value)
            End If
            ' X was changed directly rather than through the grid, so Refresh is needed to redraw
            ' the grid from it.
            List.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Gives frmCriteria the criterion, the criterion value items built in InitList and a period.
    ''' Each bound comes from its date field when that holds a valid date, otherwise from the
    ''' session dates in GGlobal.UI. The end is moved to the last second of its day by adding one
    ''' day and subtracting one second, so a typed end day becomes that day at 23:59:59.
    ''' </summary>
    Private Sub InitFrmCriteriaForDate(ByVal criteria As GReport.GCriteria, ByRef frmCriteria As frmCriteria)
        Dim StartDate, EndDate As GBasic.GBDate
        StartDate = New GBasic.GBDate(CDate(IIf(IsDate(mskDateDeb.Text), mskDateDeb.Text, GGlobal.UI.StartDate.Value)).Date)
        EndDate = New GBasic.GBDate(CDate(IIf(IsDate(mskDateEnd.Text), mskDateEnd.Text, GGlobal.UI.EndDate.Value)).Date.AddDays(1).AddSeconds(-1))
        frmCriteria.Init(criteria, List.Columns(0).ValueItems, StartDate, EndDate)
    End Sub

    ''' <summary>
    ''' Lets the user pick a graphic type in frmGraphic and builds the report with it; EGTNone skips
    ''' the report. The wait cursor covers both the dialog and the report build.
    ''' </summary>
    Private Sub cmdGraphic_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGraphic.Click
        Dim frm As New frmGraphic
        Me.Cursor = Cursors.WaitCursor
        frm.ShowDialog()
        Dim GType As GReport.GDeclaration.EGraphicType = frm.GType
        If GType <> GReport.GDeclaration.EGraphicType.EGTNone Then
            DisplayReport(GType)
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Adds a criterion through frmCriteria, starting from criterion number 4 with equality. A row
    ''' is added only when the dialog returns OK.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
        Dim Crit As New GReport.GCriteria
        Crit.Criteria.Value = CStr(4)
        Crit.Egality.Value = True
        Crit.Value.Value = String.Empty
        Crit.Name.Value = String.Empty
        Dim frm As New frmCriteria
        InitFrmCriteriaForDate(Crit, frm)
        If frm.ShowDialog() = DialogResult.OK Then
            ' After nbList is raised, the new row goes at index nbList - 1. For the first row, X
            ' is resized to one row of five columns. Otherwise UpdateData first pushes pending
            ' grid edits into X and one row is inserted at the end. Example: with 3 rows, nbList
            ' becomes 4 and row 3 is inserted.
            nbList = nbList + 1S
            If nbList <> 1 Then
                List.UpdateData()
                X.Insert(1, nbList - 1)
            Else
                X.Redim(0, nbList - 1, 0, 4)
            End If
            X.Value(nbList - 1, CCRIT) = CLng(Crit.Criteria.Value)
            X.Value(nbList - 1, CEGAL) = CLng(IIf(Crit.Egality.Value, GDeclaration.EEgalCriteria.EEgal, GDeclaration.EEgalCriteria.ENoEgal))
            X.Value(nbList - 1, CNAME) = Crit.Name.Value
            ' Same split as in cmdEdit_Click: criterion 33 keeps its code in CCODE and shows the
            ' labels from GetContractTypeLabels, while every other criterion keeps its value in
            ' CVALUE with an empty code.
            If CLng(Crit.Criteria.Value) <> 33 Then
                X.Value(nbList - 1, CVALUE) = Crit.Value.Value
                X.Value(nbList - 1, CCODE) = String.Empty
            Else
                X.Value(nbList - 1, CCODE) = Crit.Value.Value
                X.Value(nbList - 1, CVALUE) = GGlobal.GetContractTypeLabels(Crit.Value.Value)
            End If
            ' Selects the new row so that Edit and Delete act on it; UpdateContext then enables
            ' Edit because nbList is above 0.
            List.Bookmark = nbList - 1
            List.Refresh()
            cmdDelete.Enabled = True
            UpdateContext()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected row after confirmation. Any run-time error jumps to L0 and ends the
    ''' handler without a message, skipping the remaining steps.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        On Error GoTo L0
        Dim Row As Short = CShort(List.Bookmark)
        If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then
            ' nbList is lowered before the row is removed from X, and UpdateData runs only while
            ' rows remain.
            nbList = nbList - 1S
            If nbList <> 0 Then
                List.UpdateData()
            End If
            X.Delete(1, Row)
            ' Selection moves to the row above the deleted one, or stays at 0 when the first row
            ' was deleted. Deleting row 3 of 5 selects row 2, and deleting row 0 selects the new
            ' row 0. With no rows left, the bookmark is not touched and Delete is disabled.
            If nbList > 0 Then
                If Row > 0 Then
                    List.Bookmark = Row - 1
                Else
                    List.Bookmark = 0
                End If
            End If
            List.Refresh()
            If nbList = 0 Then
                cmdDelete.Enabled = False
            End If
        End If
        ' Runs even when the user declines, refreshing Edit and the report buttons.
        UpdateContext()
L0:
    End Sub

    ''' <summary>
    ''' ShowPeriod fills StartDate, EndDate and Cancel; the date fields are changed only when the
    ''' dialog was not cancelled.
    ''' </summary>
    Private Sub cmdPeriod_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPeriod.Click
        Dim StartDate As New GBasic.GBDate
        Dim EndDate As New GBasic.GBDate
        Dim Cancel As New GBasic.GBBoolean
        UpgradeSupport.GUIGeskiGUIGlobal_definst.GUG.ShowPeriod(StartDate, EndDate, Cancel)
        If Not Cancel.Value Then
            mskDateDeb.Text = StartDate.DateFormatString()
            mskDateEnd.Text = EndDate.DateFormatString()
        End If
    End Sub

    ''' <summary>
    ''' For a model not yet saved, frmNewModel first asks for its identity on Report, and frm.cal
    ''' set after the dialog aborts the save. An existing model is saved straight away.
    ''' </summary>
    Private Sub CmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
        Dim frm As New frmNewModel
        If Create Then
            frm.Report = Report
            frm.RType = GDeclaration.EReportType.ERTSaleBook
            frm.ShowDialog()
            If frm.cal Then
                Exit Sub
            End If
        End If
        SaveData()
    End Sub

    ''' <summary>
    ''' Save-as: always opens frmNewModel seeded with the current code and label and takes Create
    ''' from the dialog. SaveData therefore adds a new model or updates one, depending on that
    ''' answer. Nothing is saved when frm.cal is set.
    ''' </summary>
    Private Sub CmdSaveTo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSaveTo.Click
        Dim frm As New frmNewModel
        frm.Report = Report
        frm.RType = GDeclaration.EReportType.ERTSaleBook
        frm.RDefaultCode = RCode.Value
        frm.RDefaultLabel = RLabel.Value
        frm.ShowDialog()
        If Not frm.cal Then
            Create = frm.Create
            SaveData()
        End If
    End Sub

    ''' <summary>
    ''' On each activation, puts the focus on the start date and passes the PerformClick methods of
    ''' the report and graphic buttons to HandleShowReport.
    ''' </summary>
    Private Sub mdiSaleBook_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        mskDateDeb.Focus()
        HandleShowReport(AddressOf cmdReport.PerformClick, AddressOf cmdGraphic.PerformClick)
    End Sub

    ''' <summary>
    ''' Str puts a leading space before a non-negative number and Trim removes it, so the key is the
    ''' bare counter value. The counter is raised after use, so the next window gets a different
    ''' key.
    ''' </summary>
    Private Sub Form_Initialize_Renamed()
        MDIKey = Trim(Str(GGlobal.mdiMainForm.MDIKey))
        GGlobal.mdiMainForm.MDIs.Add(Me, MDIKey)
        GGlobal.mdiMainForm.MDIKey = GGlobal.mdiMainForm.MDIKey + 1
    End Sub

    ''' <summary>
    ''' Sets up the window in a fixed order: the calendar source, texts, grouping lists and
    ''' criterion value items all come before LoadList binds X to the grid. frmLoaded turns True
    ''' only at the end, so UpdateContext sets the enabled states once, from the final values.
    ''' </summary>
    Private Sub mdiSaleBook_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        frmLoaded = False
        GGlobal.mdiMainForm.Cursor = Cursors.WaitCursor
        GGlobal.mdiMainForm.CenterMDI(Me)
        mskDateDeb.Text = GGlobal.UI.StartDate.DateFormatString()
        mskDateEnd.Text = GGlobal.UI.EndDate.DateFormatString()
        LoadGcmbCalendar()
        LoadMessage()
        LoadGRPList()
        InitList()
        If Not Create Then
            ' For an existing model, Report is loaded by RCode for the session company, and its
            ' saved calendar, detail flags and three grouping levels are applied to the controls.
            ' A new model starts with detail unchecked.
            GGlobal.MGUIAccount.FindReport(GGlobal.UI.company.Code, GDeclaration.EReportType.ERTSaleBook, RCode, Report)
            GcmbCalendar.BoundText = Report.CalendarCode.Value
            chkDetail.CheckState = IIf(Report.detail.Value, CheckState.Checked, CheckState.Unchecked)
            chkDetailGroup.CheckState = IIf(Report.Check.Value, CheckState.Checked, CheckState.Unchecked)
            ' Grouping levels are stored as numbers and set as the lists' bound text, overwriting
            ' the 0 set in LoadGRPList.
            lstGrp1.BoundText = CStr(Report.CumulType)
            lstGrp2.BoundText = CStr(Report.CumulType2)
            lstGrp3.BoundText = CStr(Report.CumulType3)
            ' Appends the model code to the title, in the same form SaveData uses after a save.
            Me.Text = Me.Text & " - " & Report.Code.Value
        Else
            chkDetail.CheckState = CheckState.Unchecked
        End If
        LoadList()
        frmLoaded = True
        UpdateContext()
        GGlobal.mdiMainForm.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Errors while closing the list controls' connections are ignored, so the removal from MDIs
    ''' under this window's key still runs.
    ''' </summary>
    Private Sub mdiSaleBook_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        On Error Resume Next
        lstGrp1.GConnectClose()
        lstGrp2.GConnectClose()
        lstGrp3.GConnectClose()
        GcmbCalendar.GConnectClose()
        On Error GoTo 0
        GGlobal.mdiMainForm.MDIs.Remove(MDIKey)
    End Sub

    ''' <summary>
    ''' Loads captions from message group EUIADSaleBook by ELabel number and keeps se1 and se2 for
    ''' DisplayReport. Only grid columns 0, 2 and 3 get captions here, and the Edit button's text
    ''' comes from the global message list instead.
    ''' </summary>
    Private Sub LoadMessage()
        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBook, ELabel.ETitle)
        cmdClose.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBook, ELabel.ELClose)
        lblexp.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBook, ELabel.Elblexp)
        SSTab1.TabPages(0).Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBook, ELabel.ETab1)
        SSTab1.TabPages(1).Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBook, ELabel.ETab2)
        cmdReport.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBook, ELabel.EcmdReport)
        cmdSave.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBook, ELabel.EcmdSave)
        fraDate.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBook, ELabel.EFraDates)
        lblDeb.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBook, ELabel.EDateDeb)
        lblEnd.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBook, ELabel.EDateFin)
        se1 = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBook, ELabel.E1)
        se2 = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBook, ELabel.E2)
        List.Columns(0).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBook, ELabel.EColCrit)
        List.Columns(2).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBook, ELabel.EColvalue)
        List.Columns(3).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBook, ELabel.EColName)
        chkDetail.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBook, ELabel.EchkDetail)
        cmdNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBook, ELabel.EcmdNew)
        cmdDelete.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBook, ELabel.EcmdSup)
        lblCalendar.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBook, ELabel.ElblCalendar)
        chkDetailGroup.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBook, ELabel.EchkDetailGroup)
        CmdSaveTo.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBook, ELabel.ELblSaveTo)
        cmdEdit.Text = UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EEdit)
        cmdGraphic.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBook, ELabel.EcmdGraphic)
    End Sub

    ''' <summary>
    ''' Creates empty criteria collections and fills them from the saved model when one exists. It
    ''' then sets up the company list and turns the collections into grid rows. X is sized to the
    ''' sum of all collection counts before any row is written.
    ''' </summary>
    Private Sub LoadList()
        Dim SQL As String
        Dim rs As GBasic.GMDBResultSet = Nothing
        Dim nbrResult As Integer
        Dim i As Short

        companys = New GBasic.GBString
        Stats = New GReport.GCollectionGCriteria
        Vouchs = New GReport.GCollectionGCriteria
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
        VDs = New GReport.GCollectionGCriteria
        OperationTypes = New GReport.GCollectionGCriteria
        Amounts = New GReport.GCollectionGCriteria
        Deposits = New GReport.GCollectionGCriteria
        shifts = New GReport.GCollectionGCriteria
        Supers = New GReport.GCollectionGCriteria
        ExternalRefs = New GReport.GCollectionGCriteria

        ' LoadReport fills the collections in place, so it needs them created first.
        If Not Create Then
            LoadReport()
        End If

        ' Company list source: trimmed code as bound value, name as shown text. The same query is
        ' also run once here only to count companies, and its result set is closed right away.
        SQL = " SELECT ltrim(rtrim(Code)) AS CCode,Name"
        SQL = SQL & " FROM Company "
        SQL = SQL & " ORDER BY Code,Name"
        lstExp.DSN = UpgradeSupport.GDataGDGlobal_definst.GD.DSN
        lstExp.SQL = SQL
        lstExp.BoundColumn = "CCode"
        lstExp.ListField = "Name"
        UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResult(SQL, rs, nbrResult)
        ' nbrResult is the row count reported by ExecuteQueryWithResult.
        nbrcomp = CShort(nbrResult)
        If rs IsNot Nothing Then
            rs.Close()
        End If
        If nbrcomp = 1 Then
            lstExp.GEnabled = False
        End If
        ' A new model defaults to the session company; an existing one shows the company saved in
        ' the model, which stays empty if none was saved.
        If Create Then
            lstExp.BoundText = GGlobal.UI.company.Code.Value
        Else
            lstExp.BoundText = companys.Value
        End If

        ' The sum includes TCS, whose rows are written by the loop below rather than by
        ' LoadCriteria. Redim gives rows 0 to nbList - 1 and columns 0 to 4. nbList is then reset
        ' and passed along as the write position.
        nbList = CShort(Users.Count + PVs.Count + CDs.Count + Tickets.Count + Units.Count + ProductTypes.Count + CustomerTypes.Count + Validities.Count + Accs.Count + Types.Count + PGs.Count + CCS.Count + TCCS.Count + TCS.Count + CS.Count + VDs.Count + Stats.Count + Vouchs.Count + OperationTypes.Count + Deposits.Count + shifts.Count + Amounts.Count + Supers.Count + ExternalRefs.Count)
        X.Redim(0, nbList - 1, 0, 4)
        nbList = 0
        ' Rows are written kind by kind in this order, so the grid lists criteria grouped by kind,
        ' with the contract-type rows from the loop below last.
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCUser, Users)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCCashDeskModel, PVs)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCCashDesk, CDs)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCTicket, Tickets)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCProductType, ProductTypes)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCCustomerType, CustomerTypes)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCUnit, Units)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCValidity, Validities)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCGRPTicketAcc, Accs)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCGRPTicketType, Types)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCPriceGroup, PGs)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCContractCustomer, CCS)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCContractCustomerType, TCCS)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCContract, CS)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCValidityDate, VDs)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCStatGroup, Stats)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCVoucher, Vouchs)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCOperationType, OperationTypes)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCAmount, Amounts)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCSaleDeposit, Deposits)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCSupervisorCode, Supers)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCExternalref, ExternalRefs)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCShift, shifts)

        ' Contract-type rows are written by hand with criterion 33, the code in CCODE and the
        ' labels in CVALUE. TCS is indexed from 1, hence i - nbList + 1. Example: if writing
        ' starts at row 5 and TCS holds 2 entries, rows 5 and 6 take TCS(1) and TCS(2), and the
        ' loop leaves i at 7.
        For i = nbList To nbList + TCS.Count - 1
            X.Value(i, CCRIT) = 33L
            If TCS(i - nbList + 1).Egality.Value Then
                X.Value(i, CEGAL) = 0L
            Else
                X.Value(i, CEGAL) = 1L
            End If
            X.Value(i, CNAME) = TCS(i - nbList + 1).Name.Value
            X.Value(i, CCODE) = TCS(i - nbList + 1).Value.Value
            X.Value(i, CVALUE) = GGlobal.GetContractTypeLabels(TCS(i - nbList + 1).Value.Value)
        Next
        ' After the loop, i is one past the last row written, or the start row when TCS is empty,
        ' so nbList becomes the row count.
        nbList = i

        cmdDelete.Enabled = nbList > 0
        ' Binding comes last so the grid shows the finished array.
        X.BindToGrid(List)
    End Sub

    ''' <summary>
    ''' Reads each criterion kind of the saved model into its collection and stops at the first
    ''' LoadCriteria that returns False, leaving later collections empty. Of the company criteria
    ''' only the first value is kept, in companys. Contract types go to TCS here, and LoadList turns
    ''' them into criterion 33 rows.
    ''' </summary>
    Private Sub LoadReport()
        Dim ok As Boolean = True
        Dim Crits As GReport.GCollectionGCriteria

        If ok Then
            Crits = New GReport.GCollectionGCriteria
            ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCompany, Crits)
            If ok AndAlso Crits.Count <> 0 Then
                companys.Value = Crits(1).Value.Value
            End If
        End If
        If ok Then
            ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCStatGroup, Stats)
        End If
        If ok Then
            ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCVoucher, Vouchs)
        End If
        If ok Then
            ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCUser, Users)
        End If
        If ok Then
            ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCashDeskModel, PVs)
        End If
        If ok Then
            ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCashDesk, CDs)
        End If
        If ok Then
            ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCTicket, Tickets)
        End If
        If ok Then
            ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCProductType, ProductTypes)
        End If
        If ok Then
            ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCustomerType, CustomerTypes)
        End If
        If ok Then
            ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCUnit, Units)
        End If
        If ok Then
            ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCValidity, Validities)
        End If
        If ok Then
            ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCGRPTicketAcc, Accs)
        End If
        If ok Then
            ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCGRPTicketType, Types)
        End If
        If ok Then
            ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCPriceGroup, PGs)
        End If
        If ok Then
            ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCContractCustomer, CCS)
        End If
        If ok Then
            ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCContractCustomerType, TCCS)
        End If
        If ok Then
            ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCContractType, TCS)
        End If
        If ok Then
            ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCContract, CS)
        End If
        If ok Then
            ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCOperationType, OperationTypes)
        End If
        If ok Then
            ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCValidityDate, VDs)
        End If
        If ok Then
            ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCAmount, Amounts)
        End If
        If ok Then
            ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCSaleDeposit, Deposits)
        End If
        If ok Then
            ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCShift, shifts)
        End If
        If ok Then
            ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCSupervisorCode, Supers)
        End If
        If ok Then
            ok = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCExternalref, ExternalRefs)
        End If
    End Sub

    ''' <summary>
    ''' Points the three grouping lists at the application database and the current language before
    ''' their domain and starting value are set.
    ''' </summary>
    Private Sub LoadGRPList()
        lstGrp1.DatabaseName = GGlobal.UI.MDataBaseName
        lstGrp1.Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
        ' All three grouping lists share domain EUIADSaleBookGrpCriteria and start at 0. Load overwrites these values for
        ' a saved model.
        lstGrp1.Domain = CStr(EUIAccountDomain.EUIADSaleBookGrpCriteria)
        lstGrp1.BoundText = CStr(0)
        lstGrp2.DatabaseName = GGlobal.UI.MDataBaseName
        lstGrp2.Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
        lstGrp2.Domain = CStr(EUIAccountDomain.EUIADSaleBookGrpCriteria)
        lstGrp2.BoundText = CStr(0)
        lstGrp3.DatabaseName = GGlobal.UI.MDataBaseName
        lstGrp3.Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
        lstGrp3.Domain = CStr(EUIAccountDomain.EUIADSaleBookGrpCriteria)
        lstGrp3.BoundText = CStr(0)
    End Sub

    ''' <summary>
    ''' Any change to either date re-runs UpdateContext, which decides whether the period allows
    ''' Report and Graphic.
    ''' </summary>
    Private Sub mskDateDeb_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateDeb.Change
        UpdateContext()
    End Sub

    Private Sub mskDateEnd_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateEnd.Change
        UpdateContext()
    End Sub

    ''' <summary>
    ''' A plain report is a DisplayReport call with EGTNone as the graphic type.
    ''' </summary>
    Private Sub cmdReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReport.Click
        Dim GType As GReport.GDeclaration.EGraphicType = GReport.GDeclaration.EGraphicType.EGTNone
        DisplayReport(GType)
    End Sub

    ''' <summary>
    ''' Builds and shows the sale book. The period is checked against the configured range (se1) and
    ''' for order (se2), and InitCollections turns the grid into collections. The grouping stat
    ''' groups are then checked, Make collects the data, Header fills the heading and Edit shows the
    ''' result in a window. On success the typed period becomes the session period.
    ''' </summary>
    Private Sub DisplayReport(ByRef GType As GReport.GDeclaration.EGraphicType)
        Dim SaleBook As New GReport.GReportSaleBook
        Dim StartDate As New GBasic.GBDate
        Dim EndDate As New GBasic.GBDate
        Dim Grp1, Grp3, Grp2 As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim ok, Detail, DetailGroup As Boolean
        Dim Title As New GBasic.GBString
        Dim CalendarCode As GBasic.GBString = Nothing

        ' UpdateData pushes an edit still open in the grid into X before the dates and criteria
        ' are read.
        Me.Refresh()
        List.UpdateData()
        ' CDate throws on text that is not a date; cmdReport and cmdGraphic are enabled only while
        ' IsPeriodFieldValid accepts both fields.
        StartDate.Value = CDate(mskDateDeb.Text)
        EndDate.Value = CDate(mskDateEnd.Text)
        ' DateDiff(second, a, b) is b minus a. A positive first test means the configured start is
        ' later than StartDate, and a negative second test means the configured end is earlier
        ' than EndDate. Either way the period leaves the configured range.
        If DateDiff(DateInterval.Second, StartDate.Value, UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.StartDate.Value) > 0 Or DateDiff(DateInterval.Second, EndDate.Value, UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.EndDate.Value) < 0 Then
            GUI.GErrorMessage.DisplaySingleMessage(se1)
            Exit Sub
        End If
        ' A positive difference means StartDate lies after EndDate.
        If DateDiff(DateInterval.Second, EndDate.Value, StartDate.Value) > 0 Then
            GUI.GErrorMessage.DisplaySingleMessage(se2)
            Exit Sub
        End If

        GGlobal.mdiMainForm.Cursor = Cursors.WaitCursor
        ' Make gets the end moved to the last second of its day, so the whole end day is covered;
        ' the typed day is restored before Header.
        EndDate.Value = DateAdd(DateInterval.Day, 1, EndDate.Value)
        EndDate.Value = DateAdd(DateInterval.Second, -1, EndDate.Value)
        InitCollections()
        ' Grouping levels are the bound codes of the three lists, all from domain
        ' EUIADSaleBookGrpCriteria.
        Grp1 = CShort(lstGrp1.BoundText)
        Grp2 = CShort(lstGrp2.BoundText)
        Grp3 = CShort(lstGrp3.BoundText)
        DetailGroup = chkDetailGroup.CheckState = CheckState.Checked
        Detail = chkDetail.CheckState = CheckState.Checked

        ' Make runs only when IsStatGroupDisconnected returns True for the company, the three
        ' levels and the stat-group criteria. On False no report is built and the error at the end
        ' is shown.
        ok = UpgradeSupport.GReportGRGlobal_definst.GR.IsStatGroupDisconnected(GGlobal.UI.company.Code, Grp1, Grp2, Grp3, Stats)
        If ok Then
            ' An empty calendar choice leaves CalendarCode as Nothing for Make, Header and Edit.
            If GcmbCalendar.BoundText <> String.Empty Then
                CalendarCode = New GBasic.GBString
                CalendarCode.Value = GcmbCalendar.BoundText
            End If
            ok = SaleBook.Make(companys, Stats, Vouchs, shifts, Users, PVs, CDs, Tickets, Units, ProductTypes, CustomerTypes, Validities, Types, Accs, PGs, CCS, TCCS, TCS, CS, VDs, Amounts, OperationTypes, Deposits, Supers, ExternalRefs, StartDate, EndDate, CalendarCode, Grp1, Grp2, Grp3, Detail, DetailGroup, GGlobal.mdiMainForm.MyStatusBar)
        End If
        If ok Then
            ' The heading shows the end day as typed, not the 23:59:59 bound used by Make.
            EndDate.Value = CDate(mskDateEnd.Text)
            SaleBook.Header(GGlobal.UI.company, SCompanys, Stats, Vouchs, shifts, Users, PVs, CDs, Tickets, Units, ProductTypes, CustomerTypes, Validities, Types, Accs, PGs, CCS, TCCS, TCS, CS, VDs, Amounts, OperationTypes, Deposits, Supers, ExternalRefs, StartDate, EndDate, CalendarCode)
            ' The title shows the model's label and code only when the model has a label and
            ' GGlobal.UI.ReportNameFromModel is set; otherwise Title stays empty.
            If Report.Label.Value <> String.Empty And GGlobal.UI.ReportNameFromModel Then
                Title.Value = Report.Label.Value & " (" & Report.Code.Value & ")"
            End If
            SaleBook.Edit(GUI.GReportViewer.DestinationEnum.EWindow, Grp1, Grp2, Grp3, Detail, DetailGroup, Title, CalendarCode, GType)
            ' Stores the period for later windows; EndDate holds the typed day again here.
            GGlobal.UI.StartDate.Value = StartDate.Value
            GGlobal.UI.EndDate.Value = EndDate.Value
        End If
        ' The status bar and cursor are reset on both paths, and the GA.Error message is shown
        ' only when a step failed. The early exits above return before the wait cursor is set.
        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
        GGlobal.mdiMainForm.Cursor = Cursors.Default
        If Not ok Then
            GUI.GErrorMessage.Display(UpgradeSupport.GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds all criteria collections and their texts from the current grid rows, then takes the
    ''' company from lstExp. DisplayReport and SaveData both call it first, so both use exactly what
    ''' the grid shows. companys must already exist, which LoadList ensures at load.
    ''' </summary>
    Private Sub InitCollections()
        Dim i As Short

        companys.Value = String.Empty
        Stats = New GReport.GCollectionGCriteria
        Vouchs = New GReport.GCollectionGCriteria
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
        PGs = New GReport.GCollectionGCriteria
        CCS = New GReport.GCollectionGCriteria
        TCCS = New GReport.GCollectionGCriteria
        TCS = New GReport.GCollectionGCriteria
        CS = New GReport.GCollectionGCriteria
        VDs = New GReport.GCollectionGCriteria
        OperationTypes = New GReport.GCollectionGCriteria
        Amounts = New GReport.GCollectionGCriteria
        Deposits = New GReport.GCollectionGCriteria
        shifts = New GReport.GCollectionGCriteria
        Supers = New GReport.GCollectionGCriteria
        ExternalRefs = New GReport.GCollectionGCriteria

        SStats = String.Empty
        SVouchs = String.Empty
        SCompanys = String.Empty
        SUsers = String.Empty
        SPVs = String.Empty
        SCDs = String.Empty
        STickets = String.Empty
        SProductTypes = String.Empty
        SCustomerTypes = String.Empty
        SUnits = String.Empty
        SValidities = String.Empty
        SAccs = String.Empty
        STypes = String.Empty
        SPGs = String.Empty
        SCCS = String.Empty
        STCCS = String.Empty
        STCS = String.Empty
        SCS = String.Empty
        SVDs = String.Empty
        SOperationTypes = String.Empty
        SAmounts = String.Empty
        SDeposits = String.Empty
        sShifts = String.Empty
        SSupers = String.Empty
        SExternalRefs = String.Empty

        List.UpdateData()
        ' Rows whose value is blank or a single * add no criterion. Each remaining row is offered
        ' to every FillColCrit call, one per criterion kind, along with that kind's collection and
        ' text.
        For i = 0 To nbList - 1
            If Not (Trim(CStr(X.Value(i, CVALUE))) = String.Empty Or Trim(CStr(X.Value(i, CVALUE))) = "*") Then
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCStatGroup, Stats, SStats, False)
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCVoucher, Vouchs, SVouchs, False)
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCUser, Users, SUsers, False)
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCCashDeskModel, PVs, SPVs, False)
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCCashDesk, CDs, SCDs, False)
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCTicket, Tickets, STickets, False)
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCProductType, ProductTypes, SProductTypes, False)
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCCustomerType, CustomerTypes, SCustomerTypes, False)
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCUnit, Units, SUnits, False)
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCValidity, Validities, SValidities, False)
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCGRPTicketAcc, Accs, SAccs, False)
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCGRPTicketType, Types, STypes, False)
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCPriceGroup, PGs, SPGs, False)
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCContractCustomer, CCS, SCCS, False)
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCContractCustomerType, TCCS, STCCS, False)
                ' Contract types are the one kind filled from CCODE rather than CVALUE, and the
                ' only call whose last argument is True.
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CCODE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCContractType, TCS, STCS, True)
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCContract, CS, SCS, False)
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCValidityDate, VDs, SVDs, False)
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCOperationType, OperationTypes, SOperationTypes, False)
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCAmount, Amounts, SAmounts, False)
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCSaleDeposit, Deposits, SDeposits, False)
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCShift, shifts, sShifts, False)
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCSupervisorCode, Supers, SSupers, False)
                GGlobal.FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCExternalref, ExternalRefs, SExternalRefs, False)
            End If
        Next

        ' The company comes from the list control, not from a grid row; its shown text is appended
        ' to SCompanys for the report header.
        SCompanys &= lstExp.defText
        companys.Value = lstExp.BoundText

        ' CheckColCrit runs once per collection with its text, only after every row has been
        ' placed.
        GGlobal.CheckColCrit(Stats, SStats)
        GGlobal.CheckColCrit(Vouchs, SVouchs)
        GGlobal.CheckColCrit(Tickets, STickets)
        GGlobal.CheckColCrit(ProductTypes, SProductTypes)
        GGlobal.CheckColCrit(CustomerTypes, SCustomerTypes)
        GGlobal.CheckColCrit(Units, SUnits)
        GGlobal.CheckColCrit(Validities, SValidities)
        GGlobal.CheckColCrit(Users, SUsers)
        GGlobal.CheckColCrit(PVs, SPVs)
        GGlobal.CheckColCrit(CDs, SCDs)
        GGlobal.CheckColCrit(Accs, SAccs)
        GGlobal.CheckColCrit(Types, STypes)
        GGlobal.CheckColCrit(PGs, SPGs)
        GGlobal.CheckColCrit(CCS, SCCS)
        GGlobal.CheckColCrit(TCCS, STCCS)
        GGlobal.CheckColCrit(TCS, STCS)
        GGlobal.CheckColCrit(CS, SCS)
        GGlobal.CheckColCrit(VDs, SVDs)
        GGlobal.CheckColCrit(OperationTypes, SOperationTypes)
        GGlobal.CheckColCrit(Amounts, SAmounts)
        GGlobal.CheckColCrit(Deposits, SDeposits)
        GGlobal.CheckColCrit(shifts, sShifts)
        GGlobal.CheckColCrit(Supers, SSupers)
        GGlobal.CheckColCrit(ExternalRefs, SExternalRefs)
    End Sub

    Private Sub InitList()
        Dim Item As C1.Win.C1TrueDBGrid.ValueItem

        ' Column 0 maps each criterion number to the message of group EUIADReportCriteria with the same number. The
        ' order of addition is the order of the list. With Translate set, the grid shows these
        ' texts instead of the stored numbers.
        With List.Columns(0).ValueItems
            Item = New C1.Win.C1TrueDBGrid.ValueItem
            Item.Value = CStr(1)
            Item.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 1)
            .Values.Add(Item)
            Item = New C1.Win.C1TrueDBGrid.ValueItem
            Item.Value = CStr(2)
            Item.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 2)
            .Values.Add(Item)
            Item = New C1.Win.C1TrueDBGrid.ValueItem
            Item.Value = CStr(3)
            Item.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 3)
            .Values.Add(Item)
            Item = New C1.Win.C1TrueDBGrid.ValueItem
            Item.Value = CStr(4)
            Item.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 4)
            .Values.Add(Item)
            Item = New C1.Win.C1TrueDBGrid.ValueItem
            Item.Value = CStr(39)
            Item.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 39)
            .Values.Add(Item)
            Item = New C1.Win.C1TrueDBGrid.ValueItem
            Item.Value = CStr(40)
            Item.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 40)
            .Values.Add(Item)
            Item = New C1.Win.C1TrueDBGrid.ValueItem
            Item.Value = CStr(15)
            Item.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 15)
            .Values.Add(Item)
            Item = New C1.Win.C1TrueDBGrid.ValueItem
            Item.Value = CStr(41)
            Item.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 41)
            .Values.Add(Item)
            Item = New C1.Win.C1TrueDBGrid.ValueItem
            Item.Value = CStr(5)
            Item.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 5)
            .Values.Add(Item)
            Item = New C1.Win.C1TrueDBGrid.ValueItem
            Item.Value = CStr(6)
            Item.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 6)
            .Values.Add(Item)
            Item = New C1.Win.C1TrueDBGrid.ValueItem
            Item.Value = CStr(12)
            Item.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 12)
            .Values.Add(Item)
            Item = New C1.Win.C1TrueDBGrid.ValueItem
            Item.Value = CStr(8)
            Item.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 8)
            .Values.Add(Item)
            Item = New C1.Win.C1TrueDBGrid.ValueItem
            Item.Value = CStr(32)
            Item.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 32)
            .Values.Add(Item)
            Item = New C1.Win.C1TrueDBGrid.ValueItem
            Item.Value = CStr(33)
            Item.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 33)
            .Values.Add(Item)
            Item = New C1.Win.C1TrueDBGrid.ValueItem
            Item.Value = CStr(34)
            Item.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 34)
            .Values.Add(Item)
            Item = New C1.Win.C1TrueDBGrid.ValueItem
            Item.Value = CStr(23)
            Item.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 23)
            .Values.Add(Item)
            Item = New C1.Win.C1TrueDBGrid.ValueItem
            Item.Value = CStr(25)
            Item.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 25)
            .Values.Add(Item)
            Item = New C1.Win.C1TrueDBGrid.ValueItem
            Item.Value = CStr(29)
            Item.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 29)
            .Values.Add(Item)
            Item = New C1.Win.C1TrueDBGrid.ValueItem
            Item.Value = CStr(35)
            Item.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 35)
            .Values.Add(Item)
            Item = New C1.Win.C1TrueDBGrid.ValueItem
            Item.Value = CStr(36)
            Item.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 36)
            .Values.Add(Item)
            Item = New C1.Win.C1TrueDBGrid.ValueItem
            Item.Value = CStr(37)
            Item.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 37)
            .Values.Add(Item)
            Item = New C1.Win.C1TrueDBGrid.ValueItem
            Item.Value = CStr(19)
            Item.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 19)
            .Values.Add(Item)
            ' Criterion 43 is offered in the list only when GGBasic.IsNewCashDesk is True.
            If GBasic.GGBasic.IsNewCashDesk Then
                Item = New C1.Win.C1TrueDBGrid.ValueItem
                Item.Value = CStr(43)
                Item.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 43)
                .Values.Add(Item)
            End If
            Item = New C1.Win.C1TrueDBGrid.ValueItem
            Item.Value = CStr(44)
            Item.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 44)
            .Values.Add(Item)
            .Translate = True
        End With

        ' Column 1 translates the CEGAL values 0 and 1 into the texts of message group
        ' EUIADEgalCriteria.
        With List.Columns(1).ValueItems
            Item = New C1.Win.C1TrueDBGrid.ValueItem
            Item.Value = CStr(0)
            Item.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, 0)
            .Values.Add(Item)
            Item = New C1.Win.C1TrueDBGrid.ValueItem
            Item.Value = CStr(1)
            Item.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, 1)
            .Values.Add(Item)
            .Translate = True
        End With
    End Sub

    ''' <summary>
    ''' Colours each row by its CEGAL value: blue for 0 (equality), red for anything else. The
    ''' NumberOfRows check avoids reading X while it has no rows.
    ''' </summary>
    Private Sub List_FetchRowStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles List.FetchRowStyle
        If X.NumberOfRows <> 0 Then
            If X.Value(e.Row, CEGAL) = 0L Then
                e.CellStyle.ForeColor = Color.Blue
            Else
                e.CellStyle.ForeColor = Color.Red
            End If
        End If
    End Sub

    ''' <summary>
    ''' Double-click edits the selected row only when rows exist, since cmdEdit_Click reads that row
    ''' from X.
    ''' </summary>
    Private Sub List_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles List.DoubleClick
        If nbList > 0 Then
            cmdEdit_Click(Me, System.EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Calendar choices are the calendars of the session company with Type 3, bound by trimmed code
    ''' and shown as code followed by label. The company condition text comes from VBtoSQLEgal on
    ''' the company code.
    ''' </summary>
    Private Sub LoadGcmbCalendar()
        Dim SQL As String = "SELECT ltrim(rtrim(Code)) AS SCode, Code + ' ' + Label AS SLabel"
        SQL = SQL & " FROM Calendar"
        SQL = SQL & " WHERE CompanyCode" & GGlobal.UI.company.Code.VBtoSQLEgal()
        SQL = SQL & " AND Type=" & CStr(3)
        GcmbCalendar.DSN = UpgradeSupport.GDataGDGlobal_definst.GD.DSN
        GcmbCalendar.SQL = SQL
        GcmbCalendar.BoundColumn = "SCode"
        GcmbCalendar.ListField = "SLabel"
    End Sub

    Private Sub GcmbCalendar_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GcmbCalendar.Change
        UpdateContext()
    End Sub

    ''' <summary>
    ''' Does nothing while loading. With no calendar chosen, the date fields and period button are
    ''' enabled and detail-group is forced on and disabled. Choosing a calendar disables the dates
    ''' and lets the user clear detail-group. Report and Graphic follow IsPeriodFieldValid on the
    ''' two date texts, and Edit needs at least one row.
    ''' </summary>
    Private Sub UpdateContext()
        If frmLoaded Then
            mskDateDeb.GEnabled = GcmbCalendar.BoundText = String.Empty
            mskDateEnd.GEnabled = GcmbCalendar.BoundText = String.Empty
            cmdPeriod.Enabled = GcmbCalendar.BoundText = String.Empty
            chkDetailGroup.Enabled = GcmbCalendar.BoundText <> String.Empty
            If GcmbCalendar.BoundText = String.Empty Then
                ' When the box was unchecked, this raises chkDetailGroup_CheckStateChanged, which
                ' re-enables the grouping lists and the detail box.
                chkDetailGroup.CheckState = CheckState.Checked
            End If
            cmdEdit.Enabled = nbList > 0
            cmdReport.Enabled = UpgradeSupport.GUIGUIGlobal_definst.GU.IsPeriodFieldValid(mskDateDeb.Text, mskDateEnd.Text, lblDeb, lblEnd)
            cmdGraphic.Enabled = cmdReport.Enabled
        End If
    End Sub

    ''' <summary>
    ''' The grouping lists and the detail box are usable only while detail-group is checked, and
    ''' unchecking it also clears detail. The handler then calls UpdateContext, which sets the box
    ''' again when no calendar is chosen.
    ''' </summary>
    Private Sub chkDetailGroup_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkDetailGroup.CheckStateChanged
        If frmLoaded Then
            lstGrp1.GEnabled = chkDetailGroup.CheckState = CheckState.Checked
            lstGrp2.GEnabled = chkDetailGroup.CheckState = CheckState.Checked
            lstGrp3.GEnabled = chkDetailGroup.CheckState = CheckState.Checked
            chkDetail.Enabled = chkDetailGroup.CheckState = CheckState.Checked
            If chkDetailGroup.CheckState = CheckState.Unchecked Then
                chkDetail.CheckState = CheckState.Unchecked
            End If
            UpdateContext()
        End If
    End Sub

    ''' <summary>
    ''' Writes the model and its criteria in one transaction, starting from the collections
    ''' InitCollections builds from the grid. An existing model has all its criteria deleted and its
    ''' fields updated, while a new one is added; then every criterion is linked again. A failure
    ''' leaves ok False, skips the later steps and is passed to EndTransaction.
    ''' </summary>
    Private Sub SaveData()
        Dim ok As Boolean = True
        Dim i As Short
        Dim Crit As GReport.GCriteria

        GGlobal.mdiMainForm.Cursor = Cursors.WaitCursor
        InitCollections()
        GGlobal.MDB.BeginTransaction()
        If Not Create Then
            ok = Report.DeleteAllCriteria(False)
        End If
        If ok Then
            ' Saved settings are the three grouping levels, the detail and detail-group flags and
            ' the calendar code; mdiSaleBook_Load applies them back to the controls.
            Report.CumulType = CShort(lstGrp1.BoundText)
            Report.CumulType2 = CShort(lstGrp2.BoundText)
            Report.CumulType3 = CShort(lstGrp3.BoundText)
            Report.detail.Value = chkDetail.CheckState = CheckState.Checked
            Report.Check.Value = chkDetailGroup.CheckState = CheckState.Checked
            Report.CalendarCode.Value = GcmbCalendar.BoundText
            If Create Then
                ok = Report.AddNew(False)
            Else
                ok = Report.Update(False)
            End If

            ' A company criterion is stored only when a company is selected, always as an equality
            ' with an empty name.
            If ok AndAlso companys.Value <> String.Empty Then
                Crit = New GReport.GCriteria
                Crit.Egality.Value = True
                Crit.Value.Value = companys.Value
                Crit.Name.Value = String.Empty
                ok = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCompany, Crit, GDeclaration.ECriteriaType.ECTGeneral, False)
            End If
            ' Each kind is linked one criterion at a time with ECTGeneral, indexing collections
            ' from 1. The first failed link ends its loop and, through ok, skips every later kind.
            If ok AndAlso PVs IsNot Nothing Then
                For i = 1 To PVs.Count
                    ok = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCashDeskModel, PVs(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ok Then Exit For
                Next
            End If
            If ok AndAlso Users IsNot Nothing Then
                For i = 1 To Users.Count
                    ok = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCUser, Users(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ok Then Exit For
                Next
            End If
            If ok AndAlso Stats IsNot Nothing Then
                For i = 1 To Stats.Count
                    ok = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCStatGroup, Stats(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ok Then Exit For
                Next
            End If
            If ok AndAlso Vouchs IsNot Nothing Then
                For i = 1 To Vouchs.Count
                    ok = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCVoucher, Vouchs(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ok Then Exit For
                Next
            End If
            If ok AndAlso CDs IsNot Nothing Then
                For i = 1 To CDs.Count
                    ok = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCashDesk, CDs(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ok Then Exit For
                Next
            End If
            If ok AndAlso Tickets IsNot Nothing Then
                For i = 1 To Tickets.Count
                    ok = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCTicket, Tickets(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ok Then Exit For
                Next
            End If
            If ok AndAlso ProductTypes IsNot Nothing Then
                For i = 1 To ProductTypes.Count
                    ok = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCProductType, ProductTypes(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ok Then Exit For
                Next
            End If
            If ok AndAlso CustomerTypes IsNot Nothing Then
                For i = 1 To CustomerTypes.Count
                    ok = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCustomerType, CustomerTypes(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ok Then Exit For
                Next
            End If
            If ok AndAlso Units IsNot Nothing Then
                For i = 1 To Units.Count
                    ok = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCUnit, Units(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ok Then Exit For
                Next
            End If
            If ok AndAlso Validities IsNot Nothing Then
                For i = 1 To Validities.Count
                    ok = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCValidity, Validities(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ok Then Exit For
                Next
            End If
            If ok AndAlso Accs IsNot Nothing Then
                For i = 1 To Accs.Count
                    ok = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCGRPTicketAcc, Accs(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ok Then Exit For
                Next
            End If
            If ok AndAlso Types IsNot Nothing Then
                For i = 1 To Types.Count
                    ok = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCGRPTicketType, Types(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ok Then Exit For
                Next
            End If
            If ok AndAlso PGs IsNot Nothing Then
                For i = 1 To PGs.Count
                    ok = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCPriceGroup, PGs(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ok Then Exit For
                Next
            End If
            If ok AndAlso CCS IsNot Nothing Then
                For i = 1 To CCS.Count
                    ok = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCContractCustomer, CCS(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ok Then Exit For
                Next
            End If
            If ok AndAlso TCCS IsNot Nothing Then
                For i = 1 To TCCS.Count
                    ok = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCContractCustomerType, TCCS(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ok Then Exit For
                Next
            End If
            If ok AndAlso TCS IsNot Nothing Then
                For i = 1 To TCS.Count
                    ok = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCContractType, TCS(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ok Then Exit For
                Next
            End If
            If ok AndAlso CS IsNot Nothing Then
                For i = 1 To CS.Count
                    ok = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCContract, CS(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ok Then Exit For
                Next
            End If
            If ok AndAlso OperationTypes IsNot Nothing Then
                For i = 1 To OperationTypes.Count
                    ok = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCOperationType, OperationTypes(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ok Then Exit For
                Next
            End If
            If ok AndAlso VDs IsNot Nothing Then
                For i = 1 To VDs.Count
                    ok = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCValidityDate, VDs(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ok Then Exit For
                Next
            End If
            If ok AndAlso Amounts IsNot Nothing Then
                For i = 1 To Amounts.Count
                    ok = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCAmount, Amounts(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ok Then Exit For
                Next
            End If
            If ok AndAlso Deposits IsNot Nothing Then
                For i = 1 To Deposits.Count
                    ok = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCSaleDeposit, Deposits(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ok Then Exit For
                Next
            End If
            If ok AndAlso shifts IsNot Nothing Then
                For i = 1 To shifts.Count
                    ok = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCShift, shifts(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ok Then Exit For
                Next
            End If
            If ok AndAlso Supers IsNot Nothing Then
                For i = 1 To Supers.Count
                    ok = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCSupervisorCode, Supers(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ok Then Exit For
                Next
            End If
            If ok AndAlso ExternalRefs IsNot Nothing Then
                For i = 1 To ExternalRefs.Count
                    ok = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCExternalref, ExternalRefs(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not ok Then Exit For
                Next
            End If
        End If
        ' EndTransaction receives ok, the combined outcome of the delete, the add or update, and
        ' every link above.
        GGlobal.MDB.EndTransaction(ok)
        ' The typed period becomes the session period even when the save failed, as long as both
        ' fields hold dates.
        If IsDate(mskDateDeb.Text) And IsDate(mskDateEnd.Text) Then
            GGlobal.UI.StartDate.Value = CDate(mskDateDeb.Text)
            GGlobal.UI.EndDate.Value = CDate(mskDateEnd.Text)
        End If
        GGlobal.mdiMainForm.Cursor = Cursors.Default
        ' On failure, Create and the title keep their values, so a model not yet saved is still
        ' treated as new on the next try.
        If Not ok Then
            GUI.GErrorMessage.Display(UpgradeSupport.GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)
            Exit Sub
        End If
        ' From here on the window treats the model as existing, so the next save goes through
        ' Update.
        Create = False
        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBook, ELabel.ETitle) & " - " & Report.Code.Value
    End Sub
End Class
