''' <summary>
''' One database connection, opened by DSN through ODBC (the project's odbc.ini). The SQL that
''' the code gives is run as written, after a small translation of what PostgreSQL spells
''' otherwise (TranslateSQL). A failure is recorded in GB.Error and traced, and the call
''' returns False.
''' </summary>
Public Class GMDB
    Implements IDisposable

    ''' <summary>Column names of the given SQL that PostgreSQL reserves.</summary>
    Private Shared ReadOnly ReservedNames As String() = {"check", "offset", "limit"}
    Private Shared ReadOnly Trace As New GBasicCS.GTrace(GBasicCS.TraceSourceEnum.GMDB)

    Private mConnection As OdbcConnection
    Private mTransaction As OdbcTransaction
    Private mTransactionDepth As Integer
    Private mTransactionFailed As Boolean
    Private mDSN As String = String.Empty

    Public ReadOnly Property DSN() As String
        Get
            Return mDSN
        End Get
    End Property

    Public ReadOnly Property BaseType() As GDeclaration.EDBDriverType
        Get
            Return GDeclaration.EDBDriverType.EDBPostgreSQL
        End Get
    End Property

    ''' <summary>
    ''' The DSN for a database name: a DSN as it is, or, for the path of a database file such
    ''' as "C:\G7\Message\GMGAutomat.mdb", the file's base name ("GMGAutomat").
    ''' </summary>
    Public Shared Function DSNName(ByVal Name As String) As String
        If String.IsNullOrEmpty(Name) Then Return String.Empty
        Name = Name.Trim()
        If Name.IndexOfAny(New Char() {"\"c, "/"c, ":"c}) >= 0 OrElse Name.EndsWith(".mdb", StringComparison.OrdinalIgnoreCase) Then
            Dim p As Integer = Name.LastIndexOfAny(New Char() {"\"c, "/"c, ":"c})
            Name = Name.Substring(p + 1)
            Dim dot As Integer = Name.LastIndexOf("."c)
            If dot > 0 Then Name = Name.Substring(0, dot)
        End If
        Return Name
    End Function

    ''' <summary>
    ''' Opens the DSN (or the DSN of a database file, see DSNName). False when it can't be opened.
    ''' </summary>
    Public Function Init(ByVal DSN As String, Optional ByVal ShowError As Boolean = True) As Boolean
        Dispose()
        mDSN = DSNName(DSN)
        Try
            mConnection = New OdbcConnection("DSN=" & mDSN)
            mConnection.Open()
            Return True
        Catch ex As Exception
            mConnection = Nothing
            Fail(ex, "Init", DSN)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Starts a transaction; calls may nest, and only the outermost EndTransaction ends it.
    ''' </summary>
    Public Function BeginTransaction() As Boolean
        If mConnection Is Nothing Then Return False
        Try
            If mTransactionDepth = 0 Then
                mTransaction = mConnection.BeginTransaction()
                mTransactionFailed = False
            End If
            mTransactionDepth += 1
            Return True
        Catch ex As Exception
            Fail(ex, "BeginTransaction", String.Empty)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Ends a transaction: the outermost call commits when every level ended with OK True, and
    ''' rolls back otherwise.
    ''' </summary>
    Public Function EndTransaction(ByVal OK As Boolean) As Boolean
        If mTransactionDepth = 0 Then Return False
        If Not OK Then mTransactionFailed = True
        mTransactionDepth -= 1
        If mTransactionDepth > 0 Then Return True
        Try
            If mTransactionFailed Then mTransaction.Rollback() Else mTransaction.Commit()
            Return True
        Catch ex As Exception
            Fail(ex, "EndTransaction", String.Empty)
            Return False
        Finally
            mTransaction.Dispose()
            mTransaction = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs a statement that returns no rows. Each "?" of the SQL takes the next of Values
    ''' (Nothing is NULL).
    ''' </summary>
    Public Function ExecuteQuery(ByVal SQL As String, ByVal ParamArray Values As Object()) As Boolean
        Try
            Using cmd As OdbcCommand = Command(SQL, Values)
                cmd.ExecuteNonQuery()
            End Using
            Return True
        Catch ex As Exception
            Fail(ex, "ExecuteQuery", SQL)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs a query; RS holds its rows and Number their count. True when the query ran, whether
    ''' or not it found rows. Each "?" of the SQL takes the next of Values.
    ''' </summary>
    Public Function ExecuteQueryWithResult(ByVal SQL As String, ByRef RS As GMDBResultSet, ByRef Number As Integer, ByVal ParamArray Values As Object()) As Boolean
        Dim table As DataTable = Query(SQL, Values)
        If table Is Nothing Then Return False
        RS = New GMDBResultSet(table)
        Number = table.Rows.Count
        Return True
    End Function

    Public Function ExecuteQueryWithResultNoNbr(ByVal SQL As String, ByRef RS As GMDBResultSet) As Boolean
        Return ExecuteQueryWithResult(SQL, RS, 0)
    End Function

    ''' <summary>The same, without the count.</summary>
    Public Function ExecuteQueryWithResult(ByVal SQL As String, ByRef RS As GMDBResultSet) As Boolean
        Return ExecuteQueryWithResult(SQL, RS, 0)
    End Function

    ''' <summary>
    ''' Runs a query with "?" parameters; the rows, or Nothing when it failed.
    ''' </summary>
    Public Function Query(ByVal SQL As String, ByVal Parameters As Object()) As DataTable
        Try
            Using cmd As OdbcCommand = Command(SQL, Parameters), adapter As New OdbcDataAdapter(cmd)
                Dim table As New DataTable
                adapter.Fill(table)
                Return table
            End Using
        Catch ex As Exception
            Fail(ex, "ExecuteQueryWithResult", SQL)
            Return Nothing
        End Try
    End Function

    Private Function Command(ByVal SQL As String, ByVal Parameters As Object()) As OdbcCommand
        If mConnection Is Nothing Then Throw New InvalidOperationException("The database is not open (GMDB.Init)")
        Dim cmd As New OdbcCommand(TranslateSQL(SQL), mConnection, mTransaction)
        If Parameters IsNot Nothing Then
            For Each p As Object In Parameters
                cmd.Parameters.AddWithValue("?", If(p, DBNull.Value))
            Next
        End If
        Return cmd
    End Function

    Private Sub Fail(ByVal ex As Exception, ByVal Method As String, ByVal SQL As String)
        Trace.Print(GBasicCS.TraceLevel.Error, "{0} [{1}] {2} : {3}", Method, mDSN, ex.Message, SQL)
        GBGlobal.GB.Error.InitWithString(ex.Message, GDeclaration.EErrorLevel.ELError, "GMDB", Method, SQL, ex.Message, 0, mDSN)
    End Sub

    ''' <summary>
    ''' Bridges what PostgreSQL reads otherwise than the given SQL: a bracketed name [Name] and
    ''' a column named with a word PostgreSQL reserves (Check, Offset, Limit) become quoted
    ''' names, in lower case as the schema's unquoted names are; Jet's "DELETE * FROM" becomes
    ''' "DELETE FROM". Text in quotes is left as is.
    ''' </summary>
    Public Shared Function TranslateSQL(ByVal SQL As String) As String
        If String.IsNullOrEmpty(SQL) Then Return SQL
        SQL = RegularExpressions.Regex.Replace(SQL, "^(\s*DELETE)\s+\*", "$1", RegularExpressions.RegexOptions.IgnoreCase)
        Dim sb As New StringBuilder(SQL.Length + 16)
        Dim i As Integer = 0
        While i < SQL.Length
            Dim c As Char = SQL(i)
            If c = "'"c OrElse c = """"c Then
                Dim j As Integer = i + 1
                While j < SQL.Length
                    If SQL(j) = c Then
                        If j + 1 < SQL.Length AndAlso SQL(j + 1) = c Then j += 1 Else Exit While
                    End If
                    j += 1
                End While
                j = Math.Min(j, SQL.Length - 1)
                sb.Append(SQL, i, j - i + 1)
                i = j + 1
            ElseIf c = "["c AndAlso SQL.IndexOf("]"c, i) > i Then
                Dim j As Integer = SQL.IndexOf("]"c, i)
                sb.Append(""""c).Append(SQL.Substring(i + 1, j - i - 1).ToLowerInvariant()).Append(""""c)
                i = j + 1
            ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                Dim j As Integer = i
                While j < SQL.Length AndAlso (Char.IsLetterOrDigit(SQL(j)) OrElse SQL(j) = "_"c)
                    j += 1
                End While
                Dim word As String = SQL.Substring(i, j - i)
                If Array.IndexOf(ReservedNames, word.ToLowerInvariant()) >= 0 Then
                    sb.Append(""""c).Append(word.ToLowerInvariant()).Append(""""c)
                Else
                    sb.Append(word)
                End If
                i = j
            Else
                sb.Append(c)
                i += 1
            End If
        End While
        Return sb.ToString()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If mTransaction IsNot Nothing Then
            mTransaction.Dispose()
            mTransaction = Nothing
        End If
        mTransactionDepth = 0
        If mConnection IsNot Nothing Then
            mConnection.Dispose()
            mConnection = Nothing
        End If
    End Sub
End Class
