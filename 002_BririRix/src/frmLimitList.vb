Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports C1.Win.C1TrueDBGrid
Friend Class frmLimitList
	Inherits System.Windows.Forms.Form
	
	' ** Frame and Grid listing Type
	
	Public GSelect As Boolean
	'To store code selected when in Selection mode
	Public CodeSelected As GBasic.GBString

	Private Enum EfrmLimitList
		ETitle = 0
		EcmdOpen = 1
		EcmdNew = 2
		EcmdDelete = 3
		EcmdClose = 4
		EcmdSelect = 5
		ECCode = 6
		ECLabel = 7
        
	End Enum

	Dim MyList As New GUI.GTDBGrid ' the list management class
	Dim TL As C1TrueDBGrid ' the grid
	
	' ** Columns' list 
	Const CCODE As Short = 0
	Const CLABEL As Short = 1
	Const NBCOL As Short = 2
	
	' ** Sort infos 
	Dim ColOrder As Short ' index of the column used to sort the list
	Dim DescOrder As Boolean ' is the list order descended (True) or ascended (False)
	
	' ** Current Row 
	Dim CurRow As String ' Bookmark of the current Row
	
	' ** Security 
	Dim AllowUpd As Boolean ' EModify_Action
	

	Private Sub LoadMessage()

		Me.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimitList, EfrmLimitList.ETitle)

		' Message numbers in group 20 are the enum values, e.g. 5 for Select and 1 for Open.
		cmdOpen.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimitList, CInt(IIf(GSelect, EfrmLimitList.EcmdSelect, EfrmLimitList.EcmdOpen))) ' Open; Select
		cmdNew.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimitList, EfrmLimitList.EcmdNew) ' New
		cmdDelete.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimitList, EfrmLimitList.EcmdDelete) ' Delete
		cmdClose.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimitList, EfrmLimitList.EcmdClose) ' Close

		TDBGrid1.Columns(CCODE).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimitList, EfrmLimitList.ECCode)
		TDBGrid1.Columns(CLABEL).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLimitList, EfrmLimitList.ECLabel)

	End Sub


	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub

	Private Sub CmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
		Dim MyLimit As GLimit
		Dim DelOK As Boolean
		Dim MyCode As GBasic.GBString
		Dim Ind As Integer

        MyLimit = New GLimit
		MyCode = New GBasic.GBString

		DelOK = True
		
		If GUI.GMessageBox.Display() = MsgBoxResult.Yes Then
			
			Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
			
			' The loop stops at the first failure, and rows deleted before it stay deleted.
			For	Each Ind In MyList.SelBookmarks
				MyCode.Value = TL.Columns(CCODE).CellText(Ind) 'Needed with multi-selection
				
				DelOK = MyLimit.Find(GGlobal.GGEXPI.Company.Code, MyCode)
				If DelOK Then
					' When IsDeleteValid refuses, DelOK stays True from Find, so that row is
					' skipped without any error.
					If GGlobal.MLimit.IsDeleteValid(MyLimit) Then
                        DelOK = MyLimit.Delete(True)
					End If
				End If
				If Not DelOK Then Exit For
			Next Ind
			If Not DelOK Then GUI.GErrorMessage.Display(UpgradeSupport.GDataGDGlobal_definst.GD.Error, True, "", "", Nothing)
			
			Me.RefreshList()
			
			Me.Cursor = System.Windows.Forms.Cursors.Default
		End If
		' This runs even when the user declines, so the buttons always match the current
		' selection.
		Me.UpdateContext()
	End Sub

	' This method allows to create a new limit
	Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
		Dim MyLimit As GLimit

		MyLimit = New GLimit

		Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

		MyLimit.Show((Me))
		
		' The limit starts out empty, so a non-empty code after Show means a record was saved.
		If MyLimit.Code.Value <> "" Then 'It means we have created a new Limit
			
			MyList.Refresh()
			
			' ** search the new row then set the current bookmark on it
			TL.MoveFirst()
			Do While True
				' The scan stops past the last visible row, so if the new code is not listed
				' CurRow keeps its previous bookmark.
				If TL.Row > TL.VisibleRows Then Exit Do
				' The cell text is trimmed before comparing, because the code is matched against
				' the grid's display text.
				If Trim(TL.Columns(CCODE).CellText(TL.Bookmark)) = MyLimit.Code.Value Then
					CurRow = CStr(TL.Bookmark)
					Exit Do
				End If
				TL.MoveNext()
			Loop 
            RefreshList()
			UpdateContext()
		End If
		
		Me.Cursor = System.Windows.Forms.Cursors.Default
	End Sub

	' This method allows to open an existing limit
	Private Sub cmdOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpen.Click
		Dim Res As Boolean
		Dim MyLimit As GLimit
		Dim MyCode As GBasic.GBString

        MyLimit = New GLimit
		MyCode = New GBasic.GBString

		If GSelect Then 
			If TL.VisibleRows > 0 Then
				' CodeSelected must be set by the caller before the form opens, because only its
				' Value is assigned here.
				CodeSelected.Value = TL.Columns(CCODE).Text
				Me.Close()
			End If
		Else
			Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

			MyCode.Value = TL.Columns(CCODE).Text
			
			Res = MyLimit.Find(GGlobal.GGEXPI.Company.Code, MyCode)

			If Res Then
				MyLimit.Show((Me))
			End If

			RefreshList()
			UpdateContext()

			Me.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub

	' Displays the list of Limit
	Private Sub frmLimitList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        AllowUpd = GGlobal.GGEXPI.Cashier.Allow("SEUpdate")

		InitGrid()
		' ** setup the message of the fields
		LoadMessage()
        Me.Refresh()

        RefreshList()
		
		' Initialize buttons status
		UpdateContext()
		' The window can grow from its designed size but not shrink below it.
		MinimumSize = Size
		
		Me.Cursor = System.Windows.Forms.Cursors.Default
	End Sub


	Public Function MakeReq() As String
		
		MakeReq = "SELECT Code, Label"
		
		MakeReq = MakeReq & " FROM Limit"
		' The text from VBtoSQLEgal follows CompanyCode directly, so it must include the
		' comparison operator.
		MakeReq = MakeReq & " WHERE CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal()
		
        MakeReq = MakeReq & " ORDER BY "
		' Only the Label column sorts by Label. Every other index, including CCODE, sorts by Code.
		Select Case ColOrder
			Case CLABEL
				MakeReq = MakeReq & "Label"
			Case Else
				MakeReq = MakeReq & "Code"
		End Select
		MakeReq = MakeReq & CStr(IIf(DescOrder, " DESC", " ASC"))
		
	End Function

    Private Sub RefreshList()

        On Error Resume Next
        MyList.Refresh()
        If MyList.RowCount = -1 Then GUI.GErrorMessage.Display(GGlobal.GGEXPI.Error, True, "", "", Nothing)

        If TL.VisibleRows = 1 Then
            TDBGrid1.MoveFirst()
        Else
            ' With On Error Resume Next, a CurRow that is empty or no longer a valid bookmark
            ' raises nothing and the grid stays where the refresh left it.
            TDBGrid1.MoveRelative(0, CInt(CurRow))
        End If

    End Sub

	Private Sub frmLimitList_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		' Resetting this means a reused instance opens in normal mode unless the caller sets
		' GSelect again.
		GSelect = False
	End Sub

	Private Sub UpdateContext()
		
		' Delete is never offered in selection mode.
		cmdDelete.Enabled = (TL.VisibleRows > 0) And AllowUpd And Not GSelect
		cmdNew.Enabled = AllowUpd
        ' Open is allowed only when at most one row is selected.
        cmdOpen.Enabled = (TL.VisibleRows > 0) And (MyList.SelBookmarks.Count < 2)
    End Sub

    ' Cell is edited
    Private Sub TDBGrid1_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TDBGrid1.DoubleClick

        If cmdOpen.Enabled Then
            cmdOpen_Click(cmdOpen, New System.EventArgs())
        End If

    End Sub

    ' User Changed the Sort Order 
    Private Sub TDBGrid1_HeadClick(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.ColEventArgs) Handles TDBGrid1.HeadClick
        Me.Cursor = Cursors.WaitCursor

        ' This compares against the previous ColOrder, so it must run before ColOrder is
        ' overwritten. Clicking the same header flips the direction, and a new column always
        ' starts ascending.
        If eventArgs.ColIndex = ColOrder Then
            DescOrder = Not DescOrder
        Else
            DescOrder = False
        End If

        ColOrder = CShort(eventArgs.ColIndex)
        ' The query must be rebuilt before the refresh, since MakeReq reads ColOrder and
        ' DescOrder.
        MyList.Req = MakeReq()
        RefreshList()

        Me.Cursor = Cursors.Default
    End Sub

    Private Sub TDBGrid1_RowColChange(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles TDBGrid1.RowColChange
        ' Clear selection needed here due to behavior with property AllowRowSelect
        ' when selections are made thru code (I don't like it either but that's the way it is)
        If MyList.SelBookmarks.Count < MyList.RowCount() Then
            MyList.SelBookmarks.Add(TL.Bookmark)
        End If

        CurRow = CStr(TDBGrid1.Bookmark)
        UpdateContext()
    End Sub

    Private Sub TDBGrid1_SelChange(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.CancelEventArgs) Handles TDBGrid1.SelChange
        'This method is invoked when selection changed (using SHIFT CTRL/Z)
        UpdateContext()
    End Sub

    '======================== SMALL SUB AND FUNCTIONS ===============

    'Initialize the Grid
    Private Sub InitGrid()

        MyList.List = TDBGrid1
        TL = MyList.List
        MyList.Req = MakeReq()
		MyList.Init((GGlobal.GGEXPI.DSN), NBCOL, 0.3)

		TL.RecordSelectors = True		'Add little arrow to the img
		TL.AllowRowSelect = True
		TL.Splits.Item(0).DisplayColumns(CLABEL).AllowSizing = False
		TL.Columns(CCODE).DataField = "Code"
		TL.Columns(CLABEL).DataField = "Label"

        TDBGrid1.Splits(0).DisplayColumns(CCODE).Width = 53
        TDBGrid1.Splits(0).DisplayColumns(CLABEL).Width = 267


    End Sub
End Class
