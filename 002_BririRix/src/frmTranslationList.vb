' Shows the current company's translations in a grid with Open, New, Delete and Print buttons, and
' doubles as a picker when a caller sets GSelect. In picker mode the list is filtered to
' FilterRefInfo and Open writes the chosen code into CodeSelected and closes the form. InitGrid
' must run before RefreshList because it binds MyList to TDBGrid1, sets TL and sets the first
' query. A grid header click rebuilds the query from ColOrder and DescOrder. After each action
' that changes rows or the selection, UpdateContext recomputes which buttons are enabled.
Option Strict Off
Option Explicit On

Friend Class frmTranslationList
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Picker mode, set by the caller before the form loads; it drives the filter, the Open caption
	''' and the disabled Delete button, and is reset to False on close.
	''' </summary>
	Public GSelect As Boolean
	
	'UPGRADE_NOTE: Code was upgraded to CodeSelected.Value. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
	Public CodeSelected As GBasic.GBString
	''' <summary>
	''' The RefInfo_Code filter; it is read only when GSelect is True.
	''' </summary>
	Public FilterRefInfo As GDeclaration.ERefInfoCode
	
	Private MyList As New GUI.GTDBGrid
	Private TL As C1.Win.C1TrueDBGrid.C1TrueDBGrid
	
	'DB user labels
	Private Enum EfrmTranslationList
		ETitle = 0
		EcmdOpen = 1
		EcmdNew = 2
		EcmdDelete = 3
		EcmdClose = 4
		ECCode = 5
		ECLabel = 6
		ECRefInfo = 7
		EcmdPrint = 8
		EcmdSelect = 9
	End Enum
	
	''' <summary>
	''' Grid column indices, in the same order as the SELECT list in MakeReq; ColOrder holds one of
	''' these.
	''' </summary>
	Private Const CCODE As Short = 0
	Private Const CLABEL As Short = 1
	Private Const CREFINFO As Short = 2
	Private Const NBCOL As Short = 3
	
	''' <summary>
	''' Sort column and direction; their defaults (0 and False) give the first load "ORDER BY Code
	''' ASC".
	''' </summary>
	Private ColOrder As Short
	Private DescOrder As Boolean
	''' <summary>
	''' Bookmark of the current row, held as text so RefreshList can return to it.
	''' </summary>
	Private CurRow As String
	Private AllowUpd As Boolean
	
	
	
	Private Sub LoadMessage()
		Me.Text = GGlobal.MMessage.FindMessage(CInt(GBasic.EDBUSERLabel.EUTranslation), CInt(EfrmTranslationList.ETitle))
		
		' In picker mode the Open button is given the Select caption instead.
		cmdOpen.Text = GGlobal.MMessage.FindMessage(CInt(GBasic.EDBUSERLabel.EUTranslation), CInt(IIf(GSelect, EfrmTranslationList.EcmdSelect, EfrmTranslationList.EcmdOpen))) 'Open
		
		cmdNew.Text = GGlobal.MMessage.FindMessage(CInt(GBasic.EDBUSERLabel.EUTranslation), CInt(EfrmTranslationList.EcmdNew)) 'New
		
		cmdDelete.Text = GGlobal.MMessage.FindMessage(CInt(GBasic.EDBUSERLabel.EUTranslation), CInt(EfrmTranslationList.EcmdDelete)) 'Delete
		
		cmdClose.Text = GGlobal.MMessage.FindMessage(CInt(GBasic.EDBUSERLabel.EUTranslation), CInt(EfrmTranslationList.EcmdClose)) 'Close
		
		cmdPrint.Text = GGlobal.MMessage.FindMessage(CInt(GBasic.EDBUSERLabel.EUTranslation), CInt(EfrmTranslationList.EcmdPrint)) 'Print
		
		TDBGrid1.Columns(CCODE).Caption = GGlobal.MMessage.FindMessage(CInt(GBasic.EDBUSERLabel.EUTranslation), CInt(EfrmTranslationList.ECCode)) 'Code
		
		TDBGrid1.Columns(CLABEL).Caption = GGlobal.MMessage.FindMessage(CInt(GBasic.EDBUSERLabel.EUTranslation), CInt(EfrmTranslationList.ECLabel)) 'Label
		
		TDBGrid1.Columns(CREFINFO).Caption = GGlobal.MMessage.FindMessage(CInt(GBasic.EDBUSERLabel.EUTranslation), CInt(EfrmTranslationList.ECRefInfo)) 'RefInfo
		
	End Sub
	
	
	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub
	
	Private Sub CmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
		Dim Trans As GTranslation
		Dim OK As Boolean
		Dim TransCode As GBasic.GBString
		Dim CurrentRow As Integer
		
		Trans = New GTranslation
		TransCode = New GBasic.GBString
		OK = True
		
		' On confirmation, each selected row is looked up by code and deleted; a row refused by
		' IsDeleteValid leaves OK True and is skipped without a message.
		If GUI.GMessageBox.Display() = MsgBoxResult.Yes Then
			Me.Cursor = Cursors.WaitCursor
			For	Each CurrentRow In MyList.SelBookmarks
				TransCode.Value = TL.Columns(CCODE).CellText(CurrentRow)
				OK = Trans.Find(GGlobal.GGEXPI.Company.Code, TransCode)
				If OK Then
					If GGlobal.MTranslation.IsDeleteValid(Trans) Then
						OK = Trans.Delete(True)
					End If
				End If
				' Stops at the first failed lookup or delete; rows already deleted stay deleted,
				' and the list is refreshed either way.
				If Not OK Then
					Exit For
				End If
			Next 
			If Not OK Then
			GUI.GErrorMessage.Display(UpgradeSupport.GDataGDGlobal_definst.GD.[Error], True)
			End If
			
			RefreshList()
			Me.Cursor = Cursors.Default
		End If
		
		UpdateContext()
		
	End Sub
	
	Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
		Dim Transl As GTranslation
		
		Transl = New GTranslation
		
		Me.Cursor = Cursors.WaitCursor
		
		' A new translation starts with the picker's filter, so it will appear in the filtered
		' list; otherwise it starts with ERINone.
		Transl.RefInfo_Code = CType(IIf(GSelect, FilterRefInfo, GDeclaration.ERefInfoCode.ERINone), GDeclaration.ERefInfoCode)
		
		Transl.Show()
		
		' An empty code after Show means nothing was created. Otherwise the visible rows are
		' scanned for the new code so RefreshList can place the cursor on it.
		If Transl.Code.Value <> "" Then
			MyList.Refresh()
			Me.TL.MoveFirst()
			While Me.TL.Row <= Me.TL.VisibleRows
				If Trim(Me.TL.Columns(CCODE).CellText(Me.TL.Bookmark)) = Transl.Code.Value Then
					Me.CurRow = Me.TL.Bookmark
					Exit While
				End If
				Me.TL.MoveNext()
			End While
			RefreshList()
			UpdateContext()
		End If
		Me.Cursor = Cursors.Default
	End Sub
	
	Private Sub cmdOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpen.Click
		Dim Transl As GTranslation
		Dim TransCode As GBasic.GBString
		Dim OK As Boolean
		Dim Y As Integer
		
		Transl = New GTranslation
		TransCode = New GBasic.GBString
		
		' In picker mode the current row's code is returned through CodeSelected; an empty grid
		' leaves the form open.
		If GSelect Then
			If TL.VisibleRows > 0 Then
				CodeSelected.Value = TL.Columns(CCODE).Text
				Me.Close()
			End If
		Else
			Me.Cursor = Cursors.WaitCursor
			TransCode.Value = TL.Columns(CCODE).Text
			OK = Transl.Find(GGlobal.GGEXPI.Company.Code, TransCode)
			If OK Then
				Y = Me.Top
				' Moves this form far off-screen while the translation is shown, then restores its
				' position before reloading the list.
				Me.Top = -500000
				Transl.Show()
				Me.Top = Y
				RefreshList()
				UpdateContext()
			End If
			Me.Cursor = Cursors.Default
			If Not OK Then
				GUI.GErrorMessage.Display(GGlobal.GGEXPI.Error, True)
			End If
		End If
	End Sub
	
	Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrint.Click
		Dim OK As Boolean
		Dim Transl As GTranslation
		Dim TransCode As GBasic.GBString
		
		Transl = New GTranslation
		TransCode = New GBasic.GBString
		
		Me.Cursor = Cursors.WaitCursor
		TransCode.Value = TL.Columns(CCODE).Text
		OK = Transl.Find(GGlobal.GGEXPI.Company.Code, TransCode)
		If OK Then
			GGlobal.MTranslation.PrintReport(Transl)
		End If
		Me.Cursor = Cursors.Default
	End Sub
	
	Private Sub frmTranslationList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		' Read once on load; it gates New and Delete in UpdateContext.
		AllowUpd = GGlobal.GGEXPI.Cashier.Allow("SEUpdate")
		
		InitGrid()
		
		LoadMessage()
		
		CurRow = ""
		
		RefreshList()
		
		' The designed size becomes the minimum, so the window can grow but not shrink.
		Me.MinimumSize = Me.Size
		
		UpdateContext()
	End Sub
	
	Function MakeReq() As String
		Dim Req As String
		
		Req = "SELECT Code, Label, RefInfo_Code FROM Translation"
		' The company condition comes from VBtoSQLEgal on the company code, which supplies the
		' comparison as well as the value.
		Req = Req & " WHERE CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal
		
		If GSelect Then
			Req = Req & " AND RefInfo_Code=" & CStr(FilterRefInfo)
		End If
		
		Req = Req & " ORDER BY "
		
		' Example: ColOrder=CLABEL and DescOrder=True give "... ORDER BY Label DESC"; any unknown
		' index falls back to Code.
		Select Case ColOrder
			Case CLABEL
				Req = Req & "Label"
			Case CREFINFO
				Req = Req & "RefInfo_Code"
			Case Else
				Req = Req & "Code"
		End Select
		
		Req = Req & IIf(DescOrder, " DESC", " ASC")
		MakeReq = Req
	End Function
	
	Private Sub RefreshList()
		' Errors raised while reloading or moving the cursor are ignored here; only a failed query
		' is reported, using the RowCount check below.
		On Error Resume Next
		MyList.Refresh()
		' A failed query leaves the grid as it was, with RowCount -1: its error is shown.
		If MyList.RowCount = -1 Then GUI.GErrorMessage.Display(GGlobal.GGEXPI.Error, True, "", "", Nothing)
		' With one row, the cursor goes to it; otherwise MoveRelative with offset 0 from the
		' CurRow bookmark goes back to the row that was current.
		If TL.VisibleRows = 1 Then
			TDBGrid1.MoveFirst()
		Else
			TDBGrid1.MoveRelative(0, CInt(CurRow))
		End If
	End Sub
	
	Private Sub frmTranslationList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		GSelect = False
	End Sub
	
	Private Sub UpdateContext()
		' Delete requires rows, update rights and normal mode. Open and Print act on a single row,
		' so they are off when two or more rows are selected.
		cmdDelete.Enabled = (TL.VisibleRows > 0) And (AllowUpd) And Not GSelect
		cmdNew.Enabled = AllowUpd
		cmdOpen.Enabled = (TL.VisibleRows > 0) And (MyList.SelBookmarks.Count < 2)
		cmdPrint.Enabled = (TL.VisibleRows > 0) And (MyList.SelBookmarks.Count < 2)
	End Sub
	
	Private Sub TDBGrid1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TDBGrid1.DoubleClick
		If cmdOpen.Enabled Then
			cmdOpen_Click(cmdOpen, New System.EventArgs())
		End If
	End Sub
	
	Private Sub TDBGrid1_HeadClick(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.ColEventArgs) Handles TDBGrid1.HeadClick
		Me.Cursor = Cursors.WaitCursor
		
		' Clicking the current sort column toggles its direction, and clicking another column
		' sorts it ascending. Example: Label clicked twice gives Label ASC, then Label DESC.
		If eventArgs.ColIndex = ColOrder Then
			DescOrder = Not DescOrder
		Else
			DescOrder = False
		End If
		ColOrder = CShort(eventArgs.ColIndex)
		
		MyList.Req = MakeReq
		RefreshList()
		
		Me.Cursor = Cursors.Default
		
	End Sub
	
	Private Sub TDBGrid1_RowColChange(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid1.RowColChange
		' Adds the new current row to the selection, unless the selection already holds RowCount
		' entries.
		If (MyList.SelBookmarks.Count < MyList.RowCount) Then
			MyList.SelBookmarks.Add(TL.Bookmark)
		End If
		CurRow = CStr(TDBGrid1.Bookmark)
		UpdateContext()
	End Sub
	
	Private Sub TDBGrid1_SelChange(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.CancelEventArgs) Handles TDBGrid1.SelChange
		UpdateContext()
	End Sub
	
	Private Sub InitGrid()
		Dim Mes As GBasic.GMessage
		Mes = New GBasic.GMessage
		
		'connect the GUI object to the DataBase
		MyList.List = TDBGrid1
		'UPGRADE_WARNING: Couldn't resolve default property of object TL. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		TL = MyList.List
		
		MyList.Req = MakeReq
		' NBCOL tells the wrapper how many columns the query returns.
		MyList.Init(GGlobal.GGEXPI.DSN, NBCOL, 0.3)
		
		TL.RecordSelectors = True
		TL.AllowRowSelect = True
		TL.Splits(0).DisplayColumns(CREFINFO).AllowSizing = False
		
		TL.Columns(CCODE).DataField = "Code"
		TL.Columns(CLABEL).DataField = "Label"
		TL.Columns(CREFINFO).DataField = "RefInfo_Code"
		
		TDBGrid1.RecordSelectors = True
		TDBGrid1.AllowRowSelect = True
		TDBGrid1.Splits(0).DisplayColumns(CREFINFO).AllowSizing = False
		
		' The 1 is added to each designed column width.
		TDBGrid1.Splits(0).DisplayColumns(CCODE).Width = 52 + 1
		TDBGrid1.Splits(0).DisplayColumns(CLABEL).Width = 192 + 1
		
		' The RefInfo column shows message text in place of stored codes. The loop reuses Mes,
		' copying each code and message of the RefInfo domain into a new ValueItem until
		' FindNextMessage returns False.
		With TDBGrid1.Columns(CREFINFO).ValueItems
			.Translate = True
			.Validate = True
			Dim Itm As C1.Win.C1TrueDBGrid.ValueItem
			Dim Found As Boolean = GGlobal.MMessage.FindFirstMessage(GDeclaration.EGGEXPDomain.EGGEXPDRefInfo, Mes)
			While Found
				Itm = New C1.Win.C1TrueDBGrid.ValueItem
				Itm.Value = CStr(Mes.Code)
				Itm.DisplayValue = Mes.Message
				.Values.Add(Itm)
				Found = GGlobal.MMessage.FindNextMessage(Mes)
			End While
		End With
	End Sub
End Class
