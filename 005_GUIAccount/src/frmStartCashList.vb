' Lists the reports of the start-book type for the current company in a grid, and lets the user
' open, display or delete them. Load binds the grid to MyList, gives it the query from MakeReq and
' sets captions, and the first Activated event fills the list and positions it. RefreshList
' restores the row saved under the list's key by Deactivate, Closing or a delete. UpdateContext
' re-enables the buttons after every refresh, row change or delete.
Option Strict Off
Option Explicit On
Imports GGlobal
Partial Friend Class frmStartCashList
	Inherits GGlobal.GAbstractFormList

	''' <summary>
	''' These values are both the grid's column indexes (0 and 1) and the message ids passed to
	''' FindMessage, so reordering them changes both.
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

	Private MyForm As New GUI.GForm
	Private MyList As New GUI.GTDBGrid
	''' <summary>
	''' Text shown after the row count in the status bar, loaded in LoadMessage.
	''' </summary>
	Private StatusMessage As String


	''' <summary>
	''' Both buttons go through ShowMdi and differ only in the action value passed.
	''' </summary>
	Private Sub cmdAfficher_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdafficher.Click
		ShowMdi(GGlobal.EShowMdiAction.EDisplayReport)
	End Sub

	Private Sub cmdOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpen.Click
		ShowMdi(GGlobal.EShowMdiAction.ENone)
	End Sub

	''' <summary>
	''' With no visible rows all three buttons are disabled; with rows, Delete is enabled only when
	''' IsOpen() returns Nothing.
	''' </summary>
	Private Sub UpdateContext()
		If TL.VisibleRows > 0 Then
			cmdOpen.Enabled = True
			cmdafficher.Enabled = True
			If IsOpen() Is Nothing Then
				cmdDelete.Enabled = True
			Else
				cmdDelete.Enabled = False
			End If
		Else
			cmdDelete.Enabled = False
			cmdOpen.Enabled = False
			cmdafficher.Enabled = False
		End If
	End Sub

	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub

	Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
		' SoldeOk carries first the lookup result and then the delete result, so one failure check
		' covers both steps.
		Dim cash As New GUIReport
		Dim SoldeOk As Boolean
		Dim Iidentifier As New GBasic.GBString
		SoldeOk = True
		With cash
			' The delete runs only after the user confirms, but UpdateContext runs either way.
			If vbYes = GUI.GMessageBox.Display() Then

				Me.Cursor = Cursors.WaitCursor

				Iidentifier.Value = TL.Columns.Item(ELabel.EColCode).Text

				SoldeOk = GGlobal.MGUIAccount.FindReport(GGlobal.UI.company.Code, GDeclaration.EReportType.ERTStartBook, Iidentifier, cash)

				If SoldeOk Then
					SoldeOk = cash.Delete()
				End If

				If SoldeOk = False Then
					GUI.GErrorMessage.Display(UpgradeSupport.GDataGDGlobal_definst.GD.Error)
				Else
					' The bookmark is recorded before the refresh so RefreshList can reposition
					' near the removed row.
					GGlobal.ChangeCurRows(EUIAccountDomain.EUIADStartCashList, TL.Bookmark)
					RefreshList()
				End If

				Me.Cursor = Cursors.Default
			End If
			UpdateContext()
		End With
	End Sub

	Private Sub frmStartCashList_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
		' The static starts True, so the load below runs on the first activation only; On Error
		' Resume Next lets it finish even if a step fails.
		Static DoneOnce As Boolean = True
		If DoneOnce Then

			DoneOnce = False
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

		' A RowCount of -1 means the count is unknown, so it is fetched with CountReq; with 3
		' reports the status bar reads "3 " followed by StatusMessage.
		If MyList.RowCount = -1 Then
			MyList.RowCount = CountReq()
		End If

		GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, MyList.RowCount & " " & StatusMessage)

		If MyList.RowCount > 0 Then
			If GGlobal.GetCurRows(EUIAccountDomain.EUIADStartCashList) = "" Then
				TL.MoveFirst()
			Else
				' If moving to the saved position raises an error, control jumps to Cur and the
				' grid moves back one row instead.
				On Error GoTo Cur
				TL.MoveRelative(0, GGlobal.GetCurRows(EUIAccountDomain.EUIADStartCashList))
				Exit Sub
Cur:
				TL.MovePrevious()
			End If
		End If
	End Sub

	Private Sub frmStartCashList_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		' The modifier flags sit above the low 16 bits of KeyData; Ctrl+Delete gives &H20000 \
		' &H10000 = 2, so only a plain Delete triggers the button.
		Dim Shift As Short = eventArgs.KeyData \ &H10000

		If Shift = 0 And KeyCode = System.Windows.Forms.Keys.Delete Then
			If cmdDelete.Enabled Then
				cmdDelete.PerformClick()
				KeyCode = 0
			End If
		End If
	End Sub

	Private Sub frmStartCashList_Deactivate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Deactivate
		' Saves the count and position so returning to the form can reselect the same row.
		GGlobal.SaveCurRows(EUIAccountDomain.EUIADStartCashList, MyList.RowCount, TL.Bookmark)
		GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, "")
	End Sub

	Private Sub frmStartCashList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		MyForm.Frm = Me
		MyForm.CenterScreen()

		Me.Cursor = Cursors.WaitCursor

		MyList.List = Me.TDBGrid1
		TL = MyList.List
		MyList.MultipleSelect = False

		MyList.Req = MakeReq()
		' The query must be set before Init, and the data fields below must match the column names
		' Code and Label that it selects.
		MyList.Init(GGlobal.UI.DSN, 2, 0.3)

		TL.Columns(ELabel.EColCode).DataField = "Code"
		TL.Columns(ELabel.EColLabel).DataField = "Label"

		LoadMessage()

		Me.Cursor = Cursors.Default
	End Sub

	Private Sub LoadMessage()
		With Me

			TL.Columns(ELabel.EColCode).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStartCashList, ELabel.EColCode)
			TL.Columns(ELabel.EColLabel).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStartCashList, ELabel.EColLabel)
			.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStartCashList, ELabel.ETitle)
			StatusMessage = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStartCashList, ELabel.EStatus)
			cmdOpen.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStartCashList, ELabel.ELOpen)
			cmdDelete.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStartCashList, ELabel.ELDelete)
			cmdClose.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStartCashList, ELabel.ELClose)
			cmdafficher.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStartCashList, ELabel.EcmdAfficher)

		End With
	End Sub

	Private Function MakeReq() As String

		' VBtoSQLEgal is appended right after the column name, so it must supply both the
		' comparison operator and the value.
		MakeReq = " SELECT Code, Label FROM Report" & _
						" WHERE CompanyCode" & GGlobal.UI.company.Code.VBtoSQLEgal & _
						" AND RType= " & GDeclaration.EReportType.ERTStartBook & _
						" ORDER BY Code "

	End Function

	''' <summary>
	''' Uses the same filter as MakeReq, so the count matches the listed rows only while both
	''' filters stay the same; a failed query gives 0.
	''' </summary>
	Private Function CountReq() As Integer
		Dim CountResult As GBasic.GMDBResultSet
		Dim Req As String

		Req = " SELECT COUNT(*) AS Nbr "
		Req = Req & " FROM Report "
		Req = Req & " WHERE CompanyCode" & GGlobal.UI.company.Code.VBtoSQLEgal
		Req = Req & " AND RType= " & GDeclaration.EReportType.ERTStartBook
		CountResult = Nothing

		If GGlobal.MDB.ExecuteQueryWithResult(Req, CountResult) Then
			CountReq = CountResult.rdoColumns("Nbr").Value
			CountResult.Close()
		Else
			CountReq = 0
		End If
	End Function

	Private Sub frmStartCashList_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

		' Cancel is written back unchanged, so this handler never stops the form from closing.
		Dim Cancel As Short = eventArgs.Cancel

		' Stores the row count and position under the list's key so the next opening reselects the same
		' row.
		GGlobal.SaveCurRows(EUIAccountDomain.EUIADStartCashList, MyList.RowCount, TL.Bookmark)

		eventArgs.Cancel = Cancel

	End Sub

	Private Sub frmStartCashList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, "")
	End Sub

	''' <summary>
	''' A double-click opens the row only when Open is enabled, which requires visible rows.
	''' </summary>
	Private Sub TDBGrid1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TDBGrid1.DoubleClick
		If cmdOpen.Enabled Then
			cmdOpen.PerformClick()
		End If
	End Sub

	Private Sub TDBGrid1_RowColChange1(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid1.RowColChange
		UpdateContext()
	End Sub
End Class
