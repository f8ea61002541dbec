' Lists the current company's Report rows of type ERTMIPaymentBook (code and label, ordered by
' code) in a grid and lets the user open, display or delete one. Load binds the grid to the query
' from MakeReq, and only the first Activated fills it through RefreshList, which falls back to
' CountReq for the row count and restores the saved row position. UpdateContext sets the command
' buttons from the visible rows and runs again after each row change. The current bookmark is
' saved through SaveCurRows on Deactivate and Closing and through ChangeCurRows after a delete,
' and RefreshList reads it back.
Option Strict Off
Option Explicit On
Imports GGlobal.mdlGeneral
Imports GUI.GGrid
Imports GUI.GRgx.RgxData

Imports GUI
Friend Class frmMIPaymentBookList
    Inherits GGlobal.GAbstractFormList

    ''' <summary>
    ''' Each value is a message index within message group EUIADMIPaymentBookList, so the order must match that group's
    ''' message table.
    ''' </summary>
    Private Enum EMIPaymentBookList
        ETitle = 0
        EcmdOpen = 1
        EcmdDisplay = 2
        EcmdDelete = 3
        EcmdClose = 4
        EColCode = 5
        EColLabel = 6
        EStatus = 7
    End Enum

    Private MyForm As New GForm
    ''' <summary>
    ''' Wraps TDBGrid1; TL is pointed at the same grid in Load, so both names address one control.
    ''' </summary>
    Private MyList As New GTDBGrid
    ''' <summary>
    ''' Text appended after the row count in the status bar, filled by LoadMessage.
    ''' </summary>
    Private StatusMessage As String

    Public Sub New()
        MyBase.New(GetType(mdiMIPaymentBook))

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub cmdAfficher_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDisplay.Click
        ' Display and Open both go through the base ShowMdi and differ only in the action value
        ' passed.
        ShowMdi(GGlobal.EShowMdiAction.EDisplayReport)
    End Sub

    Private Sub cmdOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpen.Click
        ShowMdi(GGlobal.EShowMdiAction.ENone)
    End Sub

    Private Sub LoadMessage()
        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBookList, EMIPaymentBookList.ETitle)
        cmdOpen.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBookList, EMIPaymentBookList.EcmdOpen)
        cmdDisplay.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBookList, EMIPaymentBookList.EcmdDisplay)
        cmdDelete.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBookList, EMIPaymentBookList.EcmdDelete)
        cmdClose.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBookList, EMIPaymentBookList.EcmdClose)
        ' Columns 0 and 1 are the ones bound to Code and Label in Load.
        TL.Columns.Item(0).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBookList, EMIPaymentBookList.EColCode)
        TL.Columns.Item(1).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBookList, EMIPaymentBookList.EColLabel)
        StatusMessage = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBookList, EMIPaymentBookList.EStatus)
    End Sub

    Private Sub UpdateContext()
        If TL.VisibleRows > 0 Then
            cmdOpen.Enabled = True
            cmdDisplay.Enabled = True
            ' Open and Display need only a visible row, but Delete also requires IsOpen() to
            ' return Nothing.
            cmdDelete.Enabled = (IsOpen() Is Nothing)
        Else
            cmdDelete.Enabled = False
            cmdOpen.Enabled = False
            cmdDisplay.Enabled = False
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        Dim MyRep As New GUIReport
        Dim RepCode As New GBasic.GBString
        Dim FindOK As Boolean
        FindOK = True
        If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then
            Cursor = System.Windows.Forms.Cursors.WaitCursor
            ' The report key is the Code shown in column 0 of the current row.
            RepCode.Value = TL.Columns(0).Text
            FindOK = GGlobal.MGUIAccount.FindReport(UI.company.Code, GDeclaration.EReportType.ERTMIPaymentBook, RepCode, MyRep)
            ' Delete is attempted only if the lookup succeeded, so a failed lookup and a failed
            ' delete both end in the same error display.
            If FindOK Then FindOK = MyRep.Delete(True)
            If Not FindOK Then
                GUI.GErrorMessage.Display(UpgradeSupport.GDataGDGlobal_definst.GD.Error, True, "", "", Nothing)
            Else
                ' The bookmark is stored before refreshing so that RefreshList can return to the
                ' same position, or to the row before it if that position no longer exists.
                ChangeCurRows(CStr(EUIAccountDomain.EUIADMIPaymentBookList), CStr(TL.Bookmark))
                RefreshList()
            End If
            Cursor = System.Windows.Forms.Cursors.Default
        End If
        ' Runs even when the user declines, which is harmless because nothing changed.
        UpdateContext()
    End Sub

    Private Sub frmMIPaymentBookList_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        ' The static flag limits loading to the first activation, so switching back to this window
        ' later keeps the grid as it is.
        Static Initialized As Boolean = False
        If Not Initialized Then
            Initialized = True
            ' Errors during the initial load are skipped, so the cursor is still reset to Default.
            On Error Resume Next
            Cursor = System.Windows.Forms.Cursors.WaitCursor
            Me.Refresh()
            RefreshList()
            UpdateContext()
            cmdOpen.Focus()
            Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    Private Sub RefreshList()
        ' When the grid reports -1 rows after a refresh, the count comes from a separate COUNT(*)
        ' query instead.
        MyList.Refresh() : If MyList.RowCount = -1 Then MyList.RowCount = CountReq()
        mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, MyList.RowCount & " " & StatusMessage)
        If MyList.RowCount > 0 Then
            ' With no saved position the list starts at its first row.
            If GetCurRows(CStr(EUIAccountDomain.EUIADMIPaymentBookList)) = String.Empty Then
                TL.MoveFirst()
            Else
                ' If the saved bookmark is no longer valid, for example because the last row was
                ' deleted, the error jumps to L0 and the selection moves to the previous row
                ' instead.
                On Error GoTo L0
                TL.MoveRelative(0, CInt(GetCurRows(CStr(EUIAccountDomain.EUIADMIPaymentBookList))))
                Exit Sub
L0:
                TL.MovePrevious()
            End If
        End If
    End Sub

    Private Sub frmMIPaymentBookList_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        ' Modifier keys sit above the low 16 bits of KeyData, so Shift=0 means Delete was pressed
        ' without Shift, Ctrl or Alt.
        Dim Shift As Short = CShort(eventArgs.KeyData \ &H10000)
        If Shift = 0 And KeyCode = System.Windows.Forms.Keys.Delete Then
            If cmdDelete.Enabled Then cmdDelete.PerformClick() : KeyCode = 0
        End If
    End Sub

    Private Sub frmMIPaymentBookList_Deactivate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Deactivate
        ' Saves the row count and bookmark whenever focus leaves, so a later RefreshList can
        ' restore the position.
        SaveCurRows(CStr(EUIAccountDomain.EUIADMIPaymentBookList), CShort(MyList.RowCount), CStr(TL.Bookmark))
        mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
    End Sub

    Private Sub frmMIPaymentBookList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        MyForm.Frm = Me
        MyForm.CenterScreen()
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        MyList.List = TDBGrid1
        TL = MyList.List
        MyList.MultipleSelect = False
        ' The query has to be assigned before Init is called.
        MyList.Req = MakeReq()
        MyList.Init(UI.DSN, 2, 0.3)
        TL.Columns(0).DataField = "Code"
        TL.Columns(1).DataField = "Label"
        LoadMessage()
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    Private Function MakeReq() As String
        Dim Req As String
        Req = "SELECT Code, Label FROM Report "
        Req = Req & " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal
        ' The enum is concatenated as its numeric value.
        Req = Req & " AND RType= " & GDeclaration.EReportType.ERTMIPaymentBook
        Req = Req & " ORDER BY Code"
        MakeReq = Req
    End Function

    Private Function CountReq() As Integer
        Dim Req As String
        Dim RS As GBasic.GMDBResultSet = Nothing
        Req = "SELECT COUNT(*) AS Nbr "
        Req = Req & " FROM Report "
        Req = Req & " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal
        Req = Req & " AND RType= " & GDeclaration.EReportType.ERTMIPaymentBook
        ' A failed query gives a count of 0, so the status bar shows zero rows.
        If MDB.ExecuteQueryWithResult(Req, RS, 0) Then
            CountReq = RS.rdoColumns("Nbr").Value
            RS.Close()
        Else : CountReq = 0
        End If
    End Function

    Private Sub frmMIPaymentBookList_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Cancel is read and written back unchanged, so saving the position never blocks the
        ' close.
        Dim Cancel As Short = eventArgs.Cancel
        SaveCurRows(CStr(EUIAccountDomain.EUIADMIPaymentBookList), CShort(MyList.RowCount), CStr(TL.Bookmark))
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub frmMIPaymentBookList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
    End Sub

    Private Sub TDBGrid1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TDBGrid1.DoubleClick
        ' A double-click opens a row only when Open is enabled, which means at least one row is
        ' visible.
        If cmdOpen.Enabled Then cmdOpen.PerformClick()
    End Sub

    Private Sub TDBGrid1_RowColChange1(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid1.RowColChange
        ' Re-evaluates the buttons on every row or column change, so Delete follows the current
        ' row.
        UpdateContext()
    End Sub
End Class
