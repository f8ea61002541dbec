' Lists the Report rows of the current company whose type is ERTRefUnitBook, showing Code and
' Label in a grid sorted by code, and lets the user open, display or delete the selected one. Load
' wires the grid wrapper to TDBGrid1, gives it the SELECT from MakeReq and sets the localized
' texts. RefreshList reloads the grid, takes the row count from CountReq when the wrapper does not
' know it, and returns to the row saved through SaveCurRows or ChangeCurRows. Deactivate and
' Closing save the row count and bookmark, and UpdateContext enables the buttons after each step
' that can change the rows.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports GUI
Imports GGlobal

Friend Class frmRefUnitBookList

    Inherits GGlobal.GAbstractFormList
    ''' <summary>
    ''' Helper bound to this form in Load, used only to center it on screen.
    ''' </summary>
    Dim MyForm As New GUI.GForm
    ''' <summary>
    ''' Grid wrapper that holds the query and the row count; RefreshList reads RowCount and
    ''' SaveCurRows stores it.
    ''' </summary>
    Private MyList As New GUI.GTDBGrid
	''' <summary>
	''' Localized text that RefreshList puts after the row count in the status bar.
	''' </summary>
	Private StatusMessage As String
	
	''' <summary>
	''' Each value is an index passed to MMessage.FindMessage, so the implicit numbering from zero
	''' must match the message table. EColCode is also used as the grid column index of the code.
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
    End Enum

    '---------------------------------------------------------------------------------------
    ' Name : cmdAfficher_Click
    '---------------------------------------------------------------------------------------
    Private Sub cmdAfficher_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAfficher.Click

        ' Same selection as cmdOpen, but with the EDisplayReport action instead of ENone.
        ShowMdi(EShowMdiAction.EDisplayReport)

    End Sub

    '---------------------------------------------------------------------------------------
    ' Name : cmdOpen_Click
    '---------------------------------------------------------------------------------------
    Private Sub cmdOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpen.Click
		
		ShowMdi(EShowMdiAction.ENone)
		
	End Sub
	
    '---------------------------------------------------------------------------------------
    ' Name : UpdateContext
    '---------------------------------------------------------------------------------------
    Private Sub UpdateContext()

        ' Every action needs a current row. Delete is also allowed only when IsOpen returns
        ' Nothing.
        If TL.VisibleRows > 0 Then
            cmdOpen.Enabled = True
            cmdAfficher.Enabled = True
            cmdDelete.Enabled = IsOpen() Is Nothing
        Else
            cmdDelete.Enabled = False
            cmdOpen.Enabled = False
            cmdAfficher.Enabled = False
        End If

    End Sub
	
    '---------------------------------------------------------------------------------------
    ' Name : cmdClose_Click
    '---------------------------------------------------------------------------------------
    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click

        Close()
		
	End Sub

    '---------------------------------------------------------------------------------------
    ' Name : cmdDelete_Click
    '---------------------------------------------------------------------------------------
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click

        Dim rptCpt As New GUIReport
        Dim RetBoolean As Boolean
        Dim Code As New GBasic.GBString

        RetBoolean = True
        ' Clears any earlier error number before FindReport and Delete run.
        CErr.Number = 0
        If GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then
            Cursor = Cursors.WaitCursor
            ' Takes the code of the current grid row, which identifies the report to delete.
            Code.Value = TL.Columns(ELabel.EColCode).Text
            RetBoolean = MGUIAccount.FindReport(UI.company.Code, EReportType.ERTRefUnitBook, Code, rptCpt)
            If RetBoolean Then
                ' Runs only when FindReport filled rptCpt. A failure at either step goes to the
                ' error display.
                RetBoolean = rptCpt.Delete(True)
            End If
            If Not RetBoolean Then
                GErrorMessage.Display(UpgradeSupport.GDataGDGlobal_definst.GD.Error, True, "", "", Nothing)
            Else
                ' Stores the current bookmark so that RefreshList repositions near the deleted row
                ' and does not jump to the top.
                ChangeCurRows(CStr(EUIAccountDomain.EUIADRefUnitBookList), CStr(TL.Bookmark))
                RefreshList()
            End If
            Cursor = Cursors.Default
        End If
        ' Runs even when the user answers No, so the buttons always match the grid.
        UpdateContext()

    End Sub

    Private Sub frmRefUnitBookList_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        ' The flag is set on the first activation and never cleared, so the refresh below runs
        ' only once per instance of the form.
        Static InProgress As Boolean = False

        If Not InProgress Then
            InProgress = True
        Else
            Exit Sub
        End If

        ' Errors in the refresh steps are ignored, so the cursor is still reset to Default at the
        ' end.
        On Error Resume Next
        Cursor = Cursors.WaitCursor
        Refresh()
        RefreshList()
        UpdateContext()
        cmdOpen.Focus()
        Cursor = Cursors.Default

    End Sub

    Private Sub RefreshList()

        MyList.Refresh()

        ' A RowCount of -1 means the wrapper has no count, so it is taken from a separate COUNT
        ' query.
        If MyList.RowCount = -1 Then
            MyList.RowCount = CountReq()
        End If
        ' For example, with 12 rows the status bar shows "12 " followed by StatusMessage.
        mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, CStr(MyList.RowCount) & " " & StatusMessage)
        If MyList.RowCount > 0 Then

            ' With no saved position the grid starts on the first row. Otherwise the saved
            ' bookmark is converted to an offset for MoveRelative.
            If GetCurRows(CStr(EUIAccountDomain.EUIADRefUnitBookList)) = String.Empty Then
                TL.MoveFirst()
            Else
                ' If moving to the saved row raises an error, for example when a delete has made
                ' it the row past the end, control jumps to MovePrevious.
                On Error GoTo MovePrevious
                TL.MoveRelative(0, CInt(GetCurRows(CStr(EUIAccountDomain.EUIADRefUnitBookList))))
            End If
        End If
        Exit Sub
MovePrevious:
        TL.MovePrevious()

    End Sub

    '---------------------------------------------------------------------------------------
    ' Name : frmRefUnitBookList_KeyDown
    '---------------------------------------------------------------------------------------
    Private Sub frmRefUnitBookList_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        ' Integer division by &H10000 keeps only the modifier bits. Shift+Delete gives 1 and plain
        ' Delete gives 0, so only an unmodified Delete triggers the button.
        Dim Shift As Short = (eventArgs.KeyData \ &H10000)

        If Shift = 0 And KeyCode = System.Windows.Forms.Keys.Delete Then 'Key_Delete
            ' Checking Enabled keeps the key from deleting when UpdateContext has disabled
            ' deletion.
            If cmdDelete.Enabled Then
                cmdDelete.PerformClick()
                KeyCode = 0
            End If
        End If

    End Sub

    '---------------------------------------------------------------------------------------
    ' Name : frmRefUnitBookList_Deactivate
    '---------------------------------------------------------------------------------------
    Private Sub frmRefUnitBookList_Deactivate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Deactivate

        ' Saves the row count and the current bookmark under this list's domain key, where
        ' RefreshList reads them back with GetCurRows. CShort fails on counts above 32767.
        SaveCurRows(CStr(EUIAccountDomain.EUIADRefUnitBookList), CShort(MyList.RowCount), CStr(TL.Bookmark))
        ' Clears the row-count text this form put in the shared status bar.
        mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, "")

    End Sub

    '---------------------------------------------------------------------------------------
    ' Name : frmRefUnitBookList_Load
    '---------------------------------------------------------------------------------------
    Private Sub frmRefUnitBookList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        MyForm.Frm = Me
        MyForm.CenterScreen()

        Cursor = Cursors.WaitCursor

        MyList.List = TDBGrid1
        ' TL gets the wrapper's grid, and the later grid calls in this form go through it.
        TL = MyList.List

        MyList.MultipleSelect = False
        ' The query must be set before Init so the wrapper has the SELECT to load.
        MyList.Req = MakeReq()

        MyList.Init(UI.DSN, 2, 0.3)

        ' These field names must match the columns selected in MakeReq.
        TL.Columns(0).DataField = "Code"
        TL.Columns(1).DataField = "Label"

        LoadMessage()

        Cursor = Cursors.Default

    End Sub

    Private Sub LoadMessage()

        ' Every caption is looked up by this list's domain and an ELabel index, so adding a text
        ' means adding both an enum value and a message.
        TL.Columns(0).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBookList, ELabel.EColCode)
        TL.Columns(1).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBookList, ELabel.EColLabel)
        Text = MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBookList, ELabel.ETitle)
        StatusMessage = MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBookList, ELabel.EStatus)
        cmdOpen.Text = MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBookList, ELabel.ELOpen)
        cmdDelete.Text = MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBookList, ELabel.ELDelete)
        cmdClose.Text = MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBookList, ELabel.ELClose)
        cmdAfficher.Text = MMessage.FindMessage(EUIAccountDomain.EUIADRefUnitBookList, ELabel.EcmdAfficher)

	End Sub

    '---------------------------------------------------------------------------------------
    ' Name : MakeReq
    '---------------------------------------------------------------------------------------
    Private Function MakeReq() As String
        Dim Req As String

        Req = "SELECT Code, Label FROM Report"
        ' The text from VBtoSQLEgal completes the CompanyCode condition for the current company.
        Req = Req & " WHERE CompanyCode " & UI.company.Code.VBtoSQLEgal
        Req = Req & " AND RType= " & EReportType.ERTRefUnitBook
        ' Sorting by Code gives a fixed order, which the saved offset in RefreshList depends on.
        Req = Req & " ORDER BY Code "

        MakeReq = Req

    End Function

    '---------------------------------------------------------------------------------------
    ' Name : CountReq
    '---------------------------------------------------------------------------------------
    Private Function CountReq() As Integer
        Dim MyRdoRes As GBasic.GMDBResultSet
        Dim MyReq As String
        Dim RetBoolean As Boolean
        Dim Nbr As Integer

        RetBoolean = True
        CErr.Number = 0

        MyRdoRes = Nothing
        MyReq = "SELECT COUNT(*) AS Nbr "
        MyReq = MyReq & " FROM Report "
        ' The filter must stay the same as in MakeReq, or the count will not match the rows shown.
        MyReq = MyReq & " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal()
        MyReq = MyReq & " AND RType= " & EReportType.ERTRefUnitBook

        ' If the query fails, the count is 0, so RefreshList shows no rows and moves nowhere.
        If MDB.ExecuteQueryWithResult(MyReq, MyRdoRes, 0) Then
            Nbr = MyRdoRes.rdoColumns("Nbr").Value
            MyRdoRes.Close()
        Else
            Nbr = 0
        End If

        CountReq = Nbr

    End Function

    '---------------------------------------------------------------------------------------
    ' Name : frmRefUnitBookList_Closing
    '---------------------------------------------------------------------------------------
    Private Sub frmRefUnitBookList_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Cancel is written back unchanged, so closing is never stopped here. The handler only
        ' saves the position.
        Dim Cancel As Short = eventArgs.Cancel

        SaveCurRows(CStr(EUIAccountDomain.EUIADRefUnitBookList), CShort(MyList.RowCount), CStr(TL.Bookmark))

        eventArgs.Cancel = Cancel

    End Sub

    '---------------------------------------------------------------------------------------
    ' Name : frmRefUnitBookList_Closed
    '---------------------------------------------------------------------------------------
    Private Sub frmRefUnitBookList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed

        ' Clears the status bar text so the row count of this list does not stay after the form
        ' closes.
        mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, "")

    End Sub

    '---------------------------------------------------------------------------------------
    ' Name : TDBGrid1_DblClick
    '---------------------------------------------------------------------------------------
    Private Sub TDBGrid1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TDBGrid1.DoubleClick

        ' Double-click does the same as Open, but only when UpdateContext has enabled it, so it
        ' does nothing on an empty grid.
        If cmdOpen.Enabled Then
            cmdOpen.PerformClick()
        End If

    End Sub

    Private Sub TDBGrid1_RowColChange1(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid1.RowColChange
        ' Whether deletion is allowed depends on the current row, so the buttons are checked again
        ' on each row or column change.
        UpdateContext()
    End Sub
End Class
