' Shows the crowds-book reports of the current company in a grid and lets the user open, display,
' graph or delete the selected one. Load binds the grid wrapper to the query from MakeReq and sets
' the localized captions. The first activation fills the list and repositions the cursor from the
' saved row state. UpdateContext enables the buttons from the visible rows and the selected
' report's open state. The row state is saved again on deactivate and close, and adjusted through
' ChangeCurRows after a delete.
Option Strict Off
Option Explicit On
Imports GBasic.GBDate
Imports GReport.GReading
Imports GData.GDataAccess
Imports GUI.GErrorObj
Imports GUI.GMessage
Friend Class frmCrowdsBookList
	Inherits GGlobal.GAbstractFormList
	
	
	
	''' <summary>
	''' Members serve as message keys for FindMessage, and EColCode and EColLabel also serve as grid
	''' column indexes, so reordering them changes both captions and column bindings.
	''' </summary>
	Private Enum ELabel
		EColCode
		EColLabel
		ETitle
		EStatus
		ELOpen
		ELNew
		ELDelete
		ELClose
		EcmdAfficher
		EcmdGraphic
	End Enum
	
	Dim MyForm As New GUI.GForm
	Dim MyList As New GUI.GTDBGrid
	Dim StatusMessage As String
	
	Public Sub New()
		
		' Passes the detail form type to the base list form, which ShowMdi is called on for every
		' open, display and graphic action.
		MyBase.New(GetType(mdiCrowdsBook))
		
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		
	End Sub
	
	Private Sub cmdAfficher_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAfficher.Click
		
		ShowMdi(GGlobal.EShowMdiAction.EDisplayReport)
		
	End Sub
	
	Private Sub cmdGraphic_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGraphic.Click
		
		ShowMdi(GGlobal.EShowMdiAction.EDisplayGraphic)
		
	End Sub
	
	Private Sub cmdOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpen.Click
		
		ShowMdi(GGlobal.EShowMdiAction.ENone)
		
	End Sub
	
	Private Sub UpdateContext()
		
		' With no visible rows every action button is disabled. Otherwise Delete is allowed only
		' when IsOpen() returns Nothing for the selection.
		If TL.VisibleRows > 0 Then
			
			cmdOpen.Enabled = True
			cmdAfficher.Enabled = True
			cmdGraphic.Enabled = True
			If IsOpen() Is Nothing Then
				cmdDelete.Enabled = True
			Else
				cmdDelete.Enabled = False
			End If
			
		Else
			
			cmdGraphic.Enabled = False
			cmdDelete.Enabled = False
			cmdOpen.Enabled = False
			cmdAfficher.Enabled = False
			
		End If
		
	End Sub
	
	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		
		Me.Close()
		
	End Sub
	
	Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
		
		Dim MyReport As New GUIReport
        Dim Found As Boolean
		Dim MyReference As New GBasic.GBString
		
		' The report is looked up by the Code shown in column 0 (EColCode) before deleting. A
		' failure of either the lookup or the delete shows the last data-access error.
		Found = True
		If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then
			
			Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
			MyReference.Value = TL.Columns.Item(0).Text
			Found = MGUIAccount.FindReport(UI.company.Code, GDeclaration.EReportType.ERTCrowdsBook, MyReference, MyReport)
			' Delete runs only when FindReport succeeded, so Found ends False if either step
			' fails.
			If Found = True Then Found = MyReport.Delete(True)
			
			If Found = False Then
				
				GUI.GErrorMessage.Display(GDataGDGlobal_definst.GD.Error, True, "", "", Nothing)
				
			Else
				
				' The bookmark is recorded before RefreshList so the repositioning there can use
				' the adjusted row state.
				ChangeCurRows(EUIAccountDomain.EUIADCrowdsBookList, CStr(TL.Bookmark))
				RefreshList()
				
			End If
			
			Me.Cursor = System.Windows.Forms.Cursors.Default
			
		End If
		
		UpdateContext()
		
	End Sub
	
	Private Sub frmCrowdsBookList_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
		
		' The static flag makes the list load only on the first activation. Later activations
		' leave the grid and its position as they are.
		Static FirstCall As Boolean = True
		
		If FirstCall = False Then Exit Sub
		FirstCall = False
		
		' Errors while loading are skipped so the cursor is still reset to Default at the end.
		On Error Resume Next
		
		Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
		Me.Refresh()
		
		RefreshList()
		UpdateContext()
		cmdOpen.Focus()
		
		Me.Cursor = System.Windows.Forms.Cursors.Default
		
	End Sub
	
	Private Sub RefreshList()
		
		MyList.Refresh()
		
		' When the wrapper reports -1 rows after Refresh, the count comes from the COUNT(*) query
		' in CountReq instead.
		If MyList.RowCount = -1 Then
			MyList.RowCount = CountReq()
		End If
		
		' Shows the row count followed by the localized status text from LoadMessage.
		mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, MyList.RowCount & " " & StatusMessage)
		
		If MyList.RowCount > 0 Then
			
			If GetCurRows(EUIAccountDomain.EUIADCrowdsBookList) = String.Empty Then
				
				TL.MoveFirst()
				
			Else
				
				On Error GoTo Error_Renamed
				
				' Moves by the saved value relative to the current row. If CInt or the move raises
				' an error, for example on a non-numeric saved value, control jumps to the handler
				' and steps back one row instead.
				TL.MoveRelative(0, CInt(GetCurRows(EUIAccountDomain.EUIADCrowdsBookList)))
				
				Exit Sub
				
Error_Renamed: 
				
				TL.MovePrevious()
				
			End If
			
		End If
		
	End Sub
	
	Private Sub frmCrowdsBookList_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		' The modifier flags sit above bit 16 of KeyData, so Shift is 0 only with no modifier.
		' Shift+Delete gives &H10000 \ &H10000 = 1 and is ignored.
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		
		If Shift = 0 Then
			
			If KeyCode = System.Windows.Forms.Keys.Delete Then
				
				If cmdDelete.Enabled = True Then
					cmdDelete.PerformClick()
					KeyCode = 0
				End If
				
			End If
			
		End If
		
	End Sub
	
	Private Sub frmCrowdsBookList_Deactivate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Deactivate
		
		' Stores the row count and current bookmark so the position can be restored when the list
		' is shown again.
		SaveCurRows(EUIAccountDomain.EUIADCrowdsBookList, MyList.RowCount, CStr(TL.Bookmark))
		
		mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
		
	End Sub
	
	Private Sub frmCrowdsBookList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		MyForm.Frm = Me
		MyForm.CenterScreen()
		Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
		
		MyList.List = TDBGrid1
		' TL is referenced by nearly every other handler, so it must be assigned here before any
		' activation or row event uses it.
		TL = MyList.List
		MyList.MultipleSelect = False
		MyList.Req = MakeReq()
		MyList.Init(UI.DSN, eCol.ELast, 0.3)
		TL.Columns.Item((ELabel.EColCode)).DataField = "Code"
		TL.Columns.Item((ELabel.EColLabel)).DataField = "Label"
		
		LoadMessage()
		
		Me.Cursor = System.Windows.Forms.Cursors.Default
		
	End Sub
	
	Private Sub LoadMessage()
		
		TL.Columns.Item((ELabel.EColCode)).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBookList, ELabel.EColCode)
		TL.Columns.Item((ELabel.EColLabel)).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBookList, ELabel.EColLabel)
		Me.Text = MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBookList, ELabel.ETitle)
		StatusMessage = MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBookList, ELabel.EStatus)
		cmdOpen.Text = MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBookList, ELabel.ELOpen)
		cmdDelete.Text = MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBookList, ELabel.ELDelete)
		cmdClose.Text = MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBookList, ELabel.ELClose)
		
		cmdAfficher.Text = MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBookList, ELabel.EcmdAfficher)
		cmdGraphic.Text = MMessage.FindMessage(EUIAccountDomain.EUIADCrowdsBookList, ELabel.EcmdGraphic)
		
	End Sub
	
	Private Function MakeReq() As String
        Dim MyString As String

        ' The company and report-type filter must stay identical to the one in CountReq, or the
        ' status count will disagree with the listed rows.
        MyString = " SELECT Code, Label FROM Report " & " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal() & " AND RType= " & GDeclaration.EReportType.ERTCrowdsBook
		MyString = MyString & " ORDER BY Code "
		
		MakeReq = MyString
		
	End Function
	
	Private Function CountReq() As Integer
		
		Dim MyResultSet As GBasic.GMDBResultSet = Nothing
		Dim MyString As String
		Dim Found As Boolean
		
        MyString = " SELECT COUNT(*) AS Nbr "
        MyString = MyString & " FROM Report "
		MyString = MyString & " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal()
		MyString = MyString & " AND RType= " & GDeclaration.EReportType.ERTCrowdsBook
		
		' If the count query fails, the list is treated as empty and 0 is returned.
		Found = MDB.ExecuteQueryWithResult(MyString, MyResultSet, 0)
		
		If Found = True Then
			
			CountReq = MyResultSet.rdoColumns("Nbr").Value
			MyResultSet.Close()
			
		Else
			
			CountReq = 0
			
		End If
		
	End Function
	
	Private Sub frmCrowdsBookList_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles Me.Closing
		' Cancel is copied out and written back unchanged, so this handler only saves the row
		' state and never blocks closing.
		Dim Cancel As Short = eventArgs.Cancel
		
		SaveCurRows(EUIAccountDomain.EUIADCrowdsBookList, MyList.RowCount, CStr(TL.Bookmark))
		
		eventArgs.Cancel = Cancel
	End Sub
	
	Private Sub frmCrowdsBookList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed
		
		mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
		
	End Sub
	
	Private Sub TDBGrid1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TDBGrid1.DoubleClick
		
		' Double-click acts only when Open is enabled, which requires at least one visible row.
		If cmdOpen.Enabled = True Then
			cmdOpen.PerformClick()
		End If
		
	End Sub
	
	Private Sub TDBGrid1_RowColChange1(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid1.RowColChange
		' Re-evaluating on every row change keeps Delete in step with the open state of the newly
		' selected report.
		UpdateContext()
	End Sub
End Class
