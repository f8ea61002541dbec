' Lists the current company's recycled keycard book reports in a grid, with buttons to open,
' display or delete the selected report. Load binds the grid to MakeReq's query and sets captions
' through LoadMessage. Each activation reloads the rows, restores the saved position and enables
' the buttons. Deactivate and Closing save the row count and bookmark under the list's domain key
' with SaveCurRows, and RefreshList reads that key back. Delete uses the code in the first column
' to look up the report, deletes it, then reloads the list.
Option Strict Off
Option Explicit On

Imports GGlobal.mdlGeneral
Imports GUI.GControls
Imports GUI.GFunction
Imports GUI.GDeclaration
Imports GDataAccess.GDataAccess
Imports GBasic
Imports GBasic.Tools
Imports GFunction.FileSystem
Imports GGlobal.mdlGlobal
Imports GSubGlobal

Partial Friend Class frmRecyledKeycardBookList
	Inherits GGlobal.GAbstractFormList
	
	Private Enum ELabel
		''' <summary>
		''' EColCode and EColLabel are also used as grid column indices in LoadMessage, so 0 and 1
		''' must match the Code and Label columns bound in Load.
		''' </summary>
		EColCode = 0
		EColLabel = 1
		ETitle = 2
		EStatus = 3
		ELOpen = 4
		''' <summary>
		''' These values are message numbers within group EUIADRecycledKeycardBookList passed to FindMessage, so they must
		''' match the stored messages rather than run consecutively.
		''' </summary>
		ELDelete = 6
		ELClose = 7
		ELDisplay = 8
	End Enum
	
	
	'***************************************************************
	' Definition of local variables
	'***************************************************************
	Dim MyForm As New GUI.GForm
	Dim MyList As New GUI.GTDBGrid
	''' <summary>
	''' Filled by LoadMessage and shown after the row count in the status bar by RefreshList.
	''' </summary>
	Dim StatusMessage As String
	
	
	Public Sub New()
		MyBase.New(GetType(mdiRecycledKeycardBook))
		InitializeComponent()
	End Sub
	
	
	Private Sub cmdAfficher_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAfficher.Click
		ShowMdi(EShowMdiAction.EDisplayReport)
	End Sub
	
	
	Private Sub cmdOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpen.Click
		ShowMdi(EShowMdiAction.ENone)
	End Sub
	
	Private Sub UpdateContext()
		' Delete is enabled only while rows are visible and IsOpen returns Nothing.
		If TL.VisibleRows > 0 Then
			cmdOpen.Enabled = True
			cmdAfficher.Enabled = True
            If IsOpen() Is Nothing Then
                cmdDelete.Enabled = True
            Else
                cmdDelete.Enabled = False
            End If
		Else
			cmdDelete.Enabled = False
			cmdOpen.Enabled = False
			cmdAfficher.Enabled = False
		End If
	End Sub
	
	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub
	
	
	Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
		Dim MyReport As GUIReport
		Dim Status As Boolean
		Dim Code As GBasic.GBString
		
		MyReport = New GUIReport
		Code = New GBasic.GBString
		Status = True
		' The report is looked up by the Code column of the current row. Delete runs only if
		' FindReport succeeded, and any failure in that chain shows the global data error instead
		' of reloading.
		If MsgBoxResult.Yes = GUI.GMessageBox.Display((ETypeMessageBox.EDelete)) Then
			Cursor = System.Windows.Forms.Cursors.WaitCursor
			Code.Value = TL.Columns(0).Text
			Status = MGUIAccount.FindReport(UI.company.Code, GDeclaration.EReportType.ERTRecycledKeycardBook, Code, MyReport)
			If Status Then Status = MyReport.Delete(True)
			If Not Status Then
				GUI.GErrorMessage.Display(UpgradeSupport.GDataGDGlobal_definst.GD.Error, True, "", "", Nothing)
			Else
				' The saved position of the list is updated before RefreshList, because
				' RefreshList reads it to reposition the grid.
				Call ChangeCurRows(CStr(EUIAccountDomain.EUIADRecycledKeycardBookList), CStr(TL.Bookmark))
				Call RefreshList()
			End If
			Cursor = System.Windows.Forms.Cursors.Default
		End If
        ' Runs whether or not the user confirmed, so the buttons always match the list as it now
        ' stands.
        UpdateContext()
	End Sub
	
	Private Sub frmRecyledKeycardBookList_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
		' Errors here are ignored, so a failure in the reload still lets the focus and cursor be
		' restored.
		On Error Resume Next
		
		Cursor = System.Windows.Forms.Cursors.WaitCursor
		Refresh()
		Call RefreshList()
		Call UpdateContext()
		cmdOpen.Focus()
		Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	
	Private Sub RefreshList()
		Call MyList.Refresh()
		
		' A RowCount of -1 is replaced by the result of CountReq. If that query fails, the count
		' becomes 0, and with 3 rows and a status text of "reports" the bar reads "3 reports".
		If MyList.RowCount = -1 Then
			MyList.RowCount = CountReq
		End If
		
		Call mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, MyList.RowCount & " " & StatusMessage)
		
		If MyList.RowCount > 0 Then
			' An empty saved position means nothing was stored, so the grid starts at the first
			' row.
			If GetCurRows(CStr(EUIAccountDomain.EUIADRecycledKeycardBookList)) = vbNullString Then
				Call TL.MoveFirst()
			Else
				' If moving to the saved bookmark fails, for example when it pointed past the end
				' after a delete, control jumps to L0 and the grid steps back one row instead.
				On Error GoTo L0
				Call TL.MoveRelative(0, GetCurRows(CStr(EUIAccountDomain.EUIADRecycledKeycardBookList)))
			End If
		End If
		Exit Sub
L0: 
		TL.MovePrevious()
	End Sub
	
	Private Sub frmRecyledKeycardBookList_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		' Modifier flags sit above the low 16 bits of KeyData, so dividing by &H10000 leaves 0
		' only when no Shift, Ctrl or Alt is held.
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		
		If Shift = 0 And KeyCode = System.Windows.Forms.Keys.Delete Then
			' Delete is routed through the button, so the key does nothing while the button is
			' disabled.
			If cmdDelete.Enabled Then
				cmdDelete.PerformClick()
				KeyCode = 0
			End If
		End If
	End Sub
	
	Private Sub frmRecyledKeycardBookList_Deactivate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Deactivate
		' Stores the row count and current bookmark so the next RefreshList can put the grid back
		' on the same row.
		Call SaveCurRows(CStr(EUIAccountDomain.EUIADRecycledKeycardBookList), CShort(MyList.RowCount), CStr(TL.Bookmark))
		Call mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, "")
	End Sub
	
	Private Sub frmRecyledKeycardBookList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
		MyForm.Frm = Me
		Call MyForm.CenterScreen()
		
		Cursor = System.Windows.Forms.Cursors.WaitCursor
		MyList.List = TDBGrid1
		TL = MyList.List
		MyList.MultipleSelect = False
		
		' MakeReq is passed as a string, so the query text is built once here with the company
		' code current at load time.
		MyList.Req = MakeReq
		Call MyList.Init(UI.DSN, 2, 0.3)
		
		' The data fields must match the column names selected in MakeReq.
		TL.Columns(0).DataField = "Code"
		TL.Columns(1).DataField = "Label"
		
		Call LoadMessage()
		
		Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	
	
	Private Sub LoadMessage()
		TL.Columns(ELabel.EColCode).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADRecycledKeycardBookList, ELabel.EColCode)
		TL.Columns(ELabel.EColLabel).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADRecycledKeycardBookList, ELabel.EColLabel)
		
		Me.Text = MMessage.FindMessage(EUIAccountDomain.EUIADRecycledKeycardBookList, ELabel.ETitle)
		
		StatusMessage = MMessage.FindMessage(EUIAccountDomain.EUIADRecycledKeycardBookList, ELabel.EStatus)
		cmdOpen.Text = MMessage.FindMessage(EUIAccountDomain.EUIADRecycledKeycardBookList, ELabel.ELOpen)
		cmdDelete.Text = MMessage.FindMessage(EUIAccountDomain.EUIADRecycledKeycardBookList, ELabel.ELDelete)
		cmdClose.Text = MMessage.FindMessage(EUIAccountDomain.EUIADRecycledKeycardBookList, ELabel.ELClose)
		cmdAfficher.Text = MMessage.FindMessage(EUIAccountDomain.EUIADRecycledKeycardBookList, ELabel.ELDisplay)
	End Sub
	
	Private Function MakeReq() As String
		Dim RQ As String
		
		RQ = " SELECT Code, Label FROM Report "
        ' The company code and RType here must match CountReq.
        RQ = RQ & " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal & " AND RType= " & GDeclaration.EReportType.ERTRecycledKeycardBook
		
        RQ = RQ & " ORDER BY Code "
		
		MakeReq = RQ
	End Function
	
	Private Function CountReq() As Integer
		Dim Req As String
		Dim RS As GBasic.GMDBResultSet
		
		RS = Nothing
        Req = " SELECT COUNT(*) AS Nbr "
		Req = Req & " FROM Report "
        Req = Req & " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal
        Req = Req & " AND RType=" & GDeclaration.EReportType.ERTRecycledKeycardBook
		
		' A failed query yields 0, which RefreshList treats as an empty list and skips
		' repositioning.
		If MDB.ExecuteQueryWithResult(Req, RS, 0) Then
			CountReq = RS.rdoColumns("Nbr").Value
			Call RS.Close()
		Else
			CountReq = 0
		End If
	End Function
	
	
	Private Sub frmRecyledKeycardBookList_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles Me.Closing
		Dim Cancel As Short = eventArgs.Cancel
		' Saves the position on close as Deactivate does, so it survives when the form is
		' reopened.
		SaveCurRows(CStr(EUIAccountDomain.EUIADRecycledKeycardBookList), CShort(MyList.RowCount), CStr(TL.Bookmark))
		eventArgs.Cancel = Cancel
	End Sub
	
	Private Sub frmRecyledKeycardBookList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed
		Call mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, "")
	End Sub
	
	Private Sub TDBGrid1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TDBGrid1.DoubleClick
		' A double-click acts as Open only while Open is enabled, which requires at least one
		' visible row.
		If cmdOpen.Enabled Then cmdOpen.PerformClick()
	End Sub

    Private Sub TDBGrid1_RowColChange1(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid1.RowColChange
        ' Each row change re-evaluates the buttons, because whether Delete is allowed depends on
        ' IsOpen.
        Call UpdateContext()
    End Sub


End Class
