''' <summary>
''' Lets a user create or edit a translation that maps each possible value of a chosen reference
''' info to a translated text, shown in a three-column grid backed by XTab. On load the form finds
''' the translation's reference info. Setting txtRefInfo.Text raises txtRefInfo_TextChanged, which
''' calls LoadGridVal to build the value rows; for an existing translation, loadGridValTrans then
''' fills the translation column from stored items. UpdateContext enables OK only when the code, the
''' label and at least one grid row are present and the cashier may update. OK writes the header and
''' replaces all items with the non-empty grid translations inside one transaction, while the Modify
''' flag set by edits makes Closing ask before discarding changes.
''' </summary>
Friend Class frmTranslation
	Inherits System.Windows.Forms.Form
	
	' Language
	Private Enum EfrmTranslation
		''' <summary>
		''' These values are the message indexes of group 5 that LoadMessage uses.
		''' </summary>
		ETitle = 0
		EcmdPrint = 1
		EfraIdentification = 2
		ElblCode = 3
		ElblLabel = 4
		''' <summary>
		''' Shown in the title instead of the code while the translation has no code yet.
		''' </summary>
		ENew = 5
		ElblRefInfo = 6
		ECVal = 7
		ECValTrans = 8
		EcmdOK = 9
		EcmdCancel = 10
	End Enum
	
	' Grid constants
	Private Const CVALBOUND As Short = 0
	''' <summary>
	''' XTab columns: 0 holds the stored value written to an item's Val, 1 the text shown to the
	''' user, and 2 the translation typed in the grid; NBCOL is their count and matches the upper
	''' bound 2 passed to every XTab.Redim.
	''' </summary>
	Private Const CVAL As Short = 1
	Private Const CVALTRANS As Short = 2
	Private Const NBCOL As Short = 3
	
	''' <summary>
	''' Must be set by the caller before the form loads, because the Load handler reads its Code and
	''' RefInfo_Code; an empty Code puts the form in create mode.
	''' </summary>
	Public Translation As GTranslation
	
	''' <summary>
	''' Row array bound to the List grid; LoadGridVal replaces it with a new instance each time the
	''' reference info text changes, so the translation column starts empty again except for rows
	''' added by LoadUserValues.
	''' </summary>
	Private XTab As GUI.GXArray
	''' <summary>
	''' Number of rows in XTab; the save loop iterates over it, and UpdateContext requires it to be
	''' above zero before OK can be enabled.
	''' </summary>
	Private nbList As Integer
	
	''' <summary>
	''' True when the translation had an empty code at load; it chooses AddNew or Update on save and
	''' hides either the code entry or the code label.
	''' </summary>
	Private GCreate As Boolean
	''' <summary>
	''' This same instance is handed to frmRefInfoList when selecting; its DataType and Code drive
	''' how LoadGridVal builds rows.
	''' </summary>
	Private RefInfo As New GRefInfo
	
	' Grid
	Private Modify As Boolean
	
	''' <summary>
	''' Result of the cashier's SEUpdate permission, read once at load; without it OK stays disabled
	''' and the label and grid are read-only.
	''' </summary>
	Private AllowUpd As Boolean
	
	''' <summary>
	''' The title appends the translation code, or the New message while the code is still empty; it
	''' is set only from the Load handler, so it reflects the state at load.
	''' </summary>
	Private Sub LoadMessage()
		Me.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTranslation, EfrmTranslation.ETitle) & " - " & IIf(Translation.Code.Value = "", GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTranslation, EfrmTranslation.ENew), Translation.Code.Value)
		fraIdentification.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTranslation, EfrmTranslation.EfraIdentification)
		lblCode.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTranslation, EfrmTranslation.ElblCode)
		lblLabel.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTranslation, EfrmTranslation.ElblLabel)
		lblRefInfo.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTranslation, EfrmTranslation.ElblRefInfo)
		List.Columns(CVAL).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTranslation, EfrmTranslation.ECVal)
		List.Columns(CVALTRANS).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTranslation, EfrmTranslation.ECValTrans)
		cmdOK.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTranslation, EfrmTranslation.EcmdOK)
		cmdCancel.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTranslation, EfrmTranslation.EcmdCancel)
		cmdPrint.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTranslation, EfrmTranslation.EcmdPrint)
	End Sub
	
	Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrint.Click
		' The wait cursor is reset only after PrintReport returns; printing is enabled only for
		' translations that already exist, see UpdateContext.
		Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
		GGlobal.MTranslation.PrintReport(Translation)
		Me.Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	
	Private Sub cmdSelectRefInfo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSelectRefInfo.Click
		Dim ARefInfos As GCollectionGRefInfo
		Dim AfrmRefInfoList As frmRefInfoList
		
		' Gets the reference infos that can be translated and hands them, with the shared RefInfo
		' instance, to the selection dialog; RefInfo's Label is read back after the dialog closes.
		ARefInfos = New GCollectionGRefInfo
		AfrmRefInfoList = New frmRefInfoList
		Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
		
		GGlobal.MRefInfo.GetListForTranslation(ARefInfos)
		AfrmRefInfoList.AlphaRefInfos = ARefInfos
		AfrmRefInfoList.RefInfo = RefInfo
		AfrmRefInfoList.ShowDialog()
		
		' Assigning the label raises txtRefInfo_TextChanged only when the text actually changes,
		' which rebuilds the grid for the newly chosen reference info; picking the same one leaves
		' the grid untouched.
		txtRefInfo.Text = RefInfo.Label
		
		Me.Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		' Closing still goes through frmTranslation_Closing, which asks for confirmation when
		' Modify is set.
		Me.Close()
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		Dim Row As Short
		Dim ATranslationItem As GTranslationItem
		Dim Res As Boolean
		
		' Commits any cell still being edited so its value reaches XTab before the rows are read.
		List.Update()
		' Begin Transaction
		Res = GGlobal.MDB.BeginTransaction
		
		' Every step below runs only while Res stays True, so the first failure skips the rest;
		' Res is then passed to EndTransaction so the header and item writes end together.
		If Res Then
			If GCreate Then
				' Only a new translation takes its company, reference info and code from the form;
				' an existing one can only change its label.
				Translation.CompanyCode.Value = GGlobal.GGEXPI.Company.Code.Value
				Translation.RefInfo_Code = RefInfo.Code
				Translation.Code.Value = mskCode.Text
				Translation.Label.Value = txtLabel.Text
				Res = Translation.AddNew(False)
			Else
				Translation.Label.Value = txtLabel.Text
				Res = Translation.Update(False)
			End If
		End If
		
		If Res Then
			' Items are rebuilt rather than compared: all existing items are removed and the grid
			' rows are written again, so rows whose translation was cleared simply disappear.
			Res = GGlobal.MTranslationItem.DeleteAllItemFromTranslation(Translation, False)
		End If
		
		If Res Then
			For Row = 0 To nbList - 1
				' AndAlso keeps the string comparison from running on DBNull, and rows with an
				' empty translation produce no item. Example: with three rows where only row 1 has
				' text, one item is added, with Val taken from column 0 of row 1.
				If Not IsDBNull(XTab.Value(Row, CVALTRANS)) AndAlso XTab.Value(Row, CVALTRANS) <> "" Then
					ATranslationItem = New GTranslationItem
					ATranslationItem.CompanyCode.Value = GGlobal.GGEXPI.Company.Code.Value
					ATranslationItem.Translation_Code.Value = Translation.Code.Value
					ATranslationItem.Val.Value = XTab.Value(Row, CVALBOUND)
					' VBToCrlf converts the grid text for storage, and loadGridValTrans applies
					' CrlfToVB when reading, so the two must stay paired.
					ATranslationItem.ValTrans.Value = GGlobal.VBToCrlf(XTab.Value(Row, CVALTRANS))
					Res = GGlobal.MTranslationItem.AddNew(ATranslationItem, False)
					
					If Not Res Then
						' Stops at the first failed insert so that Res stays False when the
						' transaction ends.
						Exit For
					End If
				End If
			Next Row
		End If
		
		' End Transaction
		GGlobal.MDB.EndTransaction(Res)
		
		' Modify is cleared before Close so the Closing handler does not ask to discard changes
		' that were just saved; on failure the form stays open and the error is shown.
		If Res Then
			Modify = False
			Me.Close()
		Else
			GUI.GErrorMessage.Display(GGlobal.GGEXPI.Error, True, "", "", Nothing)
		End If
	End Sub
	
	Private Sub frmTranslation_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim Res As Boolean
		
		' A fresh RefInfo is created here, replacing the one from the field initializer.
		RefInfo = New GRefInfo
		GCreate = (Translation.Code.Value = "")
		AllowUpd = GGlobal.GGEXPI.Cashier.Allow("SEUpdate")
		
		nbList = 0
		' When the stored reference info is found, its label comes from the RefInfo message domain
		' keyed by code. Assigning txtRefInfo.Text raises txtRefInfo_TextChanged, which builds the
		' grid rows before loadGridValTrans runs below, and selection is then locked.
		Res = RefInfo.Find(Translation.RefInfo_Code)
		If Res Then
			RefInfo.Label = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDRefInfo, Translation.RefInfo_Code)
			txtRefInfo.Text = RefInfo.Label
			setRefInfoEnabled(False)
		Else
			' Without a matching reference info the code defaults to 4, the value LoadGridVal
			' treats as a separator, and the grid stays empty until the user selects one.
			RefInfo.Code = 4
		End If
		If GCreate Then
			lblCodeValue.Visible = False
		Else
			mskCode.Visible = False
			lblCodeValue.Text = Translation.Code.Value
			txtLabel.Text = Translation.Label.Value
			' Relies on XTab and nbList having been filled by the text change above; it only adds
			' translations to existing rows.
			loadGridValTrans()
		End If
		
		InitGrid()
		LoadMessage()
		UpdateContext()
		
		' The loaded size becomes the minimum so the window can only grow. The TextChanged
		' handlers fired while filling the controls above set Modify, so it is cleared at the end
		' and an untouched form closes without a prompt.
		Me.MinimumSize = Me.Size
		
		' Grid
		Modify = False
	End Sub
	
	''' <summary>
	''' Enables or disables both ways of choosing the reference info, the text box and the selection
	''' button; txtRefInfo_DoubleClick checks the button's state.
	''' </summary>
	Private Sub setRefInfoEnabled(ByRef Enabled As Boolean)
		txtRefInfo.Enabled = Enabled
		cmdSelectRefInfo.Enabled = Enabled
	End Sub
	
	Private Sub UpdateContext()
		Dim Res As Boolean
		
		Res = True
		' Each check is passed to IsFieldValid with its label, and the results are combined with
		' And so that every check runs; in create mode an empty code fails, and in edit mode the
		' code check always passes.
		Res = Res And GUIGUIGlobal_definst.GU.IsFieldValid(Not (GCreate And mskCode.Text = ""), lblCode)
		Res = Res And GUIGUIGlobal_definst.GU.IsFieldValid(txtLabel.Text <> "", lblLabel)
		' The reference info check is expressed through nbList, so a reference info whose list
		' produced no rows leaves OK disabled.
		Res = Res And GUIGUIGlobal_definst.GU.IsFieldValid(nbList > 0, lblRefInfo)
		
		' OK also needs the SEUpdate permission, and printing needs an existing translation.
		cmdOK.Enabled = Res And AllowUpd
		cmdPrint.Enabled = Not GCreate
		txtLabel.Enabled = AllowUpd
		List.Enabled = AllowUpd
	End Sub
	
	Private Sub InitGrid()
		' Only the translation column is editable; the value column is locked, skipped by focus,
		' and coloured differently depending on AllowUpd.
		GUI.GTDBGrid.SetFlatStyle(List)
		List.Splits(0).DisplayColumns(CVALTRANS).AllowSizing = False
		List.Splits(0).DisplayColumns(CVAL).Style.BackColor = IIf(AllowUpd, GUIGUIGlobal_definst.GU.GGrey, SystemColors.Control)
		List.Splits(0).DisplayColumns(CVAL).Locked = True
		List.Splits(0).DisplayColumns(CVAL).AllowFocus = False
		List.Splits(0).DisplayColumns(CVALTRANS).Locked = False
	End Sub
	
	' Renvoi la liste de valeur possible pour le refinfo
	Private Sub LoadGridVal()
		' Rebuilds XTab from scratch for the current RefInfo. Boolean and declaration types get
		' two fixed rows; other types are chosen by RefInfo.Code and filled from message groups,
		' ticket unit ranges or a query returning SCode and SLabel, followed by optional extra
		' rows. Column 0 gets the stored value and column 1 the displayed text.
		Dim S As String
		Dim Res As Boolean
		Dim RSC As GBasic.GMDBResultSet = Nothing
		Dim I As Short
		Dim Deb As Short
		Dim Fin As Short
		Dim CCashierList As GBasic.GCollectionGBString
		Dim M As New GBasic.GMessage
		Dim Val As GBasic.GBString
		' Flags for extra rows: BRefInfoInvoicing adds a '*' row, DefaultLine adds a '<DEFAULT>'
		' row, and BRefInfoPayment appends the translation's own stored values through
		' LoadUserValues.
		Dim BRefInfoPayment As Boolean
		Dim BRefInfoInvoicing As Boolean
		Dim DefaultLine As Boolean
		
		DefaultLine = False
		BRefInfoPayment = False
		BRefInfoInvoicing = False
		
		XTab = New GUI.GXArray
		nbList = 0
		
		' Boolean data types map to the sign values '+' and '-', and declaration types to '0' and
		' '1', each with a localized caption.
		If RefInfo.DataType = GDeclaration.ERefCType.ETypeBoolean Then
			nbList = 2
			XTab.Redim(0, nbList - 1, 0, 2)
			XTab.Value(0, CVAL) = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDSpecialTranslation, GDeclaration.EAccSystem.ESTSignP)
			XTab.Value(0, CVALBOUND) = "+"
			XTab.Value(1, CVAL) = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDSpecialTranslation, GDeclaration.EAccSystem.ESTSignN)
			XTab.Value(1, CVALBOUND) = "-"
			XTab.BindToGrid(List)
		Else
			If RefInfo.DataType = GDeclaration.ERefCType.ETypeDeclaration Then
				nbList = 2
				XTab.Redim(0, nbList - 1, 0, 2)
				XTab.Value(0, CVAL) = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDBooleanValue, GDeclaration.EBooleanValue.EBVNo)
				XTab.Value(0, CVALBOUND) = "0"
				XTab.Value(1, CVAL) = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDBooleanValue, GDeclaration.EBooleanValue.EBVYes)
				XTab.Value(1, CVALBOUND) = "1"
				XTab.BindToGrid(List)
			Else
				' The wait cursor is reset at the end of this branch, or before the early exit for
				' unknown codes.
				Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
				Select Case RefInfo.Code
					Case 213 ' List of Err message
						' Messages are read one at a time and XTab grows by one row per message,
						' so nbList ends equal to the message count; an empty group leaves zero
						' rows.
						Res = GDataGDGlobal_definst.GD.MMessage.FindFirstMessage(60, M)
						Do While Res
							nbList = nbList + 1
							XTab.Redim(0, nbList - 1, 0, 2)
							XTab.Value(nbList - 1, CVALBOUND) = M.Code
							XTab.Value(nbList - 1, CVAL) = M.Message
							Res = GDataGDGlobal_definst.GD.MMessage.FindNextMessage(M)
						Loop
						
					Case 161 'TypeGroup
						Res = GGlobal.MMessage.FindFirstMessage(GDeclaration.EGGEXPDomain.EGGEXPDSaleOperationType, M)
						Do While Res
							nbList = nbList + 1
							XTab.Redim(0, nbList - 1, 0, 2)
							XTab.Value(nbList - 1, CVALBOUND) = M.Code
							XTab.Value(nbList - 1, CVAL) = M.Message
							Res = GGlobal.MMessage.FindNextMessage(M)
						Loop
					Case 12 ' Ticket
						' Each ticket row expands into one row per unit from MinUnit to MaxUnit,
						' coded as the ticket code followed by the unit as two digits. Example:
						' code AB with MinUnit 1 and MaxUnit 3 yields AB01, AB02 and AB03, each
						' shown with the ticket label.
						S = "SELECT lTrim(rtrim(Code)) as TCode,MinUnit,MaxUnit,ltrim(rtrim(label)) as TLabel"
						S = S & " FROM Ticket"
						S = S & " WHERE CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal
						S = S & " ORDER BY Code, MinUnit"
						Res = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(S, RSC, nbList)
						
						' The count returned by the query is discarded because the number of rows
						' produced depends on the unit ranges, not on the number of tickets.
						nbList = 0
						Do While Not RSC.EOF
							Deb = RSC.rdoColumns("MinUnit").Value
							Fin = RSC.rdoColumns("MaxUnit").Value
							Do While Deb <= Fin
								nbList = nbList + 1
								XTab.Redim(0, nbList - 1, 0, 2)
								XTab.Value(I, CVALBOUND) = RSC.rdoColumns("TCode").Value & Deb.ToString("00")
								XTab.Value(I, CVAL) = RSC.rdoColumns("TCode").Value & Deb.ToString("00") & " " & Trim(RSC.rdoColumns("TLabel").Value)
								I = I + 1
								Deb = Deb + 1
							Loop
							RSC.MoveNext()
						Loop
						DefaultLine = True
						
					Case 102 ' Ticket Unit
						S = "SELECT rtrim(Unit_Code) as TCode,T.MinUnit,MaxUnit,ltrim(rtrim(U.Label)) as TLabel"
						S = S & " FROM Ticket as T, Unit as U"
						S = S & " WHERE T.CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal
						S = S & " AND T.CompanyCode=U.CompanyCode"
						S = S & " AND Unit_Code=U.Code"
						S = S & " AND Unit_CompanyCode=U.CompanyCode"
						S = S & " ORDER BY Unit_Code, T.MinUnit"
						Res = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(S, RSC, nbList)
						
						' Several tickets can share a unit code with overlapping ranges, so
						' generated codes are remembered in CCashierList and added once. Example:
						' unit U with ranges 1 to 3 and 2 to 4 yields U01 to U04, four rows rather
						' than seven.
						CCashierList = New GBasic.GCollectionGBString
						nbList = 0
						Do While Not RSC.EOF
							Deb = RSC.rdoColumns("MinUnit").Value
							Fin = RSC.rdoColumns("MaxUnit").Value
							Do While Deb <= Fin
								Val = New GBasic.GBString
								Val.Value = RSC.rdoColumns("TCode").Value & Deb.ToString("00")
								If Not CCashierList.ExistItem(Val.Value) Then
									nbList = nbList + 1
									XTab.Redim(0, nbList - 1, 0, 2)
									XTab.Value(I, CVALBOUND) = RSC.rdoColumns("TCode").Value & Deb.ToString("00")
									XTab.Value(I, CVAL) = RSC.rdoColumns("TCode").Value & Deb.ToString("00") & " " & Trim(RSC.rdoColumns("TLabel").Value)
									CCashierList.Add(Val, Val.Value, Nothing, Nothing)
									I = I + 1
								End If
								Deb = Deb + 1
							Loop
							RSC.MoveNext()
						Loop
						DefaultLine = True
						
					Case 4 ' Separator
						' A separator has a single fixed row whose stored value is SEP.
						nbList = 1
						XTab.Redim(0, nbList - 1, 0, 2)
						XTab.Value(0, CVAL) = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDSpecialTranslation, GDeclaration.EAccSystem.ESTSepVal)
						XTab.Value(0, CVALBOUND) = "SEP"
					Case Else
						Select Case RefInfo.Code
							Case 188 ' Country
								' When no country list is configured, Res is False, no query runs,
								' and the result set is not read below.
								If Not String.IsNullOrEmpty(GGCLientGGCGlobal_definst.GGC.CConfig.InfoListCountry.Value) Then
									S = "SELECT ltrim(rtrim(Code)) as SCode,ltrim(rtrim(Code))+' '+ltrim(rtrim(Label)) as SLabel"
									S = S & " FROM InfoListItem"
									S = S & " WHERE CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal
									S = S & " AND InfoList_Code" & GGCLientGGCGlobal_definst.GGC.CConfig.InfoListCountry.VBtoSQLEgal
									S = S & " ORDER BY Code"
									Res = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(S, RSC, nbList)
									BRefInfoInvoicing = True
								Else
									Res = False
								End If
								DefaultLine = True
							Case 90 ' Invoicing Payment Code
								' Rows are counted first to size XTab: every payment code, plus
								' the credit codes whose two-letter prefix is not already a
								' payment prefix; the UNION then returns the distinct prefixes.
								' Example: one Config row with payment CA01 and credit CR05 counts
								' 1 + 1 = 2 and yields CA and CR.
								S = "SELECT count(IPaymentCode) as nbr FROM Config"
								Res = GInvoicingGIGlobal_definst.GI.ExecuteQueryWithResultNoNbr(S, RSC)
								If Res Then
									nbList = RSC.rdoColumns("nbr").Value
									S = "SELECT count(ICreditCode) as nbr"
									S = S & " FROM Config WHERE left(ICreditCode,2) NOT IN("
									S = S & "SELECT left(IPaymentCode,2) FROM Config)"
									Res = GInvoicingGIGlobal_definst.GI.ExecuteQueryWithResultNoNbr(S, RSC)
								End If
								If Res Then
									nbList = nbList + RSC.rdoColumns("nbr").Value
									S = "SELECT left(IPaymentCode,2) as SCode, left(IPaymentCode,2) as SLabel"
									S = S & " FROM Config"
									S = S & " UNION "
									S = S & "SELECT left(ICreditCode,2) as SCode, left(ICreditCode,2) as SLabel"
									S = S & " FROM Config"
									Res = GInvoicingGIGlobal_definst.GI.ExecuteQueryWithResultNoNbr(S, RSC)
								End If
								BRefInfoPayment = True
							Case 176 ' Invoicing Code
								' Same sizing pattern as the payment codes, combining invoice code
								' prefixes from Config with those from GroupConfig that are not
								' already present.
								S = "SELECT count(IInvoiceCode) as nbr FROM Config"
								Res = GInvoicingGIGlobal_definst.GI.ExecuteQueryWithResultNoNbr(S, RSC)
								If Res Then
									nbList = RSC.rdoColumns("nbr").Value
									S = "SELECT count(InvoiceCode) as nbr"
									S = S & " FROM GroupConfig"
									S = S & " WHERE Left(InvoiceCode,2) NOT IN"
									S = S & "(SELECT left(IInvoiceCode,2) FROM Config)"
									Res = GInvoicingGIGlobal_definst.GI.ExecuteQueryWithResultNoNbr(S, RSC)
								End If
								If Res Then
									nbList = nbList + RSC.rdoColumns("nbr").Value
									S = "SELECT left(IInvoiceCode,2) as SCode, left(IInvoiceCode,2) as SLabel"
									S = S & " FROM Config"
									S = S & " UNION "
									S = S & " SELECT Left(InvoiceCode,2) as SCode, Left(InvoiceCode,2) as SLabel"
									S = S & " FROM GroupConfig"
									Res = GInvoicingGIGlobal_definst.GI.ExecuteQueryWithResultNoNbr(S, RSC)
								End If
								BRefInfoPayment = True
							Case 104 ' price group
								S = "SELECT LTRIM(rtrim(Code)) AS SCode,ltrim(rtrim(Code))+' '+ltrim(rtrim(Label)) AS SLabel"
								S = S & " FROM PriceGroup"
								S = S & " WHERE CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal
								' The reserved price group is excluded with a not-equal condition.
								S = S & " AND Code" & GDataGDGlobal_definst.GD.ReservedPriceGroup.VBtoSQLDiff
								S = S & " ORDER BY Code"
								Res = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(S, RSC, nbList)
								DefaultLine = True
							Case 101 ' unit
								S = "SELECT ltrim(rtrim(Code)) as SCode,ltrim(rtrim(Code))+' '+ltrim(rtrim(Label)) as SLabel"
								S = S & " FROM Unit"
								S = S & " ORDER BY Code"
								Res = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(S, RSC, nbList)
								DefaultLine = True
							Case 44 ' family (infolistitem)
								S = "SELECT ltrim(rtrim(Code)) as SCode,ltrim(rtrim(Code))+' '+ltrim(rtrim(Label)) as SLabel"
								S = S & " FROM InfoListItem"
								S = S & " WHERE CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal
								S = S & " AND InfoList_Code" & New GBasic.GBString(GDataGDGlobal_definst.GD.GetSystemInfoList(GData.GDeclaration.EInfoListType.EProductFamily).Code).VBtoSQLEgal
								S = S & " ORDER BY Code"
								Res = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(S, RSC, nbList)
								DefaultLine = True
							Case 100 ' customer type
								S = "SELECT ltrim(rtrim(Code)) as SCode,ltrim(rtrim(Code))+' '+ltrim(rtrim(Label)) as SLabel"
								S = S & " FROM CustomerType"
								S = S & " ORDER BY Code"
								Res = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(S, RSC, nbList)
								DefaultLine = True
							Case 99 ' productType
								S = "SELECT ltrim(rtrim(Code)) as SCode,ltrim(rtrim(Code))+' '+ltrim(rtrim(Label)) as SLabel"
								S = S & " FROM ProductType"
								S = S & " ORDER BY Code"
								Res = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(S, RSC, nbList)
								DefaultLine = True
							Case 84 ' company
								S = "SELECT ltrim(rtrim(Code)) as SCode,ltrim(rtrim(Code))+' '+ltrim(rtrim(Name)) as SLabel"
								S = S & " FROM Company"
								S = S & " ORDER BY Code"
								Res = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(S, RSC, nbList)
							Case 57 ' currency
								S = "SELECT ltrim(rtrim(Code)) as SCode,ltrim(rtrim(Code))+' '+ltrim(rtrim(Label)) as SLabel"
								S = S & " FROM TCurrency "
								S = S & " ORDER BY Code"
								Res = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(S, RSC, nbList)
							Case 10 ' contract Customer
								S = "SELECT ltrim(rtrim(Code)) as SCode,ltrim(rtrim(Code))+' '+ltrim(rtrim(Name)) as SLabel"
								S = S & " FROM ContractCustomer"
								S = S & " WHERE CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal
								S = S & " ORDER BY Code"
								Res = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(S, RSC, nbList)
							Case 32 ' cashier
								S = "SELECT ltrim(rtrim(Code)) as SCode,ltrim(rtrim(Code))+' '+ltrim(rtrim(Name)) as SLabel"
								S = S & " FROM Cashier"
								S = S & " WHERE CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal
								S = S & " ORDER BY Code"
								Res = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(S, RSC, nbList)
							Case 31, 56 ' TaxLevelCode, TaxLevelPriceCode
								S = "SELECT DISTINCT Rate as SCode, Rate as SLabel"
								S = S & " FROM TaxPeriod"
								S = S & " WHERE CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal
								Res = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(S, RSC, nbList)
							Case 27 ' Account Code
								S = "SELECT Code as SCode, ltrim(rtrim(Code))+' '+Label as SLabel"
								S = S & " FROM TGroup as TG"
								S = S & " WHERE TG.CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal
								S = S & " AND TG.GroupType_Code" & GDataGDGlobal_definst.GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.EAccount).VBtoSQLEgal
								
								Res = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(S, RSC, nbList)
								' Two more rows are reserved for the system account entries
								' written after the default line. Example: 5 accounts give 5 + 2 +
								' 1 = 8 rows, with the default at index 5 and SYS_ACC_COM and
								' SYS_ACC_BED at 6 and 7.
								nbList = nbList + 2
								DefaultLine = True
							Case 118 ' FamilyCode
								S = "SELECT Code as SCode, ltrim(rtrim(Code))+' '+Label as SLabel"
								S = S & " FROM TGroup as TG"
								S = S & " WHERE TG.CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal
								S = S & " AND TG.GroupType_Code" & GDataGDGlobal_definst.GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.EFamily).VBtoSQLEgal
								
								Res = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(S, RSC, nbList)
								DefaultLine = True
							Case 119 ' ProductCode
								S = "SELECT Code as SCode, ltrim(rtrim(Code))+' '+Label as SLabel"
								S = S & " FROM TGroup as TG"
								S = S & " WHERE TG.CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal
								S = S & " AND TG.GroupType_Code" & GDataGDGlobal_definst.GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.EProduct).VBtoSQLEgal
								
								Res = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(S, RSC, nbList)
								DefaultLine = True
							Case 5, 78 ' PaymentCode, CashCode
								S = "SELECT Code as SCode, ltrim(rtrim(Code))+' '+Label as SLabel"
								S = S & " FROM PaymentType"
								S = S & " ORDER BY Code"
								Res = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(S, RSC, nbList)
								DefaultLine = True
							Case 20 ' cashdeskmodel
								S = "SELECT Code as SCode, ltrim(rtrim(Code))+' '+Label as SLabel"
								S = S & " FROM CashDeskModel"
								S = S & " WHERE CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal
								S = S & " ORDER BY Code"
								Res = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(S, RSC, nbList)
								DefaultLine = True
							Case 21 ' cashdesk
								S = "SELECT Code as SCode, ltrim(rtrim(Code))+' '+Label as SLabel"
								S = S & " FROM CashDesk"
								S = S & " WHERE CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal
								S = S & " ORDER BY Code"
								Res = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(S, RSC, nbList)
								DefaultLine = True
							Case 17 ' bank verif code
								S = "SELECT Code as SCode, ltrim(rtrim(Code))+' '+Label as SLabel"
								S = S & " FROM InfoListItem"
								S = S & " WHERE CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal
								S = S & " AND InfoList_Code" & New GBasic.GBString(GDataGDGlobal_definst.GD.GetSystemInfoList(GData.GDeclaration.EInfoListType.EBankVerification).Code).VBtoSQLEgal
								S = S & " ORDER BY Code"
								Res = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(S, RSC, nbList)
								DefaultLine = True
								
							Case Else
								nbList = 0
								' Unknown codes give an empty grid and leave without binding XTab
								' to the list.
								XTab.Redim(0, -1, 0, 2)
								
								Me.Cursor = System.Windows.Forms.Cursors.Default
								Exit Sub
						End Select
						
						' Extra rows are counted before sizing so the fill below stays within
						' bounds; their order is the query rows, then '*', then '<DEFAULT>'.
						If BRefInfoInvoicing Then
							nbList = nbList + 1
						End If
						If DefaultLine Then
							nbList = nbList + 1
						End If
						
						XTab.Redim(0, nbList - 1, 0, 2)
						If Res Then
							Do While Not RSC.EOF
								XTab.Value(I, CVALBOUND) = Trim(RSC.rdoColumns("SCode").Value)
								XTab.Value(I, CVAL) = Trim(RSC.rdoColumns("SLabel").Value)
								I = I + 1
								RSC.MoveNext()
							Loop
							If BRefInfoInvoicing Then
								XTab.Value(I, CVALBOUND) = "*"
								XTab.Value(I, CVAL) = "*"
								I = I + 1
							End If
							If DefaultLine Then
								XTab.Value(I, CVALBOUND) = "<DEFAULT>"
								XTab.Value(I, CVAL) = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDSpecialTranslation, GDeclaration.EAccSystem.ESTDefaultValue)
								I = I + 1
							End If
						End If
						' The array is sized again to the same nbList before the two system
						' account rows are written at the next free indexes.
						If RefInfo.Code = 27 Then
							XTab.Redim(0, nbList - 1, 0, 2)
							XTab.Value(I, CVALBOUND) = "SYS_ACC_COM"
							XTab.Value(I, CVAL) = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDSpecialTranslation, GDeclaration.EAccSystem.ESTComm)
							I = I + 1
							XTab.Value(I, CVALBOUND) = "SYS_ACC_BED"
							XTab.Value(I, CVAL) = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDSpecialTranslation, GDeclaration.EAccSystem.ESTBed)
						End If
						
						If BRefInfoPayment Then
							' Payment and invoicing codes are then completed with the values
							' already stored in this translation.
							LoadUserValues()
						End If
				End Select
				' Binding happens once, after all rows exist.
				XTab.BindToGrid(List)
				Me.Cursor = System.Windows.Forms.Cursors.Default
			End If
		End If
	End Sub
	
	''' <summary>
	''' Looks up the stored translation for each row's bound value; rows without a translation keep
	''' whatever column 2 already held, such as values copied in by LoadUserValues.
	''' </summary>
	Private Sub loadGridValTrans()
		Dim Row As Short
		Dim S As String = ""
		Dim Res As Boolean
		
		For Row = 0 To nbList - 1
			Res = Translation.Translate(XTab.Value(Row, CVALBOUND), S, False)
			' CrlfToVB is the reading counterpart of the VBToCrlf used when saving.
			If Res Then XTab.Value(Row, CVALTRANS) = GGlobal.CrlfToVB(S)
		Next Row
	End Sub
	
	''' <summary>
	''' Appends stored translation items whose value is not among the generated rows, so
	''' translations for codes no longer returned by the query stay visible and are written back on
	''' save. The stored value doubles as the display text, and the translation is copied in
	''' directly.
	''' </summary>
	Private Sub LoadUserValues()
		Dim I As Short
		Dim Row As Short
		Dim Trouve As Boolean
		Dim NewLength As Integer
		
		NewLength = nbList
		' Items are loaded on demand, and the collection is indexed from 1.
		If Translation.ItemList Is Nothing Then
			Translation.FindAllItem()
		End If
		For I = 1 To Translation.ItemList.Count
			' See if the value is already in the table
			Trouve = False
			' Only the rows present before this method started are searched, because nbList is
			' updated only at the end.
			For Row = 0 To nbList - 1
				If Translation.ItemList.Item(I).Val.Value = XTab.Value(Row, CVALBOUND) Then
					Trouve = True
					Exit For
				End If
			Next Row
			' take the new item and put it in the table
			If Not Trouve Then
				NewLength = NewLength + 1
				XTab.Redim(0, NewLength - 1, 0, NBCOL - 1)
				XTab.Value(NewLength - 1, CVALBOUND) = Translation.ItemList.Item(I).Val.Value
				XTab.Value(NewLength - 1, CVAL) = Translation.ItemList.Item(I).Val.Value
				XTab.Value(NewLength - 1, CVALTRANS) = Translation.ItemList.Item(I).ValTrans.Value
			End If
		Next 
		nbList = NewLength
	End Sub
	
	Private Sub List_AfterUpdate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles List.AfterUpdate
		' Any committed grid edit marks the form as modified, so closing asks for confirmation.
		Modify = True
	End Sub
	
	Private Sub mskCode_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskCode.Change
		UpdateContext()
		Modify = True
	End Sub
	
	Private Sub txtLabel_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtLabel.TextChanged
		UpdateContext()
		Modify = True
	End Sub
	
	Private Sub txtRefInfo_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtRefInfo.TextChanged
		' Defaults the label to the reference info name only when the user has not typed one.
		If txtLabel.Text = "" Then
			txtLabel.Text = txtRefInfo.Text
		End If
		' The grid is rebuilt for the new reference info and the OK state is re-evaluated, because
		' nbList may have changed.
		LoadGridVal()
		UpdateContext()
		Modify = True
	End Sub
	
	Private Sub txtRefInfo_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtRefInfo.DoubleClick
		' Opens the selection only while its button is enabled; it is disabled at load whenever
		' the stored reference info was found.
		If cmdSelectRefInfo.Enabled Then
			cmdSelectRefInfo_Click(cmdSelectRefInfo, New System.EventArgs())
		End If
	End Sub
	
	Private Sub frmTranslation_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		If Modify Then
			' Answering No keeps the form open; any other answer lets the close continue.
			If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EuserCancel) = MsgBoxResult.No Then
				e.Cancel = True
				Exit Sub
			End If
		End If
		
		On Error Resume Next
		' References are released, and errors raised while doing so are ignored.
		RefInfo = Nothing
		Translation = Nothing
		XTab = Nothing
	End Sub
End Class
