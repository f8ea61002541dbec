Imports C1.Win.C1TrueDBGrid

''' <summary>The list grids: rows of the bound source, the current row by bookmark, edits written back.</summary>
Public Class C1GridTests
    <Fact>
    Public Sub GridShowsTheRowsOfItsSourceAndMovesByBookmark()
        Dim rows As New List(Of Object())
        rows.Add(New Object() {"B1", 0})
        rows.Add(New Object() {"B2", 1})
        Dim grid As New C1TrueDBGrid
        grid.Size = New Drawing.Size(300, 200)
        grid.PropBag = "<Blob><DataCols><C1DataColumn Caption=""Code"" DataField="""" /><C1DataColumn Caption=""State"" DataField="""" /></DataCols></Blob>"
        grid.Columns(1).ValueItems.Translate = True
        grid.Columns(1).ValueItems.Values.Add(New ValueItem(0, "Loaded"))
        grid.Columns(1).ValueItems.Values.Add(New ValueItem(1, "To load"))
        grid.SetDataBinding(rows, "", True)

        Assert.Equal(2, grid.Columns.Count)
        Assert.Equal(2, grid.VisibleRows)
        grid.MoveFirst()
        Assert.Equal("B1", grid.Columns(0).Text)
        Assert.Equal("To load", grid.Columns("State").CellText(1))

        ' The scan of the list forms: MoveNext until the row number passes the rows shown.
        Dim seen As New List(Of String)
        Do While grid.Row <= grid.VisibleRows
            seen.Add(grid.Columns(0).CellText(grid.Bookmark))
            grid.MoveNext()
        Loop
        Assert.Equal(New String() {"B1", "B2", ""}, seen.ToArray())

        grid.Bookmark = 1
        grid.Columns(1).Text = "Loaded"
        Assert.Equal(0, rows(1)(1))

        rows.RemoveAt(1)
        grid.Refresh()
        Assert.Throws(Of IndexOutOfRangeException)(Sub() grid.MoveRelative(0, 1))
        grid.MovePrevious()
        Assert.Equal(0, grid.Bookmark)
    End Sub
End Class
