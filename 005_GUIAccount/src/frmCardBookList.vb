' Lists the reports of one report type for the current company in a grid and lets the user open,
' display or delete the selected one. On load the grid is bound to a SQL query built from the
' company code and ReportType, and its captions come from message group EUIADCardBookList.
' CardType and ReportType must both be set before Load, since the query, the title and the created
' MDI window read them. Each activation reloads the list, restores the remembered row and
' re-evaluates the buttons. Deactivating or closing the form saves the row position so the next
' activation can return to it.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class frmCardBookList
    Inherits GGlobal.GAbstractFormList

    ''' <summary>
    ''' Values serve both as grid column indexes (0 and 1) and as message numbers within group EUIADCardBookList; 9
    ''' is unused, so Etitle2 is 10.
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
        Etitle2 = 10
    End Enum

    ''' <summary>
    ''' MyForm is attached to this form on Load and used to center it; MyList holds the query and
    ''' row count for the grid.
    ''' </summary>
    Private MyForm As New GUI.GForm
    Private MyList As New GUI.GTDBGrid

    ''' <summary>
    ''' Filled by LoadMessage and shown after the row count in the status bar.
    ''' </summary>
    Private StatusMessage As String
    Public CardType As Short
    Public ReportType As GDeclaration.EReportType

    Protected Overrides Function CreateMdi() As GGlobal.AbstractMDIForm
        ' The MDI window is created with the same CardType as this list.
        CreateMdi = New mdiCardBook With {.CardType = CardType}
    End Function

    Private Sub cmdAfficher_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdafficher.Click
        ' Display and Open differ only in the action passed to ShowMdi.
        ShowMdi(GGlobal.EShowMdiAction.EDisplayReport)
    End Sub

    Private Sub cmdOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpen.Click
        ShowMdi(GGlobal.EShowMdiAction.ENone)
    End Sub

    ''' <summary>
    ''' Open and Display need at least one visible row; Delete is also disabled whenever IsOpen()
    ''' returns an object.
    ''' </summary>
    Private Sub UpdateContext()
        If TL.VisibleRows > 0 Then
            cmdOpen.Enabled = True
            cmdafficher.Enabled = True
            If IsOpen() IsNot Nothing Then
                cmdDelete.Enabled = False
            Else
                cmdDelete.Enabled = True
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
    ''' Asks for confirmation first, with No as the default button, and only a Yes answer deletes.
    ''' The report is then looked up by company, ReportType and the code in the current row, and
    ''' deleted. UpdateContext runs afterwards whatever the answer or outcome.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        Dim R As New GUIReport
        Dim OK As Boolean
        Dim Code As New GBasic.GBString
        OK = True
        If MsgBox(
            GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCardBookList, 11) & EOL & GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCardBookList, 12),
            MsgBoxStyle.YesNoCancel + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Exclamation
            ) = MsgBoxResult.Yes Then

            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Code.Value = TL.Columns(ELabel.EColCode).Text
            OK = GGlobal.MGUIAccount.FindReport(GGlobal.UI.company.Code, ReportType, Code, R)
            If OK Then
                OK = R.Delete(True)
            End If

            If Not OK Then
                GUI.GErrorMessage.Display(UpgradeSupport.GDataGDGlobal_definst.GD.Error, True)
            Else
                ' Stores the current bookmark before refreshing so that RefreshList can move back
                ' to that position.
                GGlobal.ChangeCurRows(EUIAccountDomain.EUIADCardBookList, TL.Bookmark)
                Me.RefreshList()
            End If
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End If

        UpdateContext()
    End Sub

    Private Sub frmCardBookList_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        ' Any error in refreshing or focusing is skipped, so the cursor is still reset at the end.
        On Error Resume Next
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Me.Refresh()
        RefreshList()
        UpdateContext()
        cmdOpen.Focus()
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub RefreshList()

        MyList.Refresh()

        ' CountReq runs only while RowCount is -1; otherwise the count already held is shown.
        If MyList.RowCount = -1 Then
            MyList.RowCount = CountReq()
        End If

        ' For example, 12 rows display as "12 " followed by StatusMessage.
        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, CStr(MyList.RowCount) & " " & StatusMessage)

        'ligne selectionnée
        If MyList.RowCount > 0 Then
            ' An empty remembered position means no row was saved, so the first row is selected.
            If GGlobal.GetCurRows(EUIAccountDomain.EUIADCardBookList) = "" Then
                TL.MoveFirst()
            Else
                On Error GoTo L0
                ' Moves to the remembered row; if that move raises an error (for example,
                ' after the list shrank), control jumps to L0 and steps back one row instead.
                TL.MoveRelative(0, GGlobal.GetCurRows(EUIAccountDomain.EUIADCardBookList))
                ' Leaves before L0 so the step back only runs after a failed move.
                Exit Sub
L0:
                TL.MovePrevious()
            End If
        End If

    End Sub

    Private Sub frmCardBookList_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        ' Dividing by &H10000 keeps only the modifier bits. For example, Ctrl+Delete gives &H2002E
        ' \ &H10000 = 2, so only a plain Delete triggers deletion.
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        If KeyCode = System.Windows.Forms.Keys.Delete And Shift = 0 Then
            If cmdDelete.Enabled Then
                cmdDelete.PerformClick()
                KeyCode = 0
            End If
        End If
    End Sub

    Private Sub frmCardBookList_Deactivate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Deactivate
        ' Saves the row count and current bookmark so RefreshList can restore the selection on the
        ' next activation.
        GGlobal.SaveCurRows(EUIAccountDomain.EUIADCardBookList, MyList.RowCount, TL.Bookmark)
        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, "")
    End Sub

    Private Sub frmCardBookList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
        MyForm.Frm = Me
        MyForm.CenterScreen()
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        MyList.List = TDBGrid1
        TL = MyList.List
        MyList.MultipleSelect = False
        MyList.Req = MakeReq()
        MyList.Init(GGlobal.UI.DSN, 2, 0.3)

        ' These field names must match the columns selected in MakeReq.
        TL.Columns(ELabel.EColCode).DataField = "Code"
        TL.Columns(ELabel.EColLabel).DataField = "Label"

        LoadMessage()

        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub LoadMessage()

        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCardBookList, CInt(ELabel.ETitle))
        ' The card type picks the middle part of the title; for example, CardType 3 reads message
        ' 23.
        Me.Text = Me.Text & " " & GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCardBookList, 20 + CardType)
        Me.Text = Me.Text & " " & GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCardBookList, CInt(ELabel.Etitle2))

        TL.Columns(ELabel.EColCode).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCardBookList, CInt(ELabel.EColCode))
        TL.Columns(ELabel.EColLabel).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCardBookList, CInt(ELabel.EColLabel))

        StatusMessage = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCardBookList, ELabel.EStatus)

        cmdOpen.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCardBookList, ELabel.ELOpen)
        cmdDelete.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCardBookList, ELabel.ELDelete)
        cmdClose.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCardBookList, ELabel.ELClose)
        cmdafficher.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCardBookList, ELabel.EcmdAfficher)

    End Sub

    Private Function MakeReq() As String

        ' VBtoSQLEgal follows "CompanyCode" directly, so it supplies both the comparison and the
        ' value. ReportType is concatenated as a number.
        MakeReq = " SELECT Code, Label" &
                    " FROM Report " &
                    " WHERE CompanyCode" & GGlobal.UI.company.Code.VBtoSQLEgal &
                    " AND RType= " & ReportType &
                    " ORDER BY Code "

    End Function

    ''' <summary>
    ''' Uses the same WHERE clause as MakeReq so the count matches the listed rows, and returns 0 if
    ''' the query fails.
    ''' </summary>
    Private Function CountReq() As Integer

        Dim Req As String
        Dim RS As GBasic.GMDBResultSet = Nothing

        Req = " SELECT COUNT(*) AS Nbr "
        Req = Req & " FROM Report "
        Req = Req & " WHERE CompanyCode" & GGlobal.UI.company.Code.VBtoSQLEgal
        Req = Req & " AND RType= " & ReportType

        If GGlobal.MDB.ExecuteQueryWithResult(Req, RS) Then
            CountReq = RS.rdoColumns("Nbr").Value
            RS.Close()
        Else
            CountReq = 0
        End If

    End Function

    Private Sub frmCardBookList_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' The cancel flag is passed back unchanged; only the row position is saved on closing.
        Dim Cancel As Short = eventArgs.Cancel
        GGlobal.SaveCurRows(EUIAccountDomain.EUIADCardBookList, MyList.RowCount, TL.Bookmark)
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub frmCardBookList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed
        ' Clears the row count text this form put in the status bar.
        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, "")
    End Sub

    Private Sub TDBGrid1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TDBGrid1.DoubleClick
        ' A double-click acts as Open, but only when Open is enabled.
        If cmdOpen.Enabled Then cmdOpen.PerformClick()
    End Sub

    Private Sub UpgradeHelpers_DB_TDBGrid_RowColChange(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid1.RowColChange
        ' Each row change re-evaluates the buttons, because Delete depends on the row now
        ' selected.
        UpdateContext()
    End Sub

End Class
