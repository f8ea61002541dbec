' Runs one table export: it loads the line and its column expressions, checks an optional limit,
' then builds and runs a source query chosen by export type. Each result row that passes the
' lookup filters is formatted column by column and inserted into a temporary table named Tmp, and
' then the line's own Run processes that table. Lists of ticket groups, ticket labels and contract
' customers are built beside the query; they both drop rows outside the limit and expand column
' values. StartDate and EndDate are set from the batch range when Run starts and cleared when it
' ends, so they hold values only during one run. The Is...Allowed functions allow every feature
' except for file-path exports.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Friend Class GWTStandard
	Implements GWTInterface

    ''' <summary>
    ''' Start of the working range, shifted by TableExp.Offset days; Nothing outside a run, and
    ''' Nothing when no working date or no full batch range applies.
    ''' </summary>
    Private StartDate As GBasic.GBDate
    Private EndDate As GBasic.GBDate

    ''' <summary>
    ''' Each step is guarded by Run, so the steps after a failure are skipped. Failures inside the
    ''' row loop jump straight to X, where the error is traced, the trace is closed, the date range
    ''' is cleared and the result set is closed.
    ''' </summary>
    Public Function Run(ByRef TableExp As GTableExp) As Boolean Implements GWTInterface.Run
        Dim i As Short
        Dim TmpLineNum As Integer
        Dim ColExp As GColExp
        Dim Line1 As GLine
        Dim Limit1 As GLimit
        Dim RSRunQuery As GBasic.GMDBResultSet = Nothing
        Dim SQL As String = ""
        Dim OkCode As Boolean
        Dim UseTicketAcc As Boolean
        Dim UseTicketType As Boolean
        Dim Accs As GBasic.GCollectionGBString = Nothing
        Dim TTypes As GBasic.GCollectionGBString = Nothing
        Dim CCs As GBasic.GCollectionGBString = Nothing
        Dim Ts As GBasic.GCollectionGBString = Nothing
        Dim TmpBool As GBasic.GBBoolean = New GBasic.GBBoolean
        Dim Found As GBasic.GBString = New GBasic.GBString
        Dim ReferenceCurrent As GBasic.GBDate
        Dim TicketCode As String

        Line1 = New GLine
        Limit1 = New GLimit

        TableExp.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMStartWork))

        ' The date range is computed before any query is built for this run.
        Call GetRunningDatesWithOffset(TableExp)

        ' The current line number is set to 1 before the line is looked up.
        GGlobal.MTableExp.RunningTableExp_LineNum = 1
        Run = Line1.Find(TableExp.CompanyCode, TableExp.Line_Code)
        If Run Then
            Run = Line1.GetAllColExp()
            ' A line with no column expressions has nothing to export. Run is still True here, so
            ' the jump to X ends the run as a success without writing a head line or touching the
            ' database.
            If Line1.ColExpList.Count = 0 Then
                GoTo X
            End If
        End If
        ' The head line is written only for a standalone export whose head line type is set;
        ' grouped exports skip it here.
        If Run And Not GGlobal.MExport.RunningExport.GroupTableExp.Value And TableExp.HeadLineType <> GDeclaration.EHeadLineType.EmptyType Then
            Run = GGlobal.MTableExp.WriteHeadLine(TableExp.HeadLineType, Line1)
        End If

        If Run Then
            If Run And (TableExp.Limit_Code.Value <> "") Then
                Run = Limit1.Find(TableExp.CompanyCode, TableExp.Limit_Code)
                If Run Then
                    Call Limit1.GetAllCriteria()
                    Dim limitCount As Short = Limit1.CriteriaList.Count
                    For i = 1 To limitCount
                        ' Each criterion's flag is masked with the export type. For example, a
                        ' flag of 6 with TypeExp 2 gives 6 And 2 = 2 and passes, while TypeExp 8
                        ' gives 0 and is reported. An unusable criterion is only traced; Run is
                        ' left unchanged, so the export goes on.
                        If (Limit1.CriteriaList(i).RefCriteria.Flag And TableExp.TypeExp) <> TableExp.TypeExp Then
                            GGlobal.GGEXPI.Error.InitWithString(GGlobal.MMsg.GetGlobalErrMessage(GDeclaration.ERunGlobalErrMsg.ERGEMLimitNotUsed, True),
                                                                GBasic.GDeclaration.EErrorLevel.ERROR_LEVEL_MEDIUM,
                                                                "GWTStandard",
                                                                "Run",
                                                                Limit1.Code.Value & " [" & GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDRefCriteria, Limit1.CriteriaList(i).Criteria) & "]",
                                                                "",
                                                                0,
                                                                "")
                            TableExp.Trace(GGlobal.ErrMessage)
                        End If
                    Next
                End If
            End If
            ' These are read even when no limit code is set, in which case Limit1 is the empty
            ' object created above. They decide whether the group lists filter rows, separately
            ' from whether those lists are built.
            UseTicketAcc = Limit1.UseCriteria(GDeclaration.ERefCriteria.ERCTicketAcc)
            UseTicketType = Limit1.UseCriteria(GDeclaration.ERefCriteria.ERCTicketType)

            ' When the line uses no database reference info, no query runs and RSRunQuery stays
            ' Nothing. The insert loop below then produces exactly one row built from non-database
            ' values.
            OkCode = Line1.UseDBRefInfo()

            If OkCode Then
                TableExp.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMConsultingDB))
                Call frmWorking.DefInstance.DisplayStatus(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMConsultingDB) & "...")
                ' Each export type pairs a query builder with the data module that runs it, then
                ' builds only the lookup lists that type uses. A type not listed here runs no
                ' query and leaves RSRunQuery as Nothing.
                Select Case TableExp.TypeExp
                    Case GDeclaration.EExportType.EETPaymentOrder
                        Run = MakeQueryPaymentOrder(Line1, Limit1, _
                                                    TableExp.WorkingDate, _
                                                    GGCLient.GDeclaration.EPaymentOrderWorkTable.EPOWTRegleT, SQL)
                        If Run Then
                            Run = GGCLientGGCGlobal_definst.GGC.ExecuteQueryWithResultNoNbr(SQL, RSRunQuery)
                        End If
                    Case GDeclaration.EExportType.EETInvoicePayment
                        Run = MakeQueryInvoicePayment(Line1, Limit1, _
                                                            TableExp.WorkingDate, SQL)
                        If Run Then
                            Run = GInvoicingGIGlobal_definst.GI.ExecuteQueryWithResultNoNbr(SQL, RSRunQuery)
                        End If
                        If Run Then
                            Run = BuildCCs(Line1, Limit1, GDataGDGlobal_definst.GD.BaseType, CCs)
                        End If
                    ' For invoices the group lists still use ticket keys. Rows are matched to them
                    ' through the Reference and IType columns via GetTicketForInvoice, not through
                    ' ticket columns.
                    Case GDeclaration.EExportType.EETInvoice
                        Run = MakeQueryInvoice(Line1, Limit1, _
                                                    TableExp.WorkingDate, SQL)
                        If Run Then
                            Run = GInvoicingGIGlobal_definst.GI.ExecuteQueryWithResultNoNbr(SQL, RSRunQuery)
                        End If
                        If Run Then
                            Run = BuildCCs(Line1, Limit1, GDataGDGlobal_definst.GD.BaseType, CCs)
                        End If
                        If Run Then
                            Run = BuildAccs(Line1, Limit1, Accs)
                        End If
                        If Run Then
                            Run = BuildTTypes(Line1, Limit1, TTypes)
                        End If
                    Case GDeclaration.EExportType.EETPayment
                        Run = MakeQueryPayment(Line1, Limit1, _
                                                        TableExp.WorkingDate, SQL)
                        If Run Then
                            Run = GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(SQL, RSRunQuery)
                        End If
                        If Run Then
                            Run = BuildCCs(Line1, Limit1, GDataGDGlobal_definst.GD.BaseType, CCs)
                        End If
                    ' Sales, sales by CT number and vouchers build all four lists. Ts must exist
                    ' before the insert loop because it both filters rows and feeds ExpandTs.
                    Case GDeclaration.EExportType.EETSale
                        Run = MakeQuerySale(Line1, Limit1, _
                                            TableExp.WorkingDate, SQL)
                        If Run Then
                            Run = GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(SQL, RSRunQuery)
                        End If
                        If Run Then
                            Run = BuildAccs(Line1, Limit1, Accs)
                        End If
                        If Run Then
                            Run = BuildTTypes(Line1, Limit1, TTypes)
                        End If
                        If Run Then
                            Run = BuildTs(Line1, Limit1, Ts)
                        End If
                        If Run Then
                            Run = BuildCCs(Line1, Limit1, GDataGDGlobal_definst.GD.BaseType, CCs)
                        End If
                    Case GDeclaration.EExportType.EETSaleCTNum
                        Run = MakeQuerySaleCTNum(Line1, Limit1, _
                                            TableExp.WorkingDate, SQL)
                        If Run Then
                            Run = GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(SQL, RSRunQuery)
                        End If
                        If Run Then
                            Run = BuildAccs(Line1, Limit1, Accs)
                        End If
                        If Run Then
                            Run = BuildTTypes(Line1, Limit1, TTypes)
                        End If
                        If Run Then
                            Run = BuildTs(Line1, Limit1, Ts)
                        End If
                        If Run Then
                            Run = BuildCCs(Line1, Limit1, GDataGDGlobal_definst.GD.BaseType, CCs)
                        End If
                    Case GDeclaration.EExportType.EEVoucher
                        Run = MakeQueryVoucher(Line1, Limit1, _
                                            TableExp.WorkingDate, SQL)
                        If Run Then
                            Run = GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(SQL, RSRunQuery)
                        End If
                        If Run Then
                            Run = BuildAccs(Line1, Limit1, Accs)
                        End If
                        If Run Then
                            Run = BuildTTypes(Line1, Limit1, TTypes)
                        End If
                        If Run Then
                            Run = BuildTs(Line1, Limit1, Ts)
                        End If
                        If Run Then
                            Run = BuildCCs(Line1, Limit1, GDataGDGlobal_definst.GD.BaseType, CCs)
                        End If
                    Case GDeclaration.EExportType.EETContractCustomer
                        Run = MakeQueryCC(Line1, Limit1, TableExp.WorkingDate, SQL)
                        If Run Then
                            Run = GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(SQL, RSRunQuery)
                        End If
                    Case GDeclaration.EExportType.EEClient
                        Run = MakeQueryClient(Line1, Limit1, TableExp.WorkingDate, SQL)
                        If Run Then
                            Run = GGCLientGGCGlobal_definst.GGC.ExecuteQueryWithResultNoNbr(SQL, RSRunQuery)
                        End If
                    Case GDeclaration.EExportType.EEClientSale
                        Run = MakeQueryClientSale(Line1, Limit1, TableExp.WorkingDate, SQL)
                        If Run Then
                            Run = GGCLientGGCGlobal_definst.GGC.ExecuteQueryWithResultNoNbr(SQL, RSRunQuery)
                        End If
                        If Run Then
                            Run = BuildAccs(Line1, Limit1, Accs)
                        End If
                        If Run Then
                            Run = BuildTTypes(Line1, Limit1, TTypes)
                        End If
                    Case GDeclaration.EExportType.EEClientPayment
                        Run = MakeQueryClientPayment(Line1, Limit1, TableExp.WorkingDate, SQL)
                        If Run Then
                            Run = GGCLientGGCGlobal_definst.GGC.ExecuteQueryWithResultNoNbr(SQL, RSRunQuery)
                        End If
                    Case GDeclaration.EExportType.EEClientBadgeHisto
                        Run = MakeQueryBadgeHisto(Line1, Limit1, TableExp.WorkingDate, SQL)
                        If Run Then
                            Run = GGCLientGGCGlobal_definst.GGC.ExecuteQueryWithResultNoNbr(SQL, RSRunQuery)
                        End If
                    Case GDeclaration.EExportType.EETMileHisto
                        Run = MakeQueryMileHisto(Line1, Limit1, TableExp.WorkingDate, SQL)
                        If Run Then
                            Run = GGCLientGGCGlobal_definst.GGC.ExecuteQueryWithResultNoNbr(SQL, RSRunQuery)
                        End If
                End Select
                ' A failed query or list build lowers the error level to low and, for admin
                ' cashiers, traces the SQL text held at that point.
                If Not Run Then
                    GGlobal.GGEXPI.Error.Level = GBasic.GDeclaration.EErrorLevel.ERROR_LEVEL_LOW
                    If GGlobal.GGEXPI.Cashier.IsAdmin() Then
                        TableExp.Trace(SQL)
                    End If
                End If
            End If
            If Run Then
                ' Admin cashiers also see the successful query text in the trace.
                If GGlobal.GGEXPI.Cashier.IsAdmin() Then
                    TableExp.Trace(SQL)
                End If

                'creating the tmp table containing the result by line
                TableExp.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMCreatingWorkTable))


                ' The work table is created before any row is read; every insert below targets it
                ' as Tmp.
                Run = GGlobal.MLine.CreateTmpTable(Line1)
            End If

            ' In a grouped export, only the first table creates the sort table and records its
            ' line as FirstLine.
            If Run And GGlobal.MExport.GroupTableExp And GGlobal.MTableExp.CurrentNum = 1 Then
                GGlobal.MExport.FirstLine = Line1
                Run = GGlobal.MLine.CreateSortTable(Line1)
            End If

            If Run Then

                'filling in the table by reading the result set
                TableExp.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMInsertingData))
                Dim Fin As Boolean
                ' Fin defaults to False, so with no result set the loop body runs once and then
                ' stops at the Nothing check at the bottom.
                If Not RSRunQuery Is Nothing Then Fin = RSRunQuery.EOF

                Do While Not Fin
                    ' Each row starts accepted and is dropped by the first filter it fails. A
                    ' lookup that returns Nothing or an empty value rejects the row.
                    OkCode = True
                    If OkCode And Not Ts Is Nothing Then
                        ' Ts uses the same key form as BuildTs: trimmed company, code and minimum
                        ' unit run together, so company "C1", code "T" and minimum unit "5" give
                        ' "C1T5". Rows for tickets outside the limit's ticket restriction are not
                        ' found and are dropped.
                        Found = Ts.FindItem(Trim(RSRunQuery.rdoColumns("TicketCompanyCode").Value) & _
                                              Trim(RSRunQuery.rdoColumns("TicketCode").Value) & _
                                              Trim(RSRunQuery.rdoColumns("TicketMinUnit").Value))
                        OkCode = (Not Found Is Nothing) AndAlso (Found.Value <> "")
                    End If
                    'in the case of the groups only when limiting, we need to check wether the current
                    'ticket (row acc) is into one of the groups
                    If OkCode And Not Accs Is Nothing And UseTicketAcc Then
                        ' Invoice rows carry no ticket columns. Their key comes from the invoice
                        ' reference, or falls back to one of the system keys that BuildGroupList
                        ' always adds.
                        If TableExp.TypeExp = GDeclaration.EExportType.EETInvoice Then
                            TicketCode = GetTicketForInvoice(Trim(RSRunQuery.rdoColumns("Reference").Value), CShort(RSRunQuery.rdoColumns("IType").Value))
                            Found = Accs.FindItem(TicketCode)
                        Else
                            ' Group lists are keyed by code and minimum unit only, without the
                            ' company.
                            Found = Accs.FindItem(Trim(RSRunQuery.rdoColumns("TicketCode").Value) & _
                            Trim(RSRunQuery.rdoColumns("TicketMinUnit").Value))
                        End If
                        OkCode = (Not Found Is Nothing) AndAlso (Found.Value <> "")
                    End If
                    ' The type-group check runs only when the limit uses the ticket type
                    ' criterion. Otherwise TTypes, if built, serves only column expansion; the
                    ' same holds for Accs above.
                    If OkCode And Not TTypes Is Nothing And UseTicketType Then
                        If TableExp.TypeExp = GDeclaration.EExportType.EETInvoice Then
                            TicketCode = GetTicketForInvoice(Trim(RSRunQuery.rdoColumns("Reference").Value), CShort(RSRunQuery.rdoColumns("IType").Value))
                            Found = TTypes.FindItem(TicketCode)
                        Else
                            Found = TTypes.FindItem(Trim(RSRunQuery.rdoColumns("TicketCode").Value) & _
                            Trim(RSRunQuery.rdoColumns("TicketMinUnit").Value))
                        End If
                        OkCode = (Not Found Is Nothing) AndAlso (Found.Value <> "")
                    End If
                    ' A row whose CCCode is null or empty keeps the fresh empty string in Found
                    ' and is rejected. Once the contract customer list exists, only rows with a
                    ' listed customer pass.
                    If OkCode And Not CCs Is Nothing Then
                        Found = New GBasic.GBString
                        Call Found.SQLToVB(RSRunQuery.rdoColumns("CCCode"))
                        If Found.Value <> "" Then
                            Found = CCs.FindItem(Trim(RSRunQuery.rdoColumns("CCCode").Value))
                        End If
                        OkCode = (Not Found Is Nothing) AndAlso (Found.Value <> "")
                    End If
                    If OkCode Then
                        ' Values are appended in ColExpList order, so the columns of Tmp must
                        ' follow that same order.
                        SQL = "INSERT INTO Tmp VALUES ("
                        For i = 1 To Line1.ColExpList.Count
                            ColExp = Line1.ColExpList(i)
                            If i > 1 Then SQL = SQL & ","
                            If GGlobal.MRefInfo.IsDBRefInfo(ColExp.RefInfo_Code) Then
                                ' The source query exposes each expression's value as Col1, Col2
                                ' and so on, by its position in ColExpList.
                                Call ColExp.Val.SQLToVB(RSRunQuery.rdoColumns("Col" & i))
                                ' Expansions run only on non-empty database values, in the fixed
                                ' order below. A failing expansion ends the whole run.
                                If ColExp.Val.Value <> "" Then
                                    If ColExp.NeedExpandPaymentType Then
                                        Run = ColExp.ExpandPaymentType()
                                        If Not Run Then GoTo X
                                    End If
                                    If ColExp.NeedExpandCurrency Then
                                        Run = ColExp.ExpandCurrency()
                                        If Not Run Then GoTo X
                                    End If
                                    If ColExp.NeedExpandLuhnKey Then
                                        Run = ColExp.ExpandLuhnKey()
                                        If Not Run Then GoTo X
                                    End If
                                    If ColExp.NeedExpandSDValidity Then
                                        Run = ColExp.ExpandSDValidity()
                                        If Not Run Then GoTo X
                                    End If
                                    If ColExp.NeedExpandSDCustomerType Then
                                        Run = ColExp.ExpandSDCustomerType()
                                        If Not Run Then GoTo X
                                    End If
                                    If ColExp.NeedExpandNbRefUnit Then
                                        Run = ColExp.ExpandNbRefUnit()
                                        If Not Run Then GoTo X
                                    End If
                                    If ColExp.NeedExpandCC Then
                                        Run = ColExp.ExpandCC()
                                        If Not Run Then GoTo X
                                    End If
                                    If ColExp.NeedExpandTs Then
                                        Run = ColExp.ExpandTs(Ts)
                                        If Not Run Then GoTo X
                                    End If
                                    If ColExp.NeedExpandCategory Then
                                        Run = ColExp.ExpandCategory()
                                        If Not Run Then GoTo X
                                    End If
                                    If ColExp.NeedExpandAccs Or ColExp.NeedExpandTTypes Then
                                        ' For invoices the raw value is first mapped to a ticket
                                        ' key so it can be found in the group lists.
                                        If TableExp.TypeExp = GDeclaration.EExportType.EETInvoice Then
                                            ColExp.Val.Value = GetTicketForInvoice(ColExp.Val.Value, CShort(RSRunQuery.rdoColumns("IType").Value))
                                        End If
                                        ' Values that begin with "#" are left unexpanded. Only one
                                        ' group expansion applies; accounts win when both are
                                        ' requested.
                                        If VB.Left(ColExp.Val.Value, 1) <> "#" Then
                                            If ColExp.NeedExpandAccs Then
                                                Run = ColExp.ExpandAccs(Accs)
                                            ElseIf ColExp.NeedExpandTTypes Then
                                                Run = ColExp.ExpandTTypes(TTypes)
                                            End If
                                            If Not Run Then GoTo X
                                        End If
                                    End If
                                End If
                            Else
                                ' Columns without database reference info take their value from
                                ' the column expression itself.
                                ColExp.SetNoDBVal()
                            End If
                            ' An empty value and a fixed reference info both end up as the default
                            ' value, so a fixed column ignores whatever was read.
                            If ColExp.Val.Value = "" Or GGlobal.MRefInfo.IsFixedRefInfo(ColExp.RefInfo_Code) Then
                                ColExp.Val.Value = ColExp.DefaultValue
                            End If
                            If Not ColExp.RefInfo.IsNumeric Then GoTo EndLoop 'case of sign refinfo functions
                            Select Case ColExp.EarlyFunction
                                ' Minus negates only values that parse as numbers; for example
                                ' "12.5" becomes -12.5, and other text passes unchanged.
                                Case GDeclaration.EEarlyFunction.EEFMinus
                                    If VB.IsNumeric(ColExp.Val.Value) Then
                                        ColExp.Val.Value = -CDbl(ColExp.Val.Value)
                                    End If
                            End Select
EndLoop:
                            ' Sign late functions and boolean columns are written without
                            ' translation.
                            If ColExp.LateFunction = GDeclaration.ELateFunction.ELFSign Or ColExp.RefInfo.DataType = GDeclaration.ERefInfoDataType.EBool Then GoTo EndLoop2
                            Run = ColExp.Translate()
                            If Not Run Then GoTo X
EndLoop2:
                            ' Each value is formatted for SQL by its declared data type. A type
                            ' not listed here appends nothing after its comma.
                            Select Case ColExp.RefInfo.DataType
                                Case GDeclaration.ERefInfoDataType.EString
                                    Found = New GBasic.GBString
                                    Found.Value = ColExp.Val.Value
                                    SQL = SQL & GGlobal.VBToSQLWithPipe(Found)
                                Case GDeclaration.ERefInfoDataType.EInteger, GDeclaration.ERefInfoDataType.EDouble
                                    SQL = SQL & GGlobal.DblVBToSQL(ColExp.Val.Value)
                                Case GDeclaration.ERefInfoDataType.EDate
                                    ReferenceCurrent = New GBasic.GBDate
                                    ' A value that does not parse as a date is written as a null
                                    ' date instead of failing the row.
                                    If VB.IsDate(ColExp.Val.Value) Then
                                        ReferenceCurrent.Value = CDate(ColExp.Val.Value)
                                    Else
                                        ReferenceCurrent.SetDateNull()
                                    End If
                                    SQL = SQL & ReferenceCurrent.DateTimeVBtoSQL(GGlobal.WMDB.BaseType)
                                Case GDeclaration.ERefInfoDataType.EBool
                                    TmpBool = New GBasic.GBBoolean
                                    ' Boolean values skipped translation above, so the raw value
                                    ' is converted directly.
                                    TmpBool.Value = CBool(ColExp.Val.Value)
                                    SQL = SQL & TmpBool.VBtoSQL(GGlobal.WMDB.BaseType)
                            End Select
                        Next

                        SQL = SQL & ")"

                        ' Each accepted row is inserted as soon as it is built; a failed insert
                        ' ends the run.
                        If Run Then Run = GGlobal.WMDB.ExecuteQuery(SQL)
                        If Not Run Then GoTo X

                        TmpLineNum = TmpLineNum + 1
                        ' The status window is refreshed on every tenth insert (10, 20, 30 and so
                        ' on) rather than on every row.
                        If (TmpLineNum Mod 10) = 0 Then
                            Call frmWorking.DefInstance.DisplayStatus(TmpLineNum & " " & GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMInsertions))
                        End If

                    End If
                    ' Without a result set this ends the single pass described above.
                    If RSRunQuery Is Nothing Then
                        Fin = True
                    Else
                        RSRunQuery.MoveNext()
                        Fin = RSRunQuery.EOF
                    End If
                Loop
            End If

            If Run Then
                TableExp.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMInsertingData) & ": " & TmpLineNum & " " & GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMInsertions))

                ' The line runs only when at least one row was inserted. An empty result ends as a
                ' success, with only the trace showing zero insertions.
                If TmpLineNum > 0 Then
                    Run = Line1.Run()
                End If
            End If
        End If
' Common exit for success and failure; it is also reached directly when the line has no column
' expressions.
X:
        If Not Run Then
            TableExp.Trace(GGlobal.ErrMessage)
        End If
        TableExp.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMEndWork))

        ' Clearing the range stops a later run without a working date from reusing these dates.
        StartDate = Nothing
        EndDate = Nothing

        If Not RSRunQuery Is Nothing Then Call RSRunQuery.Close()

    End Function

    ''' <summary>
    ''' This and the four checks below share one test: the feature is allowed for every export type
    ''' except file paths.
    ''' </summary>
    Public Function IsOperationAllowed(ByRef TypeExp As GDeclaration.EExportType) As Boolean Implements GWTInterface.IsOperationAllowed
        IsOperationAllowed = (TypeExp <> GDeclaration.EExportType.EETFilePath)
    End Function

    Public Function IsLateFunctionAllowed(ByRef TypeExp As GDeclaration.EExportType) As Boolean Implements GWTInterface.IsLateFunctionAllowed
        IsLateFunctionAllowed = (TypeExp <> GDeclaration.EExportType.EETFilePath)
    End Function

    Public Function IsEarlyFunctionAllowed(ByRef TypeExp As GDeclaration.EExportType) As Boolean Implements GWTInterface.IsEarlyFunctionAllowed
        IsEarlyFunctionAllowed = (TypeExp <> GDeclaration.EExportType.EETFilePath)
    End Function

    Public Function IsBalancingAllowed(ByRef TypeExp As GDeclaration.EExportType) As Boolean Implements GWTInterface.IsBalancingAllowed
        IsBalancingAllowed = (TypeExp <> GDeclaration.EExportType.EETFilePath)
    End Function

    Public Function IsLimitAllowed(ByRef TypeExp As GDeclaration.EExportType) As Boolean Implements GWTInterface.IsLimitAllowed
        IsLimitAllowed = (TypeExp <> GDeclaration.EExportType.EETFilePath)
    End Function

    ''' <summary>
    ''' With Offset -1 and a batch range from day 10 to day 12, the range becomes day 9 to day 11.
    ''' With Offset 0 the fields refer to the batch date objects themselves. When there is no
    ''' working date or either batch date is missing, the fields are left as they are, which is
    ''' Nothing after an earlier run.
    ''' </summary>
    Private Sub GetRunningDatesWithOffset(ByRef TableExp As GTableExp)

        With TableExp
            If (.WorkingDate <> GDeclaration.EWorkingDate.EWDNone) _
               And Not GGlobal.MBatch.StartDate Is Nothing And Not GGlobal.MBatch.EndDate Is Nothing Then
                If .Offset = 0 Then
                    StartDate = GGlobal.MBatch.StartDate
                    EndDate = GGlobal.MBatch.EndDate
                Else
                    StartDate = New GBasic.GBDate
                    EndDate = New GBasic.GBDate
                    StartDate.Value = VB.DateAdd(VB.DateInterval.Day, .Offset, GGlobal.MBatch.StartDate.Value)
                    EndDate.Value = VB.DateAdd(VB.DateInterval.Day, .Offset, GGlobal.MBatch.EndDate.Value)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Looks up the reference as a ticket code usage of the current company. A found ticket returns
    ''' its code followed by its minimum unit, the key form used by the group lists; otherwise the
    ''' result is an empty string.
    ''' </summary>
    Private Function FindTicketFromInvoiceRef(ByRef Reference As String) As String
        Dim Tic As GData.GTicket

        Tic = GData.GDataProxy.GetTicket(New GBasic.GTicketCodeUsage(GGlobal.GGEXPI.Company.Code.Value, Reference))
        If Not Tic Is Nothing Then
            FindTicketFromInvoiceRef = Tic.Code.Value & CStr(Tic.MinUnit)
        Else
            FindTicketFromInvoiceRef = ""
        End If
    End Function

    ''' <summary>
    ''' An unresolved reference on a bed-fee invoice gives "SYS_ACC_BED", and on any other invoice
    ''' type gives "SYS_ACC_COM". Both keys are always present in the lists BuildGroupList returns.
    ''' </summary>
    Private Function GetTicketForInvoice(ByRef Reference As String, ByRef IType As GInvoicing.GDeclaration.EInvoiceType) As String
        Dim Tic As GData.GTicket

        Tic = New GData.GTicket
        Dim vTic As GBasic.GBString
        vTic = New GBasic.GBString

        GetTicketForInvoice = FindTicketFromInvoiceRef(Reference)
        If GetTicketForInvoice = "" Then
            Select Case IType
                Case GInvoicing.GDeclaration.EInvoiceType.EITBedFee
                    GetTicketForInvoice = "SYS_ACC_BED"
                Case Else
                    GetTicketForInvoice = "SYS_ACC_COM"
            End Select
        End If
    End Function

    ''' <summary>
    ''' Builds a map from ticket key (code followed by minimum unit) to group code for the current
    ''' company and the given group type. The map is restricted by the limit's ticket filter and,
    ''' when the limit holds the given criterion, by its group condition. It returns the query
    ''' result; the list is created even when the query fails.
    ''' </summary>
    Private Function BuildGroupList(ByRef Limit As GLimit, ByRef GroupCriteria As GDeclaration.ERefCriteria, _
                                    ByRef GroupType As GBasic.GBString, ByRef GroupList As GBasic.GCollectionGBString) As Boolean

        Dim RS As GBasic.GMDBResultSet = Nothing
        Dim SQL As String
        Dim Str As GBasic.GBString

        BuildGroupList = True

        GroupList = New GBasic.GCollectionGBString
        SQL = "SELECT DISTINCT T.Code,T.MinUnit,GT.Group_Code"
        SQL = SQL & " FROM Ticket as T, GroupTicket as GT"
        SQL = SQL & " WHERE GT.CompanyCode=T.CompanyCode"
        SQL = SQL & " AND GT.Ticket_Code=T.Code"
        SQL = SQL & " AND GT.Ticket_MinUnit=T.MinUnit"
        SQL = SQL & " AND T.CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal
        SQL = SQL & " AND GT.Group_Type" & GroupType.VBtoSQLEgal
        SQL = SQL & Limit.MakeQueryTs
        ' Only the first criterion equal to GroupCriteria adds a group condition. ERCNone adds
        ' none.
        If (Not Limit.CriteriaList Is Nothing) And (GroupCriteria <> GDeclaration.ERefCriteria.ERCNone) Then
            Dim i As Short
            Dim CritCount As Short
            CritCount = Limit.CriteriaList.Count
            For i = 1 To CritCount
                If Limit.CriteriaList(i).Criteria = GroupCriteria Then
                    SQL = SQL & Limit.MakeQueryLimit(GroupCriteria, "GT.Group_Code")
                    Exit For
                End If
            Next
        End If

        BuildGroupList = GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(SQL, RS)

        If BuildGroupList Then
            Str = New GBasic.GBString
            ' The two system keys map to themselves, so the fallback keys of GetTicketForInvoice
            ' are found with non-empty values.
            Str.Value = "SYS_ACC_COM"
            GroupList.Add(Str, Str.Value)
            Str = New GBasic.GBString
            Str.Value = "SYS_ACC_BED"
            GroupList.Add(Str, Str.Value)
            ' Any error raised while reading or adding a row is ignored, and execution carries on
            ' with the next statement.
            On Error Resume Next
            Do While Not RS.EOF
                Str = New GBasic.GBString
                Call Str.SQLToVB(RS.rdoColumns("Group_Code"))
                GroupList.Add(Str, Trim(RS.rdoColumns("Code").Value) & Trim(RS.rdoColumns("MinUnit").Value))
                Call RS.MoveNext()
            Loop
            On Error GoTo 0
        End If
        If Not RS Is Nothing Then Call RS.Close()

    End Function

    ''' <summary>
    ''' When neither the limit's account criterion nor the line's account group reference info is
    ''' used, returns True with Accs set to Nothing. That turns off the account filter in Run, and
    ''' account expansion then receives Nothing.
    ''' </summary>
    Private Function BuildAccs(ByRef Line As GLine, ByRef Limit As GLimit, ByRef Accs As GBasic.GCollectionGBString) As Boolean

        BuildAccs = True

        Accs = Nothing
        If Not Limit.UseCriteria(GDeclaration.ERefCriteria.ERCTicketAcc) AndAlso Not Line.UseRefInfo(GDeclaration.ERefInfoCode.ERITicketAccGroup_Code) Then
            GoTo X
        End If
        BuildAccs = BuildGroupList(Limit, _
                                    GDeclaration.ERefCriteria.ERCTicketAcc, _
                                    GDataGDGlobal_definst.GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.EGTTicketAcc), Accs)
X:
    End Function

    ''' <summary>
    ''' Same rule as BuildAccs, for the ticket type criterion and the ticket type group reference
    ''' info.
    ''' </summary>
    Private Function BuildTTypes(ByRef Line As GLine, ByRef Limit As GLimit, ByRef TTypes As GBasic.GCollectionGBString) As Boolean

        BuildTTypes = True

        TTypes = Nothing
        If Not Limit.UseCriteria(GDeclaration.ERefCriteria.ERCTicketType) AndAlso Not Line.UseRefInfo(GDeclaration.ERefInfoCode.ERITicketTypeGroup_Code) Then
            GoTo X
        End If
        BuildTTypes = BuildGroupList(Limit, _
                                    GDeclaration.ERefCriteria.ERCTicketType, _
                                    GDataGDGlobal_definst.GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.EGTTicketType), TTypes)
X:
    End Function

    ''' <summary>
    ''' Ts maps each ticket's company, code and minimum unit to its label. It is restricted by the
    ''' limit's ticket filter, so once built it also drops rows for other tickets in Run.
    ''' </summary>
    Private Function BuildTs(ByRef Line As GLine, ByRef Limit As GLimit, ByRef Ts As GBasic.GCollectionGBString) As Boolean
        Dim SQL As String
        Dim i As Short
        Dim RS As GBasic.GMDBResultSet = Nothing
        Dim T As GBasic.GBString

        BuildTs = True
        Ts = Nothing
        'we use Ts table only if there are ColExp with NeedExpandTs defined as True
        For i = 1 To Line.ColExpList.Count
            If Line.ColExpList(i).NeedExpandTs Then
                Ts = New GBasic.GCollectionGBString
                Exit For
            End If
        Next

        ' No column needs ticket labels, so this returns True with Ts set to Nothing. The query is
        ' skipped and Run applies no ticket filter.
        If Ts Is Nothing Then GoTo X

        SQL = "SELECT CompanyCode,Code,MinUnit,Label FROM Ticket"
        SQL = SQL & " WHERE CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal
        SQL = SQL & Limit.MakeQueryTs

        BuildTs = GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(SQL, RS)

        If BuildTs Then
            Do While Not RS.EOF
                T = New GBasic.GBString
                Call T.SQLToVB(RS.rdoColumns("Label"))

                Call Ts.Add(T, Trim(RS.rdoColumns("CompanyCode").Value) & Trim(RS.rdoColumns("Code").Value) & Trim(RS.rdoColumns("MinUnit").Value))
                Call RS.MoveNext()

            Loop
        End If
        If Not RS Is Nothing Then Call RS.Close()
X:
    End Function

End Class
