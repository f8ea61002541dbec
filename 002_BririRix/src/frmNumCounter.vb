' Shows a dialog that creates or edits the counter object the caller places in NumCounter before
' showing the form. Load decides between creating and editing by whether the counter's code is
' empty, fills the fields, and only then turns on validation. Most edit handlers set Modify and
' call UpdateContext, which enables OK from required fields, the update permission and numeric
' input. OK writes the fields back into NumCounter and adds or updates it. Closing asks for
' confirmation while changes are pending.
Option Strict Off
Option Explicit On

Friend Class frmNumCounter
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' When True on an existing counter, OK copies the values into NumCounter but skips Update.
	''' Closing resets it to False.
	''' </summary>
	Public RunningMode As Boolean
	Public NumCounter As GNumCounter
	
	''' <summary>
	''' True when the counter had an empty code at load. It makes a code required and selects AddNew
	''' over Update.
	''' </summary>
	Private GCreate As Boolean
	''' <summary>
	''' Set by the edit handlers and cleared after load and after a successful save. Closing prompts
	''' only while it is True.
	''' </summary>
	Private Modify As Boolean
	''' <summary>
	''' Cashier permission, read once at load. While it is False, UpdateContext keeps OK disabled.
	''' </summary>
	Private AllowUpd As Boolean
	
	' Setup variables
	Private frmLoaded As Boolean
	
	''' <summary>
	''' Message indexes within this form's domain. ETitle is 0 and EfraIdentification is 1, so the
	''' rest follow on: ElblCode is 2 and ElblExceeding is 10. Reordering the members changes which
	''' text each control shows.
	''' </summary>
	Private Enum EfrmNumCounter
		ETitle = 0
		EfraIdentification = 1
		ElblCode
		ElblLabel
		EcmdOK
		EcmdCancel
		
		ElblCurrentValue
		ElblEndValue
		ElblStepValue
		ENew
		ElblExceeding
	End Enum
	

	Private Sub LoadMessage()
		
		' Appends the counter's code to the title, or the "new" message when the code is empty.
		Me.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmNumCounter, CInt(EfrmNumCounter.ETitle)) & " - " & IIf(NumCounter.Code.Value = "", GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmNumCounter, EfrmNumCounter.ENew), NumCounter.Code.Value)
		
		cmdOK.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmNumCounter, EfrmNumCounter.EcmdOK)
		cmdCancel.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmNumCounter, EfrmNumCounter.EcmdCancel)
		lblLabel.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmNumCounter, EfrmNumCounter.ElblLabel)
		lblCode.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmNumCounter, EfrmNumCounter.ElblCode)
		
		lblCurrentValue.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmNumCounter, EfrmNumCounter.ElblCurrentValue)
		lblEndValue.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmNumCounter, EfrmNumCounter.ElblEndValue)
		lblStepValue.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmNumCounter, EfrmNumCounter.ElblStepValue)
		fraIdentification.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmNumCounter, EfrmNumCounter.EfraIdentification)
		
		lblExceeding.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmNumCounter, EfrmNumCounter.ElblExceeding)
		lblComment.Text = GGlobal.MMsg.GetGlobalMessage(GDeclaration.EGlobalMessage.EGMComment, False)
	End Sub

	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		
		' Checks again at click time. It shows the warning and disables OK until the next edit
		' runs UpdateContext.
		If IsCurrentValueExceeded Then 
			
			lblExceeding.Visible = True
			picExceeded.Visible = True
			cmdOK.Enabled = False
			Exit Sub
			
		End If
		
		Dim GOK As Boolean = True
		
		NumCounter.CurrentValue.Value = CDbl(GNumCurrentValue.Text)
		
		' An empty end value is stored as null. Because AllValidValues needs a numeric end, such a
		' counter is never reported as exceeded here.
		If GNumEndValue.Text = "" Then
			
			NumCounter.EndValue.SetNull()
			
		Else
			
			NumCounter.EndValue.Value = CDbl(GNumEndValue.Text)
			
		End If
		
		NumCounter.Comment.Value = txtComment.Text
		NumCounter.StepValue.Value = CDbl(GNumStepValue.Text)
		NumCounter.Label.Value = txtLabel.Text
		
		If GCreate Then
			
			NumCounter.CompanyCode.Value = GGlobal.GGEXPI.Company.Code.Value
			NumCounter.Code.Value = mskCode.Text
			
			GOK = NumCounter.AddNew(True)
			
		Else
			
			' In running mode GOK stays True, so the form closes with the changes only in the
			' object.
			If Not RunningMode Then
				
				GOK = NumCounter.Update(True)
				
			End If
			
		End If
		
		If GOK Then
			
			' Cleared before Close so that Closing does not ask about discarding changes.
			Modify = False
			Me.Close()
			
		Else
			
			GUI.GErrorMessage.Display(GGlobal.GGEXPI.Error, True, "", "", Nothing)

		End If
		
	End Sub
	
	Private Sub frmNumCounter_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		' Keeps UpdateContext inert while the fields are filled, because each assignment raises a
		' change handler.
		frmLoaded = False
		
		LoadMessage()
		
		GCreate = (NumCounter.Code.Value = "")
		
		AllowUpd = GGlobal.GGEXPI.Cashier.Allow("SEUpdate")
		
		If GCreate Then 
			
			lblCodeValue.Visible = False
			
		Else
			
			mskCode.Visible = False
			lblCodeValue.Text = NumCounter.Code.Value
			
			txtComment.Text = NumCounter.Comment.Value
			txtLabel.Text = NumCounter.Label.Value
			' A null end value is shown as an empty box.
			GNumEndValue.Text = CStr(IIf(NumCounter.EndValue.DoubleIsNull, "", NumCounter.EndValue.Value))
			
		End If
		
		GNumStepValue.Text = CStr(NumCounter.StepValue.Value)
		GNumCurrentValue.Text = CStr(NumCounter.CurrentValue.Value)
		
		frmLoaded = True
		' The first real validation pass. It hides the exceeded warning, so the exceeded check
		' must come after it.
		UpdateContext()
		
		If IsCurrentValueExceeded Then
			
			lblExceeding.Visible = True
			picExceeded.Visible = True
			
		End If
		
		Me.MinimumSize = Me.Size
		' Discards the Modify flag raised by filling the fields during load.
		Modify = False
		
	End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Me.Close()
	End Sub
	
	Private Sub mskCode_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskCode.Change
		
		Modify = True
		UpdateContext()
		
	End Sub
	
	Private Sub txtComment_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtComment.TextChanged
		Modify = True
	End Sub
	
	Private Sub txtLabel_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtLabel.TextChanged
		
		Modify = True
		UpdateContext()
		
	End Sub
	
	Private Sub GNumCurrentValue_Change(ByVal eventSender As System.Object, ByVal eventArgs As GXNumeric.GNumeric.ChangeEventArgs) Handles GNumCurrentValue.Change
		
		Modify = True
		UpdateContext()
		
	End Sub
	
	Private Sub GNumEndValue_Change(ByVal eventSender As System.Object, ByVal eventArgs As GXNumeric.GNumeric.ChangeEventArgs) Handles GNumEndValue.Change
		
		Modify = True
		UpdateContext()
		
	End Sub
	
	Private Sub GNumStepValue_Change(ByVal eventSender As System.Object, ByVal eventArgs As GXNumeric.GNumeric.ChangeEventArgs) Handles GNumStepValue.Change
		
		Modify = True
		UpdateContext()
		
	End Sub
	
	Private Sub updCurrentValue_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles updCurrentValue.Scroll
		' The mapping is inverted: a scroll from 5 to 4 adds 1 to the current value, and a scroll
		' from 4 to 5 subtracts 1.
		If e.NewValue < updCurrentValue.Value Then
			GNumCurrentValue.Text = CStr(CDbl(GNumCurrentValue.Text) + 1)
		ElseIf e.NewValue > updCurrentValue.Value Then 
			GNumCurrentValue.Text = CStr(CDbl(GNumCurrentValue.Text) - 1)
		End If
	End Sub
	
	Private Sub updEndValue_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles updEndValue.Scroll
		If e.NewValue < updEndValue.Value Then
			' An empty end value stays empty rather than being stepped.
			If GNumEndValue.Text <> "" Then 
				GNumEndValue.Text = CStr(CDbl(GNumEndValue.Text) + 1)
			End If
		ElseIf e.NewValue > updEndValue.Value Then 
			If GNumEndValue.Text <> "" Then 
				GNumEndValue.Text = CStr(CDbl(GNumEndValue.Text) - 1)
			End If
		End If
	End Sub
	
	Private Sub updStepValue_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles updStepValue.Scroll
		If e.NewValue < updStepValue.Value Then
			If GNumStepValue.Text <> "" Then 
				GNumStepValue.Text = CStr(CDbl(GNumStepValue.Text) + 1)
			End If
		ElseIf e.NewValue > updStepValue.Value Then
			If GNumStepValue.Text <> "" Then 
				GNumStepValue.Text = CStr(CDbl(GNumStepValue.Text) - 1)
			End If
		End If
	End Sub
	
	''' <summary>
	''' Recomputes whether OK is enabled and clears the exceeded warning.
	''' </summary>
	Private Sub UpdateContext()
		
		If Not frmLoaded Then Exit Sub
		
		Dim GCStatus As Boolean = True
		
		' IsFieldValid receives each field's condition together with its label. A code is only
		' required when creating.
		GCStatus = GCStatus And UpgradeSupport.GUIGUIGlobal_definst.GU.IsFieldValid(Not (GCreate And mskCode.Text = ""), lblCode)
		GCStatus = GCStatus And UpgradeSupport.GUIGUIGlobal_definst.GU.IsFieldValid(Not (txtLabel.Text = ""), lblLabel)
		
		' For example, current "5", step "1" and end "" enable OK. A non-numeric step such as "a"
		' disables it, whatever the end holds.
		cmdOK.Enabled = GCStatus And AllowUpd And (AllValidValues Or (GNumEndValue.Text = "" And IsNumeric(GNumCurrentValue.Text) And IsNumeric(GNumStepValue.Text)))
		
		' Any edit hides the warning. OK or the next load shows it again.
		lblExceeding.Visible = False
		picExceeded.Visible = False
		
	End Sub

	Private Function AllValidValues() As Boolean
		
		Return (IsNumeric(GNumEndValue.Text) And IsNumeric(GNumCurrentValue.Text) And IsNumeric(GNumStepValue.Text))
		
	End Function

	''' <summary>
	''' Gives False unless all three values are numeric, so an empty end is never exceeded.
	''' Otherwise it delegates the test to GGlobal.MNumCounter.
	''' </summary>
	Private Function IsCurrentValueExceeded() As Boolean
		
		Dim Exceeded As Boolean
		
		If AllValidValues Then
			
			Exceeded = GGlobal.MNumCounter.IsCurrentValueExceeded(CDbl(GNumCurrentValue.Text), CDbl(GNumEndValue.Text), CDbl(GNumStepValue.Text))
			
		End If
		
		Return Exceeded
		
	End Function

	Private Sub frmNumCounter_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		

		If Modify Then
			
			' Answering No cancels the close and keeps the form open. Yes lets it close.
			If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.MbYesNo) = MsgBoxResult.No Then
				
				e.Cancel = True
				Exit Sub
				
			End If
			
		End If
		
		' Drops the counter reference so that the next use of the form must supply one.
		NumCounter = Nothing
		RunningMode = False
		
	End Sub

End Class
