' Lists the current company's stock control book reports in a grid and lets the user open, display
' or delete one. Load connects the grid helper to TDBGrid1, gives it the query from MakeReq and
' fills in the captions. The first Activated event then runs RefreshList and UpdateContext. The
' selected row is kept in GGlobal's current-row store: Deactivate and Closing save the row count
' and bookmark, and RefreshList reads the bookmark back to reposition the grid. UpdateContext must
' run after any change of row or list contents so the buttons match the grid.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VBRUN = Microsoft.VisualBasic.VBMath
Imports GBasic.Symbol
Friend Class frmStockControlBookList
	Inherits GGlobal.GAbstractFormList

#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New(GetType(mdiStockControlBook))
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
#End Region

	''' <summary>
	''' These values are message indexes passed to FindMessage by LoadMessage. EColCode and
	''' EColLabel also index grid columns in Load, so they must stay 0 and 1.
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
	End Enum
	
	Private MyForm As New GUI.GForm 'info about the form
	Private MyList As New GUI.GTDBGrid
	
	''' <summary>
	''' Set by LoadMessage and shown in the status bar after the row count.
	''' </summary>
	Private StatusMessage As String
	
    Private Sub cmdAfficher_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAfficher.Click
        ShowMdi(GGlobal.EShowMdiAction.EDisplayReport)
    End Sub
	
	Private Sub cmdOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpen.Click
		ShowMdi(GGlobal.EShowMdiAction.ENone)
	End Sub
	
	Private Sub UpdateContext()
        If TL.VisibleRows > 0 Then
            cmdOpen.Enabled = True
            cmdAfficher.Enabled = True
            ' Delete is enabled only when IsOpen returns Nothing, while Open and Display need just
            ' one visible row.
            cmdDelete.Enabled = IsOpen() Is Nothing
        Else
            cmdDelete.Enabled = False
            cmdOpen.Enabled = False
            cmdAfficher.Enabled = False
        End If
	End Sub
	
	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub
	
	Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
		' Success is carried in FoundIt through both the lookup and the delete, so a failure in
		' either step shows the GD error and skips the refresh.
		Dim MyReport As New GUIReport
        Dim FoundIt As Boolean
		Dim lCode As New GBasic.GBString
		
		FoundIt = True
		
		If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then
			Cursor = System.Windows.Forms.Cursors.WaitCursor
			' The report code is read from the first grid column of the current row.
			lCode.Value = TL.Columns(0).Text
            FoundIt = GGlobal.MGUIAccount.FindReport(GGlobal.UI.company.Code, GDeclaration.EReportType.ERTStockControlBook, lCode, MyReport)

            If FoundIt Then
                FoundIt = MyReport.Delete(True)
            End If

			If Not FoundIt Then
				'Error
                GUI.GErrorMessage.Display(UpgradeSupport.GDataGDGlobal_definst.GD.Error, True, "", "", Nothing)
			Else
				' The stored bookmark is updated before RefreshList reads it back to reposition
				' the grid.
				GGlobal.ChangeCurRows(CStr(EUIAccountDomain.EUIADStockControlBookList), CStr(TL.Bookmark))
				RefreshList()
			End If
			Cursor = System.Windows.Forms.Cursors.Default
		End If
		' This runs whether or not the user confirmed, so the buttons are always re-evaluated.
		UpdateContext()
	End Sub
	
	Private Sub frmStockControlBookList_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        ' ReEnter starts True and is cleared on the first activation, so the list is loaded only
        ' once and later activations return at once.
        Static ReEnter As Boolean = True
        If Not ReEnter Then
            Exit Sub
        End If
        ReEnter = False
        ' Errors during the refresh are ignored so that the cursor is still reset at the end.
        On Error Resume Next
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Me.Refresh()
        RefreshList()
        UpdateContext()

		cmdOpen.Focus()
		Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub RefreshList()
        Dim lBook As String

        MyList.Refresh()
        ' A RowCount of -1 means no count is known yet, so CountReq supplies it.
        If MyList.RowCount = -1 Then
            MyList.RowCount = CountReq()
        End If

        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, MyList.RowCount & " " & StatusMessage)

        If MyList.RowCount > 0 Then
            ' An empty stored bookmark means no saved position, so the grid starts at the first
            ' row.
            lBook = GGlobal.GetCurRows(EUIAccountDomain.EUIADStockControlBookList)
            If lBook = String.Empty Then
                TL.MoveFirst()
            Else
                On Error GoTo ErrorHandler

                ' If the stored value fails CInt or the move fails, the handler steps one row back
                ' instead; Exit Sub keeps the success path out of the handler.
                TL.MoveRelative(0, CInt(GGlobal.GetCurRows(EUIAccountDomain.EUIADStockControlBookList)))
                Exit Sub
ErrorHandler:
                TL.MovePrevious()
            End If
        End If
    End Sub
	
	Private Sub frmStockControlBookList_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        ' Dividing KeyData by &H10000 leaves only the modifier bits, so Shift is 0 when no Shift,
        ' Ctrl or Alt key is held.
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        Select Case KeyCode
            Case Keys.Delete
                If Shift = 0 And cmdDelete.Enabled = True Then
                    cmdDelete.PerformClick()
                    KeyCode = 0
                End If
        End Select
    End Sub
	
	Private Sub frmStockControlBookList_Deactivate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Deactivate
		' The row count and bookmark are saved so that RefreshList can restore the position when
		' the form is shown again.
		GGlobal.SaveCurRows(CStr(EUIAccountDomain.EUIADStockControlBookList), CShort(MyList.RowCount), CStr(TL.Bookmark))
		GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, "")
	End Sub
	
	
	Private Sub frmStockControlBookList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		MyForm.Frm = Me
		MyForm.CenterScreen()
		Cursor = System.Windows.Forms.Cursors.WaitCursor
		MyList.List = TDBGrid1
		TL = MyList.List
		MyList.MultipleSelect = False
		MyList.Req = MakeReq()
        MyList.Init(GGlobal.UI.DSN, 2, 0.3)
		
		' Columns are bound to the query fields through the same enum indexes that LoadMessage
		' uses for the captions.
		TL.Columns(ELabel.EColCode).DataField = "Code"
		TL.Columns(ELabel.EColLabel).DataField = "Label"
		
		LoadMessage()
		Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	
	Private Sub LoadMessage()
        TL.Columns(ELabel.EColCode).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBookList, CInt(ELabel.EColCode))
        TL.Columns(ELabel.EColLabel).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBookList, CInt(ELabel.EColLabel))
        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBookList, CInt(ELabel.ETitle))
        StatusMessage = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBookList, CInt(ELabel.EStatus))
        cmdOpen.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBookList, CInt(ELabel.ELOpen))
        cmdDelete.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBookList, CInt(ELabel.ELDelete))

        cmdClose.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBookList, CInt(ELabel.ELClose))
        cmdAfficher.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBookList, CInt(ELabel.EcmdAfficher))

    End Sub
	
	Private Function MakeReq() As String
		Dim sReq As String
		sReq = "SELECT Code, Label FROM Report"
		' VBtoSQLEgal supplies both the comparison and the value. CountReq uses the same filter,
		' so the two queries must stay in step or RowCount will not match the grid.
		sReq = sReq & " WHERE CompanyCode" & GGlobal.UI.company.Code.VBtoSQLEgal
        sReq = sReq & " AND RType= " & CStr(EReportType.ERTStockControlBook)

		sReq = sReq & " ORDER BY Code "
		MakeReq = sReq
	End Function
	
	Private Function CountReq() As Integer
		Dim sReq As String ' SQL request
		Dim myQuery As GBasic.GMDBResultSet
		myQuery = Nothing
		sReq = "SELECT count(*) AS Nbr "
		sReq = sReq & " FROM Report "
		sReq = sReq & " WHERE CompanyCode" & GGlobal.UI.company.Code.VBtoSQLEgal
        sReq = sReq & " AND RType= " & CStr(EReportType.ERTStockControlBook)
		' If the query fails, the count is 0, so the list is treated as empty and UpdateContext
		' disables the row buttons.
		If GGlobal.MDB.ExecuteQueryWithResult(sReq, myQuery, 0) Then
            CountReq = CInt(myQuery.rdoColumns("Nbr").Value)
			myQuery.Close()
		Else
			CountReq = 0
		End If
	End Function
	
	Private Sub frmStockControlBookList_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		' Cancel is copied and written back unchanged, so closing is never blocked here.
		Dim Cancel As Short = CShort(eventArgs.Cancel)
		
		GGlobal.SaveCurRows(CStr(EUIAccountDomain.EUIADStockControlBookList), CShort(MyList.RowCount), CStr(TL.Bookmark))
		eventArgs.Cancel = Cancel
	End Sub
	
	Private Sub frmStockControlBookList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, "")
	End Sub

    Private Sub TDBGrid1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TDBGrid1.DoubleClick
        ' Double-click opens a report only when Open is enabled, which means rows are visible.
        If cmdOpen.Enabled = True Then
            cmdOpen.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Each row or column change re-evaluates which buttons apply to the new selection.
    ''' </summary>
    Private Sub TDBGrid1_RowColChange1(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid1.RowColChange
        UpdateContext()
    End Sub
End Class
