' Lists the term-book report definitions of the current company in a grid and lets the user open,
' display, graph or delete one. Load builds the query and binds the grid, and the first activation
' fills it and sets which buttons are enabled. Open, display and graphic all hand off to ShowMdi
' with a different action. Deactivate and Closing save the row count and bookmark under this
' list's domain, and RefreshList reads that bookmark back so the selection returns to the same
' row.
Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms

Friend Class frmTermBookList
    Inherits GGlobal.GAbstractFormList

    ''' <summary>
    ''' Values serve two roles: EColCode (0) and EColLabel (1) index grid columns, and every value
    ''' is also the message id passed to FindMessage, e.g. ETitle is 2 for the window caption.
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
        EcmdAfficher
        EcmdGraphic
    End Enum

    Private MyForm As New GUI.GForm
    Private MyList As New GUI.GTDBGrid

    ''' <summary>
    ''' Filled by LoadMessage and appended to the row count on the status bar by RefreshList.
    ''' </summary>
    Private StatusMessage As String

    Public Sub New()
        MyBase.New(GetType(mdiTermBook))
        InitializeComponent()
    End Sub

    Private Sub cmdAfficher_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdafficher.Click
        ShowMdi(GGlobal.EShowMdiAction.EDisplayReport)
    End Sub

    Private Sub cmdGraphic_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGraphic.Click
        ShowMdi(GGlobal.EShowMdiAction.EDisplayGraphic)
    End Sub

    Private Sub cmdOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpen.Click
        ShowMdi(GGlobal.EShowMdiAction.ENone)
    End Sub

    ''' <summary>
    ''' Without visible rows, all four action buttons are disabled. Otherwise deletion is allowed
    ''' only when IsOpen returns Nothing.
    ''' </summary>
    Private Sub UpdateContext()

        If TL.VisibleRows > 0 Then
            Me.cmdOpen.Enabled = True
            Me.cmdafficher.Enabled = True
            Me.cmdGraphic.Enabled = True
            If IsOpen() Is Nothing Then
                Me.cmdDelete.Enabled = True
            Else
                Me.cmdDelete.Enabled = False
            End If
        Else
            Me.cmdGraphic.Enabled = False
            Me.cmdDelete.Enabled = False
            Me.cmdOpen.Enabled = False
            Me.cmdafficher.Enabled = False
        End If

    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Deletes the report in the current row after a confirmation. On success the bookmark is
    ''' recorded with ChangeCurRows before RefreshList so the grid returns near that row.
    ''' UpdateContext runs even when the user declines.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        Dim MyReport As New GUIReport
        Dim Test As Boolean
        Dim Code As New GBasic.GBString

        Test = True
        If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = VB.MsgBoxResult.Yes Then
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            Code.Value = TL.Columns(ELabel.EColCode).Text

            ' The report is found by company code, term-book type and the code in the current row.
            ' Delete is only attempted if it was found, so a missing report also leads to the
            ' error message.
            Test = GGlobal.MGUIAccount.FindReport(GGlobal.UI.company.Code, GDeclaration.EReportType.ERTTermBook, Code, MyReport)
            If Test Then
                Test = MyReport.Delete(True)
            End If

            If Test = False Then
                GUI.GErrorMessage.Display(UpgradeSupport.GDataGDGlobal_definst.GD.Error, True)
            Else
                GGlobal.ChangeCurRows(EUIAccountDomain.EUIADTermBookList, TL.Bookmark)
                RefreshList()
            End If

            Me.Cursor = System.Windows.Forms.Cursors.Default

        End If

        UpdateContext()

    End Sub

    Private Sub frmTermBookList_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        ' Static, so the list is loaded and focus set only on the first activation. Later
        ' activations keep the grid as it is.
        Static FirstTime As Boolean = True

        If FirstTime Then
            FirstTime = False
            On Error Resume Next

            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Me.Refresh()

            RefreshList()
            UpdateContext()

            cmdOpen.Focus()

            Me.Cursor = System.Windows.Forms.Cursors.Default

        End If

    End Sub

    ''' <summary>
    ''' RowCount of -1 is replaced by CountReq. With 3 rows the status bar shows "3 " followed by
    ''' StatusMessage.
    ''' </summary>
    Private Sub RefreshList()

        MyList.Refresh()

        If MyList.RowCount = -1 Then
            MyList.RowCount = CountReq()
        End If

        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, MyList.RowCount & Chr(32) & StatusMessage)

        If MyList.RowCount > 0 Then
            ' With no saved bookmark the first row is selected. Otherwise the saved one is used,
            ' and if moving there raises an error the handler at L0 moves to the previous row
            ' instead.
            If GGlobal.GetCurRows(EUIAccountDomain.EUIADTermBookList) = "" Then
                TL.MoveFirst()
            Else
                On Error GoTo L0
                TL.MoveRelative(0, GGlobal.GetCurRows(EUIAccountDomain.EUIADTermBookList))
                Exit Sub
L0:
                TL.MovePrevious()
            End If
        End If
    End Sub

    Private Sub frmTermBookList_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        ' The modifier keys sit above the low 16 bits of KeyData. For Ctrl+Delete, KeyData is
        ' &H2002E and this gives 2, so only a plain Delete reaches the delete button.
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If Shift = 0 And KeyCode = System.Windows.Forms.Keys.Delete Then
            If cmdDelete.Enabled Then
                cmdDelete.PerformClick()
                KeyCode = 0
            End If
        End If
    End Sub

    Private Sub frmTermBookList_Deactivate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Deactivate
        ' Saves the position that RefreshList restores, then clears the status text this form set.
        GGlobal.SaveCurRows(EUIAccountDomain.EUIADTermBookList, MyList.RowCount, TL.Bookmark)

        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, "")

    End Sub

    Private Sub frmTermBookList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        MyForm.Frm = Me
        MyForm.CenterScreen()

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        MyList.List = Me.TDBGrid1
        TL = MyList.List

        MyList.MultipleSelect = False

        ' The query must be set before Init, and the data fields are set after it.
        MyList.Req = MakeReq()
        MyList.Init(GGlobal.UI.DSN, 2, 0.3)

        TL.Columns(ELabel.EColCode).DataField = "Code"
        TL.Columns(ELabel.EColLabel).DataField = "Label"

        LoadMessage()

        Me.Cursor = System.Windows.Forms.Cursors.Default

    End Sub

    Private Sub LoadMessage()

        TL.Columns(ELabel.EColCode).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTermBookList, ELabel.EColCode)
        TL.Columns(ELabel.EColLabel).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTermBookList, ELabel.EColLabel)

        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTermBookList, ELabel.ETitle)
        StatusMessage = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTermBookList, ELabel.EStatus)

        cmdOpen.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTermBookList, ELabel.ELOpen)
        cmdDelete.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTermBookList, ELabel.ELDelete)
        cmdClose.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTermBookList, ELabel.ELClose)
        cmdafficher.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTermBookList, ELabel.EcmdAfficher)
        cmdGraphic.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADTermBookList, ELabel.EcmdGraphic)

    End Sub

    Private Function MakeReq() As String

        ' Rows are ordered by Code. CountReq uses the same WHERE clause so its count matches these
        ' rows.
        MakeReq = " SELECT Code, Label FROM Report" & _
                 " WHERE CompanyCode" & GGlobal.UI.company.Code.VBtoSQLEgal() & _
                 " AND RType= " & CStr(GDeclaration.EReportType.ERTTermBook) & _
                 " ORDER BY Code "

    End Function

    Private Function CountReq() As Integer
        Dim MyResultSet As GBasic.GMDBResultSet = Nothing
        Dim Sql As String

        Sql = " SELECT COUNT(*) AS Nbr "
        Sql = Sql & " FROM Report "
        Sql = Sql & " WHERE CompanyCode" & GGlobal.UI.company.Code.VBtoSQLEgal()

        Sql = Sql & " AND RType= " & CStr(GDeclaration.EReportType.ERTTermBook)

        If GGlobal.MDB.ExecuteQueryWithResult(Sql, MyResultSet) Then
            ' Returns 0 when the query fails, which RefreshList then treats as an empty list.
            CountReq = MyResultSet.rdoColumns("Nbr").Value
            MyResultSet.Close()
        Else
            CountReq = 0
        End If

    End Function

    Private Sub frmTermBookList_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim Cancel As Short = eventArgs.Cancel

        ' Saved here as well as on Deactivate so the position survives closing the form.
        GGlobal.SaveCurRows(EUIAccountDomain.EUIADTermBookList, MyList.RowCount, TL.Bookmark)

        eventArgs.Cancel = Cancel

    End Sub

    Private Sub frmTermBookList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed

        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, "")

    End Sub

    Private Sub TDBGrid1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TDBGrid1.DoubleClick
        ' Going through cmdOpen means a double-click does nothing when UpdateContext has disabled
        ' it, such as with no visible rows.
        If cmdOpen.Enabled Then
            cmdOpen.PerformClick()
        End If
    End Sub

    Private Sub TDBGrid1_RowColChange1(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid1.RowColChange
        ' Button states depend on the current row, so they are recomputed on each row or column
        ' change.
        UpdateContext()
    End Sub
End Class
