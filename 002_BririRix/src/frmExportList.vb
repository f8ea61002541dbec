' Lists the current company's export definitions (Code and Label) in a grid filled from the SQL
' that MakeReq builds, and lets the user open, create, delete or pick one. When GSelect is true
' the form works as a picker: Open becomes Select, copies the current row's code into CodeSelected
' and closes, and Delete is disabled. CurRow keeps the last grid bookmark so RefreshList can move
' back to it after each reload. UpdateContext recomputes the button states after every action and
' every grid selection change.
Option Strict Off
Option Explicit On
Friend Class frmExportList
	Inherits System.Windows.Forms.Form
	'Ancien cmdSelect -> Open
	Private Enum EfrmExportList
		ETitle = 0
		EcmdOpen
		EcmdNew
		EcmdDelete
		EcmdClose
		EcmdSelect
		ECCode
		ECLabel
	End Enum
	
    ''' <summary>
    ''' The caller must set this before the form loads, because LoadMessage and UpdateContext read
    ''' it; closing the form resets it to False.
    ''' </summary>
    Public GSelect As Boolean
	
	''' <summary>
	''' Declared without New, so the caller must assign an instance before Select writes its Value.
	''' </summary>
	Public CodeSelected As GBasic.GBString
	
	Private MyList As New GUI.GTDBGrid
	Private TL As C1.Win.C1TrueDBGrid.C1TrueDBGrid
	
	Private Const CCODE As Short = 0
	Private Const CLABEL As Short = 1
	
	Private Const NBCOL As Short = 2
	
	''' <summary>
	''' Both start at their defaults (0 = CCODE, False), so the first query sorts by Code ascending.
	''' </summary>
	Private ColOrder As Short
	Private DescOrder As Boolean
	Private CurRow As String
	
	Private AllowUpd As Boolean
	
	Private Sub LoadMessage()
        Me.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmExportList, EfrmExportList.ETitle)
        ' IIf returns Object, so CInt turns the chosen enum value back into a message index.
        cmdOpen.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmExportList, CInt(IIf(GSelect, EfrmExportList.EcmdSelect, EfrmExportList.EcmdOpen)))
        cmdNew.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmExportList, EfrmExportList.EcmdNew)
        cmdDelete.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmExportList, EfrmExportList.EcmdDelete)
        cmdClose.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmExportList, EfrmExportList.EcmdClose)
        TDBGrid1.Columns(CCODE).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmExportList, EfrmExportList.ECCode)
        TDBGrid1.Columns(CLABEL).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmExportList, EfrmExportList.ECLabel)
    End Sub
	
	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub
	
	''' <summary>
	''' Deletes every selected row that is found and passes IsDeleteValid, and stops at the first
	''' failed Find or Delete. A row refused by IsDeleteValid leaves Sta True, so it is skipped
	''' silently.
	''' </summary>
	Private Sub CmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        Dim M As New GExport
        Dim Sta As Boolean
        Dim LCode As New GBasic.GBString
        
        Sta = True

        If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.YESNO) = MsgBoxResult.Yes Then
            Me.Cursor = Cursors.WaitCursor
            Dim T As Integer
            For Each T In MyList.SelBookmarks
                LCode.Value = TL.Columns(CCODE).CellText(T)
                Sta = M.Find(GGlobal.GGEXPI.Company.Code, LCode)
                If Sta Then
                    If GGlobal.MExport.IsDeleteValid(M) Then
                        Sta = M.Delete(True)
                    End If
                End If
                If Not Sta Then Exit For
            Next T
            If Not Sta Then
                GUI.GErrorMessage.Display(UpgradeSupport.GDataGDGlobal_definst.GD.Error, True, "", "", Nothing)
            End If
            RefreshList()
            Me.Cursor = Cursors.Default
        End If
        ' Runs even when the user answers No, so the button states always match the grid.
        UpdateContext()
    End Sub
	
	Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
        Dim F As New GExport
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        F.Show(Me)
        ' A non-empty code means a record was saved; the loop scans the visible rows for it so
        ' CurRow points at the new row before RefreshList repositions.
        If F.Code.Value <> "" Then
            MyList.Refresh()
            TL.MoveFirst()
            While TL.Row <= TL.VisibleRows
                If Trim(TL.Columns(CCODE).CellText(TL.Bookmark)) = F.Code.Value Then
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
	
	Private Sub cmdOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpen.Click
        Dim F As New GExport
        Dim L As New GBasic.GBString
        Dim Ok As Boolean
        ' Picker mode only copies the code and closes; otherwise the record is loaded by company
        ' and code before it is shown.
        If GSelect Then
            If TL.VisibleRows > 0 Then
                CodeSelected.Value = TL.Columns(CCODE).Text
                Me.Close()
            End If
        Else
            Me.Cursor = Cursors.WaitCursor
            L.Value = TL.Columns(CCODE).Text
            Ok = F.Find(GGlobal.GGEXPI.Company.Code, L)
            If Ok Then
                F.Show(Me)
                RefreshList()
                UpdateContext()
            End If
            Me.Cursor = Cursors.Default
            If Not Ok Then
                GUI.GErrorMessage.Display(GGlobal.GGEXPI.Error, True, "", "", Nothing)
            End If
        End If
    End Sub
	
	Private Sub frmExportList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' This permission gates New and Delete in UpdateContext.
        AllowUpd = GGlobal.GGEXPI.Cashier.Allow("SEUpdate")
		' InitGrid binds the grid and sets its query before the captions are set and before the
		' first refresh.
		InitGrid()
		LoadMessage()
		CurRow = ""
		RefreshList()
		' Using the initial size as the minimum lets the form grow but never shrink below its
		' design size.
		Me.MinimumSize = Me.Size
		UpdateContext()
	End Sub
	
	''' <summary>
	''' Example: ColOrder = 1 and DescOrder = True give "... ORDER BY Label DESC". Any other column
	''' index sorts by Code.
	''' </summary>
	Public Function MakeReq() As String
        Dim S As String
        S = "SELECT Code, Label"
        S = S & " FROM Export"
        S = S & " WHERE CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal()
        S = S & " ORDER BY "
        Select Case ColOrder
            Case CLABEL : S = S & "Label"
            Case Else : S = S & "Code"
        End Select
        S = S & IIf(DescOrder, " DESC", " ASC")
        MakeReq = S
	End Function
	
	Private Sub RefreshList()
		' A failed query shows its error; any other failing step is skipped, including CInt of an
		' empty CurRow on first load.
		On Error Resume Next
		MyList.Refresh()
		' A RowCount of -1 marks a failed query.
		If MyList.RowCount = -1 Then GUI.GErrorMessage.Display(GGlobal.GGEXPI.Error, True, "", "", Nothing)
		' With one visible row the grid goes to the first row; otherwise it moves to the saved
		' bookmark.
		If TL.VisibleRows = 1 Then
            TDBGrid1.MoveFirst()
        Else
            TDBGrid1.MoveRelative(0, CInt(CurRow))
		End If
	End Sub
	
	Private Sub frmExportList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		GSelect = False
	End Sub
	
	Private Sub UpdateContext()
        ' Open needs at least one row and no more than one selected row, because it acts on a
        ' single code.
        cmdDelete.Enabled = (TL.VisibleRows > 0) And AllowUpd And (Not GSelect)
        cmdNew.Enabled = AllowUpd
        cmdOpen.Enabled = (TL.VisibleRows > 0) And (MyList.SelBookmarks.Count < 2)
    End Sub
	
	
	''' <summary>
	''' Double-click reuses the Open path only when the button is enabled, so it obeys the same
	''' rules.
	''' </summary>
	Private Sub TDBGrid1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TDBGrid1.DoubleClick
		If cmdOpen.Enabled Then
            Call cmdOpen_Click(cmdOpen, New System.EventArgs())
        End If
    End Sub
	
	Private Sub TDBGrid1_RowColChange(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid1.RowColChange
		' Adds the current row to the selection unless every row is already selected.
		If MyList.SelBookmarks.Count < MyList.RowCount Then
			MyList.SelBookmarks.Add(TL.Bookmark)
		End If
		CurRow = TDBGrid1.Bookmark
		UpdateContext()
	End Sub
	
	Private Sub TDBGrid1_SelChange(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.CancelEventArgs) Handles TDBGrid1.SelChange
		UpdateContext()
	End Sub
	
	Private Sub TDBGrid1_HeadClick(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.ColEventArgs) Handles TDBGrid1.HeadClick
		Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
		' Clicking the sorted column reverses its direction, and a new column starts ascending.
		' Example: Code ASC, click Code gives Code DESC, then click Label gives Label ASC.
		If eventArgs.ColIndex = ColOrder Then
            DescOrder = Not DescOrder
        Else
            DescOrder = False
		End If
		ColOrder = eventArgs.ColIndex
		' The query is rebuilt before the refresh so the new order takes effect.
		MyList.Req = MakeReq()
		RefreshList()
		Me.Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	
	Private Sub InitGrid()
		MyList.List = TDBGrid1
		TL = MyList.List
		MyList.Req = MakeReq()
        MyList.Init((GGlobal.GGEXPI.DSN), NBCOL, 0.3)
        TL.RecordSelectors = True
		TL.AllowRowSelect = True
		' The Label column cannot be resized by the user; both widths are set explicitly below.
		TL.Splits(0).DisplayColumns(CLABEL).AllowSizing = False
		TL.Columns(CCODE).DataField = "Code"
		TL.Columns(CLABEL).DataField = "Label"
		TDBGrid1.Splits(0).DisplayColumns(CCODE).Width = 53
		TDBGrid1.Splits(0).DisplayColumns(CLABEL).Width = 267
	End Sub
End Class
