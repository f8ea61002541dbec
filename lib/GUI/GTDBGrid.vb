''' <summary>
''' A list window's grid (List, a C1 TrueDBGrid) filled by a query (Req) on a DSN: Init opens
''' the DSN, Refresh runs Req and binds its rows; the grid's columns take the fields by their
''' DataField.
''' </summary>
Public Class GTDBGrid
    Public Property List() As C1TrueDBGrid
    Public Property Req() As String = String.Empty
    Public Property MultipleSelect() As Boolean
    Public Property RowCount() As Integer = -1

    Private ReadOnly MDB As New GMDB
    Private FirstColRatio As Double

    ''' <summary>
    ''' Opens DSN for the list of NbCol columns; the first column takes FirstColRatio of the
    ''' grid's width.
    ''' </summary>
    Public Function Init(ByVal DSN As String, Optional ByVal NbCol As Integer = 0, Optional ByVal FirstColRatio As Double = 0) As Boolean
        Me.FirstColRatio = FirstColRatio
        List.MultiSelect = If(MultipleSelect, MultiSelectEnum.Extended, MultiSelectEnum.None)
        Return MDB.Init(DSN)
    End Function

    ''' <summary>Runs Req again and shows its rows; RowCount gets their number.</summary>
    Public Sub Refresh()
        Dim Rows As DataTable = MDB.Query(Req, Nothing)
        If Rows Is Nothing Then
            RowCount = -1
            Exit Sub
        End If
        ' The count first: the binding raises the list's RowColChange, whose handlers read it.
        RowCount = Rows.Rows.Count
        List.DataSource = Rows
        If FirstColRatio > 0 AndAlso List.Splits(0).DisplayColumns.Count > 1 Then
            List.Splits(0).DisplayColumns(0).Width = CInt(List.Width * FirstColRatio)
        End If
    End Sub

    ''' <summary>The rows selected in the grid.</summary>
    Public ReadOnly Property SelBookmarks() As SelectedRowCollection
        Get
            Return List.SelBookmarks
        End Get
    End Property

    ''' <summary>Gives Grid the flat look of the library's grids.</summary>
    Public Shared Sub SetFlatStyle(ByVal Grid As C1TrueDBGrid)
        Grid.FlatStyle = FlatModeEnum.Flat
    End Sub
End Class
