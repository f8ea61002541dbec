' A dialog that edits the GLimitCriteria in LimitCriteria, which must be set before the form is
' shown, as a criterion, a comparison and a value. Load fills both lists, selects the stored
' criterion and then restores the comparison and value. Each later edit sets Modified. The value
' is held by GNumVal, txtVal or BoundVal depending on the criterion's data type, and GetVal and
' SetVal pick the matching holder. Only OK writes the edits back into LimitCriteria; Cancel closes
' without writing.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Friend Class frmLimitCriteria
	Inherits System.Windows.Forms.Form
	
	Public LimitCriteria As GLimitCriteria
	
	Private BoundVal As String
	Private GCreate As Boolean
	
	Private Enum EfrmLimitCriteria
		ETitle = 0
		EcmdOK = 1
		EcmdCancel = 2
		ElblCriteria = 3
		ElblComparison = 4
		ElblVal = 5
	End Enum
	
	''' <summary>
	''' Selecting the criterion fires the change handler, which sets Modified. Resetting Modified
	''' afterwards means loading alone never counts as an edit.
	''' </summary>
	Private Sub frmLimitCriteria_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		LoadMessage()

		' True when the criterion has no company code yet.
		GCreate = LimitCriteria.CompanyCode.Value = ""
		
		loadGEComparison()
		loadCmbCriteria()
		
		SelectItem(LimitCriteria.Criteria)
		' This must follow SelectItem, because the criterion change handler resets the comparison
		' to equal and clears the value.
		GEComparison.BoundText = LimitCriteria.Comparison
		SetVal(LimitCriteria.Val.Value)
		
		LimitCriteria.Modified = False
		
		MinimumSize = Size
		UpdateContext()

	End Sub
	
	Private Sub LoadMessage()
		
		Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimitCriteria, EfrmLimitCriteria.ETitle)
		cmdOK.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimitCriteria, EfrmLimitCriteria.EcmdOK)
		cmdCancel.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimitCriteria, EfrmLimitCriteria.EcmdCancel)
		lblCriteria.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimitCriteria, EfrmLimitCriteria.ElblCriteria)
		lblComparison.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimitCriteria, EfrmLimitCriteria.ElblComparison)
		lblVal.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimitCriteria, EfrmLimitCriteria.ElblVal)
		
	End Sub
	
	Private Sub cmbCriteria_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbCriteria.SelectedIndexChanged
		LimitCriteria.Modified = True
		
		' Each criterion brings its own data type and allowed comparisons, so RefCriteria is
		' reloaded before the list and the value controls are refreshed.
		LimitCriteria.RefCriteria.Find(VB6.GetItemData(cmbCriteria, cmbCriteria.SelectedIndex))
		
		loadGEComparison()
		GEComparison.BoundText = CStr(GDeclaration.EComparison.ECEgal)
		BoundVal = ""
		UpdateContext()
		
		txtVal.Text = ""
		
		Select Case LimitCriteria.RefCriteria.DataType
			Case GDeclaration.EDataType.EDTAmount
				' Amounts use the main currency's format and start at "0", so GetVal is never
				' empty for an amount and OK stays enabled.
				GNumVal.ViewFormat = UpgradeSupport.GDataGDGlobal_definst.GD.MainCurrency.CFormat.Value
				GNumVal.Text = "0"
			Case GDeclaration.EDataType.EDTNum
				GNumVal.ViewFormat = ""
		End Select
		
	End Sub
	
	Private Sub GEComparison_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GEComparison.Change
		LimitCriteria.Modified = True
	End Sub
	
	Private Sub GNumVal_Change(ByVal eventSender As System.Object, ByVal eventArgs As GXNumeric.GNumeric.ChangeEventArgs) Handles GNumVal.Change
		LimitCriteria.Modified = True
		UpdateContext()
	End Sub
	
	Private Sub txtVal_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtVal.TextChanged
		LimitCriteria.Modified = True
		UpdateContext()
	End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		
		Close()
		
	End Sub
	
	
	''' <summary>
	''' OK needs a non-empty value. Boolean and date values can only be picked through cmdSelect, so
	''' their text box is read-only. Amounts use the numeric control, which also has no picker.
	''' </summary>
	Private Sub UpdateContext()
		
		cmdOK.Enabled = GetVal() <> ""
		txtVal.ReadOnly = LimitCriteria.RefCriteria.DataType = GDeclaration.EDataType.EDTBoolean Or LimitCriteria.RefCriteria.DataType = GDeclaration.EDataType.EDTDate
		txtVal.Visible = LimitCriteria.RefCriteria.DataType <> GDeclaration.EDataType.EDTAmount
		GNumVal.Visible = LimitCriteria.RefCriteria.DataType = GDeclaration.EDataType.EDTAmount
		cmdSelect.Visible = LimitCriteria.RefCriteria.DataType <> GDeclaration.EDataType.EDTAmount
		
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		LimitCriteria.CompanyCode.Value = GGlobal.GGEXPI.Company.Code.Value
		LimitCriteria.Criteria = VB6.GetItemData(cmbCriteria, cmbCriteria.SelectedIndex)
		LimitCriteria.Comparison = CShort(GEComparison.BoundText)
		LimitCriteria.Val.Value = GetVal()
		
		Close()
	End Sub
	
	Private Function GetVal() As String
		
		Select Case LimitCriteria.RefCriteria.DataType
			Case GDeclaration.EDataType.EDTAmount
				' Dates return the stored value in BoundVal, not the message shown in txtVal.
				GetVal = GNumVal.Text
			Case GDeclaration.EDataType.EDTDate
				GetVal = BoundVal
			Case Else
				GetVal = txtVal.Text
		End Select
		
	End Function
	
	Private Sub SetVal(ByRef Val As String)
		
		Select Case LimitCriteria.RefCriteria.DataType
			Case GDeclaration.EDataType.EDTAmount
				GNumVal.Text = Val
			Case GDeclaration.EDataType.EDTDate
				BoundVal = Val
				' A date value is kept whole in BoundVal. The text shown is the system limit message
				' whose code is the value from the 10th character on, so that part must be numeric
				' for CShort.
				txtVal.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDSystemLimit, CShort(Mid(Val, 10)))
			Case Else
				txtVal.Text = Val
		End Select
		
	End Sub
	
	Private Sub txtVal_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtVal.DoubleClick
		If cmdSelect.Enabled Then
			cmdSelect_Click(cmdSelect, New System.EventArgs())
		End If
	End Sub
	
	Private Sub cmdSelect_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSelect.Click
		' The picker gets a separate GLimitCriteria with a fresh GRefCriteria, so LimitCriteria
		' changes only through SetVal or txtVal below.
		Dim GLC As New GLimitCriteria
		Dim Ret As Boolean
		Dim frmVal As New frmValue
		
		GLC.RefCriteria = New GRefCriteria
		GLC.Val.Value = GetVal()
		
		Ret = GLC.RefCriteria.Find(VB6.GetItemData(cmbCriteria, cmbCriteria.SelectedIndex))
		If Ret Then
			frmVal.LimitCriteria = GLC
			frmVal.Text = VB6.GetItemString(cmbCriteria, cmbCriteria.SelectedIndex)
			
			frmVal.ShowDialog()
			
			If GLC.Val.Value <> "" Then
				' A value ending in a comma is extended rather than replaced, which builds a list.
				' For example, "A, " plus a picked "B" gives "A, B".
				If Microsoft.VisualBasic.Right(RTrim(txtVal.Text), 1) = "," Then
					txtVal.Text = txtVal.Text & GLC.Val.Value
				Else
					SetVal(GLC.Val.Value)
				End If
			End If
		End If
		' The dialog is disposed before any error is shown, and an error appears only when the
		' criterion lookup failed.
		frmVal.Dispose()
		
		If Not Ret Then
			GUI.GErrorMessage.Display(GGlobal.GGEXPI.Error, True, "", "", Nothing)
		End If
		
	End Sub
	
	Private Sub loadCmbCriteria()
		Dim Ret As Boolean
		Dim Msg As New GBasic.GMessage
		Dim RefInfo As New GRefInfo
		
		cmbCriteria.Items.Clear()
		
		Ret = GGlobal.MMessage.FindFirstMessage(GDeclaration.EGGEXPDomain.EGGEXPDRefCriteria, Msg)
		While Ret 
			' Each item shows the message text and keeps its message code as item data. SelectItem
			' and cmdOK_Click match on that code.
			cmbCriteria.Items.Add(New VB6.ListBoxItem(Msg.Message, Msg.Code))
			Ret = GGlobal.MMessage.FindNextMessage(Msg)
		End While
		
	End Sub
	
	Private Sub loadGEComparison()
		Dim Ret As Boolean
		Dim Limit As String = ""
		Dim Msg As New GBasic.GMessage
		
		GEComparison.EmptyAllowed = False
		Ret = GGlobal.MMessage.FindFirstMessage(GDeclaration.EGGEXPDomain.EGGEXPDComparison, Msg)
		While Ret 
			' ComparisonFlag is a bit mask and the comparison codes are its bits. For example,
			' flag 5 with codes 1, 2 and 4 keeps 1 and 4, giving "Code IN (1,4)". If no code
			' matches, the IN list is empty.
			If LimitCriteria.RefCriteria.ComparisonFlag And Msg.Code Then
				Limit = Limit & IIf(Limit = "", "", ",") & Msg.Code
			End If
			Ret = GGlobal.MMessage.FindNextMessage(Msg)
		End While
		
		GEComparison.CodeLimit = "Code IN (" & Limit & ")"
		GEComparison.DatabaseName = GGlobal.GGEXPI.MMessage.Source
		GEComparison.Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
		GEComparison.Domain = CStr(GDeclaration.EGGEXPDomain.EGGEXPDComparison)
		
	End Sub
	
	''' <summary>
	''' If no item carries the code, the selection is left as it was and the change handler does not
	''' run.
	''' </summary>
	Private Sub SelectItem(ByRef Criteria As Integer)
		Dim Index As Short
		
		For Index = 0 To cmbCriteria.Items.Count - 1
			If VB6.GetItemData(cmbCriteria, CInt(Index)) = Criteria Then
				cmbCriteria.SelectedIndex = Index
				Exit For
			End If
		Next Index
		
	End Sub
	
	Private Sub frmLimitCriteria_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		
		' Errors from closing the connection are ignored so closing the form always completes.
		On Error Resume Next
		
		GEComparison.GConnectClose()
		
	End Sub
End Class
