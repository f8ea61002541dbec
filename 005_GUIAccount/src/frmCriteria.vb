' Provides a modal editor for one report filter criterion: its code, its name, whether it is an
' equality or an inequality test, and its value. Init snapshots the caller's GCriteria, and the
' Load handler fills the combos and grids before assigning the Criteria property, whose setter
' picks the date, numeric, two-choice or list editor from the criterion code. Every editor handler
' writes straight into the same GCriteria object, sets _modify and calls UpdateContext to enable
' or disable OK. Cancel puts back the snapshot, while OK stores _modify in the criterion's Label
' flag. List criteria move items between two SortedDictionary collections that are mirrored into
' two DevExpress grids, and the chosen codes are stored as a comma-separated value.
Option Strict Off
Option Explicit On

Imports C1.Win.C1TrueDBGrid
Imports GBasic
Imports GData
Imports GReport
Imports SkiData.Windows.Forms
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.Data
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo


''' <summary>
''' Form handlers share the Criteria instance and the two item dictionaries, so Init must run before
''' the form loads, and the setter must run after the combos and grids exist.
''' </summary>
Friend Class frmCriteria
	Inherits System.Windows.Forms.Form
	
	
	' Constantes'
	'------------'
	Private Enum EfrmCriteria
		''' <summary>
		''' Message identifiers looked up with FindMessage in the frmCriteria message domain to get
		''' the form's captions and labels.
		''' </summary>
		ETitle
		ElblCriteria
		ElblVal
		ElblName
		EColCode
		EColName
		EWarningManyItems
	End Enum
	
	' adding rajouté suite export des menus
	Private Const CCODE As String = "Code"
	''' <summary>
	''' Column names shared by both DataTables and both grid views; the Code column is also the key
	''' read back from selected grid rows.
	''' </summary>
	Private Const CLABEL As String = "Label"
	
	
	' Code'
	'-----'
	Private _criteriaTmp As GCriteria = Nothing
	''' <summary>
	''' Snapshot of the criterion's code, equality flag, name and value taken in Init, restored one
	''' by one by Cancel.
	''' </summary>
	Private _oldCriteria As String = Nothing
	Private _oldEgality As Boolean = False
	Private _oldName As String = Nothing
	Private _oldValue As String = Nothing
	Private _firstPresentation As Boolean = True
	''' <summary>
	''' Set by every edit handler, including those raised while the setter fills controls; Load
	''' clears it after the first presentation so that only user edits count.
	''' </summary>
	Private _modify As Boolean = False
	
	''' <summary>
	''' Which value editor is shown, chosen by GetCriteriaType each time the Criteria setter runs.
	''' </summary>
	Private _criteriaType As EfrmType = EfrmType.EBoolean
	''' <summary>
	''' Criterion codes and their display texts, used only to fill cmbCriteria.
	''' </summary>
	Private _viList As C1.Win.C1TrueDBGrid.ValueItems = Nothing
	''' <summary>
	''' Period passed to MakeItemListAccount to gather the values recorded in the accounting data.
	''' </summary>
	Private _startDate As GBDate = Nothing
	Private _endDate As GBDate = Nothing
	''' <summary>
	''' True only after the five-argument Init; it then makes GetReportCriteriaToUse return
	''' _reportCriteria instead of the criterion's own code.
	''' </summary>
	Private _useSpecificReportCriteria As Boolean = False
	Private _reportCriteria As EReportCriteria
	''' <summary>
	''' Bounds read from the global configuration in Init; they limit the date picker and the date
	''' validation in UpdateContext.
	''' </summary>
	Private _maxDate As GBDate = Nothing
	Private _minDate As GBDate = Nothing
	
	''' <summary>
	''' Translated true and false texts shown on the two radio buttons, except for the invoice
	''' entries criterion.
	''' </summary>
	Private _trueMessage As String = Nothing
	Private _falseMessage As String = Nothing
	
	''' <summary>
	''' Column captions applied to both grids by SetGridDataSource, so LoadMessage must run first.
	''' </summary>
	Private _colCodeMessage As String = Nothing
	Private _colNameMessage As String = Nothing
	
	''' <summary>
	''' Row sources of the two grids, rebuilt from the dictionaries by UpdateGridViews on every
	''' change.
	''' </summary>
	Private _dataTableToSelect As DataTable = Nothing
	Private _dataTableSelected As DataTable = Nothing
	
	''' <summary>
	''' Both dictionaries are keyed by item code, so each code sits in at most one of them, and
	''' every enumeration returns it in code order. The joined criterion value therefore lists codes
	''' in ascending order.
	''' </summary>
	Private _selectedItems As New SortedDictionary(Of String, GItem)
	Private _itemsToSelect As New SortedDictionary(Of String, GItem)
	
	
	Private _criteria As GCriteria
	''' <summary>
	''' Assigning this property, at Load or when the criterion code changes, rebuilds the whole
	''' editor from the criterion's current fields.
	''' </summary>
	Private Property Criteria As GCriteria
		Get
			Return _criteria
		End Get
		Set(Value As GCriteria)
			_criteria = Value
			
			If Criteria IsNot Nothing Then
				' The code decides which of the four panels is visible. Exactly one panel is
				' shown, because GetCriteriaType always returns one of the four types.
				_criteriaType = GetCriteriaType(Criteria.Criteria.Value)
				
				PanelDate.Visible = (_criteriaType = EfrmType.EDate)
				PanelNumeric.Visible = (_criteriaType = EfrmType.ENumeric)
				PanelBoolean.Visible = (_criteriaType = EfrmType.EBoolean)
				PanelList.Visible = (_criteriaType = EfrmType.EList)
				
				
				' Setting the name box raises TextChanged, which writes the same name back and
				' sets _modify. Load resets _modify afterwards.
				TextBoxName.Text = Criteria.Name.Value
				
				SelectItem(cmbCriteria, Criteria.Criteria.Value)
				' IIf returns a boxed EEgalCriteria, so SelectItem matches it through its enum
				' branch as the underlying number.
				SelectItem(cmbEgality, IIf(Criteria.Egality.Value, EEgalCriteria.EEgal, EEgalCriteria.ENoEgal))
				
				Dim itemList As GItemList = Nothing
				Dim defaultValue As String = Nothing
				
				' Each branch takes the stored value, or a default when it is empty: today's date,
				' "0", the first choice's code, or an empty text for lists.
				Select Case GetReportCriteriaToUse()
					Case EReportCriteria.ERCValidityDate
						defaultValue = New GBDate().DateFormatString()
						If Not String.IsNullOrEmpty(Criteria.Value.Value) Then defaultValue = Criteria.Value.Value
						mskDate.Text = defaultValue
						
					Case EReportCriteria.ERCTicketPrice, EReportCriteria.ERCAmount
						defaultValue = "0"
						If Not String.IsNullOrEmpty(Criteria.Value.Value) Then defaultValue = Criteria.Value.Value
						mskNumeric.Text = defaultValue
						
					Case EReportCriteria.ERCOperationType, EReportCriteria.ERCSaleDeposit
						defaultValue = GetFirstBooleanCode()
						If Not String.IsNullOrEmpty(Criteria.Value.Value) Then defaultValue = Criteria.Value.Value
						' Choice two is checked only when the value equals the second code. Any
						' other value, including an unknown one, selects choice one.
						RadioButtonChoiceTwo.Checked = (defaultValue = GetSecondBooleanCode())
						RadioButtonChoiceOne.Checked = Not RadioButtonChoiceTwo.Checked
						' Invoice entries use the translated entry and exit texts; other
						' two-choice criteria use the true and false texts.
						If CDbl(Criteria.Criteria.Value) = ECriteria.EInvoiceEntries Then
							RadioButtonChoiceOne.Text = GGlobal.MMessage.FindMessage(EMessageLib.ELError, EMessageCode.EEntry)
							RadioButtonChoiceTwo.Text = GGlobal.MMessage.FindMessage(EMessageLib.ELError, EMessageCode.EExit)
						Else
							RadioButtonChoiceOne.Text = _trueMessage
							RadioButtonChoiceTwo.Text = _falseMessage
						End If
					Case Else
						defaultValue = String.Empty
						If Not String.IsNullOrEmpty(Criteria.Value.Value) Then defaultValue = Criteria.Value.Value
						' For list criteria, the list of candidates is built first and then split
						' according to the codes already stored in the value.
						itemList = MakeItemList()
						
						Dim itemToSelect As GItemList = Nothing
						Dim selectedItems As GItemList = Nothing
						' The split is computed before the text box is touched, because the text
						' box's change handler writes its text into the criterion value that
						' GetSelectionInLists reads. On success the codes go into the grids and
						' the free-text box is emptied. Otherwise the raw value stays as free text
						' and every item is offered.
						If GetSelectionInLists(itemList, itemToSelect, selectedItems) Then
							TextBoxValueText.Text = String.Empty
							UpdateInternalLists(itemToSelect, selectedItems)
						Else
							TextBoxValueText.Text = defaultValue
							UpdateInternalLists(itemList, Nothing)
						End If
				End Select
				
				' Re-evaluates the OK button for the editor that was just shown.
				UpdateContext()
			End If
		End Set
	End Property
	
	Public Sub Init(reportCriteria As EReportCriteria, ByRef pCriteria As GCriteria, ByRef pviList As C1.Win.C1TrueDBGrid.ValueItems, ByRef startDate As GBDate, ByRef endDate As GBDate)
		' The four-argument overload clears _useSpecificReportCriteria, so the flag and the report
		' criterion must be set after that call, not before it.
		Init(pCriteria, pviList, startDate, endDate)
		
		_reportCriteria = reportCriteria
		_useSpecificReportCriteria = True
	End Sub
	
	
	Public Sub Init(ByRef pCriteria As GCriteria, ByRef pviList As C1.Win.C1TrueDBGrid.ValueItems)
		' Criteria with no period use two new, default GBDate instances as start and end.
		Call Init(pCriteria, pviList, New GBDate, New GBDate)
	End Sub


	Public Sub Init(ByRef pCriteria As GCriteria, ByRef pviList As C1.Win.C1TrueDBGrid.ValueItems, ByRef startDate As GBDate, ByRef endDate As GBDate)
		
		' The form edits this same object in place, which is why its fields are copied first, so
		' Cancel can restore them.
		_criteriaTmp = pCriteria
		_oldCriteria = _criteriaTmp.Criteria.Value
		_oldEgality = _criteriaTmp.Egality.Value
		_oldName = _criteriaTmp.Name.Value
		_oldValue = _criteriaTmp.Value.Value
		
		_startDate = startDate
		_endDate = endDate
		_viList = pviList
		
		_maxDate = UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.EndDate
		_minDate = UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.StartDate
		
		' The numeric editor displays values in the main currency's format.
		mskNumeric.ViewFormat = UpgradeSupport.GDataGDGlobal_definst.GD.MainCurrency.GetFormatCurr(True)
		
		_useSpecificReportCriteria = False
	End Sub
	
	
	Private Sub frmCriteria_Load(eventSender As System.Object, eventArgs As System.EventArgs) Handles MyBase.Load
		' Order matters here. Messages supply the grid captions, the combos must hold their items
		' before the setter selects in them, and the grids must exist before the setter fills
		' them.
		LoadMessage()
		LoadcmbCriteria()
		LoadcmbEgality()
		
		SetGridDataSource()
		
		Criteria = _criteriaTmp
		' The Label flag starts False and is set to _modify only when OK is pressed. Since _modify
		' is cleared just after the setter, edits made while the form was being filled are
		' ignored.
		Criteria.Label.Value = False
		_modify = False
		_firstPresentation = False
	End Sub
	
	
	Private Sub LoadMessage()
		
		cmdOK.Text = UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EDGMOK)
		cmdCancel.Text = UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EDGMCancel)
		
		Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADfrmCriteria, EfrmCriteria.ETitle)
		
		LabelName.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADfrmCriteria, EfrmCriteria.ElblName)
		LabelValue.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADfrmCriteria, EfrmCriteria.ElblVal)
		LabelCriteria.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADfrmCriteria, EfrmCriteria.ElblCriteria)
		
		_trueMessage = UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetCleanMessage(UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.ETrueMess))
		_falseMessage = UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetCleanMessage(UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EFalseMess))
		_colCodeMessage = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADfrmCriteria, EfrmCriteria.EColCode)
		_colNameMessage = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADfrmCriteria, EfrmCriteria.EColName)
	End Sub
	
	
	Private Sub LoadcmbCriteria()
		cmbCriteria.Items.Clear()
		' Each combo item pairs a criterion code with its display text; SelectItem later matches
		' on the code.
		For Each vi As C1.Win.C1TrueDBGrid.ValueItem In _viList.Values
			Dim oneToOneRelationStruct As New OneToOneRelationStruct(vi.Value, CStr(vi.DisplayValue))
			cmbCriteria.Items.Add(oneToOneRelationStruct)
		Next vi
	End Sub
	
	
	Private Sub LoadcmbEgality()
		cmbEgality.Items.Clear()
		' Two fixed entries, equal and not equal, each labelled with its translated message.
		Dim oneToOneRelationStruct As New OneToOneRelationStruct(EEgalCriteria.EEgal, GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, EEgalCriteria.EEgal))
		cmbEgality.Items.Add(oneToOneRelationStruct)
		oneToOneRelationStruct = New OneToOneRelationStruct(EEgalCriteria.ENoEgal, GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, EEgalCriteria.ENoEgal))
		cmbEgality.Items.Add(oneToOneRelationStruct)
	End Sub
	
	
	Private Sub cmdCancel_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdCancel.Click
		' Puts back the values saved in Init, because every edit was already written into the
		' caller's object. Label is forced to False.
		Criteria.Criteria.Value = _oldCriteria
		Criteria.Egality.Value = _oldEgality
		Criteria.Label.Value = False
		Criteria.Name.Value = _oldName
		Criteria.Value.Value = _oldValue
		
		Me.Close()
	End Sub
	
	
	Private Sub cmdOK_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdOK.Click
		
		' The caller sees True in Label only if some edit happened after the form finished
		' loading.
		Criteria.Label.Value = _modify
		
		Me.Close()
		
	End Sub
	
	
	Private Sub TextBoxName_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBoxName.TextChanged
		Criteria.Name.Value = TextBoxName.Text
		_modify = True
		UpdateContext()
	End Sub
	
	Private Sub mskDate_Change(Sender As Object, e As EventArgs) Handles mskDate.Change
		' The mask text is stored unparsed; UpdateContext decides whether it is a valid date
		' within range.
		Criteria.Value.Value = mskDate.Text
		_modify = True
		UpdateContext()
	End Sub
	
	
	Private Sub cmdChooseDate_Click(sender As System.Object, e As System.EventArgs) Handles cmdChooseDate.Click
		Dim refresh As New GBBoolean
		Dim newDate As New GBDate
		
		' The day picker is limited to the configured date range. The chosen date is copied into
		' the mask only when the returned refresh flag is False, and that copy raises
		' mskDate_Change.
		Call UpgradeSupport.GUIGUIGlobal_definst.GU.ShowDay(_minDate, _maxDate, newDate, refresh)
		
		If Not refresh.Value Then
			mskDate.Text = newDate.DateFormatString()
		End If
	End Sub
	
	
	
	Private Sub mskNumeric_Change(Sender As Object, e As GXNumeric.GNumeric.ChangeEventArgs) Handles mskNumeric.Change
		Criteria.Value.Value = mskNumeric.Text
		_modify = True
		UpdateContext()
	End Sub
	
	
	Private Sub RadioButtonChoice_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles RadioButtonChoiceOne.CheckedChanged, RadioButtonChoiceTwo.CheckedChanged
		' Both buttons raise this event when the choice flips. The checks read the final state, so
		' the value always follows whichever button is checked.
		If RadioButtonChoiceOne.Checked Then
			Criteria.Value.Value = GetFirstBooleanCode()
		ElseIf RadioButtonChoiceTwo.Checked Then 
			Criteria.Value.Value = GetSecondBooleanCode()
		End If
		
		_modify = True
		UpdateContext()
	End Sub
	
	
	Private Sub TextBoxValueText_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBoxValueText.TextChanged
		' Any free text disables the item lists, and UpdateGridViews disables the text box while
		' any item is selected, so only one of the two ways of giving a value is usable at a time.
		PanelLists.Enabled = String.IsNullOrEmpty(TextBoxValueText.Text)	
		Criteria.Value.Value = TextBoxValueText.Text
		_modify = True
		UpdateContext()
	End Sub
	
	'adding ajoute d'un critere bouton '>'
	Private Sub cmdAdd_Click(sender As System.Object, e As System.EventArgs) Handles cmdAdd.Click
		' Moves each selected row's item from the candidates to the chosen items, looked up by the
		' code in the row's Code cell. Codes not present among the candidates are skipped.
		Dim rowHandles() As Integer = GridViewToSelect.GetSelectedRows()
		If rowHandles IsNot Nothing AndAlso rowHandles.Length > 0 Then
			For Each rowHandle As Integer In rowHandles
				Dim code As String = CStr(GridViewToSelect.GetRowCellValue(rowHandle, CCODE))
				If _itemsToSelect.ContainsKey(code) Then
					_selectedItems(code) = _itemsToSelect(code)
					_itemsToSelect.Remove(code)
				End If
			Next
			
			UpdateGridViews()
			
			' The value is rebuilt from all chosen items in code order. For example, choosing B
			' and then A gives "A, B", which GetCodesInCriteria later splits back into A and B.
			Dim criteriaValue As String = String.Empty
			For Each item As GItem In _selectedItems.Values
				If Not String.IsNullOrEmpty(criteriaValue) Then criteriaValue += ", "
				criteriaValue += item.Code
			Next
			Criteria.Value.Value = criteriaValue
		End If
		
		' This runs even when no row was selected, so pressing the button with an empty selection
		' still counts as an edit.
		_modify = True
		UpdateContext()
	End Sub
	
	'adding ajout du supprimer (bouton <) d'un critere rajout d'un code pour supprimer un critere selectionné
	Private Sub cmdDelete_Click(sender As System.Object, e As System.EventArgs) Handles cmdDelete.Click
		' Mirror of cmdAdd_Click: the selected chosen items go back to the candidates, and the
		' value is rebuilt from what remains. Removing every item leaves an empty value.
		Dim rowHandles() As Integer = GridViewSelected.GetSelectedRows()
		If rowHandles IsNot Nothing AndAlso rowHandles.Length > 0 Then
			For Each rowHandle As Integer In rowHandles
				Dim code As String = CStr(GridViewSelected.GetRowCellValue(rowHandle, CCODE))
				If _selectedItems.ContainsKey(code) Then
					_itemsToSelect(code) = _selectedItems(code)
					_selectedItems.Remove(code)
				End If
			Next
			
			UpdateGridViews()
			
			' An empty value after the last removal means the next presentation offers every item
			' again, as GetSelectionInLists does when no codes are stored.
			Dim criteriaValue As String = String.Empty
			For Each item As GItem In _selectedItems.Values
				If Not String.IsNullOrEmpty(criteriaValue) Then criteriaValue += ", "
				criteriaValue += item.Code
			Next
			Criteria.Value.Value = criteriaValue
		End If
		
		_modify = True
		UpdateContext()
	End Sub
	
	
	Private Sub UpdateContext()
		Dim isValid As Boolean = True
		
		' Dates must pass the global field check, parse, and fall between _minDate and _maxDate.
		' Numbers only have to parse. Two-choice values need one button checked. Lists are always
		' accepted.
		Select Case _criteriaType
			Case EfrmType.EDate
				isValid = UpgradeSupport.GUIGUIGlobal_definst.GU.IsDateFieldValid(mskDate.Text)
				Dim date1 As New GBDate
				isValid = isValid AndAlso DateTime.TryParse(mskDate.Text, date1.Value)
				isValid = isValid AndAlso date1.IsSupOrEgalTo(_minDate)
				isValid = isValid AndAlso date1.IsInfOrEgalTo(_maxDate)
			Case EfrmType.ENumeric
				Dim value As New GBDouble
				isValid = Double.TryParse(mskNumeric.Text, value.Value)
			Case EfrmType.EBoolean
				isValid = RadioButtonChoiceOne.Checked OrElse RadioButtonChoiceTwo.Checked
			Case EfrmType.EList
		End Select
		
		' The button takes whatever GU.IsFieldValid returns for the computed flag and the value
		' label.
		cmdOK.Enabled = UpgradeSupport.GUIGUIGlobal_definst.GU.IsFieldValid(isValid, LabelValue)
	End Sub
	
	
	''' <summary>
	''' The code returned here is what choice one writes into the criterion, and what the setter
	''' uses as the default value. GetSecondBooleanCode gives the matching code for choice two.
	''' </summary>
	Private Function GetFirstBooleanCode() As String
		
		If CBool(Criteria.Criteria.Value) = (CDbl(Criteria.Criteria.Value) = ECriteria.EPrestationInvoice) Then
			Return "1"
			
		ElseIf CBool(Criteria.Criteria.Value) = (CDbl(Criteria.Criteria.Value) = ECriteria.EInvoiceEntries) Then 
			Return "A"
			
		End If
		
		Return String.Empty
	End Function
	
	
	Private Function GetSecondBooleanCode() As String
		
		If CBool(Criteria.Criteria.Value) = (CDbl(Criteria.Criteria.Value) = ECriteria.EPrestationInvoice) Then
			Return "0"
			
		ElseIf CBool(Criteria.Criteria.Value) = (CDbl(Criteria.Criteria.Value) = ECriteria.EInvoiceEntries) Then 
			Return "I"
			
		End If
		
		Return String.Empty
	End Function
	
	
	''' <summary>
	''' Builds the candidate items for list criteria from the report criterion in use, mostly from
	''' the current company's data. Criteria with no branch, and ERCValidity, give Nothing, which
	''' GetSelectionInLists treats as having no list.
	''' </summary>
	Private Function MakeItemList() As GItemList
		Dim itemList As GItemList = Nothing
		
		Select Case GetReportCriteriaToUse()
			Case EReportCriteria.ERCPriceGroup
				itemList = GPriceGroup.MakeItemListWithoutCode(GGlobal.UI.company, False)
			Case EReportCriteria.ERCCashDeskModel
				itemList = GCashDeskModel.MakeItemListWithoutCode(GGlobal.UI.company, False)
			Case EReportCriteria.ERCCashDesk
				itemList = GCashDesk.MakeItemListWithoutCode(GGlobal.UI.company, False)
			Case EReportCriteria.ERCUser
				itemList = GCashier.MakeItemListWithoutCode(GGlobal.UI.company.Code, False)
			Case EReportCriteria.ERCPaper
				itemList = GPaper.MakeItemListWithoutCode(GGlobal.UI.company, False)
			Case EReportCriteria.ERCContractCustomer
				itemList = GContractCustomer.MakeItemListWithoutCode(GGlobal.UI.company, False)
			Case EReportCriteria.ERCTicket
				itemList = GTicket.MakeItemListWithoutCode(GGlobal.UI.company, False)
			Case EReportCriteria.ERCProductType
				itemList = GProductType.MakeItemListWithoutCode(GGlobal.UI.company, False)
			Case EReportCriteria.ERCCustomerType
				itemList = GCustomerType.MakeItemListWithoutCode(GGlobal.UI.company, False)
			Case EReportCriteria.ERCUnit
				itemList = GUnit.MakeItemListWithoutCode(GGlobal.UI.company, False)
			Case EReportCriteria.ERCValidity
				itemList = Nothing
			Case EReportCriteria.ERCGRPTicketAcc
				itemList = GGroup.MakeItemListWithoutCode(GGlobal.UI.company, GData.GDeclaration.EGroupTypeCode.EGroupAccountCode, False)
			Case EReportCriteria.ERCGRPTicketType
				itemList = GGroup.MakeItemListWithoutCode(GGlobal.UI.company, GData.GDeclaration.EGroupTypeCode.EGroupTicketType, False)
			Case EReportCriteria.ERCStatGroup
				itemList = GGroup.MakeItemListWithoutCode(GGlobal.UI.company, GData.GDeclaration.EGroupTypeCode.EGroupStatCode, False)
			Case EReportCriteria.ERCPaymentType
				itemList = GPaymentType.MakeItemListWithoutCode(GGlobal.UI.company, False)
			Case EReportCriteria.ERCFree
				itemList = GInfoListItem.MakeItemListWithoutCode(GGlobal.UI.company, New GBString(UpgradeSupport.GDataGDGlobal_definst.GD.GetSystemInfoList(GData.GDeclaration.EInfoListType.EFree).Code), False)
			' These criteria have no reference table, so their candidates are the distinct values
			' found in the accounting data for the period.
			Case EReportCriteria.ERCFreeInfo1,
				EReportCriteria.ERCFreeInfo2,
				EReportCriteria.ERCShift,
				EReportCriteria.ERCCardCompany,
				EReportCriteria.ERCCardNumber,
				EReportCriteria.ERCPaymentMoreInfo,
				EReportCriteria.ERCRecycledDate,
				EReportCriteria.ERCSerialNumber,
				EReportCriteria.ERCTicketNumber,
				EReportCriteria.ERCVoucher,
				EReportCriteria.ERCMoreInfoPerDate,
				EReportCriteria.ERCSupervisorCode,
				EReportCriteria.ERCExternalref
				
				itemList = MakeItemListAccount()
				
			Case EReportCriteria.ERCContractCustomerType
				itemList = GInfoListItem.MakeItemListWithoutCode(GGlobal.UI.company, New GBString(UpgradeSupport.GDataGDGlobal_definst.GD.GetSystemInfoList(GData.GDeclaration.EInfoListType.ECustomerContract).Code), False)
			Case EReportCriteria.ERCContractType
				' Contract types come from the message library: each message found in the
				' EIContractType library becomes an item whose code is the message code and whose
				' label is the message text.
				itemList = New GItemList(False, False)
				Dim message As New GMessage
				Dim isMsgFound As Boolean = UpgradeSupport.GDataGDGlobal_definst.GD.MMessage.FindFirstMessage(EMessageLib.EIContractType, message)
				Do While isMsgFound
					itemList.Add(New GItem(CStr(message.Code), String.Empty, message.Message))
					isMsgFound = UpgradeSupport.GDataGDGlobal_definst.GD.MMessage.FindNextMessage(message)
				Loop 
			Case EReportCriteria.ERCContract
				itemList = GContract.MakeItemListWithoutCode(GGlobal.UI.company, False)
			Case EReportCriteria.ERCVATRate
				itemList = GTax.MakeItemListTaxRate(GGlobal.UI.company, False)
				
				If itemList IsNot Nothing Then
					' Rate codes are rewritten in invariant form so that the stored value does not
					' depend on the culture. Under a culture with a comma separator, "5,5" parses
					' to 5.5 and is stored as "5.5".
					For Each item As GItem In itemList
						item.Code = CDbl(item.Code).ToString(System.Globalization.CultureInfo.InvariantCulture)
					Next
				End If
			Case EReportCriteria.ECRAnomalieCode
				itemList = UpgradeSupport.GReportGRGlobal_definst.GR.MakeErrorItemList()
		End Select
		
		Return itemList
	End Function
	
	
	''' <summary>
	''' Both grids get the same two-column table. The code column is narrow and sorted ascending,
	''' the label column is unsorted, and neither column can be moved.
	''' </summary>
	Private Sub SetGridDataSource()
		'-- GridViewToSelect
		_dataTableToSelect = New DataTable()
		_dataTableToSelect.Columns.Add(CCODE, GetType(String))
		_dataTableToSelect.Columns.Add(CLABEL, GetType(String))
		
		Me.GridToSelect.DataSource = _dataTableToSelect
		
		Dim columnCode As GridColumn = GridViewToSelect.Columns(CCODE)
		columnCode.Caption = _colCodeMessage
		columnCode.Width = 25
		columnCode.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Default
		columnCode.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
		columnCode.SortOrder = ColumnSortOrder.Ascending
		columnCode.OptionsColumn.AllowMove = False
		
		Dim columnLabel As GridColumn = GridViewToSelect.Columns(CLABEL)
		columnLabel.Caption = _colNameMessage
		columnLabel.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Default
		columnLabel.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
		columnLabel.SortOrder = ColumnSortOrder.None
		columnLabel.OptionsColumn.AllowMove = False
		
		'-- GridViewSelected
		_dataTableSelected = New DataTable()
		_dataTableSelected.Columns.Add(CCODE, GetType(String))
		_dataTableSelected.Columns.Add(CLABEL, GetType(String))
		
		Me.GridSelected.DataSource = _dataTableSelected
		
		columnCode = GridViewSelected.Columns(CCODE)
		columnCode.Caption = _colCodeMessage
		columnCode.Width = 25
		columnCode.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Default
		columnCode.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
		columnCode.SortOrder = ColumnSortOrder.Ascending
		columnCode.OptionsColumn.AllowMove = False
		
		columnLabel = GridViewSelected.Columns(CLABEL)
		columnLabel.Caption = _colNameMessage
		columnLabel.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Default
		columnLabel.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
		columnLabel.SortOrder = ColumnSortOrder.None
		columnLabel.OptionsColumn.AllowMove = False
	End Sub
	
	
	Private Sub UpdateInternalLists(listToSelect As GItemList, selectedlist As GItemList)
		' Rebuilds both dictionaries from the given lists. A Nothing or empty list leaves its side
		' empty, and a repeated code keeps the last item seen.
		_itemsToSelect.Clear()
		If listToSelect IsNot Nothing AndAlso listToSelect.Count > 0 Then
			For Each item As GItem In listToSelect
				_itemsToSelect(item.Code) = item
			Next
		End If
		
		_selectedItems.Clear()
		If selectedlist IsNot Nothing AndAlso selectedlist.Count > 0 Then
			For Each item As GItem In selectedlist
				_selectedItems(item.Code) = item
			Next
		End If
		
		UpdateGridViews()
	End Sub
	
	
	Private Sub UpdateGridViews()
		' While any item is chosen, free text cannot be typed.
		TextBoxValueText.Enabled = (_selectedItems.Count = 0)
		
		' The first group of criteria leaves column visibility unchanged. Contract types show only
		' labels, since their codes are message numbers. More-info per date shows only codes.
		' Everything else shows both columns.
		Select Case GetReportCriteriaToUse()
			Case EReportCriteria.ERCFreeInfo1,
				EReportCriteria.ERCFreeInfo2,
				EReportCriteria.ERCShift,
				EReportCriteria.ERCCardCompany,
				EReportCriteria.ERCCardNumber,
				EReportCriteria.ERCVATRate,
				EReportCriteria.ERCPaymentMoreInfo,
				EReportCriteria.ERCRecycledDate,
				EReportCriteria.ERCSerialNumber,
				EReportCriteria.ERCTicketNumber,
				EReportCriteria.ERCVoucher
				
			Case EReportCriteria.ERCContractType
				GridViewToSelect.Columns(CLABEL).Visible = True
				GridViewSelected.Columns(CLABEL).Visible = True
				GridViewToSelect.Columns(CCODE).Visible = False
				GridViewSelected.Columns(CCODE).Visible = False
				
			Case EReportCriteria.ERCUnit,
				EReportCriteria.ERCAMPM,
				EReportCriteria.ERCTicketPrice,
				EReportCriteria.ERCPaper,
				EReportCriteria.ERCContract,
				EReportCriteria.ERCOperationType,
				EReportCriteria.ERCValidityDate,
				EReportCriteria.ERCAmount,
				EReportCriteria.ERCSaleDeposit,
				EReportCriteria.ERCContractCustomerType
				
				GridViewToSelect.Columns(CLABEL).Visible = True
				GridViewSelected.Columns(CLABEL).Visible = True
				GridViewToSelect.Columns(CCODE).Visible = True
				GridViewSelected.Columns(CCODE).Visible = True
				
			Case EReportCriteria.ERCMoreInfoPerDate
				
				GridViewToSelect.Columns(CLABEL).Visible = False
				GridViewSelected.Columns(CLABEL).Visible = False
				GridViewToSelect.Columns(CCODE).Visible = True
				GridViewSelected.Columns(CCODE).Visible = True
				
			Case Else
				GridViewToSelect.Columns(CLABEL).Visible = True
				GridViewSelected.Columns(CLABEL).Visible = True
				GridViewToSelect.Columns(CCODE).Visible = True
				GridViewSelected.Columns(CCODE).Visible = True
				
		End Select
		
		' Rows are added in dictionary order, so both grids list items by code even before the
		' column sort applies.
		_dataTableToSelect.Rows.Clear()
		If _itemsToSelect IsNot Nothing AndAlso _itemsToSelect.Count > 0 Then
			For Each item As GItem In _itemsToSelect.Values
				_dataTableToSelect.Rows.Add(New Object() {item.Code, item.Label})
			Next
		End If
		GridToSelect.Update()
		
		_dataTableSelected.Rows.Clear()
		If _selectedItems IsNot Nothing AndAlso _selectedItems.Count > 0 Then
			For Each item As GItem In _selectedItems.Values
				_dataTableSelected.Rows.Add(New Object() {item.Code, item.Label})
			Next
		End If
		GridSelected.Update()
	End Sub
	
	
	Private Function GetCodesInCriteria() As String()
		' Splits the stored value on commas and trims each part. For example, "A, B," gives "A",
		' "B" and "". An empty value gives Nothing, not an empty array.
		If Criteria IsNot Nothing AndAlso Not String.IsNullOrEmpty(Criteria.Value.Value) Then
			Dim codes() As String = Criteria.Value.Value.Split(","c)
			If codes IsNot Nothing AndAlso codes.Length > 0 Then
				Dim trimedCodes() As String = New String(codes.Length - 1) {}
				For index As Integer = 0 To codes.Length - 1
					trimedCodes(index) = Trim(codes(index))
				Next
				Return trimedCodes
			End If
		End If
		Return Nothing
	End Function
	
	
	''' <summary>
	''' Same codes as GetCodesInCriteria, as keys mapped to Nothing, so repeated codes collapse to
	''' one entry. Returns Nothing when the value is empty.
	''' </summary>
	Private Function GetCodesDictionaryInCriteria() As Dictionary(Of String, GItem)
		Dim dictionary As Dictionary(Of String, GItem) = Nothing
			
		If Criteria IsNot Nothing AndAlso Not String.IsNullOrEmpty(Criteria.Value.Value) Then
			
			Dim codes() As String = GetCodesInCriteria()
			If codes IsNot Nothing AndAlso codes.Length > 0 Then
				dictionary = New Dictionary(Of String, GItem)()
				For Each code As String In codes
					dictionary(code) = Nothing
				Next
			End If
		End If
			
		Return dictionary
	End Function
	
	
	
	Private Function GetSelectionInLists(allItems As GItemList, ByRef itemsToSelect As GItemList, ByRef selectedItems As GItemList) As Boolean
		
		' False means no list is available. The setter then shows the value as free text and loads
		' the grids from allItems, which may be empty.
		If allItems Is Nothing OrElse allItems.Count = 0 Then
			
			itemsToSelect = Nothing
			selectedItems = Nothing
			Return False
			
		Else
			
			Dim codes() As String = GetCodesInCriteria()
			
			' No stored codes means nothing is chosen yet, so every item is a candidate.
			If codes Is Nothing OrElse codes.Length = 0 Then
				
				itemsToSelect = allItems
				selectedItems = Nothing
				Return True
				
			Else
				
				Dim itemByCode As New Dictionary(Of String, GItem)()
				For Each item As GItem In allItems
					itemByCode(item.Code) = item
				Next
				
				' A single stored code that is not in the list rejects the whole split. For
				' example, "A, X" with items A, B and C returns False, so the value is kept as
				' free text. A trailing comma fails the same way, because it adds an empty code.
				For Each code As String In codes
					If Not itemByCode.ContainsKey(code) Then
						
						itemsToSelect = Nothing
						selectedItems = Nothing
						Return False
						
					End If
				Next
				
				selectedItems = New GItemList(True, False)
				itemsToSelect = New GItemList(True, False)
				
				' selectedItems
				For Each code As String In codes
					If itemByCode.ContainsKey(code) Then
						selectedItems.Add(itemByCode(code))
						itemByCode.Remove(code)
					End If
				Next
				
				' itemsToSelect
				For Each code As String In itemByCode.Keys
					itemsToSelect.Add(itemByCode(code))
				Next
				
				Return True
				
			End If
			
		End If
		
	End Function
	
	
	Private Sub GridViewToSelect_SelectionChanged(sender As Object, e As DevExpress.Data.SelectionChangedEventArgs) Handles GridViewToSelect.SelectionChanged
		Dim rowHandles() As Integer = GridViewToSelect.GetSelectedRows()
		' Add is usable only while some candidate row is selected; Delete follows the same rule
		' for the chosen grid.
		cmdAdd.Enabled = (rowHandles IsNot Nothing AndAlso rowHandles.Length > 0)
	End Sub
	
	
	Private Sub GridViewSelected_SelectionChanged(sender As Object, e As DevExpress.Data.SelectionChangedEventArgs) Handles GridViewSelected.SelectionChanged
		Dim rowHandles() As Integer = GridViewSelected.GetSelectedRows()
		cmdDelete.Enabled = (rowHandles IsNot Nothing AndAlso rowHandles.Length > 0)
	End Sub
	
	
	Private Sub GridViewToSelect_CustomDrawCell(sender As Object, e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles GridViewToSelect.CustomDrawCell
		' The drawing is not marked as handled, so the grid still draws the cell, using the colour
		' set here: black while the lists are enabled and a pale caption colour while free text
		' disables them.
		If PanelLists.Enabled Then
			e.Appearance.BeginUpdate()
			e.Appearance.ForeColor = Color.Black
			e.Appearance.EndUpdate()
			e.Handled = False
		Else
			e.Appearance.BeginUpdate()
			e.Appearance.ForeColor = SystemColors.GradientActiveCaption
			e.Appearance.EndUpdate()
			e.Handled = False
		End If
	End Sub
	
	
	Private Sub GridViewToSelect_CustomDrawColumnHeader(sender As Object, e As DevExpress.XtraGrid.Views.Grid.ColumnHeaderCustomDrawEventArgs) Handles GridViewToSelect.CustomDrawColumnHeader
		GridView_CustomDrawColumnHeader(e)
	End Sub
	
	Private Sub GridViewSelected_CustomDrawColumnHeader(sender As Object, e As DevExpress.XtraGrid.Views.Grid.ColumnHeaderCustomDrawEventArgs) Handles GridViewSelected.CustomDrawColumnHeader
		GridView_CustomDrawColumnHeader(e)
	End Sub
	
	
	Private Sub GridView_CustomDrawColumnHeader(e As DevExpress.XtraGrid.Views.Grid.ColumnHeaderCustomDrawEventArgs)
		' Header text is dimmed like the cells while the lists are disabled.
		If PanelLists.Enabled Then
			e.Appearance.ForeColor = SystemColors.ActiveCaptionText
		Else
			e.Appearance.ForeColor = SystemColors.InactiveCaptionText
		End If
		
		' For a sorted column, the built-in sort glyph is replaced by an image from
		' imageListSortOrder: image 1 for a descending sort, image 0 otherwise.
		If e.Column IsNot Nothing AndAlso e.Column.SortOrder <> ColumnSortOrder.None Then
			
			Dim el As DrawElementInfo = Nothing
			For Each item As DrawElementInfo In e.Info.InnerElements
				If TypeOf item.ElementPainter Is DevExpress.Utils.Drawing.SortedShapeObjectPainter Then
					el = item
					Exit For
				End If
			Next
			
			If el IsNot Nothing Then
				' The glyph's bounds are emptied so that the painter draws the header without it,
				' and then restored so the custom image can be centred on that spot, shifted 5
				' pixels left and 1 pixel up.
				Dim bounds As System.Drawing.Rectangle = el.ElementInfo.Bounds
				el.ElementInfo.Bounds = Rectangle.Empty
				e.Painter.DrawObject(e.Info)
				el.ElementInfo.Bounds = bounds
				
				Dim index As Integer = IIf(e.Column.SortOrder = ColumnSortOrder.Descending, 1, 0)
				e.Graphics.DrawImageUnscaled(imageListSortOrder.Images(index), CInt(bounds.X + (bounds.Width - imageListSortOrder.ImageSize.Width) / 2 - 5), CInt(bounds.Y + (bounds.Height - imageListSortOrder.ImageSize.Height) / 2 - 1))
				
				' Handled is set only when the custom image was drawn; otherwise the grid paints
				' the header itself.
				e.Handled = True
			End If
			
		End If
	End Sub
	
	
	Private Sub GridViewToSelect_DoubleClick(sender As System.Object, e As System.EventArgs) Handles GridViewToSelect.DoubleClick
		' Double-clicking a row acts like the matching arrow button, on whatever rows are
		' selected.
		cmdAdd_Click(Me, EventArgs.Empty)
	End Sub
	
	
	Private Sub GridSelected_DoubleClick(sender As System.Object, e As System.EventArgs) Handles GridSelected.DoubleClick
		cmdDelete_Click(Me, EventArgs.Empty)
	End Sub
	
	
	Private Function GetReportCriteriaToUse() As EReportCriteria
		' Falls back to ERCAmount when neither a specific report criterion nor a criterion is set.
		Dim reportCriteria As EReportCriteria = EReportCriteria.ERCAmount
		
		If _useSpecificReportCriteria Then
			reportCriteria = _reportCriteria
		ElseIf Criteria IsNot Nothing Then
			' Otherwise the criterion's own code is read as the report criterion number.
			reportCriteria = CInt(Criteria.Criteria.Value)
		End If
		
		Return reportCriteria
	End Function
	
	
	Private Function GetCriteriaType(reportCriteria As String) As EfrmType
		Dim criteriaType As EfrmType = EfrmType.EBoolean
		
		' Validity gives the date editor, amount and ticket price give the numeric editor, the two
		' invoice criteria give the two-choice editor, and any other code gives the list editor.
		Select Case reportCriteria
			Case ECriteria.EValidity
				criteriaType = EfrmType.EDate
				
			Case ECriteria.EAmount, ECriteria.ETicketPrice
				criteriaType = EfrmType.ENumeric
				
			Case ECriteria.EPrestationInvoice, ECriteria.EInvoiceEntries
				criteriaType = EfrmType.EBoolean
				
			Case Else
				criteriaType = EfrmType.EList
		End Select

		
		Return criteriaType
	End Function
	
	Private Enum EfrmType
		EDate
		ENumeric
		EBoolean
		EList
	End Enum
	
	
	''' <summary>
	''' Selects the item of the combo whose value is Value (a criterion code or an EEgalCriteria);
	''' none when no item has it.
	''' </summary>
	Private Sub SelectItem(combo As ComboBox, value As Object)
		' Enum values are compared as their number and any other value as trimmed text, so both
		' criterion codes and egality choices match the combo items' values.
		Dim wanted As String = If(TypeOf value Is [Enum], CLng(value).ToString(), Trim(CStr(value)))
		' The combo is cleared first, so a value that matches no item leaves nothing selected.
		combo.SelectedIndex = -1
		For Each item As OneToOneRelationStruct In combo.Items
			If Trim(CStr(item.Value)) = wanted Then
				combo.SelectedItem = item
				Exit For
			End If
		Next
	End Sub
	
	
	''' <summary>
	''' Another criterion takes the edited one's place: its value starts empty and the editor of
	''' its kind is shown. A dialog opened for one criterion (the five-argument Init, e.g. the
	''' more-info criterion, whose combo holds more-info codes) keeps that criterion.
	''' </summary>
	Private Sub cmbCriteria_SelectedIndexChanged(sender As System.Object, e As System.EventArgs)
		Dim item As OneToOneRelationStruct = TryCast(cmbCriteria.SelectedItem, OneToOneRelationStruct)
		' Reselecting the current code does nothing, so the value already entered is not lost.
		If item Is Nothing OrElse Criteria Is Nothing OrElse Trim(CStr(item.Value)) = Criteria.Criteria.Value Then Exit Sub
		Criteria.Criteria.Value = Trim(CStr(item.Value))
		Criteria.Value.Value = String.Empty
		' Reassigning the property reruns its setter, which recomputes the editor type, the panels
		' and the item lists from the new code.
		Criteria = Criteria
		_modify = True
		UpdateContext()
	End Sub
	
	
	Private Sub cmbEgality_SelectedIndexChanged(sender As System.Object, e As System.EventArgs)
		Dim item As OneToOneRelationStruct = TryCast(cmbEgality.SelectedItem, OneToOneRelationStruct)
		If item Is Nothing OrElse Criteria Is Nothing Then Exit Sub
		' Egality becomes True only for the equal entry.
		Criteria.Egality.Value = (CInt(item.Value) = EEgalCriteria.EEgal)
		_modify = True
		UpdateContext()
	End Sub
	
	
	''' <summary>The selected rows are greyed as the rows to select are.</summary>
	Private Sub GridViewSelected_CustomDrawCell(sender As Object, e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs)
		' The same cell colouring as the candidate grid is applied.
		GridViewToSelect_CustomDrawCell(sender, e)
	End Sub
	
	
	''' <summary>
	''' The values the accounting data holds for the criteria typed as free text (shifts, card
	''' numbers, ticket numbers, more-info values, ...) in the period the window gave.
	''' </summary>
	Private Function MakeItemListAccount() As GItemList
		' The report criterion in use and the stored period are passed to the report layer, which
		' supplies the items.
		Return UpgradeSupport.GReportGRGlobal_definst.GR.MakeItemListAccount(GetReportCriteriaToUse(), _startDate, _endDate)
	End Function

End Class
