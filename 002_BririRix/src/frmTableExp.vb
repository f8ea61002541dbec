' Edits one GTableExp record: it creates a new record when its Code is empty and updates the
' existing record otherwise. Load configures the type and head-line combos and fills the controls
' from TableExp. It then resolves a worker for the export type, sets the captions and calls
' UpdateContext, which validates the fields and enables or disables the limit, line, offset and OK
' controls. In create mode, picking an export type rebuilds the limit and line queries, refills
' the working dates and selects that type's default. OK copies the controls back into TableExp and
' calls AddNew or Update, and Closing asks before discarding edits and then closes the controls'
' connections.
Imports GBasic.GBGlobal
Imports GData.GDBGlobal
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Friend Class frmTableExp
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Must be set by the caller before the form loads, because Load reads its Code to choose
    ''' between create and edit mode; Closing sets it to Nothing.
    ''' </summary>
    Public TableExp As GTableExp

    ''' <summary>
    ''' The members are numbered implicitly from zero, and each value is passed to FindMessage as a
    ''' message id in the frmTableExp domain, so inserting or reordering members changes which
    ''' captions are shown.
    ''' </summary>
    Private Enum EfrmTableExp
        'Label
        ETitle
        EfraIdentification
        ElblCode
        ElblLabel
        EcmdOK
        EcmdCancel
        ENew
        'Frame identification
        ElblTypeExp
        ElblLimit
        ElblLine
        ElblWorkingDate
        ElblOffset
        ElblDays
        ElblStartSectionTag
        ElblEndSectionTag
        ElblHeadLineType
    End Enum

    ''' <summary>
    ''' Filled by loadGcmbWorkingDate (through Me, since that method has a local of the same name)
    ''' and read by GcmbTypeExp_Change to preselect a working date.
    ''' </summary>
    Dim DefaultWorkingDate As GDeclaration.EWorkingDate
    'No default liste allowed
    Dim GCreate As Boolean
    ''' <summary>
    ''' Set by every change handler, cleared at the end of Load and after a successful save; Closing
    ''' asks for confirmation while it is True.
    ''' </summary>
    Dim Modify As Boolean
    ''' <summary>
    ''' UpdateContext does nothing while this is False, so change events raised as Load fills the
    ''' controls do not validate a half-filled form.
    ''' </summary>
    Dim frmLoaded As Boolean
    ''' <summary>
    ''' Comes from the "SEUpdate" cashier permission; without it OK, the line selector and the limit
    ''' selector stay disabled and Closing never asks.
    ''' </summary>
    Dim AllowUpd As Boolean
    ''' <summary>
    ''' Resolved from the export type by GetWorker; while it is Nothing, UpdateContext keeps the
    ''' limit selector disabled and empty.
    ''' </summary>
    Dim worker As GWTInterface

    ''' <summary>
    ''' The title appends the record code, or the "new" message when the code is still empty, so it
    ''' is set only after TableExp is known.
    ''' </summary>
    Private Sub LoadMessage()

        'Form caption
        Me.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTableExp, EfrmTableExp.ETitle) & " - " & IIf(TableExp.Code.Value = "", GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTableExp, EfrmTableExp.ENew), TableExp.Code.Value)

        'Centre's identification
        Me.fraIdentification.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTableExp, EfrmTableExp.EfraIdentification)
        Me.lblCode.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTableExp, EfrmTableExp.ElblCode)
        Me.lblLabel.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTableExp, EfrmTableExp.ElblLabel)

        'CommandButtons
        Me.cmdOK.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTableExp, EfrmTableExp.EcmdOK)
        Me.cmdCancel.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTableExp, EfrmTableExp.EcmdCancel)

        'frame parameters
        Me.lblTypeExp.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTableExp, EfrmTableExp.ElblTypeExp)
        Me.lblLimit.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTableExp, EfrmTableExp.ElblLimit)
        Me.lblLine.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTableExp, EfrmTableExp.ElblLine)
        Me.lblWorkingDate.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTableExp, EfrmTableExp.ElblWorkingDate)
        Me.lblOffset.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTableExp, EfrmTableExp.ElblOffset)
        Me.lblDays.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTableExp, EfrmTableExp.ElblDays)
        Me.lblStartSectionTag.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTableExp, EfrmTableExp.ElblStartSectionTag)
        Me.lblEndSectionTag.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTableExp, EfrmTableExp.ElblEndSectionTag)
        Me.lblHeadLineType.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTableExp, EfrmTableExp.ElblHeadLineType)

    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Offset is forced to 0 when the selected working date is EWDNone, so with None and 5 typed in
    ''' the offset box the record stores 0. UpdateContext keeps OK disabled while no working date is
    ''' selected, so SelectedIndex is a valid index here.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim ret As Boolean

        TableExp.Label.Value = txtLabel.Text
        TableExp.TypeExp = GcmbTypeExp.BoundText
        TableExp.Line_Code.Value = GSelLine.Code
        TableExp.Limit_Code.Value = GSelLimit.Code
        TableExp.WorkingDate = VB6.GetItemData(GcmbWorkingDate, GcmbWorkingDate.SelectedIndex)
        TableExp.Offset = IIf(VB6.GetItemData(GcmbWorkingDate, GcmbWorkingDate.SelectedIndex) = GDeclaration.EWorkingDate.EWDNone, 0, GNumOffset.Text)
        TableExp.StartSectionTag.Value = txtStartSectionTag.Text
        TableExp.EndSectionTag.Value = txtEndSectionTag.Text
        TableExp.HeadLineType = GcmbHealLineType.BoundText

        ' Company and code are assigned only when creating, because in edit mode the code is shown
        ' read-only and must stay as loaded.
        If GCreate Then
            TableExp.CompanyCode.Value = GGlobal.GGEXPI.Company.Code.Value
            TableExp.Code.Value = mskCode.Text
            ret = TableExp.AddNew(True)
        Else
            ret = TableExp.Update(True)
        End If

        ' Modify is cleared before Close so the Closing handler does not ask again; on failure the
        ' form stays open with the error shown.
        If ret Then
            Modify = False
            Me.Close()
        Else
            GUI.GErrorMessage.Display(GGlobal.GGEXPI.Error, True, "", "", Nothing)
        End If

    End Sub

    
    ''' <summary>
    ''' The list form writes the chosen code into bCode, which is passed as an object; an empty
    ''' value means the user picked nothing, and the current limit is kept.
    ''' </summary>
    Private Sub GSelLimit_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GSelLimit.ButtonClick
        Dim bCode As New GBasic.GBString
        Dim lstLimit As New frmLimitList

        lstLimit.CodeSelected = bCode
        lstLimit.GSelect = True
        lstLimit.ShowDialog()
        ' Sets the selector's query again after the list form closes.
        loadGSelLimit()

        If bCode.Value <> "" Then
            GSelLimit.Code = Trim(bCode.Value)
            Modify = True
        End If

    End Sub

    ''' <summary>
    ''' Calls UpdateContext because choosing or leaving EWDNone enables or disables the offset
    ''' controls.
    ''' </summary>
    Private Sub GcmbWorkingDate_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GcmbWorkingDate.SelectedIndexChanged
        Modify = True
        UpdateContext()
    End Sub

    ''' <summary>
    ''' The line list is filtered by the current export type. When the label box is still empty, it
    ''' is filled with the chosen line's label if Find succeeds.
    ''' </summary>
    Private Sub GSelLine_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GSelLine.ButtonClick
        Dim bCode As New GBasic.GBString
        Dim lngRet As Boolean
        Dim oLine As New GLine
        Dim lstLine As New frmLineList

        Me.Cursor = Cursors.WaitCursor

        lstLine.CodeSelected = bCode
        lstLine.TypeExpFilter = GcmbTypeExp.BoundText
        lstLine.GSelect = True
        lstLine.ShowDialog()
        loadGSelLine()

        If bCode.Value <> "" Then
            GSelLine.Code = Trim(bCode.Value)
            Modify = True
            If txtLabel.Text = "" Then
                lngRet = oLine.Find(GGlobal.GGEXPI.Company.Code, bCode)
                If lngRet Then
                    txtLabel.Text = oLine.Label.Value
                End If
            End If
        End If

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' The combos are configured before any value is bound to them, and frmLoaded is set only after
    ''' all controls are filled, so UpdateContext runs once with complete data. Modify is cleared
    ''' last because filling the controls fires the change handlers.
    ''' </summary>
    Private Sub frmTableExp_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        frmLoaded = False

        loadGcmbTypeExp()
        loadGcmbHeadLineType()

        ' This is a comparison, not an assignment: create mode means TableExp arrived with an
        ' empty code.
        GCreate = TableExp.Code.Value = ""
        Me.AllowUpd = GGlobal.GGEXPI.Cashier.Allow("SEUpdate")

        GNumOffset.Text = TableExp.Offset
        GcmbHealLineType.BoundText = TableExp.HeadLineType


        ' In create mode the working date list stays empty until a type is chosen, so
        ' SelectedIndex is -1 and OK stays disabled.
        If GCreate Then
            lblCodeValue.Visible = False
        Else
            ' An existing record's export type cannot change, which is also why GcmbTypeExp_Change
            ' acts only in create mode.
            GcmbTypeExp.GEnabled = False
            mskCode.Visible = False

            'Fill the lists box
            LoadLists()
            SelectWorkingDateItem(TableExp.WorkingDate)
            txtStartSectionTag.Text = TableExp.StartSectionTag.Value
            txtEndSectionTag.Text = TableExp.EndSectionTag.Value

        End If

        ' With no type yet, worker stays Nothing until GcmbTypeExp_Change fetches it.
        If GcmbTypeExp.BoundText <> "" Then
            GGlobal.GetWorker(CType(GcmbTypeExp.BoundText, GDeclaration.EExportType), worker)
        End If

        'Utilisation des messages du centre en cours
        LoadMessage()

        frmLoaded = True

        UpdateContext()
        Me.MinimumSize = Me.Size

        Modify = False

    End Sub

    Private Sub loadGcmbTypeExp()
    
        GcmbTypeExp.DatabaseName = GGlobal.GGEXPI.MMessage.Source
        GcmbTypeExp.Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
        ' The forbidden types are inserted verbatim into a NOT IN clause, so
        ' GetForbiddenTypeExpList must return SQL list syntax.
        GcmbTypeExp.CodeLimit = "Code NOT IN (" & GGlobal.MTableExp.GetForbiddenTypeExpList(False) & ")"
        GcmbTypeExp.OrderBy = "Label ASC"
        GcmbTypeExp.Domain = GDeclaration.EGGEXPDomain.EGGEXPDTypeExp

        
    End Sub

    Private Sub loadGcmbHeadLineType()
        
        GcmbHealLineType.DatabaseName = GGlobal.GGEXPI.MMessage.Source
        GcmbHealLineType.Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
        GcmbHealLineType.Domain = GDeclaration.EGGEXPDomain.EGGEXPDHeadLineType

    End Sub

    ''' <summary>
    ''' Each export type gets its own working date choices and default, with BoundText compared
    ''' against the enum values. For example, EExportFasifacPaiementsFactures adds None,
    ''' InvoicePaymentDate and InsertDate and uses InvoicePaymentDate as its default.
    ''' </summary>
    Private Sub loadGcmbWorkingDate()

        Dim oMsg As New GBasic.GMessage
        ' This local hides the field of the same name; the result is copied to the field through
        ' Me at the end.
        Dim DefaultWorkingDate As String


        GcmbWorkingDate.Items.Clear()

        Select Case GcmbTypeExp.BoundText
            Case GDeclaration.EExportType.EExportSalary, GDeclaration.EExportType.EExportDisplacement, GDeclaration.EExportType.EExportHealthCard
                AddWorkingDate(GDeclaration.EWorkingDate.EWDAccountingDate)
                AddWorkingDate(GDeclaration.EWorkingDate.EWDOperationDate)
                AddWorkingDate(GDeclaration.EWorkingDate.EWDStartValidityDate)
                DefaultWorkingDate = GDeclaration.EWorkingDate.EWDAccountingDate
        

            Case GDeclaration.EExportType.EExportHealthCard_DREAL_INVOICE, GDeclaration.EExportType.EExportHealthCard_CMU, _
                 GDeclaration.EExportType.EExportHealthCard_PREVALIDATION
                AddWorkingDate(GDeclaration.EWorkingDate.EWDAccountingDate)
                AddWorkingDate(GDeclaration.EWorkingDate.EWDOperationDate)
                DefaultWorkingDate = GDeclaration.EWorkingDate.EWDAccountingDate
        
            Case GDeclaration.EExportType.EExportFasifacFactures
                AddWorkingDate(GDeclaration.EWorkingDate.EWDInvoiceValidationDate)
                AddWorkingDate(GDeclaration.EWorkingDate.EWDInvoiceDate)
                AddWorkingDate(GDeclaration.EWorkingDate.EWDInsertDate)
                DefaultWorkingDate = GDeclaration.EWorkingDate.EWDInvoiceValidationDate

            Case GDeclaration.EExportType.EExportFasifacPaiements
                AddWorkingDate(GDeclaration.EWorkingDate.EWDNone)
                AddWorkingDate(GDeclaration.EWorkingDate.EWDInsertDate)
                AddWorkingDate(GDeclaration.EWorkingDate.EWDUpdateDate)
                DefaultWorkingDate = GDeclaration.EWorkingDate.EWDNone

            Case GDeclaration.EExportType.EExportFasifacPaiementsFactures
                AddWorkingDate(GDeclaration.EWorkingDate.EWDNone)
                AddWorkingDate(GDeclaration.EWorkingDate.EWDInvoicePaymentDate)
                AddWorkingDate(GDeclaration.EWorkingDate.EWDInsertDate)
                DefaultWorkingDate = GDeclaration.EWorkingDate.EWDInvoicePaymentDate

            Case GDeclaration.EExportType.EExportQualac
                AddWorkingDate(GDeclaration.EWorkingDate.EWDNone)
                AddWorkingDate(GDeclaration.EWorkingDate.EWDInsertDate)
                AddWorkingDate(GDeclaration.EWorkingDate.EWDUpdateDate)
                DefaultWorkingDate = GDeclaration.EWorkingDate.EWDNone

            Case GDeclaration.EExportType.EExportFasifacAvoir
                AddWorkingDate(GDeclaration.EWorkingDate.EWDNone)
                AddWorkingDate(GDeclaration.EWorkingDate.EWDInsertDate)
                AddWorkingDate(GDeclaration.EWorkingDate.EWDUpdateDate)
                DefaultWorkingDate = GDeclaration.EWorkingDate.EWDNone

            Case GDeclaration.EExportType.EExportSalaryJournal
                AddWorkingDate(GDeclaration.EWorkingDate.EWDNone)
                AddWorkingDate(GDeclaration.EWorkingDate.EWDInsertDate)
                AddWorkingDate(GDeclaration.EWorkingDate.EWDEncashDate)
                DefaultWorkingDate = GDeclaration.EWorkingDate.EWDNone

            Case GDeclaration.EExportType.EExportDisplacementJournal
                AddWorkingDate(GDeclaration.EWorkingDate.EWDNone)
                AddWorkingDate(GDeclaration.EWorkingDate.EWDOperationDate)
                DefaultWorkingDate = GDeclaration.EWorkingDate.EWDNone

            Case Else
                AddWorkingDate(GDeclaration.EWorkingDate.EWDNone)
                DefaultWorkingDate = GDeclaration.EWorkingDate.EWDNone
        End Select

        ' With a single choice there is nothing to pick, so the combo is disabled and shown in the
        ' control colour.
        GcmbWorkingDate.Enabled = (GcmbWorkingDate.Items.Count > 1)
        GcmbWorkingDate.BackColor = System.Drawing.ColorTranslator.FromOle(IIf(GcmbWorkingDate.Enabled, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))
        ' When only one item exists, its own value becomes the default; for an unlisted type that
        ' single item is None.
        Me.DefaultWorkingDate = IIf(GcmbWorkingDate.Items.Count = 1, VB6.GetItemData(GcmbWorkingDate, 0), DefaultWorkingDate)

    End Sub

    ''' <summary>
    ''' Items are appended in call order, so the order of the AddWorkingDate calls is the order the
    ''' user sees.
    ''' </summary>
    Private Sub AddWorkingDate(ByRef WD As GDeclaration.EWorkingDate)
        
        ' The caption is the working date message of the enum value. The value itself is
        ' kept as item data and is read back with GetItemData.
        GcmbWorkingDate.Items.Add(New VB6.ListBoxItem(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDWorkingDate, CShort(WD)), WD))

    End Sub

    ''' <summary>
    ''' Selects the first item whose item data equals Item. If no item matches, the selection is
    ''' left unchanged, which after a refill leaves no working date selected and OK disabled.
    ''' </summary>
    Private Sub SelectWorkingDateItem(ByRef Item As GDeclaration.EWorkingDate)
        
        Dim i As Short
        For i = 0 To GcmbWorkingDate.Items.Count - 1
            If VB6.GetItemData(GcmbWorkingDate, i) = Item Then
                GcmbWorkingDate.SelectedIndex = i
                Exit For
            End If
        Next i

    End Sub

    ''' <summary>
    ''' The type is bound before loadGcmbWorkingDate and loadGSelLine because both read
    ''' GcmbTypeExp.BoundText. The line and limit codes are assigned only after the selectors'
    ''' queries are set.
    ''' </summary>
    Private Sub LoadLists()

        lblCodeValue.Text = TableExp.Code.Value
        txtLabel.Text = TableExp.Label.Value
        GcmbTypeExp.BoundText = TableExp.TypeExp

        loadGcmbWorkingDate()

        loadGSelLimit()
        loadGSelLine()

        GSelLine.Code = TableExp.Line_Code.Value
        GSelLimit.Code = TableExp.Limit_Code.Value

    End Sub

    ''' <summary>
    ''' VB's And evaluates both sides, so IsFieldValid runs for every field even after one fails.
    ''' Code and type are required only when creating, the label and a working date always.
    ''' </summary>
    Private Sub UpdateContext()
        Dim Valid As Boolean
        Dim EnableLimit As Boolean

        If frmLoaded Then
            Valid = True
            Valid = Valid And UpgradeSupport.GUIGUIGlobal_definst.GU.IsFieldValid(Not (GCreate And mskCode.Text = ""), lblCode)
            Valid = Valid And UpgradeSupport.GUIGUIGlobal_definst.GU.IsFieldValid(txtLabel.Text <> "", lblLabel)
            Valid = Valid And UpgradeSupport.GUIGUIGlobal_definst.GU.IsFieldValid(Not (GCreate And GcmbTypeExp.BoundText = ""), lblTypeExp)
            Valid = Valid And UpgradeSupport.GUIGUIGlobal_definst.GU.IsFieldValid(Not (GcmbWorkingDate.SelectedIndex = -1), lblWorkingDate)
            cmdOK.Enabled = Valid And AllowUpd

            'If worker IS Nothing then don't use GLimit
            EnableLimit = AllowUpd And GcmbTypeExp.BoundText <> "" And Not worker Is Nothing
            ' IsLimitAllowed is called only when a type and a worker exist, which the separate If
            ' guarantees.
            If EnableLimit Then
                EnableLimit = worker.IsLimitAllowed(CType(GcmbTypeExp.BoundText, GDeclaration.EExportType))
            End If
            ' A limit that is not allowed is cleared, so saving then writes an empty Limit_Code.
            If Not EnableLimit Then
                GSelLimit.Code = ""
            End If

            GSelLimit.Enabled = EnableLimit
            GSelLine.Enabled = AllowUpd And GcmbTypeExp.BoundText <> ""


            ' With no working date selected, the offset controls keep their previous state.
            If GcmbWorkingDate.SelectedIndex <> -1 Then
                updOffset.Enabled = VB6.GetItemData(GcmbWorkingDate, GcmbWorkingDate.SelectedIndex) <> GDeclaration.EWorkingDate.EWDNone
                GNumOffset.GEnabled = VB6.GetItemData(GcmbWorkingDate, GcmbWorkingDate.SelectedIndex) <> GDeclaration.EWorkingDate.EWDNone
                GNumOffset.BackColor = System.Drawing.ColorTranslator.FromOle(IIf(GNumOffset.GEnabled, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Only works in create mode with a type chosen. The queries are reloaded before the working
    ''' dates, the default is selected once it is known, and the old line is cleared because it
    ''' belonged to the previous type.
    ''' </summary>
    Private Sub GcmbTypeExp_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GcmbTypeExp.Change
        If GCreate And GcmbTypeExp.BoundText <> "" Then

            'reload all limits and lines as options are dependancy of typeexp
            loadGSelLimit()
            loadGSelLine()

            'reload workingdates as critaria change
            loadGcmbWorkingDate()

            ' Changing the selection raises SelectedIndexChanged, which runs UpdateContext with
            ' the old worker; the call below repeats it after the new worker is fetched.
            SelectWorkingDateItem(DefaultWorkingDate)

            GSelLine.Code = ""

            GGlobal.GetWorker(CType(GcmbTypeExp.BoundText, GDeclaration.EExportType), worker)

            UpdateContext()
            Modify = True
        End If
    End Sub

    Private Sub GcmbHealLineType_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GcmbHealLineType.Change
        Modify = True
    End Sub

    Private Sub GSelLine_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GSelLine.Change
        Modify = True
    End Sub

    Private Sub GSelLimit_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GSelLimit.Change
        Modify = True
    End Sub

    ''' <summary>
    ''' Opens the detail of the selected limit. The cursor is restored before any error is shown
    ''' when Find fails.
    ''' </summary>
    Private Sub GSelLimit_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GSelLimit.DblClick
        Dim oLimit As New GLimit
        Dim lngRet As Boolean


        If GSelLimit.Code <> "" Then
            Me.Cursor = Cursors.WaitCursor
            oLimit.Code.Value = GSelLimit.Code
            lngRet = oLimit.Find(GGlobal.GGEXPI.Company.Code, oLimit.Code)
            If lngRet Then
                oLimit.Show(Me)
            End If
            Me.Cursor = Cursors.Default

            If Not lngRet Then
                GUI.GErrorMessage.Display(GGlobal.GGEXPI.Error, True, "", "", Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the limit double-click, for the selected line.
    ''' </summary>
    Private Sub GSelLine_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GSelLine.DblClick
        Dim oLine As New GLine
        Dim lngRet As Boolean

        If GSelLine.Code <> "" Then
            Me.Cursor = Cursors.WaitCursor
            oLine.Code.Value = GSelLine.Code
            lngRet = oLine.Find(GGlobal.GGEXPI.Company.Code, oLine.Code)
            If lngRet Then
                oLine.Show(Me)
            End If
            Me.Cursor = Cursors.Default

            If Not lngRet Then
                GUI.GErrorMessage.Display(GGlobal.GGEXPI.Error, True, "", "", Nothing)
            End If
        End If
    End Sub

    Private Sub mskCode_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskCode.Change
        UpdateContext()
        Modify = True
    End Sub

    Private Sub txtEndSectionTag_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEndSectionTag.TextChanged
        Modify = True
    End Sub

    Private Sub txtLabel_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtLabel.TextChanged
        UpdateContext()
        Modify = True
    End Sub

    Private Sub GNumOffset_Change(ByVal eventSender As System.Object, ByVal eventArgs As GXNumeric.GNumeric.ChangeEventArgs) Handles GNumOffset.Change
        Modify = True
    End Sub


    ''' <summary>
    ''' Codes and labels are trimmed, and SLabel reads as the code followed by a space and the
    ''' label; only limits of the current company are listed.
    ''' </summary>
    Private Sub loadGSelLimit()
        Dim sSQL As String

        sSQL = "SELECT ltrim(rtrim(Code)) as SCode, ltrim(rtrim(Code)) + ' ' + ltrim(rtrim(Label)) as SLabel"
        sSQL = sSQL & " FROM Limit WHERE CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal

        GSelLimit.DSN = GGlobal.GGEXPI.DSN
        GSelLimit.SQL = sSQL
        GSelLimit.CodeField = "SCode"
        GSelLimit.LabelField = "SLabel"

    End Sub

    ''' <summary>
    ''' The query also filters on the current export type, so it must be rebuilt whenever the type
    ''' changes.
    ''' </summary>
    Private Sub loadGSelLine()
        Dim sSQL As String

        sSQL = "SELECT ltrim(rtrim(Code)) as SCode, ltrim(rtrim(Code)) + ' ' + ltrim(rtrim(Label)) as SLabel"
        sSQL = sSQL & " FROM Line WHERE CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal
        sSQL = sSQL & " AND TypeExp=" & GcmbTypeExp.BoundText

        GSelLine.DSN = GGlobal.GGEXPI.DSN
        GSelLine.SQL = sSQL
        GSelLine.CodeField = "SCode"
        GSelLine.LabelField = "SLabel"

    End Sub
    Private Sub txtStartSectionTag_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtStartSectionTag.TextChanged
        Modify = True
    End Sub

    ''' <summary>
    ''' The direction is inverted: a new scroll value below the current one adds 1, so with an
    ''' offset of 3 it becomes 4, and a higher value subtracts 1.
    ''' </summary>
    Private Sub updOffset_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles updOffset.Scroll
        If e.NewValue < updOffset.Value Then
            GNumOffset.Text = CDbl(GNumOffset.Text) + 1
        ElseIf e.NewValue > updOffset.Value Then
            GNumOffset.Text = CDbl(GNumOffset.Text) - 1
        End If
    End Sub
    ''' <summary>
    ''' Asks only when there are edits and the user may update; answering No cancels the close and
    ''' keeps the form open.
    ''' </summary>
    Private Sub frmTableExp_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Modify And AllowUpd Then
            If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EQuestionYesNo) = MsgBoxResult.No Then
                e.Cancel = True
                Exit Sub
            End If
        End If

        '**** UGLY because RELEASE is called twice otherwize GSelLimit is generating an EXCEPTION in GConnect Command0
        On Error Resume Next
        TableExp = Nothing
        ' With On Error Resume Next, a failure while closing one connection still lets the
        ' remaining connections be closed.
        GcmbTypeExp.GConnectClose()
        GcmbHealLineType.GConnectClose()
        GSelLimit.GConnectClose()
        GSelLine.GConnectClose()
    End Sub
End Class
