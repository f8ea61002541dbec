' Shows the current company's TableExp rows (code, label, type) in a grid and lets the user open,
' add or delete entries, or, in selection mode, return one chosen code. On load the form reads the
' update right, binds the grid, sets localized texts, loads the rows and sets button states.
' MakeReq builds the query from the sort state in ColOrder and DescOrder, and a header click
' rebuilds it and reloads. CurRow holds the last grid bookmark so RefreshList can return to that
' row after a reload. The caller sets GSelect before the form loads; closing the form resets it.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class frmTableExpList
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Read in LoadMessage and UpdateContext, so it must be set before the form loads; when True,
    ''' Open acts as Select and Delete stays disabled.
    ''' </summary>
    Public GSelect As Boolean
    ''' <summary>
    ''' Receives the chosen code in selection mode; the caller must supply the instance, since only
    ''' its Value is written here.
    ''' </summary>
    Public CodeSelected As GBasic.GBString

    ''' <summary>
    ''' Wraps TDBGrid1; InitGrid gives it the grid, the query and the DSN, and its SelBookmarks and
    ''' RowCount drive deletion and button states.
    ''' </summary>
    Private MyList As GUI.GTDBGrid = New GUI.GTDBGrid
    ''' <summary>
    ''' Points to the same grid as TDBGrid1, assigned from MyList.List in InitGrid.
    ''' </summary>
    Private TL As C1.Win.C1TrueDBGrid.C1TrueDBGrid

    Private Enum EfrmTableExpList
        ETitle
        EcmdOpen
        EcmdNew
        EcmdDelete
        EcmdClose
        EcmdSelect
        ECCode
        ECLabel
        ECTypeExp
    End Enum

    ' Column constants

    Private Const CCODE As Short = 0
    ''' <summary>
    ''' These indexes are grid column positions matching the SELECT column order, and ColOrder
    ''' compares against them.
    ''' </summary>
    Private Const CLABEL As Short = 1
    Private Const CTYPEEXP As Short = 2
    Private Const NBCOL As Short = 3
    ' Primary Key
    Private ColOrder As Short ' Order by column selected
    Private DescOrder As Boolean ' Order is DESC if True
    Private CurRow As String ' last selected row
    Private AllowUpd As Boolean ' Update allowed or not

    Private Sub frmTableExpList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' Read once per load; it gates cmdNew and cmdDelete through UpdateContext.
        AllowUpd = GGlobal.GGEXPI.Cashier.Allow("SEUpdate")
        InitGrid()
        LoadMessage()
        CurRow = ""
        RefreshList()
        ' Uses the size at load as the minimum, so the form cannot shrink below it.
        MinimumSize = Size
        UpdateContext()
    End Sub

    Private Sub LoadMessage()
        Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTableExpList, EfrmTableExpList.ETitle)
        ' In selection mode the Open button takes the Select caption.
        cmdOpen.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTableExpList, IIf(GSelect, EfrmTableExpList.EcmdSelect, EfrmTableExpList.EcmdOpen))
        cmdNew.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTableExpList, EfrmTableExpList.EcmdNew)
        cmdDelete.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTableExpList, EfrmTableExpList.EcmdDelete)
        cmdClose.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTableExpList, EfrmTableExpList.EcmdClose)
        TDBGrid1.Columns(CCODE).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTableExpList, EfrmTableExpList.ECCode)
        TDBGrid1.Columns(CLABEL).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTableExpList, EfrmTableExpList.ECLabel)
        TDBGrid1.Columns(CTYPEEXP).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmTableExpList, EfrmTableExpList.ECTypeExp)
    End Sub

    Public Function MakeReq() As String
        Dim S As String
        S = "SELECT Code, Label, TypeExp FROM TableExp"
        ' No operator is written after CompanyCode, so the text returned by VBtoSQLEgal supplies
        ' the comparison.
        S = S & " WHERE CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal()
        S = S & " ORDER BY "
        ' Example: ColOrder = 1 and DescOrder True give "ORDER BY Label DESC"; any index not
        ' listed falls back to Code.
        Select Case ColOrder
            Case CLABEL
                S = S & "Label"
            Case CTYPEEXP
                S = S & "TypeExp"
            Case Else
                S = S & "Code"
        End Select
        S = S & IIf(DescOrder = True, " DESC", " ASC")
        Return S
    End Function

    Private Sub RefreshList()
        On Error Resume Next
        MyList.Refresh()
        ' A RowCount of -1 marks a failed load, and the stored error is shown.
        If MyList.RowCount = -1 Then GUI.GErrorMessage.Display(GGlobal.GGEXPI.Error, True, "", "", Nothing)
        ' Errors of the move are ignored. With exactly one visible row the grid
        ' goes to the top; otherwise it returns to the last bookmark in CurRow.
        If TL.VisibleRows = 1 Then
            TDBGrid1.MoveFirst()
        Else
            TDBGrid1.MoveRelative(0, CurRow)
        End If
    End Sub

    Private Sub frmTableExpList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        ' reset selection
        GSelect = False
    End Sub

    Private Sub UpdateContext()
        ' Delete needs rows, the update right and normal mode. Open needs at most one selected
        ' row, because it acts on the current row.
        cmdDelete.Enabled = (TL.VisibleRows > 0) And AllowUpd And Not GSelect
        cmdNew.Enabled = AllowUpd
        cmdOpen.Enabled = (TL.VisibleRows > 0) And (MyList.SelBookmarks.Count < 2)
    End Sub

    Private Sub TDBGrid1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TDBGrid1.DoubleClick
        If cmdOpen.Enabled Then cmdOpen_Click(cmdOpen, New System.EventArgs())
    End Sub

    Private Sub TDBGrid1_RowColChange(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid1.RowColChange
        ' Each row the cursor reaches is added to the selection until every row is selected.
        If MyList.SelBookmarks.Count < MyList.RowCount Then MyList.SelBookmarks.Add(TL.Bookmark)
        CurRow = TDBGrid1.Bookmark
        UpdateContext()
    End Sub

    Private Sub TDBGrid1_SelChange(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.CancelEventArgs) Handles TDBGrid1.SelChange
        UpdateContext()
    End Sub

    Private Sub TDBGrid1_HeadClick(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.ColEventArgs) Handles TDBGrid1.HeadClick
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        ' Clicking the same header again flips the direction, and a new column starts ascending.
        ' Example: Label clicked twice gives ASC, then DESC.
        If eventArgs.ColIndex = ColOrder Then
            DescOrder = Not DescOrder
        Else
            DescOrder = False
        End If
        ColOrder = eventArgs.ColIndex
        MyList.Req = MakeReq()
        RefreshList()
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub InitGrid()
        Dim Msg As GBasic.GMessage = New GBasic.GMessage
        Dim CItem As C1.Win.C1TrueDBGrid.ValueItem
        With MyList
            .List = TDBGrid1
            TL = .List
            .Req = MakeReq()
            .Init(GGlobal.GGEXPI.DSN, NBCOL, 0.3)
        End With
        With TDBGrid1
            TL.Columns(CCODE).DataField = "Code"
            TL.Columns(CLABEL).DataField = "Label"
            TL.Columns(CTYPEEXP).DataField = "TypeExp"
            .RecordSelectors = True
            .AllowRowSelect = True
            ' The type column cannot be resized, and the code and label columns get fixed starting
            ' widths.
            .Splits(0).DisplayColumns(CTYPEEXP).AllowSizing = False
            .Splits(0).DisplayColumns(CCODE).Width = 53
            .Splits(0).DisplayColumns(CLABEL).Width = 267
            With .Columns(CTYPEEXP)
                .ValueItems.Translate = True
                ' The type column is restricted to the message values loaded below.
                .ValueItems.Validate = True
                If GGlobal.MMessage.FindFirstMessage(GDeclaration.EGGEXPDomain.EGGEXPDTypeExp, Msg) Then
                    Do
                        CItem = New C1.Win.C1TrueDBGrid.ValueItem
                        ' Type values are stored as strings of the export type message codes, and
                        ' Translate shows their message text.
                        CItem.Value = CStr(Msg.Code)
                        CItem.DisplayValue = Msg.Message
                        .ValueItems.Values.Add(CItem)
                    Loop While GGlobal.MMessage.FindNextMessage(Msg)
                End If
            End With
        End With
    End Sub

    ' close window
    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Close()
    End Sub

    ' delete line
    Private Sub CmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        Dim TE As GTableExp = New GTableExp
        Dim KCode As GBasic.GBString = New GBasic.GBString
        Dim I As Integer
        Dim Test As Boolean

        Test = True
        ' Nothing is deleted unless the confirmation returns Yes.
        If GUI.GMessageBox.Display() = MsgBoxResult.Yes Then
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            ' Each selected bookmark is deleted through its code. A row that fails IsDeleteValid
            ' is skipped with Test still True. The first failed Find or Delete stops the loop, and
            ' rows deleted before it stay deleted.
            For Each I In MyList.SelBookmarks
                KCode.Value = TL.Columns(CCODE).CellText(I)
                Test = TE.Find(GGlobal.GGEXPI.Company.Code, KCode)
                If Test Then
                    If GGlobal.MTableExp.IsDeleteValid(TE) Then
                        Test = TE.Delete(True)
                    End If
                End If
                If Not Test Then Exit For
            Next I
            ' This error comes from the data layer's global object, not from GGEXPI as in the
            ' other handlers.
            If Test = False Then GUI.GErrorMessage.Display(UpgradeSupport.GDataGDGlobal_definst.GD.Error, True, "", "", Nothing)
            RefreshList()
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End If
        UpdateContext()
    End Sub

    ' add a line
    Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
        Dim TE As GTableExp = New GTableExp

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        ' A nonempty code afterwards means an entry was created; the grid is then scanned from the
        ' top for the row whose trimmed code matches.
        TE.Show(Me)
        If TE.Code.Value <> "" Then
            MyList.Refresh()
            TL.MoveFirst()
            ' Only rows up to VisibleRows are scanned. If no match is found, CurRow keeps its
            ' previous bookmark.
            While TL.Row <= TL.VisibleRows
                If Trim(TL.Columns(CCODE).CellText(TL.Bookmark)) = TE.Code.Value Then
                    ' Storing the bookmark lets RefreshList move the cursor onto the new entry.
                    CurRow = TL.Bookmark
                    Exit While
                End If
                TL.MoveNext()
            End While
            RefreshList()
            UpdateContext()
        End If
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    ' open a line
    Private Sub cmdOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpen.Click
        Dim Test As Boolean
        Dim TE As GTableExp = New GTableExp
        Dim KCode As GBasic.GBString = New GBasic.GBString

        ' In selection mode the current row's code goes to CodeSelected and the form closes; the
        ' Closed handler then resets GSelect.
        If GSelect = True Then
            If TL.VisibleRows > 0 Then
                CodeSelected.Value = TL.Columns(CCODE).Text
                Me.Close()
            End If
        Else
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            KCode.Value = TL.Columns(CCODE).Text
            ' The record is looked up again by company and code before editing; if it is not
            ' found, no editor opens and an error is shown.
            Test = TE.Find(GGlobal.GGEXPI.Company.Code, KCode)
            If Test Then
                TE.Show(Me)
                RefreshList()
                UpdateContext()
            End If
            Me.Cursor = System.Windows.Forms.Cursors.Default
            ' The error is shown only after the wait cursor is removed.
            If Test = False Then GUI.GErrorMessage.Display(GGlobal.GGEXPI.Error, True, "", "", Nothing)
        End If
    End Sub
End Class
