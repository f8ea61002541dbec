''' <summary>
''' Edits one line definition held in LineExp together with its ordered column entries in
''' LineExp.ColExpList. The collection is 1-based and is mirrored row by row into the 0-based XTab
''' array that is bound to the List grid, so collection item i+1 is always grid row i. Load chooses
''' between create, create-from and edit modes and fills the grid. The add, add-separator, edit,
''' delete and move handlers change the collection and XTab together, then set Modify. OK validates
''' the entries and, inside one database transaction, saves the line, deletes all of its stored
''' column entries and inserts the current ones again in list order. Closing asks for confirmation
''' while changes are unsaved.
''' </summary>
Friend Class frmLine
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' Row count of XTab. LoadGrid, AddRow and CmdDelete keep it equal to ColExpList.Count, and the
    ''' move buttons and row numbering rely on it.
    ''' </summary>
    Private nbList As Short	'number of lines in list
    ''' <summary>
    ''' Backing array for the grid. The first index is the row and the second is one of the column
    ''' constants below.
    ''' </summary>
    Private XTab As New GUI.GXArray
	
	''' <summary>
	''' Must be set by the caller before the form loads. Load reads its Code to choose the mode, and
	''' Closing releases it.
	''' </summary>
	Public LineExp As GLine
	
	''' <summary>
	''' True when LineExp had an empty code at load, meaning a new line. GCreateFrom additionally
	''' requires a non-zero TypeExp on LineExp.
	''' </summary>
	Private GCreate As Boolean
	Private GCreateFrom As Boolean
	''' <summary>
	''' Unsaved-change flag. Every edit handler sets it, and it is cleared at the end of Load and
	''' after a successful save.
	''' </summary>
	Private Modify As Boolean
	''' <summary>
	''' Permission read once at load. Every editing button and the label box are disabled without
	''' it.
	''' </summary>
	Private AllowUpd As Boolean
	
    ''' <summary>
    ''' Stays Nothing until a type is chosen in the combo. Once set, it decides which function and
    ''' operation columns are shown.
    ''' </summary>
    Private worker As GWTInterface
    ''' <summary>
    ''' Updated only in GcmbTypeExp_Change and passed to GColExp.Show so the column editor knows the
    ''' chosen type.
    ''' </summary>
    Private TypeExp As GDeclaration.EExportType = GDeclaration.EExportType.EETNone
	
	'List columns
    Private Const CNUMORDER As Short = 0
    Private Const CLATEFUNCTION As Short = 1
    Private Const COPERATION As Short = 2
    Private Const CEARLYFUNCTION As Short = 3
    Private Const CREFINFO As Short = 4
    Private Const CTRANSLATION As Short = 5
    Private Const CSORT As Short = 6
    Private Const CVALUE As Short = 7
    Private Const CFORMATCOL As Short = 8
    Private Const CSIZEMIN As Short = 9
    Private Const CSIZEMAX As Short = 10
    Private Const CCOMMENT As Short = 11
    Private Const NBCOL As Short = 12
	
    ''' <summary>
    ''' Message keys looked up in the frmLine domain. The numbers are fixed lookup ids, so the gap
    ''' between 4 and 8 is intentional and values must not be renumbered.
    ''' </summary>
    Private Enum EfrmLine
        ETitle = 0
        ECRefInfo = 1
        ECTranslation = 2
        ECOperation = 3
        ECValue = 4
        ECSizeMin = 8
        ECSizeMax = 9
        ECFormatCol = 10
        ENew = 11
        EcmdOK = 12
        EcmdAdd = 13
        EcmdDelete = 14
        EcmdCancel = 15
        EcmdAddSep = 16
        EcmdEdit = 17
        EfraIdentification = 18
        ElblCode = 19
        ElblLabel = 20
        ElblMove = 21
        EcmdAddSepToolTip = 22
        ElblTypeExp = 23
        ECSort = 24
        ELineNotValidTitle = 25
        EOperationsNotValid = 26
        EcmdPrint = 27
        ECComment = 28
    End Enum
	
    Private Sub LoadMessage()
        ' While the code is still empty, the title falls back to the generic Code message from the
        ' frmExport domain; otherwise it shows the line's own code.
        Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLine, EfrmLine.ETitle) & " - " & IIf(LineExp.Code.Value = "", GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmExport, GDeclaration.EMessage.EMCode), LineExp.Code.Value)
        fraIdentification.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLine, EfrmLine.EfraIdentification)
        lblCode.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLine, EfrmLine.ElblCode)
        lblLabel.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLine, EfrmLine.ElblLabel)
        lblMove.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLine, EfrmLine.ElblMove)
        lblTypeExp.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLine, EfrmLine.ElblTypeExp)

        cmdEdit.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLine, EfrmLine.EcmdEdit)
        cmdOK.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLine, EfrmLine.EcmdOK)
        cmdPrint.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLine, EfrmLine.EcmdPrint)
        cmdAdd.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLine, EfrmLine.EcmdAdd)
        cmdDelete.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLine, EfrmLine.EcmdDelete)
        cmdCancel.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLine, EfrmLine.EcmdCancel)
        cmdAddSep.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLine, EfrmLine.EcmdAddSep)
        ToolTip1.SetToolTip(cmdAddSep, GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLine, EfrmLine.EcmdAddSepToolTip))
		
        ' The order number and the two function columns are narrow indicator columns, so they get
        ' no caption.
        List.Columns(CNUMORDER).Caption = ""
        List.Columns(CLATEFUNCTION).Caption = ""
        List.Columns(CEARLYFUNCTION).Caption = ""
		
        List.Columns(CREFINFO).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLine, EfrmLine.ECRefInfo)
        List.Columns(CTRANSLATION).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLine, EfrmLine.ECTranslation)
        List.Columns(COPERATION).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLine, EfrmLine.ECOperation)
        List.Columns(CVALUE).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLine, EfrmLine.ECValue)
        List.Columns(CSIZEMIN).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLine, EfrmLine.ECSizeMin)
        List.Columns(CSIZEMAX).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLine, EfrmLine.ECSizeMax)
        List.Columns(CFORMATCOL).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLine, EfrmLine.ECFormatCol)
        List.Columns(CSORT).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLine, EfrmLine.ECSort)
        List.Columns(CCOMMENT).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLine, EfrmLine.ECComment)
    End Sub
	
    ''' <summary>
    ''' Prepares a new entry and opens its editor. It is appended only if the editor leaves a
    ''' non-empty CompanyCode, so cancelling the editor adds nothing.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click
        Dim colExp As New GColExp
        Dim YaGroup As Boolean
        Dim i As Short
		
        ' If any existing entry already uses the group operation, the new one starts grouped too.
        ' This matches LineIsValid, which demands all or no entries with an operation.
        For i = 1 To LineExp.ColExpList.Count
            If LineExp.ColExpList.Item(i).Operation = GDeclaration.EOperation.EOGroup Then
                colExp.Operation = GDeclaration.EOperation.EOGroup
                YaGroup = True
                Exit For
            End If
        Next 

        ' Order numbers are 1-based, so with three rows the new entry gets 4.
        colExp.NumOrder = nbList + 1
        colExp.RefInfo_Code = GDeclaration.ERefInfoCode.ERIFixedText

        colExp.Show(TypeExp)

        If colExp.CompanyCode.Value <> "" Then
            LineExp.ColExpList.Add(colExp)
            AddRow()
            Modify = True
        End If
    End Sub

    ''' <summary>
    ''' Builds a separator entry directly, without an editor. Its value and translation are copied
    ''' from the first existing separator.
    ''' </summary>
    Private Sub cmdAddSep_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddSep.Click
        Dim colExp As New GColExp
        Dim found As Boolean
        Dim Translation As New GTranslation
        Dim refInfo As New GRefInfo
        Dim SepTranslationCount As Short
        Dim YaSep As Boolean
        Dim i As Short
		
        For i = 1 To LineExp.ColExpList.Count
            If LineExp.ColExpList.Item(i).RefInfo_Code = GDeclaration.ERefInfoCode.ERISeparator Then
                colExp.Val.Value = LineExp.ColExpList.Item(i).Val.Value
                colExp.Translation_Code.Value = LineExp.ColExpList.Item(i).Translation_Code.Value
                YaSep = True
                Exit For
            Else
                ' This branch only sees entries before the first separator. Any of them with an
                ' operation makes the separator grouped.
                If LineExp.ColExpList.Item(i).Operation <> GDeclaration.EOperation.EONone Then
                    colExp.Operation = GDeclaration.EOperation.EOGroup
                End If
            End If
        Next 
		
        ' When no separator exists yet, the separator translations are counted. Exactly one is
        ' used as the translation code; with zero or several, the value becomes a single space
        ' instead, e.g. two translations give Val " ".
        If Not YaSep Then
            found = GGlobal.MTranslation.FindFirstTranslationFromRefInfo(GDeclaration.ERefInfoCode.ERISeparator, Translation)
            Do While found
                SepTranslationCount = SepTranslationCount + 1
                found = GGlobal.MTranslation.FindNextTranslationFromRefInfo(Translation)
            Loop 
            If SepTranslationCount = 1 Then
                colExp.Translation_Code.Value = Translation.Code.Value
            Else
                colExp.Val.Value = " "
            End If
        End If
		
        colExp.RefInfo = refInfo
        refInfo.Find(GDeclaration.ERefInfoCode.ERISeparator)
        colExp.CompanyCode.Value = GGlobal.GGEXPI.Company.Code.Value
        ' DataType is forced to 1 after the lookup, whatever Find loaded.
        colExp.RefInfo.DataType = 1
        colExp.RefInfo_Code = GDeclaration.ERefInfoCode.ERISeparator
		
        ' The separator is always appended at the end, after the nbList existing rows.
        colExp.NumOrder = nbList + 1
		
        LineExp.ColExpList.Add(colExp)

        AddRow()
        Modify = True
    End Sub
	
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Close()
    End Sub
	
    ''' <summary>
    ''' List.Bookmark is the 0-based grid row, so the matching collection item is i+1. The row is
    ''' redrawn only when the editor reports a change.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click
        Dim i As Short

        Cursor = System.Windows.Forms.Cursors.WaitCursor

        i = List.Bookmark

        LineExp.ColExpList.Item(i + 1).Show(TypeExp)

        If LineExp.ColExpList.Item(i + 1).Modified Then
            FillRow(i)
            List.Refresh()
            Modify = True
        End If

        Cursor = System.Windows.Forms.Cursors.Default
    End Sub
	
    ''' <summary>
    ''' When nothing was modified, ValidTransac stays True and the form simply closes with no
    ''' database work. A failed validation returns and leaves the form open.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim i As Short
		
        Dim ValidTransac As Boolean = True
		
        If Modify Then
            If Not LineIsValid() Then
                Exit Sub
            End If

            Cursor = System.Windows.Forms.Cursors.WaitCursor
            ' Everything that follows runs in one transaction, and EndTransaction receives the
            ' combined outcome of all steps.
            ValidTransac = GGlobal.MDB.BeginTransaction()

            If ValidTransac Then
                ' In create mode the code, label and type come from the controls. In edit mode
                ' only the label can change, because the code box is hidden.
                If GCreate Then
                    LineExp.CompanyCode.Value = GGlobal.GGEXPI.Company.Code.Value
                    LineExp.Code.Value = mskCode.Text
                    LineExp.Label.Value = txtLabel.Text
                    LineExp.TypeExp = CShort(GcmbTypeExp.BoundText)
                    ValidTransac = LineExp.AddNew(False)
                Else
                    LineExp.Label.Value = txtLabel.Text
                    ValidTransac = LineExp.Update(False)
                End If
            End If

            If ValidTransac Then
                ' Stored entries are replaced wholesale rather than diffed, so deletions and
                ' reorderings are persisted simply by re-inserting the list in its current order.
                ValidTransac = GGlobal.MColExp.DeleteAllColExpFromLine(LineExp, False)
            End If

            If ValidTransac Then
                For i = 1 To LineExp.ColExpList.Count
                    ' Each entry is stamped with the line code because in create mode that code
                    ' was only just read from mskCode.
                    LineExp.ColExpList.Item(i).Line_Code.Value = LineExp.Code.Value
                    ' Insertion stops at the first failure, and the false result makes
                    ' EndTransaction receive failure.
                    ValidTransac = GGlobal.MColExp.AddNew(LineExp.ColExpList.Item(i), False)
                    If Not ValidTransac Then
                        Exit For
                    End If
                Next 
            End If

            GGlobal.MDB.EndTransaction(ValidTransac)
            Cursor = System.Windows.Forms.Cursors.Default
        End If
		
        If ValidTransac Then
            ' Modify is cleared before Close so that the Closing handler does not ask for
            ' confirmation.
            Modify = False
            Close()
        Else
            ' On failure the form stays open with Modify still set.
            GUI.GErrorMessage.Display(GGlobal.GGEXPI.Error, True, "", "", Nothing)
        End If
		
    End Sub

    Private Sub List_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles List.DoubleClick
        ' Going through the enabled state means a double click respects AllowUpd and does nothing
        ' on an empty grid.
        If cmdEdit.Enabled Then
            cmdEdit_Click(cmdEdit, New System.EventArgs())
        End If
    End Sub
	
    ''' <summary>
    ''' LoadMessage reads LineExp.Code, so LineExp must already be assigned at this point.
    ''' </summary>
    Private Sub frmLine_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        loadGcmbTypeExp()
        LoadMessage()
		
        GCreate = (LineExp.Code.Value = "")
        ' CBool of the type is True for any non-zero value, so create-from means a new line whose
        ' type, and possibly entries, were prefilled by the caller.
        GCreateFrom = GCreate And CBool(LineExp.TypeExp)
		
        AllowUpd = GGlobal.GGEXPI.Cashier.Allow("SEUpdate")
		
        ' Setting the combo value here, and the label text below, can raise change handlers that
        ' set Modify, which is why Modify is reset at the end of Load.
        GcmbTypeExp.BoundText = CStr(LineExp.TypeExp)
        InitGrid()
		
        If GCreateFrom Then
            lblCodeValue.Visible = False
            LoadGrid()
        Else
            If GCreate Then
                nbList = 0
                lblCodeValue.Visible = False
                LoadGrid()
            Else
                mskCode.Visible = False
                ' Only in edit mode are the stored entries fetched before filling the grid.
                LineExp.GetAllColExp()
                LoadGrid()
                lblCodeValue.Text = LineExp.Code.Value
                txtLabel.Text = LineExp.Label.Value
            End If
        End If
		
        MinimumSize = Size 'need to minimum size with true grid rightSplit
		
		' Opening the form must not count as a change, otherwise Closing would ask for
		' confirmation.
		Modify = False
	End Sub
	
    ''' <summary>
    ''' Sets fixed widths and builds value lists with Translate on, so the numeric codes stored in
    ''' XTab are displayed as their messages.
    ''' </summary>
    Private Sub InitGrid()
        
        Dim messageMsg As New GBasic.GMessage
        Dim itm As C1.Win.C1TrueDBGrid.ValueItem
        Dim found As Boolean
        Dim vals As C1.Win.C1TrueDBGrid.ValueItems

		GUI.GTDBGrid.SetFlatStyle(List)
		
        ' The comment column is the last; with ExtendRightColumn it fills the remaining width.
        List.Splits(0).DisplayColumns(CCOMMENT).AllowSizing = False
        
        ' FetchStyle on the order column makes the grid raise FetchCellStyle for that column only.
        List.Splits(0).DisplayColumns(CNUMORDER).FetchStyle = True
        List.Splits(0).DisplayColumns(CNUMORDER).Width = 20
        List.Splits(0).DisplayColumns(CLATEFUNCTION).Width = 43
        List.Splits(0).DisplayColumns(CEARLYFUNCTION).Width = 13

        List.Splits(0).DisplayColumns(CREFINFO).Width = 173
        List.Splits(0).DisplayColumns(CTRANSLATION).Width = 73
        List.Splits(0).DisplayColumns(COPERATION).Width = 97
        List.Splits(0).DisplayColumns(CVALUE).Width = 93
        List.Splits(0).DisplayColumns(CSIZEMIN).Width = 63
        List.Splits(0).DisplayColumns(CSIZEMAX).Width = 63
        List.Splits(0).DisplayColumns(CFORMATCOL).Width = 80
        List.Splits(0).DisplayColumns(CSORT).Width = 83
		
        vals = List.Columns(CREFINFO).ValueItems
        vals.Translate = True
        found = (GGlobal.MMessage.FindFirstMessage(GDeclaration.EGGEXPDomain.EGGEXPDRefInfo, messageMsg))
        Do While found
            itm = New C1.Win.C1TrueDBGrid.ValueItem
            itm.Value = messageMsg.Code
            itm.DisplayValue = messageMsg.Message
            vals.Values.Add(itm)
            found = GGlobal.MMessage.FindNextMessage(messageMsg)
        Loop
        ' The reference column gets a blank item for -1, appended after the message items.
        itm = New C1.Win.C1TrueDBGrid.ValueItem
        itm.Value = -1
        itm.DisplayValue = ""
        vals.Values.Add(itm)
		
        vals = Nothing
		
        vals = List.Columns(COPERATION).ValueItems
        vals.Translate = True
        ' The operation, function and sort columns each start with a blank item for 0, so an unset
        ' code shows empty.
        itm = New C1.Win.C1TrueDBGrid.ValueItem
        itm.Value = 0
        itm.DisplayValue = ""
        vals.Values.Add(itm)
        found = (GGlobal.MMessage.FindFirstMessage(GDeclaration.EGGEXPDomain.EGGEXPDOperation, messageMsg))
        Do While found
            itm = New C1.Win.C1TrueDBGrid.ValueItem
            itm.Value = messageMsg.Code
            itm.DisplayValue = messageMsg.Message
            vals.Values.Add(itm)
            found = GGlobal.MMessage.FindNextMessage(messageMsg)
        Loop
        vals = Nothing
		
        vals = List.Columns(CLATEFUNCTION).ValueItems
        vals.Translate = True
        itm = New C1.Win.C1TrueDBGrid.ValueItem
        itm.Value = 0
        itm.DisplayValue = ""
        vals.Values.Add(itm)
        found = (GGlobal.MMessage.FindFirstMessage(GDeclaration.EGGEXPDomain.EGGEXPDLateFunction, messageMsg))
        Do While found
            itm = New C1.Win.C1TrueDBGrid.ValueItem
            itm.Value = messageMsg.Code
            itm.DisplayValue = messageMsg.Message
            vals.Values.Add(itm)
            found = GGlobal.MMessage.FindNextMessage(messageMsg)
        Loop
        vals = Nothing
		
		vals = List.Columns(CEARLYFUNCTION).ValueItems
		vals.Translate = True
		itm = New C1.Win.C1TrueDBGrid.ValueItem
		itm.Value = 0
		itm.DisplayValue = ""
		vals.Values.Add(itm)
		found = (GGlobal.MMessage.FindFirstMessage(GDeclaration.EGGEXPDomain.EGGEXPDEarlyFunction, messageMsg))
		Do While found
			itm = New C1.Win.C1TrueDBGrid.ValueItem
			itm.Value = messageMsg.Code
			itm.DisplayValue = messageMsg.Message
			vals.Values.Add(itm)
			found = GGlobal.MMessage.FindNextMessage(messageMsg)
		Loop 
		vals = Nothing

		vals = List.Columns(CSORT).ValueItems
		vals.Translate = True
		itm = New C1.Win.C1TrueDBGrid.ValueItem
		itm.Value = 0
		itm.DisplayValue = ""
		vals.Values.Add(itm)
		found = (GGlobal.MMessage.FindFirstMessage(GDeclaration.EGGEXPDomain.EGGEXPDSort, messageMsg)) 
		Do While found
			itm = New C1.Win.C1TrueDBGrid.ValueItem
			itm.Value = messageMsg.Code
			itm.DisplayValue = messageMsg.Message
			vals.Values.Add(itm)
			found = GGlobal.MMessage.FindNextMessage(messageMsg)
		Loop
		vals = Nothing

    End Sub
	
    ''' <summary>
    ''' Sizes XTab to the collection count, fills row i from item i+1, then binds the array to the
    ''' grid.
    ''' </summary>
    Private Sub LoadGrid()
        Dim i As Short
        nbList = LineExp.ColExpList.Count
        XTab.Redim(0, nbList - 1, 0, NBCOL - 1)

        For i = 1 To LineExp.ColExpList.Count
            FillRow(i - 1)
        Next

        XTab.BindToGrid(List)
    End Sub
	
    ''' <summary>
    ''' Fills one grid row from collection item i+1. Codes are stored as Long to match the value
    ''' lists' item values.
    ''' </summary>
    Private Sub FillRow(ByRef i As Short)

        ' The order number is formatted to two digits, e.g. 7 becomes "07".
        XTab.Value(i, CNUMORDER) = LineExp.ColExpList.Item(i + 1).NumOrder.ToString("00")
        XTab.Value(i, CLATEFUNCTION) = CLng(LineExp.ColExpList.Item(i + 1).LateFunction)
        XTab.Value(i, CEARLYFUNCTION) = CLng(LineExp.ColExpList.Item(i + 1).EarlyFunction)

        XTab.Value(i, CREFINFO) = CLng(LineExp.ColExpList.Item(i + 1).RefInfo_Code)

        XTab.Value(i, CTRANSLATION) = LineExp.ColExpList.Item(i + 1).Translation_Code.Value

        XTab.Value(i, COPERATION) = CLng(LineExp.ColExpList.Item(i + 1).Operation)

        XTab.Value(i, CSORT) = CLng(LineExp.ColExpList.Item(i + 1).Sort)

        XTab.Value(i, CVALUE) = GGlobal.CrlfToVB(LineExp.ColExpList.Item(i + 1).Val.Value)

        ' A size of zero is shown as an empty cell rather than "0".
        XTab.Value(i, CSIZEMIN) = FilterZero(LineExp.ColExpList.Item(i + 1).SizeMin)
        XTab.Value(i, CSIZEMAX) = FilterZero(LineExp.ColExpList.Item(i + 1).SizeMax)

        XTab.Value(i, CFORMATCOL) = LineExp.ColExpList.Item(i + 1).FormatCol.Value
        XTab.Value(i, CCOMMENT) = LineExp.ColExpList.Item(i + 1).Comment.Value
    End Sub
	
    ''' <summary>
    ''' Returns an empty string for 0 and the number as text otherwise, e.g. 15 gives "15".
    ''' </summary>
    Private Function FilterZero(ByRef Val_Renamed As Integer) As String
        FilterZero = IIf(Val_Renamed = 0, "", CStr(Val_Renamed))
    End Function
	
    ''' <summary>
    ''' Swaps two adjacent rows; both callers pass lineB = lineA + 1. Both XTab and the collection
    ''' are updated, along with the entries' order numbers.
    ''' </summary>
    Private Sub Permut(ByRef lineA As Short, ByRef lineB As Short)
        Dim temp As String
        Dim j As Short
		
        For j = CNUMORDER To CCOMMENT
            ' Column 0 is skipped, so the displayed order numbers stay in place while the rest of
            ' the row moves.
            If (j) Then
                temp = XTab.Value(lineA, j)
                XTab.Value(lineA, j) = XTab.Value(lineB, j)
                XTab.Value(lineB, j) = temp
            End If
        Next
		
        ' The entry moving down from lineA takes number lineB+1 and the other takes lineA+1. E.g.
        ' lineA=2 swaps items 3 and 4, giving them numbers 4 and 3.
        LineExp.ColExpList.Item(lineA + 1).NumOrder = lineB + 1
        LineExp.ColExpList.Item(lineB + 1).NumOrder = lineA + 1
		
        Dim ColExp As GColExp

        ColExp = LineExp.ColExpList.Item(lineB + 1)
        ' Item lineB+1 is removed and reinserted before position lineA+1, which completes the swap
        ' in the collection.
        LineExp.ColExpList.Remove(lineB + 1)
        LineExp.ColExpList.Add(ColExp, , lineA + 1)
    End Sub
	
    ''' <summary>
    ''' Moves the selected row down, and the selection follows it. UpdateContext disables this
    ''' button on the last row.
    ''' </summary>
    Private Sub cmdDown_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDown.Click
        Dim lineA As Short
        Dim Lineb As Short
        lineA = List.Bookmark
        Lineb = lineA + 1
        Permut(lineA, Lineb)
        List.Bookmark = lineA + 1
        List.Refresh()
        Modify = True
    End Sub
	
    Private Sub cmdUp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUp.Click
        Dim lineA As Short
        Dim Lineb As Short
        lineA = List.Bookmark
        Lineb = lineA - 1
        ' The arguments are passed as (row above, current row) so that Permut's lineB = lineA + 1
        ' still holds.
        Permut(Lineb, lineA)
        List.Bookmark = lineA - 1
        List.Refresh()
        Modify = True
    End Sub
	
    Private Sub CmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        ' Any runtime error jumps to L0 and ends the handler without a message, possibly after
        ' only some of the steps have run.
        On Error GoTo L0
        Dim i As Short
        Dim position As Short

        position = List.Bookmark

        nbList = nbList - 1
        ' The pending grid edit is committed only when at least one row remains.
        If (nbList) Then List.Update()

        LineExp.ColExpList.Remove(position + 1)
        XTab.Delete(1, position)

        ' Entries after the removed one are renumbered to their new positions and their rows
        ' refilled. E.g. with five rows and row 1 deleted, items 2 to 4 get numbers 2, 3 and 4.
        For i = position + 1 To nbList
            LineExp.ColExpList.Item(i).NumOrder = i
            FillRow(i - 1)
        Next 
        ' The selection moves to the previous row, or stays on row 0 when the first row was
        ' deleted. With no rows left it is not touched.
        If nbList > 0 Then
            If position > 0 Then
                List.Bookmark = position - 1
            Else
                List.Bookmark = 0
            End If
        End If
        List.Refresh()
        UpdateContext()
        Modify = True
        Exit Sub
L0: 
    End Sub
	
    ''' <summary>
    ''' Must be called after the entry has been appended to the collection, because FillRow reads
    ''' item nbList.
    ''' </summary>
    Private Sub AddRow()
        nbList = nbList + 1
		
        ' The first row re-dimensions XTab to a single row; later rows are inserted at the end.
        If Not (nbList = 1) Then
            List.Update()
            XTab.Insert(1, nbList - 1)
        Else
            XTab.Redim(0, nbList - 1, 0, NBCOL - 1)
        End If
        FillRow(nbList - 1)
        List.Bookmark = nbList - 1
        List.Refresh()
        UpdateContext()
    End Sub
	
    Private Sub loadGcmbTypeExp()
        GcmbTypeExp.DatabaseName = GGlobal.GGEXPI.MMessage.Source
        GcmbTypeExp.Language = GBasicGBGlobal_definst.GB.Language
        GcmbTypeExp.OrderBy = "Label ASC"

		' Types in the list from GetForbiddenTypeExpList are excluded through a NOT IN filter on
		' the combo's codes.
		GcmbTypeExp.CodeLimit = "Code NOT IN (" & GGlobal.MTableExp.GetForbiddenTypeExpList(True) & ")"

		GcmbTypeExp.Domain = GDeclaration.EDomain.EDTableExp
	End Sub
	
    Private Sub List_RowColChange(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles List.RowColChange
        UpdateContext()
    End Sub
	
    ''' <summary>
    ''' Recomputes which buttons are enabled. OK needs a code and a type in create mode, a non-empty
    ''' label, and AllowUpd.
    ''' </summary>
    Private Sub UpdateContext()
        Dim OK As Boolean
        OK = True
        OK = OK And GUIGUIGlobal_definst.GU.IsFieldValid(Not (GCreate And mskCode.Text = ""), lblCode)
        OK = OK And GUIGUIGlobal_definst.GU.IsFieldValid((txtLabel.Text <> ""), lblLabel)
        OK = OK And GUIGUIGlobal_definst.GU.IsFieldValid(Not (GCreate And GcmbTypeExp.BoundText = ""), lblTypeExp)
        cmdOK.Enabled = OK And AllowUpd

        ' The bookmark can be DBNull when there is no current row. The move buttons are then left
        ' as they were.
        If Not IsDBNull(List.Bookmark) Then
            cmdUp.Enabled = (List.Bookmark > 0) And AllowUpd
            cmdDown.Enabled = (List.Bookmark < (nbList - 1)) And AllowUpd
        End If
		
        cmdEdit.Enabled = (List.VisibleRows > 0) And AllowUpd
        cmdDelete.Enabled = (List.VisibleRows > 0) And AllowUpd
        cmdAdd.Enabled = (Not GCreate Or GcmbTypeExp.BoundText <> "") And AllowUpd
        cmdAddSep.Enabled = cmdAdd.Enabled
		
        ' The type can be changed only for a plain new line whose grid is still empty, so it locks
        ' once entries exist.
        GcmbTypeExp.GEnabled = GCreate And Not GCreateFrom And List.VisibleRows = 0

        ' Without a worker, that is before any type is chosen, column visibility stays unchanged.
        If Not worker Is Nothing Then
            List.Splits(0).DisplayColumns(CLATEFUNCTION).Visible = worker.IsLateFunctionAllowed(TypeExp)
			List.Splits(0).DisplayColumns(CEARLYFUNCTION).Visible = worker.IsEarlyFunctionAllowed(TypeExp)
			List.Splits(0).DisplayColumns(COPERATION).Visible = worker.IsOperationAllowed(TypeExp)
        End If
		
        txtLabel.Enabled = AllowUpd
    End Sub

    ''' <summary>
    ''' Colours each row. Entries whose Visible is false are grey, separator rows are light blue,
    ''' and all others are white.
    ''' </summary>
    Private Sub List_FetchRowStyleEvent(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles List.FetchRowStyle
        Dim nbEle As Short
        nbEle = eventArgs.Row

        If LineExp.ColExpList.Item((nbEle + 1)).Visible.Value Then
            If XTab.Value(nbEle, CREFINFO) = GDeclaration.ERefInfoCode.ERISeparator Then
                eventArgs.CellStyle.ForeColor = System.Drawing.Color.Black
                eventArgs.CellStyle.BackColor = System.Drawing.Color.FromArgb(208, 239, 255)
            Else
                eventArgs.CellStyle.ForeColor = System.Drawing.Color.Black
                eventArgs.CellStyle.BackColor = System.Drawing.Color.White
            End If
        Else
            'forbidden cells
            eventArgs.CellStyle.ForeColor = System.Drawing.Color.FromArgb(128, 128, 128)
            eventArgs.CellStyle.BackColor = System.Drawing.Color.FromArgb(212, 208, 200)
        End If
    End Sub

    ''' <summary>
    ''' Only the order column raises this event, because of FetchStyle in InitGrid, so it takes the
    ''' control background like a row header.
    ''' </summary>
    Private Sub List_FetchCellStyle(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles List.FetchCellStyle
        eventArgs.CellStyle.ForeColor = System.Drawing.Color.Black
        eventArgs.CellStyle.BackColor = System.Drawing.SystemColors.Control
    End Sub

    Private Sub mskCode_Change(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mskCode.Change
        UpdateContext()
        Modify = True
    End Sub
	
    Private Sub txtLabel_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtLabel.TextChanged
        UpdateContext()
        Modify = True
    End Sub
	
    Private Sub GcmbTypeExp_Change(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles GcmbTypeExp.Change
        ' An empty selection is ignored, so TypeExp and the worker keep their previous values.
        If GcmbTypeExp.BoundText <> "" Then
            TypeExp = CShort(GcmbTypeExp.BoundText)
            GGlobal.GetWorker(TypeExp, worker)
            UpdateContext()
            Modify = True
        End If
    End Sub

    ''' <summary>
    ''' Requires that either every entry has an operation or none has. The first entry sets the
    ''' pattern: [group, group, none] fails at entry 3, [none, group] fails at entry 2, and an empty
    ''' list passes.
    ''' </summary>
    Private Function LineIsValid() As Boolean
        Dim nbCol As Short
        Dim firstCol As Boolean
        Dim valid As Boolean
        If nbList > 0 Then
            valid = True
            firstCol = True
            Dim group As Boolean

            For nbCol = 1 To LineExp.ColExpList.Count
                group = LineExp.ColExpList.Item(nbCol).Operation <> GDeclaration.EOperation.EONone
                ' When the first entry is grouped, firstCol stays True and valid becomes False, so
                ' a later ungrouped entry fails. When the first is ungrouped, valid stays True, so
                ' a later grouped entry fails.
                If nbCol > 1 And ((firstCol And Not group) Or (valid And group)) Then
                    GUI.GMessageBox.Exclamation(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLine, EfrmLine.EOperationsNotValid), GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmLine, EfrmLine.ELineNotValidTitle))
                    LineIsValid = False
                    Exit Function
                Else
                    If firstCol Then
                        firstCol = group
                    End If
                    If valid Then
                        valid = Not group
                    End If
                End If
            Next 
        End If

        LineIsValid = True
    End Function
	
    Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrint.Click
        Dim result As Boolean
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        ' On failure the global error is displayed.
        result = GGlobal.MLine.PrintReport(LineExp)
        Cursor = System.Windows.Forms.Cursors.Default
        If Not result Then
            GUI.GErrorMessage.Display(GGlobal.GGEXPI.Error, True, "", "", Nothing)
        End If
    End Sub
	
    Private Sub frmLine_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' With unsaved changes and update rights, the user is asked for confirmation; answering No
        ' cancels the close and keeps the form open.
        If Modify And AllowUpd Then
            If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.ETValidation) = MsgBoxResult.No Then
                e.Cancel = True
                Exit Sub
            End If
        End If
        ' Errors while releasing references and closing the combo connection are ignored so that
        ' the close always completes.
        On Error Resume Next
        LineExp = Nothing
        XTab = Nothing

        GcmbTypeExp.GConnectClose()
    End Sub
End Class
