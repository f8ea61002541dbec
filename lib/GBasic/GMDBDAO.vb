''' <summary>
''' The local database of a cash desk, read through DAO recordsets. It is opened like GMDB (by
''' DSN, or the DSN named after the database file) and hands back DAO.Recordset.
''' </summary>
Public Class GMDBDAO
    Inherits GMDB

    ''' <summary>Runs a query, each "?" bound in order to Values(i).</summary>
    Public Overloads Function ExecuteQueryWithResult(ByVal SQL As String, ByRef RS As DAO.Recordset, ByRef Number As Integer, ByVal ParamArray Values As Object()) As Boolean
        Dim table As DataTable = Query(SQL, Values)
        If table Is Nothing Then Return False
        RS = New DAO.Recordset(table)
        Number = table.Rows.Count
        Return True
    End Function
End Class
