' Edits one export record (its code, label and grouping flag) together with the ordered list of
' table exports linked to it. The list is held in XTab, a two-column array of code and label that
' is bound to the List grid, and nbList counts its rows. Add, Delete, Up, Down and double-click
' change XTab and then refresh the grid and the button states through UpdateContext. OK saves the
' export inside one transaction, then relinks every listed table export in grid order. Closing
' asks for confirmation while Modify is set.
Imports GUI.GDeclaration

Friend Class frmExport
        Inherits System.Windows.Forms.Form
    Public Export As GExport
    Private XTab As New GUI.GXArray
    ''' <summary>
    ''' Number of rows in XTab; row indices run from 0 to nbList - 1.
    ''' </summary>
    Private nbList As Short
    Private Enum EfrmExport
        ETitle
        EfraIdentification
        ElblCode
        ElblLabel
        ElblMove
        EcmdAdd
        EcmdDelete
        ECCode
        ECLabel
        EcmdOK
        EcmdCancel
        ENew
        EchkGroupTableExp
        EfraTableExp
    End Enum
    Private Const CCODE As Short = 0
    Private Const CLABEL As Short = 1
    Private Const NBCOL As Short = 2
    ''' <summary>
    ''' True when the form opened on an export with an empty code, so OK creates the record instead
    ''' of updating it.
    ''' </summary>
    Private GCreate As Boolean
    Private Modify As Boolean
    Private AllowUpd As Boolean
    '          INIT MESSAGE
    '          ============
    Private Sub LoadMessage()
        Me.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmExport, EfrmExport.ETitle) & " - " & IIf(Export.Code.Value = "", GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmExport, EfrmExport.ENew), Export.Code.Value)
        fraIdentification.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmExport, EfrmExport.EfraIdentification)
        lblCode.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmExport, EfrmExport.ElblCode)
        lblLabel.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmExport, EfrmExport.ElblLabel)
        lblMove.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmExport, EfrmExport.ElblMove)
        cmdAdd.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmExport, EfrmExport.EcmdAdd)
        cmdDelete.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmExport, EfrmExport.EcmdDelete)
        chkGroupTableExp.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmExport, EfrmExport.EchkGroupTableExp)
        fraTableExp.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmExport, EfrmExport.EfraTableExp)
        List.Columns(CCODE).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmExport, EfrmExport.ECCode)
        List.Columns(CLABEL).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmExport, EfrmExport.ECLabel)
        cmdOK.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmExport, EfrmExport.EcmdOK)
        cmdCancel.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmExport, EfrmExport.EcmdCancel)
    End Sub
    '          CONTROLS
    '          ========
    Private Sub cmdAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click
        ' The selection dialog gets the same Code object and leaves it empty when nothing was
        ' chosen, so the code check below also covers a cancelled dialog.
        Dim R As Boolean
        Dim TE As New GTableExp
        Dim Code As New GBasic.GBString
        Dim mFSelect As New frmTableExpList
        mFSelect.CodeSelected = Code
        mFSelect.GSelect = True
        mFSelect.ShowDialog()
        If Code.Value <> "" Then
            R = TE.Find(GGlobal.GGEXPI.Company.Code, Code)
            If R Then
                ' A label the user already typed is kept; only an empty label takes the table
                ' export's label.
                If txtLabel.Text = "" Then
                    txtLabel.Text = TE.Label.Value
                End If
                nbList = nbList + 1
                ' The first row has to be created by Redim because XTab starts with no rows; later
                ' rows are inserted at the new last index, e.g. with 2 rows nbList becomes 3 and
                ' row 2 is filled and selected.
                If nbList <> 1 Then
                    List.Update()
                    XTab.Insert(1, nbList - 1)
                Else
                    XTab.Redim(0, nbList - 1, 0, NBCOL - 1)
                End If
                FillRow(nbList - 1, TE)
                List.Bookmark = nbList - 1
                List.Refresh()
                UpdateContext()
                Modify = True
            End If
        End If
    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
    Private Sub CmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        ' Any error, such as deleting with no valid selection, jumps to the end and skips the
        ' remaining steps.
        On Error GoTo LError
        Dim NumEnr As Short
        NumEnr = List.Bookmark
        nbList = nbList - 1
        If nbList <> 0 Then
            List.Update()
        End If
        XTab.Delete(1, NumEnr)
        If nbList > 0 Then
            ' Selection moves to the row above the deleted one, or stays on row 0; e.g. deleting
            ' row 2 of 3 selects row 1.
            If NumEnr > 0 Then
                List.Bookmark = NumEnr - 1
            Else
                List.Bookmark = 0
            End If
        End If
        List.Refresh()
        UpdateContext()
        Modify = True
LError:
    End Sub
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim R As Boolean
        Dim TE As New GBasic.GBString
        Dim i As Short
        ' When the transaction cannot start, R stays False and the error message below is shown.
        R = GGlobal.MDB.BeginTransaction
        If R Then
            Export.Label.Value = txtLabel.Text
            Export.GroupTableExp.Value = (Me.chkGroupTableExp.CheckState = CheckState.Checked)
            If GCreate Then
                Export.Code.Value = mskCode.Text
                Export.CompanyCode.Value = GGlobal.GGEXPI.Company.Code.Value
                R = Export.AddNew(False)
            Else
                R = Export.Update(False)
            End If
            ' Each step runs only if the previous one succeeded, and EndTransaction receives the
            ' final R.
            If R Then
                ' All existing links are removed first, so the saved links always match the grid,
                ' including its order and any deletions.
                R = GGlobal.MExport.UnlinkAllTableExpFromExport(Export, False)
            End If
            If R Then
                For i = 0 To nbList - 1
                    TE.Value = Me.XTab.Value(i, CCODE)
                    ' Positions are 1-based, so grid row 0 is stored as position 1.
                    R = GGlobal.MExport.LinkTableExpToExport(Export, TE, i + 1, False)
                    If Not R Then Exit For
                Next
            End If
            GGlobal.MDB.EndTransaction(R)
        End If
        If R Then
            ' Clearing Modify stops the Closing handler from asking for confirmation after a
            ' successful save.
            Modify = False
            Me.Close()
        Else
            GUI.GErrorMessage.Display(GGlobal.GGEXPI.Error, True, "", "", Nothing)
        End If
    End Sub
    Private Sub frmExport_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        nbList = 0
        ' Upper bound -1 gives an empty array with two columns.
        XTab.Redim(0, nbList - 1, 0, NBCOL - 1)
        GCreate = Export.Code.Value = ""
        AllowUpd = GGlobal.GGEXPI.Cashier.Allow("SEUpdate")
        If GCreate Then
            lblCodeValue.Visible = False
        Else
            ' Rows are loaded before InitGrid binds XTab to the grid.
            LoadGrid()
            mskCode.Visible = False
            lblCodeValue.Text = Export.Code.Value
            txtLabel.Text = Export.Label.Value
            Me.chkGroupTableExp.CheckState = IIf(Export.GroupTableExp.Value, CheckState.Checked, CheckState.Unchecked)
        End If
        InitGrid()
        LoadMessage()
        UpdateContext()
        ' The size at load becomes the minimum, so the form can only grow.
        Me.MinimumSize = Me.Size
        ' Reset last because setting txtLabel and the check box above raises change events that
        ' set Modify.
        Modify = False
    End Sub
    '          UPDATE CONTEXTE
    '          ===============
    Private Sub UpdateContext()
        Dim Ok As Boolean
        Ok = True
        ' In create mode the code must not be empty; when editing, the code is read-only and
        ' always passes.
        Ok = Ok And UpgradeSupport.GUIGUIGlobal_definst.GU.IsFieldValid(Not (GCreate And mskCode.Text = ""), lblCode)
        Ok = Ok And UpgradeSupport.GUIGUIGlobal_definst.GU.IsFieldValid(txtLabel.Text <> "", lblLabel)
        cmdOK.Enabled = Ok And AllowUpd
        cmdDelete.Enabled = nbList > 0 And AllowUpd
        cmdAdd.Enabled = AllowUpd
        txtLabel.Enabled = AllowUpd
        ' Up and Down are left unchanged while the grid has no current row.
        If Not IsDBNull(List.Bookmark) Then
            ' The bounds checks here keep cmdUp and cmdDown from swapping past either end of the
            ' list.
            cmdUp.Enabled = List.Bookmark > 0 And AllowUpd
            cmdDown.Enabled = List.Bookmark < nbList - 1 And AllowUpd
        End If
        ' Grouping needs at least two table exports. Forcing the box off raises CheckStateChanged
        ' when it was checked, which marks the form as modified.
        If nbList < 2 Then
            chkGroupTableExp.CheckState = CheckState.Unchecked
        End If
        chkGroupTableExp.Enabled = nbList > 1 And AllowUpd
    End Sub
    '          LOADED LIST - ROWS PRESENTATION
    '          ===============================
    Private Sub LoadGrid()
        Dim R As Boolean
        Dim TE As New GTableExp
        R = Export.FindFirstTableExp(TE)
        Do While R
            ' Raises the upper bound to nbList before filling, so each record read adds one row.
            XTab.Redim(0, nbList, 0, NBCOL - 1)
            FillRow(nbList, TE)
            nbList = nbList + 1
            R = Export.FindNextTableExp(TE)
        Loop
    End Sub
    '          FILL ROW
    '          ========
    Private Sub FillRow(ByRef i As Short, ByRef TableExp As GTableExp)
        XTab.Value(i, CCODE) = TableExp.Code.Value
        XTab.Value(i, CLABEL) = TableExp.Label.Value
    End Sub
    '          INIT GRID
    '          =========
    Private Sub InitGrid()
        GUI.GTDBGrid.SetFlatStyle(List)
        XTab.BindToGrid(List)
        ' The code column can still be resized, but the label column cannot.
        List.Splits(0).DisplayColumns(CLABEL).AllowSizing = False
    End Sub
    Private Sub cmdDown_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDown.Click
        Dim i, j As Short
        i = List.Bookmark
        j = i + 1
        Permut(i, j)
        ' The selection follows the moved row.
        List.Bookmark = i + 1
        List.Refresh()
        Modify = True
    End Sub
    Private Sub cmdUp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUp.Click
        Dim i, j As Short
        i = List.Bookmark
        j = i - 1
        ' Permut is called with the upper row first, so the swap is the same as for Down.
        Permut(j, i)
        List.Bookmark = i - 1
        List.Refresh()
        Modify = True
    End Sub
    ''' <summary>
    ''' Swaps two rows cell by cell, code then label, using a string as a temporary.
    ''' </summary>
    Private Sub Permut(ByRef lineA As Short, ByRef lineB As Short)
        Dim save As String
        ' Code 
        save = CStr(XTab.Value(lineA, CCODE))
        XTab.Value(lineA, CCODE) = XTab.Value(lineB, CCODE)
        XTab.Value(lineB, CCODE) = save
        ' Label
        save = CStr(XTab.Value(lineA, CLABEL))
        XTab.Value(lineA, CLABEL) = XTab.Value(lineB, CLABEL)
        XTab.Value(lineB, CLABEL) = save
    End Sub
    Private Sub List_RowColChange(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles List.RowColChange
        UpdateContext()
    End Sub
    Private Sub List_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles List.DoubleClick
        Dim TE As New GTableExp
        Dim R As Boolean
        Dim Code As New GBasic.GBString
        If nbList > 0 Then
            Me.Cursor = Cursors.WaitCursor
            ' The code is read from the selected row so the table export can be found again in the
            ' current company.
            Code.Value = XTab.Value(List.Bookmark, CCODE)
            R = TE.Find(GGlobal.GGEXPI.Company.Code, Code)
            If R Then
                TE.Show(Me)
                ' The row is refilled after the table export is shown, so label changes made there
                ' appear in the grid.
                FillRow(CShort(List.Bookmark), TE)
            End If
            Me.Cursor = Cursors.Default
            ' Shown after the cursor is reset.
            If Not R Then GUI.GErrorMessage.Display(GGlobal.GGEXPI.Error, True, "", "", Nothing)
        End If
    End Sub
    Private Sub mskCode_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskCode.Change
        UpdateContext()
        Modify = True
    End Sub
    Private Sub txtLabel_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtLabel.TextChanged
        UpdateContext()
        Modify = True
    End Sub
    Private Sub chkGroupTableExp_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkGroupTableExp.CheckStateChanged
        Modify = True
        ' Exactly one of the two pictures is visible, matching the check state.
        picGroupChecked.Visible = (Me.chkGroupTableExp.CheckState = CheckState.Checked)
        picGroupUnchecked.Visible = (Me.chkGroupTableExp.CheckState = CheckState.Unchecked)
        UpdateContext()
    End Sub
    '          FORM
    '          ====
    Private Sub frmExport_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Modify And AllowUpd Then
            ' Answering No cancels the close and leaves the form open with its edits.
            If GUI.GMessageBox.Display(ETypeMessageBox.MsgModification) = MsgBoxResult.No Then
                e.Cancel = True
                Exit Sub
            End If
        End If
        ' References are released only when the close goes ahead.
        Export = Nothing
        XTab = Nothing
    End Sub
End Class
