' Provides a dialog that edits one export column definition held in ColExp, for the export type in
' TypeExp. Load sets up the combos, copies the column's fields into the controls, and then calls
' UpdateContext. UpdateContext shows, hides or enables controls based on the current reference
' info, the late-function sign flag and what the worker allows for TypeExp. The change handlers
' set Modify. OK writes every control back into ColExp only when Modify or GCreate is set, and
' closing with Modify still set asks a yes/no question. ColExp and TypeExp must be set before the
' form loads, because Load and LoadMessage read both.
Imports VB = Microsoft.VisualBasic
Imports GXECombo
Imports GXSelector
Imports GXNumeric
Imports GGCLient
Imports GUI.GMessageBox
Imports GUI.GErrorMessage
Imports GUI.GDeclaration

Imports GBasic
Imports GData
Imports GCard
Imports System.ComponentModel

Friend Class frmColExp
	Inherits System.Windows.Forms.Form
	
	'Column Definition
	Public ColExp As GColExp 
	
	'Type of form
	Public TypeExp As EExportType 
	''' <summary>
	''' Set to True by the change handlers. It is cleared at the end of Load, because the
	''' programmatic control assignments there raise those handlers. OK also clears it before
	''' closing, so Closing does not prompt after a save.
	''' </summary>
	Private Modify As Boolean
	
	'Define if the column is created or modify
	Private GCreate As Boolean
    ''' <summary>
    ''' Working reference info for the column. Load fills it through Find with the stored code, the
    ''' selection dialog is given it, and OK assigns it to ColExp.RefInfo. Its Code, IsNumeric and
    ''' Translatable values drive UpdateContext and the translation filter.
    ''' </summary>
    Private RefInfo As New GRefInfo
	''' <summary>
	''' True when the late function is the sign function. It makes the translation selector visible,
	''' and it filters translations by ERISign instead of by the reference info's code.
	''' </summary>
	Private IsLateFunctionSign As Boolean
    ''' <summary>
    ''' Obtained from GetWorker for TypeExp at the start of Load. UpdateContext asks it whether
    ''' operation, late and early functions, and balancing are allowed, so it must exist before the
    ''' first UpdateContext call.
    ''' </summary>
    Private worker As GWTInterface
    ''' <summary>
    ''' Indexes of the captions in the frmColExp message domain. Values are implicit from ETitle =
    ''' 0, so the order of members fixes which message each control gets.
    ''' </summary>
    Private Enum EfrmColExp
        ETitle = 0
        EcmdOK
        EcmdCancel
        ElblRefInfo
		ElblOperation
        ElblTranslation
        ElblValue
        EchkAllowEmpty
        EchkAllowZero
        ElblNumCounter
        ElblSizeMin
        ElblSizeMax
        ElblFormat
        EchkVisible
        ElblSort
        ElblComment
        EchkBalancing
    End Enum

	''' <summary>
	''' Fills every caption from the message table. The title has the column's NumOrder appended
	''' after " n°", so ColExp must already be set.
	''' </summary>
	Private Sub LoadMessage()
        Me.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmColExp, EfrmColExp.ETitle) & " n°" & ColExp.NumOrder
        Me.cmdOK.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmColExp, EfrmColExp.EcmdOK)
        Me.cmdCancel.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmColExp, EfrmColExp.EcmdCancel)
        Me.lblRefInfo.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmColExp, EfrmColExp.ElblRefInfo)
        Me.lblOperation.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmColExp, EfrmColExp.ElblOperation)
        Me.lblTranslation.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmColExp, EfrmColExp.ElblTranslation)
        Me.lblValue.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmColExp, EfrmColExp.ElblValue)
        Me.lblSizeMin.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmColExp, EfrmColExp.ElblSizeMin)
        Me.lblSizeMax.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmColExp, EfrmColExp.ElblSizeMax)
        Me.lblFormat.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmColExp, EfrmColExp.ElblFormat)
        Me.lblSort.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmColExp, EfrmColExp.ElblSort)
        Me.lblComment.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmColExp, EfrmColExp.ElblComment)
        Me.chkVisible.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmColExp, EfrmColExp.EchkVisible)
        Me.chkAllowEmpty.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmColExp, EfrmColExp.EchkAllowEmpty)
        Me.chkAllowZero.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmColExp, EfrmColExp.EchkAllowZero)
        Me.lblNumCounter.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmColExp, EfrmColExp.ElblNumCounter)
        Me.chkBalancingGroup.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmColExp, EfrmColExp.EchkBalancing)
    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Copies the controls into ColExp only when something changed or the column is new. Otherwise
    ''' ColExp is left untouched and the form just closes.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        If (Me.Modify Or GCreate) Then
            ColExp.modified = True
            ColExp.companyCode.Value = GGexpi.Company.Code.Value
            ColExp.val.Value = VBToCrlf(mskValue.Text)
            ColExp.RefInfo_Code = CType(RefInfo.Code, ERefInfoCode)
            ColExp.translation_Code.Value = GSelTranslation.Code
            ColExp.visible.Value = (Me.chkVisible.CheckState = System.Windows.Forms.CheckState.Checked)
            ' An empty BoundText maps to the None member. Any other text is passed through CInt,
            ' so the combos' bound values are the numeric enum values. The same rule applies to
            ' the three combos below.
            ColExp.Sort = CType(CInt(VB.IIf(GcmbSort.BoundText = "", ESort.ESNone, GcmbSort.BoundText)), ESort)
            ColExp.Operation = CType(CInt(VB.IIf(GcmbOperation.BoundText = "", EOperation.EONone, GcmbOperation.BoundText)), EOperation)
            ColExp.LateFunction = CType(CInt(VB.IIf(GcmbLateFunction.BoundText = "", ELateFunction.ELFNone, GcmbLateFunction.BoundText)), ELateFunction)
            ColExp.EarlyFunction = CType(CInt(VB.IIf(GcmbEarlyFunction.BoundText = "", EEarlyFunction.EEFNone, GcmbEarlyFunction.BoundText)), EEarlyFunction)
            ColExp.FormatCol.Value = Me.txtFormatCol.Text
            ColExp.comment.Value = Me.txtComment.Text
            ColExp.AllowEmpty.Value = (Me.chkAllowEmpty.CheckState = System.Windows.Forms.CheckState.Checked)
            ' AllowZero is forced to True whenever a translation code is chosen, whatever the
            ' checkbox shows. This matches UpdateContext, which hides chkAllowZero in that case.
            ColExp.AllowZero.Value = (Me.chkAllowZero.CheckState = System.Windows.Forms.CheckState.Checked) OrElse Not String.IsNullOrEmpty(GSelTranslation.Code)
            ColExp.BalancingGroup.Value = (Me.chkBalancingGroup.CheckState = System.Windows.Forms.CheckState.Checked)
            ' An empty field becomes 0. Otherwise the text is converted to Byte, so only values
            ' from 0 to 255 convert, and a larger number such as 300 raises an overflow on
            ' conversion.
            ColExp.SizeMin = CType(VB.IIf(GnumSizeMin.Text = "", 0, GnumSizeMin.Text), Byte)
            ColExp.SizeMax = CType(VB.IIf(GnumSizeMax.Text = "", 0, GnumSizeMax.Text), Byte)
            ColExp.NumCounter_Code.Value = GSelNumCounter.Code
            ColExp.RefInfo = RefInfo
        End If
        ' Cleared so that the Closing handler, raised by Close, does not ask the yes/no question
        ' after the values were saved.
        Modify = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Fetches the reference infos permitted for TypeExp and lets the user pick one in
    ''' frmRefInfoList. The label is then read back from RefInfo. Writing txtRefInfo.Text raises
    ''' txtRefInfo_TextChanged when the text differs, which clears the translation code.
    ''' </summary>
    Private Sub cmdSelectRefInfo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSelectRefInfo.Click
        Dim TabRefInfos As New GCollectionGRefInfo
        Dim Frm As New frmRefInfoList
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        GGlobal.MRefInfo.GetListFromTypeExp(TypeExp, TabRefInfos)

        Frm.RefInfo = RefInfo
        Frm.AlphaRefInfos = TabRefInfos

        Frm.ShowDialog()
        Me.txtRefInfo.Text = RefInfo.Label
        ' The late and early function combos are shown only for numeric reference infos, so their
        ' values are emptied when the new info is not numeric. OK then stores ELFNone and EEFNone.
        If Not RefInfo.IsNumeric Then
            Me.GcmbLateFunction.BoundText = ""
            Me.GcmbEarlyFunction.BoundText = ""
        End If
        UpdateContext()
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Order matters here. The worker and the combo sources come first, then the reference info
    ''' lookup, then the control values, then the captions, and finally UpdateContext with a reset
    ''' of Modify.
    ''' </summary>
    Private Sub frmColExp_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim Res As Boolean
        GetWorker(TypeExp, worker)
			
        loadGcmbEarlyFunction()
        loadGcmbLateFunction()
        loadGcmbOperation()
        loadGcmbSort()
			
			
        'At the initialisation, the process hashtables
        'are loaded with them of RefInfo object
			
        Res = RefInfo.Find(ColExp.RefInfo_Code)
		
        ' Taken from the stored column before any control is filled, so the translation filter and
        ' UpdateContext see the saved late function.
        IsLateFunctionSign = (ColExp.LateFunction = ELateFunction.ELFSign)
			
        'OK, now, we load the information the concern the column modify or create
        'RefInfo, AllowEmpty, Visible, etc etc etc
        txtRefInfo.Text = GGlobal.MMessage.FindMessage(EGGEXPDomain.EGGEXPDRefInfo, ColExp.RefInfo_Code)
        ' The label comes from the message table for the stored code rather than from Find. It is
        ' copied into RefInfo so later reads of RefInfo.Label agree with the text box.
        RefInfo.Label = txtRefInfo.Text
        GcmbOperation.BoundText = ColExp.Operation
        GcmbLateFunction.BoundText = ColExp.LateFunction
        GcmbEarlyFunction.BoundText = ColExp.EarlyFunction
        GcmbSort.BoundText = ColExp.Sort
        chkVisible.CheckState = VB.IIf(ColExp.Visible.Value, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
        chkAllowEmpty.CheckState = VB.IIf(ColExp.AllowEmpty.Value, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
        chkAllowZero.CheckState = VB.IIf(ColExp.AllowZero.Value, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
        chkBalancingGroup.CheckState = VB.IIf(ColExp.BalancingGroup.Value, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
        mskValue.Text = CrlfToVB(ColExp.val.Value)
        ' This must come after txtRefInfo.Text is set. That assignment raises
        ' txtRefInfo_TextChanged, which clears the translation code, and setting it here restores
        ' the stored one. The same applies to the counter code below when the reference info is
        ' the numbering counter.
        GSelTranslation.Code = ColExp.translation_Code.Value
        txtFormatCol.Text = ColExp.FormatCol.Value
        GnumSizeMax.Text = ColExp.SizeMax
        GnumSizeMin.Text = ColExp.SizeMin
        txtComment.Text = ColExp.comment.Value
        GSelNumCounter.Code = ColExp.NumCounter_Code.Value
			
			
        LoadMessage()
        ColExp.modified = False
			
        ' A column whose company code is empty is treated as new. For a new column, OK saves the
        ' controls even when nothing was edited.
        GCreate = (ColExp.companyCode.Value = "")
			
        UpdateContext()
			
        ' The assignments above raise the change handlers, which set Modify. Resetting it here
        ' means only the user's own edits count as changes.
        Modify = False
			
    End Sub

    Private Sub GcmbData_Change()
        Modify = True
    End Sub

    Private Sub GcmbEarlyFunction_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GcmbEarlyFunction.Change
        Modify = True
    End Sub

    Private Sub GcmbOperation_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GcmbOperation.Change
        Modify = True
    End Sub

    ''' <summary>
    ''' Besides marking a change, this handler recomputes the sign flag from the combo. It then
    ''' reloads or clears the translation selector, because the translation filter depends on that
    ''' flag.
    ''' </summary>
    Private Sub GcmbLateFunction_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GcmbLateFunction.Change
        Modify = True

        ' Only the sign function counts here. Empty or any other value clears the flag, and with it
        ' the translation code below.
        IsLateFunctionSign = (GcmbLateFunction.BoundText <> "")
        If IsLateFunctionSign Then
            IsLateFunctionSign = (GcmbLateFunction.BoundText = CStr(ELateFunction.ELFSign))
        End If
			
        ' For the sign function, the translation list is rebuilt to show sign translations. For
        ' any other function the code is emptied, so a translation chosen for the sign does not
        ' stay.
        If IsLateFunctionSign Then
            loadGSelTranslation()
        Else
            GSelTranslation.Code = ""
        End If
        UpdateContext()
    End Sub

    ''' <summary>
    ''' frmNumCounterList writes the picked code into CodeSelected. An empty value means nothing was
    ''' picked, and the current counter code is kept. The selector's source is reloaded before the
    ''' code is assigned.
    ''' </summary>
    Private Sub GSelNumCounter_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GSelNumCounter.ButtonClick
        Dim NumCounter As New GNumCounter
        Dim CodeSelected As New GBString
        Dim Frm As New frmNumCounterList

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        Frm.CodeSelected = CodeSelected
        Frm.GSelect = True
        Frm.ShowDialog()

        loadGSelNumCounter()
        If CodeSelected.Value <> "" Then
            GSelNumCounter.Code = VB.Trim(CodeSelected.Value)
        End If

        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' UpdateContext is needed here because OK stays disabled for the numbering counter reference
    ''' info until a counter code is set.
    ''' </summary>
    Private Sub GSelNumCounter_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GSelNumCounter.Change
        Modify = True

        UpdateContext()
    End Sub

    ''' <summary>
    ''' Opens the translation list in selection mode. Its filter uses the same rule as
    ''' loadGSelTranslation: ERISign while the sign function is chosen, otherwise the reference
    ''' info's code.
    ''' </summary>
    Private Sub GSelTranslation_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GSelTranslation.ButtonClick
        Dim Translation As New GTranslation
        Dim CodeSelected As New GBString
        Dim Frm As New frmTranslationList

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Frm.CodeSelected = CodeSelected
        Frm.FilterRefInfo = VB.IIf(IsLateFunctionSign, ERefInfoCode.ERISign, RefInfo.Code)
        Frm.GSelect = True
        Frm.ShowDialog()

		loadGSelTranslation()
		If CodeSelected.Value <> "" Then
			GSelTranslation.Code = VB.Trim(CodeSelected.Value)
		End If

		Me.Cursor = System.Windows.Forms.Cursors.Default
	End Sub
    ''' <summary>
    ''' UpdateContext is needed here because chkAllowZero is shown only while no translation code is
    ''' set.
    ''' </summary>
    Private Sub GSelTranslation_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GSelTranslation.Change
        Modify = True

        UpdateContext()
    End Sub

    ''' <summary>
    ''' Opens the chosen translation record for the current company. If Find fails, the error held
    ''' in GGexpi.Error is displayed. Nothing happens when no code is set.
    ''' </summary>
    Private Sub GSelTranslation_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GSelTranslation.DblClick
        Dim Translation As New GTranslation
        Dim Res As Boolean
        Dim CodeTr As New GBString

        If GSelTranslation.Code <> "" Then
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            CodeTr.Value = GSelTranslation.Code
            Res = Translation.Find(GGexpi.Company.Code, CodeTr)
            If Res Then
                Translation.Show()
            End If

            Me.Cursor = System.Windows.Forms.Cursors.Default

            If Not Res Then
                GUI.GErrorMessage.Display(GGexpi.Error, True, "", "", Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the translation double-click: find the counter by company and code, show it,
    ''' or display GGexpi.Error.
    ''' </summary>
    Private Sub GSelNumCounter_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GSelNumCounter.DblClick
        Dim NumCounter As New GNumCounter
        Dim Res As Boolean
        Dim CodeNC As New GBString

        If GSelNumCounter.Code <> "" Then
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            CodeNC.Value = GSelNumCounter.Code
            Res = NumCounter.Find(GGexpi.Company.Code, CodeNC)
            If Res Then
                NumCounter.Show(False)
            End If

            Me.Cursor = System.Windows.Forms.Cursors.Default

            If Not Res Then
                GUI.GErrorMessage.Display(GGexpi.Error, True, "", "", Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs both when the user picks a reference info and when Load sets the label. An amount with
    ''' an operation and no format gets a default format here.
    ''' </summary>
    Private Sub txtRefInfo_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtRefInfo.TextChanged
        Modify = True
        If GcmbOperation.BoundText <> "" Then
            ' When an operation is chosen and no format is set, an amount gets "#0.00" as its
            ' default format.
            If txtFormatCol.Text = "" And RefInfo.DataType = GDeclaration.EDataType.EDTAmount Then
                txtFormatCol.Text = "#0.00"
            End If
        End If

        ' The translation list is filtered by the reference info code, so a code chosen for the
        ' previous info is dropped and the list rebuilt.
        GSelTranslation.Code = ""
        loadGSelTranslation()

        ' For the numbering counter reference info, the counter takes the place of the value field,
        ' as set up in UpdateContext. A counter picked for the previous info is cleared.
        If RefInfo.Code = ERefInfoCode.ERINumCounter Then
            GSelNumCounter.Code = ""
            loadGSelNumCounter()
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking the text box behaves like the selection button, but only while that button
    ''' is enabled.
    ''' </summary>
    Private Sub txtRefInfo_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtRefInfo.DoubleClick
        If cmdSelectRefInfo.Enabled Then
            Call cmdSelectRefInfo_Click(cmdSelectRefInfo, New System.EventArgs())
        End If
    End Sub

    Private Sub GcmbSort_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GcmbSort.Change
        Modify = True
    End Sub

    Private Sub chkVisible_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkVisible.CheckStateChanged
        Modify = True
    End Sub

    Private Sub GnumSizeMax_Change(ByVal eventSender As System.Object, ByVal eventArgs As GXNumeric.GNumeric.ChangeEventArgs) Handles GnumSizeMax.Change
        Modify = True
    End Sub

    Private Sub GnumSizeMin_Change(ByVal eventSender As System.Object, ByVal eventArgs As GXNumeric.GNumeric.ChangeEventArgs) Handles GnumSizeMin.Change
        Modify = True
    End Sub

    Private Sub mskValue_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Modify = True
    End Sub

    Private Sub txtComment_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtComment.TextChanged
        Modify = True
    End Sub

    Private Sub txtFormatCol_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtFormatCol.TextChanged
        Modify = True
    End Sub

    Private Sub chkAllowEmpty_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkAllowEmpty.CheckStateChanged
        Modify = True
    End Sub

    Private Sub chkAllowZero_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkAllowZero.CheckStateChanged
        Modify = True
    End Sub

    Private Sub chkBalancingGroup_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkBalancingGroup.CheckStateChanged
        Modify = True
    End Sub

    Private Sub mskValue_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mskValue.TextChanged
        Modify = True
    End Sub

    ''' <summary>
    ''' Points the counter selector at the counters of the current company. Code is trimmed, and the
    ''' shown label is the code followed by a space and the label. The company condition is the text
    ''' that VBtoSQLEgal appends after CompanyCode.
    ''' </summary>
    Private Sub loadGSelNumCounter()
        Dim SSql As String

        SSql = "SELECT ltrim(rtrim(Code)) as SCode, ltrim(rtrim(Code)) + ' ' + ltrim(rtrim(Label)) as SLabel"
        SSql += " FROM NumCounter WHERE CompanyCode" & GGexpi.Company.Code.VBtoSQLEgal

        GSelNumCounter.DSN = GGexpi.DSN
        GSelNumCounter.SQL = SSql
        GSelNumCounter.CodeField = "SCode"
        GSelNumCounter.LabelField = "SLabel"
    End Sub

    ''' <summary>
    ''' Builds the translation selector source in the same shape as the counter one. It adds a
    ''' filter on RefInfo_Code, which is ERISign while the sign function is chosen and the reference
    ''' info's code otherwise.
    ''' </summary>
    Private Sub loadGSelTranslation()
        Dim SSql As String

        SSql = "SELECT ltrim(rtrim(Code)) as SCode, ltrim(rtrim(Code)) + ' ' + ltrim(rtrim(Label)) as SLabel"
        SSql += " FROM Translation WHERE CompanyCode" & GGexpi.Company.Code.VBtoSQLEgal
        SSql = SSql & " AND RefInfo_Code=" & VB.IIf(IsLateFunctionSign, ERefInfoCode.ERISign, RefInfo.Code)

        GSelTranslation.DSN = GGexpi.DSN
        GSelTranslation.SQL = SSql
        GSelTranslation.CodeField = "SCode"
        GSelTranslation.LabelField = "SLabel"
    End Sub

    ''' <summary>
    ''' Each function combo reads its entries from the message source, in the current language, for
    ''' its own domain. The three loaders below follow the same pattern.
    ''' </summary>
    Private Sub loadGcmbOperation()
        GcmbOperation.DatabaseName = GGexpi.MMessage.Source
        GcmbOperation.Language = GBasicGBGlobal_definst.GB.Language
        GcmbOperation.Domain = CStr(EGGEXPDomain.EGGEXPDOperation)
    End Sub

    Private Sub loadGcmbSort()
        GcmbSort.DatabaseName = GGexpi.MMessage.Source
        GcmbSort.Language = GBasicGBGlobal_definst.GB.Language
        GcmbSort.Domain = CStr(EGGEXPDomain.EGGEXPDSort)
    End Sub

    Private Sub loadGcmbLateFunction()
        GcmbLateFunction.DatabaseName = GGexpi.MMessage.Source
        GcmbLateFunction.Language = GBasicGBGlobal_definst.GB.Language
        GcmbLateFunction.Domain = CStr(EGGEXPDomain.EGGEXPDLateFunction)
    End Sub

    Private Sub loadGcmbEarlyFunction()
        GcmbEarlyFunction.DatabaseName = GGexpi.MMessage.Source
        GcmbEarlyFunction.Language = GBasicGBGlobal_definst.GB.Language
        GcmbEarlyFunction.Domain = CStr(EGGEXPDomain.EGGEXPDEarlyFunction)
    End Sub

    ''' <summary>
    ''' Recomputes enabled and visible states from RefInfo, IsLateFunctionSign, the chosen codes and
    ''' the worker's rules. It is called after every change that affects them.
    ''' </summary>
    Private Sub UpdateContext()
        ' OK stays disabled while the reference info is the numbering counter and no counter is
        ' chosen.
        ' lblNumCounter is the field passed to IsFieldValid.
        cmdOK.Enabled = GUIGUIGlobal_definst.GU.IsFieldValid((RefInfo.Code <> ERefInfoCode.ERINumCounter) Or (GSelNumCounter.Code <> ""), Me.lblNumCounter)
        ' Translation controls appear either when the reference info is translatable or when the
        ' sign function is chosen.
        GSelTranslation.Enabled = RefInfo.Translatable Or IsLateFunctionSign
        GSelTranslation.Visible = RefInfo.Translatable Or IsLateFunctionSign
        lblTranslation.Visible = RefInfo.Translatable Or IsLateFunctionSign
        GcmbOperation.Visible = worker.IsOperationAllowed(TypeExp)
        ' For the numbering counter reference info, the counter selector replaces the value field.
        ' The two pairs of controls are never visible together.
        mskValue.Visible = RefInfo.Code <> ERefInfoCode.ERINumCounter
        lblValue.Visible = RefInfo.Code <> ERefInfoCode.ERINumCounter
        GSelNumCounter.Visible = RefInfo.Code = ERefInfoCode.ERINumCounter
        lblNumCounter.Visible = RefInfo.Code = ERefInfoCode.ERINumCounter
        ' Zero handling is offered only for numeric reference infos without a translation. OK
        ' forces AllowZero to True when a translation is chosen.
        chkAllowZero.Visible = RefInfo.IsNumeric AndAlso String.IsNullOrEmpty(GSelTranslation.Code)
        GcmbLateFunction.Visible = RefInfo.IsNumeric And worker.IsLateFunctionAllowed(TypeExp)
        GcmbEarlyFunction.Visible = RefInfo.IsNumeric And worker.IsEarlyFunctionAllowed(TypeExp)
        chkBalancingGroup.Visible = worker.IsBalancingAllowed(TypeExp)
        ' The operation label and panel are hidden when the operation combo and both function
        ' combos are all hidden.
        lblOperation.Visible = GcmbOperation.Visible Or GcmbEarlyFunction.Visible Or GcmbLateFunction.Visible
        FlowLayoutPanelOperation.Visible = GcmbOperation.Visible Or GcmbEarlyFunction.Visible Or GcmbLateFunction.Visible
    End Sub
    ''' <summary>
    ''' With unsaved changes, the user is asked a yes/no question. Answering No cancels the close
    ''' and leaves the form as it was. Otherwise the form drops its references and closes the
    ''' controls' connections.
    ''' </summary>
    Private Sub frmColExp_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        If Modify Then
            If GUI.GMessageBox.Display(ETypeMessageBox.eYesNo) = MsgBoxResult.No Then
                e.Cancel = True
                Return
            End If
        End If

        ColExp = Nothing
        RefInfo = Nothing

        ' Each connection close is attempted even if an earlier one raises an error, so one
        ' failure does not leave the remaining connections open.
        On Error Resume Next
        GSelTranslation.GConnectClose()
        GSelNumCounter.GConnectClose()
        GcmbOperation.GConnectClose()
        GcmbSort.GConnectClose()
        GcmbLateFunction.GConnectClose()
        GcmbEarlyFunction.GConnectClose()
    End Sub
End Class
