' Lets the user replace one value of a chosen more-info field with another, in bulk. The combo
' lists the company's more-info definitions. Picking one loads its definition into
' CurrentMoreInfo, and FormatMoreInfo then shows the one input control that suits its type. Every
' change event leads to UpdateContext, which copies the visible control's non-empty text into
' Value and enables Update only when both Value and GMskValue hold text. cmdComboValue can fill
' GMskValue from values already stored on sale and order records, and cmdUpdate asks for
' confirmation before passing both values to GA.UpdateMoreInfo.
Option Strict Off
Option Explicit On
Friend Class frmUpdateMoreInfo
	Inherits System.Windows.Forms.Form
	
	
	''' <summary>
	''' Message indexes within group EUIADUpdateMoreInfo, so the order must match that message table.
	''' </summary>
	Private Enum ELabel
		ETitle = 0
		ElblMoreInfo
		ElblValue
		ElblUpdate
		EcmdUpdate
		EcmdClose
		''' <summary>
		''' ELBeforeUpdate and ELBeforeUpdateTitle are the text and caption of the confirmation
		''' asked in cmdUpdate_Click; ELUpdateOK and ELUpdateOKTitle are shown after a successful
		''' update.
		''' </summary>
		ELBeforeUpdate
		ELBeforeUpdateTitle
		ELUpdateOK
		ELUpdateOKTitle
	End Enum
	
	''' <summary>
	''' Written only by UpdateContext, from whichever input control is visible, and cleared by
	''' RAZMoreInfo; cmdUpdate sends it as the second value.
	''' </summary>
	Private Value As String 'contient la valeur de la Moreinfo
	''' <summary>
	''' Filled by FindMoreInfo when the combo changes; FormatMoreInfo and cmdUpdate read its MIType,
	''' list code, format and length settings.
	''' </summary>
	Private CurrentMoreInfo As New GData.GMoreInfo 
	Private MyForm As New GUI.GForm 
	Private Msg7Box As New GUI.GMessageBox 
	''' <summary>
	''' Stays Nothing until FormatMoreInfo builds a list, and DBLstMoreInfo_SelectedIndexChanged
	''' ignores selection events while it is Nothing.
	''' </summary>
	Private GList As GUI.GDBList 
	''' <summary>
	''' Makes UpdateContext a no-op until Load has configured the combo and loaded the captions.
	''' </summary>
	Private frmLoaded As Boolean
	
	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Close()
	End Sub
	
	
	Private Sub cmdComboValue_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdComboValue.Click
		Dim MoreInfoSetItems As GBasic.GItemList 
		Dim MoreInfoItem As GBasic.GBString 
		Dim MoreInfoResultSet As GBasic.GMDBResultSet 
		Dim SQLQueryMoreInfo As String
		Dim Cwp As GBasic.GBString 
		Dim SelectedItems() As Object
		
		' Nothing happens until a more-info code is chosen, since the value query filters on that
		' code.
		If GComboMoreInfo.BoundText <> String.Empty Then
			MoreInfoSetItems = New GBasic.GItemList(False, False)
			MoreInfoItem = New GBasic.GBString 
			MoreInfoResultSet = Nothing
			' The chosen code, wrapped so VBtoSQLEgal can produce the equality clause used in both
			' halves of the union.
			Cwp = New GBasic.GBString(GComboMoreInfo.BoundText)
			
			'RQ: Je ne gere pas le fait que les valeurs de listes
			'peuvent etre le meme libellé, il faudrait ajouter
			'le code pour evitet les repetitions, On affiche ces valeurs
			'le plus bizarre c'est que les libelles peuvent etre multilignes
			'donc il faut les afficher en monoligne pour ne pas casser le contexte
			SQLQueryMoreInfo = "(SELECT " & UpgradeSupport.GBasicGBGlobal_definst.GB.SQLConverter.GTrim(UpgradeSupport.GAccountGAGlobal_definst.GA.BaseType, "Info") & " as CInfo,Info"
			SQLQueryMoreInfo = SQLQueryMoreInfo & " FROM SaleMoreInfo"
			SQLQueryMoreInfo = SQLQueryMoreInfo & " WHERE MoreInfoCode" & Cwp.VBtoSQLEgal()
			SQLQueryMoreInfo = SQLQueryMoreInfo & " AND MoreInfoCompanyCode" & GGlobal.UI.company.Code.VBtoSQLEgal()
			' UNION merges the values found in sale and order records and drops rows that are
			' identical in both columns; CInfo is the trimmed form of Info, but the loop below
			' reads only Info.
			SQLQueryMoreInfo = SQLQueryMoreInfo & ") UNION "
			SQLQueryMoreInfo = SQLQueryMoreInfo & "(SELECT " & UpgradeSupport.GBasicGBGlobal_definst.GB.SQLConverter.GTrim(UpgradeSupport.GAccountGAGlobal_definst.GA.BaseType, "Info") & " as CInfo,Info"
			SQLQueryMoreInfo = SQLQueryMoreInfo & " FROM OrderMoreInfo"
			SQLQueryMoreInfo = SQLQueryMoreInfo & " WHERE MoreInfoCode" & Cwp.VBtoSQLEgal()
			SQLQueryMoreInfo = SQLQueryMoreInfo & " AND MoreInfoCompanyCode" & GGlobal.UI.company.Code.VBtoSQLEgal()
			SQLQueryMoreInfo = SQLQueryMoreInfo & ") ORDER BY Info" 
			' If the query fails, the list stays empty and the chooser below is still opened.
			If UpgradeSupport.GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(SQLQueryMoreInfo, MoreInfoResultSet) Then
				Do While Not (MoreInfoResultSet.EOF)
					MoreInfoItem.SQLToVB(MoreInfoResultSet.rdoColumns("Info").Value)
					' The stored text is used both as the item's code and as its label, so the
					' code read back below is the raw value.
					MoreInfoSetItems.Add(New GBasic.GItem(MoreInfoItem.Value, String.Empty, MoreInfoItem.Value))
					MoreInfoResultSet.MoveNext()
				Loop 
			End If
			
			SelectedItems = UpgradeSupport.GUIGUIGlobal_definst.GU.AskItems(MoreInfoSetItems, Nothing, GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADChooseItem, 1),  _
			String.Empty, System.Windows.Forms.SelectionMode.One, True, False, Me.Icon)
			' A single selection is allowed, so only the first item matters; cancelling or
			' choosing nothing clears the new value, which in turn disables Update through
			' GMskValue_Change.
			If Not SelectedItems Is Nothing AndAlso SelectedItems.Length > 0 Then
				GMskValue.Text = CStr(SelectedItems(0).code)
			Else
				'Afficher la valeur
				GMskValue.Text = String.Empty
			End If
		End If
	End Sub
	
	Private Sub cmdUpdate_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUpdate.Click
		Dim Cwp As New GBasic.GBString
		Dim Cip As New GBasic.GBString
		Dim Rep As Short
		
		Cursor = System.Windows.Forms.Cursors.WaitCursor
		Cwp.Value = GMskValue.Text
		' Cip starts as the value captured by UpdateContext; for list and calendar types it is
		' re-read from the list once the user confirms.
		Cip.Value = Value
		
		' DefaultButton2 makes No the default, so pressing Enter through AcceptButton cannot
		' confirm the bulk replace.
		Rep = MsgBox(GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADUpdateMoreInfo, ELabel.ELBeforeUpdate), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADUpdateMoreInfo, ELabel.ELBeforeUpdateTitle))
		If Rep = MsgBoxResult.Yes Then
			If CurrentMoreInfo.MIType = GData.GDeclaration.EMoreInfoType.EMIList OrElse CurrentMoreInfo.MIType = GData.GDeclaration.EMoreInfoType.EMICalendar Then
				' Uses the list's current selection at the moment of confirmation rather than the
				' last non-empty value kept in Value.
				Cip.Value = DBLstMoreInfoBoundText()
			End If
			'lancer la requete qui remplace l'ancienne valeur de MoreInfo par la nouvelle
			If UpgradeSupport.GAccountGAGlobal_definst.GA.UpdateMoreInfo(CurrentMoreInfo, Cwp, Cip, True) Then 
				Call GUI.GMessageBox.Information(GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADUpdateMoreInfo, ELabel.ELUpdateOK), GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADUpdateMoreInfo, ELabel.ELUpdateOKTitle)) 
			End If
		End If
		Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	
	
	Private Sub frmUpdateMoreInfo_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		' Keeps UpdateContext inactive while the combo is set up and captions are loaded.
		frmLoaded = False
		MyForm.Frm = Me
		MyForm.CenterScreen()
		pctMoreInfo.BackColor = System.Drawing.SystemColors.Control
		LoadMoreInfo()
		' With no code selected, only the masked text box is shown, which is also the layout used
		' after the combo is cleared.
		If GComboMoreInfo.BoundText = String.Empty Then
			InitWindow()
		End If
		LoadMessage()
		frmLoaded = True
		' First effective call: sets AcceptButton and the initial enabled state of both buttons.
		UpdateContext()
	End Sub
	
	Private Sub InitWindow()
		'on a pas de MoreInfo selectionne
		GMskMoreInfo.Visible = True
		GNumMoreInfo.Visible = False
		txtMultiLine.Visible = False
		DBLstMoreInfo.Visible = False
	End Sub
	
	Private Sub LoadMoreInfo()
		Dim SQLQueryMoreInfo As String
		Dim Exclusif As GBasic.GBBoolean
		
		Exclusif = New GBasic.GBBoolean
		Exclusif.Value = True
		' GCCode is the trimmed code used as the bound value, and GCLabel joins code and label for
		' display; code AB with label Colour shows as "AB Colour".
		SQLQueryMoreInfo = "SELECT LTRIM(rtrim(Code)) AS GCCode, Code+' '+Label AS GCLabel"
		SQLQueryMoreInfo = SQLQueryMoreInfo & " FROM MoreInfo"
		SQLQueryMoreInfo = SQLQueryMoreInfo & " WHERE Type<>" & CStr(3)
		SQLQueryMoreInfo = SQLQueryMoreInfo & " AND CompanyCode" & GGlobal.UI.company.Code.VBtoSQLEgal()
		' Excludes definitions flagged InfoSys true, and excludes type 3.
		SQLQueryMoreInfo = SQLQueryMoreInfo & " AND InfoSys<>" & Exclusif.VBtoSQL(UpgradeSupport.GDataGDGlobal_definst.GD.BaseType)

		GComboMoreInfo.DSN = UpgradeSupport.GDataGDGlobal_definst.GD.DSN
		GComboMoreInfo.SQL = SQLQueryMoreInfo
		GComboMoreInfo.BoundColumn = "GCCode"
		GComboMoreInfo.ListField = "GCLabel"
	End Sub
	
	Private Sub FormatMoreInfo()
		Dim GLSQLQuery As String
		
		' List and calendar fields are edited by picking from DBLstMoreInfo; only the source table
		' differs.
		If CurrentMoreInfo.MIType = GData.GDeclaration.EMoreInfoType.EMIList OrElse CurrentMoreInfo.MIType = GData.GDeclaration.EMoreInfoType.EMICalendar Then
			Select Case CurrentMoreInfo.MIType
				
				' Calendar fields list the PeriodType rows of the calendar named by InfoListCode;
				' other list fields list InfoListItem rows of that list.
				Case GData.GDeclaration.EMoreInfoType.EMICalendar
					GLSQLQuery = " SELECT LTRIM(rtrim(Code)) AS tCode, Code+' '+Label AS CodeLabel"
					GLSQLQuery = GLSQLQuery & " FROM PeriodType"
					GLSQLQuery = GLSQLQuery & " WHERE Calendar_Code" & CurrentMoreInfo.InfoListCode.VBtoSQLEgal()
					GLSQLQuery = GLSQLQuery & " AND CompanyCode" & CurrentMoreInfo.CompanyCode.VBtoSQLEgal()
					GLSQLQuery = GLSQLQuery & " ORDER BY Code"
				Case Else
					GLSQLQuery = " SELECT LTRIM(rtrim(Code)) AS tCode, Code+' '+Label AS CodeLabel"
					GLSQLQuery = GLSQLQuery & " FROM InfoListItem"
					GLSQLQuery = GLSQLQuery & " WHERE InfoList_Code" & CurrentMoreInfo.InfoListCode.VBtoSQLEgal()
					GLSQLQuery = GLSQLQuery & " AND CompanyCode" & CurrentMoreInfo.CompanyCode.VBtoSQLEgal()
					GLSQLQuery = GLSQLQuery & " ORDER BY Code"
			End Select
			DBLstMoreInfo.Visible = True
			txtMultiLine.Visible = False
			GMskMoreInfo.Visible = False
			GNumMoreInfo.Visible = False
			' Clearing the field first makes DBLstMoreInfo_SelectedIndexChanged ignore the
			' selection events raised while the new GDBList fills the control.
			GList = Nothing
			
			GList = New GUI.GDBList(DBLstMoreInfo, UpgradeSupport.GDataGDGlobal_definst.GD.DSN, GLSQLQuery, "CodeLabel", "tCode")
			DBLstMoreInfo.BringToFront()
		Else
			' Text fields use the multiline box or the masked box depending on MultiLine, and
			' every other type falls through to the numeric control.
			If CurrentMoreInfo.MIType = GData.GDeclaration.EMoreInfoType.EMIChain Or CurrentMoreInfo.MIType = GData.GDeclaration.EMoreInfoType.EMICalendar Then
				DBLstMoreInfo.Visible = False
				txtMultiLine.Visible = CurrentMoreInfo.MultiLine.Value
				GMskMoreInfo.Visible = Not CurrentMoreInfo.MultiLine.Value
				GNumMoreInfo.Visible = False
				' A format mask takes precedence, and a MaxLength of 0 leaves the control's length
				' limit unchanged.
				If CurrentMoreInfo.Format.Value <> String.Empty Then
					GMskMoreInfo.Mask = CurrentMoreInfo.Format.Value
				Else
					If CurrentMoreInfo.MaxLength <> 0 Then
						If CurrentMoreInfo.MultiLine.Value Then
							txtMultiLine.MaxLength = CurrentMoreInfo.MaxLength
						Else
							GMskMoreInfo.MaxLength = CurrentMoreInfo.MaxLength
						End If
					End If
				End If
			Else
				DBLstMoreInfo.Visible = False
				txtMultiLine.Visible = False
				GMskMoreInfo.Visible = False
				GNumMoreInfo.Visible = True
				If CurrentMoreInfo.Format.Value <> String.Empty Then
					GNumMoreInfo.ViewFormat = CurrentMoreInfo.Format.Value
				End If
			End If
		End If
		UpdateContext()
	End Sub
	
	Private Sub LoadMessage()
		Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADUpdateMoreInfo, ELabel.ETitle)
		lblMoreInfo.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADUpdateMoreInfo, ELabel.ElblMoreInfo)
		lblValue.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADUpdateMoreInfo, ELabel.ElblValue)
		lblUpdate.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADUpdateMoreInfo, ELabel.ElblUpdate)
		cmdUpdate.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADUpdateMoreInfo, ELabel.EcmdUpdate)
		cmdClose.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADUpdateMoreInfo, ELabel.EcmdClose)
	End Sub
	
	Private Sub UpdateContext()
		Dim enableUpdate As Boolean
		
		' Later checks override earlier ones. Because FormatMoreInfo shows one input at a time,
		' Value normally comes from that single control.
		If frmLoaded Then
			AcceptButton = cmdUpdate
			' Value is only overwritten by non-empty text, so emptying a control keeps the
			' previous value until RAZMoreInfo resets it.
			If (GMskMoreInfo.Text <> String.Empty) And GMskMoreInfo.Visible = True Then
				Value = GMskMoreInfo.Text
			End If
			If (txtMultiLine.Text <> String.Empty) And txtMultiLine.Visible = True Then
				Value = txtMultiLine.Text
			End If
			If (GNumMoreInfo.Text <> String.Empty) And GNumMoreInfo.Visible = True Then
				Value = GNumMoreInfo.Text
			End If
			If DBLstMoreInfo.Visible = True Then
				If DBLstMoreInfoBoundText() <> String.Empty Then
					Value = DBLstMoreInfoBoundText()
				End If
			End If
			' Update needs both the new value in GMskValue and a captured value; for example, "A"
			' and "" leave it disabled.
			enableUpdate = (GMskValue.Text <> String.Empty) And (Value <> String.Empty)
			cmdUpdate.Enabled = enableUpdate
			' The chooser for existing values needs a selected code for its query.
			cmdComboValue.Enabled = (GComboMoreInfo.BoundText <> String.Empty)
		End If
	End Sub
	
	Private Sub GComboMoreInfo_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GComboMoreInfo.Change
		Dim myMoreInfoCode As New GBasic.GBString
		Dim ok As Boolean
		ok = False
		' Clears both values before the new code loads, so text typed for one field cannot be
		' applied to another.
		RAZMoreInfo()
		myMoreInfoCode.Value = GComboMoreInfo.BoundText
		If myMoreInfoCode.Value <> String.Empty Then
			ok = UpgradeSupport.GDataGDGlobal_definst.GD.FindMoreInfo(GGlobal.UI.company.Code, myMoreInfoCode, CurrentMoreInfo)
		Else
			InitWindow()
		End If
		
		If ok Then
			FormatMoreInfo()
			' Once the form is loaded, UpdateContext below recomputes this from the values just
			' cleared.
			cmdUpdate.Enabled = (GComboMoreInfo.BoundText <> String.Empty)
		End If
		' Recenters the form because FormatMoreInfo may have swapped the visible input controls.
		MyForm.CenterScreen()
		UpdateContext()
	End Sub
	
	Private Sub RAZMoreInfo()
		Value = String.Empty
		GNumMoreInfo.Text = String.Empty
		GMskMoreInfo.Text = String.Empty
		txtMultiLine.Text = String.Empty
		GMskValue.Text = String.Empty
	End Sub
	
	Private Sub GMskMoreInfo_Change(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles GMskMoreInfo.Change
		UpdateContext()
	End Sub
	
	Private Sub txtMultiLine_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMultiLine.TextChanged
		UpdateContext()
	End Sub
	
	Private Sub txtMultiLine_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMultiLine.Enter
		' Selects all the text on entry, so typing replaces the whole previous value.
		txtMultiLine.SelectionStart = 0
		txtMultiLine.SelectionLength = Len(txtMultiLine.Text)
		UpdateContext()
	End Sub
	
	Private Function DBLstMoreInfoBoundText() As String
		' The list's SelectedValue is the trimmed code column tCode set up in FormatMoreInfo.
		Return CStr(DBLstMoreInfo.SelectedValue)
	End Function
	
	Private Sub DBLstMoreInfo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DBLstMoreInfo.SelectedIndexChanged
		If Not GList Is Nothing Then
			UpdateContext()
		End If
	End Sub
	
	Private Sub GMskValue_Change(ByVal sender As Object, ByVal e As EventArgs) Handles GMskValue.Change
		UpdateContext()
	End Sub
	
	Private Sub GNumMoreInfo_Change(ByVal sender As Object, ByVal e As GXNumeric.GNumeric.ChangeEventArgs) Handles GNumMoreInfo.Change
		UpdateContext()
	End Sub
	
End Class
