' Stores, reads and runs export line definitions. The CRUD methods write the Line table,
' optionally inside their own transaction, and Find loads one row into a GLine. Running a line
' takes several steps. CreateTmpTable shapes a Tmp table with one column per column expression,
' and CreateSortTable shapes a Sort table. Run aggregates Tmp through MakeQueryRun and either
' writes formatted text lines to BatchFile or, when MExport.GroupTableExp is set, stores typed
' rows in Sort, which WriteFileFromSort then reads back in sort order to write the file. Running
' line numbers kept in MBatch, MTableExp and MExport advance once per written file line and feed
' the running-line-number columns.
Imports GBasic
Imports GUI
Imports GData
Imports GDeclaration
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Friend Class GMLine

	'Error
	'EEmptyZoneNotAllowed : field is empty but EmptyZoneAllowed set to false
	Private Enum EGMLine
		ELineNotFound
		EFieldNotValid
		EEmptyZoneNotAllowed
	End Enum
	
	''' <summary>
	''' Each value is both the message id of a report header in category EMCReports and, plus one,
	''' its formula slot in PrintReport, because slot 1 is kept for the company formula.
	''' </summary>
	Private Enum EReportLine
		EFRHNow
		EFRHRefInfoLabel
		EFRHTranslation
		EFRHOperation
		EFRHSort
		EFRHValue
		EFRHFormatCol
		EFRHSizeMin
		EFRHSizeMax
		EFRHComment
	End Enum
	
	''' <summary>
	''' Key written as the first Sort column; Run adds one before each result row and nothing in
	''' this class resets it, so rows stay distinct across several Run calls (5 rows then 3 rows
	''' give keys 1 to 8).
	''' </summary>
	Public InternalRef As Integer
	
	Public Function AddNew(ByVal Line As GLine, ByVal GCommit As Boolean) As Boolean
		Dim SQLOk As Boolean
		Dim Requete As String
		
		' With GCommit False the caller owns the transaction and this insert succeeds or fails
		' with it; with True the insert gets its own transaction, whose outcome is handed to
		' EndTransaction.
		SQLOk = True
		
		If GCommit Then
			SQLOk = MDB.BeginTransaction
		End If
		If SQLOk Then
			Requete = "INSERT INTO Line (CompanyCode,Code,Label,TypeExp)"
			' Values follow the order of the column list; TypeExp is written as a bare number.
			Requete = Requete & "VALUES (" & Line.CompanyCode.VBtoSQL
			Requete = Requete & "," & Line.Code.VBtoSQL
			Requete = Requete & "," & Line.Label.VBtoSQL
			Requete = Requete & "," & CStr(Line.TypeExp)
			Requete = Requete & ")"
			SQLOk = MDB.ExecuteQuery(Requete)
		End If
		If GCommit Then
			MDB.EndTransaction(SQLOk)
		End If
		AddNew = SQLOk
	End Function
	
	Public Function IsDeleteValid(ByVal Line As GLine) As Boolean
		Dim SQLOk As Boolean
		Dim UsedBy As Collection
		Dim DeleteList As GDeleteList
		Dim TableExp As GTableExp
		Dim Batch As GBatch
		
		UsedBy = New Collection
		DeleteList = New GDeleteList
		TableExp = New GTableExp
		Batch = New GBatch
		' Starts true, so a line that no table expression or batch uses can be deleted without
		' asking the user.
		IsDeleteValid = True
		
		SQLOk = MTableExp.FindFirstTableExpUsingLine(Line, TableExp)
		While SQLOk
			' Each referencing table expression adds one readable entry (object name, code, label)
			' to the list shown in the dialog.
			UsedBy.Add(MMessage.FindMessage(EMessageCategory.EMCCommon, EObjectName.EONTableExp) & " " & TableExp.Code.Value & " " & TableExp.Label.Value, Nothing, Nothing, Nothing)
			SQLOk = MTableExp.FindNextTableExpUsingLine(TableExp)
		End While
		SQLOk = MBatch.FindFirstBatchUsingLine(Line, Batch)
		While SQLOk
			UsedBy.Add(MMessage.FindMessage(EMessageCategory.EMCCommon, EObjectName.EONBatch) & " " & Batch.Code.Value & " " & Batch.Label.Value, Nothing, Nothing, Nothing)
			SQLOk = MBatch.FindNextBatchUsingLine(Batch)
		End While
		' The delete list is shown only when something uses the line; the result is then true only
		' when the user confirms with OK.
		If UsedBy.Count > 0 Then
			DeleteList.EnableDelete = True
			DeleteList.ObjectCode = Line.Code.Value
			IsDeleteValid = (UpgradeSupport.GUIGUIGlobal_definst.GU.ShowDeleteList(DeleteList, UsedBy) = System.Windows.Forms.DialogResult.OK)
		End If
	End Function
	
	Public Function Delete(ByVal Line As GLine, ByVal GCommit As Boolean) As Boolean
		Dim SQLOk As Boolean
		Dim Requete As String
		
		SQLOk = True
		
		' Dependents are handled first, each with GCommit False so they join this transaction (or
		' the caller's); a failure at any step skips the remaining steps and the failure is passed
		' to EndTransaction.
		If GCommit Then
			SQLOk = MDB.BeginTransaction
		End If
		If SQLOk Then
			' Column expressions are deleted, but table expressions and batches are only unlinked,
			' so they survive without this line.
			SQLOk = MColExp.DeleteAllColExpFromLine(Line, False)
		End If
		If SQLOk Then
			SQLOk = MTableExp.UnlinkAllTableExpFromLine(Line, False)
		End If
		If SQLOk Then
			SQLOk = MBatch.UnlinkAllBatchFromLine(Line, False)
		End If
		If SQLOk Then
			' The row is identified by the pair Code plus CompanyCode, the same pair Find and
			' Update use.
			Requete = "DELETE FROM Line WHERE Code" & Line.Code.VBtoSQLEgal
			Requete = Requete & " AND CompanyCode" & Line.CompanyCode.VBtoSQLEgal
			SQLOk = MDB.ExecuteQuery(Requete)
		End If
		If GCommit Then
			MDB.EndTransaction(SQLOk)
		End If
		Delete = SQLOk
	End Function
	
	Public Function Update(ByVal Line As GLine, ByVal GCommit As Boolean) As Boolean
		Dim SQLOk As Boolean
		Dim Requete As String
		
		SQLOk = True
		
		If GCommit Then
			SQLOk = MDB.BeginTransaction
		End If
		If SQLOk Then
			' Only the label changes; Code and CompanyCode identify the row and TypeExp keeps its
			' stored value.
			Requete = "UPDATE Line SET Label=" & Line.Label.VBtoSQL
			Requete = Requete & " WHERE Code" & Line.Code.VBtoSQLEgal
			Requete = Requete & " AND CompanyCode" & Line.CompanyCode.VBtoSQLEgal
			SQLOk = MDB.ExecuteQuery(Requete)
		End If
		If GCommit Then
			MDB.EndTransaction(SQLOk)
		End If
		Update = SQLOk
	End Function
	
	Public Function Find(ByVal CompanyCode As GBasic.GBString, ByVal Code As GBasic.GBString, ByRef Line As GLine) As Boolean
		Dim SQLOk As Boolean
		Dim Requete As String
		Dim Rs As GBasic.GMDBResultSet = Nothing
		Dim SQLNbResultSet As Integer
		
		Requete = "SELECT CompanyCode, Code, Label, TypeExp"
		Requete = Requete & " FROM Line WHERE Code" & Code.VBtoSQLEgal
		Requete = Requete & " AND CompanyCode" & CompanyCode.VBtoSQLEgal
		SQLOk = MDB.ExecuteQueryWithResult(Requete, Rs, SQLNbResultSet)
		' Exactly one row must match: zero rows or more than one both count as not found, and Line
		' is left untouched.
		SQLOk = SQLOk And (SQLNbResultSet = 1)
		If SQLOk Then
			InitWithResult(Rs, Line)
		Else
			GGEXPI.Error.Init(MMessage, EMessageCategory.EMCGGError, GMLine.EGMLine.ELineNotFound, EErrorLevel.ELError, "GMLine", "Find", Code.Value, "", 0, "")
		End If
		' The result set is closed on both paths, including when the row count check failed.
		If Not Rs Is Nothing Then
			Rs.Close()
		End If
		Find = SQLOk
	End Function
	
	Private Sub InitWithResult(ByVal Result As GBasic.GMDBResultSet, ByRef Line As GLine)
		Line.CompanyCode.SQLToVB(Result.rdoColumns("CompanyCode").Value)
		Line.Code.SQLToVB(Result.rdoColumns("Code").Value)
		Line.Label.SQLToVB(Result.rdoColumns("Label").Value)
		' TypeExp is assigned directly, without the SQLToVB conversion used for the string fields.
		Line.TypeExp = Result.rdoColumns("TypeExp").Value
	End Sub
	
	Private Function MakeQueryRun(ByVal Line As GLine) As String
		Dim Query As String
		Dim I As Short
		Dim NbCol As Short
		Dim InGroupBy As Boolean
		Dim InOrderBy As Boolean
		
		Query = "SELECT "
		NbCol = Line.ColExpList.Count
		For I = 1 To NbCol
			' The first pass only decides whether the GROUP BY and ORDER BY clauses are needed at
			' all, so an empty clause is never emitted.
			With Line.ColExpList(I)
				If .Operation = EOperation.EOGroup Then
					InGroupBy = True
				End If
				If .Sort <> ESort.ESUnsorted Then
					InOrderBy = True
				End If
			End With
			If I > 1 Then
				Query = Query & ","
			End If
			Select Case Line.ColExpList(I).Operation
				Case EOperation.EOCount
					Query = Query & "Count(Tmp.Col" & I & ") as Col" & I
				Case EOperation.EOMin
					Query = Query & "Min(Tmp.Col" & I & ") as Col" & I
				Case EOperation.EOMax
					Query = Query & "Max(Tmp.Col" & I & ") as Col" & I
				Case EOperation.EOSum
					Query = Query & "Sum(Tmp.Col" & I & ") as Col" & I
				Case Else
					Query = Query & "Col" & I
			End Select
		Next 
		Query = Query & " FROM Tmp"
		If InGroupBy Then
			Dim NbGroupByCol As Short
			NbGroupByCol = 0
			Query = Query & " GROUP BY "
			NbCol = Line.ColExpList.Count
			For I = 1 To NbCol
				With Line.ColExpList(I)
					If .Operation = EOperation.EOGroup Then
						' A separate counter puts the comma before every grouped column but the
						' first, whatever its position I.
						NbGroupByCol = NbGroupByCol + 1
						If NbGroupByCol > 1 Then
							Query = Query & ","
						End If
						Query = Query & "Col" & I
					End If
				End With
			Next 
		End If
		If InOrderBy Then
			Dim NbOrderByCol As Short
			NbOrderByCol = 0
			Query = Query & " ORDER BY "
			NbCol = Line.ColExpList.Count
			For I = 1 To NbCol
				With Line.ColExpList(I)
					If .Sort <> ESort.ESUnsorted Then
						' ORDER BY follows column position; there is no separate sort priority.
						NbOrderByCol = NbOrderByCol + 1
						If NbOrderByCol > 1 Then
							Query = Query & ","
						End If
						Query = Query & "Col" & I
					End If
					If .Sort = ESort.ESDesc Then
						Query = Query & " DESC"
					End If
				End With
			Next 
		End If
		MakeQueryRun = Query
	End Function
	
	''' <summary>
	''' Runs the aggregate query and processes each result row. Values come from the row or from
	''' running counters, then go through conversion and late functions. They then become either one
	''' typed INSERT into Sort (GroupTableExp mode) or one formatted text line for BatchFile. Any
	''' failure leaves through SuiteTraitement with Valid false, the result set closed and
	''' ErrMessage traced.
	''' </summary>
	Public Function Run(ByRef Line As GLine) As Boolean
		Dim Query As String
		Dim iColExp As GColExp
		Dim LineSQL As String
		Dim Valid As Boolean
		Dim Rs As GMDBResultSet = Nothing
		Dim EndOfLineSQL As String
		Dim IColNum As Short
		Dim CurrencyValue As Double
		Dim Date_Renamed As GBDate
		Dim TmpString As GBasic.GBString
		
		EndOfLineSQL = ""
		Date_Renamed = New GBasic.GBDate
		TmpString = New GBasic.GBString
		Line.Trace(MMessage.FindMessage(EGGEXPDomain.EGGEXPDTrace, ETraceMessage.ETMStartWork))

        Query = MakeQueryRun(Line)
		' The error level is forced to error so the failed query is reported; only administrators
		' see the query text itself in the trace.
		Valid = WMDB.ExecuteQueryWithResultNoNbr(Query, Rs)
		If Not Valid Then
			''''''''An error occured in previous query : sould always display it
			GGEXPI.Error.Level = EErrorLevel.ELError
			If GGEXPI.Cashier.IsAdmin Then
				Line.Trace(Query)
			End If
		End If
        If Valid Then
            While Not Rs.EOF
                LineSQL = ""
                ' Incremented for every result row, even when that row is later skipped or fails.
                Me.InternalRef = Me.InternalRef + 1

                ' The INSERT has no column list, so values must follow CreateSortTable's order:
                ' InternalRef, line code, table expression code, table expression number, then the
                ' included columns.
                Query = "INSERT INTO Sort VALUES (" & CStr(Me.InternalRef) & "," & Line.Code.VBtoSQL
                Query = Query & "," & MTableExp.RunningTableExp.Code.VBtoSQL
                Query = Query & "," & CStr(MTableExp.CurrentNum)
                For IColNum = 1 To Line.ColExpList.Count
                    iColExp = Line.ColExpList.Item(IColNum)
                    ' Hidden columns are left out of the file line but still stored in group mode,
                    ' matching the columns CreateSortTable creates.
                    If iColExp.Visible.Value Or MExport.GroupTableExp Then
                        Query = Query & ","
                        ' Running line-number columns take the current counter: with
                        ' BatchLineNumber at 12 this row's batch line column reads 12, and the
                        ' next written row reads 13.
                        Select Case iColExp.RefInfo_Code
                            Case ERefInfoCode.ERI_RunningBatch_LineNum
                                iColExp.Val.Value = CStr(MBatch.BatchLineNumber)
                            Case ERefInfoCode.ERI_RunningTableExp_LineNum
                                iColExp.Val.Value = CStr(MTableExp.RunningTableExp_LineNum)
                            Case ERefInfoCode.ERI_RunningExport_LineNum
                                iColExp.Val.Value = CStr(MExport.RunningExport_LineNum)
                            Case ERefInfoCode.ERINumCounter
                                Valid = iColExp.GetNumCounterValue()
                                If Not Valid Then
                                    GoTo SuiteTraitement
                                End If
                            Case Else
                                iColExp.Val.Value = SQLToVBWithoutTrim(Rs.rdoColumns("Col" & IColNum).Value)
                        End Select
                        ' Balancing applies when the balancing line's column at the same position
                        ' is a balancing column; in group mode the signed value and its difference
                        ' follow this column, filling the ColISigned and ColIDiff slots.
                        If MExport.BalancingLine IsNot Nothing AndAlso MColExp.IsBalancingColExp(MExport.BalancingLine.ColExpList.Item(IColNum)) Then
                            Valid = MColExp.GetBalancingDiff(iColExp, TmpString)
                            If Not Valid Then
                                GoTo SuiteTraitement
                            End If
                            EndOfLineSQL = "," & DblVBToSQL(iColExp.Val.Value)
                            EndOfLineSQL = EndOfLineSQL & "," & DblVBToSQL(TmpString.Value)
                        End If
                        Select Case iColExp.RefInfo_Code
                            Case ERefInfoCode.ERIAccountingDayNumber
                                ' VB6 format "y" turns a date into its day of the year, so 1
                                ' February becomes 32.
                                iColExp.Val.Value = VB6.Format(iColExp.Val.Value, "y")
                            Case ERefInfoCode.ERISecondAmount
                                ' Amounts in the main currency are converted to the second
                                ' currency; a failed conversion ends the run.
                                Valid = UpgradeSupport.GDataGDGlobal_definst.GD.MainCurrency.Convert(iColExp.Val.Value, UpgradeSupport.GDataGDGlobal_definst.GD.SecondCurrency, CurrencyValue)
                                If Not Valid Then
                                    GoTo SuiteTraitement
                                End If
                                iColExp.Val.Value = CStr(CurrencyValue)
                        End Select
                        ' Late functions apply only to numeric text, so a non-numeric value passes
                        ' unchanged; Abs and Minus write the number back through CStr.
                        If IsNumeric(iColExp.Val.Value) Then
                            Select Case iColExp.LateFunction
                                Case ELateFunction.ELFSign
                                    iColExp.Translate()
                                Case ELateFunction.ELFAbs
                                    iColExp.Val.Value = CStr(System.Math.Abs(CDbl(iColExp.Val.Value)))
                                Case ELateFunction.ELFMinus
                                    iColExp.Val.Value = CStr(-CDbl(iColExp.Val.Value))
                            End Select
                        End If
                        ' Boolean columns always go through Translate, and a failed translation
                        ' stops the run after tracing the partial line.
                        If iColExp.RefInfo.DataType = ERIDataType.ERIBoolean Then
                            Valid = iColExp.Translate()
                            If Not Valid Then
                                Line.Trace(LineSQL)
                                GoTo SuiteTraitement
                            End If
                        End If
                        If MExport.GroupTableExp Then
                            ' Strings and sign results are sent as text through VBToSQLWithPipe,
                            ' numbers through DblVBToSQL, and dates in the database's own date
                            ' syntax.
                            If iColExp.RefInfo.DataType = ERIDataType.ERIString Or iColExp.LateFunction = ELateFunction.ELFSign Then
                                TmpString.Value = iColExp.Val.Value
                                Query = Query & VBToSQLWithPipe(TmpString)
                            ElseIf iColExp.RefInfo.IsNumeric Then
                                Query = Query & DblVBToSQL(iColExp.Val.Value)
                            ElseIf iColExp.RefInfo.DataType = ERIDataType.ERIDate Then
                                Date_Renamed.Value = iColExp.Val.Value
                                Query = Query & Date_Renamed.DateTimeVBtoSQL(WMDB.BaseType)
                            End If
                            ' Pending balancing values are appended and cleared so they cannot be
                            ' reused for a later column.
                            Query = Query & EndOfLineSQL
                            EndOfLineSQL = ""
                        Else
                            ' In file mode each value is formatted and appended with no separator;
                            ' separator columns supply any delimiter.
                            Valid = iColExp.FormatVal()
                            If Not Valid Then
                                Line.Trace(LineSQL)
                                GoTo SuiteTraitement
                            End If
                            ' A zero in a column that disallows zero drops the whole row. The jump
                            ' skips the write and the counter updates, then moves on to the next
                            ' row.
                            If SkipZero(iColExp) Then
                                GoTo SuiteTraitementMoveNext
                            End If
                            LineSQL = LineSQL & iColExp.Val.Value
                        End If
                    End If
                Next IColNum
                ' A row reaches this point only if every column succeeded.
                If Valid Then
                    If MExport.GroupTableExp Then
                        Query = Query & ")"
                        If Valid Then
                            Valid = WMDB.ExecuteQuery(Query)
                            If Not Valid Then
                                ''''''''An error occured in previous query : sould always display it
                                GGEXPI.Error.Level = EErrorLevel.ELError
                                If GGEXPI.Cashier.IsAdmin Then
                                    Line.Trace(Query)
                                End If
                            End If
                        End If
                    Else
                        ' Counters advance once per written line, so running line-number columns
                        ' in the next row see the next value.
                        Valid = BatchFile.WriteLine_Renamed(LineSQL)
                        MBatch.BatchLineNumber = MBatch.BatchLineNumber + 1
                        MTableExp.RunningTableExp_LineNum = MTableExp.RunningTableExp_LineNum + 1
                        MExport.RunningExport_LineNum = MExport.RunningExport_LineNum + 1
                    End If
                End If

' Reached both normally and by skipped rows; the result set advances only while Valid holds, and
' any failure ends the loop.
SuiteTraitementMoveNext: 
                If Valid Then
                    Rs.MoveNext()
                Else
                    Exit While
                End If
            End While

SuiteTraitement: 
        End If
		If Not Rs Is Nothing Then
			Rs.Close()
		End If
		' On failure the current error message is traced before the end-of-work trace.
		If Not Valid Then
			Line.Trace(ErrMessage)
		End If
		Line.Trace(MMessage.FindMessage(EGGEXPDomain.EGGEXPDTrace, ETraceMessage.ETMEndWork))
		Run = Valid
	End Function
	
	''' <summary>
	''' Second pass for GroupTableExp mode. It reads back the rows Run stored in Sort, ordered by
	''' FirstLine's sorted columns. It writes them to BatchFile using the column expressions of the
	''' line each row came from.
	''' </summary>
	Public Function WriteFileFromSort(ByRef Export As GExport, ByRef FirstLine As GLine) As Boolean
		Dim Query As String
		Dim Rs As GBasic.GMDBResultSet = Nothing
		Dim LineSQL As String
		Dim Valid As Boolean
		Dim ListLine As Collection
		Dim LineExp As GLine
		Dim LineCode As GBasic.GBString
		Dim I As Short
		
		ListLine = New Collection
		LineCode = New GBasic.GBString
		Query = "SELECT LineCode,TableExpNum"
		' Every column from Col1 to ColN is selected, which relies on CreateSortTable having
		' created all of them, as it does when MExport.GroupTableExp is set.
		For I = 1 To FirstLine.ColExpList.Count
			Query = Query & ",Col" & I
		Next I
		Query = Query & " FROM Sort"
		Query = Query & " ORDER BY "
		' Each sorted column ends with a comma and TableExpNum closes the list: with no sorted
		' column the clause is ORDER BY TableExpNum, and with Col2 descending it is ORDER BY Col2
		' DESC,TableExpNum.
		For I = 1 To FirstLine.ColExpList.Count
			If FirstLine.ColExpList(I).Sort <> ESort.ESUnsorted Then
				Query = Query & "Col" & I
				If FirstLine.ColExpList(I).Sort = ESort.ESDesc Then
					Query = Query & " DESC"
				End If
				Query = Query & ","
			End If
		Next I
		Query = Query & "TableExpNum"
		
		Valid = WMDB.ExecuteQueryWithResultNoNbr(Query, Rs)
		
		If Not Valid Then
			''''''''An error occured in previous query : sould always display it
			GGEXPI.Error.Level = EErrorLevel.ELError
			If GGEXPI.Cashier.IsAdmin Then
				Export.Trace(Query)
			End If
		End If
		
		If Valid Then
			While Not Rs.EOF
				'Find the line
				Call LineCode.SQLToVB(Rs.rdoColumns("LineCode"))
				' Lines are loaded once per code with their column expressions and cached in
				' ListLine keyed by code, so later rows from the same line reuse them.
				LineExp = CType(UpgradeSupport.GBasicGBGlobal_definst.GB.FindColItem(ListLine, LineCode.Value), GLine)
				If LineExp Is Nothing Then
					LineExp = New GLine
					Call LineExp.Find(GGEXPI.Company.Code, LineCode)
					ListLine.Add(LineExp, LineCode.Value, Nothing, Nothing)
					Call LineExp.GetAllColExp()
				End If
				LineSQL = ""
				' The column count comes from FirstLine while values come from LineExp, so every
				' line stored in Sort is expected to have at least as many column expressions.
				For I = 1 To FirstLine.ColExpList.Count
					If LineExp.ColExpList(I).Visible.Value Then
						Select Case LineExp.ColExpList(I).RefInfo_Code
							Case ERefInfoCode.ERI_RunningBatch_LineNum
								LineExp.ColExpList(I).Val.Value = CStr(MBatch.BatchLineNumber)
							Case ERefInfoCode.ERI_RunningTableExp_LineNum
								LineExp.ColExpList(I).Val.Value = CStr(MTableExp.RunningTableExp_LineNum)
							Case ERefInfoCode.ERI_RunningExport_LineNum
								LineExp.ColExpList(I).Val.Value = CStr(MExport.RunningExport_LineNum)
							Case Else
								' Values read from Sort were already converted by Run; here they
								' are only formatted and filtered.
								LineExp.ColExpList(I).Val.Value = SQLToVBWithoutTrim(Rs.rdoColumns("Col" & I).Value)
						End Select
						Valid = LineExp.ColExpList(I).FormatVal()
						If Not Valid Then
							LineExp.Trace(LineSQL)
							GoTo SuiteTraitement
						End If
						' The zero check runs here rather than in Run's group mode, so a zero row
						' is still stored and sorted but left out of the file.
						If SkipZero(LineExp.ColExpList(I)) Then
							GoTo SuiteTraitementMoveNext
						End If
						LineSQL = LineSQL & LineExp.ColExpList(I).Val.Value
					End If
				Next I
				' Counters advance per written line, as in Run's file mode.
				Valid = BatchFile.WriteLine_Renamed(LineSQL)
				MBatch.BatchLineNumber = MBatch.BatchLineNumber + 1
				MTableExp.RunningTableExp_LineNum = MTableExp.RunningTableExp_LineNum + 1
				MExport.RunningExport_LineNum = MExport.RunningExport_LineNum + 1
SuiteTraitementMoveNext: 
				If Valid Then
					Rs.MoveNext()
				Else
					Exit While
				End If
			End While
SuiteTraitement: 
			If Not Valid Then
				Export.Trace(ErrMessage)
			End If
		End If
		If Not Rs Is Nothing Then
			Rs.Close()
		End If
		WriteFileFromSort = Valid
	End Function
	
	''' <summary>
	''' Returns true only when the column exists, its AllowZero flag is false and its value parses
	''' as a number equal to zero. So "0" is skipped, while an empty or non-numeric value, a missing
	''' AllowZero or Val, or AllowZero true all keep the row.
	''' </summary>
	Private Function SkipZero(ByVal colExp As GColExp) As Boolean
        If (colExp Is Nothing OrElse colExp.AllowZero Is Nothing OrElse colExp.AllowZero.Value) OrElse colExp.Val Is Nothing Then
            Return False
        End If

        Dim value As Double

        Return Double.TryParse(colExp.Val.Value, value) AndAlso value = 0
    End Function
	
	''' <summary>
	''' Recreates Tmp with one nullable column per column expression, typed from its reference info
	''' data type; this is the table MakeQueryRun aggregates.
	''' </summary>
	Public Function CreateTmpTable(ByRef Line As GLine) As Boolean
		Dim Query As String
		Dim Valid As Boolean
		Dim I As Short
		
		Query = "DROP TABLE Tmp"
		' The DROP result is overwritten by the CREATE result, so a Tmp table that does not exist
		' yet does not fail the method.
		Valid = WMDB.ExecuteQuery(Query)
		Query = "CREATE TABLE Tmp("
		For I = 1 To Line.ColExpList.Count
			If I > 1 Then
				Query = Query & ","
			End If
			Query = Query & "Col" & I
			Select Case Line.ColExpList(I).RefInfo.DataType
				Case ERIDataType.ERIString
					Query = Query & " Varchar(255) null"
				Case ERIDataType.ERIDate
					Query = Query & " Datetime null"
				' Number and money both become Float.
				Case ERIDataType.ERINumber, ERIDataType.ERIMoney
					Query = Query & " Float null"
				Case ERIDataType.ERIBoolean
					Query = Query & " Bit null"
			End Select
		Next I
		Query = Query & ")"
		Valid = WMDB.ExecuteQuery(Query)
		If Not Valid Then
			''''''''An error occured in previous query : sould always display it
			GGEXPI.Error.Level = EErrorLevel.ELError
		End If
		CreateTmpTable = Valid
	End Function
	
	''' <summary>
	''' Recreates Sort with four fixed key columns, then a column for each column expression that
	''' Run stores: visible ones, or all of them in GroupTableExp mode.
	''' </summary>
	Public Function CreateSortTable(ByRef Line As GLine) As Boolean
		Dim Query As String
		Dim Valid As Boolean
		Dim I As Short
		
		Query = "DROP TABLE Sort"
		Valid = WMDB.ExecuteQuery(Query)
		Query = "CREATE TABLE Sort(InternalRef Int not null,LineCode Char(5) not null, TableExpCode Char(5) not null"
		Query = Query & ", TableExpNum Smallint not null"
		For I = 1 To Line.ColExpList.Count
			With Line.ColExpList.Item(I)
				' Skipped columns keep their numbers, so names can have gaps, for example Col1 and
				' Col3 when Col2 is hidden.
				If .Visible.Value Or MExport.GroupTableExp Then
					Query = Query & ", Col" & I
					' Types follow Run's insert choices: text for strings and sign results, Float
					' for numeric reference info, Datetime for dates.
					If Line.ColExpList(I).RefInfo.DataType = ERIDataType.ERIString _
						Or Line.ColExpList.Item(I).LateFunction = ELateFunction.ELFSign Then
						Query = Query & " Varchar(255) null"
					ElseIf Line.ColExpList(I).RefInfo.IsNumeric Then
						Query = Query & " Float null"
					ElseIf Line.ColExpList(I).RefInfo.DataType = ERIDataType.ERIDate Then
						Query = Query & " Datetime null"
					End If
					' Balancing columns get two extra Float columns right after their value,
					' filled by the values Run appends through EndOfLineSQL.
					If MExport.BalancingLine IsNot Nothing _
							AndAlso MColExp.IsBalancingColExp(MExport.BalancingLine.ColExpList.Item(I)) Then
						Query = Query & ", Col" & I & "Signed Float null"
						Query = Query & ", Col" & I & "Diff Float null"
					End If
				End If
			End With
		Next I
		Query = Query & ")"
		Valid = WMDB.ExecuteQuery(Query)
		If Not Valid Then
			''''''''An error occured in previous query : sould always display it
			GGEXPI.Error.Level = EErrorLevel.ELError
		End If
		CreateSortTable = Valid
	End Function
	
	Public Function UseDBRefInfo(ByRef Line As GLine) As Boolean
		Dim WColNum As Short
		Dim HasDBRefInfo As Boolean
		
		' Stops at the first column whose reference info needs the database; an empty column list
		' gives false.
		For WColNum = 1 To Line.ColExpList.Count
			If MRefInfo.IsDBRefInfo(Line.ColExpList(WColNum).RefInfo_Code) Then
				HasDBRefInfo = True
				Exit For
			End If
		Next WColNum
		UseDBRefInfo = HasDBRefInfo
	End Function
	
	''' <summary>
	''' Builds a path from columns that need no database. A column with any other reference info
	''' records EFieldNotValid and leaves FilePath empty. A failed Translate or FormatVal stops
	''' with the part built so far.
	''' </summary>
	Public Function RunToFilePath(ByRef Line As GLine, ByRef FilePath As String) As Boolean
		Dim ColNum As Short
		Dim PathToRun As String
		Dim Valid As Boolean
		
		PathToRun = ""
		Valid = True
		For ColNum = 1 To Line.ColExpList.Count
			' These codes can be resolved without the database through SetNoDBVal; for any other
			' code, the jump to SuiteTraitement skips the rest of the loop after PathToRun has
			' been cleared.
			Select Case Line.ColExpList.Item(ColNum).RefInfo_Code
				Case ERefInfoCode.ERIFixedText, _
						ERefInfoCode.ERISeparator, _
						ERefInfoCode.ERIStartDate, _
						ERefInfoCode.ERIEndDate, _
						ERefInfoCode.ERIStartRunDate, _
						ERefInfoCode.ERI_Season_Code, _
						ERefInfoCode.ERI_Season_Label, _
						ERefInfoCode.ERI_Season_StartDate, _
						ERefInfoCode.ERI_Season_EndDate, _
						ERefInfoCode.ERI_RunningBatch_Code, _
						ERefInfoCode.ERI_RunningBatch_Label, _
						ERefInfoCode.ERI_RunningBatch_UserCode, _
						ERefInfoCode.ERI_VersionG7
					Line.ColExpList.Item(ColNum).SetNoDBVal()
				Case Else
					GGEXPI.Error.Init(MMessage, EMessageCategory.EMCGGError, GMLine.EGMLine.EFieldNotValid, EErrorLevel.ELError, "GMLine", "RunToFilePath", MMessage.FindMessage(EMessageCategory.EMCRefInfo, Line.ColExpList.Item(ColNum).RefInfo_Code), "", 0, "")
					Line.Trace(ErrMessage)
					PathToRun = ""
					Valid = False
					GoTo SuiteTraitement
			End Select
			' Values are translated, formatted and concatenated in column order, so the path is
			' exactly the joined column texts.
			Valid = Line.ColExpList.Item(ColNum).Translate()
			If Not Valid Then
				Exit For
			End If
			Valid = Line.ColExpList.Item(ColNum).FormatVal()
			If Not Valid Then
				Exit For
			End If
			PathToRun = PathToRun & Line.ColExpList(ColNum).Val.Value
		Next ColNum
SuiteTraitement: 
		FilePath = PathToRun
		RunToFilePath = Valid
	End Function
	
	''' <summary>
	''' Fills the ReportLine table with one row per column expression, each code turned into its
	''' message label. It then sets the report's header formulas, file and connection and starts the
	''' report.
	''' </summary>
	Public Function PrintReport(ByRef LineExp As GLine) As Boolean
		Dim Query As String
		Dim I As Short
		Dim Valid As Boolean
		Dim RefInfoLabel As GBasic.GBString
		Dim OperationLabel As GBasic.GBString
		Dim LateFunctionLabel As GBasic.GBString
		Dim EarlyFunctionLabel As GBasic.GBString
		Dim SortLabel As GBasic.GBString
		Dim Company As GData.GCompany
		Dim ReportPath As String
		Dim Value As GBasic.GBString
		Dim Report As GUI.GReportDoc
		
		RefInfoLabel = New GBasic.GBString
		OperationLabel = New GBasic.GBString
		LateFunctionLabel = New GBasic.GBString
		EarlyFunctionLabel = New GBasic.GBString
		SortLabel = New GBasic.GBString
		Company = New GData.GCompany
		ReportPath = ""
		Value = New GBasic.GBString
		Report = New GUI.GReportDoc
		
		' The table is emptied first so the report shows only this line's columns; any failed
		' insert stops filling and skips the report setup.
		Query = "DELETE FROM ReportLine"
		Valid = WMDB.ExecuteQuery(Query)
		If Valid Then
			For I = 1 To LineExp.ColExpList.Count
				RefInfoLabel.Value = MMessage.FindMessage(EMessageCategory.EMCRefInfo, LineExp.ColExpList(I).RefInfo_Code)
				OperationLabel.Value = MMessage.FindMessage(EMessageCategory.EMCOperation, LineExp.ColExpList(I).Operation)
				LateFunctionLabel.Value = MMessage.FindMessage(EMessageCategory.EMCLateFunction, LineExp.ColExpList(I).LateFunction)
				EarlyFunctionLabel.Value = MMessage.FindMessage(EMessageCategory.EMCEarlyFunction, LineExp.ColExpList(I).EarlyFunction)
				SortLabel.Value = MMessage.FindMessage(EMessageCategory.EMCESort, LineExp.ColExpList(I).Sort)
				Value.Value = CrlfToVB(LineExp.ColExpList(I).Val.Value)
				Query = "INSERT INTO ReportLine (NumOrder,RefInfo_Code,RefInfo_Label"
				Query = Query & ", Translation_Code, Operation_Label, LateFunction_Label, EarlyFunction_Label"
				Query = Query & ", Sort_Label, Val, FormatCol, SizeMin, SizeMax"
				Query = Query & ", Visible, AllowZero, AllowEmpty, BalancingGroup, Comment"
				Query = Query & ") VALUES ("
				Query = Query & CStr(LineExp.ColExpList(I).NumOrder)
				Query = Query & "," & CStr(LineExp.ColExpList(I).RefInfo_Code)
				Query = Query & "," & RefInfoLabel.VBtoSQL
				Query = Query & "," & LineExp.ColExpList(I).Translation_Code.VBtoSQL
				Query = Query & "," & OperationLabel.VBtoSQL
				Query = Query & "," & LateFunctionLabel.VBtoSQL
				Query = Query & "," & EarlyFunctionLabel.VBtoSQL
				Query = Query & "," & SortLabel.VBtoSQL
				Query = Query & "," & Value.VBtoSQL
				Query = Query & "," & LineExp.ColExpList(I).FormatCol.VBtoSQL
				Query = Query & "," & CStr(LineExp.ColExpList(I).SizeMin)
				Query = Query & "," & CStr(LineExp.ColExpList(I).SizeMax)
				Query = Query & "," & LineExp.ColExpList(I).Visible.VBtoSQL(WMDB.BaseType)
				Query = Query & "," & LineExp.ColExpList(I).AllowZero.VBtoSQL(WMDB.BaseType)
				Query = Query & "," & LineExp.ColExpList(I).AllowEmpty.VBtoSQL(WMDB.BaseType)
				Query = Query & "," & LineExp.ColExpList(I).BalancingGroup.VBtoSQL(WMDB.BaseType)
				Query = Query & "," & LineExp.ColExpList(I).Comment.VBtoSQL
				Query = Query & ")"
				Valid = WMDB.ExecuteQuery(Query)
				If Not Valid Then
					Exit For
				End If
			Next I
			' Short pause of 500 after the inserts, before the report is set up from the table.
			UpgradeSupport.GBasicGBGlobal_definst.GB.FSystem.Sleep(500)
		End If
		If Valid Then
			Report.Reset()
			UpgradeSupport.GDataGDGlobal_definst.GD.FindCompany(GGEXPI.Company.Code, Company)
			' Slot 0 holds the header with the current time and active season; slot 1 holds the
			' company name and code.
			Report.FFormulas(CShort(EReportLine.EFRHNow)) = "FRHNow='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(EMessageCategory.EMCReports, EReportLine.EFRHNow)) & " " & Now & " - " & UpgradeSupport.GBasicGBGlobal_definst.GB.ActiveSeasonLabel & "'"
			Report.FFormulas(1) = "FRHEditComp='" & Company.Name.VBtoCR & " (" & Company.Code.VBtoCR & ")'"
			Report.ReportTitle = MMessage.FindMessage(EMessageCategory.EMCCommon, EMessageCommon.ESLine) & " " & LineExp.Code.Value & " - " & LineExp.Label.Value
			Report.WindowTitle = Report.ReportTitle
			Report.WindowState = System.Windows.Forms.FormWindowState.Maximized
			Report.Destination = GUI.GReportViewer.DestinationEnum.ToViewerMaximzed
			' Header slots use the enum value plus one, so EFRHRefInfoLabel (1) goes to slot 2 and
			' EFRHComment (9) to slot 10, leaving slot 1 to the company formula.
			Report.FFormulas(CShort(EReportLine.EFRHRefInfoLabel + 1)) = "FRHRefInfoLabel='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(EMessageCategory.EMCReports, EReportLine.EFRHRefInfoLabel)) & "'"
			Report.FFormulas(CShort(EReportLine.EFRHTranslation + 1)) = "FRHTranslation='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(EMessageCategory.EMCReports, EReportLine.EFRHTranslation)) & "'"
			Report.FFormulas(CShort(EReportLine.EFRHOperation + 1)) = "FRHOperation='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(EMessageCategory.EMCReports, EReportLine.EFRHOperation)) & "'"
			Report.FFormulas(CShort(EReportLine.EFRHSort + 1)) = "FRHSort='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(EMessageCategory.EMCReports, EReportLine.EFRHSort)) & "'"
			Report.FFormulas(CShort(EReportLine.EFRHValue + 1)) = "FRHValue='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(EMessageCategory.EMCReports, EReportLine.EFRHValue)) & "'"
			Report.FFormulas(CShort(EReportLine.EFRHFormatCol + 1)) = "FRHFormatCol='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(EMessageCategory.EMCReports, EReportLine.EFRHFormatCol)) & "'"
			Report.FFormulas(CShort(EReportLine.EFRHSizeMin + 1)) = "FRHSizeMin='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(EMessageCategory.EMCReports, EReportLine.EFRHSizeMin)) & "'"
			Report.FFormulas(CShort(EReportLine.EFRHSizeMax + 1)) = "FRHSizeMax='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(EMessageCategory.EMCReports, EReportLine.EFRHSizeMax)) & "'"
			Report.FFormulas(CShort(EReportLine.EFRHComment + 1)) = "FRHComment='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(EMessageCategory.EMCReports, EReportLine.EFRHComment)) & "'"
			
			' The report file name comes from the Line key of the Report section of the
			' configuration, relative to G7Path; Valid takes that read's result.
			Valid = Config.ReadString("Report", "Line", "", ReportPath, False)
			Report.ReportFileName = UpgradeSupport.GBasicGBGlobal_definst.GB.G7Path & "\" & ReportPath
			' The connection reuses the application's data source name and the current user's
			' credentials.
			Report.Connect = "DSN=" & GGEXPI.WDSN & ";UID=" & UpgradeSupport.GBasicGBGlobal_definst.GB.UserName & ";PWD=" & UpgradeSupport.GBasicGBGlobal_definst.GB.Password & ";"
			Report.Action = 1
		End If
		PrintReport = Valid
	End Function
End Class
