' Stores export definitions in the Export table and manages their links to table exports
' (ExportTableExp) and batches (BatchExport), and runs an export. Every write method takes a
' GCommit flag: when it is True the method opens its own transaction and ends it with its success
' flag. When it is False the caller owns the transaction, as Delete does for its three steps.
' FindFirst/FindNext pairs keep their open result set in a class field, so a FindNext call is only
' meaningful after a successful FindFirst of the same pair. Run walks the export's table exports
' and, when grouping is on, also finds a balancing line, rebalances rows in the Sort table and
' writes the output from the sort.
Option Strict Off
Option Explicit On
Friend Class GMExport
	
	'UPGRADE_WARNING: L'objet RunningExport peut nécessiter un constructeur sans argument. Cliquez pour plus d'informations : 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
	Public RunningExport As GExport
	''' <summary>
	''' Reset to 1 at the start of every Run.
	''' </summary>
	Public RunningExport_LineNum As Long
	''' <summary>
	''' Copied from the export's own GroupTableExp value when Run starts.
	''' </summary>
	Public GroupTableExp As Boolean
	Public FirstLine As GLine 'Part de l'objet en cours d'export
	''' <summary>
	''' Filled by GetBalancingLineFromExport only for grouped exports and cleared at the end of Run;
	''' while it is not Nothing, Run calls BalanceExport.
	''' </summary>
	Public BalancingLine As GLine 'Ligne servant à equilibrer l'export
	
	''' <summary>
	''' Closed only by CloseAllResults; Find declares a local of the same name, so Find never uses
	''' this field.
	''' </summary>
	Private Result As GBasic.GMDBResultSet
	''' <summary>
	''' Cursor shared by FindFirstExportUsingTableExp and FindNextExportUsingTableExp; it stays open
	''' between their calls.
	''' </summary>
	Private ResultUsingTableExp As GBasic.GMDBResultSet
	''' <summary>
	''' Cursor shared by FindFirstExportFromBatch and FindNextExportFromBatch.
	''' </summary>
	Private ResultFromBatch As GBasic.GMDBResultSet
	
	''' <summary>
	''' Error code passed to the global error object when Find does not match exactly one row.
	''' </summary>
	Private Enum EGMexport
		EExportNotFound = 0
	End Enum
	
	
	
	''' <summary>
	''' Drops the references to the current line and the running export.
	''' </summary>
	Private Sub Class_Terminate_Renamed()
		
		'UPGRADE_NOTE: Object FirstLine ne peut pas être détruit tant qu'il est référencé. Cliquez pour plus d'informations : 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
		FirstLine = Nothing
		'UPGRADE_NOTE: Object RunningExport ne peut pas être détruit tant qu'il est référencé. Cliquez pour plus d'informations : 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
		RunningExport = Nothing
	End Sub
	
    ''' <summary>
    ''' Inserts one ExportTableExp row; NumOrder goes into the SQL as a bare number. If
    ''' BeginTransaction fails, no insert is tried and False is passed on to EndTransaction.
    ''' </summary>
    Function LinkTableExpToExport(ByVal Export As GExport, ByVal TableExp_Code As GBasic.GBString, ByVal NumOrder As Short, ByVal GCommit As Boolean) As Boolean
        Dim Sql As String

        LinkTableExpToExport = True
        If GCommit Then
            LinkTableExpToExport = GGlobal.MDB.BeginTransaction()
        End If

        If LinkTableExpToExport Then
            Sql = "INSERT INTO ExportTableExp (CompanyCode,Export_Code,TableExp_Code,NumOrder)"
            Sql = Sql & "VALUES (" & Export.CompanyCode.VBtoSQL
            Sql = Sql & "," & Export.Code.VBtoSQL
            Sql = Sql & "," & TableExp_Code.VBtoSQL
            Sql = Sql & "," & NumOrder
            Sql = Sql & ")"

            LinkTableExpToExport = GGlobal.MDB.ExecuteQuery(Sql)
        End If

        If GCommit Then Call GGlobal.MDB.EndTransaction(LinkTableExpToExport)

    End Function

    ''' <summary>
    ''' Deletes every ExportTableExp row for this export's company and code; the table exports
    ''' themselves are left in place.
    ''' </summary>
    Function UnlinkAllTableExpFromExport(ByVal Export As GExport, ByVal GCommit As Boolean) As Boolean
        Dim Sql As String

        UnlinkAllTableExpFromExport = True
        If GCommit Then
            UnlinkAllTableExpFromExport = GGlobal.MDB.BeginTransaction()
        End If

        If UnlinkAllTableExpFromExport Then
            Sql = "DELETE FROM ExportTableExp"
            Sql = Sql & " WHERE CompanyCode" & Export.CompanyCode.VBtoSQLEgal
            Sql = Sql & " AND Export_Code" & Export.Code.VBtoSQLEgal

            UnlinkAllTableExpFromExport = GGlobal.MDB.ExecuteQuery(Sql)
        End If

        If GCommit Then Call GGlobal.MDB.EndTransaction(UnlinkAllTableExpFromExport)

    End Function

    ''' <summary>
    ''' Removes the batch links of the export; only Delete calls it, with GCommit False, so it runs
    ''' inside Delete's transaction.
    ''' </summary>
    Private Function UnlinkAllBatchFromExport(ByVal Export As GExport, ByVal GCommit As Boolean) As Boolean
        Dim Sql As String

        UnlinkAllBatchFromExport = True
        If GCommit Then
            UnlinkAllBatchFromExport = GGlobal.MDB.BeginTransaction()
        End If

        If UnlinkAllBatchFromExport Then
            Sql = "DELETE FROM BatchExport"
            Sql = Sql & " WHERE CompanyCode" & Export.CompanyCode.VBtoSQLEgal
            Sql = Sql & " AND Export_Code" & Export.Code.VBtoSQLEgal

            UnlinkAllBatchFromExport = GGlobal.MDB.ExecuteQuery(Sql)
        End If

        If GCommit Then Call GGlobal.MDB.EndTransaction(UnlinkAllBatchFromExport)

    End Function

    ''' <summary>
    ''' Rewrites only Label and GroupTableExp; Code and CompanyCode form the key and cannot be
    ''' changed here.
    ''' </summary>
    Function Update(ByVal Export As GExport, ByVal GCommit As Boolean) As Boolean
        Dim Sql As String

        Update = True
        If GCommit Then
            Update = GGlobal.MDB.BeginTransaction()
        End If

        If Update Then
            Sql = "UPDATE Export SET Label=" & Export.Label.VBtoSQL
            ' The boolean literal is formatted for the current database type, because its SQL form
            ' depends on GGlobal.MDB.BaseType.
            Sql = Sql & ", GroupTableExp=" & Export.GroupTableExp.VBtoSQL(GGlobal.MDB.BaseType)
            Sql = Sql & " WHERE Code" & Export.Code.VBtoSQLEgal
            Sql = Sql & " AND CompanyCode" & Export.CompanyCode.VBtoSQLEgal
            Update = GGlobal.MDB.ExecuteQuery(Sql)
        End If

        If GCommit Then Call GGlobal.MDB.EndTransaction(Update)

    End Function

	
    ''' <summary>
    ''' Inserts a new Export row with the same four columns that GetFieldList reads back.
    ''' </summary>
    Function AddNew(ByVal Export As GExport, ByVal GCommit As Boolean) As Boolean
        Dim Sql As String

        AddNew = True
        If GCommit Then
            AddNew = GGlobal.MDB.BeginTransaction()
        End If

        If AddNew Then
            Sql = "INSERT INTO Export (CompanyCode,Code,Label,GroupTableExp)"
            Sql = Sql & "VALUES(" & Export.CompanyCode.VBtoSQL
            Sql = Sql & "," & Export.Code.VBtoSQL
            Sql = Sql & "," & Export.Label.VBtoSQL
            Sql = Sql & "," & Export.GroupTableExp.VBtoSQL(GGlobal.MDB.BaseType)
            Sql = Sql & ")"

            AddNew = GGlobal.MDB.ExecuteQuery(Sql)
        End If

        If GCommit Then Call GGlobal.MDB.EndTransaction(AddNew)
    End Function

	''' <summary>
	''' Returns True straight away when no batch uses the export; otherwise it shows the list of
	''' referencing batches and returns True only if the user closes that dialog with OK.
	''' </summary>
	Function IsDeleteValid(ByVal Export As GExport) As Boolean
		Dim v_DeleteList As GUI.GDeleteList
		Dim v_ReffersList As Collection
		Dim Batch As GBatch 
		Dim Ok As Boolean
		
		v_ReffersList = New Collection
		v_DeleteList = New GUI.GDeleteList
		Batch = New GBatch
		IsDeleteValid = True
		
		Ok = GGlobal.MBatch.FindFirstBatchUsingExport(Export, Batch)
		Do While Ok
			' Each entry reads as the localized "batch" object name, followed by the batch code
			' and label.
			v_ReffersList.Add((GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDObjectNames, GDeclaration.EObjectName.EONBatch) & " " & Batch.Code.Value & " " & Batch.Label.Value))
			Ok = GGlobal.MBatch.FindNextBatchUsingExport(Batch)
		Loop 
		
		If v_ReffersList.Count > 0 Then
			v_DeleteList.EnableDelete = True
			v_DeleteList.ObjectCode = Export.Code.Value
			IsDeleteValid = (UpgradeSupport.GUIGUIGlobal_definst.GU.ShowDeleteList(v_DeleteList, v_ReffersList) = System.Windows.Forms.DialogResult.OK)
		End If
	End Function
	
    ''' <summary>
    ''' Removes child rows first (batch links, then table-export links) and only then the Export
    ''' row; each step runs only if the previous one succeeded. The helpers get False so they share
    ''' this transaction.
    ''' </summary>
    Function Delete(ByVal Export As GExport, ByVal GCommit As Boolean) As Boolean
        Dim Sql As String

        Delete = True
        If GCommit Then
            Delete = GGlobal.MDB.BeginTransaction()
        End If
        If Delete Then
            Delete = UnlinkAllBatchFromExport(Export, False)
        End If
        If Delete Then
            Delete = UnlinkAllTableExpFromExport(Export, False)
        End If

        If Delete Then
            Sql = "DELETE FROM Export"
            Sql = Sql & " WHERE Code" & Export.Code.VBtoSQLEgal
            Sql = Sql & " AND CompanyCode" & Export.CompanyCode.VBtoSQLEgal

            Delete = GGlobal.MDB.ExecuteQuery(Sql)
        End If

        If GCommit Then Call GGlobal.MDB.EndTransaction(Delete)
    End Function

    ''' <summary>
    ''' Every query that uses this list must alias Export as E. InitWithResult reads these same four
    ''' column names.
    ''' </summary>
    Private Function GetFieldList() As String
        GetFieldList = "E.CompanyCode, E.Code, E.Label, E.GroupTableExp"
    End Function

	''' <summary>
	''' Succeeds only when exactly one row matches. For example, a query that runs but returns 0
	''' rows gives False and records EExportNotFound with the code.
	''' </summary>
	Function Find(ByVal CompanyCode As GBasic.GBString, ByVal Code As GBasic.GBString, ByRef Export As GExport) As Boolean
        Dim RowAffected As Integer
        Dim Sql As String
        Dim Result As GBasic.GMDBResultSet

        Result = Nothing
        Sql = "SELECT " & GetFieldList()
        Sql = Sql & " FROM Export as E"
        Sql = Sql & " WHERE Code" & Code.VBtoSQLEgal
        Sql = Sql & " AND CompanyCode" & CompanyCode.VBtoSQLEgal

        Find = GGlobal.MDB.ExecuteQueryWithResult(Sql, Result, RowAffected)
        ' A successful query alone is not enough; a RowAffected of 0 or 2 also fails.
        Find = Find And RowAffected = 1

        If Find Then
            Call InitWithResult(Result, Export)
        Else
            Call GGlobal.GGEXPI.Error.Init(GGlobal.MMessage, GDeclaration.EGGEXPDomain.EGGEXPDGMExport, EGMexport.EExportNotFound, 0, "GMExport", "Find", Code.Value, "", 0, "")
        End If
        ' The local result set is always closed here, so Find leaves no cursor open.
        If Not Result Is Nothing Then Call Result.Close()

    End Function

    ''' <summary>
    ''' Lists the exports linked to a table export, ordered by export code. DISTINCT keeps an export
    ''' that links the same table export more than once from coming back twice.
    ''' </summary>
    Function FindFirstExportUsingTableExp(ByVal TableExp As GTableExp, ByRef Export As GExport) As Boolean
        Dim Sql As String
        Dim RowAffected As Integer
        FindFirstExportUsingTableExp = True

        Sql = "SELECT DISTINCT " & GetFieldList()
        Sql = Sql & " FROM Export as E, ExportTableExp as ETE"
        Sql = Sql & " WHERE ETE.CompanyCode" & TableExp.CompanyCode.VBtoSQLEgal
        Sql = Sql & " AND ETE.TableExp_Code" & TableExp.Code.VBtoSQLEgal
        Sql = Sql & " AND ETE.Export_Code=E.Code"
        Sql = Sql & " AND ETE.companyCode=E.CompanyCode"
        Sql = Sql & " ORDER BY E.Code"

        FindFirstExportUsingTableExp = GGlobal.MDB.ExecuteQueryWithResult(Sql, ResultUsingTableExp, RowAffected)

        If FindFirstExportUsingTableExp Then
            ' RowAffected is tested as a Boolean: any nonzero count means a first row is there. On
            ' zero rows the cursor is closed at once and False is returned.
            If RowAffected Then
                Call InitWithResult(ResultUsingTableExp, Export)
            Else
                ResultUsingTableExp.Close()
                FindFirstExportUsingTableExp = False
            End If
        End If

    End Function

    ''' <summary>
    ''' Advances the cursor opened by FindFirstExportUsingTableExp.
    ''' </summary>
    Function FindNextExportUsingTableExp(ByRef Export As GExport) As Boolean
        FindNextExportUsingTableExp = FindNextExportInResult(ResultUsingTableExp, Export)
    End Function

    ''' <summary>
    ''' Moves to the next row and loads it into Export. At EOF it closes the cursor and returns
    ''' False, leaving Export as it was.
    ''' </summary>
    Private Function FindNextExportInResult(ByVal Result As GBasic.GMDBResultSet, ByRef Export As GExport) As Boolean
        FindNextExportInResult = True
        Call Result.MoveNext()
        If Result.EOF Then
            Call Result.Close()
            FindNextExportInResult = False
        End If

        If FindNextExportInResult Then
            Call InitWithResult(Result, Export)
        End If

    End Function

    ''' <summary>
    ''' Lists the exports attached to a batch in the batch's NumOrder sequence. The cursor stays
    ''' open in ResultFromBatch for FindNextExportFromBatch.
    ''' </summary>
    Function FindFirstExportFromBatch(ByVal Batch As GBatch, ByRef Export As GExport) As Boolean
        Dim RowAffected As Integer
        Dim Sql As String

        FindFirstExportFromBatch = True

        Sql = "SELECT " & GetFieldList()
        Sql = Sql & " FROM BatchExport as BE, Export as E"
        Sql = Sql & " WHERE BE.CompanyCode" & Batch.CompanyCode.VBtoSQLEgal
        Sql = Sql & " AND BE.Batch_Code" & Batch.Code.VBtoSQLEgal
        Sql = Sql & " AND BE.CompanyCode=E.CompanyCode"
        Sql = Sql & " AND BE.Export_Code=E.Code"
        Sql = Sql & " ORDER BY NumOrder"

        FindFirstExportFromBatch = GGlobal.MDB.ExecuteQueryWithResult(Sql, ResultFromBatch, RowAffected)

        If FindFirstExportFromBatch Then
            If RowAffected Then
                Call InitWithResult(ResultFromBatch, Export)
            Else
                ResultFromBatch.Close()
                FindFirstExportFromBatch = False
            End If
        End If

    End Function

    Function FindNextExportFromBatch(ByRef Export As GExport) As Boolean
        FindNextExportFromBatch = FindNextExportInResult(ResultFromBatch, Export)
    End Function

    ''' <summary>
    ''' On Error Resume Next lets each close be tried even when a field is Nothing or already
    ''' closed.
    ''' </summary>
    Sub CloseAllResults()
        On Error Resume Next
        Call Result.Close()
        Call ResultFromBatch.Close()
        Call ResultUsingTableExp.Close()
    End Sub

	''' <summary>
	''' Copies the current row into Export. The three strings go through SQLToVB, while
	''' GroupTableExp is assigned directly from the column value.
	''' </summary>
	Private Sub InitWithResult(ByVal Result As GBasic.GMDBResultSet, ByRef Export As GExport)
		
		Export.CompanyCode.SQLToVB(Result.rdoColumns("CompanyCode").Value)
		Export.Code.SQLToVB(Result.rdoColumns("Code").Value)
		Export.Label.SQLToVB(Result.rdoColumns("Label").Value)
		Export.GroupTableExp.Value = Result.rdoColumns("GroupTableExp").Value
	End Sub

    ''' <summary>
    ''' Steps run in this order: find the balancing line (grouped exports only), run each table
    ''' export, balance the Sort rows, then sort and write the file. Each step runs only if all
    ''' earlier ones succeeded, and the start and end are traced either way.
    ''' </summary>
    Function Run(ByRef Export As GExport) As Boolean
        Dim Text As String
        Dim FirstFlag As Boolean
        Dim TableExp As GTableExp
        Dim I As Short

        TableExp = New GTableExp
        I = 1

        Run = True
        RunningExport_LineNum = 1
        GroupTableExp = Export.GroupTableExp.Value
        Call Export.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMStartWork))

        If Export.GroupTableExp.Value Then
            ' A failure here skips every table export, but the end trace and the cleanup still
            ' run.
            Run = GetBalancingLineFromExport(Export, BalancingLine)
        End If

        If Run Then
            'Parcourir la liste des TableExp
            FirstFlag = Export.FindFirstTableExp(TableExp)
            Do While FirstFlag
                ' Published globally so the running table export can be reached while TableExp.Run
                ' executes.
                GGlobal.MTableExp.RunningTableExp = TableExp
                ' Positions count from 1 in traversal order; for example, the third table export
                ' gets NumOrder 3 and CurrentNum 3.
                TableExp.NumOrder = I   'Pour pouvoir ordonner dans le tri
                GGlobal.MTableExp.CurrentNum = I   'Pour pouvoir ordonner dans le même fichier
                Run = TableExp.Run
                If Not Run Then
                    ' On failure the table-export cursors are closed and the loop stops, so later
                    ' table exports are not run.
                    Call GGlobal.MTableExp.CloseAllResults()
                    Exit Do
                End If

                I = I + 1
                FirstFlag = Export.FindNextTableExp(TableExp)
            Loop
        End If

        ' Balancing needs a balancing line; for ungrouped exports it is never looked up, so this
        ' step is skipped.
        If Run And Not BalancingLine Is Nothing Then
            Call Export.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMBalancingTableExp))
            Run = BalanceExport(Export)
        End If

        If Run And Export.GroupTableExp.Value Then
            'Trier
            Call Export.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMSortingTableExp))
            ' The sorted rows are written out starting from FirstLine.
            Run = GGlobal.MLine.WriteFileFromSort(Export, FirstLine)
        End If

        If Not Run Then
            ' The global error message is traced for any failed step.
            Call Export.Trace(GGlobal.ErrMessage)
        End If

        ' Cleared whether Run succeeded or not, so the next Run starts with no balancing line.
        GGlobal.MTableExp.RunningTableExp = Nothing
        'UPGRADE_NOTE: Object BalancingLine ne peut pas être détruit tant qu'il est référencé. Cliquez pour plus d'informations : 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
        BalancingLine = Nothing

        Call Export.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMEndWork))
    End Function

    ''' <summary>
    ''' For each group of balancing-line rows in Sort, takes the row with the highest InternalRef.
    ''' For each balancing column k, it sums ColkDiff over all Sort rows with the same group values
    ''' and, if the sum is nonzero, sets Colk to ColkSigned plus that sum. Example: Col5Signed =
    ''' -100 and a diff of 30 give Col5 = -70, or 70 when the column's LateFunction is Abs.
    ''' </summary>
    Function BalanceExport(ByRef Export As GExport) As Boolean
        'Vérifie si les colonnes de balancement sont équlibrée
        Dim SqlGroupBy As String
        Dim SqlBalance As String
        Dim ColBal As GColExp
        Dim ColBaseColNum As Short
        Dim I As Short
        Dim J As Short
        Dim Difference As Double
        Dim BalanceRs As GBasic.GMDBResultSet
        Dim BaseLineRs As GBasic.GMDBResultSet
        Dim ColLabel As New GBasic.GCollectionString
        Dim GB As New GBasic.GBString

        BalanceExport = True
        SqlGroupBy = ""
        ' The column count comes from GGlobal.MExport.BalancingLine, while the later queries use
        ' this instance's BalancingLine.
        ColBaseColNum = GGlobal.MExport.BalancingLine.ColExpList.Count
        'Faire une clause group by avec les champs des lignes de balancement
        For I = 1 To ColBaseColNum
            If GGlobal.MExport.BalancingLine.ColExpList.Item(I).BalancingGroup.Value Then
                ' ColLabel.Count is the number of columns added so far, so a comma goes before
                ' every column but the first; for example, balancing groups on columns 2 and 3
                ' give "Col2,Col3".
                If ColLabel.Count > 0 Then SqlGroupBy = SqlGroupBy & ","
                SqlGroupBy = SqlGroupBy & "Col" & I
                ColLabel.Add("Col" & I, Nothing, Nothing, Nothing)
            End If
        Next
        ' No group columns means nothing to balance: the function returns True and leaves Sort
        ' untouched.
        If SqlGroupBy = "" Then Exit Function   'Si pas de colonne de blancement : ca va
        'Faire la requete
        SqlBalance = "SELECT * FROM Sort"
        SqlBalance = SqlBalance & " WHERE InternalRef IN"
        ' The subquery keeps one InternalRef per group, the highest, so only the last
        ' balancing-line row in each group is adjusted.
        SqlBalance = SqlBalance & "(SELECT Max(InternalRef) as IRef"
        SqlBalance = SqlBalance & " FROM Sort"
        SqlBalance = SqlBalance & " WHERE LineCode=" & BalancingLine.Code.VBtoSQL
        SqlBalance = SqlBalance & " GROUP BY " & SqlGroupBy
        SqlBalance = SqlBalance & ")"

        BalanceExport = GGlobal.WMDB.ExecuteQueryWithResultNoNbr(SqlBalance, BalanceRs)

        If BalanceExport Then
            '(BalanceRs) pour tous ces records ou différence
            Do While Not BalanceRs.EOF And BalanceExport
                ' ColBaseColNum is reused here as the column index, so its earlier value (the
                ' count) is no longer kept.
                For ColBaseColNum = 1 To BalancingLine.ColExpList.Count
                    If GGlobal.MColExp.IsBalancingColExp(BalancingLine.ColExpList.Item(ColBaseColNum)) Then
                        'Si colonne de balancement
                        'Lire le champs différence de tous ceux est égal à la valeur du champs de (Balance)
                        'A mettre dans recordset (BaseLineRs)

                        'Chercher la différence dans la table (BaseLine) : Sort en remplaçant le 0 dans la sélection
                        SqlBalance = "SELECT" & " Sum(" & "Col" & ColBaseColNum & "Diff) as Diff,"
                        SqlBalance = SqlBalance & SqlGroupBy
                        SqlBalance = SqlBalance & " FROM Sort"
                        SqlBalance = SqlBalance & " WHERE "
                        ' Builds one equality test per group column from the current row's values;
                        ' the Diff sum itself is not limited to the balancing line's LineCode.
                        For J = 1 To ColLabel.Count
                            If J > 1 Then SqlBalance = SqlBalance & " AND "
                            GB.SQLToVB(BalanceRs.rdoColumns(ColLabel.Item(J)))
                            SqlBalance = SqlBalance & ColLabel.Item(J) & GB.VBtoSQLEgal
                        Next
                        SqlBalance = SqlBalance & " GROUP BY " & SqlGroupBy
                        ' The previous column's result set is closed before the variable is
                        ' reused.
                        If Not BaseLineRs Is Nothing Then Call BaseLineRs.Close()
                        BalanceExport = GGlobal.WMDB.ExecuteQueryWithResultNoNbr(SqlBalance, BaseLineRs)

                        'Si différent de 0
                        If BalanceExport Then
                            ' Only the first row is read; because every group column is fixed by
                            ' the WHERE clause, the GROUP BY yields a single group.
                            GB.SQLToVB(BaseLineRs.rdoColumns("Diff"))
                            Difference = GB.Value
                            If Difference <> 0 Then

                                'Ajout du champs de différence dans (Balance) personalisé (transformation de la ligne)
                                'On remplace Col_i par Col_i + Difference

                                'Ajout de la différence pour cette ligne trace admin
                                If GGlobal.GGEXPI.Cashier.IsAdmin Then
                                    Call Export.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMBalancingTableExp) _
                                            & " Enreg " & BalanceRs.rdoColumns("InternalRef").Value _
                                            & " : " & BalanceRs.rdoColumns("Col" & ColBaseColNum).Value _
                                            & "->" & BalanceRs.rdoColumns("Col" & ColBaseColNum & "Signed").Value _
                                            & IIf(Difference > 0, "+", "") & GB.Value)
                                End If

                                SqlBalance = "UPDATE Sort"
                                SqlBalance = SqlBalance & " SET Col" & ColBaseColNum & "="
                                ' With the Abs late function, the adjusted signed value is stored
                                ' as an absolute value, the same way the column was produced.
                                If BalancingLine.ColExpList.Item(ColBaseColNum).LateFunction = GDeclaration.ELateFunction.ELFAbs Then
                                    SqlBalance = SqlBalance & "Abs(Col" & ColBaseColNum & "Signed+" & GB.VBtoSQL & ")"
                                Else
                                    SqlBalance = SqlBalance & "Col" & ColBaseColNum & "Signed+" & GB.VBtoSQL
                                End If
                                SqlBalance = SqlBalance & " WHERE InternalRef=" & BalanceRs.rdoColumns("InternalRef").Value

                                BalanceExport = GGlobal.WMDB.ExecuteQuery(SqlBalance)

                                ' Leaves the column loop; the Do condition then ends the row loop
                                ' because BalanceExport is False.
                                If Not BalanceExport Then Exit For
                            End If
                        End If
                    End If
                Next

                ' Moves to the next group's last row.
                Call BalanceRs.MoveNext()

            Loop
        End If

        If Not BaseLineRs Is Nothing Then Call BaseLineRs.Close()
        If Not BalanceRs Is Nothing Then Call BalanceRs.Close()
    End Function

    ''' <summary>
    ''' Walks all table exports of the export. The first one whose line is found, has a positive
    ''' count of balancing columns and holds a column that IsBalancingColExp accepts becomes
    ''' BalancingLine.
    ''' </summary>
    Function GetBalancingLineFromExport(ByRef Export As GExport, ByRef BalancingLine As GLine) As Boolean
        Dim FirstFlag As Boolean
        Dim TableExp As GTableExp
        Dim Line As GLine
        Dim I As Short
        Dim NBBaseColExp As Integer

        TableExp = New GTableExp
        ' A single GLine object is reused for every lookup. Once it has been assigned to
        ' BalancingLine, the Is Nothing test skips all later lookups, so it is not overwritten.
        Line = New GLine
        BalancingLine = Nothing

        FirstFlag = Export.FindFirstTableExp(TableExp)
        Do While FirstFlag
            ' Table exports with an empty Line_Code are skipped, as are all table exports once a
            ' balancing line has been chosen.
            If BalancingLine Is Nothing And TableExp.Line_Code.Value <> "" Then
                GetBalancingLineFromExport = Line.Find(TableExp.CompanyCode, TableExp.Line_Code)
                If GetBalancingLineFromExport Then
                    'On verifie s'il y a des colonnes de bases l'équilibrage
                    GetBalancingLineFromExport = GGlobal.MColExp.CountBalancingColExpFromLine(Line, NBBaseColExp)
                End If
                ' The line's columns are loaded only when at least one balancing column was
                ' counted.
                If GetBalancingLineFromExport And NBBaseColExp > 0 Then
                    GetBalancingLineFromExport = Line.GetAllColExp()
                    'On verifie s'il y a un champs différent d'un bas de colonne
                    For I = 1 To Line.ColExpList.Count
                        If GGlobal.MColExp.IsBalancingColExp(Line.ColExpList.Item(I)) Then
                            BalancingLine = Line
                            Exit For
                        End If
                    Next
                End If
            End If
            FirstFlag = Export.FindNextTableExp(TableExp)
        Loop

    End Function

End Class
