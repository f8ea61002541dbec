' Lists the current company's anomalies-book reports (code and label) from the Report table in a
' grid, and lets the user open one, show it as a report or a graphic, or delete it. Load binds the
' grid helper MyList to TDBGrid1 with MakeReq as its query. Activated then refreshes the rows and
' the button states. RefreshList restores the cursor position that GetCurRows returns, which
' Deactivate, Closing and a delete store beforehand. UpdateContext recomputes which buttons are
' enabled after each refresh, delete or row change, and the Delete key and grid double-click go
' through those buttons, so they obey the same enablement.
Option Strict Off
Option Explicit On
Friend Class frmAnomaliesBookList
	Inherits GGlobal.GAbstractFormList
	
	''' <summary>
	''' Each value is passed to FindMessage as a message identifier, and the first two also serve as
	''' grid column indexes (EcolCode = 0, EcolLabel = 1), so their order must match the grid's
	''' columns.
	''' </summary>
	Private Enum ELabel
		EcolCode
		EcolLabel
		ETitle
		EStatus
		ELOpen
		ELNew
		ELDelete
		ELClose
		EcmdAfficher
		EcmdGraphic
	End Enum
	
	''' <summary>
	''' A localized suffix for the status bar count, set in LoadMessage and shown after the row
	''' count by RefreshList.
	''' </summary>
	Private StatusMessage As String
	Private MyList As New GUI.GTDBGrid
	
	Public Sub New()
		MyBase.New(GetType(mdiAnomaliesBook))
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
		If TL Is Nothing Then Exit Sub
		
		' With no visible rows, every row-dependent button is disabled. Otherwise Delete stays
		' disabled while IsOpen holds an object.
		If TL.VisibleRows <= 0 Then
			CMDDelete.Enabled = False
			CMDOpen.Enabled = False
			CMDAfficher.Enabled = False
		Else
			CMDOpen.Enabled = True
			CMDAfficher.Enabled = True
			If IsOpen Is Nothing Then
				CMDDelete.Enabled = True
			Else
				CMDDelete.Enabled = False
			End If
		End If
		
	End Sub
	
	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub
	
	Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
		Dim MyReport As GUIAccount.GUIReport
		
		Dim Key As GBasic.GBString
		Dim Res As Boolean
		
		
		MyReport = New GUIAccount.GUIReport
		Key = New GBasic.GBString
		
		Res = True
		' Nothing changes unless the user confirms, but UpdateContext runs in either case.
		If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then 
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
			
			' The key comes from the Code column of the current row. FindReport loads the matching
			' report into MyReport, and Delete runs only if it was found; any failure shows the
			' global error.
			Key.Value = TL.Columns(CInt(ELabel.EcolCode)).Text
			Res = MGUIAccount.FindReport(UI.company.Code, GDeclaration.EReportType.ERTAnomaliesBook, Key, MyReport)
			If Res = True Then
				'UPGRADE_WARNING: Couldn't resolve default property of object MyReport.Delete(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				Res = MyReport.Delete(True)
			End If
			
			
			If Res = False Then
				GUI.GErrorMessage.Display(GDataGDGlobal_definst.GD.Error, True, "", "", Nothing)
			Else
				' The current bookmark is stored before the refresh so RefreshList can reposition
				' the cursor after the deleted row is gone.
				ChangeCurRows(CStr(EUIAccountDomain.EUIADAnomaliesBookList), CStr(TL.Bookmark))
				RefreshList()
			End If
            Me.Cursor = System.Windows.Forms.Cursors.Default
		End If
		
		UpdateContext()
	End Sub
	
	
	Private Sub frmAnomaliesBookList_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        ' The Static flag keeps its value across calls and stops a nested Activated from repeating
        ' the refresh while one is already running.
        Static Busy As Boolean
		
		If Busy = True Then Exit Sub
		
		Busy = True
        ' Errors from the refresh and button update are ignored until On Error GoTo 0 restores
        ' normal handling.
        On Error Resume Next
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
		
		RefreshList()
		UpdateContext()
		
		On Error GoTo 0
		
		CMDOpen.Focus()
		
        Me.Cursor = System.Windows.Forms.Cursors.Default
		
		Busy = False
	End Sub
	
	Private Sub RefreshList()
		MyList.Refresh()
		
		' When the helper reports -1 rows, the total is taken from the separate COUNT query in
		' CountReq instead.
		If MyList.RowCount = -1 Then
			MyList.RowCount = CountReq
		End If
		
		' For example, 12 rows show as "12 " followed by StatusMessage.
		mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, CStr(MyList.RowCount) & " " & StatusMessage)
		
		
		If MyList.RowCount > 0 Then
			' With no saved position the first row is selected. Otherwise the grid moves to the
			' saved bookmark, and if that move raises an error, control jumps to L0 and moves one
			' row back instead.
			If GetCurRows(CStr(EUIAccountDomain.EUIADAnomaliesBookList)) = vbNullString Then
				TL.MoveFirst()
			Else 
				'Curseur
				On Error GoTo L0
				'UPGRADE_WARNING: Couldn't resolve default property of object GetCurRows(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				TL.MoveRelative(0, GetCurRows(CStr(EUIAccountDomain.EUIADAnomaliesBookList)))
				Exit Sub
L0: 
				TL.MovePrevious()
			End If
		End If
	End Sub
	
	Private Sub frmAnomaliesBookList_KeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		' Modifier flags sit above the low 16 bits of KeyData, so this division yields 0 only when
		' no Shift, Ctrl or Alt is held; Shift+Delete gives (&H10000 + 46) \ &H10000 = 1 and is
		' ignored.
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		
        If Shift = 0 And KeyCode = System.Windows.Forms.Keys.Delete Then
            If CMDDelete.Enabled = True Then
                CMDDelete.PerformClick()
                KeyCode = 0
            End If
        End If
	End Sub
	
	Private Sub frmAnomaliesBookList_Deactivate(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Deactivate
		' Saves the row count and bookmark so that RefreshList can return to the same row the next
		' time the form is activated.
		SaveCurRows(CStr(EUIAccountDomain.EUIADAnomaliesBookList), CShort(MyList.RowCount), CStr(TL.Bookmark))
		mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, "")
	End Sub
	
	Private Sub frmAnomaliesBookList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
		
		MyList.List = TDBGrid1
		TL = MyList.List
		MyList.MultipleSelect = False
		MyList.Req = MakeReq
		MyList.Init(UI.DSN, 2, 0.3)
		
		' The column data fields must match the field names selected in MakeReq.
		TL.Columns(CInt(ELabel.EcolCode)).DataField = "Code"
		TL.Columns(CInt(ELabel.EcolLabel)).DataField = "Label"
		
		LoadMessage()
		
		Me.Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	
	Private Sub LoadMessage()
		TL.Columns(CInt(ELabel.EcolCode)).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADAnomaliesBookList, ELabel.EcolCode)
		TL.Columns(CInt(ELabel.EcolLabel)).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADAnomaliesBookList, ELabel.EcolLabel)
        Me.Text = MMessage.FindMessage(EUIAccountDomain.EUIADAnomaliesBookList, ELabel.ETitle)
        StatusMessage = MMessage.FindMessage(EUIAccountDomain.EUIADAnomaliesBookList, ELabel.EStatus)
		
		CMDOpen.Text = MMessage.FindMessage(EUIAccountDomain.EUIADAnomaliesBookList, ELabel.ELOpen)
		CMDDelete.Text = MMessage.FindMessage(EUIAccountDomain.EUIADAnomaliesBookList, ELabel.ELDelete)
		'Word=Fermer
		CMDClose.Text = MMessage.FindMessage(EUIAccountDomain.EUIADAnomaliesBookList, ELabel.ELClose)
		CMDAfficher.Text = MMessage.FindMessage(EUIAccountDomain.EUIADAnomaliesBookList, ELabel.EcmdAfficher)
		CMDGraphic.Text = MMessage.FindMessage(EUIAccountDomain.EUIADAnomaliesBookList, ELabel.EcmdGraphic)
		
	End Sub
	
	Private Function MakeReq() As String
		
		' Keeps only the current company's anomalies-book rows, ordered by Code. CountReq uses the
		' same filter so its count agrees with the grid.
		MakeReq = " SELECT Code, Label FROM Report " & " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal & " AND RType= " & CInt(GDeclaration.EReportType.ERTAnomaliesBook) & " ORDER BY Code "
	End Function
	
	Private Function CountReq() As Integer
		Dim RS As GBasic.GMDBResultSet
		Dim SQLRequest As String
		
		
		'// Pour compter le nombre d'anomalies
		
		'//Initialisation
		RS = Nothing
		
		'//La requête SQL
		'UPGRADE_WARNING: Couldn't resolve default property of object SQLRequest. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		SQLRequest = " SELECT COUNT(*) AS Nbr "
		'UPGRADE_WARNING: Couldn't resolve default property of object SQLRequest. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		SQLRequest = SQLRequest & " FROM Report "
		'UPGRADE_WARNING: Couldn't resolve default property of object SQLRequest. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		SQLRequest = SQLRequest & " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal()
		'UPGRADE_WARNING: Couldn't resolve default property of object SQLRequest. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		SQLRequest = SQLRequest & " AND RType=" & GDeclaration.EReportType.ERTAnomaliesBook
		
		'//Execution et lecture du résultat
		If (MDB.ExecuteQueryWithResult(SQLRequest, RS, 0) = True) Then
			'UPGRADE_WARNING: Couldn't resolve default property of object RS().rdoColumns(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			CountReq = RS.rdoColumns("Nbr").Value
			' The single Nbr value is read before the result set is closed.
			RS.Close()
		Else
            ' A failed query yields 0, so the status bar shows zero and RefreshList skips row
            ' positioning.
            CountReq = 0
        End If
	End Function
	
	Private Sub frmAnomaliesBookList_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		' Cancel is read and written back unchanged, so this handler never stops the close; it
		' only saves the position.
		Dim Cancel As Boolean = eventArgs.Cancel
		SaveCurRows(CStr(EUIAccountDomain.EUIADAnomaliesBookList), CShort(MyList.RowCount), CStr(TL.Bookmark))
		eventArgs.Cancel = Cancel
	End Sub
	
	Private Sub frmAnomaliesBookList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, "")
	End Sub
	
	Private Sub TDBGrid1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TDBGrid1.DoubleClick
		' A double-click opens the row only when Open is enabled, which respects UpdateContext's
		' rules.
		If cmdOpen.Enabled = True Then
			cmdOpen.PerformClick()
		End If
	End Sub
	
	''' <summary>
	''' Every row or column change re-evaluates the button states.
	''' </summary>
	Private Sub TDBGrid1_RowColChange1(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid1.RowColChange
		UpdateContext()
	End Sub
End Class
