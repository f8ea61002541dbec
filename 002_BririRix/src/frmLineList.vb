' Lists the Line records of the current company (code, label and export type) in a grid, and
' opens, creates, duplicates or deletes them, or acts as a picker that hands one code back to its
' caller. The load handler reads the update right, builds the grid from the SQL made by MakeReq,
' sets captions and fills the list. ColOrder and DescOrder feed MakeReq, and CurRow keeps the
' current bookmark so RefreshList can bring the cursor back after each reload. Each action ends
' with UpdateContext, which enables buttons from the row count, the selection and the rights.
Option Strict Off
Option Explicit On
Friend Class frmLineList
	Inherits System.Windows.Forms.Form
	'*** available to return data to calling object when using the browse list as a selector
	Public GSelect As Boolean
	''' <summary>
	''' In selector mode the chosen code is written into this object's Value, so the caller must
	''' assign it before showing the form.
	''' </summary>
	Public CodeSelected As GBasic.GBString
    ''' <summary>
    ''' Pre-sets the export type of new lines and, in selector mode only, restricts the query to
    ''' this type.
    ''' </summary>
    Public TypeExpFilter As GDeclaration.EExportType
	''' <summary>
	''' Message indexes inside the frmLineList domain, used by LoadMessage for the title, buttons
	''' and column headers.
	''' </summary>
	Private Enum EfrmLineList
		ETitle = 0
		EcmdOpen = 1
		EcmdNew = 2
		EcmdDelete = 3
		EcmdClose = 4
		EcmdSelect = 5
		ECCode = 6
		ECLabel = 7
		ECTypeExp = 8
        EcmdCreateFrom = 9
    End Enum
	Private MyList As New GUI.GTDBGrid
	Private TL As C1.Win.C1TrueDBGrid.C1TrueDBGrid
	''' <summary>
	''' Grid column indexes; ColOrder holds one of them and MakeReq maps it to the sort field.
	''' </summary>
	Private Const CCODE As Short = 0
	Private Const CLABEL As Short = 1
	Private Const CTYPEEXP As Short = 2
    Private Const NBCOL As Short = 3
	Private ColOrder As Short
	Private DescOrder As Boolean
	''' <summary>
	''' Bookmark of the last current row, kept as text; empty until a row is reached.
	''' </summary>
	Private CurRow As String
    Private AllowUpd As Boolean

    Private Sub LoadMessage()
        Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLineList, EfrmLineList.ETitle)
        ' The first button reads Select or Open depending on GSelect, so GSelect must be set
        ' before the form loads.
        cmdOpen.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLineList, CInt(IIf(GSelect, EfrmLineList.EcmdSelect, EfrmLineList.EcmdOpen)))
        cmdNew.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLineList, EfrmLineList.EcmdNew)
        cmdDelete.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLineList, EfrmLineList.EcmdDelete)
        cmdClose.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLineList, EfrmLineList.EcmdClose)
        cmdCreateFrom.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLineList, EfrmLineList.EcmdCreateFrom)
        TDBGrid1.Columns(CCODE).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLineList, EfrmLineList.ECCode)
        TDBGrid1.Columns(CLABEL).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLineList, EfrmLineList.ECLabel)
        TDBGrid1.Columns(CTYPEEXP).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLineList, EfrmLineList.ECTypeExp)
    End Sub
    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Close()
    End Sub
    Private Sub cmdCreateFrom_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCreateFrom.Click
        Dim LNLine As GLine
        Dim Found As Boolean

        LNLine = New GLine
        '*** allows to duplicate the current line
        Dim lcodelig As New GBasic.GBString
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        lcodelig.Value = TL.Columns(CCODE).Text
        ' Looks the source line up by the code in the current row; if it is not found nothing
        ' happens and no error is shown.
        Found = LNLine.Find(GGlobal.GGEXPI.Company.Code, lcodelig)
        If Found = True Then
            LNLine.GetAllColExp()
            ' Code is blanked before Show, so the copy is shown without the source line's code.
            LNLine.Code.Value = ""
            LNLine.Show()
            RefreshList()
            UpdateContext()
        End If
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
        Dim lne As GLine
        lne = New GLine
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        If TypeExpFilter <> GDeclaration.EExportType.EETNone Then
            lne.TypeExp = TypeExpFilter
        End If
        lne.Show()
        ' An empty code after Show means no line was saved, so the list is left as it is.
        If lne.Code.Value <> "" Then
            MyList.Refresh()

            '* selects the new tab in the list ..*****

            TL.MoveFirst()

            ' Walks down from the first row, within the visible row count, to find the new line
            ' and keep its bookmark in CurRow so RefreshList lands on it.
            Do While TL.Row <= TL.VisibleRows
                If Trim(TL.Columns(CCODE).CellText(TL.Bookmark)) = lne.Code.Value Then
                    CurRow = CStr(TL.Bookmark)
                    Exit Do
                End If

                TL.MoveNext()

            Loop
            RefreshList()
            UpdateContext()
        End If
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub cmdOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpen.Click
        Dim lne As GLine
        Dim Found As Boolean
        Dim LineCode As New GBasic.GBString
        lne = New GLine
        ' Selector mode returns the current code and closes; with an empty list the click does
        ' nothing.
        If GSelect = True Then
            If TL.VisibleRows > 0 Then
                CodeSelected.Value = TL.Columns(CCODE).Text
                Close()
            End If

        Else
            Cursor = System.Windows.Forms.Cursors.WaitCursor
            LineCode.Value = TL.Columns(CCODE).Text
            Found = lne.Find(GGlobal.GGEXPI.Company.Code, LineCode)
            If Found = True Then
                lne.Show()
                RefreshList()
                UpdateContext()
            End If

            Cursor = System.Windows.Forms.Cursors.Default
            If Found = False Then
                GUI.GErrorMessage.Display(GGlobal.GGEXPI.Error, True, "", "", Nothing)
            End If
        End If

    End Sub
	Private Sub frmLineList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		AllowUpd = GGlobal.GGEXPI.Cashier.Allow("SEUpdate")
        ' InitGrid runs before LoadMessage and RefreshList because it binds the grid and sets the
        ' query they rely on.
        InitGrid()
        CurRow = ""
        LoadMessage()

        RefreshList()
        ' The size after loading becomes the minimum, so the user cannot shrink the form below it.
        MinimumSize = Size
        UpdateContext()
    End Sub
	''' <summary>
	''' Builds the list query; ORDER BY follows ColOrder and DescOrder, so with ColOrder 1 and
	''' DescOrder True it ends with "ORDER BY Label DESC".
	''' </summary>
	Public Function MakeReq() As String
		MakeReq = "SELECT Code, Label, TypeExp FROM Line " & "WHERE CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal()
		If GSelect = True Then
            MakeReq = MakeReq & "AND TypeExp=" & CStr(TypeExpFilter)
		End If
		MakeReq = MakeReq & " ORDER BY "
		Select Case ColOrder
			Case CLABEL
                MakeReq = MakeReq & "Label"
            Case CTYPEEXP
                MakeReq = MakeReq & "TypeExp"
            Case Else
                '***  by default by code
                MakeReq = MakeReq & "Code"
        End Select
        If DescOrder Then
            MakeReq = MakeReq & " DESC"
        Else
            MakeReq = MakeReq & " ASC"
        End If
    End Function
    Private Sub RefreshList()
        ' Errors are ignored here; when CurRow is empty CShort fails, and the cursor is simply not
        ' moved.
        On Error Resume Next
        MyList.Refresh()
        ' A row count of -1 marks a failed load and shows the stored error.
        If MyList.RowCount = -1 Then GUI.GErrorMessage.Display(GGlobal.GGEXPI.Error, True, "", "", Nothing)
        If TL.VisibleRows = 1 Then
            TDBGrid1.MoveFirst()
        Else
            TDBGrid1.MoveRelative(0, CShort(CurRow))
        End If
    End Sub
    Private Sub frmLineList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        GSelect = False
        ' Resetting these lets a later showing of this instance start in browse mode without a
        ' filter unless the caller sets them again.
        TypeExpFilter = GDeclaration.EExportType.EETNone
    End Sub
    Private Sub UpdateContext()
        ' Deletion needs rows, the update right and browse mode; Open needs rows and at most one
        ' selected bookmark.
        cmdDelete.Enabled = TL.VisibleRows > 0 And AllowUpd And Not GSelect
        cmdNew.Enabled = AllowUpd
        cmdCreateFrom.Enabled = AllowUpd And TL.VisibleRows > 0
        cmdOpen.Enabled = TL.VisibleRows > 0 And MyList.SelBookmarks.Count < 2
    End Sub
    Private Sub TDBGrid1_HeadClick(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.ColEventArgs) Handles TDBGrid1.HeadClick
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        '**** change the order of the list
        If eventArgs.ColIndex = ColOrder Then
            DescOrder = Not (DescOrder)
        Else
            DescOrder = False
        End If
        ColOrder = CShort(eventArgs.ColIndex)
        ' The query is rebuilt before the reload, since RefreshList only reruns MyList.Req.
        MyList.Req = MakeReq()
        RefreshList()
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub TDBGrid1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TDBGrid1.DoubleClick
        If cmdOpen.Enabled Then
            cmdOpen_Click(cmdOpen, New System.EventArgs())
        End If
    End Sub
    Private Sub CmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        Dim lne As GLine
        Dim ok As Boolean
        Dim LineCode As New GBasic.GBString
        Dim bmk As Object
        lne = New GLine
        ok = True
        ' Deletes every selected row after one confirmation.
        If GUI.GMessageBox.Display(0) = MsgBoxResult.Yes Then
            Cursor = System.Windows.Forms.Cursors.WaitCursor
            For Each bmk In MyList.SelBookmarks

                LineCode.Value = TL.Columns(CCODE).CellText(CInt(bmk))
                ok = lne.Find(GGlobal.GGEXPI.Company.Code, LineCode)
                If ok Then
                    ' A line that fails IsDeleteValid is skipped without error, since ok is still
                    ' True from Find.
                    If GGlobal.MLine.IsDeleteValid(lne) Then
                        ok = lne.Delete(True)
                    End If
                End If

                ' The first failed lookup or delete stops the loop, leaving later selected lines
                ' in place.
                If Not (ok) Then
                    Exit For
                End If
            Next bmk
			
			If Not (ok) Then
				GUI.GErrorMessage.Display(UpgradeSupport.GDataGDGlobal_definst.GD.Error, True, "", "", Nothing)
			End If
			
			RefreshList()
			Cursor = System.Windows.Forms.Cursors.Default
		End If
		
		UpdateContext()
	End Sub
    Private Sub TDBGrid1_RowColChange(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid1.RowColChange
        ' Each move of the current row adds it to the selection until the selection holds as many
        ' bookmarks as the list has rows, which can disable Open.
        If MyList.SelBookmarks.Count < MyList.RowCount Then
            MyList.SelBookmarks.Add(TL.Bookmark)
        End If
        CurRow = CStr(TDBGrid1.Bookmark)
        UpdateContext()
    End Sub
    Private Sub TDBGrid1_SelChange(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.CancelEventArgs) Handles TDBGrid1.SelChange
        UpdateContext()
    End Sub
	Private Sub InitGrid()
		Dim valit As C1.Win.C1TrueDBGrid.ValueItem
		Dim Stat As Boolean
		Dim tmpMess As New GBasic.GMessage
		MyList.List = TDBGrid1
		TL = MyList.List
		'*** init the grid with it's DataSource and select request
		MyList.Req = MakeReq()
        MyList.Init(GGlobal.GGEXPI.DSN, NBCOL, 0.3)
		'*** attach the data fields to the grid columns
		TL.RecordSelectors = True
		TL.AllowRowSelect = True
		TL.Splits(0).DisplayColumns(CTYPEEXP).AllowSizing = False
		TL.Columns(CCODE).DataField = "Code"
		TL.Columns(CLABEL).DataField = "Label"
		TL.Columns(CTYPEEXP).DataField = "TypeExp"
        '*** initialize grid's column width and position
        Me.TDBGrid1.Splits(0).DisplayColumns(CCODE).Width = 53
        Me.TDBGrid1.Splits(0).DisplayColumns(CLABEL).Width = 267
        '***Columns configurations****
		With TDBGrid1.Columns(CTYPEEXP)

            ' Stored TypeExp codes are shown as message texts, and with Validate on only those
            ' codes are accepted in the column.
            .ValueItems.Translate = True
            .ValueItems.Validate = True
            Stat = GGlobal.MMessage.FindFirstMessage(GDeclaration.EMessages.EMExportType, tmpMess)
            ' Adds one value item per export type message until FindNextMessage reports no more.
            Do While Stat
                valit = New C1.Win.C1TrueDBGrid.ValueItem
                valit.Value = CStr(tmpMess.Code)
                valit.DisplayValue = tmpMess.Message
                .ValueItems.Values.Add(valit)
                Stat = GGlobal.MMessage.FindNextMessage(tmpMess)
            Loop
        End With
    End Sub
End Class
