<Assembly: InternalsVisibleTo("GAccount")>

''' <summary>
''' Reads and writes the rows of a record class whose properties are named as the columns of its
''' table: a typed value (GBString, GBDate, ...) through its Value, a number or an enum as it is.
''' Values go to the database as parameters.
''' </summary>
Friend Module GRecord

    ''' <summary>The value of a field as a parameter: Nothing for a null date.</summary>
    Friend Function SQLValue(ByVal Field As Object) As Object
        If TypeOf Field Is GBDate Then
            With DirectCast(Field, GBDate)
                If .DateIsNull Then Return Nothing
                Return .Value
            End With
        ElseIf TypeOf Field Is GBString OrElse TypeOf Field Is GBDouble OrElse TypeOf Field Is GBBoolean Then
            Return Field.Value
        ElseIf TypeOf Field Is [Enum] Then
            Return CInt(Field)
        End If
        Return Field
    End Function

    ''' <summary>The values of the named properties of Item, in the order of Names.</summary>
    Friend Function Values(ByVal Item As Object, ByVal Names As String()) As Object()
        Dim v(Names.Length - 1) As Object
        For i As Integer = 0 To Names.Length - 1
            v(i) = SQLValue(CallByName(Item, Names(i), CallType.Get))
        Next
        Return v
    End Function

    ''' <summary>INSERT INTO Table the named properties of Item, and the Extra columns and values.</summary>
    Friend Function Insert(ByVal DB As GMDB, ByVal Table As String, ByVal Item As Object, ByVal Names As String(), Optional ByVal ExtraNames As String() = Nothing, Optional ByVal ExtraValues As Object() = Nothing) As Boolean
        Dim cols As New List(Of String)(Names)
        Dim vals As New List(Of Object)(Values(Item, Names))
        If ExtraNames IsNot Nothing Then
            cols.AddRange(ExtraNames)
            vals.AddRange(ExtraValues)
        End If
        Return DB.ExecuteQuery("INSERT INTO " & Table & " (" & String.Join(",", cols) & ") VALUES (" & String.Join(",", Enumerable.Repeat("?", cols.Count)) & ")", vals.ToArray())
    End Function

    ''' <summary>UPDATE Table SET the named properties of Item WHERE the Key properties match.</summary>
    Friend Function Update(ByVal DB As GMDB, ByVal Table As String, ByVal Item As Object, ByVal Names As String(), ByVal Keys As String()) As Boolean
        Dim vals As New List(Of Object)(Values(Item, Names))
        vals.AddRange(Values(Item, Keys))
        Return DB.ExecuteQuery("UPDATE " & Table & " SET " & String.Join(",", Names.Select(Function(n) n & "=?")) & " WHERE " & String.Join(" AND ", Keys.Select(Function(n) n & "=?")), vals.ToArray())
    End Function

    ''' <summary>An item of each row, read by Read.</summary>
    Friend Function ReadAll(Of T As New)(ByVal Rows As DataTable, ByVal Names As String()) As List(Of T)
        Dim List As New List(Of T)
        For Each Row As DataRow In Rows.Rows
            Dim Item As New T
            Read(Row, Item, Names)
            List.Add(Item)
        Next
        Return List
    End Function

    ''' <summary>Runs Action on the database, with GCommit in a transaction of its own.</summary>
    Friend Function Write(ByVal DB As GMDB, ByVal GCommit As Boolean, ByVal Action As Func(Of GMDB, Boolean)) As Boolean
        If GCommit AndAlso Not DB.BeginTransaction() Then Return False
        Dim OK As Boolean = Action(DB)
        If GCommit Then OK = DB.EndTransaction(OK) AndAlso OK
        Return OK
    End Function

    ''' <summary>Sets the named properties of Item from the columns of Row.</summary>
    Friend Sub Read(ByVal Row As DataRow, ByVal Item As Object, ByVal Names As String())
        For Each n As String In Names
            Dim v As Object = Row(n)
            Dim field As Object = CallByName(Item, n, CallType.Get)
            If TypeOf field Is GBString OrElse TypeOf field Is GBDate OrElse TypeOf field Is GBDouble OrElse TypeOf field Is GBBoolean Then
                field.SQLToVB(v)
            ElseIf Not IsDBNull(v) Then
                CallByName(Item, n, CallType.Let, v)
            End If
        Next
    End Sub

End Module
