''' <summary>
''' Fills a list box from a query on a DSN: it shows field DisplayField and its SelectedValue is
''' field ValueField of the chosen row.
''' </summary>
Public Class GDBList
    Public ReadOnly List As ListBox

    Public Sub New(ByVal List As ListBox, ByVal DSN As String, ByVal SQL As String, ByVal DisplayField As String, ByVal ValueField As String)
        Me.List = List
        Using MDB As New GMDB
            If Not MDB.Init(DSN) Then Exit Sub
            Dim Rows As DataTable = MDB.Query(SQL, Nothing)
            If Rows Is Nothing Then Exit Sub
            ' PostgreSQL gives the names in lower case: they take the caller's spelling.
            Rows.Columns(DisplayField).ColumnName = DisplayField
            Rows.Columns(ValueField).ColumnName = ValueField
            List.DataSource = Nothing
            List.DisplayMember = DisplayField
            List.ValueMember = ValueField
            List.DataSource = Rows
        End Using
    End Sub
End Class
