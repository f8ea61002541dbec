' Lists the current company's number counters in a grid and lets the user open, create, delete or,
' in select mode, pick one. On load the form reads the update permission, hooks the grid to a
' GTDBGrid wrapper whose query comes from MakeReq, sets captions and fills the list. Each action
' reloads through RefreshList and then recomputes button states in UpdateContext. CurRow carries
' the last row bookmark so a reload can return to that row, and ColOrder with DescOrder decide the
' query's sort.
Option Strict Off
Option Explicit On

Imports C1.Win.C1TrueDBGrid
Imports GSDControl
Imports System.Windows.Forms

Friend Class frmNumCounterList
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Message ids within this form's domain, passed to FindMessage, with consecutive values:
	''' ETitle 0, EcmdOpen 1, EcmdNew 2, EcmdDelete 3, EcmdClose 4, ECCode 5, ECLabel 6, EcmdSelect
	''' 7.
	''' </summary>
	Private Enum EfrmNumCounterList
		ETitle = 0
		EcmdOpen = 1
		EcmdNew = EcmdOpen + 1
		EcmdDelete = EcmdNew + 1
		EcmdClose = EcmdDelete + 1
		ECCode = EcmdClose + 1
		ECLabel = ECCode + 1
		EcmdSelect = ECLabel + 1
	End Enum
	
	
	''' <summary>
	''' When True, Open acts as Select and Delete stays disabled. It must be set before Load,
	''' because LoadMessage picks the Open caption then, and it is reset to False when the form
	''' closes.
	''' </summary>
	Public GSelect As Boolean
	
	''' <summary>
	''' Supplied by the caller; in select mode cmdOpen writes the chosen code into its Value before
	''' closing the form.
	''' </summary>
	Public CodeSelected As GBasic.GBString
	
	Private MyList As GUI.GTDBGrid = New GUI.GTDBGrid
	Private TL As C1.Win.C1TrueDBGrid.C1TrueDBGrid
	
	''' <summary>
	''' Grid column indexes, also compared against ColOrder.
	''' </summary>
	Private Const CCODE As Short = 0
	Private Const CLABEL As Short = 1
	
	''' <summary>
	''' Column count handed to MyList.Init.
	''' </summary>
	Private Const NBCOL As Short = 2
	
	''' <summary>
	''' ColOrder is the sort column index and defaults to 0, which sorts by Code; DescOrder flips
	''' the direction.
	''' </summary>
	Private ColOrder As Short
	Private DescOrder As Boolean
	
	''' <summary>
	''' Bookmark of the current row, kept as text; RefreshList moves back to it. It is empty on
	''' first load.
	''' </summary>
	Private CurRow As String
	Private AllowUpd As Boolean
	
	Private Sub cmdOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpen.Click
		
		Dim GNumCounterToOpen As GNumCounter
		Dim CodeNumCounterToOpen As GBasic.GBString
        Dim Status As Boolean
        Dim TTop As Integer
		
		GNumCounterToOpen = New GNumCounter
		CodeNumCounterToOpen = New GBasic.GBString
		
		Status = True
		Cursor = System.Windows.Forms.Cursors.WaitCursor
		
		' In select mode nothing happens on an empty grid, and Status stays True, so no error is
		' shown.
		If GSelect Then
			If TL.VisibleRows > 0 Then
				CodeSelected.Value = TL.Columns(CCODE).Text
				Me.Close()
			End If
		Else
			CodeNumCounterToOpen.Value = TL.Columns(CCODE).Text
			
			' Looks the counter up by company and the code in the current row; a failed lookup
			' falls through to the error display below.
			Status = GNumCounterToOpen.Find(GGlobal.GGEXPI.Company.Code, CodeNumCounterToOpen)
			If Status Then
				' The form is moved far off-screen while the counter is shown and gets its
				' previous Top back once Show returns.
				TTop = Me.Top
				Me.Top = -500000
				
				GNumCounterToOpen.Show(False)
				
				Me.Top = TTop
				
				RefreshList()
				
				UpdateContext()
			End If
		End If
		
		If Not Status Then
			GUI.GErrorMessage.Display(GGlobal.GGEXPI.Error, True, "", "", Nothing)
		End If
		
		Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	
	Private Sub frmNumCounterList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		' Order matters: AllowUpd must be known before UpdateContext, and CurRow is cleared before
		' the first RefreshList. The size at load becomes the minimum size.
		AllowUpd = GGlobal.GGEXPI.Cashier.Allow("SEUpdate")
		InitGrid()
		LoadMessage()
		CurRow = ""
		RefreshList()
		
		MinimumSize = Size
		
		UpdateContext()
		
	End Sub
	
	Private Sub frmNumCounterList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		GSelect = False
	End Sub
	
	Private Sub LoadMessage()
		Me.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmNumCounterList, frmNumCounterList.EfrmNumCounterList.ETitle)
		cmdOpen.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmNumCounterList, CInt(IIf(GSelect, frmNumCounterList.EfrmNumCounterList.EcmdSelect, frmNumCounterList.EfrmNumCounterList.EcmdOpen)))
		cmdNew.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmNumCounterList, frmNumCounterList.EfrmNumCounterList.EcmdNew)
		cmdDelete.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmNumCounterList, frmNumCounterList.EfrmNumCounterList.EcmdDelete)
		cmdClose.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmNumCounterList, frmNumCounterList.EfrmNumCounterList.EcmdClose)
		
		TDBGrid1.Columns(CCODE).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmNumCounterList, frmNumCounterList.EfrmNumCounterList.ECCode)
		TDBGrid1.Columns(CLABEL).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmNumCounterList, frmNumCounterList.EfrmNumCounterList.ECLabel)
		
	End Sub
	
	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub
	
	Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
		
		Dim GNumCounterToInsert As GNumCounter
		
		GNumCounterToInsert = New GNumCounter
		Cursor = System.Windows.Forms.Cursors.WaitCursor
		GNumCounterToInsert.Show(False)
		' Runs only if the counter has a code after Show. The grid is then walked from its first
		' row until the trimmed code matches, so CurRow points at that row for the RefreshList
		' that follows.
		If GNumCounterToInsert.Code.Value <> "" Then
			MyList.Refresh()
			TL.MoveFirst()
			Do While Not (TL.Row > TL.VisibleRows)
				If Trim(TL.Columns(CCODE).CellText(TL.Bookmark)) = GNumCounterToInsert.Code.Value Then
					CurRow = TL.Bookmark
					Exit Do
				End If
				TL.MoveNext()
			Loop 
			RefreshList()
			
			UpdateContext()
			
		End If
		Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	
	Private Sub UpdateContext()
		' Delete needs rows, the update permission and normal mode; New needs only the permission;
		' Open needs rows and fewer than two selected rows, so selecting two rows disables it.
		cmdDelete.Enabled = TL.VisibleRows > 0 And AllowUpd And Not GSelect
		cmdNew.Enabled = AllowUpd
		cmdOpen.Enabled = TL.VisibleRows > 0 And MyList.SelBookmarks.Count < 2
	End Sub
	
	Private Sub RefreshList()
		' Errors during the reload or the repositioning are ignored; a RowCount of -1 is reported
		' as an error. With exactly one visible row the grid goes to its first row, otherwise back
		' to the CurRow bookmark.
		On Error Resume Next
		MyList.Refresh()
		If MyList.RowCount = -1 Then GUI.GErrorMessage.Display(GGlobal.GGEXPI.Error, True, "", "", Nothing)
		If TL.VisibleRows = 1 Then
			TDBGrid1.MoveFirst()
		Else
			TDBGrid1.MoveRelative(0, CurRow)
		End If
	End Sub
	
	Private Sub InitGrid()
		' TL is the same grid, reached through the wrapper; Req is set before Init is called with
		' the DSN, the column count and 0.3.
		MyList.List = TDBGrid1
		TL = MyList.List
		
		MyList.Req = MakeReq
		
		MyList.Init(GGlobal.GGEXPI.DSN, NBCOL, 0.3)
		
		TL.RecordSelectors = True
		TL.AllowRowSelect = True
		
		TL.Splits(0).DisplayColumns(CLABEL).AllowSizing = False
		
		TL.Columns(CCODE).DataField = "Code"
		TL.Columns(CLABEL).DataField = "Label"
		
		TDBGrid1.Splits(0).DisplayColumns(CCODE).Width = 53
		TDBGrid1.Splits(0).DisplayColumns(CLABEL).Width = 267
	End Sub
	
	Function MakeReq() As String
		
		' The company code's VBtoSQLEgal text follows CompanyCode with no operator between them.
		' Example: ColOrder 1 with DescOrder True ends in "ORDER BY Label DESC", and any other
		' ColOrder sorts by Code.
		MakeReq = "SELECT Code, Label FROM NumCounter WHERE CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal
		
		MakeReq = MakeReq & " ORDER BY "
		
		Select Case ColOrder
			Case CLABEL
				MakeReq = MakeReq & "Label"
			Case Else
				MakeReq = MakeReq & "Code"
		End Select
		
		MakeReq = MakeReq & IIf(DescOrder, " DESC", " ASC")
		
	End Function
	
	Private Sub CmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
		
		Dim GNumCounterToDelete As GNumCounter
        Dim Status As Boolean
        Dim Idx As Integer
		Dim CodeNumCounterToDelete As GBasic.GBString
		
		GNumCounterToDelete = New GNumCounter
		CodeNumCounterToDelete = New GBasic.GBString
		
		Status = True
		
		' Only after a Yes answer. Each selected row is looked up and deleted if IsDeleteValid
		' allows it; a refused row is skipped and leaves Status True. The first failure stops the
		' loop, so later rows stay, and the list reloads either way.
		If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EMBYesOrNo) = MsgBoxResult.Yes Then
			
			Cursor = System.Windows.Forms.Cursors.WaitCursor
			
			
			For	Each Idx In MyList.SelBookmarks
				
                CodeNumCounterToDelete.Value = TL.Columns(CCODE).CellText(Idx)
				
				Status = GNumCounterToDelete.Find(GGlobal.GGEXPI.Company.Code, CodeNumCounterToDelete)
				If Status Then
					If GGlobal.MNumCounter.IsDeleteValid(GNumCounterToDelete) Then
						Status = GNumCounterToDelete.Delete(True)
					End If
				End If
				
				If Not Status Then 
                    Exit For
                End If
            Next Idx
			
			If Not Status Then
				GUI.GErrorMessage.Display(UpgradeSupport.GDataGDGlobal_definst.GD.Error, True, "", "", Nothing)
			End If
			
			RefreshList()
			
			Cursor = System.Windows.Forms.Cursors.Default
			
		End If
		
		UpdateContext()
		
	End Sub
	
	
	Private Sub TDBGrid1_RowColChange(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid1.RowColChange
		
		' Each row change adds the new current row to the selection until it holds RowCount
		' entries, then records the row for RefreshList.
		If MyList.SelBookmarks.Count < MyList.RowCount Then
			MyList.SelBookmarks.Add(TL.Bookmark)
		End If
		
		CurRow = TDBGrid1.Bookmark
		
		UpdateContext()
		
	End Sub
	
	Private Sub TDBGrid1_SelChange(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.CancelEventArgs) Handles TDBGrid1.SelChange
		
		UpdateContext()
		
	End Sub
	
	Private Sub TDBGrid1_HeadClick(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.ColEventArgs) Handles TDBGrid1.HeadClick
		
		Cursor = System.Windows.Forms.Cursors.WaitCursor
		
		' Clicking the current sort header flips the direction, and a new header starts ascending,
		' so clicking Label twice gives Label ASC and then Label DESC. Req is rebuilt because
		' MakeReq reads both fields when it is called.
		If eventArgs.ColIndex = ColOrder Then
			DescOrder = Not DescOrder
		Else
			DescOrder = False
		End If
		
        ColOrder = CShort(eventArgs.ColIndex)
		
		MyList.Req = MakeReq
		RefreshList()
		
		Cursor = System.Windows.Forms.Cursors.Default
		
	End Sub
	
	Private Sub TDBGrid1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TDBGrid1.DoubleClick
		' Double-click reuses the Open handler only when Open is enabled, so in select mode it
		' picks the row.
		If cmdOpen.Enabled Then
			Call cmdOpen_Click(cmdOpen, New System.EventArgs())
		End If
	End Sub
End Class
