' Lets the user define, save and run a card-sales report, filtered by a date period and by rows of
' criteria, inside the main MDI window. The criteria live in the X array, which is bound to the
' List grid. LoadList fills X from a saved model through LoadReport when the window loads, and
' cmdNew_Click, cmdEdit_Click and cmdDelete_Click change it. InitCollections turns X back into one
' collection per criterion kind, and both cmdReport_Click and SaveData run it first: the report
' passes the collections to GReportCardBook, while the save writes them into Report inside one
' database transaction. The Create flag chooses between adding a new model and updating the one
' found by RCode, and it becomes False after a successful save.
Option Strict Off
Option Explicit On

Imports C1.Win.C1TrueDBGrid
Imports GBasic.GBApplication
Imports GReport.GDeclaration
Imports GUI.GDeclaration
Imports GUIGeski.GUIGeskiGlobal
Imports GPLApplication.GPLAppGlobal
Imports GAccount.GAGlobal
Imports GData.GDGlobal

''' <summary>
''' MDI window that sets up, saves and runs the card-sales report. The saved model is chosen by
''' Create and RCode, and the report type is ERTCardBook offset by CardType.
''' </summary>
Friend Class mdiCardBook
    Inherits AbstractMDIForm

    ''' <summary>
    ''' Offset added to ERTCardBook to pick the report type, and to 30 to pick the title message in
    ''' group EUIADCardBook.
    ''' </summary>
    Public CardType As Short
    ''' <summary>
    ''' Each value equals the message number in group EUIADCardBook that LoadMessage reads for that caption.
    ''' ETitle is 0, ELClose is 1, EcmdSaveTo is 20, and so on.
    ''' </summary>
    Private Enum ELabel
        ETitle = 0
        ELClose = 1
        EColCrit = 2
        EColvalue = 3
        EcmdNew = 4
        EcmdSup = 5
        Elblexp = 6
        Etitle2 = 7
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
        EcmdSaveTo = 20
        EColName = 21
        ''' <summary>
        ''' 30 is the base for the title message number 30 + CardType. CardType 0 gives 30 (ELCMQ)
        ''' and CardType 3 gives 33 (ELCLUB).
        ''' </summary>
        ELCMQ = 30
        ELCLUB = 33
    End Enum

    ''' <summary>
    ''' The saved report model this window edits. When Create is false, FindReport fills it on load.
    ''' SaveData writes the header fields and criteria into it, and cmdReport_Click reads its label
    ''' and code for the title.
    ''' </summary>
    Private Report As New GUIReport
    ''' <summary>
    ''' The key under which this window is registered in mdiMainForm.MDIs. Form_Initialize_Renamed
    ''' sets it, and the Closed handler uses it again to remove the window.
    ''' </summary>
    Private MDIKey As String
    ''' <summary>
    ''' Holds the criteria rows shown in List, one entry per row, with columns CCRIT to CNAME.
    ''' cmdNew_Click and cmdEdit_Click declare a local X of their own, so they reach this field as
    ''' Me.X.
    ''' </summary>
    Private X As New GUI.GXArray

    ''' <summary>
    ''' Column indexes shared by X and the List grid: the criterion kind, the equal/not-equal code,
    ''' the value and the display name.
    ''' </summary>
    Private Const CCRIT As Short = 0
    Private Const CEGAL As Short = 1
    Private Const CVALUE As Short = 2
    Private Const CNAME As Short = 3

    ''' <summary>
    ''' The number of rows in X. It sets the loop bound in InitCollections and decides whether
    ''' delete and edit are enabled.
    ''' </summary>
    Private nbList As Short

    Private SLoad As String
    Private SHalfLoad As String

    ' Données de la requéte.
    Private nbrcomp As Short

    Private nbrUser As Short
    Private nbrPV As Short
    Private nbrCD As Short

    ''' <summary>
    ''' Error texts loaded by LoadMessage. se1 is shown when the period falls outside the configured
    ''' data range, and se2 when the start is after the end.
    ''' </summary>
    Private se1 As String
    Private se2 As String

    ''' <summary>
    ''' The company code for the report. An empty value means SaveData writes no company criterion.
    ''' </summary>
    Private companys As GBasic.GBString
    ''' <summary>
    ''' One collection per criterion kind. LoadReport fills them from a saved model, and
    ''' InitCollections rebuilds them from the grid before each report or save.
    ''' </summary>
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
    Private CardCompanys As GReport.GCollectionGCriteria
    Private CardNumbers As GReport.GCollectionGCriteria

    ''' <summary>
    ''' Text forms that go along with each collection. InitCollections clears them and hands them to
    ''' FillColCrit and CheckColCrit for each kind. SCompanys receives the selected company's
    ''' display text and is passed to Header.
    ''' </summary>
    Private SCompanys As String
    Private SUsers As String
    Private SCDs As String
    Private SPVs As String
    Private STickets As String
    Private SProductTypes As String
    Private SCustomerTypes As String
    Private SUnits As String
    Private SValidities As String
    Private STypes As String
    Private SAccs As String
    Private SPGs As String
    Private SCCS As String
    Private SCardCompanys As String
    Private SCardNumbers As String

    ''' <summary>
    ''' False while the window loads, so UpdateContext, which the date fields' Change events can
    ''' call as their text is set, leaves the buttons alone until the lists are ready.
    ''' </summary>
    Private frmLoaded As Boolean

    ''' <summary>
    ''' Makes the window a child of the main MDI form and registers it in mdiMainForm.MDIs before
    ''' Load runs.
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
    ''' Opens the criterion dialog on a blank Ticket criterion with equality set; on OK the new row
    ''' is placed at index nbList - 1. Example: with 3 rows, nbList becomes 4, the row goes to index
    ''' 3, and index 3 becomes the bookmark.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
        Dim X As New GReport.GCriteria

        X.Criteria.Value = EReportCriteria.ERCTicket
        X.Egality.Value = True
        X.Value.Value = String.Empty
        X.Name.Value = String.Empty

        With New frmCriteria
            .Init(X, List.Columns(0).ValueItems)
            If .ShowDialog = DialogResult.OK Then
                ' Validation des modifications
                nbList = nbList + 1
                ' For the first row, X is redimensioned to one row with columns CCRIT to CNAME.
                ' Otherwise, pending grid edits are committed before a row is inserted after the
                ' existing ones.
                If nbList <> 1 Then
                    List.UpdateData()
                    Me.X.Insert(1, nbList - 1)
                Else
                    Me.X.Redim(0, nbList - 1, CCRIT, CNAME)
                End If
                Me.X.Value(nbList - 1, CCRIT) = CLng(X.Criteria.Value)
                ' Equality is stored as its EEgalCriteria code, because FetchRowStyle and
                ' cmdEdit_Click compare the column against EEgal.
                Me.X.Value(nbList - 1, CEGAL) = CLng(IIf(X.Egality.Value, EEgalCriteria.EEgal, EEgalCriteria.ENoEgal))
                Me.X.Value(nbList - 1, CVALUE) = X.Value.Value
                Me.X.Value(nbList - 1, CNAME) = X.Name.Value
                List.Bookmark = nbList - 1
                List.Refresh()
                cmdDelete.Enabled = True
                Me.UpdateContext()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Asks for confirmation, removes the selected row and moves the selection to the row before
    ''' it. Example: deleting row 2 selects row 1, and deleting row 0 keeps row 0 selected. Any
    ''' error jumps to the end of the method, which skips UpdateContext.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        On Error GoTo L0

        Dim SuppBookmark As Short

        SuppBookmark = List.Bookmark
        If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then
            nbList = nbList - 1
            ' Pending grid edits are committed only while rows remain.
            If nbList <> 0 Then
                List.UpdateData()
            End If
            Me.X.Delete(1, SuppBookmark)
            If nbList > 0 Then
                If SuppBookmark > 0 Then
                    List.Bookmark = SuppBookmark - 1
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
    ''' For a new model, frmNewModel asks for a code and label, and cancelling (.cal) aborts the
    ''' save. For an existing model, the criteria are written straight over it.
    ''' </summary>
    Private Sub CmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSave.Click
        With New frmNewModel
            If Create Then
                .Report = Report
                .RType = CType(EReportType.ERTCardBook + CardType, EReportType)
                .ShowDialog()
                If .cal Then Exit Sub
            End If
            SaveData()
        End With
    End Sub

    ''' <summary>
    ''' Always asks for a code and label, seeded with the current ones. The dialog's Create value
    ''' then decides whether SaveData adds a new model or updates the existing one.
    ''' </summary>
    Private Sub CmdSaveTo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSaveTo.Click
        With New frmNewModel
            .Report = Report
            .RType = CType(EReportType.ERTCardBook + CardType, EReportType)
            .RDefaultCode = Me.RCode.Value
            .RDefaultLabel = Me.RLabel.Value
            .ShowDialog()
            If Not .cal Then
                Create = .Create
                SaveData()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Puts focus on the start date and passes cmdReport.PerformClick to HandleShowReport as a
    ''' callback.
    ''' </summary>
    Private Sub mdiCardBook_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        mskDateDeb.Focus()
        HandleShowReport(AddressOf cmdReport.PerformClick, Nothing)
    End Sub

    ''' <summary>
    ''' Registers the window under the main form's running counter, then advances the counter so the
    ''' next window gets a different key. Str puts a leading space before a positive number and Trim
    ''' removes it, so a counter of 7 gives the key "7".
    ''' </summary>
    Private Sub Form_Initialize_Renamed()
        MDIKey = Trim(Str(mdiMainForm.MDIKey))
        mdiMainForm.MDIs.Add(Me, MDIKey)
        mdiMainForm.MDIKey = mdiMainForm.MDIKey + 1
    End Sub

    ''' <summary>
    ''' Loads captions, group lists and grid value items first. For a saved model it then reads the
    ''' model by RCode and overrides the default groupings and detail flag. Only after that does it
    ''' build the criteria rows, because LoadList reads them from Report.
    ''' </summary>
    Private Sub mdiCardBook_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        frmLoaded = False
        mdiMainForm.Cursor = Cursors.WaitCursor
        mdiMainForm.CenterMDI(Me)

        mskDateDeb.Text = UI.StartDate.DateFormatString
        mskDateEnd.Text = UI.EndDate.DateFormatString

        LoadMessage()
        LoadGRPList()
        InitList()

        If Not Create Then
            ' The report type is ERTCardBook offset by CardType, the same type the save dialogs
            ' receive.
            MGUIAccount.FindReport(UI.company.Code, CType(EReportType.ERTCardBook + CardType, EReportType), RCode, Report)
            If Not Report.detail.Value Then
                Me.chkDetail.CheckState = System.Windows.Forms.CheckState.Unchecked
            Else
                Me.chkDetail.CheckState = System.Windows.Forms.CheckState.Checked
            End If
            Me.lstgrp.BoundText = CStr(Report.CumulType)
            Me.lstgrp2.BoundText = CStr(Report.CumulType2)
            Me.lstgrp3.BoundText = CStr(Report.CumulType3)
            Me.Text = Me.Text & " - " & Report.Code.Value
        Else
            Me.chkDetail.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If

        LoadList()
        frmLoaded = True

        UpdateContext()
        mdiMainForm.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Errors from closing the three group lists are ignored, so a failure there does not stop the
    ''' window from being removed from mdiMainForm.MDIs.
    ''' </summary>
    Private Sub mdiCardBook_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        On Error Resume Next
        lstgrp.GConnectClose()
        lstgrp2.GConnectClose()
        lstgrp3.GConnectClose()
        On Error GoTo 0
        mdiMainForm.MDIs.Remove(MDIKey)
    End Sub

    ''' <summary>
    ''' The title joins three messages with spaces, and the middle one is number 30 + CardType.
    ''' SaveData rebuilds the same title after a save and adds the model code.
    ''' </summary>
    Private Sub LoadMessage()
        Me.Text = MMessage.FindMessage(EUIAccountDomain.EUIADCardBook, ELabel.ETitle)
        Me.Text = Me.Text & " " & MMessage.FindMessage(EUIAccountDomain.EUIADCardBook, 30 + CardType)
        Me.Text = Me.Text & " " & MMessage.FindMessage(EUIAccountDomain.EUIADCardBook, ELabel.Etitle2)
        Me.cmdClose.Text = MMessage.FindMessage(EUIAccountDomain.EUIADCardBook, ELabel.ELClose)
        Me.lblexp.Text = MMessage.FindMessage(EUIAccountDomain.EUIADCardBook, ELabel.Elblexp)
        Me.SSTab1.TabPages(0).Text = MMessage.FindMessage(EUIAccountDomain.EUIADCardBook, ELabel.ETab1)
        Me.SSTab1.TabPages(1).Text = MMessage.FindMessage(EUIAccountDomain.EUIADCardBook, ELabel.ETab2)
        Me.cmdReport.Text = MMessage.FindMessage(EUIAccountDomain.EUIADCardBook, ELabel.EcmdReport)
        Me.CmdSave.Text = MMessage.FindMessage(EUIAccountDomain.EUIADCardBook, ELabel.EcmdSave)
        Me.fraDate.Text = MMessage.FindMessage(EUIAccountDomain.EUIADCardBook, ELabel.EFraDates)
        Me.lblDeb.Text = MMessage.FindMessage(EUIAccountDomain.EUIADCardBook, ELabel.EDateDeb)
        Me.lblEnd.Text = MMessage.FindMessage(EUIAccountDomain.EUIADCardBook, ELabel.EDateFin)
        se1 = MMessage.FindMessage(EUIAccountDomain.EUIADCardBook, ELabel.E1)
        se2 = MMessage.FindMessage(EUIAccountDomain.EUIADCardBook, ELabel.E2)
        Me.List.Columns(CCRIT).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADCardBook, ELabel.EColCrit)
        Me.List.Columns(CVALUE).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADCardBook, ELabel.EColvalue)
        Me.List.Columns(CNAME).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADCardBook, ELabel.EColName)
        Me.chkDetail.Text = MMessage.FindMessage(EUIAccountDomain.EUIADCardBook, ELabel.EchkDetail)
        Me.cmdNew.Text = MMessage.FindMessage(EUIAccountDomain.EUIADCardBook, ELabel.EcmdNew)
        Me.cmdDelete.Text = MMessage.FindMessage(EUIAccountDomain.EUIADCardBook, ELabel.EcmdSup)
        Me.CmdSaveTo.Text = MMessage.FindMessage(EUIAccountDomain.EUIADCardBook, ELabel.EcmdSaveTo)
        ' The edit button's caption comes from the global translator rather than the EUIADCardBook
        ' group.
        Me.cmdEdit.Text = GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(EGGUIDglobalMessages.EEdit)
    End Sub

    ''' <summary>
    ''' Creates every criteria collection empty and fills them from the saved model when not
    ''' creating. It then binds the company list and copies all collections into X, which it binds
    ''' to the grid.
    ''' </summary>
    Private Sub LoadList()
        Dim SQL As String
        Dim rs As GBasic.GMDBResultSet = Nothing

        companys = New GBasic.GBString
        companys.Value = String.Empty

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
        CardCompanys = New GReport.GCollectionGCriteria
        CardNumbers = New GReport.GCollectionGCriteria

        ' LoadReport adds into the collections created just above, so it must run after they are
        ' created.
        If Not Create Then
            LoadReport()
        End If

        SQL = " Select LTRIM(rtrim(Code)) AS CCode,Name"
        SQL = SQL & " FROM Company "
        SQL = SQL & " ORDER BY Code, Name"
        Me.lstExp.DSN = GDataGDGlobal_definst.GD.DSN
        Me.lstExp.SQL = SQL
        Me.lstExp.BoundColumn = "CCode"
        Me.lstExp.ListField = "Name"

        ' The company count decides whether the list can be changed: with exactly one company the
        ' list is disabled.
        Dim count As Integer
        GDataGDGlobal_definst.GD.ExecuteQueryWithResult(SQL, rs, count)
        Me.nbrcomp = count

        If nbrcomp = 1 Then Me.lstExp.GEnabled = False

        ' A new model defaults to the current company. A saved model shows the company from its
        ' criteria, which is empty if it had none.
        If Create Then
            Me.lstExp.BoundText = UI.company.Code.Value
        Else
            Me.lstExp.BoundText = companys.Value
        End If

        ' X is sized to the total number of saved criteria. nbList is then reset to 0 and passed
        ' to each LoadCriteria call, one per kind, and its value afterwards serves as the row
        ' count.
        nbList = 0
        nbList = CType(Users.Count + PVs.Count + CDs.Count + _
                    Tickets.Count + Units.Count + ProductTypes.Count + CustomerTypes.Count + _
                    Validities.Count + Accs.Count + Types.Count + PGs.Count + CCS.Count + _
                    CardCompanys.Count + CardNumbers.Count, Short)
        X.Redim(0, nbList - 1, CCRIT, CNAME)

        nbList = 0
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
        LoadCriteria(X, nbList, EReportCriteria.ERCPriceGroup, PGs)
        LoadCriteria(X, nbList, EReportCriteria.ERCContractCustomer, CCS)
        LoadCriteria(X, nbList, EReportCriteria.ERCCardCompany, CardCompanys)
        LoadCriteria(X, nbList, EReportCriteria.ERCCardNumber, CardNumbers)

        cmdDelete.Enabled = (nbList > 0)
        X.BindToGrid(List)
    End Sub

    ''' <summary>
    ''' Reads each criterion kind from the saved model into its collection. It stops at the first
    ''' failed read, so later collections stay empty. For the company criterion, only the first
    ''' item's value is kept.
    ''' </summary>
    Private Sub LoadReport()
        Dim Res As Boolean
        Dim cs As New GReport.GCollectionGCriteria

        Res = True
        If Res Then
            Res = Report.LoadCriteria(EReportCriteria.ERCCompany, cs)
            If Res AndAlso cs.Count <> 0 Then
                companys.Value = cs.Item(1).Value.Value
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
        If Res Then Res = Report.LoadCriteria(EReportCriteria.ERCGRPTicketAcc, Accs)
        If Res Then Res = Report.LoadCriteria(EReportCriteria.ERCGRPTicketType, Types)
        If Res Then Res = Report.LoadCriteria(EReportCriteria.ERCPriceGroup, PGs)
        If Res Then Res = Report.LoadCriteria(EReportCriteria.ERCContractCustomer, CCS)
        If Res Then Res = Report.LoadCriteria(EReportCriteria.ERCCardCompany, CardCompanys)
        If Res Then Res = Report.LoadCriteria(EReportCriteria.ERCCardNumber, CardNumbers)
    End Sub

    ''' <summary>
    ''' Points the three grouping lists at the group-criteria domain in the current language and
    ''' selects code 0 as the default. Load overrides these values for a saved model.
    ''' </summary>
    Private Sub LoadGRPList()
        Me.lstgrp.DatabaseName = UI.MDataBaseName
        Me.lstgrp.Language = GBasicGBGlobal_definst.GB.Language
        Me.lstgrp.Domain = CStr(EUIAccountDomain.EUIADCardBookGrpCriteria)
        Me.lstgrp.BoundText = CStr(0)

        Me.lstgrp2.DatabaseName = UI.MDataBaseName
        Me.lstgrp2.Language = GBasicGBGlobal_definst.GB.Language
        Me.lstgrp2.Domain = CStr(EUIAccountDomain.EUIADCardBookGrpCriteria)
        Me.lstgrp2.BoundText = CStr(0)

        Me.lstgrp3.DatabaseName = UI.MDataBaseName
        Me.lstgrp3.Language = GBasicGBGlobal_definst.GB.Language
        Me.lstgrp3.Domain = CStr(EUIAccountDomain.EUIADCardBookGrpCriteria)
        Me.lstgrp3.BoundText = CStr(0)
    End Sub

    Private Sub mskDateDeb_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateDeb.Change
        UpdateContext()
    End Sub

    Private Sub mskDateEnd_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateEnd.Change
        UpdateContext()
    End Sub

    ''' <summary>
    ''' Does nothing until the window has loaded. After that, the report button is enabled only when
    ''' IsPeriodFieldValid accepts the two date texts, and edit is enabled only when rows exist.
    ''' </summary>
    Private Sub UpdateContext()
        If frmLoaded Then
            cmdReport.Enabled = GUIGUIGlobal_definst.GU.IsPeriodFieldValid(mskDateDeb.Text, _
                                                    mskDateEnd.Text, _
                                                    Me.lblDeb, _
                                                    Me.lblEnd)
            cmdEdit.Enabled = (nbList > 0)
        End If
    End Sub

    ''' <summary>
    ''' Checks the period, turns the grid rows into criteria collections and builds the report data
    ''' with Make. It then adds the header and shows the report in a window.
    ''' </summary>
    Private Sub cmdReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReport.Click
        Dim rjr As New GReport.GReportCardBook
        Dim DateDeb As New GBasic.GBDate
        Dim DateEnd As New GBasic.GBDate
        Dim grp As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim grp2 As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim grp3 As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim opt As Boolean
        Dim rres As Boolean
        Dim TitleDate As New GBasic.GBString

        Me.Refresh()
        ' Commits a cell that is still being edited, so X holds what the grid shows.
        List.UpdateData()
        DateDeb.Value = mskDateDeb.Text
        DateEnd.Value = mskDateEnd.Text
        ' The period must lie inside the configured data range. A start earlier than the
        ' configured start, or an end later than the configured end, shows se1.
        If DateDiff(DateInterval.Second, DateDeb.Value, GDataGDGlobal_definst.GD.GDConfig.StartDate.Value) > 0 Or DateDiff(DateInterval.Second, DateEnd.Value, GDataGDGlobal_definst.GD.GDConfig.EndDate.Value) < 0 Then
            GUI.GErrorMessage.DisplaySingleMessage(se1)
            Exit Sub
        End If
        ' A start later than the end shows se2.
        If DateDiff(DateInterval.Second, DateEnd.Value, DateDeb.Value) > 0 Then
            GUI.GErrorMessage.DisplaySingleMessage(se2)
            Exit Sub
        End If
        mdiMainForm.Cursor = Cursors.WaitCursor
        ' Moves the end to the last second of its day so the whole end day is included. An end of
        ' day D at midnight becomes the next day at midnight, then D at 23:59:59.
        DateEnd.Value = DateAdd(DateInterval.Day, 1, DateEnd.Value)
        DateEnd.Value = DateAdd(DateInterval.Second, -1, DateEnd.Value)
        InitCollections()
        ' grp3 takes lstgrp2's value and grp2 takes lstgrp3's. Make and Edit receive them in the
        ' order grp, grp3, grp2, so the arguments follow the order of the three lists.
        grp = CType(lstgrp.BoundText, Short)
        grp3 = CType(lstgrp2.BoundText, Short)
        grp2 = CType(lstgrp3.BoundText, Short)
        opt = (Me.chkDetail.CheckState = System.Windows.Forms.CheckState.Checked)

        rres = rjr.Make(companys, Users, PVs, CDs, Tickets, Units, ProductTypes, CustomerTypes, Validities, Types, Accs, PGs, CCS, CardCompanys, CardNumbers, DateDeb, DateEnd, CardType, grp, grp3, grp2, opt, mdiMainForm.MyStatusBar)
        If rres Then
            ' Once Make succeeds, the end is set back to the typed date without a time, both for
            ' the header and for the period kept in UI.
            DateEnd.Value = CDate(Me.mskDateEnd.Text)
            rjr.Header(opt, UI.company, SCompanys, Users, PVs, CDs, Tickets, Units, ProductTypes, CustomerTypes, Validities, Types, Accs, PGs, CCS, CardCompanys, CardNumbers, DateDeb, DateEnd)

            ' The model's label and code become the title only when the label is not empty and
            ' UI.ReportNameFromModel is set. Otherwise TitleDate stays as created.
            If Report.Label.Value <> String.Empty And UI.ReportNameFromModel Then
                TitleDate.Value = Report.Label.Value & " (" & Report.Code.Value & ")"
            End If

            rjr.Edit(GUI.GReportViewer.DestinationEnum.EWindow, grp, grp3, grp2, CardType, opt, TitleDate)
            UI.StartDate.Value = DateDeb.Value
            UI.EndDate.Value = DateEnd.Value
        End If
        ' The status bar and cursor are reset whether or not Make succeeded, and a failure then
        ' shows the accounting error.
        mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
        mdiMainForm.Cursor = Cursors.Default

        If Not rres Then
            GUI.GErrorMessage.Display(GAccountGAGlobal_definst.GA.Error, True)
        End If
    End Sub

    ''' <summary>
    ''' Clears every collection and text, then rebuilds them from the grid rows. The company comes
    ''' from lstExp, not from the grid.
    ''' </summary>
    Private Sub InitCollections()
        companys.Value = String.Empty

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
        CardCompanys = New GReport.GCollectionGCriteria
        CardNumbers = New GReport.GCollectionGCriteria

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
        SCardCompanys = String.Empty
        SCardNumbers = String.Empty

        List.UpdateData()
        ' Rows whose value is empty or "*" are skipped, so they add no filter. Every other row is
        ' offered to all fourteen FillColCrit calls, one per criterion kind, each with its
        ' collection and text.
        For i As Short = 0 To nbList - 1
            If Trim(CStr(X.Value(i, CVALUE))) = String.Empty Or Trim(CStr(X.Value(i, CVALUE))) = "*" Then GoTo NextCrit
            FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), CType(X.Value(i, CEGAL), EEgalCriteria), CType(X.Value(i, CVALUE), String), CType(X.Value(i, CNAME), String), EReportCriteria.ERCUser, Users, SUsers)
            FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), CType(X.Value(i, CEGAL), EEgalCriteria), CType(X.Value(i, CVALUE), String), CType(X.Value(i, CNAME), String), EReportCriteria.ERCCashDeskModel, PVs, SPVs)
            FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), CType(X.Value(i, CEGAL), EEgalCriteria), CType(X.Value(i, CVALUE), String), CType(X.Value(i, CNAME), String), EReportCriteria.ERCCashDesk, CDs, SCDs)
            FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), CType(X.Value(i, CEGAL), EEgalCriteria), CType(X.Value(i, CVALUE), String), CType(X.Value(i, CNAME), String), EReportCriteria.ERCTicket, Tickets, STickets)
            FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), CType(X.Value(i, CEGAL), EEgalCriteria), CType(X.Value(i, CVALUE), String), CType(X.Value(i, CNAME), String), EReportCriteria.ERCProductType, ProductTypes, SProductTypes)
            FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), CType(X.Value(i, CEGAL), EEgalCriteria), CType(X.Value(i, CVALUE), String), CType(X.Value(i, CNAME), String), EReportCriteria.ERCCustomerType, CustomerTypes, SCustomerTypes)
            FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), CType(X.Value(i, CEGAL), EEgalCriteria), CType(X.Value(i, CVALUE), String), CType(X.Value(i, CNAME), String), EReportCriteria.ERCUnit, Units, SUnits)
            FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), CType(X.Value(i, CEGAL), EEgalCriteria), CType(X.Value(i, CVALUE), String), CType(X.Value(i, CNAME), String), EReportCriteria.ERCValidity, Validities, SValidities)
            FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), CType(X.Value(i, CEGAL), EEgalCriteria), CType(X.Value(i, CVALUE), String), CType(X.Value(i, CNAME), String), EReportCriteria.ERCGRPTicketAcc, Accs, SAccs)
            FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), CType(X.Value(i, CEGAL), EEgalCriteria), CType(X.Value(i, CVALUE), String), CType(X.Value(i, CNAME), String), EReportCriteria.ERCGRPTicketType, Types, STypes)
            FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), CType(X.Value(i, CEGAL), EEgalCriteria), CType(X.Value(i, CVALUE), String), CType(X.Value(i, CNAME), String), EReportCriteria.ERCPriceGroup, PGs, SPGs)
            FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), CType(X.Value(i, CEGAL), EEgalCriteria), CType(X.Value(i, CVALUE), String), CType(X.Value(i, CNAME), String), EReportCriteria.ERCContractCustomer, CCS, SCCS)
            FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), CType(X.Value(i, CEGAL), EEgalCriteria), CType(X.Value(i, CVALUE), String), CType(X.Value(i, CNAME), String), EReportCriteria.ERCCardCompany, CardCompanys, SCardCompanys)
            FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), CType(X.Value(i, CEGAL), EEgalCriteria), CType(X.Value(i, CVALUE), String), CType(X.Value(i, CNAME), String), EReportCriteria.ERCCardNumber, CardNumbers, SCardNumbers)
NextCrit:
        Next i
        ' The company's display text is appended to SCompanys for the header, and its bound code
        ' becomes the company filter.
        SCompanys = SCompanys & lstExp.defText
        companys.Value = lstExp.BoundText

        ' CheckColCrit runs on each of the fourteen collections, only after all rows have been
        ' processed.
        CheckColCrit(Tickets, STickets)
        CheckColCrit(ProductTypes, SProductTypes)
        CheckColCrit(CustomerTypes, SCustomerTypes)
        CheckColCrit(Units, SUnits)
        CheckColCrit(Validities, SValidities)
        CheckColCrit(Users, SUsers)
        CheckColCrit(PVs, SPVs)
        CheckColCrit(CDs, SCDs)
        CheckColCrit(Accs, SAccs)
        CheckColCrit(Types, STypes)
        CheckColCrit(PGs, SPGs)
        CheckColCrit(CCS, SCCS)
        CheckColCrit(CardCompanys, SCardCompanys)
        CheckColCrit(CardNumbers, SCardNumbers)

    End Sub

    ''' <summary>
    ''' Column 0 value items map each criterion code to its translated name, and column 1 maps the
    ''' two equality codes. Translate makes the grid show the names while X keeps the codes. The
    ''' column 0 items are also handed to frmCriteria as its choices.
    ''' </summary>
    Private Sub InitList()
        ' Critères
        With Me.List.Columns(0).ValueItems
            Dim V As ValueItem
            V = New ValueItem
            V.Value = CType(EReportCriteria.ERCUser, String)
            V.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCUser)
            .Values.Add(V)

            V = New ValueItem
            V.Value = CType(EReportCriteria.ERCCashDeskModel, String)
            V.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCCashDeskModel)
            .Values.Add(V)

            V = New ValueItem
            V.Value = CType(EReportCriteria.ERCCashDesk, String)
            V.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCCashDesk)
            .Values.Add(V)

            V = New ValueItem
            V.Value = CType(EReportCriteria.ERCTicket, String)
            V.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCTicket)
            .Values.Add(V)

            V = New ValueItem
            V.Value = CType(EReportCriteria.ERCUnit, String)
            V.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCUnit)
            .Values.Add(V)

            V = New ValueItem
            V.Value = CType(EReportCriteria.ERCProductType, String)
            V.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCProductType)
            .Values.Add(V)

            V = New ValueItem
            V.Value = CType(EReportCriteria.ERCCustomerType, String)
            V.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCCustomerType)
            .Values.Add(V)

            V = New ValueItem
            V.Value = CType(EReportCriteria.ERCValidity, String)
            V.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCValidity)
            .Values.Add(V)

            V = New ValueItem
            V.Value = CType(EReportCriteria.ERCGRPTicketType, String)
            V.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCGRPTicketType)
            .Values.Add(V)

            V = New ValueItem
            V.Value = CType(EReportCriteria.ERCGRPTicketAcc, String)
            V.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCGRPTicketAcc)
            .Values.Add(V)

            V = New ValueItem
            V.Value = CType(EReportCriteria.ERCPriceGroup, String)
            V.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCPriceGroup)
            .Values.Add(V)

            V = New ValueItem
            V.Value = CType(EReportCriteria.ERCContractCustomer, String)
            V.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCContractCustomer)
            .Values.Add(V)

            V = New ValueItem
            V.Value = CType(EReportCriteria.ERCCardCompany, String)
            V.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCCardCompany)
            .Values.Add(V)

            V = New ValueItem
            V.Value = CType(EReportCriteria.ERCCardNumber, String)
            V.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, EReportCriteria.ERCCardNumber)
            .Values.Add(V)

            .Translate = True
        End With

        ' Egalité
        With Me.List.Columns(1).ValueItems
            Dim V As C1.Win.C1TrueDBGrid.ValueItem
            V = New C1.Win.C1TrueDBGrid.ValueItem
            V.Value = CType(EEgalCriteria.EEgal, String)
            V.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, EEgalCriteria.EEgal)
            .Values.Add(V)
            V = New C1.Win.C1TrueDBGrid.ValueItem
            V.Value = CType(EEgalCriteria.ENoEgal, String)
            V.DisplayValue = MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, EEgalCriteria.ENoEgal)
            .Values.Add(V)
            .Translate = True
        End With
    End Sub

    ''' <summary>
    ''' Equal rows are drawn in blue and not-equal rows in red. When X has no rows, nothing is
    ''' styled.
    ''' </summary>
    Private Sub List_FetchRowStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles List.FetchRowStyle
        '- Style lignes de criteres
        If X.NumberOfRows Then
            If X.Value(e.Row, CEGAL) = EEgalCriteria.EEgal Then
                e.CellStyle.ForeColor = Color.Blue
            Else
                e.CellStyle.ForeColor = Color.Red
            End If
        End If
    End Sub

    Private Sub List_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles List.DoubleClick
        ' The guard matters because cmdEdit_Click reads the row at the bookmark.
        If nbList > 0 Then cmdEdit_Click(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Fills both date fields from the period dialog. When the dialog is cancelled, the fields keep
    ''' their text.
    ''' </summary>
    Private Sub cmdPeriod_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPeriod.Click
        Dim DateDeb As New GBasic.GBDate
        Dim DateEnd As New GBasic.GBDate
        Dim Cancel As New GBasic.GBBoolean

        GUIGeskiGUIGlobal_definst.GUG.ShowPeriod(DateDeb, DateEnd, Cancel)
        If Not Cancel.Value Then
            mskDateDeb.Text = DateDeb.DateFormatString
            mskDateEnd.Text = DateEnd.DateFormatString
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the collections from the grid, then writes the header fields and every criterion
    ''' into Report inside one transaction. On success it updates the UI period, clears Create and
    ''' retitles the window with the model code.
    ''' </summary>
    Private Sub SaveData()
        Dim I As Short
        Dim Res As Boolean
        Dim cri As GReport.GCriteria

        Res = True

        mdiMainForm.Cursor = Cursors.WaitCursor
        ' The collections are rebuilt from the grid first, so what is saved is what the grid
        ' shows.
        InitCollections()
        MDB.BeginTransaction()
        ' An existing model has all its criteria deleted before they are written again. A new
        ' model has none yet.
        If Not Create Then
            Res = Report.DeleteAllCriteria(False)
        End If
        If Res Then
            ' The three grouping choices and the detail flag are stored in the model before AddNew
            ' or Update writes it.
            Report.CumulType = CShort(lstgrp.BoundText)
            Report.CumulType2 = CShort(lstgrp2.BoundText)
            Report.CumulType3 = CShort(lstgrp3.BoundText)

            If Me.chkDetail.CheckState = System.Windows.Forms.CheckState.Checked Then
                Report.detail.Value = True
            Else
                Report.detail.Value = False
            End If
            If Create Then
                Res = Report.AddNew(False)
            Else
                Res = Report.Update(False)
            End If

            ' A company criterion is written only when a company is selected, and it is always an
            ' equality.
            If Res AndAlso companys.Value <> String.Empty Then
                cri = New GReport.GCriteria
                cri.Egality.Value = True
                cri.Value.Value = companys.Value
                Res = Report.AddLinkCriteria(EReportCriteria.ERCCompany, cri, ECriteriaType.ECTGeneral)
            End If

            ' Each kind is written in turn. The first failure ends its loop and, through Res,
            ' skips every later step.
            If Res AndAlso Not PVs Is Nothing Then
                With PVs
                    For I = 1 To .Count
                        Res = Report.AddLinkCriteria(EReportCriteria.ERCCashDeskModel, PVs.Item(I), ECriteriaType.ECTGeneral)
                        If Not Res Then Exit For
                    Next I
                End With
            End If

            If Res AndAlso Not Users Is Nothing Then
                With Users
                    For I = 1 To .Count
                        Res = Report.AddLinkCriteria(EReportCriteria.ERCUser, Users.Item(I), ECriteriaType.ECTGeneral)
                        If Not Res Then Exit For
                    Next I
                End With
            End If

            If Res AndAlso Not CDs Is Nothing Then
                With CDs
                    For I = 1 To .Count
                        Res = Report.AddLinkCriteria(EReportCriteria.ERCCashDesk, CDs.Item(I), ECriteriaType.ECTGeneral)
                        If Not Res Then Exit For
                    Next I
                End With
            End If

            If Res AndAlso Not Tickets Is Nothing Then
                With Tickets
                    For I = 1 To .Count
                        Res = Report.AddLinkCriteria(EReportCriteria.ERCTicket, Tickets.Item(I), ECriteriaType.ECTGeneral)
                        If Not Res Then Exit For
                    Next I
                End With
            End If

            If Res AndAlso Not ProductTypes Is Nothing Then
                With ProductTypes
                    For I = 1 To .Count
                        Res = Report.AddLinkCriteria(EReportCriteria.ERCProductType, ProductTypes.Item(I), ECriteriaType.ECTGeneral)
                        If Not Res Then Exit For
                    Next I
                End With
            End If


            If Res AndAlso Not CustomerTypes Is Nothing Then
                With CustomerTypes
                    For I = 1 To .Count
                        Res = Report.AddLinkCriteria(EReportCriteria.ERCCustomerType, CustomerTypes.Item(I), ECriteriaType.ECTGeneral)
                        If Not Res Then Exit For
                    Next I
                End With
            End If

            If Res AndAlso Not Units Is Nothing Then
                With Units
                    For I = 1 To .Count
                        Res = Report.AddLinkCriteria(EReportCriteria.ERCUnit, Units.Item(I), ECriteriaType.ECTGeneral)
                        If Not Res Then Exit For
                    Next I
                End With
            End If

            If Res AndAlso Not Validities Is Nothing Then
                With Validities
                    For I = 1 To .Count
                        Res = Report.AddLinkCriteria(EReportCriteria.ERCValidity, Validities.Item(I), ECriteriaType.ECTGeneral)
                        If Not Res Then Exit For
                    Next I
                End With
            End If

            If Res AndAlso Not Accs Is Nothing Then
                With Accs
                    For I = 1 To .Count
                        Res = Report.AddLinkCriteria(EReportCriteria.ERCGRPTicketAcc, Accs.Item(I), ECriteriaType.ECTGeneral)
                        If Not Res Then Exit For
                    Next I
                End With
            End If

            If Res AndAlso Not Types Is Nothing Then
                With Types
                    For I = 1 To .Count
                        Res = Report.AddLinkCriteria(EReportCriteria.ERCGRPTicketType, Types.Item(I), ECriteriaType.ECTGeneral)
                        If Not Res Then Exit For
                    Next I
                End With
            End If

            If Res AndAlso Not PGs Is Nothing Then
                With PGs
                    For I = 1 To .Count
                        Res = Report.AddLinkCriteria(EReportCriteria.ERCPriceGroup, PGs.Item(I), ECriteriaType.ECTGeneral)
                        If Not Res Then Exit For
                    Next I
                End With
            End If

            If Res AndAlso Not CCS Is Nothing Then
                With CCS
                    For I = 1 To .Count
                        Res = Report.AddLinkCriteria(EReportCriteria.ERCContractCustomer, CCS.Item(I), ECriteriaType.ECTGeneral)
                        If Not Res Then Exit For
                    Next I
                End With
            End If

            If Res AndAlso Not CardCompanys Is Nothing Then
                With CardCompanys
                    For I = 1 To .Count
                        Res = Report.AddLinkCriteria(EReportCriteria.ERCCardCompany, CardCompanys.Item(I), ECriteriaType.ECTGeneral)
                        If Not Res Then Exit For
                    Next I
                End With
            End If

            If Res AndAlso Not CardNumbers Is Nothing Then
                With CardNumbers
                    For I = 1 To .Count
                        Res = Report.AddLinkCriteria(EReportCriteria.ERCCardNumber, CardNumbers.Item(I), ECriteriaType.ECTGeneral)
                        If Not Res Then Exit For
                    Next I
                End With
            End If

        End If
        ' EndTransaction receives Res, so the result of every step decides how the transaction
        ' ends. A failure shows the accounting error and leaves Create and the title unchanged.
        MDB.EndTransaction(Res)
        If Not Res Then
            mdiMainForm.Cursor = Cursors.Default
            GUI.GErrorMessage.Display(GAccountGAGlobal_definst.GA.Error, True)
            Exit Sub
        End If

        ' The UI period is stored only when both date texts parse as dates.
        If IsDate(mskDateDeb.Text) And IsDate(mskDateEnd.Text) Then
            UI.StartDate.Value = CDate(mskDateDeb.Text)
            UI.EndDate.Value = CDate(mskDateEnd.Text)
        End If
        ' Create becomes False, so later saves update this model, and the rebuilt title gains the
        ' model code.
        Me.Create = False
        Me.Text = MMessage.FindMessage(EUIAccountDomain.EUIADCardBook, ELabel.ETitle)
        Me.Text = Me.Text & " " & MMessage.FindMessage(EUIAccountDomain.EUIADCardBook, 30 + CardType)
        Me.Text = Me.Text & " " & MMessage.FindMessage(EUIAccountDomain.EUIADCardBook, ELabel.Etitle2)
        Me.Text = Me.Text & " - " & Report.Code.Value
        mdiMainForm.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Copies the selected row into a GCriteria and opens the dialog. The edited values are written
    ''' back to the same row only when the dialog leaves X.Label true.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click
        Dim Bookmark As Short
        Bookmark = List.Bookmark
        Dim X As New GReport.GCriteria

        X.Criteria.Value = CStr(Me.X.Value(Bookmark, CCRIT))
        X.Value.Value = CStr(Me.X.Value(Bookmark, CVALUE))
        X.Egality.Value = (Me.X.Value(Bookmark, CEGAL) = EEgalCriteria.EEgal)
        X.Name.Value = CStr(Me.X.Value(Bookmark, CNAME))

        With New frmCriteria
            .Init(X, List.Columns(0).ValueItems)
            .ShowDialog()
            If X.Label.Value Then
                Me.X.Value(Bookmark, CCRIT) = CLng(X.Criteria.Value)
                Me.X.Value(Bookmark, CEGAL) = CLng(IIf(X.Egality.Value, EEgalCriteria.EEgal, EEgalCriteria.ENoEgal))
                Me.X.Value(Bookmark, CVALUE) = X.Value.Value
                Me.X.Value(Bookmark, CNAME) = X.Name.Value
                List.Refresh()
            End If
        End With
    End Sub

End Class
