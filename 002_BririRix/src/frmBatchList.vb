' Lists the current company's batches in a multi-select grid and lets the user open, run, delete,
' create or print them. The list comes from a SQL query built by MakeReq and loaded through
' MyList, a GUI.GTDBGrid object bound to TDBGrid1 and reached as TL. On load the form reads the
' "SEUpdate" right, sets up the grid and captions, then calls RefreshList and UpdateContext. After
' any change the same pair reloads the rows and resets the buttons from the row count, the
' selection size and that right. Header clicks change ColOrder and DescOrder, and CurRow keeps the
' last bookmark across reloads.
#Region "Imports "


Imports GGCLient.GClientGlobal
Imports GFreeTime.GFreeTimeGlobal
Imports GBCard.GBCardGlobal


#End Region 


Friend Class frmBatchList
	Inherits System.Windows.Forms.Form
	
#Region "CODE..."
	
	''' <summary>
	''' Values are message indexes for FindMessage in this form's domain; each member follows the
	''' previous one, so ETitle is 0 and ECLabel is 7.
	''' </summary>
	Private Enum EfrmBatchList
		ETitle = 0
		EcmdOpen
		EcmdNew
		EcmdRun
		EcmdDelete
		EcmdClose
		ECCode
		ECLabel
	End Enum
	
#End Region 
	
#Region "Variables..."
	
	#Region "Constantes"
		
	''' <summary>
	''' Grid column indexes; CCODE and CLABEL are also the ColOrder values MakeReq tests, and NBCOL
	''' is the column count given to MyList.Init.
	''' </summary>
	Private Const CCODE As Short = 0
	Private Const CLABEL As Short = 1
	Private Const NBCOL As Short = 2
		
	#End Region 
		
	''' <summary>
	''' Starts at 0 (CCODE) with DescOrder False, so the first load sorts by Code ascending.
	''' </summary>
	Private ColOrder As Short
	Private DescOrder As Boolean
		
	''' <summary>
	''' Last current bookmark held as text; RefreshList converts it with CInt, and it is "" right
	''' after load.
	''' </summary>
	Private CurRow As String
		
	Private MyList As New GUI.GTDBGrid
	Private TL As C1.Win.C1TrueDBGrid.C1TrueDBGrid
		
	''' <summary>
	''' Read once on load; UpdateContext uses it to gate New and Delete.
	''' </summary>
	Private AllowUpd As Boolean
		
#End Region 
	
#Region "Subs..."
		
		Private Sub LoadMessage()
			
			
			Me.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatchList, EfrmBatchList.ETitle)
			cmdOpen.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatchList, EfrmBatchList.EcmdOpen)
			cmdNew.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatchList, EfrmBatchList.EcmdNew)
			cmdRun.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatchList, EfrmBatchList.EcmdRun)
			cmdDelete.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatchList, EfrmBatchList.EcmdDelete)
			cmdClose.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatchList, EfrmBatchList.EcmdClose)
			
			' The Print caption comes from the global GUI messages, not from this form's domain.
			cmdPrint.Text = UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EcmdPrint)
			
			TDBGrid1.Columns.Item(CCODE).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatchList, EfrmBatchList.ECCode)
			TDBGrid1.Columns.Item(CLABEL).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatchList, EfrmBatchList.ECLabel)
			
		End Sub
		
		Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
			Me.Close()
		End Sub
		
		Private Sub CmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
			Dim TmpBatch As New GBatch
			Dim OK As Boolean
			Dim Code As New GBasic.GBString
			Dim J As Integer
			Dim Answer As GUI.GDeclaration.ETypeMessageBox
			
			OK = True
			
			Answer = GUI.GDeclaration.ETypeMessageBox.SuppressBatch
			If (GUI.GMessageBox.Display(Answer) = MsgBoxResult.Yes) Then
				
				Me.Cursor = Cursors.WaitCursor
				
				' Each selected bookmark is resolved to its code and deleted in turn; the first
				' failure stops the loop, rows already deleted stay deleted, and a single error is
				' shown afterwards.
				For Each J In MyList.SelBookmarks
					
					'Positionner la transaction sur la ligne
					Code.Value = TL.Columns(CCODE).CellText(J)
					
					OK = TmpBatch.Find(GGlobal.GGEXPI.Company.Code, Code)
					If OK Then OK = TmpBatch.Delete(True)
					If OK Then Call GGlobal.MBatch.ClearHistory(TmpBatch)
					
					If Not OK Then Exit For
				Next J
				
				If Not OK Then Call GUI.GErrorMessage.Display(UpgradeSupport.GDataGDGlobal_definst.GD.Error, True, "", "", Nothing)
				
				RefreshList()
				Me.Cursor = Cursors.Default
				
			End If
			
			' Runs even when the user declines the confirmation.
			Call UpdateContext()
			
		End Sub
		
		Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
			
			Dim TmpBatch As GBatch
			
			TmpBatch = New GBatch
			
			Me.Cursor = Cursors.WaitCursor
			
			' On return, a non-empty Code is taken to mean the user validated the new batch.
			TmpBatch.Show(Me)
			
			'Si on a valide...
			If TmpBatch.Code.Value <> "" Then
				
				Call MyList.Refresh()
				TL.MoveFirst()
				' Scans from the first row for the new code and stores its bookmark in CurRow so
				' RefreshList lands on it; if no row matches, CurRow keeps its old value.
				Do While Not (TL.Row > TL.VisibleRows)
					If Trim(TL.Columns(CCODE).CellText(TL.Bookmark)) = TmpBatch.Code.Value Then
						CurRow = TL.Bookmark
						Exit Do
					End If
					TL.MoveNext()
				Loop 
				
				Call RefreshList()
				Call UpdateContext()
				
			End If
			
			Me.Cursor = Cursors.Default
			
		End Sub
		
		Private Sub cmdOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpen.Click
			
			'(5) Déclarations diverses
			Dim OK As Boolean
			Dim T As New GBatch
			Dim Code As New GBasic.GBString
			
			Me.Cursor = Cursors.WaitCursor
			
			' Uses the current row, not the selection, which is why Open and Run are disabled when
			' two or more rows are selected.
			Code.Value = TL.Columns(CCODE).Text
			
			OK = T.Find(GGLOBAL.GGEXPI.Company.Code, Code)
			If OK Then
				
				Call T.Show(Me)
				
				RefreshList()
				Call UpdateContext()
				
			End If
			
			Me.Cursor = Cursors.Default
			
			' The error is shown only after the cursor is restored.
			If Not OK Then Call GUI.GErrorMessage.Display(GGLOBAL.GGEXPI.Error, True, "", "", Nothing)
			
		End Sub
		
		Private Sub cmdRun_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRun.Click
			
			Dim OK As Boolean
			Dim T As New GBatch
			Dim Code As New GBasic.GBString
			
			Code.Value = TL.Columns(CCODE).Text
			
			OK = T.Find(GGLOBAL.GGEXPI.Company.Code, Code)
			
			If OK Then Call GGLOBAL.MBatch.RunNotAutomatic(T)
			If Not OK Then Call GUI.GErrorMessage.Display(GGLOBAL.GGEXPI.Error, True, "", "", Nothing)
			
		End Sub
		
		Private Sub frmBatchList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
			AllowUpd = GGLOBAL.GGEXPI.Cashier.Allow("SEUpdate")
			Call InitGrid()
			Call LoadMessage()
			CurRow = ""
			Call RefreshList()
			Me.MinimumSize = Me.Size
			UpdateContext()
		End Sub
		
		Function MakeReq() As String
			
			' Example: ColOrder = CLABEL with DescOrder True ends the query with " ORDER BY Label
			' DESC"; any other column index sorts by Code.
			MakeReq = "SELECT Code, Label FROM Batch WHERE CompanyCode" & GGLOBAL.GGEXPI.Company.Code.VBtoSQLEgal
			
			MakeReq = MakeReq & " ORDER BY "
			Select Case ColOrder
				Case CLABEL
					MakeReq = MakeReq & "Label"
				Case Else
					MakeReq = MakeReq & "Code"
			End Select
			
			MakeReq = MakeReq & IIf(DescOrder, " DESC", " ASC")
			
		End Function
		
		Private Sub RefreshList()
			
			' Later errors are ignored, so when CurRow cannot be converted (such as "") the grid
			' keeps its position.
			On Error Resume Next
			Call MyList.Refresh()
			' A RowCount of -1 is treated as a failed load.
			If MyList.RowCount = -1 Then Call GUI.GErrorMessage.Display(GGLOBAL.GGEXPI.Error, True, "", "", Nothing)
			If TL.VisibleRows = 1 Then
				Call TDBGrid1.MoveFirst()
			Else
				Call TDBGrid1.MoveRelative(0, CInt(CurRow))
			End If
			
		End Sub
		
		Private Sub UpdateContext()
			' Delete needs rows and the update right, Open and Run need rows and at most one
			' selected row, and Print needs only rows.
			cmdDelete.Enabled = (TL.VisibleRows > 0) And AllowUpd
			cmdNew.Enabled = AllowUpd
			cmdOpen.Enabled = (TL.VisibleRows > 0) And (MyList.SelBookmarks.Count < 2)
			cmdRun.Enabled = (TL.VisibleRows > 0) And (MyList.SelBookmarks.Count < 2)
			cmdPrint.Enabled = (TL.VisibleRows > 0)
		End Sub
		
		Private Sub TDBGrid1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TDBGrid1.DoubleClick
			If cmdOpen.Enabled Then
				Call cmdOpen_Click(cmdOpen, New System.EventArgs())
			End If
		End Sub
		
		Private Sub TDBGrid1_RowColChange(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid1.RowColChange
			' Moving to a row adds it to the selection unless the selection already holds as many
			' bookmarks as there are rows.
			If MyList.SelBookmarks.Count < MyList.RowCount Then
				MyList.SelBookmarks.Add(TL.Bookmark)
			End If
			CurRow = TDBGrid1.Bookmark
			Call UpdateContext()
		End Sub
		
		Private Sub TDBGrid1_SelChange(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.CancelEventArgs) Handles TDBGrid1.SelChange
			Call UpdateContext()
		End Sub
		
		Private Sub TDBGrid1_HeadClick(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.ColEventArgs) Handles TDBGrid1.HeadClick
			Me.Cursor = Cursors.WaitCursor
			' Example: clicking Code while already sorted on Code switches to DESC; clicking Label
			' next resets to ascending.
			If eventArgs.ColIndex = ColOrder Then DescOrder = Not (DescOrder) Else DescOrder = False
			ColOrder = eventArgs.ColIndex
			MyList.Req = MakeReq()
			RefreshList()
			Me.Cursor = Cursors.Default
		End Sub
		
		Private Sub InitGrid()
			' MultipleSelect and Req are set before Init, which receives the DSN and NBCOL;
			' columns are bound to their fields afterwards.
			MyList.MultipleSelect = True
			MyList.List = TDBGrid1
			TL = MyList.List()
			MyList.Req = MakeReq()
			MyList.Init(GGLOBAL.GGEXPI.DSN, NBCOL, 0.3)
			TL.RecordSelectors = True
			TL.AllowRowSelect = True
			TL.Splits(0).DisplayColumns(CLABEL).AllowSizing = False
			TL.Columns(CCODE).DataField = "Code"
			TL.Columns(CLABEL).DataField = "Label"
			
			TDBGrid1.Splits(0).DisplayColumns(CCODE).Width = 53
			TDBGrid1.Splits(0).DisplayColumns(CLABEL).Width = 267
		End Sub
		
		Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrint.Click
			
			Dim Msg As GBasic.GMessage
			Msg = New GBasic.GMessage
			
			Dim Bk As Integer
			Dim CodeList As String = ""
			
			' Example: selected rows with codes B1 and B3 give "B1,B3"; with no selection an empty
			' string is passed on.
			For Each Bk In MyList.SelBookmarks
				CodeList = CodeList & IIf(CodeList = "", "", ",") & TL.Columns(CCODE).CellText(Bk)
			Next 
			
			Me.Cursor = Cursors.WaitCursor
			GGLOBAL.MBatch.PrintBatchTree(CodeList)
			Me.Cursor = Cursors.Default
			
		End Sub
		
#End Region 

End Class
