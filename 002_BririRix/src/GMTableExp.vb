' Loads, saves and deletes TableExp rows as GTableExp objects, and runs one table export by
' writing its section tags around the worker chosen for its type. Find reads one row by key, while
' the FindFirst and FindNext pairs walk table exports by export, by line or by limit, each pair
' keeping its open cursor in its own private field between calls. A FindFirst call must come
' before its FindNext calls. The cursor closes when a walk finds no rows or reaches EOF, and
' CloseAllResults closes whatever is still open. The Build helpers fill keyed collections of group
' codes, ticket labels and contract customer codes, filtered by a GLimit.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class GMTableExp
    Public RunningTableExp As GTableExp
    Public RunningTableExp_LineNum As Integer
    Public CurrentNum As Short

    Private Enum EGMTableExp
        ''' <summary>
        ''' Error code recorded by Find when the key matches no row or several rows.
        ''' </summary>
        ETableExpNotFound = 1
    End Enum

    Private Result As GBasic.GMDBResultSet
    ''' <summary>
    ''' Cursor of the FindFirstTableExpFromExport / FindNextTableExpFromExport walk. It stays open
    ''' between calls until a walk finds no rows or reaches EOF, and a new FindFirst call replaces
    ''' it.
    ''' </summary>
    Private ResultFromExport As GBasic.GMDBResultSet
    ''' <summary>
    ''' Cursor of the FindFirstTableExpUsingLimit / FindNextTableExpUsingLimit walk, kept the same
    ''' way as ResultFromExport.
    ''' </summary>
    Private ResultUsingLimit As GBasic.GMDBResultSet
    ''' <summary>
    ''' Cursor of the FindFirstTableExpUsingLine / FindNextTableExpUsingLine walk, kept the same way
    ''' as ResultFromExport.
    ''' </summary>
    Private ResultUsingLine As GBasic.GMDBResultSet

    Private Sub Class_Terminate_Renamed()
        RunningTableExp = Nothing
    End Sub

    ''' <summary>
    ''' Writes the start tag, then the worker output, then the end tag, and returns False as soon as
    ''' any step fails. GetWorker picks the worker from TableExp.TypeExp. Tags are written only when
    ''' the running export does not group its table exports and the tag is non-empty. The condition
    ''' uses And, not AndAlso, so RunningExport is read even when Ok is already False.
    ''' </summary>
    Public Function Run(ByRef TableExp As GTableExp) As Boolean
        Dim Worker As GWTInterface = Nothing
        Dim Ok As Boolean

        Ok = GetWorker(TableExp.TypeExp, Worker)
        If Ok And Not MExport.RunningExport.GroupTableExp.Value And TableExp.StartSectionTag.Value <> "" Then
            Ok = BatchFile.WriteLine_Renamed(TableExp.StartSectionTag.Value)
        End If
        If Ok Then
            Ok = Worker.Run(TableExp)
        End If
        If Ok And Not MExport.RunningExport.GroupTableExp.Value And TableExp.EndSectionTag.Value <> "" Then
            Ok = BatchFile.WriteLine_Renamed(TableExp.EndSectionTag.Value)
        End If
        Run = Ok
    End Function

    ''' <summary>
    ''' Builds one header line by joining a value for each column in list order, then writes it to
    ''' BatchFile.
    ''' </summary>
    Public Function WriteHeadLine(ByRef HeadLineType As GDeclaration.EHeadLineType, ByRef Line As GLine) As Boolean
        Dim ColExp As GColExp
        Dim Ok As Boolean
        Dim ColValue As String
        Dim HeadLine As String

        Ok = True
        ColValue = String.Empty
        HeadLine = String.Empty

        For Each ColExp In Line.ColExpList
            ' Separator columns are always translated and keep their own value whatever the header
            ' type. For example, columns with comments "Date" and "Amount" around a ";" separator
            ' give "Date;Amount".
            If (ColExp.RefInfo_Code = GDeclaration.ERefInfoCode.ERISeparator) Then
                Ok = ColExp.Translate()
                ColValue = ColExp.Val.Value
                ' A failed translation stops the loop before anything more is appended, and no
                ' line is written.
                If (Not Ok) Then Exit For
            Else
                Select Case HeadLineType
                    Case GDeclaration.EHeadLineType.EHLTRefInfoLabel
                        ColValue = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDRefInfo, ColExp.RefInfo_Code)
                    Case GDeclaration.EHeadLineType.EHLTColExpComment
                        ColValue = ColExp.Comment.Value
                End Select
            End If

            HeadLine = HeadLine & ColValue
        Next

        If (Ok) Then
            Ok = BatchFile.WriteLine_Renamed(HeadLine)
        End If

        Return Ok
    End Function

    ''' <summary>
    ''' Returns a comma-separated list of TypeExp codes that must not be offered. It is seeded with
    ''' "-1", so it is never empty and each added code follows a comma. If FindCompany fails, the
    ''' result is just "-1". If the company allows both options checked here, a call with
    ''' AllowFilePathType False returns "-1,32".
    ''' </summary>
    Function GetForbiddenTypeExpList(ByRef AllowFilePathType As Boolean) As String
        Dim Company As GData.GCompany
        Dim Ok As Boolean

        Company = New GData.GCompany

        Ok = UpgradeSupport.GDataGDGlobal_definst.GD.FindCompany(GGEXPI.Company.Code, Company)

        GetForbiddenTypeExpList = "-1"
        If Ok Then
            If Not AllowFilePathType Then
                'Input Export > PathFile
                GetForbiddenTypeExpList = GetForbiddenTypeExpList & "," & CStr(32)
            End If
            If Not Company.Allow("SEPFreeTimeCard") Then
                'Input Export > ICFC
                GetForbiddenTypeExpList = GetForbiddenTypeExpList & "," & CStr(2048)
            End If
            If Not Company.Allow("SCustomerRelationshipManagement") Then
                'Input Export > IAP
                GetForbiddenTypeExpList = GetForbiddenTypeExpList & "," & CStr(128)
                'Input Export > IAPQ
                GetForbiddenTypeExpList = GetForbiddenTypeExpList & "," & CStr(1024)
                'Input Export > IAPS
                GetForbiddenTypeExpList = GetForbiddenTypeExpList & "," & CStr(512)
                'Input Export > IAPH
                GetForbiddenTypeExpList = GetForbiddenTypeExpList & "," & CStr(256)
                ' This check sits inside the customer relationship check, so 16384 is added only
                ' when both options are disallowed.
                If Not Company.Allow("SEPLoyaltyMilesCard") Then
                    'Input Export > ObjectObject
                    GetForbiddenTypeExpList = GetForbiddenTypeExpList & "," & CStr(16384)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' The column list shared by Find and every FindFirst query. InitWithResult reads these names
    ''' from the row, so adding a column means changing this list, InitWithResult, AddNew and Update
    ''' together.
    ''' </summary>
    Private Function GetFieldList() As String
        GetFieldList = "TE.CompanyCode, TE.Code, TE.Label, TE.TypeExp, TE.WorkingDate"
        GetFieldList = GetFieldList & ", TE.Line_Code, TE.Limit_Code, TE.Offset, TE.StartSectionTag"
        GetFieldList = GetFieldList & ", TE.EndSectionTag, TE.HeadLineType"
    End Function

    ''' <summary>
    ''' Succeeds only when the query runs and returns exactly one row. If it returns zero rows or
    ''' duplicates, an ETableExpNotFound error is recorded with the code, and TableExp is left
    ''' untouched.
    ''' </summary>
    Public Function Find(ByVal CompanyCode As GBasic.GBString, ByVal Code As GBasic.GBString, ByRef TableExp As GTableExp) As Boolean
        ' This local hides the Result field, so Find never disturbs an open walk.
        Dim Result As GBasic.GMDBResultSet
        Dim SQL As String
        Dim NbResults As Integer

        Result = Nothing

        SQL = "SELECT " & GetFieldList()
        SQL = SQL & " FROM TableExp as TE"
        SQL = SQL & " WHERE Code" & Code.VBtoSQLEgal()
        SQL = SQL & " AND CompanyCode" & CompanyCode.VBtoSQLEgal()

        Find = MDB.ExecuteQueryWithResult(SQL, Result, NbResults)
        Find = Find And NbResults = 1
        If (Find) Then
            InitWithResult(Result, TableExp)
        Else
            GGEXPI.Error.Init(MMessage, EGGEXPDomain.EGGEXPDGMTableExp, EGMTableExp.ETableExpNotFound, 0, "GMGMTableExp", "Find", Code.Value, "", 0, "")
        End If
        ' The cursor is closed in both outcomes. Unlike the FindFirst methods, Find keeps no
        ' cursor.
        If Result IsNot Nothing Then Result.Close()
    End Function

    ''' <summary>
    ''' Starts a walk over the table exports linked to the export, in the link's NumOrder. It loads
    ''' the first row into TableExp and leaves ResultFromExport open for FindNextTableExpFromExport.
    ''' </summary>
    Public Function FindFirstTableExpFromExport(ByVal Export As GExport, ByRef TableExp As GTableExp) As Boolean
        Dim SQL As String
        Dim NbResults As Integer

        FindFirstTableExpFromExport = True

        SQL = "SELECT " & GetFieldList()
        SQL = SQL & " FROM TableExp as TE, ExportTableExp as ETE"
        SQL = SQL & " WHERE ETE.CompanyCode" & Export.CompanyCode.VBtoSQLEgal()
        SQL = SQL & " AND ETE.Export_Code" & Export.Code.VBtoSQLEgal()
        SQL = SQL & " AND ETE.CompanyCode=TE.CompanyCode"
        SQL = SQL & " AND ETE.TableExp_Code=TE.Code"
        SQL = SQL & " ORDER BY NumOrder"

        ' If the query itself fails, False is returned and ResultFromExport is not closed here.
        FindFirstTableExpFromExport = MDB.ExecuteQueryWithResult(SQL, ResultFromExport, NbResults)
        If (FindFirstTableExpFromExport) Then
            If (NbResults <> 0) Then
                InitWithResult(ResultFromExport, TableExp)
            Else
                ResultFromExport.Close()
                FindFirstTableExpFromExport = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Starts a walk over the company's table exports whose Line_Code is this line, ordered by
    ''' Code, and keeps the cursor in ResultUsingLine.
    ''' </summary>
    Public Function FindFirstTableExpUsingLine(ByVal Line As GLine, ByRef TableExp As GTableExp) As Boolean
        Dim SQL As String
        Dim NbResults As Integer

        FindFirstTableExpUsingLine = True

        SQL = "SELECT " & GetFieldList()
        SQL = SQL & " FROM TableExp as TE"
        SQL = SQL & " WHERE CompanyCode" & Line.CompanyCode.VBtoSQLEgal()
        SQL = SQL & " AND Line_Code" & Line.Code.VBtoSQLEgal()
        SQL = SQL & " ORDER BY Code"

        FindFirstTableExpUsingLine = MDB.ExecuteQueryWithResult(SQL, ResultUsingLine, NbResults)
        If (FindFirstTableExpUsingLine) Then
            If (NbResults <> 0) Then
                InitWithResult(ResultUsingLine, TableExp)
            Else
                ResultUsingLine.Close()
                FindFirstTableExpUsingLine = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Starts a walk over the company's table exports whose Limit_Code is this limit, ordered by
    ''' Code, and keeps the cursor in ResultUsingLimit.
    ''' </summary>
    Public Function FindFirstTableExpUsingLimit(ByVal Limit As GLimit, ByRef TableExp As GTableExp) As Boolean
        Dim SQL As String
        Dim NbResults As Integer

        FindFirstTableExpUsingLimit = True

        SQL = "SELECT " & GetFieldList()
        SQL = SQL & " FROM TableExp as TE"
        SQL = SQL & " WHERE CompanyCode" & Limit.CompanyCode.VBtoSQLEgal()
        SQL = SQL & " AND Limit_Code" & Limit.Code.VBtoSQLEgal()
        SQL = SQL & " ORDER BY Code"

        FindFirstTableExpUsingLimit = MDB.ExecuteQueryWithResult(SQL, ResultUsingLimit, NbResults)
        If (FindFirstTableExpUsingLimit) Then
            If (NbResults <> 0) Then
                InitWithResult(ResultUsingLimit, TableExp)
            Else
                ResultUsingLimit.Close()
                FindFirstTableExpUsingLimit = False
            End If
        End If
    End Function

    Public Function FindNextTableExpUsingLimit(ByRef TableExp As GTableExp) As Boolean
        FindNextTableExpUsingLimit = FindNextTableExpInResult(ResultUsingLimit, TableExp)
    End Function

    Public Function FindNextTableExpUsingLine(ByRef TableExp As GTableExp) As Boolean
        FindNextTableExpUsingLine = FindNextTableExpInResult(ResultUsingLine, TableExp)
    End Function

    Public Function FindNextTableExpFromExport(ByRef TableExp As GTableExp) As Boolean
        FindNextTableExpFromExport = FindNextTableExpInResult(ResultFromExport, TableExp)
    End Function

    ''' <summary>
    ''' Moves past the row already loaded by the FindFirst call or the previous FindNext call. At
    ''' EOF it closes the cursor and returns False without touching TableExp. Calling it again after
    ''' that works on a closed cursor.
    ''' </summary>
    Private Function FindNextTableExpInResult(ByRef Result As GBasic.GMDBResultSet, ByRef TableExp As GTableExp) As Boolean
        FindNextTableExpInResult = True
        Result.MoveNext()
        If Result.EOF Then
            Result.Close()
            FindNextTableExpInResult = False
        End If

        If FindNextTableExpInResult Then InitWithResult(Result, TableExp)
    End Function

    ''' <summary>
    ''' Closes every cursor field, for walks abandoned before EOF. Resume Next skips any error
    ''' raised by one Close, including on a field that is Nothing, so the remaining Close calls
    ''' still run.
    ''' </summary>
    Public Sub CloseAllResults()
        On Error Resume Next
        Result.Close()
        ResultFromExport.Close()
        ResultUsingLimit.Close()
        ResultUsingLine.Close()
    End Sub

    ''' <summary>
    ''' Copies the cursor's current row into TableExp. String fields go through SQLToVB, except
    ''' Label, which uses SQLToVBWithoutTrim. The numeric and date columns are assigned directly and
    ''' rely on Option Strict Off conversion.
    ''' </summary>
    Private Sub InitWithResult(ByVal Result As GBasic.GMDBResultSet, ByRef TableExp As GTableExp)
        TableExp.CompanyCode.SQLToVB(Result.rdoColumns("CompanyCode").Value)
        TableExp.Code.SQLToVB(Result.rdoColumns("Code").Value)
        TableExp.Label.Value = SQLToVBWithoutTrim(Result.rdoColumns("Label").Value)
        TableExp.TypeExp = Result.rdoColumns("TypeExp").Value
        TableExp.WorkingDate = Result.rdoColumns("WorkingDate").Value
        TableExp.Line_Code.SQLToVB(Result.rdoColumns("Line_Code").Value)
        TableExp.Limit_Code.SQLToVB(Result.rdoColumns("Limit_Code").Value)
        TableExp.Offset = Result.rdoColumns("Offset").Value
        TableExp.StartSectionTag.SQLToVB(Result.rdoColumns("StartSectionTag").Value)
        TableExp.EndSectionTag.SQLToVB(Result.rdoColumns("EndSectionTag").Value)
        TableExp.HeadLineType = Result.rdoColumns("HeadLineType").Value
    End Sub

    ''' <summary>
    ''' Fills GroupList with one group code per ticket. The tickets are the company's tickets chosen
    ''' by the limit's ticket clause, and the groups are those of the given group type. Entries are
    ''' keyed by the trimmed ticket Code followed by MinUnit. Ok is the query result, and GroupList
    ''' is always a new collection, even on failure.
    ''' </summary>
    Private Function BuildGroupList(ByVal Limit As GLimit, ByVal GroupCriteria As GDeclaration.ERefCriteria, ByVal GroupType As GBasic.GBString, ByRef GroupList As GBasic.GCollectionGBString) As Boolean
        ' Récupération de la liste des groupes à traiter 
        Dim SQL As String
        Dim Result As GBasic.GMDBResultSet = Nothing
        Dim Group As GBasic.GBString
        Dim Criteria As Short
        Dim NbCriteria As Short
        Dim Ok As Boolean

        Ok = True
        GroupList = New GBasic.GCollectionGBString

        ' Construction de la requête
        SQL = "SELECT DISTINCT T.Code,T.MinUnit,GT.Group_Code"
        SQL = SQL & " FROM Ticket as T, GroupTicket as GT"
        SQL = SQL & " WHERE GT.CompanyCode=T.CompanyCode"
        SQL = SQL & " AND GT.Ticket_Code=T.Code"
        SQL = SQL & " AND GT.Ticket_MinUnit=T.MinUnit"

        SQL = SQL & " AND T.CompanyCode" & GGEXPI.Company.Code.VBtoSQLEgal()
        SQL = SQL & " AND GT.Group_Type" & GroupType.VBtoSQLEgal()
        ' MakeQueryTs appends the limit's ticket restriction, the same clause BuildTs uses.
        SQL = SQL & Limit.MakeQueryTs()

        'Ecriture de la clause Where
        If Limit.CriteriaList IsNot Nothing And GroupCriteria <> GDeclaration.ERefCriteria.ERCNone Then
            NbCriteria = Limit.CriteriaList.Count
            For Criteria = 1 To NbCriteria
                If Limit.CriteriaList.Item(Criteria).Criteria = GroupCriteria Then
                    SQL = SQL & Limit.MakeQueryLimit(GroupCriteria, "GT.Group_Code")
                End If
            Next Criteria
        End If

        Ok = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(SQL, Result)
        If Ok Then
            ' Traitement du jeu d'information
            Group = New GBasic.GBString
            ' The two fixed entries are added first and are keyed by their own value.
            Group.Value = "SYS_ACC_COM"
            GroupList.Add(Group, Group.Value)
            Group = New GBasic.GBString
            Group.Value = "SYS_ACC_BED"
            GroupList.Add(Group, Group.Value)
            ' Resume Next lets a duplicate key be skipped. If a ticket belongs to two groups of
            ' this type, the row read first keeps the key, and the query has no ORDER BY. Example:
            ' Code "T1" and MinUnit "5" give the key "T15".
            On Error Resume Next
            Do While Not Result.EOF
                Group = New GBasic.GBString
                Group.SQLToVB(Result.rdoColumns("Group_Code"))
                GroupList.Add(Group, Trim(Result.rdoColumns("Code").Value) & Trim(Result.rdoColumns("MinUnit").Value))
                Result.MoveNext()
            Loop
            Result.Close()
            ' Error trapping is turned off again only when the query succeeded, because the Resume
            ' Next above is set only in that branch.
            On Error GoTo 0
        End If

        BuildGroupList = Ok
    End Function

    ''' <summary>
    ''' Accs stays Nothing and Ok stays True when neither the limit criteria nor any line column
    ''' uses ticket account groups. A Nothing collection therefore means it was not needed, not that
    ''' it failed.
    ''' </summary>
    Private Function BuildAccs(ByRef Line As GLine, ByRef Limit As GLimit, ByRef Accs As GBasic.GCollectionGBString) As Boolean
        Dim Ok As Boolean

        Ok = True
        Accs = Nothing

        If Limit.UseCriteria(GDeclaration.ERefCriteria.ERCTicketAcc) OrElse Line.UseRefInfo(GDeclaration.ERefInfoCode.ERITicketAccGroup_Code) Then
            Ok = BuildGroupList(Limit, GDeclaration.ERefCriteria.ERCTicketAcc, UpgradeSupport.GDataGDGlobal_definst.GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.EGTTicketAcc), Accs)
        End If

        BuildAccs = Ok
    End Function

    ''' <summary>
    ''' Works the same way as BuildAccs, for ticket type groups.
    ''' </summary>
    Private Function BuildTTypes(ByRef Line As GLine, ByRef Limit As GLimit, ByRef TTypes As GBasic.GCollectionGBString) As Boolean
        Dim Ok As Boolean

        Ok = True
        TTypes = Nothing

        If Limit.UseCriteria(GDeclaration.ERefCriteria.ERCTicketType) OrElse Line.UseRefInfo(GDeclaration.ERefInfoCode.ERITicketTypeGroup_Code) Then
            Ok = BuildGroupList(Limit, GDeclaration.ERefCriteria.ERCTicketType, UpgradeSupport.GDataGDGlobal_definst.GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.EGTTicketType), TTypes)
        End If

        BuildTTypes = Ok
    End Function

    ''' <summary>
    ''' Ts is created only if at least one column needs expanded tickets. Otherwise it stays
    ''' Nothing, no query runs, and the method returns True.
    ''' </summary>
    Private Function BuildTs(ByVal Line As GLine, ByVal Limit As GLimit, ByRef Ts As GBasic.GCollectionGBString) As Boolean
        Dim LgIndex As Short
        Dim NbCols As Short
        Dim SQL As String
        Dim Result As GBasic.GMDBResultSet = Nothing
        Dim Ok As Boolean
        Dim T As GBasic.GBString

        Ok = True
        Ts = Nothing

        NbCols = Line.ColExpList.Count

        For LgIndex = 1 To NbCols
            If Line.ColExpList.Item(LgIndex).NeedExpandTs Then
                Ts = New GBasic.GCollectionGBString
                Exit For
            End If
        Next LgIndex

        If Ts IsNot Nothing Then

            SQL = "SELECT CompanyCode,Code,MinUnit,Label FROM Ticket"
            SQL = SQL & " WHERE CompanyCode" & GGEXPI.Company.Code.VBtoSQLEgal()
            SQL = SQL & Limit.MakeQueryTs()

            Ok = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(SQL, Result)
            If Ok Then
                Do While Not Result.EOF
                    T = New GBasic.GBString
                    T.SQLToVB(Result.rdoColumns("Label"))
                    ' Maps each ticket to its label. The key is the trimmed CompanyCode, Code and
                    ' MinUnit joined with no separator, so company "C", code "T1" and unit "5"
                    ' give "CT15". A repeated key raises an error here, because this loop has no
                    ' error trapping.
                    Ts.Add(T, Trim(Result.rdoColumns("CompanyCode").Value) & Trim(Result.rdoColumns("Code").Value) & Trim(Result.rdoColumns("MinUnit").Value))
                    Result.MoveNext()
                Loop
                Result.Close()
            End If
        End If

        BuildTs = Ok
    End Function

    ''' <summary>
    ''' Built only when the limit filters on customer type or order entry. The result is a set of
    ''' contract customer codes, each keyed by its trimmed code. BaseType is passed on to
    ''' MakeQueryLimitBoolean along with the order entry column.
    ''' </summary>
    Private Function BuildCCs(ByVal Line As GLine, ByVal Limit As GLimit, ByVal BaseType As GBasic.GDeclaration.EDBDriverType, ByRef CCs As GBasic.GCollectionGBString) As Boolean
        Dim SQL As String
        Dim Result As GBasic.GMDBResultSet = Nothing
        Dim Ok As Boolean
        Dim CC As GBasic.GBString

        Ok = True
        CCs = Nothing

        ' This uses Or, not OrElse, so UseCriteria is called for both criteria every time.
        If Limit.UseCriteria(GDeclaration.ERefCriteria.ERCContractCustomerType) Or Limit.UseCriteria(GDeclaration.ERefCriteria.ERCCCOrderEntry) Then
            CCs = New GBasic.GCollectionGBString
            SQL = "SELECT Code,CustomerType"
            SQL = SQL & " FROM ContractCustomer"
            SQL = SQL & " WHERE CompanyCode" & GGEXPI.Company.Code.VBtoSQLEgal()
            SQL = SQL & Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCContractCustomerType, "CustomerType")
            SQL = SQL & Limit.MakeQueryLimitBoolean(GDeclaration.ERefCriteria.ERCCCOrderEntry, "OrderEntry", BaseType)
            Ok = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(SQL, Result)
            If Ok Then
                Do While Not Result.EOF
                    CC = New GBasic.GBString
                    CC.SQLToVB(Result.rdoColumns("Code"))
                    CCs.Add(CC, Trim(Result.rdoColumns("Code").Value))
                    Result.MoveNext()
                Loop
                Result.Close()
            End If
        End If

        BuildCCs = Ok
    End Function

    ''' <summary>
    ''' Returns True at once when no export uses this table export. Otherwise it lists each such
    ''' export as its name, code and label, shows the delete list, and returns True only if the
    ''' dialog ends with OK.
    ''' </summary>
    Public Function IsDeleteValid(ByVal TableExp As GTableExp) As Boolean
        Dim List As Collection = New Collection
        Dim Find As Boolean
        Dim DeleteList As GUI.GDeleteList = New GUI.GDeleteList
        Dim Export As GExport
        Dim Ok As Boolean

        Export = New GExport
        Ok = True

        Find = MExport.FindFirstExportUsingTableExp(TableExp, Export)
        Do While Find
            List.Add(MMessage.FindMessage(EGGEXPDomain.EGGEXPDObjectNames, EObjectName.EONExport) & " " & Export.Code.Value & " " & Export.Label.Value)
            Find = MExport.FindNextExportUsingTableExp(Export)
        Loop
        If List.Count > 0 Then
            DeleteList.EnableDelete = True
            DeleteList.ObjectCode = TableExp.Code.Value
            Ok = UpgradeSupport.GUIGUIGlobal_definst.GU.ShowDeleteList(DeleteList, List) = System.Windows.Forms.DialogResult.OK
        End If
        IsDeleteValid = Ok
    End Function

    ''' <summary>
    ''' When GCommit is True, this call opens its own transaction and passes Ok to EndTransaction.
    ''' When it is False, the caller must already manage one. The export links are removed before
    ''' the row, and they use GCommit False so they join the same transaction.
    ''' </summary>
    Public Function Delete(ByVal TableExp As GTableExp, ByVal GCommit As Boolean) As Boolean
        Dim Ok As Boolean
        Dim SQL As String

        Ok = True
        If GCommit Then
            Ok = MDB.BeginTransaction()
        End If
        If Ok Then
            Ok = UnlinkAllExportFromTableExp(TableExp, False)
        End If
        If Ok Then
            ' This runs only when unlinking succeeded, so a failed unlink leaves the TableExp row
            ' in place.
            SQL = "DELETE FROM TableExp WHERE Code" & TableExp.Code.VBtoSQLEgal()
            SQL = SQL & " AND CompanyCode" & TableExp.CompanyCode.VBtoSQLEgal()
            Ok = MDB.ExecuteQuery(SQL)
        End If

        If GCommit Then
            MDB.EndTransaction(Ok)
        End If
        Delete = Ok
    End Function

    ''' <summary>
    ''' Deletes every ExportTableExp link to this table export for its company. The exports
    ''' themselves are kept.
    ''' </summary>
    Private Function UnlinkAllExportFromTableExp(ByVal TableExp As GTableExp, ByVal GCommit As Boolean) As Boolean
        Dim Ok As Boolean
        Dim SQL As String

        Ok = True
        If GCommit Then
            Ok = MDB.BeginTransaction()
        End If
        If Ok Then
            SQL = "DELETE FROM ExportTableExp WHERE CompanyCode" & TableExp.CompanyCode.VBtoSQLEgal()
            SQL = SQL & " AND TableExp_Code" & TableExp.Code.VBtoSQLEgal()
            Ok = MDB.ExecuteQuery(SQL)
        End If

        If GCommit Then
            MDB.EndTransaction(Ok)
        End If
        UnlinkAllExportFromTableExp = Ok
    End Function

    ''' <summary>
    ''' Clears Line_Code on every table export of the company that points at the line. The table
    ''' exports are kept and only lose their line, so they no longer appear in
    ''' FindFirstTableExpUsingLine.
    ''' </summary>
    Public Function UnlinkAllTableExpFromLine(ByVal Line As GLine, ByVal GCommit As Boolean) As Boolean
        Dim Ok As Boolean
        Dim SQL As String

        Ok = True
        If GCommit Then
            Ok = MDB.BeginTransaction()
        End If
        ' Désaffectation de la PO de toutes les informations comptables
        If Ok Then
            SQL = "UPDATE TableExp SET Line_Code=NULL"
            SQL = SQL & " WHERE CompanyCode" & Line.CompanyCode.VBtoSQLEgal()
            SQL = SQL & " AND Line_Code" & Line.Code.VBtoSQLEgal()
            Ok = MDB.ExecuteQuery(SQL)
        End If

        If GCommit Then
            MDB.EndTransaction(Ok)
        End If
        UnlinkAllTableExpFromLine = Ok
    End Function

    ''' <summary>
    ''' Clears Limit_Code in the same way for the limit, so those table exports drop out of
    ''' FindFirstTableExpUsingLimit.
    ''' </summary>
    Public Function UnlinkAllTableExpFromLimit(ByVal Limit As GLimit, ByVal GCommit As Boolean) As Boolean
        Dim Ok As Boolean
        Dim SQL As String

        Ok = True
        If GCommit Then
            Ok = MDB.BeginTransaction()
        End If
        ' Désaffectation de la PO de toutes les informations comptables
        If Ok Then
            SQL = "UPDATE TableExp SET Limit_Code=NULL"
            SQL = SQL & " WHERE CompanyCode" & Limit.CompanyCode.VBtoSQLEgal()
            SQL = SQL & " AND Limit_Code" & Limit.Code.VBtoSQLEgal()
            Ok = MDB.ExecuteQuery(SQL)
        End If

        If GCommit Then
            MDB.EndTransaction(Ok)
        End If
        UnlinkAllTableExpFromLimit = Ok
    End Function

    ''' <summary>
    ''' Rewrites the editable columns of the row matched by CompanyCode and Code. TypeExp and the
    ''' key columns are not in the SET list, so they keep the values they had when the row was
    ''' inserted.
    ''' </summary>
    Public Function Update(ByVal TableExp As GTableExp, ByVal GCommit As Boolean) As Boolean
        Dim SQL As String
        Dim Ok As Boolean

        Ok = True
        If GCommit Then
            Ok = MDB.BeginTransaction()
        End If
        If Ok Then
            SQL = "UPDATE TableExp SET Label=" & TableExp.Label.VBtoSQL()
            SQL = SQL & ", Line_Code=" & TableExp.Line_Code.VBtoSQL()
            SQL = SQL & ", Limit_Code=" & TableExp.Limit_Code.VBtoSQL()
            ' WorkingDate, Offset and HeadLineType are concatenated as they are, without VBtoSQL,
            ' unlike the string fields.
            SQL = SQL & ", WorkingDate=" & TableExp.WorkingDate
            SQL = SQL & ", Offset=" & TableExp.Offset
            SQL = SQL & ", HeadLineType=" & TableExp.HeadLineType
            SQL = SQL & ", StartSectionTag=" & TableExp.StartSectionTag.VBtoSQL()
            SQL = SQL & ", EndSectionTag=" & TableExp.EndSectionTag.VBtoSQL()
            SQL = SQL & " WHERE Code" & TableExp.Code.VBtoSQLEgal()
            SQL = SQL & " AND CompanyCode" & TableExp.CompanyCode.VBtoSQLEgal()
            Ok = MDB.ExecuteQuery(SQL)
        End If

        If GCommit Then
            MDB.EndTransaction(Ok)
        End If
        Update = Ok
    End Function

    ''' <summary>
    ''' Inserts a full row. Each value below must stay in the same position as its column in the
    ''' column list, because the SQL is positional.
    ''' </summary>
    Public Function AddNew(ByVal TableExp As GTableExp, ByVal GCommit As Boolean) As Boolean
        Dim SQL As String
        Dim Ok As Boolean

        Ok = True
        If GCommit Then
            Ok = MDB.BeginTransaction()
        End If
        If Ok Then
            SQL = "INSERT INTO TableExp (CompanyCode,Code,Label,TypeExp,WorkingDate"
            SQL = SQL & ",Offset,Line_Code,Limit_Code,HeadLineType,StartSectionTag,EndSectionTag)"
            SQL = SQL & "VALUES(" & TableExp.CompanyCode.VBtoSQL()
            SQL = SQL & "," & TableExp.Code.VBtoSQL()
            SQL = SQL & "," & TableExp.Label.VBtoSQL()
            SQL = SQL & "," & TableExp.TypeExp
            SQL = SQL & "," & TableExp.WorkingDate
            SQL = SQL & "," & TableExp.Offset
            SQL = SQL & "," & TableExp.Line_Code.VBtoSQL()
            SQL = SQL & "," & TableExp.Limit_Code.VBtoSQL()
            SQL = SQL & "," & TableExp.HeadLineType
            SQL = SQL & "," & TableExp.StartSectionTag.VBtoSQL()
            SQL = SQL & "," & TableExp.EndSectionTag.VBtoSQL()
            SQL = SQL & ")"
            Ok = MDB.ExecuteQuery(SQL)
        End If

        If GCommit Then
            MDB.EndTransaction(Ok)
        End If
        AddNew = Ok
    End Function
End Class
