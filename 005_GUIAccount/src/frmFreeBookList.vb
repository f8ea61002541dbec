' Lists the free-book reports of the current company in a grid and lets the user open, display,
' graph or delete the selected one. Load binds the grid wrapper to TDBGrid1 with the query from
' MakeReq, and LoadMessage sets all captions. The first Activated event fills the list, restores
' the saved row and sets the buttons. Every row change re-runs UpdateContext. Deactivate and
' Closing store the row count and bookmark through GGlobal.SaveCurRows, and RefreshList reads the
' stored bookmark back through GetCurRows.
Partial Friend Class frmFreeBookList
    Inherits GGlobal.GAbstractFormList

    ''' <summary>
    ''' Each value serves both as a grid column index (EColCode 0, EColLabel 1) and as a message id
    ''' for MMessage.FindMessage, so reordering the members changes both.
    ''' </summary>
    Private Enum ELabel
        EColCode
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

    Dim MyForm As New GUI.GForm
    Dim MyList As New GUI.GTDBGrid

    ''' <summary>
    ''' Set in LoadMessage and shown after the row count in the status bar by RefreshList.
    ''' </summary>
    Dim StatusMessage As String

    Public Sub New()
        MyBase.New(GetType(mdiFreeBook))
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

    ''' <summary>
    ''' Delete is enabled only while IsOpen() returns Nothing. For example, with 3 visible rows and
    ''' a report already open, Open, Display and Graphic are enabled but Delete is not.
    ''' </summary>
    Private Sub UpdateContext()

        If TL.VisibleRows > 0 Then

            cmdOpen.Enabled = True
            cmdAfficher.Enabled = True
            cmdGraphic.Enabled = True

            If IsOpen() Is Nothing Then
                cmdDelete.Enabled = True
            Else
                cmdDelete.Enabled = False
            End If
        Else

            cmdGraphic.Enabled = False
            cmdDelete.Enabled = False
            cmdOpen.Enabled = False
            cmdAfficher.Enabled = False
        End If

    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        Dim MyReport As New GUIReport
        Dim Code As New GBasic.GBString
        Dim Status As Boolean = True

        ' UpdateContext at the end still runs if the user answers No.
        If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then

            Me.Cursor = Cursors.WaitCursor

            Code.Value = TL.Columns(ELabel.EColCode).Text

            ' FindReport fills MyReport by company, report type and code. Delete is attempted only
            ' if the report was found, and a failure at either step shows the stored GD error.
            Status = GGlobal.MGUIAccount.FindReport(GGlobal.UI.company.Code, GDeclaration.EReportType.ERTFreeBook, Code, MyReport)

            If Status Then Status = MyReport.Delete(True)

            If Not Status Then
                GUI.GErrorMessage.Display(GDataGDGlobal_definst.GD.Error, True, "", "", Nothing)
            Else

                ' The current bookmark is stored before RefreshList so that the refresh can move
                ' back to that position.
                GGlobal.ChangeCurRows(EUIAccountDomain.EUIADFreeBookList, CStr(TL.Bookmark))
                RefreshList()

            End If

            Me.Cursor = Cursors.Default

        End If

        UpdateContext()

    End Sub

    Private Sub frmFreeBookList_Activated(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Activated
        ' Static keeps the flag across calls, so later activations, such as switching between MDI
        ' children, do not reload the list.
        Static FirstActivation As Boolean = True
        If Not FirstActivation Then Exit Sub
        FirstActivation = False

        ' Errors in the remaining steps are skipped, so the cursor is still reset to Default.
        On Error Resume Next

        Me.Cursor = Cursors.WaitCursor
        Me.Refresh()

        RefreshList()
        UpdateContext()

        cmdOpen.Focus()

        Me.Cursor = Cursors.Default

    End Sub

    Private Sub RefreshList()

        MyList.Refresh()

        ' A RowCount of -1 means the count is not yet known, so it is filled from CountReq. For
        ' example, 12 rows shows "12 " followed by StatusMessage.
        If MyList.RowCount = -1 Then MyList.RowCount = CountReq()

        mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, CStr(MyList.RowCount) & " " & StatusMessage)

        If MyList.RowCount > 0 Then

            If GGlobal.GetCurRows(EUIAccountDomain.EUIADFreeBookList) = String.Empty Then
                TL.MoveFirst()
            Else
                ' If MoveRelative to the stored bookmark raises an error, control jumps to
                ' MoveList. The Exit Sub before that label keeps a successful move from also
                ' stepping back.
                On Error GoTo MoveList

                With TL
                    .MoveRelative(0, CInt(GGlobal.GetCurRows(EUIAccountDomain.EUIADFreeBookList)))
                End With

                Exit Sub

MoveList:
                TL.MovePrevious()

            End If

        End If

    End Sub


    Private Sub frmFreeBookList_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        Dim KeyCode As Short = eventArgs.KeyCode
        ' The modifier flags (Shift &H10000, Control &H20000, Alt &H40000) sit above the key code,
        ' so integer division leaves only them. A plain Delete gives 0, while Ctrl+Delete gives 2
        ' and is ignored.
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If Shift = 0 And KeyCode = Keys.Delete Then
            If cmdDelete.Enabled Then
                cmdDelete.PerformClick()
                KeyCode = 0
                Exit Sub
            End If
        End If

    End Sub

    Private Sub frmFreeBookList_Deactivate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Deactivate

        ' Saves the list position for RefreshList and clears the status text when another window
        ' takes focus.
        GGlobal.SaveCurRows(EUIAccountDomain.EUIADFreeBookList, CShort(MyList.RowCount), CStr(TL.Bookmark))
        mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)

    End Sub


    Private Sub frmFreeBookList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        MyForm.Frm = Me
        MyForm.CenterScreen()

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        MyList.List = TDBGrid1
        ' TL must be taken after MyList.List is set, because later steps address columns through
        ' TL.
        TL = MyList.List

        MyList.MultipleSelect = False
        ' The query must be set before Init, and DataField bindings follow Init.
        MyList.Req = MakeReq()
        MyList.Init(UI.DSN, 2, 0.3)

        TL.Columns(ELabel.EColCode).DataField = "Code"
        TL.Columns(ELabel.EColLabel).DataField = "Label"

        LoadMessage()

        Me.Cursor = System.Windows.Forms.Cursors.Default

    End Sub
    Private Sub LoadMessage()

        TL.Columns(ELabel.EColCode).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADFreeBookList, ELabel.EColCode)
        TL.Columns(ELabel.EColLabel).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADFreeBookList, ELabel.EColLabel)

        Me.Text = MMessage.FindMessage(EUIAccountDomain.EUIADFreeBookList, ELabel.ETitle)
        StatusMessage = MMessage.FindMessage(EUIAccountDomain.EUIADFreeBookList, ELabel.EStatus)

        cmdOpen.Text = MMessage.FindMessage(EUIAccountDomain.EUIADFreeBookList, ELabel.ELOpen)
        cmdDelete.Text = MMessage.FindMessage(EUIAccountDomain.EUIADFreeBookList, ELabel.ELDelete)
        cmdClose.Text = MMessage.FindMessage(EUIAccountDomain.EUIADFreeBookList, ELabel.ELClose)

        cmdAfficher.Text = MMessage.FindMessage(EUIAccountDomain.EUIADFreeBookList, ELabel.EcmdAfficher)
        cmdGraphic.Text = MMessage.FindMessage(EUIAccountDomain.EUIADFreeBookList, ELabel.EcmdGraphic)

    End Sub
    ''' <summary>
    ''' VBtoSQLEgal is appended directly after CompanyCode, so it must supply both the comparison
    ''' operator and the value. Rows are sorted by Code.
    ''' </summary>
    Private Function MakeReq() As String

        Return " SELECT Code, Label FROM Report " & _
              " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal & _
              " AND RType= " & CInt(EReportType.ERTFreeBook) & _
              " ORDER BY Code "

    End Function
    ''' <summary>
    ''' Uses the same filter as MakeReq, so the status-bar count matches the grid only while both
    ''' stay in step. Returns 0 if the query fails.
    ''' </summary>
    Private Function CountReq() As Integer

        Dim Req As String
        Dim RDOQuery As GBasic.GMDBResultSet

        Req = " SELECT COUNT(*) AS Nbr "
        Req = Req & " FROM Report "
        Req = Req & " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal
        Req = Req & " AND RType= " & CInt(EReportType.ERTFreeBook)

        If MDB.ExecuteQueryWithResult(Req, RDOQuery) Then
            CountReq = RDOQuery.rdoColumns("Nbr").Value
            RDOQuery.Close()
        Else
            CountReq = 0
        End If

    End Function
    Private Sub frmFreeBookList_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Cancel is read and written back unchanged, so closing goes ahead. Only the list position
        ' is saved, as in Deactivate.
        Dim Cancel As Short = eventArgs.Cancel

        GGlobal.SaveCurRows(EUIAccountDomain.EUIADFreeBookList, CShort(MyList.RowCount), CStr(TL.Bookmark))

        eventArgs.Cancel = Cancel
    End Sub
    Private Sub frmFreeBookList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed

        mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)

    End Sub
    Private Sub TDBGrid1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TDBGrid1.DoubleClick
        ' The enabled state of Open stands for having visible rows, so double-clicking an empty
        ' grid does nothing.
        If cmdOpen.Enabled Then
            cmdOpen.PerformClick()
        End If
    End Sub

    Private Sub TDBGrid1_RowColChange1(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid1.RowColChange
        UpdateContext()
    End Sub

End Class
