''' <summary>
''' Stand-in for the DAO Recordset (a COM object of the Access database engine, not available
''' here): the rows a query returned, read forward with Fields(name).Value, EOF and MoveNext.
''' GBasic fills it from the rows of a query (GMDBDAO hands it out; GMDBResultSet reads through one).
''' </summary>
Public Class Recordset
    Private ReadOnly mTable As DataTable
    Private mRow As Integer

    Public Sub New(ByVal table As DataTable)
        mTable = table
    End Sub

    Public ReadOnly Property EOF() As Boolean
        Get
            Return mTable Is Nothing OrElse mRow >= mTable.Rows.Count
        End Get
    End Property

    Public Sub MoveNext()
        mRow += 1
    End Sub

    ''' <summary>
    ''' Field of the current row by name (any letter case) or by 0-based position.
    ''' </summary>
    Public ReadOnly Property Fields(ByVal index As Object) As Field
        Get
            Dim col As DataColumn
            If TypeOf index Is String Then col = mTable.Columns(CStr(index)) Else col = mTable.Columns(CInt(index))
            If col Is Nothing Then Throw New ArgumentException("Item not found in this collection: " & CStr(index))
            Return New Field(If(EOF, DBNull.Value, mTable.Rows(mRow)(col)))
        End Get
    End Property

    Public Sub Close()
        mRow = Integer.MaxValue
    End Sub
End Class

''' <summary>
''' One field of the current row of a Recordset.
''' </summary>
Public Class Field
    Public ReadOnly Value As Object

    Public Sub New(ByVal value As Object)
        Me.Value = value
    End Sub
End Class
