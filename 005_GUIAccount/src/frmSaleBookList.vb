' Lists the current company's sale-book reports (Code and Label) in a TrueDBGrid driven by a
' GUI.GTDBGrid wrapper, with buttons to open, display as report or graphic, and delete the
' selected entry. Load binds the grid, its query and its captions. Each activation refreshes the
' list, restores the saved row position and resets button states. The row position goes to a
' shared per-list store on deactivate and close, and RefreshList reads it back.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Friend Class frmSaleBookList
	Inherits GGlobal.GAbstractFormList
	
	Dim MyForm As New GUI.GForm
	''' <summary>
	''' Holds the grid, its SQL query and its row count; RefreshList and the save calls read
	''' RowCount from here.
	''' </summary>
	Dim MyList As New GUI.GTDBGrid
	
    ''' <summary>
    ''' Text shown after the row count in the status bar; LoadMessage fills it.
    ''' </summary>
    Dim StatusMessage As String
	
	''' <summary>
	''' Each value is a message index passed to FindMessage under this list's domain.
	''' </summary>
	Private Enum ELabel
		EColCode = 0
		EColLabel = 1
		ETitle = 2
		EStatus = 3
		ELOpen = 4
		ELNew = 5
		ELDelete = 6
		ELClose = 7
		EcmdAfficher = 8
		EcmdGraphic = 9
	End Enum
	
	Public Sub New()
		MyBase.New(GetType(mdiSaleBook))
		InitializeComponent()
	End Sub
	
	Private Sub cmdAfficher_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAfficher.Click
		
		Me.ShowMdi(GGlobal.EShowMdiAction.EDisplayReport)
		
	End Sub
	
	Private Sub cmdGraphic_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGraphic.Click
		
		Me.ShowMdi(GGlobal.EShowMdiAction.EDisplayGraphic)
		
	End Sub
	
	Private Sub cmdOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpen.Click
		
		Me.ShowMdi(GGlobal.EShowMdiAction.ENone)
		
	End Sub
	
	''' <summary>
	''' Open, display and graphic are enabled whenever the grid has visible rows. Delete also needs
	''' IsOpen() to return Nothing. An empty grid disables all four.
	''' </summary>
	Private Sub UpdateContext()
		
		If Me.TL.VisibleRows > 0 Then
			
			Me.cmdOpen.Enabled = True
			Me.cmdAfficher.Enabled = True
			Me.cmdGraphic.Enabled = True
			
			If Me.IsOpen() Is Nothing Then
				Me.cmdDelete.Enabled = True
			Else
				Me.cmdDelete.Enabled = False
			End If
			
		Else
			
			cmdDelete.Enabled = False
			cmdOpen.Enabled = False
			Me.cmdAfficher.Enabled = False
			Me.cmdGraphic.Enabled = False
			
		End If
		
	End Sub
	
	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		
		Me.Close()
		
	End Sub
	
	Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
		Dim MyReport As New GUIReport
		Dim Cret As Boolean
		
		Dim Code As New GBasic.GBString
		
		' If the confirmation is declined, nothing is deleted and only UpdateContext runs.
		Cret = True
		
		If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            ' Column 0 is bound to the "Code" field in Load, so this is the selected report's
            ' code.
            Code.Value = Me.TL.Columns(0).Text

            ' The report must be found before Delete runs. A failure in either step shows the GD
            ' error instead of refreshing.
            Cret = GGlobal.MGUIAccount.FindReport(GGlobal.UI.company.Code, GDeclaration.EReportType.ERTSaleBook, Code, MyReport)

            If Cret = True Then
                Cret = MyReport.Delete(True)
            End If
			
			If Cret = True Then
				' The current bookmark is stored under the list's key before RefreshList, which reads that
				' key to reposition.
				Call GGlobal.ChangeCurRows(EUIAccountDomain.EUIADSaleBookList, CStr(Me.TL.Bookmark))
				Me.RefreshList()
			Else
				Call GUI.GErrorMessage.Display(UpgradeSupport.GDataGDGlobal_definst.GD.Error, True, "", "", Nothing)
			End If
			
            Me.Cursor = System.Windows.Forms.Cursors.Default
			
		End If
		
		Call UpdateContext()
		
	End Sub
	
	Private Sub frmSaleBookList_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
		
		' Any error during refresh or focus is ignored, so the cursor is still reset at the end.
		On Error Resume Next
		
		Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
		
		Me.Refresh()
        Me.RefreshList()
		
		Call UpdateContext()
		
		cmdOpen.Focus()
		
        Me.Cursor = System.Windows.Forms.Cursors.Default
		
	End Sub
	
	'=========================================================================
	' Rafraichissement de la liste des guises comptables
	'=========================================================================
	Private Sub RefreshList()
		
        MyList.Refresh()
		
        ' When the wrapper reports -1 rows, the count is taken from CountReq instead.
        If MyList.RowCount = -1 Then
            MyList.RowCount = CountReq()
        End If
		
        ' For example, 12 rows shows "12 " followed by StatusMessage.
        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, CStr(MyList.RowCount) & " " & StatusMessage)

        If MyList.RowCount > 0 Then
            ' With no saved position, the first row is selected. Otherwise the saved bookmark is
            ' converted and moved to with offset 0.
            If GGlobal.GetCurRows(EUIAccountDomain.EUIADSaleBookList) = String.Empty Then
                Me.TL.MoveFirst()
            Else
                On Error GoTo L0
                Me.TL.MoveRelative(0, CInt(GGlobal.GetCurRows(EUIAccountDomain.EUIADSaleBookList)))
                ' Exit Sub keeps a successful move from falling into the L0 handler. If the move
                ' raises an error, L0 moves one row back instead.
                Exit Sub
L0:
                TL.MovePrevious()
            End If
        End If
		
	End Sub
	
	Private Sub frmSaleBookList_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		' Integer division by &H10000 keeps only the modifier bits of KeyData. Shift = 0 therefore
		' means Delete was pressed without Shift, Ctrl or Alt.
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		
		If Shift = 0 And System.Windows.Forms.Keys.Delete = KeyCode Then
			' The key deletes only when the button is enabled, so it follows the same rules as
			' UpdateContext.
			If cmdDelete.Enabled Then
				cmdDelete.PerformClick()
				KeyCode = 0
			End If
		End If
		
	End Sub
	
	Private Sub frmSaleBookList_Deactivate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Deactivate
		
		' The key must match the one used by GetCurRows and ChangeCurRows for this list.
		Call GGlobal.SaveCurRows(EUIAccountDomain.EUIADSaleBookList, CShort(Me.MyList.RowCount), CStr(Me.TL.Bookmark))
		
		Call GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
		
	End Sub
	
	Private Sub frmSaleBookList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load

        MyForm.Frm = Me

        MyForm.CenterScreen()
		
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

		MyList.List = TDBGrid1
        Me.TL = MyList.List

        MyList.MultipleSelect = False
        MyList.Req = MakeReq()
        ' The query must be assigned before Init.
        MyList.Init(GGlobal.UI.DSN, 2, 0.3)

        ' These field names must match the column names selected in MakeReq.
        TL.Columns(0).DataField = "Code"

        TL.Columns(1).DataField = "Label"

        LoadMessage()

        Me.Cursor = System.Windows.Forms.Cursors.Default
		
	End Sub
	
	Private Sub LoadMessage()
		
		TL.Columns(0).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBookList, ELabel.EColCode)
		TL.Columns(1).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBookList, ELabel.EColLabel)
		
		Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBookList, ELabel.ETitle)
		StatusMessage = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBookList, ELabel.EStatus)
		cmdOpen.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBookList, ELabel.ELOpen)
		cmdDelete.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBookList, ELabel.ELDelete)
		cmdClose.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBookList, ELabel.ELClose)
		cmdAfficher.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBookList, ELabel.EcmdAfficher)
		cmdGraphic.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleBookList, ELabel.EcmdGraphic)
		
	End Sub
	
	Private Function MakeReq() As String
		
		' Filters on company code and sale-book type and sorts by Code. CountReq uses the same
		' WHERE clause, so the counted rows match the listed ones.
		MakeReq = " SELECT Code, Label FROM Report" & _
		" WHERE CompanyCode" & GGlobal.UI.company.Code.VBtoSQLEgal() & _
		" AND RType= " & GDeclaration.EReportType.ERTSaleBook & _
		" ORDER BY Code "
		
	End Function
	
	Private Function CountReq() As Integer
        Dim Req As String
		Dim MyRs As GBasic.GMDBResultSet
		Dim res As Integer
		
		MyRs = Nothing
		
		Req = " SELECT COUNT(*) AS Nbr "
		Req = Req & " FROM Report "
		Req = Req & " WHERE CompanyCode" & GGlobal.UI.company.Code.VBtoSQLEgal()
		Req = Req & " AND RType=" & GDeclaration.EReportType.ERTSaleBook
		
		' If the query fails, the count is 0, which shows "0" in the status bar and skips
		' repositioning.
		If GGlobal.MDB.ExecuteQueryWithResult(Req, MyRs, res) Then
            CountReq = CInt(MyRs.rdoColumns("Nbr").Value)
			Call MyRs.Close()
		Else
			CountReq = 0
		End If
		
	End Function
	
	Private Sub frmSaleBookList_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles Me.Closing
		
		' Saves the row count and bookmark the same way Deactivate does, so the position is kept
		' when the form closes.
		Call GGlobal.SaveCurRows(EUIAccountDomain.EUIADSaleBookList, CShort(Me.MyList.RowCount), CStr(Me.TL.Bookmark))
		
	End Sub
	
	Private Sub frmSaleBookList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed
		
		Call GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
		
	End Sub
	
	Private Sub TDBGrid1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TDBGrid1.DoubleClick
		
		' A double-click acts as Open only when UpdateContext has enabled it.
		If cmdOpen.Enabled = True Then
			cmdOpen.PerformClick()
		End If
		
	End Sub
	
	Private Sub TDBGrid1_RowColChange1(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid1.RowColChange
        ' Each row or column change re-evaluates the buttons, because the Delete state depends on
        ' the current selection.
        UpdateContext()
	End Sub
End Class
