''' <summary>
''' What the typed values share when they go to and come from SQL.
''' </summary>
Friend Module GSQLValue
    ''' <summary>
    ''' A value read from a result set: a column object stands for its Value, and DBNull and
    ''' Nothing both read as no value.
    ''' </summary>
    Friend Function FromSQL(ByVal v As Object) As Object
        If TypeOf v Is DAO.Field Then v = DirectCast(v, DAO.Field).Value
        If v Is Nothing OrElse IsDBNull(v) Then Return Nothing
        Return v
    End Function

    ''' <summary>
    ''' A text literal: quotes are doubled.
    ''' </summary>
    Friend Function Quote(ByVal s As String) As String
        Return "'" & s.Replace("'", "''") & "'"
    End Function
End Module
