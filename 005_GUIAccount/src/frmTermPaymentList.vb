' Lists the current company's term-payment reports (code and label) in a grid and lets the user
' open, display as a report or graphic, delete or close them. Load binds the grid to the query
' from MakeReq and sets captions. The first activation then fills the rows and restores the saved
' position. Deactivate and Closing store the row count and bookmark under the list's domain key,
' and RefreshList reads that key back later. UpdateContext sets which buttons are enabled after
' loading, after each row change and after each delete.
Option Strict Off
Option Explicit On
Friend Class frmTermPaymentList
	Inherits GGlobal.GAbstractFormList

	''' <summary>
	''' These values serve both as grid column indexes (EColCode is 0, EColLabel is 1) and as
	''' message ids for FindMessage, so reordering them changes both the column mapping and the
	''' captions.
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
	
	Private MyForm As New GUI.GForm
	Private MyList As New GUI.GTDBGrid
	Private StatusMessage As String

	Public Sub New()
		MyBase.New(GetType(mdiTermPayment))
		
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
	
	''' <summary>
	''' Every action button is disabled on an empty grid. With rows, delete stays disabled unless
	''' IsOpen() returns Nothing for the selection.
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
	
	''' <summary>
	''' The code comes from the selected row, and Delete runs only if FindReport located the report.
	''' Either failure shows GD.Error. On success the bookmark is stored through ChangeCurRows
	''' before RefreshList, so the list returns to that position. UpdateContext runs even when the
	''' user declines.
	''' </summary>
	Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
		Dim Report As New GUIReport
		Dim Res As Boolean
		Dim TermPayment As New GBasic.GBString
		
		Res = True
		
		If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then
			
			Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
			
			TermPayment.Value = TL.Columns(ELabel.EColCode).Text
			
			Res = MGUIAccount.FindReport(UI.company.Code, GDeclaration.EReportType.ERTTermPayment, TermPayment, Report)

			If Res Then
				Res = Report.Delete()
			End If

			If Not Res Then
				GUI.GErrorMessage.Display(GD.Error)
			Else
				
				ChangeCurRows(CStr(EUIAccountDomain.EUIADTermPaymentList), CStr(TL.Bookmark))
				RefreshList()
			End If
			
			Me.Cursor = System.Windows.Forms.Cursors.Default
		End If
		
		UpdateContext()
	End Sub
	
	Private Sub frmTermPaymentList_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
		
		' The Static flag keeps its value between activations, so the list loads only on the first
		' activation. On Error Resume Next lets the form open even if loading fails.
		Static FirstTime As Boolean = True
		
		If FirstTime = False Then Exit Sub
		FirstTime = False
		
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

		' A RowCount of -1 after Refresh means the count is still unknown, so it is taken from
		' CountReq.
		If MyList.RowCount = -1 Then
			MyList.RowCount = CountReq()
		End If

		mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, MyList.RowCount & " " & StatusMessage)

		If MyList.RowCount > 0 Then

			' With no saved position the first row is selected. Otherwise the grid moves from row
			' 0 by the saved value. If that move raises an error, L0 steps back one row instead.
			If GetCurRows(CStr(EUIAccountDomain.EUIADTermPaymentList)) = "" Then
				TL.MoveFirst()
			Else
				On Error GoTo L0
				TL.MoveRelative(0, CInt(GetCurRows(CStr(EUIAccountDomain.EUIADTermPaymentList))))
			End If
		End If

		Exit Sub

L0:
		TL.MovePrevious()
		
	End Sub
	
	Private Sub frmTermPaymentList_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		' Dividing KeyData by &H10000 keeps only the modifier bits (Shift, Control, Alt), so zero
		' means Delete was pressed alone.
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		
		If Shift = 0 And KeyCode = System.Windows.Forms.Keys.Delete Then
			If cmdDelete.Enabled = True Then
				cmdDelete.PerformClick()
				KeyCode = 0
			End If
		End If
	End Sub
	
	Private Sub frmTermPaymentList_Deactivate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Deactivate
		' Saving here lets RefreshList restore the same row when the list is shown again.
		SaveCurRows(CStr(EUIAccountDomain.EUIADTermPaymentList), CShort(MyList.RowCount), CStr(TL.Bookmark))
		
		mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, "")
	End Sub
	
	Private Sub frmTermPaymentList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

		MyForm.Frm = Me
		MyForm.CenterScreen()

		Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

		MyList.List = TDBGrid1
		TL = MyList.List

		MyList.MultipleSelect = False
		MyList.Req = MakeReq()
		MyList.Init(UI.DSN, 2, 0.3)

		' These field names must match the columns selected in MakeReq.
		TL.Columns(ELabel.EColCode).DataField = "Code"
		TL.Columns(ELabel.EColLabel).DataField = "Label"

		LoadMessage()
		Me.Cursor = System.Windows.Forms.Cursors.Default

	End Sub
	
	Private Sub LoadMessage()
		TL.Columns(ELabel.EColCode).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADTermPaymentList, ELabel.EColCode)
		TL.Columns(ELabel.EColLabel).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADTermPaymentList, ELabel.EColLabel)

		Me.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTermPaymentList, ELabel.ETitle)
		StatusMessage = MMessage.FindMessage(EUIAccountDomain.EUIADTermPaymentList, ELabel.EStatus)
		cmdOpen.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTermPaymentList, ELabel.ELOpen)
		cmdDelete.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTermPaymentList, ELabel.ELDelete)
		cmdClose.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTermPaymentList, ELabel.ELClose)
		cmdAfficher.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTermPaymentList, ELabel.EcmdAfficher)
		cmdGraphic.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTermPaymentList, ELabel.EcmdGraphic)
	End Sub
	
	''' <summary>
	''' VBtoSQLEgal appends the comparison for the company code. CountReq repeats the same WHERE
	''' clause so that the count matches the listed rows, and the two must change together.
	''' </summary>
	Private Function MakeReq() As String
		Return " SELECT Code, Label FROM Report" & _
				" WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal & _
				" AND RType= " & GDeclaration.EReportType.ERTTermPayment & _
				" ORDER BY Code "
	End Function
	
	Private Function CountReq() As Integer
		Dim Req As String
		Dim Res As GBasic.GMDBResultSet = Nothing
		
		Req = " SELECT COUNT(*) AS Nbr "
		Req = Req & " FROM Report "
		Req = Req & " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal
		Req = Req & " AND RType= " & GDeclaration.EReportType.ERTTermPayment

		' If the query fails, the count is 0, so RefreshList selects no row.
		If MDB.ExecuteQueryWithResult(Req, Res) Then
			CountReq = Res.rdoColumns("Nbr").Value
			Res.Close()
		Else
			CountReq = 0
		End If

	End Function
	
	Private Sub frmTermPaymentList_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		SaveCurRows(CStr(EUIAccountDomain.EUIADTermPaymentList), CShort(MyList.RowCount), CStr(TL.Bookmark))
	End Sub
	
	Private Sub frmTermPaymentList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, "")
	End Sub
	
	''' <summary>
	''' Double-click only opens a report while cmdOpen is enabled, so an empty grid does nothing.
	''' </summary>
	Private Sub TDBGrid1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TDBGrid1.DoubleClick
		If cmdOpen.Enabled = True Then
			cmdOpen.PerformClick()
		End If
	End Sub
	
	Private Sub TDBGrid1_RowColChange1(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid1.RowColChange
		UpdateContext()
	End Sub
End Class
