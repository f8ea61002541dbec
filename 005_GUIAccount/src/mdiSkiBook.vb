' Edits and runs a saved ski-book report model: a period, a company, two grouping levels, an
' optional AM/PM/season unit split and a grid of filter criteria. On load the form fills its
' pickers. When it edits an existing model, it reads the stored criteria into per-kind collections
' and flattens them into the array X that backs the grid. The user then adds, edits or deletes
' grid rows, and both printing and saving first rebuild the collections from X through
' InitCollections, so they act on what the grid shows rather than on what was loaded. Printing
' hands the collections to GReportSkiBook, while saving rewrites the model and all its criteria
' inside one database transaction.
Option Strict Off
Option Explicit On

Imports GPLApplication
Imports GReport.GDeclaration
Imports GBasic
Imports GBasicCS
Imports GUI.GLoadReports
Imports GUIGeski.GUIGeskiGlobal
Imports GUI.GUIGlobal
Imports Data.GDataGlobal
Imports GSale.GSaleConstante
Imports GUI.GTranslator
Imports Account.GAccountGlobal
Imports GUI.GDeclaration
Imports GUI.GLaunch
Imports GBasic.GBasicGlobal
Imports Account.GAccountConstante
''' <summary>
''' The child window adds itself to the main window's MDIs table under a numeric key when it is
''' built and removes that entry when it closes. Create decides whether the model is added as a new
''' one or the model found through RCode is updated.
''' </summary>
Friend Class mdiSkiBook
    Inherits GGlobal.AbstractMDIForm

    ''' <summary>
    ''' Message ids within the EUIADSkiBook domain, passed to MMessage.FindMessage. The values are
    ''' implicit and run from 0 in declaration order, so inserting or reordering a member shifts the
    ''' text of every later label.
    ''' </summary>
    Private Enum ELabel
        ETitle = 0
        ELClose
        EColCrit
        EColvalue
        EcmdNew
        EcmdSup
        Elblexp
        ETab1
        ETab2
        ETab3
        EFraDates
        EDateDeb
        EDateFin
        E1
        E2
        EcmdSave
        EcmdReport
        EchkDetail
        EchkAMPM
        Efrmunit
        ElblAM
        ElblPM
        EcmdSaveTo
        ElblSeason
        EColName
    End Enum
    ''' <summary>
    ''' The model row being edited. It is filled by FindReport when not in Create mode, and SaveData
    ''' writes it back and links its criteria.
    ''' </summary>
    Private Report As New GUIReport
    ''' <summary>
    ''' Error texts, loaded once in LoadMessage, for a period outside the configured range (se1) and
    ''' for an end date before the start date (se2).
    ''' </summary>
    Private se1 As String
    Private se2 As String
    ''' <summary>
    ''' Key under which this form is stored in mdiMainForm.MDIs, kept so the Closed handler can
    ''' remove exactly this entry.
    ''' </summary>
    Private MDIKey As String
    ''' <summary>
    ''' Backing array for the criteria grid, one row per criterion, with the four columns indexed by
    ''' the constants below.
    ''' </summary>
    Dim X As New GUI.GXArray
    ''' <summary>
    ''' Column indexes into X and into the grid: criterion kind, equality flag, value and name.
    ''' </summary>
    Const CCRIT As Short = 0
    Const CEGAL As Short = 1
    Const CVALUE As Short = 2
    Const CNAME As Short = 3
    ''' <summary>
    ''' Number of rows currently in X. The add, delete, edit, print and save paths all use it as the
    ''' row count, so it must move together with every X.Insert, X.Delete and X.Redim.
    ''' </summary>
    Dim nbList As Short
    ''' <summary>
    ''' Company code used as the report's company criterion. It is loaded from the model by
    ''' LoadReport and reset from lstExp in InitCollections.
    ''' </summary>
    Dim company As GBasic.GBString
    Dim Infos As GReport.GCollectionGCriteria
    ''' <summary>
    ''' One collection per criterion kind, filled either from the stored model (LoadReport) or from
    ''' the grid (InitCollections) and passed to the report and to SaveData.
    ''' </summary>
    Dim Users As GReport.GCollectionGCriteria
    Dim CDs As GReport.GCollectionGCriteria
    Dim PVs As GReport.GCollectionGCriteria
    Dim Tickets As GReport.GCollectionGCriteria
    Dim ProductTypes As GReport.GCollectionGCriteria
    Dim CustomerTypes As GReport.GCollectionGCriteria
    Dim Units As GReport.GCollectionGCriteria
    Dim Validities As GReport.GCollectionGCriteria
    Dim Types As GReport.GCollectionGCriteria
    Dim PGs As GReport.GCollectionGCriteria
    ''' <summary>
    ''' Display texts built alongside the collections during InitCollections; SCompany and SRefUnit
    ''' are handed to the report header.
    ''' </summary>
    Dim SCompany As String
    Dim SUsers As String
    Dim SPVs As String
    Dim SCDs As String
    Dim STickets As String
    Dim SProductTypes As String
    Dim SCustomerTypes As String
    Dim SUnits As String
    Dim SValidities As String
    Dim STypes As String
    Dim SRefUnit As String
    Dim SPGs As String
    ''' <summary>
    ''' Stays False while the Load handler runs, so the Change events raised when the date boxes are
    ''' filled do not reach UpdateContext before the controls are ready.
    ''' </summary>
    Private frmLoaded As Boolean

    ''' <summary>
    ''' Enables or disables the AM, PM and season unit pickers together with the checkbox. The same
    ''' state is written back by SaveData and LoadReport only when the box is checked.
    ''' </summary>
    Private Sub ChkAMPM_CheckStateChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles ChkAMPM.CheckStateChanged
        If ChkAMPM.CheckState = System.Windows.Forms.CheckState.Checked Then
            frmUnit.Enabled = True
            lblAM.Enabled = True
            lblPM.Enabled = True
            lblSeason.Enabled = True
            GComboAM.GEnabled = True
            GComboPM.GEnabled = True
            GComboSeason.GEnabled = True
        Else
            frmUnit.Enabled = False
            lblAM.Enabled = False
            lblPM.Enabled = False
            lblSeason.Enabled = False
            GComboAM.GEnabled = False
            GComboPM.GEnabled = False
            GComboSeason.GEnabled = False
        End If
    End Sub


    ''' <summary>
    ''' Saves the model under a code and label chosen in frmNewModel, starting from the current
    ''' ones. The dialog decides through frm.Create whether the save adds a new model or updates
    ''' this one. Nothing is saved when frm.cal is set.
    ''' </summary>
    Private Sub CmdSaveTo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSaveTo.Click
        Dim frm As frmNewModel
        frm = New frmNewModel
        frm.Report = Report
        frm.RType = EReportType.ERTSkiBook
        frm.RDefaultCode = RCode.Value
        frm.RDefaultLabel = RLabel.Value
        frm.ShowDialog()
        If Not frm.cal Then
            ' Copied before SaveData because SaveData picks AddNew or Update from Create.
            Create = frm.Create
            SaveData()
        End If
    End Sub

    ''' <summary>
    ''' The order of steps matters: messages come before InitList, which reads translated texts. The
    ''' grouping lists get their default before FindReport overrides it. The model must be found
    ''' before LoadList, because LoadReport reads from Report.
    ''' </summary>
    Private Sub mdiSkiBook_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim sWhere As String
        Dim SQLStr As String

        frmLoaded = False

        ' The wait cursor is set on the main window, so every exit path of this handler must
        ' restore it.
        mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor
        mdiMainForm.CenterMDI(CType(Me, System.Windows.Forms.Form))

        ' The period starts from the last dates kept in UI, which cmdReport and SaveData update.
        mskDateDeb.Text = UI.StartDate.DateFormatString
        mskDateEnd.Text = UI.EndDate.DateFormatString

        ' Lists the company's units whose reference unit is a year and whose NumberOfRefUnit is
        ' not zero. The trimmed code is bound, and "code label" is shown.
        sWhere = " SELECT ltrim(rtrim(Code)) AS CodeUnit, Code+' '+Label AS CodeLabel"
        sWhere = sWhere & " FROM Unit "
        sWhere = sWhere & " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal()
        sWhere = sWhere & " AND RefUnit=" & CType(GData.GDeclaration.ERefUnit.year, String)
        sWhere = sWhere & " AND NumberOfRefUnit <> 0 "
        sWhere = sWhere & " ORDER BY Code,Label"

        SQLStr = sWhere

        ' The three unit pickers share the same query and the same bound and display columns, so
        ' they offer identical choices.
        GComboAM.DSN = GD.DSN
        GComboAM.SQL = SQLStr
        GComboAM.BoundColumn = "CodeUnit"
        GComboAM.ListField = "CodeLabel"

        GComboPM.DSN = GD.DSN
        GComboPM.SQL = SQLStr
        GComboPM.BoundColumn = "CodeUnit"
        GComboPM.ListField = "CodeLabel"

        GComboSeason.DSN = GD.DSN
        GComboSeason.SQL = SQLStr
        GComboSeason.BoundColumn = "CodeUnit"
        GComboSeason.ListField = "CodeLabel"

        LoadMessage()
        LoadGRPList()
        InitList()

        ' When editing, this loads the model and restores both grouping levels and the window
        ' title. In Create mode the lists keep the default of 0 set by LoadGRPList.
        If Not Create Then
            MGUIAccount.FindReport(UI.company.Code, GDeclaration.EReportType.ERTSkiBook, RCode, Report)
            lstGrp1.BoundText = Report.CumulType
            lstGrp2.BoundText = Report.CumulType2
            Me.Text = Me.Text & " - " & Report.Code.Value
        End If

        LoadList()

        ' Called directly because setting CheckState to a value it already has raises no event.
        ' This makes the unit pickers match the checkbox even when LoadReport left it unchanged or
        ' did not run.
        ChkAMPM_CheckStateChanged(ChkAMPM, New System.EventArgs())

        ' Only from here on do date changes re-evaluate the buttons. UpdateContext is then run
        ' once to set the initial state.
        frmLoaded = True
        UpdateContext()

        mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Both grouping lists read the same domain of choices in the user's language and start at code
    ''' 0. cmdReport and SaveData later convert BoundText to Short, so the bound values must be
    ''' numeric.
    ''' </summary>
    Private Sub LoadGRPList()
        lstGrp1.DatabaseName = UI.MDataBaseName
        lstGrp1.Language = GB.Language
        lstGrp1.Domain = EUIAccountDomain.EUIADSkiBookGrpCriteria
        lstGrp1.BoundText = CType(0, String)

        lstGrp2.DatabaseName = UI.MDataBaseName
        lstGrp2.Language = GB.Language
        lstGrp2.Domain = EUIAccountDomain.EUIADSkiBookGrpCriteria
        lstGrp2.BoundText = CType(0, String)
    End Sub

    ''' <summary>
    ''' Every caption comes from the EUIADSkiBook message domain through the ELabel ids, except the
    ''' edit button, which uses a global message.
    ''' </summary>
    Private Sub LoadMessage()
        Me.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSkiBook, ELabel.ETitle)
        lblExp.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSkiBook, ELabel.Elblexp)
        SSTab1.TabPages(0).Text = MMessage.FindMessage(EUIAccountDomain.EUIADSkiBook, ELabel.ETab1)
        SSTab1.TabPages(1).Text = MMessage.FindMessage(EUIAccountDomain.EUIADSkiBook, ELabel.ETab2)
        SSTab1.TabPages(2).Text = MMessage.FindMessage(EUIAccountDomain.EUIADSkiBook, ELabel.ETab3)
        cmdReport.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSkiBook, ELabel.EcmdReport)
        cmdSave.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSkiBook, ELabel.EcmdSave)
        fraDate.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSkiBook, ELabel.EFraDates)
        lblDeb.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSkiBook, ELabel.EDateDeb)
        lblEnd.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSkiBook, ELabel.EDateFin)
        se1 = MMessage.FindMessage(EUIAccountDomain.EUIADSkiBook, ELabel.E1)
        se2 = MMessage.FindMessage(EUIAccountDomain.EUIADSkiBook, ELabel.E2)
        ' Only the criterion, value and name columns get captions here. The equality column's
        ' caption is not set.
        List.Columns(CCRIT).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADSkiBook, ELabel.EColCrit)
        List.Columns(CVALUE).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADSkiBook, ELabel.EColvalue)
        List.Columns(CNAME).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADSkiBook, ELabel.EColName)
        cmdNew.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSkiBook, ELabel.EcmdNew)
        cmdDelete.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSkiBook, ELabel.EcmdSup)
        cmdClose.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSkiBook, ELabel.ELClose)
        ChkAMPM.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSkiBook, ELabel.EchkAMPM)
        frmUnit.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSkiBook, ELabel.Efrmunit)
        lblAM.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSkiBook, ELabel.ElblAM)
        lblPM.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSkiBook, ELabel.ElblPM)
        lblSeason.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSkiBook, ELabel.ElblSeason)
        CmdSaveTo.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSkiBook, ELabel.EcmdSaveTo)
        cmdEdit.Text = GU.Translator.GetGlobalMessage(EGGUIDglobalMessages.EEdit)
    End Sub

    ''' <summary>
    ''' Opens frmCriteria on a new criterion with a preset criterion code, equality on, and empty
    ''' value and name. A row is added to X only if the dialog returns OK.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
        Dim Crit As GReport.GCriteria
        Dim frm As frmCriteria

        Crit = New GReport.GCriteria
        Crit.Criteria.Value = CType(4, String)
        Crit.Egality.Value = True
        Crit.Value.Value = String.Empty
        Crit.Name.Value = String.Empty

        frm = New frmCriteria
        frm.Init(Crit, List.Columns(CCRIT).ValueItems)
        If frm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' The first row sizes X from scratch, with rows 0 to 0 and columns 0 to CNAME. Later
            ' rows first commit any pending cell edit, then insert row nbList-1. For example, with
            ' 2 rows nbList becomes 3, and row 2 is inserted, filled and selected.
            nbList = nbList + 1
            If nbList <> 1 Then
                List.UpdateData()
                X.Insert(1, nbList - 1)
            Else
                X.Redim(0, nbList - 1, 0, CNAME)
            End If
            X.Value(nbList - 1, CCRIT) = CLng(Crit.Criteria.Value)
            ' The boolean equality flag is stored as the numeric EEgal or ENoEgal code that the
            ' grid's equality column and List_FetchRowStyle read.
            X.Value(nbList - 1, CEGAL) = CLng(IIf(Crit.Egality.Value, EEgalCriteria.EEgal, EEgalCriteria.ENoEgal))
            X.Value(nbList - 1, CVALUE) = Crit.Value.Value
            X.Value(nbList - 1, CNAME) = Crit.Name.Value
            List.Bookmark = nbList - 1
            List.Refresh()
            cmdDelete.Enabled = True
            UpdateContext()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected row after the user confirms. On any error, control jumps to L0 and
    ''' skips the remaining steps, including UpdateContext.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        On Error GoTo L0

        Dim i As Short
        i = CType(List.Bookmark, Short)
        If GUI.GMessageBox.Display(ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then
            nbList = nbList - 1
            ' Pending cell edits are pushed into X only while rows remain after the delete.
            If nbList <> 0 Then
                List.UpdateData()
            End If
            X.Delete(1, i)
            ' The selection moves to the row above the deleted one, or stays on row 0 if the first
            ' row was removed. For example, deleting row 3 of 5 selects row 2.
            If nbList > 0 Then
                If i > 0 Then
                    List.Bookmark = i - 1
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
L0:
    End Sub

    ''' <summary>
    ''' Maps the stored criterion codes to translated names in the criterion column, and the two
    ''' equality codes to their texts in the equality column. With Translate on, the grid shows the
    ''' names while X keeps the codes.
    ''' </summary>
    Private Sub InitList()
        Dim vi As C1.Win.C1TrueDBGrid.ValueItems
        Dim vitem As C1.Win.C1TrueDBGrid.ValueItem

        vi = List.Columns(CCRIT).ValueItems
        vitem = New C1.Win.C1TrueDBGrid.ValueItem
        ' These nine kinds are the ones offered for new and edited rows. LoadList and
        ' InitCollections also handle ERCGRPTicketType rows, which this list does not offer.
        vitem.Value = CType(EReportCriteria.ERCUser, String)
        vitem.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCUser)
        vi.Values.Add(vitem)
        vitem = New C1.Win.C1TrueDBGrid.ValueItem
        vitem.Value = CType(EReportCriteria.ERCCashDeskModel, String)
        vitem.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCCashDeskModel)
        vi.Values.Add(vitem)
        vitem = New C1.Win.C1TrueDBGrid.ValueItem
        vitem.Value = CType(EReportCriteria.ERCCashDesk, String)
        vitem.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCCashDesk)
        vi.Values.Add(vitem)
        vitem = New C1.Win.C1TrueDBGrid.ValueItem
        vitem.Value = CType(EReportCriteria.ERCTicket, String)
        vitem.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCTicket)
        vi.Values.Add(vitem)
        vitem = New C1.Win.C1TrueDBGrid.ValueItem
        vitem.Value = CType(EReportCriteria.ERCProductType, String)
        vitem.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCProductType)
        vi.Values.Add(vitem)
        vitem = New C1.Win.C1TrueDBGrid.ValueItem
        vitem.Value = CType(EReportCriteria.ERCCustomerType, String)
        vitem.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCCustomerType)
        vi.Values.Add(vitem)
        vitem = New C1.Win.C1TrueDBGrid.ValueItem
        vitem.Value = CType(EReportCriteria.ERCUnit, String)
        vitem.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCUnit)
        vi.Values.Add(vitem)
        vitem = New C1.Win.C1TrueDBGrid.ValueItem
        vitem.Value = CType(EReportCriteria.ERCValidity, String)
        vitem.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCValidity)
        vi.Values.Add(vitem)
        vitem = New C1.Win.C1TrueDBGrid.ValueItem
        vitem.Value = CType(EReportCriteria.ERCPriceGroup, String)
        vitem.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCPriceGroup)
        vi.Values.Add(vitem)
        vi.Translate = True

        vi = List.Columns(CEGAL).ValueItems
        vitem = New C1.Win.C1TrueDBGrid.ValueItem
        vitem.Value = CType(EEgalCriteria.EEgal, String)
        vitem.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, EEgalCriteria.EEgal)
        vi.Values.Add(vitem)
        vitem = New C1.Win.C1TrueDBGrid.ValueItem
        vitem.Value = CType(EEgalCriteria.ENoEgal, String)
        vitem.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, EEgalCriteria.ENoEgal)
        vi.Values.Add(vitem)
        vi.Translate = True
    End Sub

    ''' <summary>
    ''' Resets every collection, fills them from the stored model when editing, sets up the company
    ''' picker, then sizes X to the total number of stored criteria and flattens each collection
    ''' into it kind by kind.
    ''' </summary>
    Private Sub LoadList()
        Dim SQLStr As String
        Dim rs As GBasic.GMDBResultSet
        Dim nbRows As Short

        rs = Nothing
        company = New GBasic.GBString
        company.Value = String.Empty
        Users = New GReport.GCollectionGCriteria
        CDs = New GReport.GCollectionGCriteria
        PVs = New GReport.GCollectionGCriteria
        Tickets = New GReport.GCollectionGCriteria
        ProductTypes = New GReport.GCollectionGCriteria
        CustomerTypes = New GReport.GCollectionGCriteria
        Units = New GReport.GCollectionGCriteria
        Validities = New GReport.GCollectionGCriteria
        Types = New GReport.GCollectionGCriteria
        Infos = New GReport.GCollectionGCriteria
        PGs = New GReport.GCollectionGCriteria

        If Not Create Then
            LoadReport()
        End If

        ' The company picker lists every company by trimmed code and name. The same query is run
        ' once more only to count rows.
        SQLStr = "SELECT ltrim(rtrim(Code)) as CCode,Name"
        SQLStr = SQLStr & " FROM Company "
        SQLStr = SQLStr & " ORDER BY Code,Name"

        lstExp.DSN = GD.DSN
        lstExp.SQL = SQLStr
        lstExp.BoundColumn = "CCode"
        lstExp.ListField = "Name"

        GD.ExecuteQueryWithResult(SQLStr, rs, nbRows)
        ' With a single company there is nothing to choose, so the picker is locked on it.
        If nbRows = 1 Then
            lstExp.GEnabled = False
        End If

        ' A new model defaults to the user's current company. An existing one shows the company
        ' stored in the model, which stays empty if the model has none.
        If Create Then
            lstExp.BoundText = UI.company.Code.Value
        Else
            lstExp.BoundText = company.Value
        End If

        nbList = 0
        ' The total over all loaded collections sizes X. nbList is then reset to 0 and passed with
        ' X to each LoadCriteria call. The value it holds afterwards decides whether Delete is
        ' enabled.
        nbList = CType(Users.Count + PVs.Count + CDs.Count + Tickets.Count + ProductTypes.Count + CustomerTypes.Count + Validities.Count + Types.Count + Units.Count + PGs.Count, Short)

        X.Redim(0, nbList - 1, 0, CNAME)
        nbList = 0

        LoadCriteria(X, nbList, EReportCriteria.ERCUser, Users)
        LoadCriteria(X, nbList, EReportCriteria.ERCCashDeskModel, PVs)
        LoadCriteria(X, nbList, EReportCriteria.ERCCashDesk, CDs)
        LoadCriteria(X, nbList, EReportCriteria.ERCTicket, Tickets)
        LoadCriteria(X, nbList, EReportCriteria.ERCProductType, ProductTypes)
        LoadCriteria(X, nbList, EReportCriteria.ERCCustomerType, CustomerTypes)
        LoadCriteria(X, nbList, EReportCriteria.ERCUnit, Units)
        LoadCriteria(X, nbList, EReportCriteria.ERCValidity, Validities)
        LoadCriteria(X, nbList, EReportCriteria.ERCGRPTicketType, Types)
        LoadCriteria(X, nbList, EReportCriteria.ERCPriceGroup, PGs)

        cmdDelete.Enabled = (nbList <> 0)
        X.BindToGrid(List)
    End Sub

    ''' <summary>
    ''' Column 1 is the CEGAL column. cmdEdit_Click treats 0 there as an equality criterion, so
    ''' equality rows are drawn blue and the others red. The check on NumberOfRows skips styling
    ''' while X is empty.
    ''' </summary>
    Private Sub List_FetchRowStyle(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles List.FetchRowStyle
        ''' Tracé des lignes d'exception en rouge
        If X.NumberOfRows <> 0 Then
            If X.Value(e.Row, 1) = 0 Then
                e.CellStyle.ForeColor = System.Drawing.Color.Blue
            Else
                e.CellStyle.ForeColor = System.Drawing.Color.Red
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the selected row for editing only when the grid has rows.
    ''' </summary>
    Private Sub List_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles List.DoubleClick
        If nbList > 0 Then cmdEdit_Click(Me, System.EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Validates the period, rebuilds the criteria from the grid, builds the ski-book report and
    ''' shows it in a window. Any error reported by Make is displayed at the end.
    ''' </summary>
    Private Sub cmdReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReport.Click
        '' Impression du document
        Dim SkiBook As New GReport.GReportSkiBook
        Dim StartDate As New GBasic.GBDate
        Dim EndDate As New GBasic.GBDate
        Dim Res As Boolean
        Dim Grp1 As GReport.GDeclaration.ESkiBookGrpCriteria
        Dim Grp2 As GReport.GDeclaration.ESkiBookGrpCriteria


        Dim bAMPM As Boolean


        Dim ReportName As New GBasic.GBString

        Call Me.Refresh()

        ' Commits a cell still being edited, so the dates and criteria read below match what is on
        ' screen.
        List.UpdateData()

        StartDate.Value = CDate(mskDateDeb.Text)
        EndDate.Value = CDate(mskDateEnd.Text)


        ' The dates are kept in UI before validation, so the next window opens with them even if
        ' the checks below reject them.
        UI.StartDate.Value = StartDate.Value
        UI.EndDate.Value = EndDate.Value

        ' Rejects a start date earlier than the configured start, or an end date later than the
        ' configured end. The comparison uses the end date before it is stretched below.
        If (DateDiff(DateInterval.Second, StartDate.Value, GD.GDConfig.StartDate.Value) > 0) Or (DateDiff(DateInterval.Second, EndDate.Value, GD.GDConfig.EndDate.Value) < 0) Then
            Call GUI.GErrorMessage.DisplaySingleMessage(se1)
            Exit Sub
        End If

        ' Rejects a period whose end comes before its start.
        If DateDiff(DateInterval.Second, EndDate.Value, StartDate.Value) > 0 Then
            Call GUI.GErrorMessage.DisplaySingleMessage(se2)
            Exit Sub
        End If

        mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor

        ' Moves the end to the last second of its day: a midnight end date D becomes D+1 at
        ' 00:00:00 minus one second, so D 23:59:59, and sales made on the last day are included.
        EndDate.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Day, 1, EndDate.Value)
        EndDate.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Second, -1, EndDate.Value)

        ' Rebuilds the collections and the company from the grid and the pickers. This must happen
        ' before Make, which reads them.
        Call InitCollections()

        Grp1 = CType(CType(lstGrp1.BoundText, Short), GReport.GDeclaration.ESkiBookGrpCriteria)
        Grp2 = CType(CType(lstGrp2.BoundText, Short), GReport.GDeclaration.ESkiBookGrpCriteria)

        bAMPM = ChkAMPM.CheckState = System.Windows.Forms.CheckState.Checked

        ' The unit pickers' display text is passed as is; the "*" marker used when saving plays no
        ' part here.
        Res = SkiBook.Make(Me.company, CType(EUIAccountDomain.EUIADSkiBook, Short), Users, Tickets, Units, ProductTypes, CustomerTypes, Validities, CDs, PVs, PGs, StartDate, EndDate, Grp1, Grp2, bAMPM, GComboAM.Text, GComboPM.Text, GComboSeason.Text, mdiMainForm.MyStatusBar)

        If Res Then
            SkiBook.Header(UI.company, SCompany, Users, Tickets, Units, ProductTypes, CustomerTypes, Validities, CDs, PVs, PGs, SRefUnit, StartDate, EndDate)
            ' The model's label and code are used as the report title only when the model has a
            ' label and the user setting asks for model names. Otherwise ReportName stays empty.
            If Report.Label.Value <> String.Empty And UI.ReportNameFromModel Then
                ReportName.Value = Report.Label.Value & " (" & Report.Code.Value & ")"
            End If
            Call SkiBook.Edit(GUI.GReportViewer.DestinationEnum.EWindow, Grp1, Grp2, bAMPM, ReportName)
        End If

        mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default
        ' The status bar is reset to ready on both success and failure.
        mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)

        If Not Res Then
            GUI.GErrorMessage.Display(GA.Error, True, "", "", Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Replaces every collection and its display text with fresh ones, then fills them from the
    ''' rows of X. Both printing and saving rely on this, so neither ever uses the collections
    ''' loaded from the model directly.
    ''' </summary>
    Private Sub InitCollections()
        company.Value = String.Empty
        Users = Nothing
        CDs = Nothing
        PVs = Nothing
        Tickets = Nothing
        ProductTypes = Nothing
        CustomerTypes = Nothing
        Units = Nothing
        Validities = Nothing
        Types = Nothing
        PGs = Nothing

        Users = New GReport.GCollectionGCriteria
        CDs = New GReport.GCollectionGCriteria
        PVs = New GReport.GCollectionGCriteria
        Tickets = New GReport.GCollectionGCriteria
        ProductTypes = New GReport.GCollectionGCriteria
        CustomerTypes = New GReport.GCollectionGCriteria
        Units = New GReport.GCollectionGCriteria
        Validities = New GReport.GCollectionGCriteria
        Types = New GReport.GCollectionGCriteria
        PGs = New GReport.GCollectionGCriteria

        SCompany = String.Empty
        SUsers = String.Empty
        SPVs = String.Empty
        SCDs = String.Empty
        STickets = String.Empty
        SProductTypes = String.Empty
        SCustomerTypes = String.Empty
        SUnits = String.Empty
        SValidities = String.Empty
        STypes = String.Empty
        SPGs = String.Empty

        ' Commits the cell being edited so that X holds the latest values before it is read.
        List.UpdateData()

        Dim i As Short

        ' Rows whose value is blank or "*" are skipped and produce no criterion. Every other row
        ' is offered to FillColCrit once per kind, each call passing the row's own criterion code
        ' together with one target kind, collection and display text.
        For i = 0 To nbList - 1
            If Not ((Trim(CStr(X.Value(i, CVALUE))) = String.Empty) Or (Trim(CStr(X.Value(i, CVALUE))) = "*")) Then
                FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), CType(X.Value(i, CEGAL), EEgalCriteria), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), EReportCriteria.ERCUser, Users, SUsers, False)
                FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), CType(X.Value(i, CEGAL), EEgalCriteria), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), EReportCriteria.ERCCashDeskModel, PVs, SPVs, False)
                FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), CType(X.Value(i, CEGAL), EEgalCriteria), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), EReportCriteria.ERCCashDesk, CDs, SCDs, False)
                FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), CType(X.Value(i, CEGAL), EEgalCriteria), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), EReportCriteria.ERCTicket, Tickets, STickets, False)
                FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), CType(X.Value(i, CEGAL), EEgalCriteria), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), EReportCriteria.ERCProductType, ProductTypes, SProductTypes, False)
                FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), CType(X.Value(i, CEGAL), EEgalCriteria), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), EReportCriteria.ERCCustomerType, CustomerTypes, SCustomerTypes, False)
                FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), CType(X.Value(i, CEGAL), EEgalCriteria), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), EReportCriteria.ERCUnit, Units, SUnits, False)
                FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), CType(X.Value(i, CEGAL), EEgalCriteria), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), EReportCriteria.ERCValidity, Validities, SValidities, False)
                FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), CType(X.Value(i, CEGAL), EEgalCriteria), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), EReportCriteria.ERCGRPTicketType, Types, STypes, False)
                FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), CType(X.Value(i, CEGAL), EEgalCriteria), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), EReportCriteria.ERCPriceGroup, PGs, SPGs, False)
            End If
        Next i

        ' The company comes from the picker, so a company changed in the form is what gets printed
        ' or saved.
        SCompany = SCompany & lstExp.defText

        company.Value = lstExp.BoundText

        ' Each collection and its text go through CheckColCrit after filling and before the report
        ' or SaveData reads them.
        CheckColCrit(Users, SUsers)
        CheckColCrit(PVs, SPVs)
        CheckColCrit(CDs, SCDs)
        CheckColCrit(Tickets, STickets)
        CheckColCrit(ProductTypes, SProductTypes)
        CheckColCrit(CustomerTypes, SCustomerTypes)
        CheckColCrit(Units, SUnits)
        CheckColCrit(Validities, SValidities)
        CheckColCrit(Types, STypes)
        CheckColCrit(PGs, SPGs)
        SRefUnit = MMessage.FindMessage(EUIAccountDomain.EUIADRefUnit, EReportsNumMessage.EReportRefUnit)

    End Sub

    ''' <summary>
    ''' Reads the stored criteria of Report into the collections. Each step runs only while the
    ''' previous ones succeeded, so the first failure leaves the remaining collections empty.
    ''' </summary>
    Private Sub LoadReport()
        Dim Res As Boolean
        Dim RCrit As New GReport.GCollectionGCriteria
        Dim ACM As New GReport.GCollectionGCriteria

        Res = True
        If Res Then
            ' Only the first company criterion is used. A model without one keeps company empty.
            Res = Report.LoadCriteria(EReportCriteria.ERCCompany, RCrit)
            If Res AndAlso RCrit.Count <> 0 Then
                company.Value = RCrit.Item(1).Value.Value
            End If
        End If
        If Res Then
            ' The AM/PM split is stored as three criteria read back by position: 1 is AM, 2 is PM
            ' and 3 is season, matching the order in which SaveData writes them. "*" stands for an
            ' empty picker. The box is checked only if any of these criteria exist.
            Res = Report.LoadCriteria(EReportCriteria.ERCAMPM, ACM)
            If Res Then
                If ACM.Count <> 0 Then
                    ChkAMPM.CheckState = System.Windows.Forms.CheckState.Checked
                    If ACM.Item(1).Value.Value = "*" Then
                        GComboAM.Text = String.Empty
                    Else
                        GComboAM.Text = ACM.Item(1).Value.Value
                    End If
                    If ACM.Item(2).Value.Value = "*" Then
                        GComboPM.Text = String.Empty
                    Else
                        GComboPM.Text = ACM.Item(2).Value.Value
                    End If
                    If ACM.Item(3).Value.Value = "*" Then
                        GComboSeason.Text = String.Empty
                    Else
                        GComboSeason.Text = ACM.Item(3).Value.Value
                    End If
                Else
                    ChkAMPM.CheckState = System.Windows.Forms.CheckState.Unchecked
                End If
            End If
        End If
        If Res Then Res = Report.LoadCriteria(EReportCriteria.ERCCashDeskModel, PVs)
        If Res Then Res = Report.LoadCriteria(EReportCriteria.ERCUser, Users)
        If Res Then Res = Report.LoadCriteria(EReportCriteria.ERCCashDesk, CDs)
        If Res Then Res = Report.LoadCriteria(EReportCriteria.ERCTicket, Tickets)
        If Res Then Res = Report.LoadCriteria(EReportCriteria.ERCProductType, ProductTypes)
        If Res Then Res = Report.LoadCriteria(EReportCriteria.ERCCustomerType, CustomerTypes)
        If Res Then Res = Report.LoadCriteria(EReportCriteria.ERCUnit, Units)
        If Res Then Res = Report.LoadCriteria(EReportCriteria.ERCValidity, Validities)
        If Res Then Res = Report.LoadCriteria(EReportCriteria.ERCGRPTicketType, Types)
        If Res Then Res = Report.LoadCriteria(EReportCriteria.ERCPriceGroup, PGs)
    End Sub

    ''' <summary>
    ''' For a new model, the user names it first in frmNewModel, and cancelling (frm.cal) saves
    ''' nothing. An existing model is saved straight away under its current code.
    ''' </summary>
    Private Sub CmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
        Dim frm As frmNewModel

        frm = New frmNewModel
        If Create Then
            frm.Report = Report
            frm.RType = EReportType.ERTSkiBook

            frm.ShowDialog()

            If frm.cal Then
                GoTo L0
            End If
        End If

        SaveData()
L0:
    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Errors from closing the grouping lists' connections are ignored, so the form is always
    ''' removed from the MDIs table.
    ''' </summary>
    Private Sub mdiSkiBook_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        On Error Resume Next
        lstGrp1.GConnectClose()
        lstGrp2.GConnectClose()
        On Error GoTo 0
        mdiMainForm.MDIs.Remove(MDIKey)
    End Sub
    ''' <summary>
    ''' The key is the main window's counter as text: Str turns 7 into " 7", and Trim makes it "7".
    ''' The counter is then advanced so the next child gets a different key.
    ''' </summary>
    Private Sub Form_Initialize_Renamed()
        MDIKey = Trim(Str(mdiMainForm.MDIKey))
        mdiMainForm.MDIs.Add(Me, MDIKey, Nothing, Nothing)
        mdiMainForm.MDIKey = mdiMainForm.MDIKey + 1
    End Sub

    ''' <summary>
    ''' The form is attached to the main MDI window and registered in MDIs at construction, before
    ''' it is shown.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        '' Call windows form designer support

        InitializeComponent()
        Me.MdiParent = mdiMainForm
        mdiMainForm.Show()
        Form_Initialize_Renamed()
    End Sub

    Private Sub mdiSkiBook_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        mskDateDeb.Focus()
        ' Gives HandleShowReport the report button's click as a launch callback.
        HandleShowReport(New LaunchEventHandler(AddressOf cmdReport.PerformClick), Nothing)
    End Sub

    ''' <summary>
    ''' Lets the user pick a period in the shared period dialog. The date boxes change only if the
    ''' dialog was not cancelled.
    ''' </summary>
    Private Sub cmdPeriod_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPeriod.Click
        Dim StartDate As GBasic.GBDate
        Dim EndDate As GBasic.GBDate
        Dim Cancel As GBasic.GBBoolean

        StartDate = New GBasic.GBDate
        EndDate = New GBasic.GBDate
        Cancel = New GBasic.GBBoolean

        GUG.ShowPeriod(StartDate, EndDate, Cancel)

        If Not Cancel.Value Then
            mskDateDeb.Text = StartDate.DateFormatString
            mskDateEnd.Text = EndDate.DateFormatString
        End If
    End Sub

    ''' <summary>
    ''' Writes the model and its criteria in one transaction. In edit mode all existing criteria are
    ''' deleted, the model row is updated and every criterion is added again from the grid; in
    ''' Create mode the row is added first. Each step runs only while all previous steps succeeded,
    ''' and the final Confirm decides how the transaction ends.
    ''' </summary>
    Private Sub SaveData()
        Dim RecName As GBasic.GBString
        Dim Confirm As Boolean
        Dim i As Short
        Dim CGenObject As GReport.GCriteria
        Dim CAmpm As GReport.GCriteria

        RecName = New GBasic.GBString
        Confirm = True

        ' Unlike cmdReport, saving keeps the dates in UI only when both boxes hold valid dates.
        ' The dates themselves are not stored in the model.
        If IsDate(mskDateDeb.Text) And IsDate(mskDateEnd.Text) Then
            UI.StartDate.Value = CDate(mskDateDeb.Text)
            UI.EndDate.Value = CDate(mskDateEnd.Text)
        End If

        mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor

        ' Called before the transaction starts. It rebuilds the collections from the grid, so what
        ' is saved is the grid content.
        InitCollections()

        MDB.BeginTransaction()

        If Not Create Then
            Confirm = Report.DeleteAllCriteria(False)
        End If

        If Confirm Then
            ' Both grouping codes come from the lists' bound text and are stored as bytes on the
            ' model.
            Report.CumulType = CType(CType(lstGrp1.BoundText, Short), Byte)
            Report.CumulType2 = CType(CType(lstGrp2.BoundText, Short), Byte)

            If Create Then
                Confirm = Report.AddNew(False)
            Else
                Confirm = Report.Update(False)
            End If

            If Confirm Then
                ' An empty company adds no company criterion. LoadReport then leaves company empty
                ' for that model.
                If company.Value <> String.Empty Then
                    CGenObject = New GReport.GCriteria
                    CGenObject.Egality.Value = True
                    CGenObject.Value.Value = company.Value
                    Confirm = Report.AddLinkCriteria(EReportCriteria.ERCCompany, CGenObject, ECriteriaType.ECTGeneral, False)
                End If
            End If

            ' Three ERCAMPM criteria are added only when the box is checked, always in the order
            ' AM, PM, season, reusing one criterion object. An empty picker is saved as "*" so
            ' that each position exists and LoadReport can read items 1 to 3.
            If Confirm AndAlso ChkAMPM.CheckState = System.Windows.Forms.CheckState.Checked Then
                CAmpm = New GReport.GCriteria
                CAmpm.Egality.Value = True
                If GComboAM.Text <> String.Empty Then
                    CAmpm.Value.Value = GComboAM.Text
                Else
                    CAmpm.Value.Value = "*"
                End If
                Confirm = Report.AddLinkCriteria(EReportCriteria.ERCAMPM, CAmpm, ECriteriaType.ECTGeneral, False)

                CAmpm.Egality.Value = True
                If GComboPM.Text <> String.Empty Then
                    CAmpm.Value.Value = GComboPM.Text
                Else
                    CAmpm.Value.Value = "*"
                End If
                Confirm = Confirm AndAlso Report.AddLinkCriteria(EReportCriteria.ERCAMPM, CAmpm, ECriteriaType.ECTGeneral, False)

                CAmpm.Egality.Value = True
                If GComboSeason.Text <> String.Empty Then
                    CAmpm.Value.Value = GComboSeason.Text
                Else
                    CAmpm.Value.Value = "*"
                End If
                Confirm = Confirm AndAlso Report.AddLinkCriteria(EReportCriteria.ERCAMPM, CAmpm, ECriteriaType.ECTGeneral, False)
            End If

            ' Each kind is written in turn, and a failed add ends its loop. Because every block
            ' checks Confirm, the blocks after it are skipped too.
            If Confirm AndAlso Not PVs Is Nothing Then
                For i = 1 To PVs.Count
                    Confirm = Report.AddLinkCriteria(EReportCriteria.ERCCashDeskModel, PVs.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Confirm Then
                        Exit For
                    End If
                Next i
            End If
            If Confirm AndAlso Not Users Is Nothing Then
                For i = 1 To Users.Count
                    Confirm = Report.AddLinkCriteria(EReportCriteria.ERCUser, Users.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Confirm Then
                        Exit For
                    End If
                Next i
            End If
            If Confirm AndAlso Not CDs Is Nothing Then
                For i = 1 To CDs.Count
                    Confirm = Report.AddLinkCriteria(EReportCriteria.ERCCashDesk, CDs.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Confirm Then
                        Exit For
                    End If
                Next i
            End If
            If Confirm AndAlso Not Tickets Is Nothing Then
                For i = 1 To Tickets.Count
                    Confirm = Report.AddLinkCriteria(EReportCriteria.ERCTicket, Tickets.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Confirm Then
                        Exit For
                    End If
                Next i
            End If
            If Confirm AndAlso Not ProductTypes Is Nothing Then
                For i = 1 To ProductTypes.Count
                    Confirm = Report.AddLinkCriteria(EReportCriteria.ERCProductType, ProductTypes.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Confirm Then
                        Exit For
                    End If
                Next i
            End If
            If Confirm AndAlso Not CustomerTypes Is Nothing Then
                For i = 1 To CustomerTypes.Count
                    Confirm = Report.AddLinkCriteria(EReportCriteria.ERCCustomerType, CustomerTypes.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Confirm Then
                        Exit For
                    End If
                Next i
            End If
            If Confirm AndAlso Not Units Is Nothing Then
                For i = 1 To Units.Count
                    Confirm = Report.AddLinkCriteria(EReportCriteria.ERCUnit, Units.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Confirm Then
                        Exit For
                    End If
                Next i
            End If
            If Confirm AndAlso Not Validities Is Nothing Then
                For i = 1 To Validities.Count
                    Confirm = Report.AddLinkCriteria(EReportCriteria.ERCValidity, Validities.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Confirm Then
                        Exit For
                    End If
                Next i
            End If
            If Confirm AndAlso Not Types Is Nothing Then
                For i = 1 To Types.Count
                    Confirm = Report.AddLinkCriteria(EReportCriteria.ERCGRPTicketType, Types.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Confirm Then
                        Exit For
                    End If
                Next i
            End If
            If Confirm AndAlso Not PGs Is Nothing Then
                For i = 1 To PGs.Count
                    Confirm = Report.AddLinkCriteria(EReportCriteria.ERCPriceGroup, PGs.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Confirm Then
                        Exit For
                    End If
                Next i
            End If
        End If

        ' After the first successful save the window edits that model, so later saves go through
        ' Update instead of AddNew.
        If Confirm Then
            Create = False
            Me.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSkiBook, ELabel.ETitle)
            Me.Text = Me.Text & " - " & Report.Code.Value
        End If

        ' Receives the combined result, so a failure at any step ends the transaction with Confirm
        ' False after all earlier writes were made inside it.
        MDB.EndTransaction(Confirm)

        mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default
        ' The error is shown only after the cursor has been restored.
        If Not Confirm Then GUI.GErrorMessage.Display(GA.Error, True, "", "", Nothing)
    End Sub

    Private Sub mskDateDeb_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateDeb.Change
        UpdateContext()
    End Sub

    Private Sub mskDateEnd_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateEnd.Change
        UpdateContext()
    End Sub

    ''' <summary>
    ''' Does nothing until loading has finished. Afterwards, Report is enabled only for a valid
    ''' period, and Edit only while the grid has rows.
    ''' </summary>
    Private Sub UpdateContext()
        If frmLoaded Then
            cmdReport.Enabled = GU.IsPeriodFieldValid(mskDateDeb.Text, mskDateEnd.Text, lblDeb, lblEnd)
            cmdEdit.Enabled = (nbList > 0)
        End If
    End Sub

    ''' <summary>
    ''' Copies the selected row into a criterion, with equality read as CEGAL = 0, and opens
    ''' frmCriteria on it. The row in X is overwritten only when the dialog leaves c.Label set, and
    ''' the grid is then redrawn.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click
        Dim i As Short
        Dim c As GReport.GCriteria
        Dim frm As frmCriteria

        i = CType(List.Bookmark, Short)
        c = New GReport.GCriteria
        c.Criteria.Value = CType(X.Value(i, CCRIT), String)
        c.Value.Value = CType(X.Value(i, CVALUE), String)
        c.Egality.Value = (X.Value(i, CEGAL) = 0L)
        c.Name.Value = CType(X.Value(i, CNAME), String)
        frm = New frmCriteria
        frm.Init(c, List.Columns(CCRIT).ValueItems)
        frm.ShowDialog()
        If c.Label.Value Then
            X.Value(i, CCRIT) = CLng(c.Criteria.Value)
            ' The equality flag is converted back to the numeric code that List_FetchRowStyle and
            ' the equality column expect.
            X.Value(i, CEGAL) = CLng(IIf(c.Egality.Value, EEgalCriteria.EEgal, EEgalCriteria.ENoEgal))
            X.Value(i, CVALUE) = c.Value.Value
            X.Value(i, CNAME) = c.Name.Value
            List.Refresh()
        End If
    End Sub
End Class 'mdiSkiBook
