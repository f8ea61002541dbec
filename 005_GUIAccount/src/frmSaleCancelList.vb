' Lists the current company's sale-cancel reports in a grid and lets the user open, display or
' delete the selected one. Load binds the grid to the query from MakeReq and sets all captions
' from the message table. The first Activated calls RefreshList, which sets the row count and
' moves back to the saved row. UpdateContext sets the buttons after each row change and delete.
' Deactivate and Closing store the row count and bookmark so that a later RefreshList can return
' to that row.
Option Strict Off
Option Explicit On

Imports GUI.GDeclaration
Imports GUI.GMessageBox
Imports GGlobal.mdlGeneral


Partial Friend Class frmSaleCancelList
	Inherits GGlobal.GAbstractFormList

    Private MyForm As New GUI.GForm
    Private MyList As New GUI.GTDBGrid
	
	''' <summary>
	''' The numeric values are passed to FindMessage as message keys, so reordering the members
	''' changes which text each control gets; for example, ETitle = 2.
	''' </summary>
	Private Enum ELabel
		EColCode = 0
		EColLabel
		ETitle
		EStatus
		ELOpen
		ELNew
		ELDelete
		ELClose
        EcmdDisplay
        EcmdGraphic
	End Enum
	
    ''' <summary>
    ''' Set by LoadMessage and appended to the row count in the status bar.
    ''' </summary>
    Private StatusMessage As String

	Public Sub New()
        MyBase.New(GetType(GUIAccount.mdiSaleCancel))
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	
	''' <summary>
	''' Display and Open both call ShowMdi and differ only in the action they pass: EDisplayReport
	''' here, ENone for Open.
	''' </summary>
	Private Sub cmdAfficher_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDisplay.Click
        ShowMdi(GGlobal.EShowMdiAction.EDisplayReport)
	End Sub
	
	Private Sub cmdOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpen.Click
		
        ShowMdi(GGlobal.EShowMdiAction.ENone)
		
	End Sub
	''' <summary>
	''' With no visible rows all three buttons are disabled. Delete is enabled only when rows exist
	''' and IsOpen() returns Nothing.
	''' </summary>
	Private Sub UpdateContext()
		
		If TL.VisibleRows > 0 Then
			cmdOpen.Enabled = True
			cmdDisplay.Enabled = True
			If IsOpen() Is Nothing Then
				
				cmdDelete.Enabled = True
				
			Else
				
				cmdDelete.Enabled = False
				
			End If
		Else
			cmdDelete.Enabled = False
			cmdOpen.Enabled = False
			cmdDisplay.Enabled = False
		End If
		
	End Sub
	
	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub

	''' <summary>
	''' Confirms, finds the report whose Code is in column 0 of the current row, deletes it and
	''' refreshes the list. UpdateContext runs even when the user answers No.
	''' </summary>
	Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
		Dim Rep As New GUIReport
		Dim Criteria As New GBasic.GBString
        Dim Res As Boolean

		Res = True

		If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then

			Me.Cursor = Cursors.WaitCursor
			
			Criteria.Value = TL.Columns(0).Text
			
			
            Res = GGlobal.MGUIAccount.FindReport(GGlobal.UI.company.Code, GDeclaration.EReportType.ERTSaleCancel, Criteria, Rep)
			
			
			' Delete runs only when FindReport succeeded, so a failed lookup and a failed delete
			' both reach the same error display.
			If Res Then
				
				Res = Rep.Delete(True)
				
			End If
			
			If Not Res Then
				GUI.GErrorMessage.Display(UpgradeSupport.GDataGDGlobal_definst.GD.Error, True, "", "", Nothing)
			Else
				
                ' Stores the bookmark of the deleted row under the list's key before the refresh, so
                ' RefreshList can place the cursor near it again.
                GGlobal.ChangeCurRows(EUIAccountDomain.EUIADSaleCancelList, CStr(TL.Bookmark))
								
				
                RefreshList()
				
			End If
			
			Me.Cursor = Cursors.Default
			
		End If
		
		UpdateContext()
		
	End Sub

	
	Private Sub frmSaleCancelList_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
		

        ' Static keeps the flag across calls, so only the first activation loads the list and
        ' later activations keep the user's position.
        Static FirstActivate As Boolean = True

		' If the form is re-activated, don't do anything.
		If FirstActivate Then
			
			FirstActivate = False
			
			' Errors from here on are skipped, so the cursor is still reset to Default if loading
			' fails.
			On Error Resume Next
			Me.Cursor = Cursors.WaitCursor
			Me.Refresh()

            RefreshList()
			UpdateContext()

            cmdOpen.Focus()

            Me.Cursor = Cursors.Default
			
		End If
		
	End Sub

	Private Sub RefreshList()
		
		MyList.Refresh()
		
		' A RowCount of -1 is replaced by the COUNT(*) result from CountReq.
		If MyList.RowCount = -1 Then
			
			MyList.RowCount = CountReq
			
		End If
		
        ' Shows, for example, "12 " followed by StatusMessage.
        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, MyList.RowCount & " " & StatusMessage)
		
		If MyList.RowCount > 0 Then
			
            ' With no saved bookmark the list starts at the first row.
            If GGlobal.GetCurRows(EUIAccountDomain.EUIADSaleCancelList) = vbNullString Then

				TL.MoveFirst()
				
			Else
				
				On Error GoTo err_dowm
                ' Moves back to the saved row. If that row no longer exists, the
                ' error handler moves to the previous row instead.
                TL.MoveRelative(0, GGlobal.GetCurRows(EUIAccountDomain.EUIADSaleCancelList))
				Exit Sub
				
err_dowm: 
                TL.MovePrevious()
				
			End If
			
		End If
		
	End Sub
	
	Private Sub frmSaleCancelList_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		' Dividing by &H10000 leaves the modifier bits: Shift gives 1, Ctrl 2 and Alt 4.
		' Shift+Delete therefore gives 1 and is ignored.
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		
		
		If KeyCode = System.Windows.Forms.Keys.Delete And Shift = 0 Then
			
			If cmdDelete.Enabled Then
				
				cmdDelete.PerformClick()
				
				KeyCode = 0
				
			End If
			
		End If
		
	End Sub
	
	Private Sub frmSaleCancelList_Deactivate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Deactivate

        ' Stores the row count and bookmark under this list's key for RefreshList and clears the
        ' status text.
        GGlobal.SaveCurRows(EUIAccountDomain.EUIADSaleCancelList, CShort(MyList.RowCount), CStr(TL.Bookmark))

        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)

	End Sub
	
	Private Sub frmSaleCancelList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		MyForm.Frm = Me
		MyForm.CenterScreen()

		Me.Cursor = Cursors.WaitCursor

        MyList.List = TDBGrid1
		
		TL = MyList.List
        MyList.MultipleSelect = False


        MyList.Req = MakeReq()

        MyList.Init(GGlobal.UI.DSN, 2, 0.3)
		
		' The field names match the two columns selected by MakeReq.
		TL.Columns(0).DataField = "Code"		
		TL.Columns(1).DataField = "Label"		

		LoadMessage()

		Me.Cursor = Cursors.Default
		
	End Sub
	Private Sub LoadMessage()
		
        TL.Columns(0).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleCancelList, ELabel.EColCode)
        TL.Columns(1).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleCancelList, ELabel.EColLabel)
        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleCancelList, ELabel.ETitle)
        StatusMessage = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleCancelList, ELabel.EStatus)
        cmdOpen.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleCancelList, ELabel.ELOpen)
        cmdDelete.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleCancelList, ELabel.ELDelete)
        cmdClose.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleCancelList, ELabel.ELClose)
		cmdDisplay.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSaleCancelList, ELabel.EcmdDisplay)
		
	End Sub
	Private Function MakeReq() As String
		
        ' The WHERE clause is the same as the one in CountReq, so the count matches the rows the
        ' grid lists.
        MakeReq = " SELECT Code,Label FROM Report" & _
        " WHERE CompanyCode" & GGlobal.UI.company.Code.VBtoSQLEgal() & _
        " AND RType= " & GDeclaration.EReportType.ERTSaleCancel & _
        " ORDER BY Code "

		
	End Function
	
	Private Function CountReq() As Integer
		
		Dim RS As GBasic.GMDBResultSet
		Dim Req As String
		
		RS = Nothing
		
		Req = " SELECT COUNT(*) AS Nbr "
		Req = Req & " FROM Report "

        Req = Req & " WHERE CompanyCode" & GGlobal.UI.company.Code.VBtoSQLEgal()
		' The RType must match the value used in MakeReq.
		Req = Req & " AND RType= " & GDeclaration.EReportType.ERTSaleCancel
		
		' On failure the count is 0. RS is closed only when the query succeeded.
		If GGlobal.MDB.ExecuteQueryWithResult(Req, RS, 0) Then
			
			CountReq = RS.rdoColumns("Nbr").Value
			
			RS.Close()
			
		Else
			
			CountReq = 0
			
		End If
		
	End Function
	
	Private Sub frmSaleCancelList_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		' Cancel is read and written back unchanged, so this handler never stops the close.
		Dim Cancel As Short = eventArgs.Cancel

        GGlobal.SaveCurRows(EUIAccountDomain.EUIADSaleCancelList, CShort(MyList.RowCount), CStr(TL.Bookmark))

        eventArgs.Cancel = Cancel
	End Sub
	
	Private Sub frmSaleCancelList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
	End Sub
	
	Private Sub TDBGrid1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TDBGrid1.DoubleClick
		
		' A double-click acts as Open only while Open is enabled, that is, while rows are visible.
		If cmdOpen.Enabled Then
			
			cmdOpen.PerformClick()
			
		End If
		
	End Sub
	
    ''' <summary>
    ''' Each row or column change recomputes the button states for the new row.
    ''' </summary>
    Private Sub TDBGrid1_RowColChange1(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid1.RowColChange
        UpdateContext()
    End Sub
End Class
