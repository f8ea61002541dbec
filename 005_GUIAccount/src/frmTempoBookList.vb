' Lists the current company's tempo-book reports in a grid and lets the user open, display or
' delete one. On load the grid wrapper is bound to TDBGrid1, given the SELECT from MakeReq and
' captioned through LoadMessage. Each activation re-queries with RefreshList and resets button
' states with UpdateContext. The selected row's bookmark is stored under the EUIADTempoBookList
' key on deactivate and close, and RefreshList later returns to it. Open and display both go
' through ShowMdi with different actions, on a base built with the mdiTempoBook type.
Option Strict Off
Option Explicit On
Friend Class frmTempoBookList
	Inherits GGlobal.GAbstractFormList
	
	
	''' <summary>
	''' MyForm handles centering this form. MyList wraps TDBGrid1 and holds the SQL and row count,
	''' while TL refers to the same grid once Load has run.
	''' </summary>
	Private MyForm As New GUI.GForm
	Private MyList As New GUI.GTDBGrid
	
	''' <summary>
	''' These values match the FindMessage indexes in group EUIADTempoBookList used by LoadMessage. ELNew (5) has no
	''' button on this form.
	''' </summary>
	Private Enum ELabel
		EColCode = 0 ' column indexes
		EColLabel = 1
		
		ETitle = 2 ' form labels
		EStatus
		ELOpen
		ELNew
		ELDelete
		ELClose
		EcmdAfficher
		
	End Enum
	
	''' <summary>
	''' Filled by LoadMessage and shown in the status bar after the row count, for example "12 "
	''' followed by this text.
	''' </summary>
	Private StatusMessage As String

    Public Sub New()
        MyBase.New(GetType(mdiTempoBook))
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub cmdAfficher_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdafficher.Click
        ShowMdi(GGlobal.EShowMdiAction.EDisplayReport)
    End Sub


    Private Sub cmdOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpen.Click
        ShowMdi(GGlobal.EShowMdiAction.ENone)
    End Sub

    ''' <summary>
    ''' Open and display are enabled only while the grid shows rows. Delete also requires IsOpen to
    ''' be Nothing, so it stays off while a tempo book is open.
    ''' </summary>
    Private Sub UpdateContext()
        If TL.VisibleRows > 0 Then
            cmdOpen.Enabled = True
            cmdafficher.Enabled = True

            If Me.IsOpen Is Nothing Then
                cmdDelete.Enabled = True
            Else
                cmdDelete.Enabled = False 'impossible de delete une tempo ouvertes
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

    ''' <summary>
    ''' Asks for confirmation, reads the code from column 0 and looks up the report for the current
    ''' company and tempo-book type. Delete(True) runs only if that lookup succeeded. Either failure
    ''' shows the global error, and UpdateContext runs even when the user declines.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        Dim MyReport As New GUIReport
        Dim MyCode As GBasic.GBString
        Dim boolResult As Boolean

		MyCode = New GBasic.GBString
		boolResult = True

        If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then
            Me.Cursor = Cursors.WaitCursor
            'recupere le code
            MyCode.Value = TL.Columns(0).Text
            boolResult = MGUIAccount.FindReport(UI.Company.Code, GDeclaration.EReportType.ERTTempoBook, MyCode, MyReport)
            If boolResult Then
                boolResult = MyReport.Delete(True)
            End If
            If boolResult = False Then
                GUI.GErrorMessage.Display(UpgradeSupport.GDataGDGlobal_definst.GD.Error, True)
            Else
				' The key is shared with GetCurRows and SaveCurRows, so RefreshList reads back the
				' position recorded here.
				ChangeCurRows(EUIAccountDomain.EUIADTempoBookList, TL.Bookmark)
				RefreshList()
            End If
            Me.Cursor = Cursors.Default
        End If

        UpdateContext()
    End Sub

    Private Sub frmTempoBookList_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        ' Errors in refreshing or focusing do not stop the handler, so the cursor is still reset
        ' to the default.
        On Error Resume Next
        Me.Cursor = Cursors.WaitCursor
        Me.Refresh()
        RefreshList()
        UpdateContext()
        cmdOpen.Focus()
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Re-runs the grid query, updates the status bar count, then reselects the saved row or the
    ''' first row.
    ''' </summary>
    Private Sub RefreshList()

        MyList.Refresh()

        ' When the wrapper reports -1 the count is taken from a separate COUNT(*) query through
        ' CountReq.
        If (MyList.RowCount = -1) Then
            MyList.RowCount = CountReq()
        End If

        ' Update status bar
        mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, MyList.RowCount & " " & StatusMessage)

        If MyList.RowCount > 0 Then
            ' With no saved position the first row is selected. Otherwise the saved bookmark is
            ' applied as a move relative to it. If that move raises an error, control jumps to L0
            ' and selects the previous row instead.
            If GetCurRows(EUIAccountDomain.EUIADTempoBookList) = "" Then
                TL.MoveFirst()
            Else
                On Error GoTo L0
                TL.MoveRelative(0, GetCurRows(EUIAccountDomain.EUIADTempoBookList))
                Exit Sub
L0:
                TL.MovePrevious()
            End If
        End If
    End Sub

    Private Sub frmTempoBookList_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        ' KeyData keeps the modifier flags above the low 16 bits, so dividing by &H10000 gives 0
        ' only when no Shift, Ctrl or Alt is held. A plain Delete then acts like the delete
        ' button, but only when that button is enabled.
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        If Shift = 0 And KeyCode = System.Windows.Forms.Keys.Delete Then
            If cmdDelete.Enabled Then
                cmdDelete.PerformClick()
                KeyCode = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the row count and bookmark so RefreshList can reselect the row on the next
    ''' activation, then clears the status bar text.
    ''' </summary>
    Private Sub frmTempoBookList_Deactivate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Deactivate
        ' Save current row
        SaveCurRows(EUIAccountDomain.EUIADTempoBookList, MyList.RowCount, TL.Bookmark)
        ' Update status bar
        mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
    End Sub

    Private Sub frmTempoBookList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        MyForm.Frm = Me
        MyForm.CenterScreen()

        Me.Cursor = Cursors.WaitCursor

        'Bind

        MyList.List = TDBGrid1
        ' Columns, bookmarks and row moves elsewhere in the form go through TL.
        TL = MyList.List

        ' Init list
        MyList.MultipleSelect = False
        MyList.Req = MakeReq()
        MyList.Init(UI.DSN, 2, 0.3)

        ' Affecting grid's column
        TL.Columns(0).DataField = "Code"
        TL.Columns(1).DataField = "Label"

        LoadMessage()

        Me.Cursor = Cursors.Default
    End Sub

    Private Sub LoadMessage()

        TL.Columns(0).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADTempoBookList, ELabel.EColCode)
        TL.Columns(1).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADTempoBookList, ELabel.EColLabel)

        Me.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTempoBookList, ELabel.ETitle) ' Form
        StatusMessage = MMessage.FindMessage(EUIAccountDomain.EUIADTempoBookList, ELabel.EStatus) ' Status message

        'Open
        cmdOpen.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTempoBookList, ELabel.ELOpen)

        ' Delete
        cmdDelete.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTempoBookList, ELabel.ELDelete)

        ' Close
        cmdClose.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTempoBookList, ELabel.ELClose)

        ' Display
        cmdafficher.Text = MMessage.FindMessage(EUIAccountDomain.EUIADTempoBookList, ELabel.EcmdAfficher)
    End Sub

    ''' <summary>
    ''' Selects tempo-book reports for the current company, ordered by code. VBtoSQLEgal supplies
    ''' the comparison against CompanyCode.
    ''' </summary>
    Private Function MakeReq() As String
		Return " SELECT Code, Label" & " FROM Report" & " WHERE CompanyCode" & UI.Company.Code.VBtoSQLEgal() & " AND RType= " & GDeclaration.EReportType.ERTTempoBook & " ORDER BY Code "
	End Function
	
    ''' <summary>
    ''' Uses the same filter as MakeReq without the ORDER BY. Returns 0 when the query fails, so the
    ''' status bar then shows zero rows.
    ''' </summary>
    Private Function CountReq() As Integer
        Dim Req As String
        Dim RS As GBasic.GMDBResultSet = Nothing
        Dim Nbr As Integer

        Req = " SELECT COUNT(*) AS Nbr "
        Req = Req & " FROM Report "
        Req = Req & " WHERE CompanyCode" & UI.Company.Code.VBtoSQLEgal()
        Req = Req & " AND RType= " & GDeclaration.EReportType.ERTTempoBook

        If MDB.ExecuteQueryWithResult(Req, RS) Then
            Nbr = RS.rdoColumns("Nbr").Value

            RS.Close()
        Else
            Nbr = 0
        End If

        Return Nbr
	End Function
	
    Private Sub frmTempoBookList_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Cancel is copied out and written back unchanged, so saving the row position never stops
        ' the form from closing.
        Dim Cancel As Short = eventArgs.Cancel
        SaveCurRows(EUIAccountDomain.EUIADTempoBookList, MyList.RowCount, TL.Bookmark)
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub frmTempoBookList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        ' Update status bar
        mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
    End Sub

    ''' <summary>
    ''' Double-click opens the selected row only when Open is enabled, which requires visible rows.
    ''' </summary>
    Private Sub TDBGrid1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TDBGrid1.DoubleClick
        If cmdOpen.Enabled Then
            cmdOpen.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Every row or column change re-evaluates which buttons are enabled.
    ''' </summary>
    Private Sub TDBGrid1_RowColChange1(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid1.RowColChange
        UpdateContext()
    End Sub


End Class
