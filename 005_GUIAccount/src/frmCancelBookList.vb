' Lists the current company's cancel-book reports in a grid and lets the user open, display as a
' report, display as a graphic, or delete the selected one. Load binds the grid to the MakeReq
' query and loads captions. The first activation fills the list through RefreshList, which counts
' rows with CountReq when needed and moves back to the row last saved for this domain. Deactivate
' and Closing save the row count and bookmark for that restore. UpdateContext re-enables buttons
' after each row change, delete or refresh.
Option Strict Off
Option Explicit On

Imports GGlobal.mdlGGlobal
Imports GUI.GUIApplication
Imports GUI.mdlGUI

Partial Friend Class frmCancelBookList
	Inherits GGlobal.GAbstractFormList
	
	
	''' <summary>
	''' Each value is both a key passed to MMessage.FindMessage for this list's domain and, for the
	''' first two, the grid column index.
	''' </summary>
	Private Enum ELabel
		EColCode = 0
		EColLabel = 1
		
		ETitle = 2
		EStatus = 3
		
		'Button
		ELOpen = 4
		ELNew = 5
		ELDelete = 6
		ELClose = 7
		EcmdAfficher = 8
		EcmdGraphic = 9
	End Enum
	
	Private MyForm As New GUI.GForm
	Private MyList As New GUI.GTDBGrid
	''' <summary>
	''' Text shown after the row count in the status bar; set in LoadMessage.
	''' </summary>
	Private StatusMessage As String
	
	Public Sub New()
		MyBase.New(GetType(mdiCancelBook))
		
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		
	End Sub
	
	Private Sub cmdAfficher_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAfficher.Click
		ShowMdi(EShowMdiAction.EDisplayReport)
	End Sub
	
	Private Sub cmdGraphic_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGraphic.Click
		ShowMdi(EShowMdiAction.EDisplayGraphic)
	End Sub
	
	Private Sub cmdOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpen.Click
		ShowMdi(EShowMdiAction.ENone)
	End Sub
	
	''' <summary>
	''' Open, report and graphic need at least one visible row; delete also requires IsOpen() to
	''' return Nothing.
	''' </summary>
	Private Sub UpdateContext()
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
		Dim Rep As GUIAccount.GUIReport
		Dim Code As GBasic.GBString
		Dim Ret As Boolean
		
		Rep = New GUIAccount.GUIReport
		Code = New GBasic.GBString
		Ret = True
		
		' The code in the current row is looked up among this company's cancel-book reports, and
		' Delete runs only if the lookup succeeded. Either failure shows GD.Error. On success the
		' bookmark is stored before the refresh, so the list can reposition near the removed row.
		If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then
			Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
			
			Code.Value = TL.Columns(ELabel.EColCode).Text
			Ret = MGUIAccount.FindReport(UI.company.Code, GDeclaration.EReportType.ERTCancelBook, Code, Rep)
			If Ret Then Ret = Rep.Delete(True)
			
			If Not Ret Then
				GUI.GErrorMessage.Display(GDataGDGlobal_definst.GD.Error, True, "", "", Nothing)
			Else
				ChangeCurRows(EUIAccountDomain.EUIADCancelBookList, CStr(TL.Bookmark))
				RefreshList()
			End If
			
			Me.Cursor = System.Windows.Forms.Cursors.Default
		End If
		
		UpdateContext()
	End Sub
	
	Private Sub frmCancelBookList_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
		' Done starts True and is set False on the first activation, so the list is refreshed only
		' once; later activations leave at once.
		Static Done As Boolean = True
		
		'Refresh ancd position on current record
		
		If Not Done Then Exit Sub
		Done = False
		
		' Errors from refresh or focus are ignored, so the cursor is still reset at the end.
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
		' A RowCount of -1 is replaced by CountReq; with 12 reports the status bar shows "12 "
		' followed by StatusMessage.
		If MyList.RowCount = -1 Then MyList.RowCount = CountReq()
		mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, CStr(MyList.RowCount) & " " & StatusMessage)
		
		If MyList.RowCount > 0 Then
			' With no saved position the first row is selected; otherwise the grid moves to the
			' saved bookmark, and if that move raises an error it falls to Err and moves one row
			' back.
			If GetCurRows(EUIAccountDomain.EUIADCancelBookList) = "" Then
				TL.MoveFirst()
			Else
				On Error GoTo Err
				TL.MoveRelative(0, CInt(GetCurRows(EUIAccountDomain.EUIADCancelBookList)))
				Exit Sub
Err: 
				TL.MovePrevious()
			End If
		End If
	End Sub
	
	Private Sub frmCancelBookList_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		' Dividing KeyData by &H10000 keeps only the modifier bits, so Shift is 0 when no Shift,
		' Ctrl or Alt key is held; only a plain Delete triggers the delete button.
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		
		If Shift = 0 And KeyCode = System.Windows.Forms.Keys.Delete Then
			If cmdDelete.Enabled Then
				cmdDelete.PerformClick()
				KeyCode = 0
			End If
		End If
	End Sub
	
	Private Sub frmCancelBookList_Deactivate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Deactivate
		' Saving count and bookmark here lets RefreshList restore the same row when the list is
		' shown again.
		SaveCurRows(EUIAccountDomain.EUIADCancelBookList, CShort(MyList.RowCount), CStr(TL.Bookmark))
		mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, "")
	End Sub
	
	Private Sub frmCancelBookList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		MyForm.Frm = Me
		MyForm.CenterScreen()
		
		Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
		
		MyList.List = TDBGrid1
		TL = MyList.List
		
		MyList.MultipleSelect = False
		
		' The column DataField names below must match the columns selected by MakeReq.
		MyList.Req = MakeReq
		MyList.Init(UI.DSN, 2, 0.3)
		
		TL.Columns(ELabel.EColCode).DataField = "Code"
		TL.Columns(ELabel.EColLabel).DataField = "Label"
		
		
		LoadMessage()
		
		Me.Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	
	Private Sub LoadMessage()
		TL.Columns(ELabel.EColCode).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADCancelBookList, ELabel.EColCode)
		TL.Columns(ELabel.EColLabel).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADCancelBookList, ELabel.EColLabel)
		
		Me.Text = MMessage.FindMessage(EUIAccountDomain.EUIADCancelBookList, ELabel.ETitle)
		StatusMessage = MMessage.FindMessage(EUIAccountDomain.EUIADCancelBookList, ELabel.EStatus)
		
		cmdOpen.Text = MMessage.FindMessage(EUIAccountDomain.EUIADCancelBookList, ELabel.ELOpen)
		cmdDelete.Text = MMessage.FindMessage(EUIAccountDomain.EUIADCancelBookList, ELabel.ELDelete)
		cmdClose.Text = MMessage.FindMessage(EUIAccountDomain.EUIADCancelBookList, ELabel.ELClose)
		cmdAfficher.Text = MMessage.FindMessage(EUIAccountDomain.EUIADCancelBookList, ELabel.EcmdAfficher)
		cmdGraphic.Text = MMessage.FindMessage(EUIAccountDomain.EUIADCancelBookList, ELabel.EcmdGraphic)
		
	End Sub
	
	''' <summary>
	''' VBtoSQLEgal supplies what follows the CompanyCode column name in the condition; rows are
	''' sorted by Code, matching the order the bookmark refers to.
	''' </summary>
	Private Function MakeReq() As String
		MakeReq = " SELECT Code, Label FROM Report " & " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal & " AND RType= " & GDeclaration.EReportType.ERTCancelBook & " ORDER BY Code "
	End Function
	
	''' <summary>
	''' Uses the same WHERE condition as MakeReq so the count matches the listed rows; if the query
	''' fails the count is 0.
	''' </summary>
	Private Function CountReq() As Integer
		Dim Rs As GBasic.GMDBResultSet
		Dim Rst As String
		Dim N As Integer
		
		Rs = Nothing
		Rst = " SELECT COUNT(*) as Nbr "
		Rst = Rst & " FROM Report "
		Rst = Rst & " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal
		
		Rst = Rst & " AND RType= " & GDeclaration.EReportType.ERTCancelBook
		
		If MDB.ExecuteQueryWithResult(Rst, Rs, 0) Then
			N = Rs.rdoColumns("Nbr").Value
			Rs.Close()
		Else
			N = 0
		End If
		
		CountReq = N
	End Function
	
	Private Sub frmCancelBookList_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		' The Cancel value is read and written back unchanged, so this handler never stops the
		' close; it only saves the position.
		Dim Cancel As Short = CShort(eventArgs.Cancel)
		
		SaveCurRows(EUIAccountDomain.EUIADCancelBookList, CShort(MyList.RowCount), CStr(TL.Bookmark))
		
		eventArgs.Cancel = Cancel
	End Sub
	
	Private Sub frmCancelBookList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, "")
	End Sub
	
	''' <summary>
	''' Double-clicking a row acts as Open, but only while Open is enabled.
	''' </summary>
	Private Sub TDBGrid1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TDBGrid1.DoubleClick
		If cmdOpen.Enabled Then
			cmdOpen.PerformClick()
		End If
	End Sub
	
    ''' <summary>
    ''' Each row or column change re-evaluates which buttons are enabled.
    ''' </summary>
    Private Sub TDBGrid1_RowColChange1(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid1.RowColChange
        UpdateContext()
    End Sub
End Class
