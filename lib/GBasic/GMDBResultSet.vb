''' <summary>
''' The rows of a query, read forward: rdoColumns(name).Value of the current row, EOF, MoveNext.
''' It reads them as a DAO recordset does, through one.
''' </summary>
Public Class GMDBResultSet
    Private ReadOnly mRows As DAO.Recordset

    Public Sub New(ByVal Table As DataTable)
        mRows = New DAO.Recordset(Table)
    End Sub

    Public ReadOnly Property EOF() As Boolean
        Get
            Return mRows.EOF
        End Get
    End Property

    Public Sub MoveNext()
        mRows.MoveNext()
    End Sub

    ''' <summary>
    ''' Column of the current row by name (any letter case) or by 0-based position; its Value is
    ''' DBNull for NULL.
    ''' </summary>
    Public ReadOnly Property rdoColumns(ByVal Index As Object) As DAO.Field
        Get
            Return mRows.Fields(Index)
        End Get
    End Property

    Public Sub Close()
        mRows.Close()
    End Sub
End Class
