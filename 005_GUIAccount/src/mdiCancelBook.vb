' Lets a user define, run and save a report of cancellations over a period, and runs as a child
' window of the main MDI form. The chosen filter criteria live as rows in X, which is bound to the
' List grid. Before either action, InitCollections turns those rows into one GCollectionGCriteria
' per criterion kind. DisplayReport then hands the collections, dates, calendar and grouping
' choices to GReportCancelBook (Make, Header, Edit). SaveData writes the same collections into
' Report inside a database transaction. Load fills the controls, and reads the stored model first
' when Create is off; frmLoaded stays False until Load ends, so the enable logic in UpdateContext
' and chkDetailGroup_CheckStateChanged does nothing during setup.
Imports GUI.GGlobal
Imports GBasic
Imports GReport
Imports GUI

''' <summary>
''' Child MDI form whose grid rows, combos and check boxes make up one report model. The form's
''' state is shared between the event handlers through the fields below, so the order of Load,
''' InitCollections and SaveData matters.
''' </summary>
Friend Class mdiCancelBook

    'the report for that form
    Dim Report As New GUIReport
    'the key for that form in the screen collection
    Dim MDIKey As String
    'this array will contain all the critera to be displayed in the list
    Dim X As New GUI.GXArray
    'list columns index
    Const CCRIT As Short = 0
    ''' <summary>
    ''' Grid column of the equality flag. cmdEdit and List_FetchRowStyle both read the value 0 as
    ''' "equal" and any other value as "not equal".
    ''' </summary>
    Const CEGAL As Short = 1
    ''' <summary>
    ''' Grid column with the value the user sees. For contract-type rows it holds the labels from
    ''' GetContractTypeLabels, while the matching codes are kept in CCODE.
    ''' </summary>
    Const CVALUE As Short = 2
    Const CName As Short = 3
    ''' <summary>
    ''' Grid column filled only on contract-type rows and left empty on every other row.
    ''' InitCollections reads this column, not CVALUE, when it builds the contract-type collection.
    ''' </summary>
    Const CCODE As Short = 4
    'nb of element in the list
    Dim nbList As Short

    Private SLoad As String 'the string load
    Private SHalfLoad As String
    'number of company
    Dim nbrcomp As Short
    Dim nbrUser As Short
    Dim nbrPV As Short
    Dim nbrCD As Short
    'error messages when period not valid
    Dim se1 As String
    ''' <summary>
    ''' se1 is shown when the period falls outside the range set in the database configuration, and
    ''' se2 when the start is after the end. LoadMessage loads both texts.
    ''' </summary>
    Dim se2 As String
    'current company : In replace of the collection company
    Dim company As GBString
    'all the different criterias selected by the user
    Dim Stats As GCollectionGCriteria
    ''' <summary>
    ''' Each collection holds the criteria of one kind. LoadList recreates all of them and
    ''' LoadReport fills them from the stored model. InitCollections recreates them again from the
    ''' grid rows before every report or save, so their content is whatever the last of these calls
    ''' left.
    ''' </summary>
    Dim shifts As GCollectionGCriteria
    Dim Users As GCollectionGCriteria
    Dim CDs As GCollectionGCriteria
    Dim PVs As GCollectionGCriteria
    Dim Tickets As GCollectionGCriteria
    Dim ProductTypes As GCollectionGCriteria
    Dim CustomerTypes As GCollectionGCriteria
    Dim Units As GCollectionGCriteria
    Dim Validities As GCollectionGCriteria
    Dim Types As GCollectionGCriteria
    Dim Accs As GCollectionGCriteria
    Dim PGs As GCollectionGCriteria
    Dim CCS As GCollectionGCriteria
    Dim TCCS As GCollectionGCriteria
    Dim TCS As GCollectionGCriteria
    Dim CS As GCollectionGCriteria
    Dim Amounts As GCollectionGCriteria
    Dim Supers As GCollectionGCriteria
    Dim OperationTypes As GCollectionGCriteria
    Dim ExternalRefs As GCollectionGCriteria

    'all the different criterias transformed into a string
    'These string will be directly inserted in the model
    Dim SCompany As String
    ''' <summary>
    ''' InitCollections resets these texts, and FillColCrit and CheckColCrit build them. Within this
    ''' form, only SCompany is read afterwards, by Header in DisplayReport.
    ''' </summary>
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
    Dim SPGs As String
    Dim SCCS As String
    Dim STCCS As String
    Dim STCS As String
    Dim SCS As String
    Dim SAmounts As String
    Dim SSupers As String
    Dim SOperationTypes As String
    Dim SExternalRefs As String
    'frmLoaded set to false when form not loaded yet
    Dim frmLoaded As Boolean

    ''' <summary>
    ''' These values are the message numbers read with FindMessage under EUIADCancelBook. E1 and E2
    ''' are the period error texts kept in se1 and se2. Renumbering them changes which texts are
    ''' shown.
    ''' </summary>
    Private Enum ELabel As Integer
        ''' <summary>
        ''' ETitle is also read by SaveData, which rebuilds the caption after a successful save.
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
    ''' Attaches the form to the main window and shows that window before registering the form under
    ''' a new key. MDIKey must exist before Closed runs, because Closed removes the form by that
    ''' key.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'initiating the parent form
        Me.MdiParent = GGlobal.mdiMainForm
        GGlobal.mdiMainForm.Show()
        Form_Initialize_Renamed()
    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        'closing the form
        Me.Close()
    End Sub
    ''' <summary>
    ''' Shows the graph-type dialog under a wait cursor, then runs the same DisplayReport path as
    ''' cmdReport but passes the chosen graph type.
    ''' </summary>
    Private Sub cmdGraphic_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGraphic.Click
        Dim frmGraphic As New frmGraphic
        Dim GT As GReport.GDeclaration.EGraphicType

        'getting the type of graphic required before displaying the report
        Me.Cursor = Cursors.WaitCursor
        frmGraphic.ShowDialog()
        GT = frmGraphic.GType
        'if a type of graphic is selected we display the graphic
        If GT <> GReport.GDeclaration.EGraphicType.EGTNone Then
            ' EGTNone from the dialog runs nothing.
            DisplayReport(GT)
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Adds one criterion row through frmCriteria. Nothing changes in X unless the dialog returns
    ''' OK.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
        Dim ToCrit As New GReport.GCriteria
        Dim fCritere As New frmCriteria

        ' Starting values for the dialog: criterion code 4, equality on, and an empty value and
        ' name.
        ToCrit.Criteria.Value = 4
        ToCrit.Egality.Value = True
        ToCrit.Value.Value = String.Empty
        ToCrit.Name.Value = String.Empty

        InitFrmCriteriaForDate(ToCrit, fCritere)

        'Displaying the form to get the critera
        If fCritere.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            'criteria have been selected by the user
            'increasing the number of element in list
            nbList = nbList + 1

            'if nbList is 1 then we redim the array otherwise
            'we insert a blank line
            If nbList <> 1 Then
                ' UpdateData first commits any pending grid edit into X, so the edit is not lost
                ' when the array changes shape.
                List.UpdateData()
                X.Insert(1, nbList - 1)
            Else
                ' For the first row the array is re-dimensioned to rows 0..0 and columns 0..4, one
                ' column per column constant above.
                X.Redim(0, nbList - 1, 0, 4)
            End If

            'we now set the value of the array with the criteria selected
            X.Value(nbList - 1, CCRIT) = CLng(ToCrit.Criteria.Value)
            ' Equality is stored as the EEgal or ENoEgal value, the form List_FetchRowStyle
            ' colours by and cmdEdit reads back.
            X.Value(nbList - 1, CEGAL) = CLng(IIf(ToCrit.Egality.Value = True, GDeclaration.EEgalCriteria.EEgal, GDeclaration.EEgalCriteria.ENoEgal))
            X.Value(nbList - 1, CName) = ToCrit.Name.Value
            ' Contract types keep the codes in CCODE and show readable labels in CVALUE. Every
            ' other kind shows its value directly and clears CCODE.
            If CLng(ToCrit.Criteria.Value) <> GReport.GDeclaration.EReportCriteria.ERCContractType Then
                X.Value(nbList - 1, CVALUE) = ToCrit.Value.Value
                X.Value(nbList - 1, CCODE) = String.Empty
            Else
                X.Value(nbList - 1, CCODE) = ToCrit.Value.Value
                X.Value(nbList - 1, CVALUE) = GetContractTypeLabels(ToCrit.Value.Value)
            End If
            ' Moves the grid selection to the new last row, so a following Edit or Delete acts on
            ' it.
            List.Bookmark = nbList - 1 'setting the active bookmark
            List.Refresh()

            ' A row now exists, so Delete is enabled. UpdateContext enables Edit from the new
            ' nbList.
            cmdDelete.Enabled = True
            UpdateContext()
        End If
    End Sub
    ''' <summary>
    ''' Deletes the selected grid row after the user confirms.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        ' Any runtime error jumps to L0, so the sub ends without a message and skips the remaining
        ' steps, including UpdateContext.
        On Error GoTo L0
        Dim ASupprimer As Short

        ' The row to delete is taken from the grid bookmark before the confirmation box appears.
        ASupprimer = CShort(List.Bookmark)
        If (GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes) Then
            nbList = nbList - 1

            ' When the last row is being removed there is nothing left to commit, so UpdateData is
            ' skipped.
            If nbList <> 0 Then List.UpdateData()

            X.Delete(1, ASupprimer)

            ' Selection moves to the row before the deleted one, or stays at 0. Example: with 3
            ' rows, deleting row 2 selects row 1, and deleting row 0 selects row 0.
            If nbList > 0 Then
                If ASupprimer > 0 Then
                    List.Bookmark = ASupprimer - 1
                Else
                    List.Bookmark = 0
                End If
            End If
            ' Rebind makes the grid read X again after its row count changed.
            List.Rebind(True)
            List.Refresh()

            If nbList = 0 Then cmdDelete.Enabled = False
        End If
        ' Runs whether or not the deletion was confirmed, so Edit enablement always matches
        ' nbList.
        UpdateContext()
L0:
    End Sub
    ''' <summary>
    ''' Saves the current model. A model that is not stored yet (Create set) first needs its code
    ''' and label from frmNewModel.
    ''' </summary>
    Private Sub CmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSave.Click
        'call the form to input the label for the new model or to re-confirm the existing one
        Dim frmNewModel As New frmNewModel
        If Create Then
            'if the model is a new one, then we display the frmNewModel
            frmNewModel.Report = Report
            frmNewModel.RType = GDeclaration.EReportType.ERTCancelBook
            frmNewModel.ShowDialog()

            'if user cancel the form frmNewModel then exit the sub
            If frmNewModel.cal = True Then Exit Sub
        End If
        ' SaveData adds or updates depending on Create, as set here or by an earlier save.
        SaveData()
    End Sub
    ''' <summary>
    ''' Saves the current settings under another model. The dialog starts with the current code and
    ''' label.
    ''' </summary>
    Private Sub CmdSaveTo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSaveTo.Click
        'Saving the current model as a new model : call the form to input the new label
        Dim frmNewModel As New frmNewModel

        'Initializing the different properties before displaying the form
        frmNewModel.Report = Report
        frmNewModel.RType = GDeclaration.EReportType.ERTCancelBook
        frmNewModel.RDefaultCode = RCode.Value
        frmNewModel.RDefaultLabel = RLabel.Value
        frmNewModel.ShowDialog()
        'if user cancel the form frmNewModel then exit the sub
        If frmNewModel.cal = True Then Exit Sub

        'Else we save the report to another model
        Create = frmNewModel.Create
        ' Create now comes from the dialog, so SaveData either adds a new model or updates the one
        ' chosen there.
        SaveData()
    End Sub

    ''' <summary>
    ''' On each activation, focus goes to the start date. HandleShowReport receives the click
    ''' actions of the report and graph buttons, so it can run either of them.
    ''' </summary>
    Private Sub mdiCancelBook_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        mskDateDeb.Focus()
        Me.HandleShowReport(AddressOf Me.cmdReport.PerformClick, AddressOf Me.cmdGraphic.PerformClick)
    End Sub
    ''' <summary>
    ''' Registers the form in the main window's MDIs collection under the current counter value,
    ''' then increments the counter. Example: counter 7 gives key "7" (Trim removes the space Str
    ''' puts before positive numbers), and the counter becomes 8.
    ''' </summary>
    Private Sub Form_Initialize_Renamed()
        'initializing the form
        MDIKey = Trim(Str(GGlobal.mdiMainForm.MDIKey))
        GGlobal.mdiMainForm.MDIs.Add(Me, MDIKey)
        GGlobal.mdiMainForm.MDIKey = GGlobal.mdiMainForm.MDIKey + 1
    End Sub
    ''' <summary>
    ''' Fills the controls and the grid from defaults or from the stored model. frmLoaded is False
    ''' throughout, so check-state changes made here do not trigger the enable logic.
    ''' </summary>
    Private Sub mdiCancelBook_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
        frmLoaded = False
        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor
        GGlobal.mdiMainForm.CenterMDI(Me)

        ' The date masks start from the period last used, which DisplayReport and SaveData store
        ' in UI.
        mskDateDeb.Text = UI.StartDate.DateFormatString
        mskDateEnd.Text = UI.EndDate.DateFormatString

        ' The combos and the grid columns are set up before the model is read, so the model's
        ' values can then be bound to them.
        LoadGcmbCalendar()
        LoadMessage()
        LoadGRPList()
        InitList()

        If Not Create Then
            ' Reads the stored model identified by RCode into Report. Its calendar, detail flags
            ' and three grouping choices then replace the defaults set by LoadGRPList.
            MGUIAccount.FindReport(UI.company.Code, GDeclaration.EReportType.ERTCancelBook, RCode, Report)
            GcmbCalendar.BoundText = Report.CalendarCode.Value
            chkDetail.CheckState = CInt(IIf(Report.detail.Value = True, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked))
            chkDetailGroup.CheckState = CInt(IIf(Report.Check.Value = True, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked))


            lstGrp1.BoundText = CStr(Report.CumulType)
            lstGrp2.BoundText = CStr(Report.CumulType2)
            lstGrp3.BoundText = CStr(Report.CumulType3)

            ' The caption gets the model code appended, which matches what SaveData produces after
            ' a save.
            Me.Text = Me.Text & " - " & Report.Code.Value
        Else
            ' A new model starts with detail checked.
            chkDetail.CheckState = System.Windows.Forms.CheckState.Checked
        End If
        ' LoadList runs after FindReport, because LoadReport reads its criteria from the Report
        ' filled above.
        LoadList()

        ' Only now can UpdateContext and the chkDetailGroup handler change control states.
        ' UpdateContext is then called once to apply them.
        frmLoaded = True
        UpdateContext()
        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Closes the connections of the combos and removes the form from the main window's MDIs
    ''' collection by the key set in Form_Initialize_Renamed.
    ''' </summary>
    Private Sub mdiCancelBook_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed
        ' Any error while closing a combo connection is ignored, so the removal from MDIs still
        ' runs.
        On Error Resume Next
        lstGrp1.GConnectClose()
        lstGrp2.GConnectClose()
        lstGrp3.GConnectClose()
        GcmbCalendar.GConnectClose()
        On Error GoTo 0
        GGlobal.mdiMainForm.MDIs.Remove(MDIKey)
    End Sub

    ''' <summary>
    ''' Loads every caption and the two period error texts from the message domain of this form,
    ''' using the ELabel numbers.
    ''' </summary>
    Private Sub LoadMessage()
        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCancelBook, ELabel.ETitle)
        cmdClose.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCancelBook, ELabel.ELClose)
        lblexp.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCancelBook, ELabel.Elblexp)
        SSTab1.TabPages.Item(0).Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCancelBook, ELabel.ETab1)
        SSTab1.TabPages.Item(1).Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCancelBook, ELabel.ETab2)
        cmdReport.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCancelBook, ELabel.EcmdReport)
        cmdGraphic.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCancelBook, ELabel.EcmdGraphic)
        CmdSave.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCancelBook, ELabel.EcmdSave)
        fraDate.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCancelBook, ELabel.EFraDates)
        lblDeb.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCancelBook, ELabel.EDateDeb)
        lblEnd.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCancelBook, ELabel.EDateFin)
        se1 = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCancelBook, ELabel.E1)
        se2 = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCancelBook, ELabel.E2)
        ' Captions are set for grid columns 0, 2 and 3. InitList later gives columns 0 and 1 their
        ' drop-down value lists.
        List.Columns(0).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCancelBook, ELabel.EColCrit)
        List.Columns(2).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCancelBook, ELabel.EColvalue)
        List.Columns(3).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCancelBook, ELabel.EColName)

        chkDetail.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCancelBook, ELabel.EchkDetail)
        cmdNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCancelBook, ELabel.EcmdNew)
        cmdDelete.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCancelBook, ELabel.EcmdSup)
        chkDetailGroup.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCancelBook, ELabel.EchkDetailGroup)
        lblCalendar.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCancelBook, ELabel.ElblCalendar)
        CmdSaveTo.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCancelBook, ELabel.EcmdSaveTo)
        ' The Edit caption comes from the global message table, not from this form's domain.
        cmdEdit.Text = GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EEdit)
    End Sub
    ''' <summary>
    ''' Recreates the criterion collections, fills them from the model when Create is off, sets up
    ''' the company combo, and writes every criterion into X for display in the grid.
    ''' </summary>
    Private Sub LoadList()
        Dim SCondi As String
        Dim RS As GBasic.GMDBResultSet = Nothing
        Dim NbRec As Integer

        'Criteria value for all different kind of criteria
        company = New GBasic.GBString  'String with all companies
        company.Value = String.Empty
        Stats = New GCollectionGCriteria 'Status(category) collection
        shifts = New GCollectionGCriteria 'Shifts collection
        Users = New GCollectionGCriteria 'Users collection
        CDs = New GCollectionGCriteria 'CD's collection
        PVs = New GCollectionGCriteria 'PV's collection
        Tickets = New GCollectionGCriteria 'tickets collection
        ProductTypes = New GCollectionGCriteria
        CustomerTypes = New GCollectionGCriteria 'Customer Tickets type
        Units = New GCollectionGCriteria
        Validities = New GCollectionGCriteria
        Accs = New GCollectionGCriteria 'Acces Tickets collection
        Types = New GCollectionGCriteria 'Type Tickets collection
        PGs = New GCollectionGCriteria 'price groups collection
        CCS = New GCollectionGCriteria 'contract's customers
        TCCS = New GCollectionGCriteria 'contracts customer type
        TCS = New GCollectionGCriteria 'types contract
        CS = New GCollectionGCriteria 'contracts
        Amounts = New GCollectionGCriteria 'Amounts collection
        Supers = New GCollectionGCriteria 'Supervisor codes collection
        OperationTypes = New GCollectionGCriteria 'OperationTypes collection
        ExternalRefs = New GCollectionGCriteria 'externalrefs collection

        ' The collections were created just above, so LoadReport always has empty collections to
        ' fill.
        If Not (Create) Then LoadReport() 'if a report to load has been selected then loading it

        'Initializing companies list
        SCondi = "SELECT LTRIM(rtrim(Code)) as CCode,Name"
        SCondi = SCondi & " FROM Company "
        SCondi = SCondi & " ORDER BY Code,Name"

        Me.lstExp.DSN = GDataGDGlobal_definst.GD.DSN
        Me.lstExp.SQL = SCondi
        Me.lstExp.BoundColumn = "CCode"
        Me.lstExp.ListField = "Name"

        'Counting the number of companies
        GDataGDGlobal_definst.GD.ExecuteQueryWithResult(SCondi, RS, NbRec)
        ' The same query is run again only to count the companies.
        nbrcomp = CShort(NbRec)

        ' With only one company there is nothing to choose, so the combo is disabled.
        If nbrcomp = 1 Then Me.lstExp.GEnabled = False

        ' A new model shows the current company. A stored one shows the company that LoadReport
        ' read from its company criterion.
        If Create Then
            Me.lstExp.BoundText = UI.company.Code.Value
        Else
            Me.lstExp.BoundText = company.Value
        End If

        nbList = 0

        'Calculating the max number of element in List
        nbList = CShort(Stats.Count + shifts.Count + Users.Count + PVs.Count + CDs.Count + Tickets.Count + Units.Count + ProductTypes.Count + CustomerTypes.Count + Validities.Count + Accs.Count + Types.Count + CCS.Count + TCCS.Count + TCS.Count + CS.Count + PGs.Count + Amounts.Count + Supers.Count + OperationTypes.Count + ExternalRefs.Count)

        ' Rows are sized to the sum of all collection counts, which includes the contract types.
        ' Example: 2 shifts, 1 user and 1 contract type give nbList 4 and rows 0..3. nbList is
        ' then reset to 0 so that it can serve as the running row index.
        X.Redim(0, nbList - 1, 0, 4)
        nbList = 0

        'Loading the criteria in the array. It will be displayed in the grid
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCShift, shifts)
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

        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCStatGroup, Stats)

        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCAmount, Amounts)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCSupervisorCode, Supers)

        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCOperationType, OperationTypes)
        GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCExternalref, ExternalRefs)


        'special case for contract type
        For nbRecCT As Int16 = nbList To nbList + TCS.Count - 1
            ' nbList, as left by the LoadCriteria calls, is the first row of the contract-type
            ' block. Each row gets the fixed criterion code written here, the equality flag (0 for
            ' equal, 1 otherwise), the name, the code in CCODE and the readable labels in CVALUE.
            X.Value(nbRecCT, CCRIT) = 33L
            ' The collection index is 1-based. Example: with nbList 3 and 2 contract types, rows 3
            ' and 4 read items 1 and 2.
            If TCS.Item(nbRecCT - nbList + 1).Egality.Value = True Then
                X.Value(nbRecCT, CEGAL) = 0L
            Else
                X.Value(nbRecCT, CEGAL) = 1L
            End If
            X.Value(nbRecCT, CName) = TCS.Item(nbRecCT - nbList + 1).Name.Value
            X.Value(nbRecCT, CCODE) = TCS.Item(nbRecCT - nbList + 1).Value.Value
            X.Value(nbRecCT, CVALUE) = GetContractTypeLabels(TCS.Item(nbRecCT - nbList + 1).Value.Value)
        Next
        ' nbList now counts every row, which is the total the Redim above was sized for.
        nbList = nbList + TCS.Count


        'Setting the default shortcuts enabled or not
        cmdDelete.Enabled = nbList <> 0
        ' Delete is enabled only when rows exist, and the array is bound to the grid only after
        ' all rows are written.
        X.BindToGrid(List)
    End Sub
    ''' <summary>
    ''' Fills the form's collections from the stored model, one criterion kind at a time. After the
    ''' first failure no further LoadCriteria call is made, so the remaining collections stay as
    ''' LoadList created them.
    ''' </summary>
    Private Sub LoadReport()
        Dim OK As Boolean = True
        Dim ColComp As GCollectionGCriteria

        If OK Then
            ColComp = New GCollectionGCriteria()
            OK = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCompany, ColComp)
            ' Only the first company criterion is used, and its value goes into company for the
            ' combo and for saving.
            If OK AndAlso ColComp.Count <> 0 Then company.Value = ColComp.Item(1).Value.Value
        End If
        ' Each step runs only if every earlier one succeeded.
        If OK Then OK = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCShift, shifts)
        If OK Then OK = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCUser, Users)
        If OK Then OK = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCStatGroup, Stats)

        If OK Then OK = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCashDeskModel, PVs)
        If OK Then OK = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCashDesk, CDs)
        If OK Then OK = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCTicket, Tickets)
        If OK Then OK = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCProductType, ProductTypes)
        If OK Then OK = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCustomerType, CustomerTypes)
        If OK Then OK = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCUnit, Units)
        If OK Then OK = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCValidity, Validities)

        If OK Then OK = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCGRPTicketAcc, Accs)
        If OK Then OK = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCGRPTicketType, Types)
        If OK Then OK = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCPriceGroup, PGs)
        If OK Then OK = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCContractCustomer, CCS)
        If OK Then OK = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCContractCustomerType, TCCS)
        If OK Then OK = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCContractType, TCS)
        If OK Then OK = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCContract, CS)
        If OK Then OK = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCAmount, Amounts)
        If OK Then OK = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCSupervisorCode, Supers)

        If OK Then OK = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCOperationType, OperationTypes)
        If OK Then OK = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCExternalref, ExternalRefs)

    End Sub
    ''' <summary>
    ''' Sets the three grouping combos to the same language, database and domain. Each starts on
    ''' bound value 8 until Load replaces it with the model's CumulType, CumulType2 or CumulType3.
    ''' </summary>
    Private Sub LoadGRPList()
        lstGrp1.Language = GBasicGBGlobal_definst.GB.Language
        lstGrp1.DatabaseName = UI.MDataBaseName
        lstGrp1.Domain = CStr(EUIAccountDomain.EUIADCancelBookGrpCriteria)
        lstGrp1.BoundText = CStr(8)

        lstGrp2.Language = GBasicGBGlobal_definst.GB.Language
        lstGrp2.DatabaseName = UI.MDataBaseName
        lstGrp2.Domain = CStr(EUIAccountDomain.EUIADCancelBookGrpCriteria)
        lstGrp2.BoundText = CStr(8)

        lstGrp3.Language = GBasicGBGlobal_definst.GB.Language
        lstGrp3.DatabaseName = UI.MDataBaseName
        lstGrp3.Domain = CStr(EUIAccountDomain.EUIADCancelBookGrpCriteria)
        lstGrp3.BoundText = CStr(8)
    End Sub

    ''' <summary>
    ''' Runs the report in the viewer without a graph by passing EGTNone.
    ''' </summary>
    Private Sub cmdReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReport.Click

        Dim GT As GReport.GDeclaration.EGraphicType = GReport.GDeclaration.EGraphicType.EGTNone

        'loading the report
        DisplayReport(GT)
    End Sub
    ''' <summary>
    ''' Rebuilds every criterion collection and text from the grid rows, and the company from
    ''' lstExp. DisplayReport and SaveData both call it, so both work from what the grid shows at
    ''' that moment.
    ''' </summary>
    Private Sub InitCollections()
        'Initializing all the different collections.

        company.Value = String.Empty
        ' New instances replace the ones from LoadList and LoadReport, so rows removed from the
        ' grid no longer count.
        Stats = New GCollectionGCriteria
        shifts = New GCollectionGCriteria
        Users = New GCollectionGCriteria
        CDs = New GCollectionGCriteria
        PVs = New GCollectionGCriteria
        Tickets = New GCollectionGCriteria
        ProductTypes = New GCollectionGCriteria
        CustomerTypes = New GCollectionGCriteria
        Units = New GCollectionGCriteria
        Validities = New GCollectionGCriteria
        Types = New GCollectionGCriteria
        Accs = New GCollectionGCriteria
        PGs = New GCollectionGCriteria
        CCS = New GCollectionGCriteria
        TCCS = New GCollectionGCriteria
        TCS = New GCollectionGCriteria
        CS = New GCollectionGCriteria
        Amounts = New GCollectionGCriteria
        Supers = New GCollectionGCriteria
        OperationTypes = New GCollectionGCriteria
        ExternalRefs = New GCollectionGCriteria


        ' The texts start empty because FillColCrit and CheckColCrit append to them.
        SCompany = String.Empty
        SStats = String.Empty
        sShifts = String.Empty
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
        SAmounts = String.Empty
        SSupers = String.Empty
        SOperationTypes = String.Empty
        SExternalRefs = String.Empty

        'Updating text with the data grid
        List.UpdateData()

        For I As Integer = 0 To nbList - 1
            'getting all the criteria from the array and putting it in a collection
            'if the field criteria is empty then nothing is added to the collection
            If Not (Trim(X.Value(I, 2)) = String.Empty Or Trim(X.Value(I, 2)) = "*") Then
                ' Rows whose value column is empty or only "*" add nothing to any collection. Such
                ' rows are neither used by the report nor saved with the model.
                ' Every row is handed to each FillColCrit call, together with the criterion kind
                ' that call covers and that kind's collection and text.
                FillColCrit(CType(X.Value(I, 0), GReport.GDeclaration.EReportCriteria), CType(X.Value(I, 1), GReport.GDeclaration.EEgalCriteria), X.Value(I, 2), X.Value(I, 3), GReport.GDeclaration.EReportCriteria.ERCStatGroup, Stats, SStats, False)
                FillColCrit(CType(X.Value(I, 0), GReport.GDeclaration.EReportCriteria), CType(X.Value(I, 1), GReport.GDeclaration.EEgalCriteria), X.Value(I, 2), X.Value(I, 3), GReport.GDeclaration.EReportCriteria.ERCShift, shifts, sShifts, False)
                FillColCrit(CType(X.Value(I, 0), GReport.GDeclaration.EReportCriteria), CType(X.Value(I, 1), GReport.GDeclaration.EEgalCriteria), X.Value(I, 2), X.Value(I, 3), GReport.GDeclaration.EReportCriteria.ERCUser, Users, SUsers, False)
                FillColCrit(CType(X.Value(I, 0), GReport.GDeclaration.EReportCriteria), CType(X.Value(I, 1), GReport.GDeclaration.EEgalCriteria), X.Value(I, 2), X.Value(I, 3), GReport.GDeclaration.EReportCriteria.ERCCashDeskModel, PVs, SPVs, False)
                FillColCrit(CType(X.Value(I, 0), GReport.GDeclaration.EReportCriteria), CType(X.Value(I, 1), GReport.GDeclaration.EEgalCriteria), X.Value(I, 2), X.Value(I, 3), GReport.GDeclaration.EReportCriteria.ERCCashDesk, CDs, SCDs, False)
                FillColCrit(CType(X.Value(I, 0), GReport.GDeclaration.EReportCriteria), CType(X.Value(I, 1), GReport.GDeclaration.EEgalCriteria), X.Value(I, 2), X.Value(I, 3), GReport.GDeclaration.EReportCriteria.ERCTicket, Tickets, STickets, False)
                FillColCrit(CType(X.Value(I, 0), GReport.GDeclaration.EReportCriteria), CType(X.Value(I, 1), GReport.GDeclaration.EEgalCriteria), X.Value(I, 2), X.Value(I, 3), GReport.GDeclaration.EReportCriteria.ERCProductType, ProductTypes, SProductTypes, False)
                FillColCrit(CType(X.Value(I, 0), GReport.GDeclaration.EReportCriteria), CType(X.Value(I, 1), GReport.GDeclaration.EEgalCriteria), X.Value(I, 2), X.Value(I, 3), GReport.GDeclaration.EReportCriteria.ERCCustomerType, CustomerTypes, SCustomerTypes, False)
                FillColCrit(CType(X.Value(I, 0), GReport.GDeclaration.EReportCriteria), CType(X.Value(I, 1), GReport.GDeclaration.EEgalCriteria), X.Value(I, 2), X.Value(I, 3), GReport.GDeclaration.EReportCriteria.ERCUnit, Units, SUnits, False)
                FillColCrit(CType(X.Value(I, 0), GReport.GDeclaration.EReportCriteria), CType(X.Value(I, 1), GReport.GDeclaration.EEgalCriteria), X.Value(I, 2), X.Value(I, 3), GReport.GDeclaration.EReportCriteria.ERCValidity, Validities, SValidities, False)
                FillColCrit(CType(X.Value(I, 0), GReport.GDeclaration.EReportCriteria), CType(X.Value(I, 1), GReport.GDeclaration.EEgalCriteria), X.Value(I, 2), X.Value(I, 3), GReport.GDeclaration.EReportCriteria.ERCGRPTicketAcc, Accs, SAccs, False)
                FillColCrit(CType(X.Value(I, 0), GReport.GDeclaration.EReportCriteria), CType(X.Value(I, 1), GReport.GDeclaration.EEgalCriteria), X.Value(I, 2), X.Value(I, 3), GReport.GDeclaration.EReportCriteria.ERCGRPTicketType, Types, STypes, False)
                FillColCrit(CType(X.Value(I, 0), GReport.GDeclaration.EReportCriteria), CType(X.Value(I, 1), GReport.GDeclaration.EEgalCriteria), X.Value(I, 2), X.Value(I, 3), GReport.GDeclaration.EReportCriteria.ERCPriceGroup, PGs, SPGs, False)
                FillColCrit(CType(X.Value(I, 0), GReport.GDeclaration.EReportCriteria), CType(X.Value(I, 1), GReport.GDeclaration.EEgalCriteria), X.Value(I, 2), X.Value(I, 3), GReport.GDeclaration.EReportCriteria.ERCContractCustomer, CCS, SCCS, False)
                FillColCrit(CType(X.Value(I, 0), GReport.GDeclaration.EReportCriteria), CType(X.Value(I, 1), GReport.GDeclaration.EEgalCriteria), X.Value(I, 2), X.Value(I, 3), GReport.GDeclaration.EReportCriteria.ERCContractCustomerType, TCCS, STCCS, False)
                ' Contract types pass column 4 (the codes) instead of the labels in column 2, plus
                ' the True flag that only this call uses.
                FillColCrit(CType(X.Value(I, 0), GReport.GDeclaration.EReportCriteria), CType(X.Value(I, 1), GReport.GDeclaration.EEgalCriteria), X.Value(I, 4), X.Value(I, 3), GReport.GDeclaration.EReportCriteria.ERCContractType, TCS, STCS, True)
                FillColCrit(CType(X.Value(I, 0), GReport.GDeclaration.EReportCriteria), CType(X.Value(I, 1), GReport.GDeclaration.EEgalCriteria), X.Value(I, 2), X.Value(I, 3), GReport.GDeclaration.EReportCriteria.ERCContract, CS, SCS, False)

                FillColCrit(CType(X.Value(I, 0), GReport.GDeclaration.EReportCriteria), CType(X.Value(I, 1), GReport.GDeclaration.EEgalCriteria), X.Value(I, 2), X.Value(I, 3), GReport.GDeclaration.EReportCriteria.ERCAmount, Amounts, SAmounts, False)
                FillColCrit(CType(X.Value(I, 0), GReport.GDeclaration.EReportCriteria), CType(X.Value(I, 1), GReport.GDeclaration.EEgalCriteria), X.Value(I, 2), X.Value(I, 3), GReport.GDeclaration.EReportCriteria.ERCSupervisorCode, Supers, SSupers, False)
                FillColCrit(CType(X.Value(I, 0), GReport.GDeclaration.EReportCriteria), CType(X.Value(I, 1), GReport.GDeclaration.EEgalCriteria), X.Value(I, 2), X.Value(I, 3), GReport.GDeclaration.EReportCriteria.ERCOperationType, OperationTypes, SOperationTypes, False)
                FillColCrit(CType(X.Value(I, 0), GReport.GDeclaration.EReportCriteria), CType(X.Value(I, 1), GReport.GDeclaration.EEgalCriteria), X.Value(I, 2), X.Value(I, 3), GReport.GDeclaration.EReportCriteria.ERCExternalref, ExternalRefs, SExternalRefs, False)

            End If
        Next

        'adding comp. and changing their values
        SCompany = SCompany & Me.lstExp.defText

        ' The company is taken from what lstExp shows now, replacing the value LoadReport read.
        company.Value = lstExp.BoundText


        ' Each collection is checked together with its text after every row has been added.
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
        CheckColCrit(CCS, SCCS)
        CheckColCrit(TCCS, STCCS)
        CheckColCrit(TCS, STCS)
        CheckColCrit(CS, SCS)
        CheckColCrit(Amounts, SAmounts)
        CheckColCrit(Supers, SSupers)
        CheckColCrit(OperationTypes, SOperationTypes)
        CheckColCrit(ExternalRefs, SExternalRefs)
    End Sub
    ''' <summary>
    ''' Fills the drop-down value lists of the criterion column and the equality column. The
    ''' criterion list is also handed to frmCriteria by InitFrmCriteriaForDate.
    ''' </summary>
    Private Sub InitList()
        Dim nitem As C1.Win.C1TrueDBGrid.ValueItem

        'first combo
        With Me.List.Columns(CCRIT).ValueItems
            ' Each item pairs a criterion value with its translated label. The order of the items
            ' here is the order of the drop-down list.
            nitem = New C1.Win.C1TrueDBGrid.ValueItem
            nitem.Value = GReport.GDeclaration.EReportCriteria.ERCStatGroup
            nitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GReport.GDeclaration.EReportCriteria.ERCStatGroup)
            .Values.Add(nitem)
            nitem = New C1.Win.C1TrueDBGrid.ValueItem
            nitem.Value = GReport.GDeclaration.EReportCriteria.ERCShift
            nitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GReport.GDeclaration.EReportCriteria.ERCShift)
            .Values.Add(nitem)
            nitem = New C1.Win.C1TrueDBGrid.ValueItem
            nitem.Value = GReport.GDeclaration.EReportCriteria.ERCUser
            nitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GReport.GDeclaration.EReportCriteria.ERCUser)
            .Values.Add(nitem)
            nitem = New C1.Win.C1TrueDBGrid.ValueItem
            nitem.Value = GReport.GDeclaration.EReportCriteria.ERCCashDeskModel
            nitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GReport.GDeclaration.EReportCriteria.ERCCashDeskModel)
            .Values.Add(nitem)
            nitem = New C1.Win.C1TrueDBGrid.ValueItem
            nitem.Value = GReport.GDeclaration.EReportCriteria.ERCCashDesk
            nitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GReport.GDeclaration.EReportCriteria.ERCCashDesk)
            .Values.Add(nitem)
            nitem = New C1.Win.C1TrueDBGrid.ValueItem
            nitem.Value = GReport.GDeclaration.EReportCriteria.ERCTicket
            nitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GReport.GDeclaration.EReportCriteria.ERCTicket)
            .Values.Add(nitem)
            nitem = New C1.Win.C1TrueDBGrid.ValueItem
            nitem.Value = GReport.GDeclaration.EReportCriteria.ERCUnit
            nitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GReport.GDeclaration.EReportCriteria.ERCUnit)
            .Values.Add(nitem)
            nitem = New C1.Win.C1TrueDBGrid.ValueItem
            nitem.Value = GReport.GDeclaration.EReportCriteria.ERCProductType
            nitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GReport.GDeclaration.EReportCriteria.ERCProductType)
            .Values.Add(nitem)
            nitem = New C1.Win.C1TrueDBGrid.ValueItem
            nitem.Value = GReport.GDeclaration.EReportCriteria.ERCCustomerType
            nitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GReport.GDeclaration.EReportCriteria.ERCCustomerType)
            .Values.Add(nitem)
            nitem = New C1.Win.C1TrueDBGrid.ValueItem
            nitem.Value = GReport.GDeclaration.EReportCriteria.ERCValidity
            nitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GReport.GDeclaration.EReportCriteria.ERCValidity)
            .Values.Add(nitem)
            nitem = New C1.Win.C1TrueDBGrid.ValueItem
            nitem.Value = GReport.GDeclaration.EReportCriteria.ERCGRPTicketType
            nitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GReport.GDeclaration.EReportCriteria.ERCGRPTicketType)
            .Values.Add(nitem)
            nitem = New C1.Win.C1TrueDBGrid.ValueItem
            nitem.Value = GReport.GDeclaration.EReportCriteria.ERCGRPTicketAcc
            nitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GReport.GDeclaration.EReportCriteria.ERCGRPTicketAcc)
            .Values.Add(nitem)
            nitem = New C1.Win.C1TrueDBGrid.ValueItem
            nitem.Value = GReport.GDeclaration.EReportCriteria.ERCPriceGroup
            nitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GReport.GDeclaration.EReportCriteria.ERCPriceGroup)
            .Values.Add(nitem)
            nitem = New C1.Win.C1TrueDBGrid.ValueItem
            nitem.Value = GReport.GDeclaration.EReportCriteria.ERCContractCustomer
            nitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GReport.GDeclaration.EReportCriteria.ERCContractCustomer)
            .Values.Add(nitem)
            nitem = New C1.Win.C1TrueDBGrid.ValueItem
            nitem.Value = GReport.GDeclaration.EReportCriteria.ERCContractCustomerType
            nitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GReport.GDeclaration.EReportCriteria.ERCContractCustomerType)
            .Values.Add(nitem)
            nitem = New C1.Win.C1TrueDBGrid.ValueItem
            nitem.Value = GReport.GDeclaration.EReportCriteria.ERCContractType
            nitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GReport.GDeclaration.EReportCriteria.ERCContractType)
            .Values.Add(nitem)
            nitem = New C1.Win.C1TrueDBGrid.ValueItem
            nitem.Value = GReport.GDeclaration.EReportCriteria.ERCContract
            nitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GReport.GDeclaration.EReportCriteria.ERCContract)
            .Values.Add(nitem)
            nitem = New C1.Win.C1TrueDBGrid.ValueItem
            nitem.Value = GReport.GDeclaration.EReportCriteria.ERCAmount
            nitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GReport.GDeclaration.EReportCriteria.ERCAmount)
            .Values.Add(nitem)
            ' The supervisor-code criterion is offered only when IsNewCashDesk is set.
            If GGBasic.IsNewCashDesk Then
                nitem = New C1.Win.C1TrueDBGrid.ValueItem
                nitem.Value = GReport.GDeclaration.EReportCriteria.ERCSupervisorCode
                nitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GReport.GDeclaration.EReportCriteria.ERCSupervisorCode)
                .Values.Add(nitem)
            End If
            nitem = New C1.Win.C1TrueDBGrid.ValueItem
            nitem.Value = GReport.GDeclaration.EReportCriteria.ERCOperationType
            nitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GReport.GDeclaration.EReportCriteria.ERCOperationType)
            .Values.Add(nitem)
            nitem = New C1.Win.C1TrueDBGrid.ValueItem
            nitem.Value = GReport.GDeclaration.EReportCriteria.ERCExternalref
            nitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GReport.GDeclaration.EReportCriteria.ERCExternalref)
            .Values.Add(nitem)
            ' With Translate on, the grid shows the DisplayValue of the item whose Value matches
            ' the stored cell.
            .Translate = True
        End With


        'Second combo
        With Me.List.Columns(CEGAL).ValueItems

            ' Equality choices: EEgal and ENoEgal, with labels from the equality message domain.
            nitem = New C1.Win.C1TrueDBGrid.ValueItem
            nitem.Value = GReport.GDeclaration.EEgalCriteria.EEgal
            nitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, GReport.GDeclaration.EEgalCriteria.EEgal)
            .Values.Add(nitem)

            nitem = New C1.Win.C1TrueDBGrid.ValueItem
            nitem.Value = GReport.GDeclaration.EEgalCriteria.ENoEgal
            nitem.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, GReport.GDeclaration.EEgalCriteria.ENoEgal)
            .Values.Add(nitem)
            .Translate = True
        End With
    End Sub
    ''' <summary>
    ''' Colours each grid row by its equality flag: blue when it is 0 and red otherwise.
    ''' </summary>
    Private Sub List_FetchRowStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles List.FetchRowStyle
        ' With no rows in X, the default style is kept and X is not read.
        If X.NumberOfRows <> 0 Then
            If X.Value(e.Row, CEGAL) = 0 Then
                e.CellStyle.ForeColor = Drawing.Color.Blue
            Else
                e.CellStyle.ForeColor = Drawing.Color.Red
            End If
        End If
    End Sub
    ''' <summary>
    ''' A double-click on the grid opens the Edit dialog on the selected row, but only when rows
    ''' exist.
    ''' </summary>
    Private Sub List_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles List.DoubleClick
        If nbList > 0 Then cmdEdit_Click(Me, EventArgs.Empty)
    End Sub
    ''' <summary>
    ''' Lets the user pick the period in a dialog and copies it into both masks, unless the dialog
    ''' was cancelled.
    ''' </summary>
    Private Sub cmdPeriod_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPeriod.Click
        Dim DateD As New GBasic.GBDate
        Dim DateE As New GBasic.GBDate
        Dim Cancel As New GBasic.GBBoolean

        GUIGeskiGUIGlobal_definst.GUG.ShowPeriod(DateD, DateE, Cancel)
        If Not (Cancel.Value) Then
            mskDateDeb.Text = DateD.DateFormatString
            mskDateEnd.Text = DateE.DateFormatString
        End If
    End Sub

#Region "ComputingReport"
    ''' <summary>
    ''' Loading calendar combo (if any) and Date combo (for cashier).
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadGcmbCalendar()
        ' Lists the calendars of the current company that have the exploitation date type. The
        ' trimmed code is bound and "code label" is displayed.
        Dim sSql As String

        'Loading calendar combo if any
        sSql = "SELECT LTRIM(rtrim(Code)) AS SCode, Code + ' ' + Label AS SLabel"
        sSql = sSql & " FROM Calendar"
        sSql = sSql & " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal
        sSql = sSql & " AND Type=" & GBasic.EDateType.EDTLExploitationDate

        GcmbCalendar.DSN = GDataGDGlobal_definst.GD.DSN
        GcmbCalendar.SQL = sSql
        GcmbCalendar.BoundColumn = "SCode"
        GcmbCalendar.ListField = "SLabel"
    End Sub
    ''' <summary>
    ''' A change of calendar can enable or disable the date fields and the grouping check, so the
    ''' context is refreshed.
    ''' </summary>
    Private Sub GcmbCalendar_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GcmbCalendar.Change
        UpdateContext()
    End Sub

    ''' <summary>
    ''' Updating context when a combo value change in order to enabling or disabling buttons.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateContext()
        ' Nothing changes until Load has finished.
        If frmLoaded Then
            'Update status of masked date
            mskDateDeb.GEnabled = Me.GcmbCalendar.BoundText = String.Empty
            mskDateEnd.GEnabled = Me.GcmbCalendar.BoundText = String.Empty
            cmdPeriod.Enabled = Me.GcmbCalendar.BoundText = String.Empty

            'Update status of CKDetailGroup
            chkDetailGroup.Enabled = Me.GcmbCalendar.BoundText <> String.Empty
            If Me.GcmbCalendar.BoundText = String.Empty Then chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked

            ' Report and graph are enabled only when IsPeriodFieldValid accepts both masks. This
            ' protects the CDate conversions in DisplayReport, which are only reached through
            ' these buttons or HandleShowReport.
            cmdReport.Enabled = GUIGUIGlobal_definst.GU.IsPeriodFieldValid(Me.mskDateDeb.Text, Me.mskDateEnd.Text, Me.lblDeb, Me.lblEnd)
            cmdGraphic.Enabled = cmdReport.Enabled

            ' Edit needs at least one row, because cmdEdit reads the row under the grid bookmark.
            cmdEdit.Enabled = (nbList > 0)
        End If
    End Sub
    ''' <summary>
    ''' The three grouping combos and the detail check follow the group-detail check. Unchecking it
    ''' also clears detail.
    ''' </summary>
    Private Sub chkDetailGroup_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkDetailGroup.CheckStateChanged
        If frmLoaded Then
            lstGrp1.GEnabled = chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked
            lstGrp2.GEnabled = chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked
            lstGrp3.GEnabled = chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked
            chkDetail.Enabled = chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked
            If chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Unchecked Then chkDetail.CheckState = System.Windows.Forms.CheckState.Unchecked

            UpdateContext()
        End If
    End Sub

    ''' <summary>
    ''' Displaying the report.
    ''' </summary>
    ''' <param name="GType">The Graphic type if select.</param>
    ''' <remarks></remarks>
    Private Sub DisplayReport(ByRef GType As GReport.GDeclaration.EGraphicType)
        'Object for the report
        Dim RepCanBook As New GReport.GReportCancelBook
        'Date start and date End of the report
        Dim DateD As New GBasic.GBDate
        Dim DateE As New GBasic.GBDate
        Dim CollectionGrp1, CollectionGrp2, CollectionGrp3 As GReport.GDeclaration.ESaleBookGrpCriteria 'Cumul types
        Dim DetailByDay As Boolean 'True if we calculate the detail
        Dim Title As New GBasic.GBString 'Title of the report
        Dim Check As Boolean 'True if we want detail by group
        Dim Calendar As GBasic.GBString = Nothing 'calendar selected by user (nothing if date)
        Dim OK As Boolean = True

        ' Repaints the form before the report work starts.
        Me.Refresh()

        'Updating text with the data grid
        List.UpdateData()

        'Getting the period from the date
        DateD.Value = CDate(mskDateDeb.Text)
        ' The masks are converted directly; cmdReport and cmdGraphic are enabled only when
        ' UpdateContext found both dates valid.
        DateE.Value = CDate(mskDateEnd.Text)

        ' DateDiff(second, a, b) is b minus a. This shows se1 when the start is before the
        ' configured start date or the end is after the configured end date.
        If (DateDiff(Microsoft.VisualBasic.DateInterval.Second, DateD.Value, GDataGDGlobal_definst.GD.GDConfig.StartDate.Value) > 0) Or (DateDiff(Microsoft.VisualBasic.DateInterval.Second, DateE.Value, GDataGDGlobal_definst.GD.GDConfig.EndDate.Value) < 0) Then
            GErrorMessage.DisplaySingleMessage(se1)
            Exit Sub
        End If

        ' Shows se2 when the start is later than the end, for example start 10:00 and end 09:00 of
        ' the same day.
        If (DateDiff(Microsoft.VisualBasic.DateInterval.Second, DateE.Value, DateD.Value) > 0) Then
            GErrorMessage.DisplaySingleMessage(se2)
            Exit Sub
        End If

        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor

        'Adding one day to DateE since the search is <=
        DateE.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Day, 1, DateE.Value)
        ' Extends the end to the last second of its day, so a search with <= includes that whole
        ' day: 00:00:00 becomes 23:59:59 of the same day.
        DateE.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Second, -1, DateE.Value)

        'Initializing all the different criteria
        InitCollections()

        ' The check boxes and the three grouping combos become the flags and grouping values
        ' passed to Make and Edit.
        DetailByDay = CBool(IIf(chkDetail.CheckState = System.Windows.Forms.CheckState.Checked, True, False))
        Check = CBool(IIf(chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked, True, False))
        CollectionGrp1 = CShort(lstGrp1.BoundText)
        CollectionGrp2 = CShort(lstGrp2.BoundText)
        CollectionGrp3 = CShort(lstGrp3.BoundText)

        ' Make runs only if IsStatGroupDisconnected returns True for these groupings and the
        ' status-group criteria. Otherwise the error shown comes from GA.Error.
        OK = GReportGRGlobal_definst.GR.IsStatGroupDisconnected(UI.company.Code, CollectionGrp1, CollectionGrp2, CollectionGrp3, Stats)


        If OK Then
            'Determining the calendar if any
            If Me.GcmbCalendar.BoundText <> String.Empty Then
                ' A calendar is passed only when one is chosen. Otherwise Calendar stays Nothing
                ' and the dates are used.
                Calendar = New GBasic.GBString()
                Calendar.Value = Me.GcmbCalendar.BoundText
            End If

            ' Make gets the end date extended to 23:59:59.
            OK = RepCanBook.Make(company, Stats, shifts, Users, PVs, CDs, Tickets, Units, ProductTypes, CustomerTypes, Validities, Types, Accs, PGs, CCS, TCCS, TCS, CS, Amounts, Supers, OperationTypes, ExternalRefs, DateD, DateE, Calendar, CollectionGrp1, CollectionGrp2, CollectionGrp3, DetailByDay, Check, GGlobal.mdiMainForm.MyStatusBar)
        End If

        If OK Then
            'Restoring the initialValue of DateE and DateD in order to black mask when entering it

            DateE.Value = CDate(mskDateEnd.Text)
            ' The header gets the end date as typed again, together with the company text from
            ' InitCollections.
            RepCanBook.Header(UI.company, SCompany, Stats, shifts, Users, PVs, CDs, Tickets, Units, ProductTypes, CustomerTypes, Validities, Types, Accs, PGs, CCS, TCCS, TCS, CS, Amounts, Supers, OperationTypes, ExternalRefs, DateD, DateE, Calendar)

            'Getting the label
            If Report.Label.Value <> String.Empty And UI.ReportNameFromModel Then Title.Value = Report.Label.Value & " (" & Report.Code.Value & ")"

            ' When the model has a label and UI.ReportNameFromModel is set, the title is "label
            ' (code)". Otherwise Title stays empty.
            RepCanBook.Edit(GUI.GReportViewer.DestinationEnum.EWindow, CollectionGrp1, CollectionGrp2, CollectionGrp3, DetailByDay, Check, Title, Calendar, GType)

            'Saving DateE and DateD
            GGlobal.UI.StartDate.Value = DateD.Value
            GGlobal.UI.EndDate.Value = DateE.Value
        End If
        ' The status bar is reset to ready whether or not the report succeeded.
        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)

        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default

        ' On any failure in IsStatGroupDisconnected or Make, the stored account error is
        ' displayed.
        If Not OK Then
            GErrorMessage.Display(GAccountGAGlobal_definst.GA.Error, True)
        End If
    End Sub
#End Region

#Region "SavingReport"
    ''' <summary>
    ''' Writes the model and its criteria from the grid. Every step runs only while OK holds, and
    ''' the result is passed to EndTransaction.
    ''' </summary>
    Private Sub SaveData()
        Dim T2 As GReport.GCriteria
        Dim NbI As Short
        Dim OK As Boolean = True

        ' InitCollections runs before the transaction starts, so the collections written below
        ' reflect the grid as it is now.
        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor

        'Initializing all the different collections.
        InitCollections()

        'Beginning a transaction here
        GGlobal.MDB.BeginTransaction()

        'Deleting all the critera of the current model
        If Not Create Then OK = Report.DeleteAllCriteria(False)

        'Adding the model
        If OK Then
            ' Settings are written into Report before AddNew or Update, so they are stored
            ' together with the model.
            Report.CumulType = CShort(lstGrp1.BoundText)
            Report.CumulType2 = CShort(lstGrp2.BoundText)
            Report.CumulType3 = CShort(lstGrp3.BoundText)
            Report.detail.Value = (chkDetail.CheckState = System.Windows.Forms.CheckState.Checked)
            Report.Check.Value = (chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked)

            Report.CalendarCode.Value = Me.GcmbCalendar.BoundText
            ' Create decides between adding a new model and updating the existing one, whose
            ' criteria were deleted just above.
            If Create Then OK = Report.AddNew(False) Else OK = Report.Update(False)

            'adding critera : company

            If OK Then
                ' A company criterion is written only when a company is chosen, with equality on.
                If company.Value <> String.Empty Then
                    T2 = New GReport.GCriteria
                    T2.Egality.Value = True
                    T2.Value.Value = company.Value
                    OK = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCompany, T2, GDeclaration.ECriteriaType.ECTGeneral, False)
                End If
            End If

            'adding criteria : shift
            If OK Then
                ' Each collection is written in turn, and a loop stops at its first failure.
                ' InitCollections has just created every collection, so none of them is Nothing
                ' here.
                If Not shifts Is Nothing Then
                    For NbI = 1 To shifts.Count
                        OK = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCShift, shifts.Item(NbI), GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not OK Then Exit For
                    Next NbI
                End If
            End If
            'adding criteria : PV
            If OK Then
                If Not PVs Is Nothing Then
                    For NbI = 1 To PVs.Count
                        OK = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCashDeskModel, PVs.Item(NbI), GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not OK Then Exit For
                    Next NbI
                End If
            End If
            'adding critera : UserCreation
            If OK Then
                If Not Users Is Nothing Then
                    For NbI = 1 To Users.Count
                        OK = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCUser, Users.Item(NbI), GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not OK Then Exit For
                    Next NbI
                End If
            End If
            'adding criteria : Status
            If OK Then
                If Not Stats Is Nothing Then
                    For NbI = 1 To Stats.Count
                        OK = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCStatGroup, Stats.Item(NbI), GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not OK Then Exit For
                    Next NbI
                End If
            End If

            'adding criteria : CD
            If OK Then
                If Not CDs Is Nothing Then
                    For NbI = 1 To CDs.Count
                        OK = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCashDesk, CDs.Item(NbI), GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not OK Then Exit For
                    Next NbI
                End If
            End If
            'adding criteria : ticket
            If OK Then
                If Not Tickets Is Nothing Then
                    For NbI = 1 To Tickets.Count
                        OK = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCTicket, Tickets.Item(NbI), GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not OK Then Exit For
                    Next NbI
                End If
            End If

            'addding criteria : product type
            If OK Then
                If Not ProductTypes Is Nothing Then
                    For NbI = 1 To ProductTypes.Count
                        OK = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCProductType, ProductTypes.Item(NbI), GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not OK Then Exit For
                    Next NbI
                End If
            End If

            'adding criteria : customer type
            If OK Then
                If Not CustomerTypes Is Nothing Then
                    For NbI = 1 To CustomerTypes.Count
                        OK = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCustomerType, CustomerTypes.Item(NbI), GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not OK Then Exit For
                    Next NbI
                End If
            End If

            'adding criteria : Unit
            If OK Then
                If Not Units Is Nothing Then
                    For NbI = 1 To Units.Count
                        OK = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCUnit, Units.Item(NbI), GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not OK Then Exit For
                    Next NbI
                End If
            End If

            'adding criteria : Validities
            If OK Then
                If Not Validities Is Nothing Then
                    For NbI = 1 To Validities.Count
                        OK = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCValidity, Validities.Item(NbI), GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not OK Then Exit For
                    Next NbI
                End If
            End If

            'adding the criteria : Accs
            If OK Then
                If Not Accs Is Nothing Then
                    For NbI = 1 To Accs.Count
                        OK = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCGRPTicketAcc, Accs.Item(NbI), GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not OK Then Exit For
                    Next NbI
                End If
            End If
            'adding the criteria Type
            If OK Then
                If Not Types Is Nothing Then
                    For NbI = 1 To Types.Count
                        OK = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCGRPTicketType, Types.Item(NbI), GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not OK Then Exit For
                    Next NbI
                End If
            End If
            'adding criteria : price groups
            If OK Then
                If Not PGs Is Nothing Then
                    For NbI = 1 To PGs.Count
                        OK = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCPriceGroup, PGs.Item(NbI), GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not OK Then Exit For
                    Next NbI
                End If
            End If

            'adding the criteria : contract's customers
            If OK Then
                If Not CCS Is Nothing Then
                    For NbI = 1 To CCS.Count
                        OK = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCContractCustomer, CCS.Item(NbI), GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not OK Then Exit For
                    Next NbI
                End If
            End If

            'adding the criteria : contracst customer type
            If OK Then
                If Not TCCS Is Nothing Then
                    For NbI = 1 To TCCS.Count
                        OK = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCContractCustomerType, TCCS.Item(NbI), GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not OK Then Exit For
                    Next NbI
                End If
            End If

            'adding the critera : Contracts Types
            If OK Then
                If Not TCS Is Nothing Then
                    For NbI = 1 To TCS.Count
                        OK = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCContractType, TCS.Item(NbI), GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not OK Then Exit For
                    Next NbI
                End If
            End If

            'adding the criteria : Contracts
            If OK Then
                If Not CS Is Nothing Then
                    For NbI = 1 To CS.Count
                        OK = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCContract, CS.Item(NbI), GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not OK Then Exit For
                    Next NbI
                End If
            End If

            If OK Then
                If Not Amounts Is Nothing Then
                    For NbI = 1 To Amounts.Count
                        OK = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCAmount, Amounts.Item(NbI), GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not OK Then Exit For
                    Next NbI
                End If
            End If

            If OK Then
                If Not Supers Is Nothing Then
                    For NbI = 1 To Supers.Count
                        OK = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCSupervisorCode, Supers.Item(NbI), GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not OK Then Exit For
                    Next NbI
                End If
            End If

            If OK Then
                If Not OperationTypes Is Nothing Then
                    For NbI = 1 To OperationTypes.Count
                        OK = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCOperationType, OperationTypes.Item(NbI), GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not OK Then Exit For
                    Next NbI
                End If
            End If

            If OK Then
                If Not ExternalRefs Is Nothing Then
                    For NbI = 1 To ExternalRefs.Count
                        OK = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCExternalref, ExternalRefs.Item(NbI), GDeclaration.ECriteriaType.ECTGeneral, False)
                        If Not OK Then Exit For
                    Next NbI
                End If
            End If

        End If

        ' The success or failure of the deletion, the model write and all criterion writes is
        ' passed to EndTransaction in a single call.
        GGlobal.MDB.EndTransaction(OK)

        'Restoring the initialValue of DateE and DateD in order to black mask when entering it
        If IsDate(mskDateDeb.Text) And IsDate(mskDateEnd.Text) Then
            GGlobal.UI.StartDate.Value = CDate(mskDateDeb.Text)
            ' The masks go back into UI so that the next form opens with these dates, when both
            ' hold a valid date. This runs whatever the save returned.
            GGlobal.UI.EndDate.Value = CDate(mskDateEnd.Text)
        End If
        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default

        If Not OK Then
            GErrorMessage.Display(GAccountGAGlobal_definst.GA.Error, True)
            Exit Sub
        End If

        ' After a successful save the form works on a stored model, so the next Save updates it,
        ' and the caption shows the code.
        Create = False
        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCancelBook, ELabel.ETitle)
        Me.Text = Me.Text & " - " & Report.Code.Value
    End Sub
#End Region

    ''' <summary>
    ''' Typing a date can change whether the period is valid, so the enabled state of report and
    ''' graph is refreshed.
    ''' </summary>
    Private Sub mskDateDeb_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateDeb.Change
        UpdateContext()
    End Sub
    Private Sub mskDateEnd_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateEnd.Change
        UpdateContext()
    End Sub
    ''' <summary>
    ''' Opens frmCriteria on the row under the grid bookmark and writes the result back to that row.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click
        Dim ASupprimer As Short

        ASupprimer = CShort(List.Bookmark)
        Dim ToCrit As New GReport.GCriteria

        ' The row is turned back into a GCriteria. A flag of 0 means equality, and contract types
        ' pass their codes (CCODE) rather than the labels.
        ToCrit.Criteria.Value = CStr(X.Value(ASupprimer, CCRIT))
        ToCrit.Egality.Value = (X.Value(ASupprimer, CEGAL) = 0)
        ToCrit.Name.Value = CStr(X.Value(ASupprimer, CName))
        If CLng(ToCrit.Criteria.Value) <> GReport.GDeclaration.EReportCriteria.ERCContractType Then
            ToCrit.Value.Value = CStr(X.Value(ASupprimer, CVALUE))
        Else
            ToCrit.Value.Value = CStr(X.Value(ASupprimer, CCODE))
        End If

        Dim fCriteria As New frmCriteria
        InitFrmCriteriaForDate(ToCrit, fCriteria)
        fCriteria.ShowDialog()
        ' The row is rewritten only when ToCrit.Label.Value is True after the dialog.
        If ToCrit.Label.Value Then
            X.Value(ASupprimer, CCRIT) = CLng(ToCrit.Criteria.Value)
            X.Value(ASupprimer, CEGAL) = CLng(IIf(ToCrit.Egality.Value = True, GDeclaration.EEgalCriteria.EEgal, GDeclaration.EEgalCriteria.ENoEgal))
            X.Value(ASupprimer, CName) = ToCrit.Name.Value

            ' The value is stored the same way as in cmdNew, with codes and labels split for
            ' contract types.
            If CLng(ToCrit.Criteria.Value) <> GReport.GDeclaration.EReportCriteria.ERCContractType Then
                X.Value(ASupprimer, CCODE) = String.Empty
                X.Value(ASupprimer, CVALUE) = ToCrit.Value.Value
            Else
                X.Value(ASupprimer, CCODE) = ToCrit.Value.Value
                X.Value(ASupprimer, CVALUE) = GetContractTypeLabels(ToCrit.Value.Value)
            End If

            List.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Builds the date range from the two masks and gives the dialog the criteria list of the
    ''' grid's first column. A mask that holds no valid date gives the period last used (UI).
    ''' </summary>
    Private Sub InitFrmCriteriaForDate(ByVal criteria As GReport.GCriteria, ByRef frmCriteria As frmCriteria)
        Dim DateDeb, DateEnd As GBasic.GBDate
        ' The start date is truncated to midnight and the end date set to 23:59:59 of its day. For
        ' example, an end at 00:00 becomes 23:59:59 of that same day.
        DateDeb = New GBasic.GBDate(CDate(IIf(IsDate(mskDateDeb.Text), mskDateDeb.Text, GGlobal.UI.StartDate.Value)).Date)
        DateEnd = New GBasic.GBDate(CDate(IIf(IsDate(mskDateEnd.Text), mskDateEnd.Text, GGlobal.UI.EndDate.Value)).Date.AddDays(1).AddSeconds(-1))

        frmCriteria.Init(criteria, List.Columns(0).ValueItems, DateDeb, DateEnd)
    End Sub
End Class
