' Reads, writes and deletes ColExp rows, and turns each row's Val into output text. Two pairs of
' FindFirst and FindNext methods keep an open result set in a field between calls, one filtered by
' numeric counter and one by translation, and CloseAllResults closes whatever is still open.
' GetAllColExpFromLine loads a line's rows in NumOrder into a fresh list and loads each item's
' RefInfo, which FormatVal and the Expand methods later read through DataType and RefInfo_Code.
' The Expand methods replace Val with a value looked up from tickets, reference units, currencies,
' contract customers and other data, and FormatVal then applies the column format, the size limits
' and the empty-value rule. Many failures are reported through GGEXPI.Error, using codes from the
' private enum or a plain message.
Imports GBasic
Imports GData
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Friend Class GMColExp
    ''' <summary>
    ''' Error codes passed to GGEXPI.Error.Init under the EGGEXPDGMColExp domain. Members take
    ''' implicit values from 0 in declaration order, so inserting or reordering one changes the code
    ''' of every member after it.
    ''' </summary>
    Private Enum EGMColExp
        EFormatNotValid 'GMColExp
        ETextTruncated 'GMColExp
        ENumberTruncated 'GMColExp
        EDateTruncated 'GMColExp
        EExpandTsInvalid 'GMColExp
        EExpandAccsInvalid
        EDataTruncated
        EExpandTTypesInvalid
        EEmptyZoneNotAllowed
        ENbRefUnitNotCalculated
        EInvalidDataCarrier
    End Enum
    Private Result As GMDBResultSet
    ''' <summary>
    ''' Open cursor shared by FindFirstColExpUsingNumCounter and FindNextColExpUsingNumCounter.
    ''' FindFirst must run first. The result set is closed when the rows run out or by
    ''' CloseAllResults.
    ''' </summary>
    Private ResultUsingNumCounter As GMDBResultSet
    ''' <summary>
    ''' Plays the same role as ResultUsingNumCounter for the translation queries. The two cursors
    ''' are independent, so both iterations can be in progress at once.
    ''' </summary>
    Private ResultUsingTranslation As GMDBResultSet
    Private Translation As GTranslation

    Public Function FindFirstColExpUsingNumCounter(ByVal NumCounter As GNumCounter, ByRef ColExp As GColExp) As Boolean
        Dim mySQL As String
        Dim nbElem As Integer
        Dim returnValue As Boolean = True

        ' The field list is shared with the other SELECTs, so InitWithResult always finds the
        ' columns it reads by name.
        mySQL = "SELECT " & GetFieldList()
        mySQL = mySQL & " FROM ColExp as CE"
        ' VBtoSQLEgal supplies the comparison text that follows the column name, since no operator
        ' is written into the string here.
        mySQL = mySQL & " WHERE CE.CompanyCode" & NumCounter.CompanyCode.VBtoSQLEgal()
        mySQL = mySQL & " AND NumCounter_Code" & NumCounter.Code.VBtoSQLEgal()
        mySQL = mySQL & " ORDER BY NumOrder"
        ' nbElem receives the row count. A failed query returns False here without touching ColExp
        ' or closing anything.
        returnValue = MDB.ExecuteQueryWithResult(mySQL, ResultUsingNumCounter, nbElem)
        If returnValue Then
            ' Any nonzero count is treated as True. The first row fills ColExp, and the cursor
            ' stays open for FindNextColExpUsingNumCounter.
            If nbElem Then
                InitWithResult(ResultUsingNumCounter, ColExp)
            Else
                ' With no rows the cursor is closed at once, so the caller must not call FindNext
                ' after FindFirst returns False.
                ResultUsingNumCounter.Close()
                returnValue = False
            End If
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Call only after FindFirstColExpUsingNumCounter returned True, and stop once this returns
    ''' False; by then the result set is already closed.
    ''' </summary>
    Public Function FindNextColExpUsingNumCounter(ByRef ColExp As GColExp) As Boolean
        Return FindNextColExpInResult(ResultUsingNumCounter, ColExp)
    End Function

    ''' <summary>
    ''' Mirrors FindFirstColExpUsingNumCounter, but filters on Translation_Code and keeps its cursor
    ''' in ResultUsingTranslation. The parameter shadows the Translation field inside this method.
    ''' </summary>
    Public Function FindFirstColExpUsingTranslation(ByVal Translation As GTranslation, ByRef ColExp As GColExp) As Boolean
        Dim mySQL As String
        Dim nbElem As Integer
        Dim returnValue As Boolean = True

        mySQL = "SELECT " & GetFieldList()
        mySQL = mySQL & " FROM ColExp as CE"
        mySQL = mySQL & " WHERE CE.CompanyCode" & Translation.CompanyCode.VBtoSQLEgal()
        mySQL = mySQL & " AND Translation_Code" & Translation.Code.VBtoSQLEgal()
        mySQL = mySQL & " ORDER BY NumOrder"
        returnValue = MDB.ExecuteQueryWithResult(mySQL, ResultUsingTranslation, nbElem)
        If returnValue Then
            If nbElem Then
                InitWithResult(ResultUsingTranslation, ColExp)
            Else
                ResultUsingTranslation.Close()
                returnValue = False
            End If
        End If
        Return returnValue
    End Function

    Public Function FindNextColExpUsingTranslation(ByRef ColExp As GColExp) As Boolean
        Return FindNextColExpInResult(ResultUsingTranslation, ColExp)
    End Function

    ''' <summary>
    ''' Advances before reading because FindFirst already consumed the current row. On EOF the
    ''' result set is closed and ColExp is left as it was.
    ''' </summary>
    Private Function FindNextColExpInResult(ByVal Result As GMDBResultSet, ByRef ColExp As GColExp) As Boolean
        Dim returnValue As Boolean = True

        Result.MoveNext()
        If Result.EOF Then
            Result.Close()
            returnValue = False
        End If
        If returnValue Then
            InitWithResult(Result, ColExp)
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' These column names must match the ones read in InitWithResult; a column missing here breaks
    ''' the lookup by name for every row.
    ''' </summary>
    Private Function GetFieldList() As String
        Dim myList As String

        myList = "CE.CompanyCode, CE.Line_Code, CE.RefInfo_Code, CE.Translation_Code"
        myList = myList & ", CE.Val, CE.Operation, CE.LateFunction, CE.EarlyFunction"
        myList = myList & ", CE.Sort, CE.Visible, CE.SizeMin, CE.SizeMax"
        myList = myList & ", CE.FormatCol, CE.Comment, CE.NumOrder, CE.AllowEmpty, CE.AllowZero"
        myList = myList & ", CE.NumCounter_Code,CE.BalancingGroup"
        GetFieldList = myList
    End Function

    ''' <summary>
    ''' On Error Resume Next lets each Close run even when an earlier result set is Nothing or
    ''' already closed, so one failing Close does not skip the rest. Callers can use it after
    ''' leaving a FindNext loop early.
    ''' </summary>
    Public Sub CloseAllResults()

        On Error Resume Next
        Result.Close()
        ResultUsingNumCounter.Close()
        ResultUsingTranslation.Close()
    End Sub

    ''' <summary>
    ''' Clears the translation link on every matching ColExp of the translation's company; the rows
    ''' themselves stay.
    ''' </summary>
    Public Function UnlinkAllColExpFromTranslation(ByVal Translation As GTranslation, ByVal GCommit As Boolean) As Boolean
        Dim mySQL As String
        Dim returnValue As Boolean = True

        ' With GCommit, the statement runs in its own transaction and its outcome is passed to
        ' EndTransaction. Without it, the caller's transaction, if any, governs. If
        ' BeginTransaction fails, the UPDATE is skipped but EndTransaction is still called with
        ' False.
        If GCommit Then
            returnValue = MDB.BeginTransaction()
        End If
        If returnValue Then
            mySQL = "UPDATE ColExp SET Translation_Code=NULL"
            mySQL = mySQL & " WHERE CompanyCode" & Translation.CompanyCode.VBtoSQLEgal()
            mySQL = mySQL & " AND Translation_Code" & Translation.Code.VBtoSQLEgal()

            returnValue = MDB.ExecuteQuery(mySQL)
        End If
        If GCommit Then
            MDB.EndTransaction(returnValue)
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Follows the same pattern as UnlinkAllColExpFromTranslation, clearing NumCounter_Code
    ''' instead.
    ''' </summary>
    Public Function UnlinkAllColExpFromNumCounter(ByVal NumCounter As GNumCounter, ByVal GCommit As Boolean) As Boolean
        Dim mySQL As String
        Dim returnValue As Boolean = True

        If GCommit Then
            returnValue = MDB.BeginTransaction()
        End If
        If returnValue Then
            mySQL = "UPDATE ColExp SET NumCounter_Code=NULL"
            mySQL = mySQL & " WHERE CompanyCode" & NumCounter.CompanyCode.VBtoSQLEgal()
            mySQL = mySQL & " AND NumCounter_Code" & NumCounter.Code.VBtoSQLEgal()

            returnValue = MDB.ExecuteQuery(mySQL)
        End If
        If GCommit Then
            MDB.EndTransaction(returnValue)
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Removes every ColExp row of the line. GCommit works as in the unlink methods.
    ''' </summary>
    Public Function DeleteAllColExpFromLine(ByVal Line As GLine, ByVal GCommit As Boolean) As Boolean
        Dim mySQL As String
        Dim returnValue As Boolean = True

        If GCommit Then
            returnValue = MDB.BeginTransaction()
        End If
        If returnValue Then
            mySQL = "DELETE FROM ColExp WHERE CompanyCode" & Line.CompanyCode.VBtoSQLEgal()
            mySQL = mySQL & " AND Line_Code" & Line.Code.VBtoSQLEgal()
            returnValue = MDB.ExecuteQuery(mySQL)
        End If
        If GCommit Then
            MDB.EndTransaction(returnValue)
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' The column list and VALUES must stay in the same order, which differs from GetFieldList.
    ''' Adding a column means changing both lists here, plus GetFieldList and InitWithResult.
    ''' </summary>
    Public Function AddNew(ByVal ColExp As GColExp, ByVal GCommit As Boolean) As Boolean
        Dim mySQL As String
        Dim returnValue As Boolean = True

        If GCommit Then
            returnValue = MDB.BeginTransaction()
        End If
        If returnValue Then

            mySQL = "INSERT INTO ColExp (CompanyCode,Line_Code,RefInfo_Code,Translation_Code"
            mySQL = mySQL & ",Operation,LateFunction,EarlyFunction,Sort,Visible,Val,SizeMin,SizeMax"
            mySQL = mySQL & ",AllowEmpty,AllowZero,FormatCol,Comment,NumCounter_Code"
            mySQL = mySQL & ",BalancingGroup,NumOrder)"
            mySQL = mySQL & "VALUES (" & ColExp.CompanyCode.VBtoSQL()
            mySQL = mySQL & "," & ColExp.Line_Code.VBtoSQL()
            ' RefInfo_Code, Operation, LateFunction, EarlyFunction, Sort, SizeMin, SizeMax and
            ' NumOrder are concatenated as bare numbers, while text and code fields go through
            ' VBtoSQL.
            mySQL = mySQL & "," & ColExp.RefInfo_Code
            mySQL = mySQL & "," & ColExp.Translation_Code.VBtoSQL()
            mySQL = mySQL & "," & ColExp.Operation
            mySQL = mySQL & "," & ColExp.LateFunction
            mySQL = mySQL & "," & ColExp.EarlyFunction
            mySQL = mySQL & "," & ColExp.Sort
            ' Booleans take MDB.BaseType so the literal matches the connected database type.
            mySQL = mySQL & "," & ColExp.Visible.VBtoSQL(MDB.BaseType)
            ' Val goes through VBToSQLWithPipe and is read back with SQLToVBWithoutTrim in
            ' InitWithResult, unlike the other text fields; keep the two in step when changing
            ' either.
            mySQL = mySQL & "," & VBToSQLWithPipe(ColExp.Val)
            mySQL = mySQL & "," & ColExp.SizeMin
            mySQL = mySQL & "," & ColExp.SizeMax
            mySQL = mySQL & "," & ColExp.AllowEmpty.VBtoSQL(MDB.BaseType)
            mySQL = mySQL & "," & ColExp.AllowZero.VBtoSQL(MDB.BaseType)
            mySQL = mySQL & "," & ColExp.FormatCol.VBtoSQL()
            mySQL = mySQL & "," & ColExp.Comment.VBtoSQL()
            mySQL = mySQL & "," & ColExp.NumCounter_Code.VBtoSQL()
            mySQL = mySQL & "," & ColExp.BalancingGroup.VBtoSQL(MDB.BaseType)
            mySQL = mySQL & "," & ColExp.NumOrder
            mySQL = mySQL & ")"

            returnValue = MDB.ExecuteQuery(mySQL)

        End If
        If GCommit Then
            MDB.EndTransaction(returnValue)
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Line.ColExpList is replaced only when the query succeeds. It then becomes a new collection
    ''' in NumOrder order, which is empty when the line has no rows.
    ''' </summary>
    Public Function GetAllColExpFromLine(ByRef Line As GLine) As Boolean
        Dim mySQL As String
        Dim myResult As GMDBResultSet = Nothing
        Dim pColExp As GColExp
        Dim returnValue As Boolean = True

        mySQL = "SELECT " & GetFieldList()
        mySQL = mySQL & " FROM ColExp as CE"
        mySQL = mySQL & " WHERE CE.CompanyCode" & Line.CompanyCode.VBtoSQLEgal()
        mySQL = mySQL & " AND CE.Line_Code" & Line.Code.VBtoSQLEgal()
        mySQL = mySQL & " ORDER BY NumOrder"
        returnValue = MDB.ExecuteQueryWithResultNoNbr(mySQL, myResult)
        If returnValue Then
            Line.ColExpList = New GCollectionGColExp
            Do While Not myResult.EOF
                pColExp = New GColExp

                ' Each item gets its own GRefInfo, loaded from RefInfo_Code, because FormatVal and
                ' the Expand methods read DataType and IsNumeric from it. The result of Find is
                ' not checked.
                pColExp.RefInfo = New GRefInfo()
                InitWithResult(myResult, pColExp)
                pColExp.RefInfo.Find(pColExp.RefInfo_Code)


                Line.ColExpList.Add(pColExp, Nothing, Nothing, Nothing)
                myResult.MoveNext()
            Loop
            myResult.Close()
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Copies one row into ColExp by column name. The row must come from a SELECT built with
    ''' GetFieldList.
    ''' </summary>
    Private Sub InitWithResult(ByVal Result As GMDBResultSet, ByRef ColExp As GColExp)

        ColExp.CompanyCode.SQLToVB(Result.rdoColumns("CompanyCode").Value)
        ColExp.Line_Code.SQLToVB(Result.rdoColumns("Line_Code").Value)
        ColExp.RefInfo_Code = Result.rdoColumns("RefInfo_Code").Value
        ColExp.Translation_Code.SQLToVB(Result.rdoColumns("Translation_Code").Value)
        ColExp.Val.Value = SQLToVBWithoutTrim(Result.rdoColumns("Val").Value)
        ColExp.LateFunction = Result.rdoColumns("LateFunction").Value
        ColExp.EarlyFunction = Result.rdoColumns("EarlyFunction").Value
        ColExp.Operation = Result.rdoColumns("Operation").Value
        ColExp.Sort = Result.rdoColumns("Sort").Value
        ColExp.Visible.Value = Result.rdoColumns("Visible").Value
        ColExp.SizeMin = Result.rdoColumns("SizeMin").Value
        ColExp.SizeMax = Result.rdoColumns("SizeMax").Value
        ColExp.FormatCol.SQLToVB(Result.rdoColumns("FormatCol").Value)
        ColExp.Comment.SQLToVB(Result.rdoColumns("Comment").Value)
        ColExp.NumOrder = Result.rdoColumns("NumOrder").Value
        ColExp.AllowEmpty.Value = Result.rdoColumns("AllowEmpty").Value
        ColExp.AllowZero.Value = Result.rdoColumns("AllowZero").Value
        ColExp.NumCounter_Code.SQLToVB(Result.rdoColumns("NumCounter_Code").Value)
        ColExp.BalancingGroup.Value = Result.rdoColumns("BalancingGroup").Value
        ' DefaultValue keeps the stored Val, because later Expand and FormatVal calls overwrite
        ' Val in place.
        ColExp.DefaultValue = ColExp.Val.Value

    End Sub

    ''' <summary>
    ''' Steps run in a fixed order: clear null dates, apply FormatCol, enforce SizeMax, pad to
    ''' SizeMin, then reject empty values. Each later step runs only while returnValue is still
    ''' True. Val is changed in place even when a later step fails.
    ''' </summary>
    Public Function FormatVal(ByRef ColExp As GColExp) As Boolean
        Dim FormatedValString As String = ""
        Dim returnValue As Boolean = True
        Dim myDate As New GBDate

        ' A date value that GBDate reports as null becomes empty before formatting. It can still
        ' be padded by SizeMin or rejected by AllowEmpty below.
        If (ColExp.RefInfo.DataType = ERefInfoType.ERIT_DATE) And (ColExp.Val.Value <> "") Then
            myDate.Value = ColExp.Val.Value
            If myDate.DateIsNull() Then
                ColExp.Val.Value = ""
            End If
        End If

        If ColExp.FormatCol.Value <> "" Then
            ' Culture-aware .NET formatting is used only when the running batch names a culture
            ' and the type is double or date. Every other case uses VB6.Format.
            If (GGlobal.MBatch.RunningBatch.CultureName.Value <> "") And _
                ((ColExp.RefInfo.DataType = ERefInfoType.ERIT_DOUBLE) Or (ColExp.RefInfo.DataType = ERefInfoType.ERIT_DATE)) Then
                returnValue = FormatWithCulture(ColExp, ColExp.FormatCol.Value, FormatedValString)
            Else
                returnValue = BasicFormat(ColExp.Val.Value, ColExp.FormatCol.Value, FormatedValString)
            End If
            If returnValue Then
                'If returnvalue = True then the operation of formatvalue execute well
                ColExp.Val.Value = FormatedValString
            End If
        End If

        If returnValue Then
            ' Only a positive SizeMax is a limit; 0 means no maximum. Text is cut and logged at
            ' ERR_LOG level but still succeeds, while numbers, dates and other types fail without
            ' being cut. For example, SizeMax 3 turns text "ABCDE" into "ABC", but a number
            ' "12345" returns False.
            If ((ColExp.SizeMax > 0) And (Len(ColExp.Val.Value) > ColExp.SizeMax)) Then
                Select Case ColExp.RefInfo.DataType
                    Case ERefInfoType.ERIT_TEXT
                        ' The error is built before Left runs, so the logged value is the full
                        ' text.
                        GGEXPI.Error.Init(MMessage, EGGEXPDomain.EGGEXPDGMColExp, EGMColExp.ETextTruncated, EErrorLevel.ERR_LOG, "GMColExp", "FormatVal", ColExp.Val.Value, "", 0, "")
                        ColExp.Val.Value = Left(ColExp.Val.Value, ColExp.SizeMax)
                        ColExp.Trace(ErrMessage())
                        returnValue = True
                    Case ERefInfoType.ERIT_LONG, ERefInfoType.ERIT_DOUBLE
                        GGEXPI.Error.Init(MMessage, EGGEXPDomain.EGGEXPDGMColExp, EGMColExp.ENumberTruncated, EErrorLevel.ERR_ERROR, "GMColExp", "FormatVal", ColExp.Val.Value, "", 0, "")
                        ColExp.Trace(ErrMessage())
                        returnValue = False
                    Case ERefInfoType.ERIT_DATE
                        GGEXPI.Error.Init(MMessage, EGGEXPDomain.EGGEXPDGMColExp, EGMColExp.EDateTruncated, EErrorLevel.ERR_ERROR, "GMColExp", "FormatVal", ColExp.Val.Value, "", 0, "")
                        ColExp.Trace(ErrMessage())
                        returnValue = False
                    Case Else
                        GGEXPI.Error.Init(MMessage, EGGEXPDomain.EGGEXPDGMColExp, EGMColExp.EDataTruncated, EErrorLevel.ERR_ERROR, "GMColExp", "FormatVal", ColExp.Val.Value, "", 0, "")
                        ColExp.Trace(ErrMessage())
                        returnValue = False
                End Select
            End If
        End If
        If returnValue Then
            ' Example with SizeMin 5: a text or date "AB" becomes "AB   ", padded on the right,
            ' and a numeric "42" becomes "   42", padded on the left. A type that is neither keeps
            ' its length. An empty value is padded too, to five spaces, so it then passes the
            ' AllowEmpty test below.
            If ((ColExp.SizeMin > 0) And (Len(ColExp.Val.Value) < ColExp.SizeMin)) Then
                ' A column with the ELFSign late function is padded on the right even when its
                ' type is numeric, because this test comes before IsNumeric.
                If ((ColExp.RefInfo.DataType = ERefInfoType.ERIT_TEXT) Or _
                    (ColExp.RefInfo.DataType = ERefInfoType.ERIT_DATE) Or _
                    (ColExp.LateFunction = ELateFunction.ELFSign)) Then
                    ColExp.Val.Value = Left(ColExp.Val.Value & Space(ColExp.SizeMin), ColExp.SizeMin)
                ElseIf ColExp.RefInfo.IsNumeric() Then
                    ColExp.Val.Value = Right(Space(ColExp.SizeMin) & ColExp.Val.Value, ColExp.SizeMin)
                End If
            End If
        End If
        If returnValue Then
            ' This runs after padding, so only an empty value that was not padded fails here. The
            ' message names the column by NumOrder and RefInfo label but is not traced on ColExp.
            If Not (ColExp.AllowEmpty.Value) And (ColExp.Val.Value = "") Then
                GGEXPI.Error.Init(MMessage, EGGEXPDomain.EGGEXPDGMColExp, EGMColExp.EEmptyZoneNotAllowed, EErrorLevel.ERR_ERROR, "GMLine", "Run", " " & MMessage.FindMessage(EGGEXPDomain.EGGEXPDObjectNames, EObjectName.EONColExp) & " " & ColExp.NumOrder & " [" & MMessage.FindMessage(EGGEXPDomain.EGGEXPDRefInfo, ColExp.RefInfo_Code) & "]", "", 0, "")
                returnValue = False
            End If
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' When VB6.Format raises an error, control jumps to L0, which logs EFormatNotValid with the
    ''' format string and returns False, leaving FormatedVal unchanged.
    ''' </summary>
    Private Function BasicFormat(ByVal BasicVal As String, ByVal SFormat As String, ByRef FormatedVal As String) As Boolean
        On Error GoTo L0
        FormatedVal = VB6.Format(BasicVal, SFormat)
        Return True
L0:
        GGEXPI.Error.Init(MMessage, EGGEXPDomain.EGGEXPDGMColExp, EGMColExp.EFormatNotValid, EErrorLevel.ERR_ERROR, "GMColExp", "BasicFormat", SFormat, "", 0, "")
        Return False
    End Function

    ''' <summary>
    ''' Returns False without logging when the culture name is unknown or ToString rejects the
    ''' format, and FormatVal then returns False with no error of its own. Values that are not
    ''' numbers or dates pass through unchanged and count as success.
    ''' </summary>
    Private Function FormatWithCulture(ByVal Col As GColExp, ByVal SFormat As String, ByRef FormatedVal As String) As Boolean
        Dim coltoformat As System.Globalization.CultureInfo = Nothing
        Try
            ' Passing False ignores user overrides of the culture settings on the machine, so the
            ' output depends only on the culture name.
            coltoformat = New System.Globalization.CultureInfo(GGlobal.MBatch.RunningBatch.CultureName.Value, False)
        Catch ex As Exception
            Return False
        End Try

        Select Case Col.RefInfo.DataType
            Case ERefInfoType.ERIT_DOUBLE

                ' Non-numeric text passes through unchanged with True, so a bad value is not
                ' caught here.
                If Not IsNumeric(Col.Val.Value) Then
                    FormatedVal = Col.Val.Value
                    Return True
                End If

                Dim myNum As Double = CDbl(Col.Val.Value)
                Try
                    FormatedVal = myNum.ToString(SFormat, coltoformat)
                Catch ex As Exception
                    Return False
                End Try

            Case ERefInfoType.ERIT_DATE

                If Not IsDate(Col.Val.Value) Then
                    FormatedVal = Col.Val.Value
                    Return True
                End If

                Dim myDate As Date = CDate(Col.Val.Value)
                Try
                    FormatedVal = myDate.ToString(SFormat, coltoformat)
                Catch ex As Exception
                    Return False
                End Try


            ' FormatVal sends only double and date types here; any other type returns False.
            Case Else
                Return False
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Puts in Diff the raw Val minus its VB6-formatted value, that is, the rounding the format
    ''' introduces. With a point as decimal separator, Val 10.006 and format "0.00" give 10.006 -
    ''' 10.01 = -0.004. A conversion error jumps to L0 and the function ends returning False.
    ''' </summary>
    Public Function GetBalancingDiff(ByVal ColExp As GColExp, ByRef Diff As GBString) As Boolean
        Dim returnValue As Boolean
        Dim FormatedValString As String = ""

        On Error GoTo L0

        ' BasicFormat logs its own error on failure, and Diff is then left unchanged.
        returnValue = BasicFormat(ColExp.Val.Value, ColExp.FormatCol.Value, FormatedValString)
        If returnValue Then
            Diff.Value = CDbl(ColExp.Val.Value) - CDbl(FormatedValString)
        End If

        Return returnValue
L0:
    End Function

    ''' <summary>
    ''' Replaces Val with the entry keyed by Val in Ts. With no collection or no matching key, it
    ''' logs EExpandTsInvalid, traces on ColExp, leaves Val as it was and returns False.
    ''' </summary>
    Public Function ExpandTs(ByRef ColExp As GColExp, ByRef Ts As GCollectionGBString) As Boolean
        Dim myTs As GBString = New GBString
        Dim returnValue As Boolean = Not (Ts Is Nothing)

        If returnValue Then
            myTs = Ts.FindItem(ColExp.Val.Value)
            returnValue = Not (myTs Is Nothing)
        End If
        If returnValue Then
            ColExp.Val.Value = myTs.Value
        End If
        If Not returnValue Then
            GGEXPI.Error.Init(MMessage, EGGEXPDomain.EGGEXPDGMColExp, EGMColExp.EExpandTsInvalid, EErrorLevel.ERR_ERROR, "GMColExp", "ExpandTicket", ColExp.Val.Value, "", 0, "")
            ColExp.Trace(ErrMessage())
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Performs the same lookup as ExpandTs over Accs, reporting EExpandAccsInvalid.
    ''' </summary>
    Public Function ExpandAccs(ByRef ColExp As GColExp, ByRef Accs As GCollectionGBString) As Boolean
        Dim myAcc As GBString = New GBString
        Dim returnValue As Boolean = Not (Accs Is Nothing)

        If returnValue Then
            myAcc = Accs.FindItem(ColExp.Val.Value)
            returnValue = Not (myAcc Is Nothing)
        End If
        If returnValue Then
            ColExp.Val.Value = myAcc.Value
        End If
        If Not returnValue Then
            GGEXPI.Error.Init(MMessage, EGGEXPDomain.EGGEXPDGMColExp, EGMColExp.EExpandAccsInvalid, EErrorLevel.ERR_ERROR, "GMColExp", "ExpandAccs", ColExp.Val.Value, "", 0, "")
            ColExp.Trace(ErrMessage())
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Performs the same lookup as ExpandTs over TTypes, reporting EExpandTTypesInvalid.
    ''' </summary>
    Public Function ExpandTTypes(ByRef ColExp As GColExp, ByRef TTypes As GCollectionGBString) As Boolean
        Dim myTType As GBString = New GBString
        Dim returnValue As Boolean = Not (TTypes Is Nothing)

        If returnValue Then
            myTType = TTypes.FindItem(ColExp.Val.Value)
            returnValue = Not (myTType Is Nothing)
        End If
        If returnValue Then
            ColExp.Val.Value = myTType.Value
        End If
        If Not returnValue Then
            GGEXPI.Error.Init(MMessage, EGGEXPDomain.EGGEXPDGMColExp, EGMColExp.EExpandTTypesInvalid, EErrorLevel.ERR_ERROR, "GMColExp", "ExpandTTypes", ColExp.Val.Value, "", 0, "")
            ColExp.Trace(ErrMessage())
        End If
        Return returnValue
    End Function

    Public Function ExpandSDValidity(ByRef ColExp As GColExp) As Boolean
        Dim myDuration As Short
        Dim myVal As GBString = New GBString
        Dim returnValue As Boolean
        Dim myTicket As GTicket = Nothing
        Dim myCount As Integer
        myCount = 0
        ' Val holds only three of the four ticket fields, so a zero count is put in front to
        ' satisfy DecodeTicketString. For example, "P;C;2" becomes "0;P;C;2", giving duration 2
        ' and the ticket found from P and C. The count is not used.
        returnValue = DecodeTicketString("0;" + ColExp.Val.Value, myTicket, myDuration, myCount)
        If returnValue Then
            returnValue = GetSDValidity(myTicket.Code.Value, myDuration, myVal)
        End If
        ' On any failure Val becomes empty, and the method returns True regardless, so callers
        ' cannot see the failure from the result.
        ColExp.Val.Value = IIf(returnValue, myVal.Value, "")
        ExpandSDValidity = True

    End Function

    ''' <summary>
    ''' Decodes Val the same way as ExpandSDValidity, then calls GetSDCustomerType. Val becomes
    ''' empty on failure, and the method still returns True.
    ''' </summary>
    Public Function ExpandSDCustomerType(ByRef ColExp As GColExp) As Boolean
        Dim myDuration As Short
        Dim myVal As GBString = New GBString
        Dim myTicket As GTicket = Nothing
        Dim returnValue As Boolean
        Dim myCount As Integer
        myCount = 0
        returnValue = DecodeTicketString("0;" + ColExp.Val.Value, myTicket, myDuration, myCount)
        If returnValue Then
            returnValue = GetSDCustomerType(myTicket.Code.Value, myDuration, myVal)
        End If
        ColExp.Val.Value = IIf(returnValue, myVal.Value, "")
        ExpandSDCustomerType = True
    End Function

    ''' <summary>
    ''' Sets Val to duration times count times the ticket unit's number of reference units. On
    ''' failure Val becomes 0 and the method returns False.
    ''' </summary>
    Public Function ExpandNbRefUnit(ByRef ColExp As GColExp) As Boolean
        Dim myDuration As Integer
        Dim myDoubleElement As GBDouble = Nothing
        Dim returnValue As Boolean = True

        Dim myTicket As GTicket = Nothing
        Dim myCount As Integer
        myCount = 0


        ' A runtime error jumps to L0, which logs the exception and ends the function returning
        ' False without setting Val to 0.
        On Error GoTo L0
        'make the RefUnitList:
        If RefUnitList Is Nothing Then
            ' RefUnitList is filled once and reused by later calls. On a failed load it is reset
            ' to Nothing, so the next call tries again instead of using a partial list.
            RefUnitList = New GCollectionGBDouble
            returnValue = MakeRefUnitList(GGEXPI.Company.Code)
            If Not returnValue Then
                RefUnitList = Nothing
            End If
        End If

        'decode the ticketstring: TicketValue ; ProductTypeCode ; CustomerTypeCode ; duration
        If returnValue Then
            ' The ByRef Short duration field lands in myDuration and the leading count field in
            ' myCount. For "3;P;C;2" with 1.5 ref units, the result is 2 * 3 * 1.5 = 9.
            returnValue = DecodeTicketString(ColExp.Val.Value, myTicket, myDuration, myCount)

        End If
        If returnValue Then
            ' Looked up by the ticket's Unit_Code; the keys were stored trimmed in
            ' MakeRefUnitList.
            myDoubleElement = RefUnitList.FindItem(myTicket.Unit_Code.Value)

            ' For ERI_NbTicketRefUnit only the sign of the count is kept: -3 becomes -1, 3 becomes
            ' 1 and 0 stays 0. So "3;P;C;2" with 1.5 reference units gives 2 * 1 * 1.5 = 3 for
            ' this code.
            If ColExp.RefInfo_Code = ERefInfoCode.ERI_NbTicketRefUnit Then
                Select Case myCount
                    Case Is < 0
                        myCount = -1
                    Case Is > 0
                        myCount = 1
                End Select

            End If

            returnValue = Not (myDoubleElement Is Nothing)
        End If
        If returnValue Then
            ColExp.Val.Value = (myDuration * myCount) * myDoubleElement.Value
        Else
            ' The failure is logged at ERR_LOG level and Val is set to 0, so the output shows zero
            ' while the caller gets False.
            GGEXPI.Error.Init(MMessage, EGGEXPDomain.EGGEXPDGMColExp, EGMColExp.ENbRefUnitNotCalculated, EErrorLevel.ERR_LOG, "GMColExp", "ExpandNbRefUnit", ColExp.Val.Value, "", 0, "")
            ColExp.Trace(ErrMessage())
            ColExp.Val.Value = 0
        End If
        Return returnValue

L0:
        GGEXPI.Error.InitWithString("Error during ref unit calculation", EErrorLevel.ERR_ERROR, "GMColExp", "ExpandNbRefUnit", ColExp.Val.Value, Err.Description, Err.Number, "")

    End Function

    ''' <summary>
    ''' Expects Val as two numeric parts joined by a single hyphen, for example "123-45". A value
    ''' such as "12-3-4" or "12-AB" logs EInvalidDataCarrier and returns False, with Val unchanged
    ''' and no trace on ColExp. On success Val becomes the result of GGBasic.LuhnCheck on the two
    ''' parts.
    ''' </summary>
    Public Function ExpandLuhnKey(ByVal ColExp As GColExp) As Boolean
        Dim tDataCarrier As String()
        tDataCarrier = ColExp.Val.Value.Split("-")
        If tDataCarrier.Length <> 2 OrElse Not IsNumeric(tDataCarrier(0)) OrElse Not IsNumeric(tDataCarrier(1)) Then
            GGEXPI.Error.Init(MMessage, EGGEXPDomain.EGGEXPDGMColExp, EGMColExp.EInvalidDataCarrier, EErrorLevel.ERR_ERROR, "GMColExp", "ExpandLuhnKey", ColExp.Val.Value, "", 0, "")
            Return False
        End If
        ColExp.Val.Value = GGBasic.LuhnCheck(tDataCarrier(0), tDataCarrier(1))
        Return True
    End Function

    ''' <summary>
    ''' Fills RefUnitList with NumberOfRefUnit for each unit code of the company, filtered on the
    ''' fixed RefUnit value. The caller must have created RefUnitList first. The query runs through
    ''' GDataGDGlobal_definst.GD rather than MDB.
    ''' </summary>
    Private Function MakeRefUnitList(ByVal company As GBString) As Boolean
        Dim mySQL As String
        Dim myResult As GMDBResultSet = Nothing
        Dim pRefUnit As New GBDouble
        Dim pKey As String
        Dim returnValue As Boolean = True

        mySQL = "SELECT Code, NumberOfRefUnit FROM Unit"
        mySQL &= " WHERE CompanyCode " & company.VBtoSQLEgal
        mySQL &= " AND RefUnit=" & 5 'StandardpaymentRefUnit
        returnValue = GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(mySQL, myResult)
        If returnValue Then
            Do While Not myResult.EOF
                pRefUnit.SQLToVB(myResult.rdoColumns("NumberOfRefUnit").Value)
                pKey = Trim(myResult.rdoColumns("Code").Value)
                RefUnitList.Add(pRefUnit, pKey, Nothing, Nothing)

                myResult.MoveNext()
                ' A new GBDouble is made for every row after the Add, so each row's value is held
                ' in its own object.
                pRefUnit = New GBDouble
            Loop
            myResult.Close()
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Looks up the currency whose code is Val. Only the alphabetic-code and label references
    ''' change Val; any other RefInfo_Code leaves it unchanged, and the method still returns True
    ''' when the currency exists.
    ''' </summary>
    Public Function ExpandCurrency(ByRef ColExp As GColExp) As Boolean
        Dim returnValue As Boolean
        Dim Curr As New GCurrency

        returnValue = GDataGDGlobal_definst.GD.FindCurrency(ColExp.CompanyCode, ColExp.Val, Curr)
        If returnValue Then
            Select Case ColExp.RefInfo_Code
                Case ERefInfoCode.ERI_Currency_CodeAlpha
                    ColExp.Val.Value = Curr.CodeAlpha.Value
                Case ERefInfoCode.ERI_Currency_Label
                    ColExp.Val.Value = Curr.Label.Value
            End Select
        End If
        Return returnValue

    End Function

    ''' <summary>
    ''' Follows the same pattern for payment types; only ERI_PaymentType_Label replaces Val.
    ''' </summary>
    Public Function ExpandPaymentType(ByRef ColExp As GColExp) As Boolean

        Dim returnValue As Boolean
        Dim PT As New GPaymentType
        returnValue = GDataGDGlobal_definst.GD.FindPaymentType(ColExp.CompanyCode, ColExp.Val, PT)
        If returnValue Then
            Select Case ColExp.RefInfo_Code

                Case ERefInfoCode.ERI_PaymentType_Label
                    ColExp.Val.Value = PT.Label.Value

            End Select
        End If
        Return returnValue

    End Function
    ''' <summary>
    ''' Val must be three semicolon-separated fields: the two ticket codes and a duration that fits
    ''' in a Short. For example, "P;C;5" with ERIDuration gives the ticket's Unit_Code followed by
    ''' "05". Durations of 100 or more keep all their digits.
    ''' </summary>
    Public Function ExpandCategory(ByRef ColExp As GColExp) As Boolean
        ' Cat Valeur is supposed never empty
        Dim returnValue As Boolean = True
        Dim myTicket As GTicket = Nothing
        Dim myDuration As Short
        Dim NameTicket As String()
        NameTicket = ColExp.Val.Value.Split(";")
        ' AndAlso skips the parse when the number of fields is wrong.
        returnValue = NameTicket.Length = 3 AndAlso Short.TryParse(NameTicket(2), myDuration)
        If returnValue Then
            myTicket = GDataProxy.GetTicket(New GBString(NameTicket(0)), New GBString(NameTicket(1)), myDuration)
            returnValue = myTicket IsNot Nothing
        End If

        If returnValue Then
            Select Case ColExp.RefInfo_Code
                Case ERefInfoCode.ERIDuration
                    ColExp.Val.Value = myTicket.Unit_Code.Value & myDuration.ToString("00")
                Case ERefInfoCode.ERIProductType
                    ColExp.Val.Value = myTicket.ProductType_Code.Value
                Case ERefInfoCode.ERICustomerType
                    ColExp.Val.Value = myTicket.CustomerType_Code.Value
                Case ERefInfoCode.ERIUnit
                    ColExp.Val.Value = myTicket.Unit_Code.Value
                ' A RefInfo_Code outside the four handled ones counts as a failure and is logged
                ' like a bad value.
                Case Else
                    returnValue = False
            End Select
        End If
        If Not returnValue Then
            GGEXPI.Error.InitWithString("ExpandCategory failed", _
                             EErrorLevel.ERR_ERROR, _
                             "GMColExp", _
                             "ExpandCategory", _
                             ColExp.Val.Value, _
                             "", _
                             0, _
                             "")
        End If
        Return returnValue
    End Function


    ''' <summary>
    ''' Looks up the contract customer by Val in GGEXPI.Company.Code, not in ColExp.CompanyCode as
    ''' ExpandCurrency does. Codes not listed below leave Val unchanged, and the method returns True
    ''' whenever the customer is found.
    ''' </summary>
    Public Function ExpandCC(ByRef ColExp As GColExp) As Boolean
        Dim CC As New GContractCustomer
        Dim A As New GData.GAccount
        Dim returnValue As Boolean

        returnValue = GDataGDGlobal_definst.GD.FindContractCustomer(GGEXPI.Company.Code, ColExp.Val, CC)
        If returnValue Then
            Dim testReturnValue As Boolean
            Select Case ColExp.RefInfo_Code
                Case ERefInfoCode.ERI_CC_TaxID : ColExp.Val.Value = CC.TaxID.Value
                Case ERefInfoCode.ERI_CC_Name : ColExp.Val.Value = CC.Name.Value
                Case ERefInfoCode.ERI_CC_Address1 : ColExp.Val.Value = CC.Address1.Value
                Case ERefInfoCode.ERI_CC_Address2 : ColExp.Val.Value = CC.Address2.Value
                Case ERefInfoCode.ERI_CC_Address3 : ColExp.Val.Value = CC.Address3.Value
                Case ERefInfoCode.ERI_CC_PostCode : ColExp.Val.Value = CC.PostCode.Value
                Case ERefInfoCode.ERI_CC_Country : ColExp.Val.Value = CC.Country.Value
                Case ERefInfoCode.ERI_CC_Town : ColExp.Val.Value = CC.Town.Value
                Case ERefInfoCode.ERI_CC_TelephonNumber : ColExp.Val.Value = CC.TelephonNumber.Value
                Case ERefInfoCode.ERI_CC_FaxNumber : ColExp.Val.Value = CC.FaxNumber.Value
                Case ERefInfoCode.ERI_CC_Mail : ColExp.Val.Value = CC.Mail.Value
                Case ERefInfoCode.ERI_CC_Comment : ColExp.Val.Value = CC.Comment.Value
                Case ERefInfoCode.ERI_CC_Contract_Code : ColExp.Val.Value = CC.Contract_Code.Value
                Case ERefInfoCode.ERI_CC_Nationality : ColExp.Val.Value = CC.Nationality.Value
                Case ERefInfoCode.ERI_CC_Contract_Type : ColExp.Val.Value = CC.ContractType

                Case ERefInfoCode.ERI_CC_BillingPeriod : ColExp.Val.Value = CC.BillingPeriod.Value
                Case ERefInfoCode.ERI_CC_DateOfPayment : ColExp.Val.Value = CC.DateOfPayment.Value
                Case ERefInfoCode.ERI_CC_DateOfPaymentType : ColExp.Val.Value = CC.DateOfPaymentType.Value
                Case ERefInfoCode.ERI_CC_DefaultPayment : ColExp.Val.Value = CC.DefaultPayment.Value
                Case ERefInfoCode.ERI_CC_UpdateDate : ColExp.Val.Value = CC.UpdateDate.Value

                ' Bank fields come from the customer's account. With no AccountCode, or no account
                ' found, Val becomes empty and the method still returns True.
                Case ERefInfoCode.ERI_CC_IBAN_Num, _
                    ERefInfoCode.ERI_CC_IBAN_Label, _
                    ERefInfoCode.ERI_CC_IBAN_BankName, _
                    ERefInfoCode.ERI_CC_IBAN_BankBIC, _
                    ERefInfoCode.ERI_CC_IBAN_BankAddress1, _
                    ERefInfoCode.ERI_CC_IBAN_BankAddress2, _
                    ERefInfoCode.ERI_CC_IBAN_BankPostCode, _
                    ERefInfoCode.ERI_CC_IBAN_BankTown, _
                    ERefInfoCode.ERI_CC_IBAN_BankCountry


                    If CC.AccountCode.Value <> "" Then
                        testReturnValue = GDataGDGlobal_definst.GD.FindAccount(GGEXPI.Company.Code, CC.AccountCode, A)
                    Else
                        testReturnValue = False
                    End If
                    If testReturnValue Then
                        Select Case ColExp.RefInfo_Code

                            Case ERefInfoCode.ERI_CC_IBAN_BankName
                                ColExp.Val.Value = A.BankName.Value
                            Case ERefInfoCode.ERI_CC_IBAN_BankBIC
                                ColExp.Val.Value = A.BankBIC.Value
                            Case ERefInfoCode.ERI_CC_IBAN_BankAddress1
                                ColExp.Val.Value = A.BankAddress1.Value
                            Case ERefInfoCode.ERI_CC_IBAN_BankAddress2
                                ColExp.Val.Value = A.BankAddress2.Value
                            Case ERefInfoCode.ERI_CC_IBAN_BankPostCode
                                ColExp.Val.Value = A.BankPostCode.Value
                            Case ERefInfoCode.ERI_CC_IBAN_BankTown
                                ColExp.Val.Value = A.BankTown.Value
                            Case ERefInfoCode.ERI_CC_IBAN_BankCountry
                                ColExp.Val.Value = A.BankCountry.Value
                            Case ERefInfoCode.ERI_CC_IBAN_Num
                                A.Num.Replace(" ", "") : ColExp.Val.Value = A.Num.Value
                            Case ERefInfoCode.ERI_CC_IBAN_Label
                                ColExp.Val.Value = A.Label.Value
                        End Select
                    Else
                        ColExp.Val.Value = ""
                    End If
                Case ERefInfoCode.ERI_CC_LegalStatus : ColExp.Val.Value = CC.LegalStatus.Value
                Case ERefInfoCode.ERI_CC_ActivityCode : ColExp.Val.Value = CC.ActivityCode.Value
                Case ERefInfoCode.ERI_CC_BAddress1 : ColExp.Val.Value = CC.BAddress1.Value
                Case ERefInfoCode.ERI_CC_BAddress2 : ColExp.Val.Value = CC.BAddress2.Value
                Case ERefInfoCode.ERI_CC_BAddress3 : ColExp.Val.Value = CC.BAddress3.Value
                Case ERefInfoCode.ERI_CC_BPostCode : ColExp.Val.Value = CC.BPostCode.Value
                Case ERefInfoCode.ERI_CC_BTown : ColExp.Val.Value = CC.BTown.Value
                Case ERefInfoCode.ERI_CC_BCountry : ColExp.Val.Value = CC.BCountry.Value
                Case ERefInfoCode.ERI_CC_ContactName : ColExp.Val.Value = CC.ContactName.Value
                Case ERefInfoCode.ERI_CC_ContactSurname : ColExp.Val.Value = CC.ContactSurName.Value
                Case ERefInfoCode.ERI_CC_InsertDate : ColExp.Val.Value = CC.InsertDate.Value
                Case ERefInfoCode.ERI_CC_ExternRef : ColExp.Val.Value = CC.ExternRef.Value
                Case ERefInfoCode.ERI_CC_ContactJob : ColExp.Val.Value = CC.ContactJob.Value
                Case ERefInfoCode.ERI_CC_BContactName : ColExp.Val.Value = CC.BContactName.Value
                Case ERefInfoCode.ERI_CC_BTelephonNumber : ColExp.Val.Value = CC.BTelephonNumber.Value
                Case ERefInfoCode.ERI_CC_BFaxNumber : ColExp.Val.Value = CC.BFaxNumber.Value
                Case ERefInfoCode.ERI_CC_BMail : ColExp.Val.Value = CC.BMail.Value

            End Select
        End If
        Return returnValue

    End Function

    ''' <summary>
    ''' Fills Val from batch, export, table, season, user and currency state that needs no row
    ''' lookup. Codes not listed leave Val unchanged.
    ''' </summary>
    Public Sub SetNoDBVal(ByRef ColExp As GColExp)
        Select Case ColExp.RefInfo_Code
            Case ERefInfoCode.ERI_VersionG7
                ' Builds major.minor.private from the running assembly's file version, leaving the
                ' build part out, so a.b.c.d gives "a.b.d".
                ColExp.Val.Value = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMajorPart & "." & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMinorPart & "." & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FilePrivatePart
            Case ERefInfoCode.ERIStartDate
                ' Without a batch start or end date, the current time is used.
                If MBatch.StartDate Is Nothing Then ColExp.Val.Value = Now Else ColExp.Val.Value = MBatch.StartDate.Value
            Case ERefInfoCode.ERIEndDate
                If MBatch.EndDate Is Nothing Then ColExp.Val.Value = Now Else ColExp.Val.Value = MBatch.EndDate.Value
            Case ERefInfoCode.ERIStartRunDate
                ColExp.Val.Value = MBatch.StartRunDate.Value
            Case ERefInfoCode.ERI_Season_Code
                ColExp.Val.Value = GBasicGBGlobal_definst.GB.ActiveSeasonCode
            Case ERefInfoCode.ERI_Season_Label
                ColExp.Val.Value = GBasicGBGlobal_definst.GB.ActiveSeasonLabel
            Case ERefInfoCode.ERI_Season_StartDate
                ColExp.Val.Value = GDataGDGlobal_definst.GD.GDConfig.StartDate.Value
            Case ERefInfoCode.ERI_Season_EndDate
                ColExp.Val.Value = GDataGDGlobal_definst.GD.GDConfig.EndDate.Value
            Case ERefInfoCode.ERI_RunningBatch_Code
                ColExp.Val.Value = MBatch.RunningBatch.Code.Value
            Case ERefInfoCode.ERI_RunningBatch_Label
                ColExp.Val.Value = MBatch.RunningBatch.Label.Value
            Case ERefInfoCode.ERI_RunningBatch_UserCode
                ColExp.Val.Value = GGEXPI.Cashier.Code.Value
            Case ERefInfoCode.ERI_RunningExport_Code
                ColExp.Val.Value = MExport.RunningExport.Code.Value
            Case ERefInfoCode.ERI_RunningExport_Label
                ColExp.Val.Value = MExport.RunningExport.Label.Value
            Case ERefInfoCode.ERI_RunningExportNumOrder
                ColExp.Val.Value = MExport.RunningExport.NumOrder
            Case ERefInfoCode.ERI_RunningTableExp_Code
                ColExp.Val.Value = MTableExp.RunningTableExp.Code.Value
            Case ERefInfoCode.ERI_RunningTableExp_Label
                ColExp.Val.Value = MTableExp.RunningTableExp.Label.Value
            Case ERefInfoCode.ERI_RunningTableExpNumOrder
                ColExp.Val.Value = MTableExp.RunningTableExp.NumOrder
            Case ERefInfoCode.ERI_MainCurrency_Code
                ColExp.Val.Value = GDataGDGlobal_definst.GD.MainCurrency.Code.Value
            Case ERefInfoCode.ERI_MainCurrency_CodeAlpha
                ColExp.Val.Value = GDataGDGlobal_definst.GD.MainCurrency.CodeAlpha.Value
            Case ERefInfoCode.ERI_MainCurrency_Label
                ColExp.Val.Value = GDataGDGlobal_definst.GD.MainCurrency.Label.Value
        End Select
    End Sub

    ''' <summary>
    ''' Only ERI_ID_AmountHT columns with a FormatCol count as balancing, matching GetBalancingDiff,
    ''' which needs a format to compare against.
    ''' </summary>
    Public Function IsBalancingColExp(ByRef ColExp As GColExp) As Boolean
        Dim returnValue As Boolean
        Select Case ColExp.RefInfo_Code
            Case ERefInfoCode.ERI_ID_AmountHT
                returnValue = ColExp.FormatCol.Value <> ""
            Case Else
                returnValue = False
        End Select
        Return returnValue
    End Function

    ''' <summary>
    ''' nbr is reset to 0 first, so it stays 0 when the query fails. Only rows whose BalancingGroup
    ''' equals True, in the database's literal form, are counted.
    ''' </summary>
    Public Function CountBalancingColExpFromLine(ByRef Line As GLine, ByRef nbr As Integer) As Boolean
        Dim mySQL As String
        Dim myResult As GMDBResultSet = Nothing
        Dim returnValue As Boolean

        nbr = 0
        mySQL = "SELECT Count(*) as nbr FROM ColExp"
        mySQL = mySQL & " WHERE CompanyCode" & Line.CompanyCode.VBtoSQLEgal()
        mySQL = mySQL & " AND Line_Code" & Line.Code.VBtoSQLEgal()
        mySQL = mySQL & " AND BalancingGroup = " & New GBasic.GBBoolean(True).VBtoSQL(MDB.BaseType)
        returnValue = MDB.ExecuteQueryWithResultNoNbr(mySQL, myResult)
        If returnValue Then
            nbr = myResult.rdoColumns("nbr").Value
            myResult.Close()
        End If

        Return returnValue

    End Function
    ''' <summary>
    ''' Expects exactly four fields, "count;code;code;duration", where count must parse as Integer
    ''' and duration as Short. For example, "2;P;C;1" gives count 2, duration 1 and the ticket found
    ''' by P, C and 1. A duration such as 40000 fails TryParse, and the whole decode returns False.
    ''' </summary>
    Private Function DecodeTicketString(ByVal ticketValue As String, ByRef ticket As GTicket, ByRef duration As Short, ByRef count As Integer) As Boolean

        Dim NameTicket As String()
        Dim returnvalue As Boolean = True

        NameTicket = ticketValue.Split(";")
        ' AndAlso stops at the first failed test, so on failure duration and count may be only
        ' partly written; callers check the result before using them.
        returnvalue = NameTicket.Length = 4 AndAlso Short.TryParse(NameTicket(3), duration) AndAlso Integer.TryParse(NameTicket(0), count)
        If returnvalue Then
            ticket = GDataProxy.GetTicket(New GBString(NameTicket(1)), New GBString(NameTicket(2)), duration)
            returnvalue = ticket IsNot Nothing
        End If
        Return returnvalue

    End Function

End Class
