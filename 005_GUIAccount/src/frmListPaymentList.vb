' Shows the current company's payment-list reports in a grid and lets the user open one, display
' it as a report or graphic, or delete it. Load binds the GTDBGrid wrapper to TDBGrid1, gives it
' its query and column bindings, and loads the captions. Activated reloads the list, restores the
' saved row and then sets the buttons with UpdateContext. Deactivate, Closing and a successful
' delete store the current bookmark that RefreshList later reads back.
#Region "Imports"

Imports GUI
Imports GUIGeski
Imports GGlobal
Imports C1.Win.C1TrueDBGrid
Imports GBasic
Imports Microsoft.VisualBasic.Compatibility
#End Region

#Region "frmListPaymentList : Implementation of class frmListPaymentList"

Partial Class frmListPaymentList
	Inherits GGlobal.GAbstractFormList

#Region "Declaration : Implementation of variables or types needed by the class"
	''' <summary>
	''' MyForm only centres the form; MyList wraps the grid and holds its query; StatusMessage is
	''' filled by LoadMessage and shown after the row count.
	''' </summary>
	Private MyForm As New GForm
	Private MyList As New GTDBGrid
	Private StatusMessage As String
#End Region
	
    Public Sub New()
        MyBase.New(GetType(mdiListPayment))
        Me.InitializeComponent()
    End Sub

#Region "Common Procedures : implementation of common Procedures"
	''' <summary>
	''' Report, graphic and open buttons differ only in the action passed to the inherited ShowMdi.
	''' </summary>
	Private Sub cmdAfficher_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAfficher.Click
		ShowMdi(EShowMdiAction.EDisplayReport)
	End Sub
	
	Private Sub cmdGraphic_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGraphic.Click
		ShowMdi(EShowMdiAction.EDisplayGraphic)
	End Sub
	
	Private Sub cmdOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpen.Click
		ShowMdi(EShowMdiAction.ENone)
	End Sub
#End Region
	
#Region "Private Procedures : implementation of private Procedures"
	''' <summary>
	''' With no visible rows all four action buttons are disabled, which also blocks the Delete key
	''' and double-click paths because both check Enabled first; Delete is further enabled only
	''' while IsOpen is Nothing.
	''' </summary>
	Private Sub UpdateContext()
		If TL.VisibleRows > 0 Then
			cmdOpen.Enabled = True
			cmdAfficher.Enabled = True
			cmdGraphic.Enabled = True
			If IsOpen Is Nothing Then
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
#End Region

#Region "Common Procedures : implementation of common Procedures"
	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Close()
	End Sub
	
	''' <summary>
	''' The report to delete is located by the code in the first column of the current row, and
	''' Delete runs only if FindReport succeeded. UpdateContext runs at the end even when the user
	''' declines the confirmation.
	''' </summary>
	Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
		Dim MyReport As New GUIReport
		Dim Ok As Boolean
		Dim LCode As New GBString
		
		Ok = True
		
		If GUI.GMessageBox.Display() = MsgBoxResult.Yes Then
			Cursor = System.Windows.Forms.Cursors.WaitCursor
			
			LCode.Value = TL.Columns(0).Text
			Ok = MGUIAccount.FindReport(UI.Company.Code, EReportType.ERTListPayment, LCode, MyReport)
			If Ok Then
                Ok = MyReport.Delete
            End If
			
			If Not Ok Then
                GErrorMessage.Display(GD.Error)
            Else
				' ChangeCurRows runs before RefreshList, which reads the position back through
				' GetCurRows.
				ChangeCurRows(EUIAccountDomain.EUIADListPaymentList, CStr(TL.Bookmark))
				RefreshList()
			End If
			Cursor = System.Windows.Forms.Cursors.Default
		End If
		
		UpdateContext()
	End Sub
	
	Private Sub frmListPaymentList_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
		' Errors during refresh are ignored so the cursor is always reset at the end.
		On Error Resume Next
		
		Cursor = System.Windows.Forms.Cursors.WaitCursor
		
		Me.Refresh()
		RefreshList()
		UpdateContext()
		
		cmdOpen.Focus()
		
		Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	
	Private Sub RefreshList()
		MyList.Refresh()
		' A RowCount of -1 means the wrapper did not supply a count, so CountReq is used instead;
		' with 12 rows the status bar shows "12 " followed by StatusMessage.
		If MyList.RowCount = - 1 Then
			MyList.RowCount = CountReq
		End If
		mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, CStr(MyList.RowCount) & " " & StatusMessage)
		If MyList.RowCount > 0 Then
			' The same key is used by GetCurRows, SaveCurRows and ChangeCurRows, so the saved
			' position is found only if all calls keep it.
			If GetCurRows(EUIAccountDomain.EUIADListPaymentList) = String.Empty Then
				TL.MoveFirst()
			Else
				' Saved values come from CStr(TL.Bookmark), so CInt fails on a non-numeric one and
				' control jumps to the handler; Exit Sub keeps the normal path out of it.
				On Error GoTo RefreshList_Err
				TL.MoveRelative(0, CInt(GetCurRows(EUIAccountDomain.EUIADListPaymentList)))
				Exit Sub
				
RefreshList_Err: 
				' If restoring the saved position fails, the grid steps back one row instead.
				TL.MovePrevious()
			End If
		End If
	End Sub
	
	Private Sub frmListPaymentList_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		' Modifier flags sit at or above &H10000 in KeyData, so the quotient is zero only for a
		' plain Delete with no Shift, Ctrl or Alt.
		If (eventArgs.KeyData \ &H10000) = 0 And KeyCode = System.Windows.Forms.Keys.Delete Then
			If cmdDelete.Enabled Then
				cmdDelete.PerformClick()
				KeyCode = 0
			End If
		End If
	End Sub
	
	Private Sub frmListPaymentList_Deactivate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Deactivate
		' Stores the row count and bookmark for the next activation and clears the status text
		' this form set.
		SaveCurRows(EUIAccountDomain.EUIADListPaymentList, CShort(MyList.RowCount), CStr(TL.Bookmark))
		
		mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
	End Sub
	
	Private Sub frmListPaymentList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		MyForm.Frm = Me
		MyForm.CenterScreen()
		
		Cursor = System.Windows.Forms.Cursors.WaitCursor
		
		MyList.List = TDBGrid1
		' TL is the grid every other method navigates, so it must be set here before any of them
		' runs.
		TL = MyList.List
		MyList.MultipleSelect = False
		MyList.Req = MakeReq()
		MyList.Init(UI.DSN, 2, 0.3)
		
		' These field names must match the columns selected by MakeReq.
		TL.Columns(0).DataField = "Code"
		TL.Columns(1).DataField = "Label"
		
		LoadMessage()
		
		Cursor = System.Windows.Forms.Cursors.Default
		
	End Sub
	
	Private Sub LoadMessage()
		TL.Columns(0).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADListPaymentList, ELabel.EColCode)
		TL.Columns(1).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADListPaymentList, ELabel.EColLabel)
		Text = MMessage.FindMessage(EUIAccountDomain.EUIADListPaymentList, ELabel.ETitle)
		StatusMessage = MMessage.FindMessage(EUIAccountDomain.EUIADListPaymentList, ELabel.EStatus)
		cmdOpen.Text = MMessage.FindMessage(EUIAccountDomain.EUIADListPaymentList, ELabel.ELOpen)
		cmdDelete.Text = MMessage.FindMessage(EUIAccountDomain.EUIADListPaymentList, ELabel.ELDelete)
		cmdClose.Text = MMessage.FindMessage(EUIAccountDomain.EUIADListPaymentList, ELabel.ELClose)
		cmdAfficher.Text = MMessage.FindMessage(EUIAccountDomain.EUIADListPaymentList, ELabel.EcmdAfficher)
		cmdGraphic.Text = MMessage.FindMessage(EUIAccountDomain.EUIADListPaymentList, ELabel.EcmdGraphic)
	
	End Sub
	
	Private Function MakeReq() As String
		' CountReq repeats this WHERE clause, so the fallback count covers exactly the rows listed
		' here.
		MakeReq = " SELECT Code, Label FROM Report " & " WHERE CompanyCode" & UI.Company.Code.VBtoSQLEgal & " AND RType= " & EReportType.ERTListPayment & " ORDER BY Code "
	End Function
	
	Private Function CountReq() As Integer
		Dim RS As GBasic.GMDBResultSet = Nothing
		Dim SQLQuery As String
		
		SQLQuery = " SELECT COUNT(*) AS Nbr "
		SQLQuery = SQLQuery & " FROM Report "
		SQLQuery = SQLQuery & " WHERE CompanyCode" & UI.Company.Code.VBtoSQLEgal
		SQLQuery = SQLQuery & " AND RType= " & EReportType.ERTListPayment
		
		' On query failure the count is 0; the result set is closed only when one was returned.
		If MDB.ExecuteQueryWithResult(SQLQuery, RS) Then
			CountReq = RS.rdoColumns("Nbr").Value
			RS.Close()
		Else
			CountReq = 0
		End If
	End Function
	
	Private Sub frmListPaymentList_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		' Cancel is written back unchanged, so this handler never stops the close; it only stores
		' the position.
		Dim Cancel As Boolean = eventArgs.Cancel
		
		SaveCurRows(EUIAccountDomain.EUIADListPaymentList, CShort(MyList.RowCount), CStr(TL.Bookmark))
		
		eventArgs.Cancel = Cancel
	End Sub
	
	Private Sub frmListPaymentList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
	End Sub
	
	Private Sub TDBGrid1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TDBGrid1.DoubleClick
		If cmdOpen.Enabled Then
			cmdOpen.PerformClick()
		End If
	End Sub
	
	''' <summary>
	''' Each row or column change re-evaluates which buttons are usable.
	''' </summary>
	Private Sub TDBGrid1_RowColChange1(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid1.RowColChange
		UpdateContext()
	End Sub
#End Region
	
#Region "Events : Implementation of events handler"
	''' <summary>
	''' Members take implicit values 0 to 9 in declaration order, so reordering or inserting members
	''' changes the ids passed to FindMessage.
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
#End Region
	
End Class
#End Region
