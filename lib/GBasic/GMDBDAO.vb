''' <summary>
''' The local database of a cash desk, read through DAO recordsets. It is opened like GMDB (by
''' DSN, or the DSN named after the database file) and hands back DAO.Recordset.
''' </summary>
Public Class GMDBDAO
    Inherits GMDB

    Public Overloads Function ExecuteQueryWithResult(ByVal SQL As String, ByRef RS As DAO.Recordset, ByRef Number As Integer) As Boolean
        Dim table As DataTable = Query(SQL, Nothing)
        If table Is Nothing Then Return False
        RS = New DAO.Recordset(table)
        Number = table.Rows.Count
        Return True
    End Function
End Class
