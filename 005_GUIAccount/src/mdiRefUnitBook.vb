' Edits and runs a reference-unit book report model, either a new one or a saved one. The user
' builds a grid of filter criteria, picks dates or a calendar, sets grouping levels and detail
' options, and then either prints the report or saves the model. The grid is backed by X, a
' five-column array whose row count must always equal nbList. LoadList fills X from the saved
' model, and cmdNew, cmdEdit and cmdDelete change it one row at a time. Before printing or saving,
' InitCollections turns the grid rows back into one criteria collection per kind plus summary
' strings; cmdReport hands these to GReportRefUnitBook, and SaveData writes them inside a database
' transaction. frmLoaded stays False through Load so that change events fired while controls are
' being filled do not reach UpdateContext.
Partial Class mdiRefUnitBook
    Inherits GGlobal.AbstractMDIForm

    ''' <summary>
    ''' Indexes into the EUIADRefUnitBook message table. Each value must match the message stored at that
    ''' index.
    ''' </summary>
    Private Enum ELabel
        ETitle = 0
        ELClose = 1
        EColCrit = 2
        EColvalue = 3
        EcmdNew = 4
        EcmdSup = 5
        Elblexp = 6
        ETab1 = 7
        ETab2 = 8
        ETab3 = 9
        EFraDates = 10
        EDateDeb = 11
        EDateFin = 12
        ''' <summary>
        ''' E1 and E2 select the two date error texts that LoadMessage stores in se1 and se2 for
        ''' cmdReport to show.
        ''' </summary>
        E1 = 13
        E2 = 14
        EcmdSave = 15
        EcmdReport = 16
        EchkDetail = 17
        ElblCalendar = 18
        EchkDetailGroup = 19
        ELblSaveTo = 20
        EColName = 21
    End Enum

    ''' <summary>
    ''' Model being edited or created. For an existing model FindReport fills it on load, and
    ''' SaveData writes its fields and criteria back. frmNewModel receives this same reference from
    ''' both save buttons.
    ''' </summary>
    Private Report As New GUIReport

    ''' <summary>
    ''' Error texts loaded by LoadMessage. cmdReport shows se1 when the period lies outside the
    ''' configured start and end dates, and se2 when the end comes before the start.
    ''' </summary>
    Private se1 As String, se2 As String

    ''' <summary>
    ''' Key under which this form is registered in the main form's MDIs collection.
    ''' Form_Initialize_Renamed sets it, and the Closed handler uses it to remove the entry.
    ''' </summary>
    Private MDIKey As String

    ''' <summary>
    ''' Grid storage that LoadList binds to List, with one row per criterion and the five columns
    ''' named by the constants below. Its row count must equal nbList, because every add, delete and
    ''' scan uses nbList as the bound.
    ''' </summary>
    Private X As New GUI.GXArray

    ''' <summary>
    ''' Column indexes into X. CVALUE holds the text shown to the user; for contract-type rows that
    ''' is the labels from GetContractTypeLabels, while CCODE keeps the codes that are saved and
    ''' filtered on. CCODE is left empty for every other kind.
    ''' </summary>
    Private Const CCRIT As Short = 0
    Private Const CEGAL As Short = 1
    Private Const CVALUE As Short = 2
    Private Const CNAME As Short = 3
    Private Const CCODE As Short = 4

    ''' <summary>
    ''' Number of rows in X, and so in the grid. cmdNew and cmdDelete change it by one, LoadList
    ''' recomputes it, and UpdateContext uses it to enable Edit and Delete.
    ''' </summary>
    Private nbList As Short

    ''' <summary>
    ''' Company code chosen in lstExp. LoadReport sets it from the saved company criterion;
    ''' InitCollections clears it and copies lstExp.BoundText; SaveData stores it only when it is
    ''' non-empty.
    ''' </summary>
    Private company As GBasic.GBString
    ''' <summary>
    ''' One criteria collection per criteria kind. LoadList creates them empty and LoadReport fills
    ''' them from the saved model to seed the grid. InitCollections then replaces all of them from
    ''' the grid rows before each print or save, so once the form is loaded the grid is what counts.
    ''' </summary>
    Private Vouchs As GReport.GCollectionGCriteria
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
    Private VDs As GReport.GCollectionGCriteria
    Private OperationTypes As GReport.GCollectionGCriteria
    Private Amounts As GReport.GCollectionGCriteria
    Private Deposits As GReport.GCollectionGCriteria

    ''' <summary>
    ''' Summary strings paired with each collection. InitCollections clears them and
    ''' GGlobal.FillColCrit and CheckColCrit build them. cmdReport passes the company and
    ''' reference-unit summaries to the report header, and SRefUnit holds the message text for the
    ''' chosen reference unit.
    ''' </summary>
    Private SStats As String
    Private SCompany As String
    Private SVouchs As String
    Private sShifts As String
    Private SUsers As String
    Private SPVs As String
    Private SCDs As String
    Private STickets As String
    Private SProductTypes As String
    Private SCustomerTypes As String
    Private SUnits As String
    Private SValidities As String
    Private STypes As String
    Private SRefUnit As String
    Private SAccs As String
    Private SPGs As String
    Private SCCS As String
    Private STCCS As String
    Private STCS As String
    Private SCS As String
    Private SOperationTypes As String
    Private SVDs As String
    Private SAmounts As String
    Private SDeposits As String

    ''' <summary>
    ''' False until mdiRefUnitBook_Load finishes. UpdateContext and the check-box handlers do
    ''' nothing while it is False, so events raised while controls are filled during load are
    ''' ignored.
    ''' </summary>
    Private frmLoaded As Boolean

    ''' <summary>
    ''' Only re-evaluates which controls are enabled; the detail flag itself is read from the check
    ''' box when printing or saving.
    ''' </summary>
    Private Sub chkDetail_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkDetail.CheckStateChanged
        If frmLoaded Then
            UpdateContext()
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick a period in a shared dialog. ShowPeriod fills the two date objects and
    ''' the Cancel flag, and the masked fields are overwritten only when the dialog was not
    ''' cancelled. Changing their text raises their Change handlers, which refresh UpdateContext.
    ''' </summary>
    Private Sub cmdPeriod_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPeriod.Click
        Dim dDateDeb As New GBasic.GBDate
        Dim dDateFin As New GBasic.GBDate
        Dim Cancel As New GBasic.GBBoolean

        UpgradeSupport.GUIGeskiGUIGlobal_definst.GUG.ShowPeriod(dDateDeb, dDateFin, Cancel)
        If Not Cancel.Value Then
            Me.mskDateDeb.Text = dDateDeb.DateFormatString
            Me.mskDateEnd.Text = dDateFin.DateFormatString
        End If
    End Sub

    ''' <summary>
    ''' Saves under a new model. frmNewModel is pre-filled with the current code and label as
    ''' defaults and shares Me.Report. If it was not cancelled (cal is False), Create is taken from
    ''' the dialog, so SaveData picks AddNew or Update to match.
    ''' </summary>
    Private Sub CmdSaveTo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSaveTo.Click
        Dim newModel As New frmNewModel

        newModel.Report = Me.Report
        newModel.RType = GDeclaration.EReportType.ERTRefUnitBook
        newModel.RDefaultCode = RCode.Value
        newModel.RDefaultLabel = RLabel.Value
        newModel.ShowDialog()
        If Not newModel.cal Then
            Create = newModel.Create
            SaveData()
        End If
    End Sub

    ''' <summary>
    ''' Order matters here. Message texts and grid value items must exist before LoadList binds X.
    ''' For an existing model, FindReport must fill Me.Report before LoadList, because LoadList
    ''' calls LoadReport against it when Create is False.
    ''' </summary>
    Private Sub mdiRefUnitBook_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.frmLoaded = False
        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor

        GGlobal.mdiMainForm.CenterMDI(Me)

        ' Dates start from the application-wide period, which cmdReport and SaveData update, so a
        ' new form opens on the last period used.
        Me.mskDateDeb.Text = GGlobal.UI.StartDate.DateFormatString
        Me.mskDateEnd.Text = GGlobal.UI.EndDate.DateFormatString

        Me.GEListRefUnit.Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
        Me.GEListRefUnit.DatabaseName = GGlobal.UI.MDataBaseName
        Me.GEListRefUnit.Domain = CStr(EUIAccountDomain.EUIADRefUnit)
        ' Default reference unit. The shown code never overwrites it from the saved report.
        Me.GEListRefUnit.BoundText = CStr(GDeclaration.EDefaultRefUnit.EDRUIndividual)

        LoadGcmbCalendar()
        LoadMessage()
        LoadGRPList()
        InitList()
        If Not Create Then
            ' Loads the saved model identified by RCode for the current company into Me.Report;
            ' everything restored below reads from it.
            GGlobal.MGUIAccount.FindReport(GGlobal.UI.company.Code, GDeclaration.EReportType.ERTRefUnitBook, RCode, Me.Report)
            ' The saved calendar, grouping levels and detail flags are restored into the controls.
            ' frmLoaded is still False, so the change events these assignments raise neither run
            ' UpdateContext nor toggle the group lists.
            Me.GcmbCalendar.BoundText = Me.Report.CalendarCode.Value
            Me.lstGrp1.BoundText = Me.Report.CumulType
            Me.lstGrp2.BoundText = Me.Report.CumulType2
            Me.lstGrp3.BoundText = Me.Report.CumulType3
            ' The Boolean flags are mapped onto CheckState values: detail goes to chkDetail and
            ' Check to chkDetailGroup, the same pairing SaveData writes back.
            Me.chkDetail.CheckState = CInt(IIf(Me.Report.detail.Value, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked))
            Me.chkDetailGroup.CheckState = CInt(IIf(Me.Report.Check.Value, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked))
            Me.Text = Me.Text & " - " & Me.Report.Code.Value
        End If
        ' Loads the saved criteria, fills X and binds it to the grid; it needs FindReport and
        ' InitList to have run first.
        LoadList()
        ' frmLoaded must be True before UpdateContext, which otherwise returns at once.
        Me.frmLoaded = True

        ' First real pass of UpdateContext. With no calendar chosen it forces chkDetailGroup to
        ' Checked. Now that frmLoaded is True, that raises chkDetailGroup_CheckStateChanged, which
        ' enables the group lists and chkDetail.
        UpdateContext()
        Me.frmLoaded = True

        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Sets up the three grouping-level lists against the same domain and defaults each one to the
    ''' customer grouping. Load applies an existing model's saved levels afterwards.
    ''' </summary>
    Private Sub LoadGRPList()
        Me.lstGrp1.Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
        Me.lstGrp1.DatabaseName = GGlobal.UI.MDataBaseName
        Me.lstGrp1.Domain = CStr(EUIAccountDomain.EUIADRefUnitBookGrpCriteria)
        Me.lstGrp1.BoundText = CStr(GDeclaration.EDefaultRefBookGRP.EDBGCustomer)

        Me.lstGrp2.Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
        Me.lstGrp2.DatabaseName = GGlobal.UI.MDataBaseName
        Me.lstGrp2.Domain = CStr(EUIAccountDomain.EUIADRefUnitBookGrpCriteria)
        Me.lstGrp2.BoundText = CStr(GDeclaration.EDefaultRefBookGRP.EDBGCustomer)

        Me.lstGrp3.Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
        Me.lstGrp3.DatabaseName = GGlobal.UI.MDataBaseName
        Me.lstGrp3.Domain = CStr(EUIAccountDomain.EUIADRefUnitBookGrpCriteria)
        Me.lstGrp3.BoundText = CStr(GDeclaration.EDefaultRefBookGRP.EDBGCustomer)
    End Sub

    ''' <summary>
    ''' Fills every caption from the EUIADRefUnitBook message table by ELabel index, so each index
    ''' must match the message stored for that control. Grid columns 0, 2 and 3 get captions here;
    ''' columns 1 and 4 get none from this method.
    ''' </summary>
    Private Sub LoadMessage()
        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBook, CShort(ELabel.ETitle))
        Me.lblExp.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBook, CShort(ELabel.Elblexp))
        Me.SSTab1.TabPages(0).Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBook, CShort(ELabel.ETab1))
        Me.SSTab1.TabPages(1).Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBook, CShort(ELabel.ETab2))
        Me.SSTab1.TabPages(2).Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBook, CShort(ELabel.ETab3))
        Me.cmdReport.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBook, CShort(ELabel.EcmdReport))
        Me.cmdSave.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBook, CShort(ELabel.EcmdSave))
        Me.fraDate.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBook, CShort(ELabel.EFraDates))
        Me.lblDeb.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBook, CShort(ELabel.EDateDeb))
        Me.lblEnd.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBook, CShort(ELabel.EDateFin))
        Me.lblCalendar.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBook, CShort(ELabel.ElblCalendar))
        se1 = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBook, CShort(ELabel.E1))
        se2 = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBook, CShort(ELabel.E2))
        Me.List.Columns(0).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBook, CShort(ELabel.EColCrit))
        Me.List.Columns(2).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBook, CShort(ELabel.EColvalue))
        Me.List.Columns(3).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBook, CShort(ELabel.EColName))
        Me.cmdNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBook, CShort(ELabel.EcmdNew))
        Me.cmdDelete.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBook, CShort(ELabel.EcmdSup))
        Me.cmdClose.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBook, CShort(ELabel.ELClose))
        Me.chkDetail.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBook, CShort(ELabel.EchkDetail))
        Me.chkDetailGroup.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBook, CShort(ELabel.EchkDetailGroup))
        Me.CmdSaveTo.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBook, CShort(ELabel.ELblSaveTo))
        ' The edit button uses a global message rather than the EUIADRefUnitBook table, so ELabel
        ' has no entry for it.
        Me.cmdEdit.Text = UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EEdit)
    End Sub

    ''' <summary>
    ''' Adds one criterion row. The dialog starts on a ticket criterion with equality on and an
    ''' empty value and name, and writes the user's choice back into Criteria. Nothing changes
    ''' unless it returns OK.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
        Dim Criteria As New GReport.GCriteria

        ' The criterion kind is stored as the text of its code, matching the ValueItem values set
        ' in InitList.
        Criteria.Criteria.Value = CStr(GDeclaration.EReportCriteria.ERCTicket)
        Criteria.Egality.Value = True
        Criteria.Value.Value = String.Empty
        Criteria.Name.Value = String.Empty

        Dim frmCriteria As New frmCriteria

        ' The dialog receives the grid's list of criteria kinds and the current period; see
        ' InitFrmCriteriaForDate.
        Call InitFrmCriteriaForDate(Criteria, frmCriteria)

        If frmCriteria.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ' For the first row, X is dimensioned to one row of five columns (rows 0 to 0, columns
            ' 0 to 4). Otherwise UpdateData first pushes pending grid edits into X, then a row is
            ' inserted at the new last index. Example: with 3 rows, nbList becomes 4 and the new
            ' row is index 3.
            nbList = nbList + 1
            If nbList <> 1 Then
                List.UpdateData()
                X.Insert(1, nbList - 1)
            Else
                X.Redim(0, nbList - 1, 0, 4)
            End If

            ' Egality is stored as the EEgal or ENoEgal code, the same value List_FetchRowStyle
            ' compares to colour the row.
            X.Value(nbList - 1, CCRIT) = CLng(Criteria.Criteria.Value)
            X.Value(nbList - 1, CEGAL) = CLng(IIf(Criteria.Egality.Value, GDeclaration.EEgalCriteria.EEgal, GDeclaration.EEgalCriteria.ENoEgal))
            X.Value(nbList - 1, CNAME) = Criteria.Name.Value
            ' Contract types are the one kind whose display differs from the stored value: the raw
            ' value goes to CCODE and CVALUE shows its labels. Every other kind keeps its value in
            ' CVALUE and clears CCODE.
            If CLng(Criteria.Criteria.Value) <> GDeclaration.EReportCriteria.ERCContractType Then
                X.Value(nbList - 1, CVALUE) = Criteria.Value.Value
                X.Value(nbList - 1, CCODE) = String.Empty
            Else
                X.Value(nbList - 1, CCODE) = Criteria.Value.Value
                X.Value(nbList - 1, CVALUE) = GGlobal.GetContractTypeLabels(Criteria.Value.Value)
            End If
            ' Makes the new entry the grid's current row, so an immediate Edit or Delete acts on
            ' it.
            List.Bookmark = CInt(nbList - 1)
            List.Refresh()
            cmdDelete.Enabled = True

            Call UpdateContext()
        End If
    End Sub

    ''' <summary>
    ''' Removes the current grid row after the user confirms deletion. Any runtime error jumps to L0
    ''' and leaves the method silently, which also skips the final UpdateContext.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        On Error GoTo L0
        Dim vPosition As Integer

        ' The position is read before the confirmation, so the row removed is the one that was
        ' current when the button was pressed.
        vPosition = List.Bookmark
        If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then
            ' nbList is decremented first. UpdateData is skipped when the last remaining row is
            ' being removed, and X.Delete then drops the row at vPosition.
            nbList = nbList - 1

            If nbList <> 0 Then
                List.UpdateData()
            End If

            X.Delete(1, vPosition)
            ' The selection moves to the row above the deleted one, or stays on row 0 when the
            ' first row was deleted. Example: deleting row 2 of 3 leaves 2 rows with row 1
            ' current.
            If nbList > 0 Then
                If vPosition > 0 Then
                    List.Bookmark = vPosition - 1
                Else
                    List.Bookmark = 0
                End If
            End If
            ' Rebind(True) reloads the grid from X's new row count while keeping its column
            ' layout, before repainting.
            List.Rebind(True)
            List.Refresh()
            If nbList = 0 Then
                cmdDelete.Enabled = False
            End If
        End If

        Call UpdateContext()
L0:
    End Sub

    ''' <summary>
    ''' Gives the criterion and equality columns fixed value lists. Each ValueItem maps a stored
    ''' code to its text from the report-criteria or equality message domains. The criterion list is
    ''' also passed to the criteria dialog by InitFrmCriteriaForDate.
    ''' </summary>
    Private Sub InitList()
        Dim vVi As C1.Win.C1TrueDBGrid.ValueItem
        With List.Columns.Item(CCRIT).ValueItems
            vVi = New C1.Win.C1TrueDBGrid.ValueItem
            vVi.Value = CStr(GDeclaration.EReportCriteria.ERCShift)
            vVi.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, CShort(GDeclaration.EReportCriteria.ERCShift))
            .Values.Add(vVi)

            vVi = New C1.Win.C1TrueDBGrid.ValueItem
            vVi.Value = CStr(GDeclaration.EReportCriteria.ERCUser)
            vVi.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, CShort(GDeclaration.EReportCriteria.ERCUser))
            .Values.Add(vVi)

            vVi = New C1.Win.C1TrueDBGrid.ValueItem
            vVi.Value = CStr(GDeclaration.EReportCriteria.ERCCashDeskModel)
            vVi.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, CShort(GDeclaration.EReportCriteria.ERCCashDeskModel))
            .Values.Add(vVi)

            vVi = New C1.Win.C1TrueDBGrid.ValueItem
            vVi.Value = CStr(GDeclaration.EReportCriteria.ERCCashDesk)
            vVi.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, CShort(GDeclaration.EReportCriteria.ERCCashDesk))
            .Values.Add(vVi)

            vVi = New C1.Win.C1TrueDBGrid.ValueItem
            vVi.Value = CStr(GDeclaration.EReportCriteria.ERCTicket)
            vVi.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, CShort(GDeclaration.EReportCriteria.ERCTicket))
            .Values.Add(vVi)

            vVi = New C1.Win.C1TrueDBGrid.ValueItem
            vVi.Value = CStr(GDeclaration.EReportCriteria.ERCUnit)
            vVi.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, CShort(GDeclaration.EReportCriteria.ERCUnit))
            .Values.Add(vVi)

            vVi = New C1.Win.C1TrueDBGrid.ValueItem
            vVi.Value = CStr(GDeclaration.EReportCriteria.ERCProductType)
            vVi.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, CShort(GDeclaration.EReportCriteria.ERCProductType))
            .Values.Add(vVi)

            vVi = New C1.Win.C1TrueDBGrid.ValueItem
            vVi.Value = CStr(GDeclaration.EReportCriteria.ERCCustomerType)
            vVi.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, CShort(GDeclaration.EReportCriteria.ERCCustomerType))
            .Values.Add(vVi)

            vVi = New C1.Win.C1TrueDBGrid.ValueItem
            vVi.Value = CStr(GDeclaration.EReportCriteria.ERCValidity)
            vVi.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, CShort(GDeclaration.EReportCriteria.ERCValidity))
            .Values.Add(vVi)

            vVi = New C1.Win.C1TrueDBGrid.ValueItem
            vVi.Value = CStr(GDeclaration.EReportCriteria.ERCGRPTicketType)
            vVi.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, CShort(GDeclaration.EReportCriteria.ERCGRPTicketType))
            .Values.Add(vVi)

            vVi = New C1.Win.C1TrueDBGrid.ValueItem
            vVi.Value = CStr(GDeclaration.EReportCriteria.ERCGRPTicketAcc)
            vVi.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, CShort(GDeclaration.EReportCriteria.ERCGRPTicketAcc))
            .Values.Add(vVi)

            vVi = New C1.Win.C1TrueDBGrid.ValueItem
            vVi.Value = CStr(GDeclaration.EReportCriteria.ERCPriceGroup)
            vVi.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, CShort(GDeclaration.EReportCriteria.ERCPriceGroup))
            .Values.Add(vVi)

            vVi = New C1.Win.C1TrueDBGrid.ValueItem
            vVi.Value = CStr(GDeclaration.EReportCriteria.ERCContractCustomer)
            vVi.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, CShort(GDeclaration.EReportCriteria.ERCContractCustomer))
            .Values.Add(vVi)

            vVi = New C1.Win.C1TrueDBGrid.ValueItem
            vVi.Value = CStr(GDeclaration.EReportCriteria.ERCContractCustomerType)
            vVi.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, CShort(GDeclaration.EReportCriteria.ERCContractCustomerType))
            .Values.Add(vVi)

            vVi = New C1.Win.C1TrueDBGrid.ValueItem
            vVi.Value = CStr(GDeclaration.EReportCriteria.ERCContractType)
            vVi.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, CShort(GDeclaration.EReportCriteria.ERCContractType))
            .Values.Add(vVi)

            vVi = New C1.Win.C1TrueDBGrid.ValueItem
            vVi.Value = CStr(GDeclaration.EReportCriteria.ERCContract)
            vVi.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, CShort(GDeclaration.EReportCriteria.ERCContract))
            .Values.Add(vVi)

            vVi = New C1.Win.C1TrueDBGrid.ValueItem
            vVi.Value = CStr(GDeclaration.EReportCriteria.ERCOperationType)
            vVi.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, CShort(GDeclaration.EReportCriteria.ERCOperationType))
            .Values.Add(vVi)

            vVi = New C1.Win.C1TrueDBGrid.ValueItem
            vVi.Value = CStr(GDeclaration.EReportCriteria.ERCValidityDate)
            vVi.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, CShort(GDeclaration.EReportCriteria.ERCValidityDate))
            .Values.Add(vVi)

            vVi = New C1.Win.C1TrueDBGrid.ValueItem
            vVi.Value = CStr(GDeclaration.EReportCriteria.ERCAmount)
            vVi.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, CShort(GDeclaration.EReportCriteria.ERCAmount))
            .Values.Add(vVi)

            vVi = New C1.Win.C1TrueDBGrid.ValueItem
            vVi.Value = CStr(GDeclaration.EReportCriteria.ERCStatGroup)
            vVi.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, CShort(GDeclaration.EReportCriteria.ERCStatGroup))
            .Values.Add(vVi)

            vVi = New C1.Win.C1TrueDBGrid.ValueItem
            vVi.Value = CStr(GDeclaration.EReportCriteria.ERCVoucher)
            vVi.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, CShort(GDeclaration.EReportCriteria.ERCVoucher))
            .Values.Add(vVi)

            vVi = New C1.Win.C1TrueDBGrid.ValueItem
            vVi.Value = CStr(GDeclaration.EReportCriteria.ERCSaleDeposit)
            vVi.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, CShort(GDeclaration.EReportCriteria.ERCSaleDeposit))
            .Values.Add(vVi)

            ' With Translate on, the column shows DisplayValue for each stored Value while X keeps
            ' the numeric code.
            .Translate = True
        End With

        ' Only the EEgal and ENoEgal codes are mapped; List_FetchRowStyle colours rows by the same
        ' two codes.
        With List.Columns.Item(CEGAL).ValueItems
            vVi = New C1.Win.C1TrueDBGrid.ValueItem
            vVi.Value = CStr(GDeclaration.EEgalCriteria.EEgal)
            vVi.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, CShort(GDeclaration.EEgalCriteria.EEgal))
            .Values.Add(vVi)

            vVi = New C1.Win.C1TrueDBGrid.ValueItem
            vVi.Value = CStr(GDeclaration.EEgalCriteria.ENoEgal)
            vVi.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, CShort(GDeclaration.EEgalCriteria.ENoEgal))
            .Values.Add(vVi)

            .Translate = True
        End With
    End Sub

    ''' <summary>
    ''' Builds the grid from the model. It starts with fresh empty collections, and for an existing
    ''' model LoadReport fills them. X is then sized to the total criteria count and filled kind by
    ''' kind, contract types last. The method also points lstExp at the company list and selects the
    ''' right company.
    ''' </summary>
    Private Sub LoadList()
        Dim req As String
        Dim Result As GBasic.GMDBResultSet = Nothing
        Dim retval As Integer
        Dim Name As New GBasic.GBString
        Me.company = New GBasic.GBString
        Me.Stats = New GReport.GCollectionGCriteria
        Me.Vouchs = New GReport.GCollectionGCriteria
        Me.shifts = New GReport.GCollectionGCriteria
        Me.Users = New GReport.GCollectionGCriteria
        Me.CDs = New GReport.GCollectionGCriteria
        Me.PVs = New GReport.GCollectionGCriteria
        Me.Tickets = New GReport.GCollectionGCriteria
        Me.ProductTypes = New GReport.GCollectionGCriteria
        Me.CustomerTypes = New GReport.GCollectionGCriteria
        Me.Units = New GReport.GCollectionGCriteria
        Me.Validities = New GReport.GCollectionGCriteria
        Me.Accs = New GReport.GCollectionGCriteria
        Me.Types = New GReport.GCollectionGCriteria
        Me.PGs = New GReport.GCollectionGCriteria
        Me.CCS = New GReport.GCollectionGCriteria
        Me.TCCS = New GReport.GCollectionGCriteria
        Me.TCS = New GReport.GCollectionGCriteria
        Me.CS = New GReport.GCollectionGCriteria
        Me.VDs = New GReport.GCollectionGCriteria
        Me.Amounts = New GReport.GCollectionGCriteria
        Me.OperationTypes = New GReport.GCollectionGCriteria
        Me.Deposits = New GReport.GCollectionGCriteria

        If Not Me.Create Then
            Call LoadReport()
        End If

        ' Company codes are trimmed so that BoundText compares equal to the company codes assigned
        ' below.
        req = "SELECT ltrim(rtrim(Code)) as CCode,Name"
        req = req & " FROM Company "
        req = req & " ORDER BY Code,Name"
        Me.lstExp.DSN = UpgradeSupport.GDataGDGlobal_definst.GD.DSN
        Me.lstExp.SQL = req
        Me.lstExp.BoundColumn = "CCode"
        Me.lstExp.ListField = "Name"

        ' The same query is also run directly just to read retval; when it comes back as 1, the
        ' company list is disabled.
        UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResult(req, Result, retval)
        If CShort(retval) = 1 Then Me.lstExp.GEnabled = False

        ' A new model defaults to the user's current company. An existing one shows the company
        ' read by LoadReport, which stays empty when the model has no company criterion.
        If Me.Create Then
            Me.lstExp.BoundText = GGlobal.UI.company.Code.Value
        Else
            Me.lstExp.BoundText = Me.company.Value
        End If

        ' The sum of all collection counts is the number of rows X needs. Example: 2 shift and 3
        ' contract-type criteria give nbList 5 and X rows 0 to 4.
        nbList = 0
        nbList = CShort(Me.shifts.Count + _
                 Me.Users.Count + _
                 Me.PVs.Count + _
                 Me.CDs.Count + _
                 Me.Tickets.Count + _
                 Me.ProductTypes.Count + _
                 Me.CustomerTypes.Count + _
                 Me.Units.Count + _
                 Me.Validities.Count + _
                 Me.Accs.Count + _
                 Me.Types.Count + _
                 Me.PGs.Count + _
                 Me.CCS.Count + _
                 Me.TCCS.Count + _
                 Me.TCS.Count + _
                 Me.CS.Count + _
                 Me.VDs.Count + _
                 Me.Stats.Count + _
                 Me.Vouchs.Count + _
                 Me.OperationTypes.Count + _
                 Me.Amounts.Count + _
                 Me.Deposits.Count)

        ' X is sized once here. nbList is then reset to 0 and used as the next free row for the
        ' LoadCriteria calls that follow.
        X.Redim(0, nbList - 1, 0, 4)

        nbList = 0
        ' Each call writes the rows for one criteria kind from its collection into X starting at
        ' nbList. The contract-type loop below continues from the nbList these calls leave.
        Call GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCShift, Me.shifts)
        Call GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCUser, Me.Users)
        Call GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCCashDeskModel, Me.PVs)
        Call GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCCashDesk, Me.CDs)
        Call GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCTicket, Me.Tickets)
        Call GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCProductType, Me.ProductTypes)
        Call GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCCustomerType, Me.CustomerTypes)
        Call GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCUnit, Me.Units)
        Call GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCValidity, Me.Validities)
        Call GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCGRPTicketAcc, Me.Accs)
        Call GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCGRPTicketType, Me.Types)
        Call GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCPriceGroup, Me.PGs)
        Call GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCContractCustomer, Me.CCS)
        Call GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCContractCustomerType, Me.TCCS)
        Call GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCContract, Me.CS)
        Call GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCValidityDate, Me.VDs)
        Call GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCStatGroup, Me.Stats)
        Call GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCVoucher, Me.Vouchs)
        Call GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCOperationType, Me.OperationTypes)
        Call GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCAmount, Me.Amounts)
        Call GGlobal.LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCSaleDeposit, Me.Deposits)

        ' Contract-type rows are filled here rather than by LoadCriteria because they need two
        ' values: the code in column 4 (CCODE) and the labels from GetContractTypeLabels in column
        ' 2 (CVALUE). Collection items are 1-based, so row K reads item K - nbList + 1; with
        ' nbList 3 and two items, rows 3 and 4 read items 1 and 2.
        Dim K As Short
        For K = nbList To nbList + Me.TCS.Count - 1
            Me.X.Value(K, 0) = CLng(GDeclaration.EReportCriteria.ERCContractType)

            If Me.TCS.Item(K - nbList + 1).Egality.Value Then
                Me.X.Value(K, 1) = CLng(GDeclaration.EEgalCriteria.EEgal)
            Else
                Me.X.Value(K, 1) = CLng(GDeclaration.EEgalCriteria.ENoEgal)
            End If

            Me.X.Value(K, 3) = Me.TCS.Item(K - nbList + 1).Name.Value
            Me.X.Value(K, 4) = Me.TCS.Item(K - nbList + 1).Value.Value
            Me.X.Value(K, 2) = GGlobal.GetContractTypeLabels(Me.TCS.Item(K - nbList + 1).Value.Value)
        Next K

        ' After a For loop runs to completion, K is one past the last row, so it equals the row
        ' total; with no contract types the body never runs and K stays at nbList. Example: start
        ' 3 with two items ends with K at 5.
        nbList = K
        cmdDelete.Enabled = nbList > 0
        ' Binding happens last so the grid sees X fully sized and filled.
        X.BindToGrid(List)
    End Sub

    ''' <summary>
    ''' Colours each row by its equality column: blue for EEgal, red for any other code. The
    ''' row-count check avoids reading X when it holds no rows.
    ''' </summary>
    Private Sub List_FetchRowStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles List.FetchRowStyle
        If X.NumberOfRows <> 0 Then
            If X.Value(e.Row, CEGAL) = CLng(GDeclaration.EEgalCriteria.EEgal) Then
                e.CellStyle.ForeColor = System.Drawing.Color.Blue
            Else
                e.CellStyle.ForeColor = System.Drawing.Color.Red
            End If
        End If
    End Sub

    ''' <summary>
    ''' Edits only when rows exist, because cmdEdit_Click reads X at the current bookmark.
    ''' </summary>
    Private Sub List_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles List.DoubleClick
        If Me.nbList > 0 Then cmdEdit_Click(Me, System.EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Prints the report. It commits grid edits, checks the period against the configured range,
    ''' and rebuilds the criteria collections from the grid. It then passes them, with the dates,
    ''' calendar, grouping levels and detail flags, to GReportRefUnitBook.Make, Header and Edit. Any
    ''' failure ends with the GA error message.
    ''' </summary>
    Private Sub cmdReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReport.Click
        Dim RDc As New GReport.GReportRefUnitBook
        Dim SupCum As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim InfCum As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim InfInfCum As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim Detail As Boolean, GrpDetail As Boolean, isDisconnectedStat As Boolean
        Dim DateDeb As New GBasic.GBDate
        Dim DateEnd As New GBasic.GBDate
        Dim Reportname As New GBasic.GBString
        Dim calendarCode As GBasic.GBString = Nothing

        ' UpdateData pushes any cell still being edited into X before InitCollections reads it.
        Me.Refresh()
        List.UpdateData()

        ' CDate needs date text. cmdReport is enabled only while IsPeriodFieldValid accepts both
        ' fields (see UpdateContext).
        DateDeb.Value = CDate(Me.mskDateDeb.Text)
        DateEnd.Value = CDate(Me.mskDateEnd.Text)

        ' The first test catches a start before the configured start date or an end after the
        ' configured end date, and shows se1. The second catches an end before the start, and
        ' shows se2. DateDiff(Second, a, b) is b minus a, so a positive first term means the
        ' configured start is later than the typed start.
        If (DateDiff(Microsoft.VisualBasic.DateInterval.Second, DateDeb.Value, UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.StartDate.Value) > 0 Or DateDiff(Microsoft.VisualBasic.DateInterval.Second, DateEnd.Value, UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.EndDate.Value) < 0) Then
            GUI.GErrorMessage.DisplaySingleMessage(se1)
            Exit Sub
        ElseIf DateDiff(Microsoft.VisualBasic.DateInterval.Second, DateEnd.Value, DateDeb.Value) > 0 Then
            GUI.GErrorMessage.DisplaySingleMessage(se2)
            Exit Sub
        End If

        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor

        ' The end date is widened to the last second of its day so that day's data is included.
        ' Example: 31 January 00:00 plus one day is 1 February 00:00, and minus one second gives
        ' 31 January 23:59:59.
        DateEnd.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Day, 1, DateEnd.Value)
        DateEnd.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Second, -1, DateEnd.Value)

        ' Collections and summary strings are rebuilt from the grid here, replacing the ones
        ' LoadList loaded.
        Call InitCollections()
        Detail = (chkDetail.CheckState = System.Windows.Forms.CheckState.Checked)
        GrpDetail = (chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked)

        ' The three grouping levels are read as codes from the lists and passed to
        ' IsStatGroupDisconnected, Make and Edit alike.
        SupCum = CShort(lstGrp1.BoundText)
        InfCum = CShort(lstGrp2.BoundText)
        InfInfCum = CShort(lstGrp3.BoundText)

        ' This check gates the whole report. When it returns False, neither Make, Header nor Edit
        ' runs, and the GA error is shown at the end.
        isDisconnectedStat = UpgradeSupport.GReportGRGlobal_definst.GR.IsStatGroupDisconnected(GGlobal.UI.company.Code, SupCum, InfCum, InfInfCum, Stats)

        If isDisconnectedStat Then
            ' calendarCode stays Nothing when no calendar is chosen, and that Nothing is what
            ' Make, Header and Edit receive.
            If Me.GcmbCalendar.BoundText <> String.Empty Then
                calendarCode = New GBasic.GBString
                calendarCode.Value = Me.GcmbCalendar.BoundText
            End If
            ' isDisconnectedStat is reused to hold Make's result, so a failed Make also skips the
            ' header and display steps.
            isDisconnectedStat = RDc.Make(Me.company, _
                                          CShort(Me.GEListRefUnit.BoundText), _
                                          Me.Stats, _
                                          Me.Vouchs, _
                                          Me.shifts, _
                                          Me.Users, _
                                          Me.PVs, _
                                          Me.CDs, _
                                          Me.Tickets, _
                                          Me.Units, _
                                          Me.ProductTypes, _
                                          Me.CustomerTypes, _
                                          Me.Validities, _
                                          Me.Types, _
                                          Me.Accs, _
                                          Me.PGs, _
                                          Me.CCS, _
                                          Me.TCCS, _
                                          Me.TCS, _
                                          Me.CS, _
                                          Me.VDs, _
                                          Me.Amounts, _
                                          Me.OperationTypes, _
                                          Me.Deposits, _
                                          DateDeb, _
                                          DateEnd, _
                                          calendarCode, _
                                          SupCum, _
                                          InfCum, _
                                          InfInfCum, _
                                          Detail, _
                                          GrpDetail, _
                                          GGlobal.mdiMainForm.MyStatusBar)
        End If

        If isDisconnectedStat Then
            ' The header shows the end date as typed, without the 23:59:59 widening used for data
            ' selection.
            DateEnd.Value = CDate(mskDateEnd.Text)
            RDc.Header(GGlobal.UI.company, Me.SCompany, Me.SRefUnit, Me.Stats, Me.shifts, Me.Users, Me.PVs, Me.CDs, Me.Tickets, Me.Units, Me.ProductTypes, Me.CustomerTypes, Me.Validities, Me.Types, Me.Accs, Me.PGs, Me.CCS, Me.Vouchs, Me.TCCS, Me.TCS, Me.CS, Me.VDs, Me.Amounts, Me.OperationTypes, Me.Deposits, DateDeb, DateEnd, calendarCode)
            ' The viewer title uses the model's label and code only when the model has a label and
            ' the UI setting ReportNameFromModel is on; otherwise Reportname stays empty.
            If Me.Report.Label.Value <> String.Empty And GGlobal.UI.ReportNameFromModel Then
                Reportname.Value = Me.Report.Label.Value & " (" & Me.Report.Code.Value & ")"
            End If
            RDc.Edit(GUI.GReportViewer.DestinationEnum.EWindow, SupCum, InfCum, InfInfCum, Detail, GrpDetail, Reportname, calendarCode)

            ' The period is remembered application-wide for the next form. Because DateEnd was
            ' reset above, the stored end is the typed date.
            GGlobal.UI.StartDate.Value = DateDeb.Value
            GGlobal.UI.EndDate.Value = DateEnd.Value
        End If

        ' The status bar and cursor are reset on success and failure alike, before any error is
        ' shown.
        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default

        ' The error text comes from the GA global and is shown only after the cursor has been
        ' restored.
        If Not isDisconnectedStat Then GUI.GErrorMessage.Display(UpgradeSupport.GAccountGAGlobal_definst.GA.Error, True)
    End Sub

    ''' <summary>
    ''' Rebuilds every criteria collection and summary string from the grid rows. Rows whose value
    ''' is blank or "*" are skipped. Each remaining row is passed to every FillColCrit call, each
    ''' naming one criteria kind with its target collection and summary string, and CheckColCrit
    ''' finishes the summaries. cmdReport and SaveData both call this first, so printing and saving
    ''' use what the grid shows.
    ''' </summary>
    Private Sub InitCollections()
        Me.company.Value = String.Empty
        Me.Stats = New GReport.GCollectionGCriteria
        Me.Vouchs = New GReport.GCollectionGCriteria
        Me.shifts = New GReport.GCollectionGCriteria
        Me.Users = New GReport.GCollectionGCriteria
        Me.CDs = New GReport.GCollectionGCriteria
        Me.PVs = New GReport.GCollectionGCriteria
        Me.Tickets = New GReport.GCollectionGCriteria
        Me.ProductTypes = New GReport.GCollectionGCriteria
        Me.CustomerTypes = New GReport.GCollectionGCriteria
        Me.Units = New GReport.GCollectionGCriteria
        Me.Validities = New GReport.GCollectionGCriteria
        Me.Types = New GReport.GCollectionGCriteria
        Me.Accs = New GReport.GCollectionGCriteria
        Me.PGs = New GReport.GCollectionGCriteria
        Me.CCS = New GReport.GCollectionGCriteria
        Me.TCCS = New GReport.GCollectionGCriteria
        Me.TCS = New GReport.GCollectionGCriteria
        Me.CS = New GReport.GCollectionGCriteria
        Me.VDs = New GReport.GCollectionGCriteria
        Me.OperationTypes = New GReport.GCollectionGCriteria
        Me.Amounts = New GReport.GCollectionGCriteria
        Me.Deposits = New GReport.GCollectionGCriteria

        Me.SStats = String.Empty
        Me.SVouchs = String.Empty
        Me.SCompany = String.Empty
        Me.sShifts = String.Empty
        Me.SUsers = String.Empty
        Me.SPVs = String.Empty
        Me.SCDs = String.Empty
        Me.STickets = String.Empty
        Me.SProductTypes = String.Empty
        Me.SCustomerTypes = String.Empty
        Me.SUnits = String.Empty
        Me.SValidities = String.Empty
        Me.SAccs = String.Empty
        Me.STypes = String.Empty
        Me.SPGs = String.Empty
        Me.SCCS = String.Empty
        Me.STCCS = String.Empty
        Me.STCS = String.Empty
        Me.SCS = String.Empty
        Me.SVDs = String.Empty
        Me.SOperationTypes = String.Empty
        Me.SAmounts = String.Empty
        Me.SDeposits = String.Empty

        ' Commits any cell being edited so the loop reads current values from X.
        List.UpdateData()
        For i As Integer = 0 To nbList - 1
            ' For a contract-type row, CVALUE holds the labels, so the blank-or-"*" test applies
            ' to the labels rather than to the stored codes.
            If Not (Trim(CStr(X.Value(i, CVALUE))) = String.Empty Or Trim(CStr(X.Value(i, CVALUE))) = "*") Then

                Call GGlobal.FillColCrit(CInt(X.Value(i, CCRIT)), CInt(X.Value(i, CEGAL)), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCStatGroup, Me.Stats, Me.SStats, False)

                Call GGlobal.FillColCrit(CInt(X.Value(i, CCRIT)), CInt(X.Value(i, CEGAL)), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCVoucher, Me.Vouchs, Me.SVouchs, False)

                Call GGlobal.FillColCrit(CInt(X.Value(i, CCRIT)), CInt(X.Value(i, CEGAL)), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCShift, Me.shifts, Me.sShifts, False)

                Call GGlobal.FillColCrit(CInt(X.Value(i, CCRIT)), CInt(X.Value(i, CEGAL)), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCUser, Me.Users, Me.SUsers, False)

                Call GGlobal.FillColCrit(CInt(X.Value(i, CCRIT)), CInt(X.Value(i, CEGAL)), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCCashDeskModel, Me.PVs, Me.SPVs, False)

                Call GGlobal.FillColCrit(CInt(X.Value(i, CCRIT)), CInt(X.Value(i, CEGAL)), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCCashDesk, Me.CDs, Me.SCDs, False)

                Call GGlobal.FillColCrit(CInt(X.Value(i, CCRIT)), CInt(X.Value(i, CEGAL)), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCTicket, Me.Tickets, Me.STickets, False)

                Call GGlobal.FillColCrit(CInt(X.Value(i, CCRIT)), CInt(X.Value(i, CEGAL)), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCProductType, Me.ProductTypes, Me.SProductTypes, False)

                Call GGlobal.FillColCrit(CInt(X.Value(i, CCRIT)), CInt(X.Value(i, CEGAL)), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCCustomerType, Me.CustomerTypes, Me.SCustomerTypes, False)

                Call GGlobal.FillColCrit(CInt(X.Value(i, CCRIT)), CInt(X.Value(i, CEGAL)), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCUnit, Me.Units, Me.SUnits, False)

                Call GGlobal.FillColCrit(CInt(X.Value(i, CCRIT)), CInt(X.Value(i, CEGAL)), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCValidity, Me.Validities, Me.SValidities, False)

                Call GGlobal.FillColCrit(CInt(X.Value(i, CCRIT)), CInt(X.Value(i, CEGAL)), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCGRPTicketAcc, Me.Accs, Me.SAccs, False)

                Call GGlobal.FillColCrit(CInt(X.Value(i, CCRIT)), CInt(X.Value(i, CEGAL)), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCGRPTicketType, Me.Types, Me.STypes, False)

                Call GGlobal.FillColCrit(CInt(X.Value(i, CCRIT)), CInt(X.Value(i, CEGAL)), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCPriceGroup, Me.PGs, Me.SPGs, False)

                Call GGlobal.FillColCrit(CInt(X.Value(i, CCRIT)), CInt(X.Value(i, CEGAL)), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCContractCustomer, Me.CCS, Me.SCCS, False)

                Call GGlobal.FillColCrit(CInt(X.Value(i, CCRIT)), CInt(X.Value(i, CEGAL)), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCContractCustomerType, Me.TCCS, Me.STCCS, False)

                ' Contract types are the only call given CCODE instead of CVALUE and True as its
                ' last argument: the grid shows labels for them, while the codes are what gets
                ' collected.
                Call GGlobal.FillColCrit(CInt(X.Value(i, CCRIT)), CInt(X.Value(i, CEGAL)), CStr(X.Value(i, CCODE)), CStr(X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCContractType, Me.TCS, Me.STCS, True)

                Call GGlobal.FillColCrit(CInt(X.Value(i, CCRIT)), CInt(X.Value(i, CEGAL)), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCContract, Me.CS, Me.SCS, False)

                Call GGlobal.FillColCrit(CInt(X.Value(i, CCRIT)), CInt(X.Value(i, CEGAL)), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCValidityDate, Me.VDs, Me.SVDs, False)

                Call GGlobal.FillColCrit(CInt(X.Value(i, CCRIT)), CInt(X.Value(i, CEGAL)), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCOperationType, Me.OperationTypes, Me.SOperationTypes, False)

                Call GGlobal.FillColCrit(CInt(X.Value(i, CCRIT)), CInt(X.Value(i, CEGAL)), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCAmount, Me.Amounts, Me.SAmounts, False)

                Call GGlobal.FillColCrit(CInt(X.Value(i, CCRIT)), CInt(X.Value(i, CEGAL)), CStr(X.Value(i, CVALUE)), CStr(X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCSaleDeposit, Me.Deposits, Me.SDeposits, False)
            End If
        Next i

        ' The company summary and code are taken from lstExp after the loop, so the chosen company
        ' applies even when the grid is empty.
        Me.SCompany = Me.SCompany & Me.lstExp.defText
        Me.company.Value = Me.lstExp.BoundText

        ' CheckColCrit runs once per collection, with its summary string, after all rows have been
        ' distributed.
        Call GGlobal.CheckColCrit(Me.Stats, Me.SStats)
        Call GGlobal.CheckColCrit(Me.Vouchs, Me.SVouchs)
        Call GGlobal.CheckColCrit(Me.Tickets, Me.STickets)
        Call GGlobal.CheckColCrit(Me.ProductTypes, Me.SProductTypes)
        Call GGlobal.CheckColCrit(Me.CustomerTypes, Me.SCustomerTypes)
        Call GGlobal.CheckColCrit(Me.Units, Me.SUnits)
        Call GGlobal.CheckColCrit(Me.Validities, Me.SValidities)
        Call GGlobal.CheckColCrit(Me.shifts, Me.sShifts)
        Call GGlobal.CheckColCrit(Me.Users, Me.SUsers)
        Call GGlobal.CheckColCrit(Me.PVs, Me.SPVs)
        Call GGlobal.CheckColCrit(Me.CDs, Me.SCDs)
        Call GGlobal.CheckColCrit(Me.Accs, Me.SAccs)
        Call GGlobal.CheckColCrit(Me.Types, Me.STypes)
        Call GGlobal.CheckColCrit(Me.PGs, Me.SPGs)
        Call GGlobal.CheckColCrit(Me.CCS, Me.SCCS)
        Call GGlobal.CheckColCrit(Me.TCCS, Me.STCCS)
        Call GGlobal.CheckColCrit(Me.TCS, Me.STCS)
        Call GGlobal.CheckColCrit(Me.CS, Me.SCS)
        Call GGlobal.CheckColCrit(Me.VDs, Me.SVDs)
        Call GGlobal.CheckColCrit(Me.OperationTypes, Me.SOperationTypes)
        Call GGlobal.CheckColCrit(Me.Amounts, Me.SAmounts)
        Call GGlobal.CheckColCrit(Me.Deposits, Me.SDeposits)

        ' The reference unit's label is looked up by its code in the EUIADRefUnit messages.
        Me.SRefUnit = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADRefUnit, CShort(Me.GEListRefUnit.BoundText))
    End Sub

    ''' <summary>
    ''' Fills the company code and each criteria collection from Me.Report, kind by kind. retval
    ''' chains the calls: once one LoadCriteria returns False, every later kind is skipped and keeps
    ''' the empty collection LoadList created. Only the first company criterion is read.
    ''' </summary>
    Private Sub LoadReport()
        Dim retval As Boolean = True
        Dim companyCriteria As GReport.GCollectionGCriteria

        If retval Then
            companyCriteria = New GReport.GCollectionGCriteria
            retval = Me.Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCompany, companyCriteria)
            If retval AndAlso companyCriteria.Count <> 0 Then
                company.Value = companyCriteria.Item(1).Value.Value
            End If
        End If

        If retval Then retval = Me.Report.LoadCriteria(GDeclaration.EReportCriteria.ERCStatGroup, Me.Stats)
        If retval Then retval = Me.Report.LoadCriteria(GDeclaration.EReportCriteria.ERCVoucher, Me.Vouchs)
        If retval Then retval = Me.Report.LoadCriteria(GDeclaration.EReportCriteria.ERCShift, Me.shifts)
        If retval Then retval = Me.Report.LoadCriteria(GDeclaration.EReportCriteria.ERCUser, Me.Users)
        If retval Then retval = Me.Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCashDeskModel, Me.PVs)
        If retval Then retval = Me.Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCashDesk, Me.CDs)
        If retval Then retval = Me.Report.LoadCriteria(GDeclaration.EReportCriteria.ERCTicket, Me.Tickets)
        If retval Then retval = Me.Report.LoadCriteria(GDeclaration.EReportCriteria.ERCProductType, Me.ProductTypes)
        If retval Then retval = Me.Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCustomerType, Me.CustomerTypes)
        If retval Then retval = Me.Report.LoadCriteria(GDeclaration.EReportCriteria.ERCUnit, Me.Units)
        If retval Then retval = Me.Report.LoadCriteria(GDeclaration.EReportCriteria.ERCValidity, Me.Validities)
        If retval Then retval = Me.Report.LoadCriteria(GDeclaration.EReportCriteria.ERCGRPTicketAcc, Me.Accs)
        If retval Then retval = Me.Report.LoadCriteria(GDeclaration.EReportCriteria.ERCGRPTicketType, Me.Types)
        If retval Then retval = Me.Report.LoadCriteria(GDeclaration.EReportCriteria.ERCPriceGroup, Me.PGs)
        If retval Then retval = Me.Report.LoadCriteria(GDeclaration.EReportCriteria.ERCContractCustomer, Me.CCS)
        If retval Then retval = Me.Report.LoadCriteria(GDeclaration.EReportCriteria.ERCContractCustomerType, Me.TCCS)
        If retval Then retval = Me.Report.LoadCriteria(GDeclaration.EReportCriteria.ERCContractType, Me.TCS)
        If retval Then retval = Me.Report.LoadCriteria(GDeclaration.EReportCriteria.ERCContract, Me.CS)
        If retval Then retval = Me.Report.LoadCriteria(GDeclaration.EReportCriteria.ERCOperationType, Me.OperationTypes)
        If retval Then retval = Me.Report.LoadCriteria(GDeclaration.EReportCriteria.ERCValidityDate, Me.VDs)
        If retval Then retval = Me.Report.LoadCriteria(GDeclaration.EReportCriteria.ERCAmount, Me.Amounts)
        If retval Then retval = Me.Report.LoadCriteria(GDeclaration.EReportCriteria.ERCSaleDeposit, Me.Deposits)
    End Sub

    ''' <summary>
    ''' A new model first asks for a code and label through frmNewModel and returns without saving
    ''' if that dialog reports cal. An existing model is saved straight away.
    ''' </summary>
    Private Sub CmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
        Dim newModel As New frmNewModel

        If Create Then
            newModel.Report = Me.Report
            newModel.RType = GDeclaration.EReportType.ERTRefUnitBook
            newModel.ShowDialog()
            If newModel.cal Then Exit Sub
        End If

        Call SaveData()
    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closes the list controls' connections, ignoring any error, then unregisters the form from
    ''' MDIs under the key given in Form_Initialize_Renamed.
    ''' </summary>
    Private Sub mdiRefUnitBook_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        On Error Resume Next
        Me.lstGrp1.GConnectClose()
        Me.lstGrp2.GConnectClose()
        Me.lstGrp3.GConnectClose()
        Me.GcmbCalendar.GConnectClose()
        On Error GoTo 0
        GGlobal.mdiMainForm.MDIs.Remove(Me.MDIKey)
    End Sub

    ''' <summary>
    ''' Registers the form with the main form under the current counter value and advances the
    ''' counter, so the next form gets a different key. Str puts a leading space before a positive
    ''' number and Trim removes it: counter 7 gives key "7".
    ''' </summary>
    Private Sub Form_Initialize_Renamed()
        Me.MDIKey = Trim(Str(GGlobal.mdiMainForm.MDIKey))
        GGlobal.mdiMainForm.MDIs.Add((Me), Me.MDIKey)
        GGlobal.mdiMainForm.MDIKey = GGlobal.mdiMainForm.MDIKey + 1
    End Sub

    ''' <summary>
    ''' InitializeComponent runs first so the controls exist; the main form is then shown and set as
    ''' parent before the form registers itself.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Me.MdiParent = GGlobal.mdiMainForm
        GGlobal.mdiMainForm.Show()
        Call Form_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' On activation, focus goes to the start date, and HandleShowReport receives a delegate that
    ''' clicks cmdReport.
    ''' </summary>
    Private Sub mdiRefUnitBook_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        Me.mskDateDeb.Focus()
        Call Me.HandleShowReport(New GUI.GLaunch.LaunchEventHandler(AddressOf Me.cmdReport.PerformClick), Nothing)
    End Sub

    ''' <summary>
    ''' Any date edit reruns UpdateContext, which re-checks the period and enables or disables
    ''' cmdReport.
    ''' </summary>
    Private Sub mskDateDeb_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateDeb.Change
        UpdateContext()
    End Sub

    Private Sub mskDateEnd_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateEnd.Change
        UpdateContext()
    End Sub

    ''' <summary>
    ''' Lists the current company's calendars of type ECTRef. The bound value is the trimmed code,
    ''' matching what SaveData stores in Report.CalendarCode, and each entry is shown as its code
    ''' followed by its label.
    ''' </summary>
    Private Sub LoadGcmbCalendar()
        Dim sql As String

        sql = "SELECT ltrim(rtrim(Code)) AS SCode, Code + ' ' + Label AS SLabel"
        sql = sql & " FROM Calendar"
        sql = sql & " WHERE CompanyCode" & GGlobal.UI.company.Code.VBtoSQLEgal
        sql = sql & " AND Type=" & CStr(GDeclaration.ECalendarType.ECTRef)

        Me.GcmbCalendar.DSN = UpgradeSupport.GDataGDGlobal_definst.GD.DSN
        Me.GcmbCalendar.SQL = sql
        Me.GcmbCalendar.BoundColumn = "SCode"
        Me.GcmbCalendar.ListField = "SLabel"
    End Sub

    ''' <summary>
    ''' Choosing or clearing a calendar switches between date entry and calendar mode through
    ''' UpdateContext.
    ''' </summary>
    Private Sub GcmbCalendar_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GcmbCalendar.Change
        Call UpdateContext()
    End Sub

    ''' <summary>
    ''' Recomputes which controls are usable. A chosen calendar disables the date fields and period
    ''' button and enables chkDetailGroup; with no calendar, chkDetailGroup is disabled and forced
    ''' to Checked. Setting CheckState raises chkDetailGroup_CheckStateChanged, which calls back
    ''' here; the second pass finds the box already Checked, so no further event follows.
    ''' </summary>
    Private Sub UpdateContext()
        If Not frmLoaded Then
            Exit Sub
        End If

        Me.mskDateDeb.GEnabled = (Me.GcmbCalendar.BoundText = String.Empty)
        Me.mskDateEnd.GEnabled = (Me.GcmbCalendar.BoundText = String.Empty)
        Me.cmdPeriod.Enabled = (Me.GcmbCalendar.BoundText = String.Empty)
        Me.chkDetailGroup.Enabled = (Me.GcmbCalendar.BoundText <> String.Empty)
        If Me.GcmbCalendar.BoundText = String.Empty Then Me.chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked

        ' Print is possible only while IsPeriodFieldValid accepts both date fields; Edit and
        ' Delete need at least one row.
        Me.cmdReport.Enabled = UpgradeSupport.GUIGUIGlobal_definst.GU.IsPeriodFieldValid(Me.mskDateDeb.Text, Me.mskDateEnd.Text, Me.lblDeb, Me.lblEnd)
        Me.cmdEdit.Enabled = (Me.nbList > 0)
        Me.cmdDelete.Enabled = (Me.nbList > 0)
    End Sub

    ''' <summary>
    ''' The grouping lists and chkDetail are usable only while chkDetailGroup is Checked, and
    ''' unchecking it also clears chkDetail. Like the other handlers, it does nothing until
    ''' frmLoaded is True.
    ''' </summary>
    Private Sub chkDetailGroup_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkDetailGroup.CheckStateChanged
        If Me.frmLoaded Then
            Me.lstGrp1.GEnabled = (Me.chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked)
            Me.lstGrp2.GEnabled = (Me.chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked)
            Me.lstGrp3.GEnabled = (Me.chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked)
            Me.chkDetail.Enabled = (Me.chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked)
            If Me.chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Unchecked Then Me.chkDetail.CheckState = System.Windows.Forms.CheckState.Unchecked
            Call UpdateContext()
        End If
    End Sub

    ''' <summary>
    ''' Writes the model between BeginTransaction and EndTransaction. Existing criteria are deleted,
    ''' the report fields are set, and the report is added or updated. Then the company and each
    ''' criteria kind are linked one item at a time. retval carries success through every step; the
    ''' first failure skips the rest and EndTransaction receives False.
    ''' </summary>
    Private Sub SaveData()
        Dim i As Short
        Dim retval As Boolean = True
        Dim retCrn As GReport.GCriteria

        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor
        ' Grid rows are turned into the collections before the transaction starts, so what is
        ' saved is what the grid shows.
        Call InitCollections()
        GGlobal.MDB.BeginTransaction()
        ' For an existing model, every criterion is removed here and the full set from the grid is
        ' re-added below, all inside the same transaction.
        If Not Me.Create Then
            retval = Me.Report.DeleteAllCriteria()
        End If

        If retval Then
            ' Grouping levels, detail flags and calendar are copied from the controls into Report
            ' before AddNew or Update writes them.
            Report.CumulType = CShort(lstGrp1.BoundText)
            Report.CumulType2 = CShort(lstGrp2.BoundText)
            Report.CumulType3 = CShort(lstGrp3.BoundText)
            Report.detail.Value = (chkDetail.CheckState = System.Windows.Forms.CheckState.Checked)
            Report.Check.Value = (chkDetailGroup.CheckState = System.Windows.Forms.CheckState.Checked)
            Report.CalendarCode.Value = Me.GcmbCalendar.BoundText
            If Create Then
                retval = Me.Report.AddNew
            Else
                retval = Me.Report.Update
            End If

            If retval Then
                ' The company is linked only when one is chosen; an empty company adds no
                ' criterion.
                If Me.company.Value <> String.Empty Then
                    retCrn = New GReport.GCriteria
                    retCrn.Egality.Value = True
                    retCrn.Value.Value = Me.company.Value
                    retval = Me.Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCompany, retCrn, GDeclaration.ECriteriaType.ECTGeneral, False)
                End If
            End If
            ' Every kind follows the same pattern: one AddLinkCriteria per 1-based item, stopping
            ' at the first failure, and skipping the kind entirely once retval is False.
            If retval And Not shifts Is Nothing Then
                For i = 1 To CShort(Me.shifts.Count)
                    retval = Me.Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCShift, Me.shifts.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not retval Then Exit For
                Next i
            End If
            If retval And Not Me.PVs Is Nothing Then
                For i = 1 To CShort(Me.PVs.Count)
                    retval = Me.Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCashDeskModel, Me.PVs.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not retval Then Exit For
                Next i
            End If
            If retval And Not Me.Users Is Nothing Then
                For i = 1 To CShort(Me.Users.Count)
                    retval = Me.Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCUser, Me.Users.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not retval Then Exit For
                Next i
            End If
            If retval And Not Me.Stats Is Nothing Then
                For i = 1 To CShort(Me.Stats.Count)
                    retval = Me.Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCStatGroup, Me.Stats.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not retval Then Exit For
                Next i
            End If
            If retval And Not Me.Vouchs Is Nothing Then
                For i = 1 To CShort(Me.Vouchs.Count)
                    retval = Me.Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCVoucher, Me.Vouchs.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not retval Then Exit For
                Next i
            End If
            If retval And Not Me.CDs Is Nothing Then
                For i = 1 To CShort(Me.CDs.Count)
                    retval = Me.Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCashDesk, Me.CDs.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not retval Then Exit For
                Next i
            End If
            If retval And Not Me.Tickets Is Nothing Then
                For i = 1 To CShort(Me.Tickets.Count)
                    retval = Me.Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCTicket, Me.Tickets.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not retval Then Exit For
                Next i
            End If
            If retval And Not Me.ProductTypes Is Nothing Then
                For i = 1 To CShort(Me.ProductTypes.Count)
                    retval = Me.Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCProductType, Me.ProductTypes.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not retval Then Exit For
                Next i
            End If
            If retval And Not Me.CustomerTypes Is Nothing Then
                For i = 1 To CShort(Me.CustomerTypes.Count)
                    retval = Me.Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCustomerType, Me.CustomerTypes.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not retval Then Exit For
                Next i
            End If
            If retval And Not Me.Units Is Nothing Then
                For i = 1 To CShort(Me.Units.Count)
                    retval = Me.Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCUnit, Me.Units.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not retval Then Exit For
                Next i
            End If
            If retval And Not Me.Validities Is Nothing Then
                For i = 1 To CShort(Me.Validities.Count)
                    retval = Me.Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCValidity, Me.Validities.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not retval Then Exit For
                Next i
            End If
            If retval And Not Me.Accs Is Nothing Then
                For i = 1 To CShort(Me.Accs.Count)
                    retval = Me.Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCGRPTicketAcc, Me.Accs.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not retval Then Exit For
                Next i
            End If
            If retval And Not Me.Types Is Nothing Then
                For i = 1 To CShort(Me.Types.Count)
                    retval = Me.Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCGRPTicketType, Me.Types.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not retval Then Exit For
                Next i
            End If
            If retval And Not Me.PGs Is Nothing Then
                For i = 1 To CShort(Me.PGs.Count)
                    retval = Me.Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCPriceGroup, Me.PGs.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not retval Then Exit For
                Next i
            End If
            If retval And Not Me.CCS Is Nothing Then
                For i = 1 To CShort(Me.CCS.Count)
                    retval = Me.Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCContractCustomer, Me.CCS.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not retval Then Exit For
                Next i
            End If
            If retval And Not Me.TCCS Is Nothing Then
                For i = 1 To CShort(Me.TCCS.Count)
                    retval = Me.Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCContractCustomerType, Me.TCCS.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not retval Then Exit For
                Next i
            End If
            ' Contract-type items carry the codes from CCODE, since InitCollections built TCS from
            ' that column.
            If retval And Not Me.TCS Is Nothing Then
                For i = 1 To CShort(Me.TCS.Count)
                    retval = Me.Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCContractType, Me.TCS.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not retval Then Exit For
                Next i
            End If
            If retval And Not Me.CS Is Nothing Then
                For i = 1 To CShort(Me.CS.Count)
                    retval = Me.Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCContract, Me.CS.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not retval Then Exit For
                Next i
            End If
            If retval And Not Me.OperationTypes Is Nothing Then
                For i = 1 To CShort(Me.OperationTypes.Count)
                    retval = Me.Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCOperationType, Me.OperationTypes.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not retval Then Exit For
                Next i
            End If
            If retval And Not Me.VDs Is Nothing Then
                For i = 1 To CShort(Me.VDs.Count)
                    retval = Me.Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCValidityDate, Me.VDs.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not retval Then Exit For
                Next i
            End If
            If retval And Not Me.Amounts Is Nothing Then
                For i = 1 To CShort(Me.Amounts.Count)
                    retval = Me.Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCAmount, Me.Amounts.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not retval Then Exit For
                Next i
            End If
            If retval And Not Me.Deposits Is Nothing Then
                For i = 1 To CShort(Me.Deposits.Count)
                    retval = Me.Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCSaleDeposit, Me.Deposits.Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                    If Not retval Then Exit For
                Next i
            End If
        End If

        ' EndTransaction receives the combined outcome of every step above.
        Call GGlobal.MDB.EndTransaction(retval)

        ' The typed period is remembered application-wide whenever both fields hold dates, whether
        ' or not the save succeeded.
        If IsDate(Me.mskDateDeb.Text) And IsDate(Me.mskDateEnd.Text) Then
            GGlobal.UI.StartDate.Value = CDate(Me.mskDateDeb.Text)
            GGlobal.UI.EndDate.Value = CDate(Me.mskDateEnd.Text)
        End If

        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default

        ' On failure Create keeps its value, so the next save tries the same AddNew or Update
        ' again.
        If Not retval Then
            GUI.GErrorMessage.Display(UpgradeSupport.GAccountGAGlobal_definst.GA.Error, True)
            Exit Sub
        End If

        ' After a successful save the form edits an existing model, so later saves use Update, and
        ' the title shows the model code.
        Create = False
        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBook, CShort(ELabel.ETitle))
        Me.Text = Me.Text & " - " & Me.Report.Code.Value
        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Edits the current grid row in frmCriteria. The row is copied into a GCriteria, taking the
    ''' code from column 4 for contract types and the displayed value from column 2 otherwise. After
    ''' the dialog, the row is rewritten only when CBool(criteria.Label.Value) is True, using the
    ''' same column rules as cmdNew_Click.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click
        Dim position As Short
        position = CShort(List.Bookmark)
        Dim criteria As New GReport.GCriteria
        ' The literal column numbers 0 to 4 used in this method are CCRIT, CEGAL, CVALUE, CNAME
        ' and CCODE.
        criteria.Criteria.Value = CStr(X.Value(position, 0))
        criteria.Egality.Value = (X.Value(position, 1) = CLng(GDeclaration.EEgalCriteria.EEgal))
        criteria.Name.Value = CStr(X.Value(position, 3))

        If CLng(criteria.Criteria.Value) <> GDeclaration.EReportCriteria.ERCContractType Then
            criteria.Value.Value = CStr(X.Value(position, 2))
        Else
            criteria.Value.Value = CStr(X.Value(position, 4))
        End If
        Dim frmCriteria As New frmCriteria

        Call InitFrmCriteriaForDate(criteria, frmCriteria)
        frmCriteria.ShowDialog()

        ' Label is read as the dialog's accept flag; when it is False the row and grid stay as
        ' they were.
        If CBool(criteria.Label.Value) Then
            X.Value(position, 0) = CLng(criteria.Criteria.Value)
            X.Value(position, 1) = CLng(IIf(criteria.Egality.Value, GDeclaration.EEgalCriteria.EEgal, GDeclaration.EEgalCriteria.ENoEgal))
            X.Value(position, 3) = criteria.Name.Value
            If CLng(criteria.Criteria.Value) <> GDeclaration.EReportCriteria.ERCContractType Then
                X.Value(position, 4) = String.Empty
                X.Value(position, 2) = criteria.Value.Value
            Else
                X.Value(position, 4) = criteria.Value.Value
                X.Value(position, 2) = GGlobal.GetContractTypeLabels(criteria.Value.Value)
            End If
            List.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Opens frmCriteria on the given criterion, with the grid's criterion value list and a date
    ''' range. The range uses the typed dates when they parse, else the application-wide period. The
    ''' start is taken at midnight and the end widened to 23:59:59 of its day, as cmdReport does.
    ''' </summary>
    Private Sub InitFrmCriteriaForDate(ByVal criteria As GReport.GCriteria, ByRef frmCriteria As frmCriteria)
        frmCriteria.Init(criteria, List.Columns(CCRIT).ValueItems, New GBasic.GBDate(CDate(IIf(IsDate(mskDateDeb.Text), mskDateDeb.Text, GGlobal.UI.StartDate.Value)).Date), New GBasic.GBDate(CDate(IIf(IsDate(mskDateEnd.Text), mskDateEnd.Text, GGlobal.UI.EndDate.Value)).Date.AddDays(1).AddSeconds(-1)))
    End Sub
End Class
