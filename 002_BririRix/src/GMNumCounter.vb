''' <summary>
''' Reads and writes NumCounter rows keyed by CompanyCode and Code. In every write method, GCommit
''' True wraps the call in a transaction of its own. With False the caller owns the transaction and
''' must end it.
''' </summary>
Friend Class GMNumCounter
    'day20120119 - G7 && HHTIxnorel
    Private Enum EGMNumCounter
        ENumCounterNotFound
        ENumCounterExceeded
        ENumCounterOverFlow
    End Enum

    'Function AddNew
    '*******************
    'role : Adds a newly created NumCounter to the Database
    'return: Boolean
    'arguments: 
    '           - NumCounter
    '           - GCommit: control if update handle in local transaction
    'comment : always checck role in one class
    '*******************
    Public Function AddNew(ByVal NumCounter As GNumCounter, ByVal GCommit As Boolean) As Boolean
        Dim query As String
        'role : global to know how to handle error
        AddNew = True

        ' A failed BeginTransaction skips the insert, and EndTransaction then receives False.
        If GCommit Then AddNew = MDB.BeginTransaction()

        If AddNew Then
            ' The column list order must match the order of the values appended below.
            query = "INSERT INTO NumCounter (CompanyCode,Code,Label,CurrentValue"
            query = query & ",EndValue,StepValue,Comment)"

            query = query & "VALUES(" & NumCounter.CompanyCode.VBtoSQL
            query = query & "," & NumCounter.Code.VBtoSQL
            query = query & "," & NumCounter.Label.VBtoSQL
            query = query & "," & NumCounter.CurrentValue.VBtoSQL
            query = query & "," & NumCounter.EndValue.VBtoSQL
            query = query & "," & NumCounter.StepValue.VBtoSQL
            query = query & "," & NumCounter.Comment.VBtoSQL
            query = query & ")"

            AddNew = MDB.ExecuteQuery(query)
        End If

        ' EndTransaction is told whether every step succeeded.
        If GCommit Then MDB.EndTransaction(AddNew)

    End Function


    'Function Delete
    '*******************
    'role : deletes the NumCounter passed from the DataBase
    'return : Boolean
    'arguments: 
    '           - NumCounter
    '           - GCommit: control if update handle in local transaction
    'comment : always checck role in one class
    '*******************
    Public Function Delete(ByVal NumCounter As GNumCounter, ByVal GCommit As Boolean) As Boolean
        'role : global to know how to handle error
        Delete = True

        If GCommit Then Delete = MDB.BeginTransaction()

        ' Export columns are unlinked before the row is deleted, so none is left pointing at the
        ' counter. The delete runs only if the unlink succeeded.
        If Delete Then Delete = MColExp.UnlinkAllColExpFromNumCounter(NumCounter, False)


        If Delete Then
            Dim query As String
            query = "DELETE FROM NumCounter WHERE Code" & NumCounter.Code.VBtoSQLEgal
            query = query & " AND CompanyCode" & NumCounter.CompanyCode.VBtoSQLEgal

            Delete = MDB.ExecuteQuery(query)
        End If


        If GCommit Then MDB.EndTransaction(Delete)

    End Function

    'Function Update
    '*******************
    'role : Updates the current object into the Database
    'return : Boolean
    'arguments : 
    '            - NumCounter : the NumCounter to update
    '           - GCommit: control if update handle in local transaction
    'comment: What if the NumCounterCode is modified ??????????????? 
    '*******************
    Public Function Update(ByVal NumCounter As GNumCounter, ByVal GCommit As Boolean) As Boolean
        Dim query As String

        'role : global to know how to handle error
        Update = True

        If GCommit Then Update = MDB.BeginTransaction()

        If Update Then
            query = "UPDATE NumCounter SET Label=" & NumCounter.Label.VBtoSQL
            query = query & ",CurrentValue=" & NumCounter.CurrentValue.VBtoSQL
            query = query & ",EndValue=" & NumCounter.EndValue.VBtoSQL
            query = query & ",StepValue=" & NumCounter.StepValue.VBtoSQL
            query = query & ",Comment=" & NumCounter.Comment.VBtoSQL
            ' Code and CompanyCode are the key and are not in the SET list, so they cannot be
            ' changed here. If either differs from the stored row, another row or no row is
            ' updated.
            query = query & " WHERE Code" & NumCounter.Code.VBtoSQLEgal
            query = query & " AND CompanyCode" & NumCounter.CompanyCode.VBtoSQLEgal

            Update = MDB.ExecuteQuery(query)
        End If

        If GCommit Then MDB.EndTransaction(Update)

    End Function

    'Function Find
    '*****************
    'role : find in the DataBase the NumCounter which code was passed in the argument list
    'return : boolean
    'arguments : 
    '            - CompanyCode : company of the NumCounter to find
    '            - Code : code of the NumCounter to find
    '            - NumCounter : NumCounter object to fill
    'comment : 
    '*****************
    Public Function Find(ByVal CompanyCode As GBasic.GBString, ByVal Code As GBasic.GBString, ByRef NumCounter As GNumCounter) As Boolean
        Dim RdoResult As GBasic.GMDBResultSet = Nothing
        Dim query As String
        Dim NbRecords As Integer

        'initialisation 
        query = "SELECT " & GetFieldList()
        query = query & " FROM NumCounter WHERE Code" & Code.VBtoSQLEgal
        query = query & " AND CompanyCode" & CompanyCode.VBtoSQLEgal

        Find = GGlobal.MDB.ExecuteQueryWithResult(query, RdoResult, NbRecords)
        ' Success needs exactly one row. No match, or duplicate rows, logs error 44/0 and leaves
        ' NumCounter untouched.
        Find = Find And NbRecords = 1

        If Find Then
            Call InitWithResult(RdoResult, NumCounter)
        Else
            GGlobal.GGEXPI.Error.Init(GGlobal.MMessage, GDeclaration.EGGEXPDomain.EGGEXPDGMNumCounter, EGMNumCounter.ENumCounterNotFound, , "GMNumCounter", "Find", Code.Value)
        End If
        If Not RdoResult Is Nothing Then RdoResult.Close()
    End Function

    'Function GetFieldList
    '**************************
    'role : builds the list of fields to be read in the DataBase.
    'return : the field list (string).
    'arguments : none
    'comment : The order of the fields MUST be the same as the one
    '          of the related Field enumeration
    '**************************
    Private Function GetFieldList() As String
        ' InitWithResult reads these columns by name, so every column it reads must stay in this
        ' list.
        GetFieldList = "CompanyCode,Code,Label,CurrentValue,EndValue,StepValue,Comment"
    End Function

    'Function InitWithResult
    '***************
    'role : inits a NumCounter object with the first record of the ResultSet
    'return : Nothing
    'arguments : 
    '            - result : the ResultSet
    '            - NumCounter: NumCounter to Init
    'comment : 
    '***************
    Private Sub InitWithResult(ByVal result As GBasic.GMDBResultSet, ByRef NumCounter As GNumCounter)
        NumCounter.CompanyCode.SQLToVB(result.rdoColumns("CompanyCode").Value)
        NumCounter.Code.SQLToVB(result.rdoColumns("Code").Value)
        NumCounter.Label.SQLToVB(result.rdoColumns("Label").Value)
        ' CDbl throws on a Null column, so CurrentValue, EndValue and StepValue must not be Null
        ' in the table.
        NumCounter.CurrentValue.Value = CDbl(result.rdoColumns("CurrentValue").Value)
        NumCounter.EndValue.Value = CDbl(result.rdoColumns("EndValue").Value)
        NumCounter.StepValue.Value = CDbl(result.rdoColumns("StepValue").Value)
        NumCounter.Comment.SQLToVB(result.rdoColumns("Comment"))
    End Sub

    'Function IsDeleteValid
    '*********************
    'role : checks whether a NumCounter can be deleted or not.
    'return : 
    'arguments : 
    '            - NumCounter : NumCounter to be deleted
    'comment : 
    '*********************
    Public Function IsDeleteValid(ByVal NumCounter As GNumCounter) As Boolean
        Dim Lst As New Collection
        Dim DeleteCollection As New GUI.GDeleteList
        Dim ColExp As New GColExp
        Dim ColExpFound As Boolean

        'init
        IsDeleteValid = True
        ColExpFound = MColExp.FindFirstColExpUsingNumCounter(NumCounter, ColExp)

        ' Adds one line per export column that uses the counter. NumOrder is padded to two digits,
        ' so 7 gives "07".
        While ColExpFound
            Lst.Add(MMessage.FindMessage(EGGEXPDomain.EGGEXPDObjectNames, EObjectName.EONLine) & " " & _
                    ColExp.Line_Code.Value & " - " & _
                    MMessage.FindMessage(EGGEXPDomain.EGGEXPDObjectNames, EObjectName.EONColExp) & " " & _
                    ColExp.NumOrder.ToString("00"))
            ColExpFound = MColExp.FindNextColExpUsingNumCounter(ColExp)
        End While

        ' With no users the delete is allowed without asking. Otherwise the user must confirm the
        ' listed uses with OK.
        If Lst.Count > 0 Then
            DeleteCollection.EnableDelete = True
            DeleteCollection.ObjectCode = NumCounter.Code.Value
            IsDeleteValid = (UpgradeSupport.GUIGUIGlobal_definst.GU.ShowDeleteList(DeleteCollection, Lst) = Windows.Forms.DialogResult.OK)
        End If


    End Function

    'Function SetNextValue
    '*********************
    'role : gets the next value for a NumCounter
    'return : control if the value is valid or not
    'arguments : NumCounter : operation numcounter
    'comment : Here, no value is returned to the call. For isStart case.
    'day20100525 - Manage End Value
    '*********************
    Public Function SetNextValue(ByRef NumCounter As GNumCounter) As Boolean

        ' Adds one step without checking EndValue: 10 with step 5 gives 15, and a negative step
        ' counts down. Any error raised here is logged as 44/2 and returns False.
        On Error GoTo ErrorHandler
        'day20100525 - Manage End Value
        NumCounter.CurrentValue.Value = NumCounter.CurrentValue.Value + NumCounter.StepValue.Value


        SetNextValue = True

        Exit Function
ErrorHandler:
        'dayG7 - 20120119
        GGEXPI.Error.Init(MMessage, EGGEXPDomain.EGGEXPDGMNumCounter, EGMNumCounter.ENumCounterOverFlow, , "GMNumCounter", "Calculate", NumCounter.Code.Value)

        SetNextValue = False
    End Function

    'Function GetCurrentValue
    '*********************
    'role : gets the current value for a NumCounter
    'arguments : NumCounter : operation numcounter
    'comment : ajout d'un numcounter courant et d'un numcouner suivant: pour gérer deux numcounters par ceNum. 
    '*********************
    Public Function GetCurrentValue(ByVal NumCounter As GNumCounter, ByRef CurrentValue As String) As Boolean

        ' A counter past its end value logs error 44/1 with its code and current value.
        GetCurrentValue = Not NumCounter.IsExceeded()
        If Not GetCurrentValue Then
            'dayG7 - 20120119
            GGEXPI.Error.Init(MMessage, EGGEXPDomain.EGGEXPDGMNumCounter, EGMNumCounter.ENumCounterExceeded, , "GMNumCounter", "GetCurrentValue", NumCounter.Code.Value & "=" & NumCounter.CurrentValue.Value)

            ' In interactive runs the counter is shown so the user can correct it, then checked
            ' again. In automatic mode the call fails at once.
            If Not Automatic Then
                NumCounter.Show(True)
                GetCurrentValue = Not NumCounter.IsExceeded()
            End If
        End If

        ' CurrentValue is set only on success. On failure the caller's string is left as passed.
        If GetCurrentValue Then
            CurrentValue = CStr(NumCounter.CurrentValue.Value)
        End If

    End Function

    'Function IsCurrentValueExceeded
    '*********************
    'role : control the NumCounter
    'arguments :    Currentvalue
    '               endValue
    '               StepValue
    'comment : in progress
    '*********************
    Public Function IsCurrentValueExceeded(ByVal CurrentValue As Double, ByVal EndValue As Double, ByVal StepValue As Double) As Boolean
        'Ends loop if the step is negative and the current value is lower than the end value
        IsCurrentValueExceeded = (StepValue < 0 And CurrentValue < EndValue) Or _
                                     (StepValue > 0 And CurrentValue > EndValue)

    End Function
End Class
