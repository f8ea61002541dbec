''' <summary>
''' Reads and writes rows through GMDB with parameters; a NULL column reads as the type's empty value.
''' </summary>
Friend Module GDBRow

    Friend Function GetString(ByVal row As DataRow, ByVal column As String) As String
        If IsDBNull(row(column)) Then Return "" Else Return CStr(row(column))
    End Function

    Friend Function GetInteger(ByVal row As DataRow, ByVal column As String) As Integer
        If IsDBNull(row(column)) Then Return 0 Else Return CInt(row(column))
    End Function

    Friend Function GetBoolean(ByVal row As DataRow, ByVal column As String) As Boolean
        If IsDBNull(row(column)) Then Return False Else Return CBool(row(column))
    End Function

    Friend Function GetDecimal(ByVal row As DataRow, ByVal column As String) As Decimal
        If IsDBNull(row(column)) Then Return 0 Else Return CDec(row(column))
    End Function

    Friend Function GetDate(ByVal row As DataRow, ByVal column As String) As Date
        If IsDBNull(row(column)) Then Return Date.MinValue Else Return CDate(row(column))
    End Function

    Friend Function GetBytes(ByVal row As DataRow, ByVal column As String) As Byte()
        If IsDBNull(row(column)) Then Return Nothing Else Return CType(row(column), Byte())
    End Function

    ''' <summary>
    ''' The first row of a query, or Nothing when it failed or found none.
    ''' </summary>
    Friend Function FirstRow(ByVal table As DataTable) As DataRow
        If table Is Nothing OrElse table.Rows.Count = 0 Then Return Nothing
        Return table.Rows(0)
    End Function

    ''' <summary>
    ''' Inserts one row of these columns and values.
    ''' </summary>
    Friend Function InsertRow(ByVal table As String, ByVal values As Dictionary(Of String, Object), ByVal mdb As GMDB) As Boolean
        Dim marks As New List(Of String)
        For i As Integer = 1 To values.Count
            marks.Add("?")
        Next
        Return mdb.ExecuteQuery("INSERT INTO " & table & " (" & String.Join(", ", values.Keys) & ") VALUES (" & String.Join(", ", marks) & ")", values.Values.ToArray)
    End Function

    ''' <summary>
    ''' The rows of a DTA table of one partner (partnerKey: company code, code) that meet the
    ''' condition, in the order they were written; none when the query failed.
    ''' </summary>
    Friend Function SelectRows(ByVal mdb As GMDB, ByVal table As String, ByVal partnerKey As Object(), ByVal condition As String, ByVal ParamArray values() As Object) As DataRowCollection
        Dim parameters As New List(Of Object)(partnerKey)
        parameters.AddRange(values)
        Dim result As DataTable = mdb.Query("SELECT * FROM " & table & " WHERE Partner_CompanyCode = ? AND Partner_Code = ? AND " & condition & " ORDER BY Seq", parameters.ToArray)
        If result Is Nothing Then result = New DataTable
        Return result.Rows
    End Function

End Module
