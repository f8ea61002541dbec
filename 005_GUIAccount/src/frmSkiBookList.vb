' Lists the current company's reports of type ERTSkiBook from the Report table in a grid, where
' the user can open or display the selected one, delete it, or close the form. Load binds the
' MyList wrapper and TL to TDBGrid1 and sets the query and captions; the first Activated event
' then fills the grid and sets the buttons. Deactivate and Closing save the row count and bookmark
' under the EUIADSkiBookList key, and RefreshList reads that bookmark back to restore the
' selection. Row changes, deletes and first activation all end in UpdateContext, which keeps the
' buttons in step with the grid.
Option Strict Off
Option Explicit On

Friend Class frmSkiBookList
	Inherits GGlobal.GAbstractFormList

	'----- NE RIEN METTRE EN DESSOUS -----
	Private MyForm As New GUI.GForm
	''' <summary>
	''' Wraps TDBGrid1; its Req holds the SELECT from MakeReq, and TL refers to the same grid
	''' control.
	''' </summary>
	Private MyList As New GUI.GTDBGrid
	''' <summary>
	''' Caption read in LoadMessage and shown after the row count in the status bar, as in "12 "
	''' followed by this text.
	''' </summary>
	Private StatusMessage As String
	'----- NE RIEN METTRE AU DESSUS -----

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

	Public Sub New()
		MyBase.New(GetType(mdiSkiBook))
		InitializeComponent()
	End Sub
	
	''' <summary>
	''' Both buttons act on the selected row through ShowMdi: Display passes EDisplayReport, Open
	''' passes ENone.
	''' </summary>
	Private Sub cmdAfficher_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAfficher.Click
		Call ShowMdi(GGlobal.EShowMdiAction.EDisplayReport)
	End Sub
	
	Private Sub cmdOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpen.Click
		Call ShowMdi(GGlobal.EShowMdiAction.ENone)
	End Sub
	
	Private Sub UpdateContext()
		' With no visible rows all three actions are off, which also blocks the Delete key and
		' double-click, since both check Enabled first.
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
		Call Me.Close()
	End Sub
	
	Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
		Dim MyReport As New GUIReport
		Dim Report As GBasic.GBString
		Dim result As Boolean
		Dim answer As MsgBoxResult
		
		Report = New GBasic.GBString
		result = True
		
		' Only a Yes answer deletes; any other answer goes straight to UpdateContext.
		answer = GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete)
		If answer = MsgBoxResult.Yes Then
			
			Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
			
            ' Column 0 is bound to Code, so the selected row's code identifies the report to
            ' delete.
            Report.Value = TL.Columns(0).Text
			
			' Delete runs only if FindReport filled MyReport; failure at either step shows the GD
			' error and leaves the list unrefreshed.
			result = GGlobal.MGUIAccount.FindReport(GGlobal.UI.company.Code, GDeclaration.EReportType.ERTSkiBook, Report, MyReport)
			If result Then
				result = MyReport.Delete(True)
			End If
			If result = False Then
                Call GUI.GErrorMessage.Display(UpgradeSupport.GDataGDGlobal_definst.GD.Error, True, "", "", Nothing)
			Else
                ' The saved position is updated before RefreshList, which reads it back through
                ' GetCurRows under the same key.
                Call GGlobal.ChangeCurRows(CStr(EUIAccountDomain.EUIADSkiBookList), CStr(TL.Bookmark))
				Call RefreshList()
			End If
			
			Me.Cursor = System.Windows.Forms.Cursors.Default
		End If
		
		Call UpdateContext()
	End Sub
	
    Private Sub frmSkiBookList_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        ' Static flag makes the load run only on the first activation; later activations return at
        ' once and keep the grid as it is.
        Static Initialized As Boolean

        If Not Initialized Then
            Initialized = True
        Else
            Exit Sub
        End If

        ' Errors from here on are skipped, so the cursor is still reset to Default at the end.
        On Error Resume Next

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        Me.Refresh()

        Call RefreshList()
        Call UpdateContext()

        cmdOpen.Focus()

        Me.Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	
	Private Sub RefreshList()
        Dim CurRow As String

        Call MyList.Refresh()

        ' A row count of -1 after refresh is replaced by the result of the separate count query.
        If MyList.RowCount = -1 Then
            MyList.RowCount = CountReq()
        End If

        Call GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, MyList.RowCount & " " & StatusMessage)

        If MyList.RowCount > 0 Then
            ' An empty saved bookmark selects the first row; otherwise the grid moves to the saved
            ' bookmark.
            CurRow = GGlobal.GetCurRows(CStr(EUIAccountDomain.EUIADSkiBookList))
            If CurRow = String.Empty Then
                TL.MoveFirst()
            Else
                On Error GoTo Err1
                TL.MoveRelative(0, CInt(CurRow))
            End If
        End If
		' Leaves before Err1 so the fallback only runs when converting or moving to the saved
		' bookmark raises an error.
		Exit Sub
Err1: 
		' Fallback when the saved bookmark cannot be reached: the grid steps back one row.
		TL.MovePrevious()
	End Sub
	
	Private Sub frmSkiBookList_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		' Dividing by &H10000 keeps only the modifier bits of KeyData, so Shift+Delete (KeyData
		' &H1002E, Shift = 1) is not handled here.
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		
		' A plain Delete key press runs the same path as the Delete button, and only while that
		' button is enabled.
		If Shift = 0 And KeyCode = System.Windows.Forms.Keys.Delete Then
			If cmdDelete.Enabled = True Then
				cmdDelete.PerformClick()
				KeyCode = 0
			End If
		End If
	End Sub
	
	Private Sub frmSkiBookList_Deactivate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Deactivate

        ' Saves the count and bookmark so RefreshList can put the selection back when the list is
        ' shown again; the status text is then cleared.
        Call GGlobal.SaveCurRows(CStr(EUIAccountDomain.EUIADSkiBookList), CShort(MyList.RowCount), CStr(TL.Bookmark))

        Call GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
	End Sub
	
	Private Sub frmSkiBookList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		MyForm.Frm = Me
		Call MyForm.CenterScreen()
		
		Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
		
		MyList.List = TDBGrid1
		TL = MyList.List
		
		MyList.MultipleSelect = False
		' The query string is built at this point, with the company code current at load.
		MyList.Req = MakeReq
		
		Call MyList.Init(GGlobal.UI.DSN, 2, 0.3)
		
        ' Data fields match the Code and Label columns selected by MakeReq.
        TL.Columns(0).DataField = "Code" '"Nom champ dans table Report"
        TL.Columns(1).DataField = "Label" '"Nom champ dans table Report"
		
		Call LoadMessage()
		
		Me.Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	
	Private Sub LoadMessage()
        TL.Columns(0).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSkiBookList, ELabel.EColCode)
        TL.Columns(1).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSkiBookList, ELabel.EColLabel)
        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSkiBookList, ELabel.ETitle)
        StatusMessage = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSkiBookList, ELabel.EStatus)
        cmdOpen.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSkiBookList, ELabel.ELOpen)
        cmdDelete.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSkiBookList, ELabel.ELDelete)
        cmdClose.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSkiBookList, ELabel.ELClose)

        cmdAfficher.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADSkiBookList, ELabel.EcmdAfficher)
	End Sub
	
	Private Function MakeReq() As String
        ' Same CompanyCode and RType filter as CountReq, so the count matches the listed rows;
        ' rows are ordered by Code.
        MakeReq = "SELECT Code, Label FROM Report" _
                    & " WHERE CompanyCode" & GGlobal.UI.company.Code.VBtoSQLEgal() _
                    & " AND RType= " & GDeclaration.EReportType.ERTSkiBook _
                    & " ORDER BY Code "
	End Function
	
	Private Function CountReq() As Integer
        Dim RSet As GBasic.GMDBResultSet
        Dim MDBReq As String

		RSet = Nothing
		
        MDBReq = "SELECT count(*) AS Nbr "

		MDBReq = MDBReq & " FROM Report "
        MDBReq = MDBReq & " WHERE CompanyCode" & GGlobal.UI.company.Code.VBtoSQLEgal()
        MDBReq = MDBReq & " AND RType= " & GDeclaration.EReportType.ERTSkiBook

		' If the query fails the count is 0, so RefreshList skips positioning the grid.
		If GGlobal.MDB.ExecuteQueryWithResult(MDBReq, RSet, 0) Then
			CountReq = RSet.rdoColumns("Nbr").Value
			RSet.Close()
		Else
			CountReq = 0
		End If
	End Function
	
	Private Sub frmSkiBookList_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		' Cancel is read and written back unchanged, so saving the position here never stops the
		' close.
		Dim Cancel As Short = eventArgs.Cancel

        Call GGlobal.SaveCurRows(CStr(EUIAccountDomain.EUIADSkiBookList), CShort(MyList.RowCount), CStr(TL.Bookmark))

		eventArgs.Cancel = Cancel
	End Sub
	
	Private Sub frmSkiBookList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		Call GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
	End Sub
	
	''' <summary>
	''' Double-click acts as Open, but only while Open is enabled.
	''' </summary>
	Private Sub TDBGrid1_DblClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles TDBGrid1.DoubleClick
		If cmdOpen.Enabled = True Then
			cmdOpen.PerformClick()
		End If
	End Sub
	
    ''' <summary>
    ''' Every row or column change rechecks which buttons are enabled.
    ''' </summary>
    Private Sub TDBGrid1_RowColChange1(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid1.RowColChange
        Call UpdateContext()
    End Sub

End Class
