''' <summary>
''' The library's own SQL on the main database: statements with ? parameters on an ODBC connection
''' to GD.DSN, and the conversions between the GBasic values of the data classes and the columns.
''' A failure is kept in GD.Error and answered by Nothing (Rows) or -1 (Execute).
''' </summary>
Friend Module GDB
    ''' <summary>
    ''' One connection for the whole library; Connection reopens it whenever it is not Open, so a
    ''' dropped link is replaced on the next statement.
    ''' </summary>
    Private mConnection As OdbcConnection
    ''' <summary>
    ''' Column lists per table, matched case-insensitively; Close does not clear it, so a list stays
    ''' as first read for the life of the process.
    ''' </summary>
    Private ReadOnly mColumns As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)

    Friend Function Connection() As OdbcConnection
        If mConnection Is Nothing OrElse mConnection.State <> ConnectionState.Open Then
            mConnection = New OdbcConnection("DSN=" & GD.DSN)
            mConnection.Open()
        End If
        Return mConnection
    End Function

    Friend Sub Close()
        If mConnection IsNot Nothing Then mConnection.Close()
        mConnection = Nothing
    End Sub

    Private Function Command(ByVal Sql As String, ByVal Args() As Object) As OdbcCommand
        ' ODBC binds ? markers by position: the p0, p1 names are only labels, so Args must come in
        ' the order of the ? marks, and Nothing is sent as DBNull.
        Dim Cmd As New OdbcCommand(Sql, Connection())
        For Each A As Object In Args
            Cmd.Parameters.AddWithValue("p" & Cmd.Parameters.Count, If(A, DBNull.Value))
        Next
        Return Cmd
    End Function

    ''' <summary>
    ''' On failure the message with the SQL goes to GD.Error and the caller gets Nothing, which
    ''' LoadWhere turns into False and ListOf into Nothing.
    ''' </summary>
    Friend Function Rows(ByVal Sql As String, ByVal ParamArray Args() As Object) As DataTable
        Try
            Dim Result As New DataTable
            Using Adapter As New OdbcDataAdapter(Command(Sql, Args))
                Adapter.Fill(Result)
            End Using
            Return Result
        Catch Ex As Exception
            GD.SetError("GDB", "Rows", Ex.Message & " (" & Sql & ")")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Answers the count of affected rows; -1 on failure keeps errors apart from 0, as Delete
    ''' (&gt;= 0) and Update (&gt; 0) rely on.
    ''' </summary>
    Friend Function Execute(ByVal Sql As String, ByVal ParamArray Args() As Object) As Integer
        Try
            Using Cmd As OdbcCommand = Command(Sql, Args)
                Return Cmd.ExecuteNonQuery()
            End Using
        Catch Ex As Exception
            GD.SetError("GDB", "Execute", Ex.Message & " (" & Sql & ")")
            Return -1
        End Try
    End Function

    ''' <summary>First column of the first row, Nothing when there is none.</summary>
    Friend Function Scalar(ByVal Sql As String, ByVal ParamArray Args() As Object) As Object
        ' No row, a NULL value and a failed query all give Nothing, so a caller cannot tell them
        ' apart.
        Dim T As DataTable = Rows(Sql, Args)
        If T Is Nothing OrElse T.Rows.Count = 0 OrElse IsDBNull(T.Rows(0)(0)) Then Return Nothing
        Return T.Rows(0)(0)
    End Function

    ''' <summary>Lower-case column names of a table, read once.</summary>
    Friend Function ColumnsOf(ByVal Table As String) As List(Of String)
        Dim Result As List(Of String) = Nothing
        If mColumns.TryGetValue(Table, Result) Then Return Result
        ' WHERE 1=0 yields no rows but the full column schema; a failure is not cached, so the
        ' next call tries again.
        Dim T As DataTable = Rows("SELECT * FROM " & Table & " WHERE 1=0")
        If T Is Nothing Then Return Nothing
        Result = New List(Of String)
        For Each C As DataColumn In T.Columns
            ' Stored in lower case, which MappedFields matches by lowering the column it derives
            ' from each field.
            Result.Add(C.ColumnName.ToLowerInvariant())
        Next
        mColumns(Table) = Result
        Return Result
    End Function

    Friend Function IsMappable(ByVal T As Type) As Boolean
        ' IsPrimitive takes in Integer, Short, Byte and Boolean fields; a field of any other type
        ' is left out of reads and writes.
        Return T Is GetType(GBString) OrElse T Is GetType(GBDate) OrElse T Is GetType(GBDouble) OrElse
            T Is GetType(GBBoolean) OrElse T Is GetType(GBLong) OrElse T Is GetType(GDevice.MediaKind) OrElse T.IsEnum OrElse T.IsPrimitive OrElse
            T Is GetType(String) OrElse T Is GetType(Date) OrElse T Is GetType(Decimal)
    End Function

    ''' <summary>The column value of a field value.</summary>
    Friend Function ToDb(ByVal V As Object) As Object
        If V Is Nothing Then Return DBNull.Value
        If TypeOf V Is GBString Then
            ' An empty string is stored as NULL, the mirror of FromDb reading NULL as "".
            If CType(V, GBString).Value = "" Then Return DBNull.Value
            Return CType(V, GBString).Value
        End If
        If TypeOf V Is GBDate Then
            If CType(V, GBDate).DateIsNull Then Return DBNull.Value
            Return CType(V, GBDate).Value
        End If
        If TypeOf V Is GBDouble Then
            If CType(V, GBDouble).DoubleIsNull Then Return DBNull.Value
            Return CType(V, GBDouble).Value
        End If
        ' GBBoolean and GBLong have no null form here: False and 0 are written as values.
        If TypeOf V Is GBBoolean Then Return CType(V, GBBoolean).Value
        If TypeOf V Is GBLong Then Return CType(V, GBLong).Value
        If TypeOf V Is GDevice.MediaKind Then Return CInt(CType(V, GDevice.MediaKind).Value)
        If V.GetType().IsEnum Then Return CInt(V)
        If TypeOf V Is Short OrElse TypeOf V Is Byte Then Return CInt(V)
        Return V
    End Function

    ''' <summary>The field value of a column value; GBasic values are filled in place.</summary>
    Friend Function FromDb(ByVal Current As Object, ByVal T As Type, ByVal V As Object) As Object
        Dim IsNull As Boolean = V Is Nothing OrElse IsDBNull(V)
        If T Is GetType(GBString) Then
            ' An existing GBasic object is filled in place, so other references to the field see
            ' the new value; a new one is made only when the field was Nothing.
            Dim S As GBString = If(CType(Current, GBString), New GBString)
            ' Trailing blanks are dropped, e.g. "AB  " reads as "AB".
            S.Value = If(IsNull, "", CStr(V).TrimEnd())
            Return S
        ElseIf T Is GetType(GBDate) Then
            Dim D As GBDate = If(CType(Current, GBDate), New GBDate)
            If IsNull Then D.SetDateNull() Else D.Value = CDate(V)
            Return D
        ElseIf T Is GetType(GBDouble) Then
            Dim D As GBDouble = If(CType(Current, GBDouble), New GBDouble)
            If IsNull Then D.SetNull() Else D.Value = CDbl(V)
            Return D
        ElseIf T Is GetType(GBBoolean) Then
            Dim B As GBBoolean = If(CType(Current, GBBoolean), New GBBoolean)
            B.Value = Not IsNull AndAlso CBool(V)
            Return B
        ElseIf T Is GetType(GBLong) Then
            Dim L As GBLong = If(CType(Current, GBLong), New GBLong)
            L.Value = If(IsNull, 0, CInt(V))
            Return L
        ElseIf T Is GetType(GDevice.MediaKind) Then
            If IsNull Then Return Nothing
            Return New GDevice.MediaKind(CType(CInt(V), GDevice.GDeclaration.MediaKindEnum))
        ElseIf T.IsEnum Then
            Return [Enum].ToObject(T, If(IsNull, 0, CInt(V)))
        ElseIf T Is GetType(String) Then
            Return If(IsNull, "", CStr(V).TrimEnd())
        ElseIf IsNull Then
            ' Other types get their default on NULL: 0 for numbers, False for Boolean, the minimum
            ' Date.
            Return Activator.CreateInstance(T)
        Else
            ' Converts the provider's type to the field's, e.g. a 64-bit count into an Integer
            ' field.
            Return Convert.ChangeType(V, T)
        End If
    End Function
End Module
