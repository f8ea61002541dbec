' Lists the current company's additional-information report books in a grid and lets the user
' open, display or delete the selected one. Load binds the grid wrapper to TDBGrid1, gives it its
' query and loads the captions. The first Activated event fills the list and restores the row
' saved under the EUIADMoreInfoBookList key. Deactivate and Closing save the row count and
' bookmark under that same key. UpdateContext sets the buttons after each row change, each delete
' and that first activation.
Option Strict Off
Option Explicit On
Imports GUI.GGrid

''' <summary>
''' Lists the current company's additional-information report books; message group EUIADMoreInfoBookList supplies its
''' texts and also keys the saved row position.
''' </summary>
Friend Class frmMoreInfoBookList
	Inherits GGlobal.GAbstractFormList
	
	''' <summary>
	''' Values are message indexes in group EUIADMoreInfoBookList; the first two also serve as grid column indexes.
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

	End Enum

	''' <summary>
	''' MyForm only centres this form; MyList owns the grid's query and row count, and TL is set to
	''' the same grid in Load.
	''' </summary>
	Private MyForm As GUI.GForm = New GUI.GForm
    Private MyList As GUI.GTDBGrid = New GUI.GTDBGrid
	''' <summary>
	''' Text that follows the row count in the status bar, loaded from message EStatus.
	''' </summary>
	Private StatusMessage As String
	
	''' <summary>
	''' Display and Open both go through ShowMdi and differ only in the action passed.
	''' </summary>
	Private Sub cmdAfficher_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAfficher.Click
        ShowMdi(GGlobal.EShowMdiAction.EDisplayReport)
    End Sub
	
	Private Sub cmdOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpen.Click
        ShowMdi(GGlobal.EShowMdiAction.ENone)
    End Sub

	''' <summary>
	''' With no visible rows all three buttons are disabled, so the Delete key and a double-click,
	''' which both test Enabled, do nothing. With rows, Delete is enabled only while IsOpen()
	''' returns Nothing.
	''' </summary>
	Private Sub UpdateContext()
		If TL.VisibleRows > 0 Then
			cmdOpen.Enabled = True
            cmdAfficher.Enabled = True
            cmdDelete.Enabled = IsOpen() Is Nothing
		Else
            cmdDelete.Enabled = False
            cmdOpen.Enabled = False
            cmdAfficher.Enabled = False
		End If
	End Sub
	

	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub

    ''' <summary>
    ''' After confirmation, the code in column 0 of the current row is used to find the report of
    ''' this company and type. A failed lookup skips the delete and shows the same error as a failed
    ''' delete. UpdateContext runs even when the user answers No.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        Dim MyReport As GUIReport = New GUIReport()
        Dim ok As Boolean
        Dim Code As GBasic.GBString = New GBasic.GBString
        ok = True
        If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then
            Me.Cursor = Cursors.WaitCursor
            Code.Value = TL.Columns(0).Text
            ok = GGlobal.MGUIAccount.FindReport(GGlobal.UI.company.Code, GDeclaration.EReportType.ERTMoreInfoBook, Code, MyReport)
            If ok Then
                ok = MyReport.Delete(True)
            End If
            If Not ok Then
                GUI.GErrorMessage.Display(GDataGDGlobal_definst.GD.Error, True, "", "", Nothing)
            Else
                ' The saved position is changed before RefreshList, which restores the selection
                ' from the same key.
                GGlobal.ChangeCurRows(EUIAccountDomain.EUIADMoreInfoBookList, CStr(TL.Bookmark))
                Call RefreshList()
            End If
            Me.Cursor = Cursors.Default
        End If
        Call UpdateContext()
    End Sub
	
    Private Sub frmMoreInfoBookList_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        ' Done starts True and is cleared on the first pass, so the list loads only on the first
        ' activation; later activations keep the grid as it is.
        Static Done As Boolean = True
        If Done Then
            Done = False
            ' Errors in the steps below are ignored so the cursor is still reset.
            On Error Resume Next
            Me.Cursor = Cursors.WaitCursor
            Me.Refresh()
            Call RefreshList()
            Call UpdateContext()
            cmdOpen.Focus()
            Me.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub RefreshList()
        MyList.Refresh()
        ' A row count of -1 after Refresh means the count is unknown, so it is queried separately.
        If MyList.RowCount = -1 Then MyList.RowCount = CountReq()
        ' With 5 books and StatusMessage "books", the bar reads "5 books".
        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, MyList.RowCount & " " & StatusMessage)
        If MyList.RowCount > 0 Then
            ' An empty saved position selects the first row.
            If GetCurRows(EUIAccountDomain.EUIADMoreInfoBookList) = String.Empty Then
                TL.MoveFirst()
            Else
                ' If moving to the saved bookmark raises an error, control jumps to L0 and the
                ' previous row is selected instead; Exit Sub keeps L0 from running after a
                ' successful move.
                On Error GoTo L0
                TL.MoveRelative(0, GetCurRows(EUIAccountDomain.EUIADMoreInfoBookList))
                Exit Sub
L0:
                TL.MovePrevious()
            End If
        End If
    End Sub

    Private Sub frmMoreInfoBookList_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        ' Modifier flags sit above bit 16 of KeyData, so the quotient is 0 only when Shift, Ctrl
        ' and Alt are all released; Shift+Delete gives 1 and is ignored.
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        If (Shift = 0) And (KeyCode = System.Windows.Forms.Keys.Delete) Then
            If cmdDelete.Enabled Then
                cmdDelete.PerformClick()
                KeyCode = 0
            End If
        End If
    End Sub

    Private Sub frmMoreInfoBookList_Deactivate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Deactivate
        ' Same save as in Closing, so switching to another window keeps the position too.
        Call SaveCurRows(EUIAccountDomain.EUIADMoreInfoBookList, CShort(MyList.RowCount), CStr(TL.Bookmark))
        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, "")
    End Sub
	
	Private Sub frmMoreInfoBookList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		MyForm.Frm = Me
		MyForm.CenterScreen()
		Me.Cursor = Cursors.WaitCursor
		MyList.List = TDBGrid1
		TL = MyList.List
		MyList.MultipleSelect = False
		MyList.Req = MakeReq()
		MyList.Init(UI.DSN, 2, 0.3)
		' These field names must match the columns selected in MakeReq.
		TL.Columns(ELabel.EColCode).DataField = "Code"
		TL.Columns(ELabel.EColLabel).DataField = "Label"
		Call LoadMessage()
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub LoadMessage()
        TL.Columns(ELabel.EColCode).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBookList, ELabel.EColCode)
		TL.Columns(ELabel.EColLabel).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBookList, ELabel.EColLabel)
		Me.Text = MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBookList, ELabel.ETitle)
		StatusMessage = MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBookList, ELabel.EStatus)
		cmdOpen.Text = MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBookList, ELabel.ELOpen) 
		cmdDelete.Text = MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBookList, ELabel.ELDelete) 
		cmdClose.Text = MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBookList, ELabel.ELClose) 
        cmdAfficher.Text = MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBookList, ELabel.EcmdAfficher)
    End Sub

    ''' <summary>
    ''' The company filter is whatever VBtoSQLEgal returns, appended directly after CompanyCode.
    ''' Rows are ordered by Code, so bookmarks refer to that order.
    ''' </summary>
    Private Function MakeReq() As String
        MakeReq = " SELECT Code, Label FROM Report " & _
          " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal & _
          " AND RType= " & GDeclaration.EReportType.ERTMoreInfoBook & _
          " ORDER BY Code "
    End Function

    ''' <summary>
    ''' Uses the same filter as MakeReq. It returns 0 when the query fails, so the status bar then
    ''' shows 0.
    ''' </summary>
    Private Function CountReq() As Integer
        Dim Req As String
        Req = " SELECT COUNT(*) AS Nbr "
        Req = Req & " FROM Report "
        Req = Req & " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal
        Req = Req & " AND RType= " & GDeclaration.EReportType.ERTMoreInfoBook
        Dim Result As GBasic.GMDBResultSet
        Dim ErrorQuery As Integer
        If MDB.ExecuteQueryWithResult(Req, Result, ErrorQuery) Then
            CountReq = CInt(Result.rdoColumns("Nbr").Value)
            Result.Close()
        Else
            CountReq = 0
        End If
    End Function

    Private Sub frmMoreInfoBookList_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Cancel is copied and written back unchanged, so this handler never stops the close.
        Dim Cancel As Short = eventArgs.Cancel
        Call SaveCurRows(EUIAccountDomain.EUIADMoreInfoBookList, CShort(MyList.RowCount), CStr(TL.Bookmark))
        eventArgs.Cancel = Cancel
    End Sub
	
	Private Sub frmMoreInfoBookList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed
		GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, "")
	End Sub
	
    ''' <summary>
    ''' A double-click opens the row only when Open is enabled, that is, when rows are visible.
    ''' </summary>
    Private Sub TDBGrid1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TDBGrid1.DoubleClick
        If cmdOpen.Enabled Then cmdOpen.PerformClick()
    End Sub
	
	Private Sub TDBGrid1_RowColChange1(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid1.RowColChange
		Call UpdateContext()
	End Sub
End Class
