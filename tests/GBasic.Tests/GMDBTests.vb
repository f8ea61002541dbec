''' <summary>
''' A query and its result set against the project's PostgreSQL (DSN GBasicTest of db/odbc.ini),
''' with the SQL forms of the typed values and the translation of what PostgreSQL spells otherwise.
''' </summary>
Public Class GMDBTests
    Private Shared Function Open() As GMDB
        Dim db As New GMDB
        Assert.True(db.Init("GBasicTest"), GBGlobal.GB.Error.ToString())
        Return db
    End Function

    <Fact>
    Public Sub WritesAndReadsBackTypedValuesThroughTheGivenSqlForms()
        Dim db As GMDB = Open()
        ' A TEMP table lives only in this connection's session. It disappears with db.Dispose and
        ' does not collide with other tests.
        Assert.True(db.ExecuteQuery("CREATE TEMP TABLE Report (CompanyCode varchar(10), Code varchar(10), Label varchar(40), Check boolean, Offset integer, Amount float, Created timestamp)"))
        Dim company As New GBString("C1"), code As New GBString("R'1"), label As New GBString(""), check As New GBBoolean(True)
        Dim amount As New GBDouble(12.5), created As New GBDate(New Date(2024, 3, 1, 13, 45, 10))
        ' Each value goes in through its own SQL form. The quote in R'1, the empty label, and the
        ' boolean and timestamp forms for db.BaseType must all produce a valid statement, and the
        ' Offset column is named in brackets.
        Assert.True(db.ExecuteQuery("INSERT INTO Report (CompanyCode,Code,Label,Check,[Offset],Amount,Created) VALUES (" & company.VBtoSQL & "," & code.VBtoSQL & "," & label.VBtoSQL & "," & check.VBtoSQL(db.BaseType) & ",3," & amount.VBtoSQL & "," & created.DateTimeVBtoSQL(db.BaseType) & ")"))

        Dim rs As GMDBResultSet = Nothing, n As Integer
        ' VBtoSQLEgal yields the comparison with its operator. For the empty label it must still
        ' match the stored row, as the count of 1 confirms.
        Assert.True(db.ExecuteQueryWithResult("SELECT Code, Label, Check, Offset, Amount, Created FROM Report WHERE CompanyCode" & company.VBtoSQLEgal & "AND Label" & label.VBtoSQLEgal & "AND Created >= " & created.DateVBtoSQL(db.BaseType), rs, n))
        Assert.Equal(1, n)
        Dim readCode As New GBString, readLabel As New GBString, readCheck As New GBBoolean, readAmount As New GBDouble, readDate As New GBDate
        readCode.SQLToVB(rs.rdoColumns("Code").Value)
        readLabel.SQLToVB(rs.rdoColumns("Label"))
        readCheck.SQLToVB(rs.rdoColumns("Check").Value)
        readAmount.SQLToVB(rs.rdoColumns("Amount").Value)
        readDate.SQLToVB(rs.rdoColumns("Created").Value)
        Assert.Equal("R'1", readCode.Value)
        Assert.Equal("", readLabel.Value)
        Assert.True(readCheck.Value)
        Assert.Equal(3, CInt(rs.rdoColumns("Offset").Value))
        Assert.Equal(12.5, readAmount.Value)
        Assert.Equal(created.Value, readDate.Value)
        ' The result held one row, so a single MoveNext reaches EOF.
        rs.MoveNext()
        Assert.True(rs.EOF)
        rs.Close()

        ' A null date is written as NULL and read back as a null date.
        created.SetDateNull()
        Assert.True(db.ExecuteQuery("UPDATE Report SET Created = " & created.DateTimeVBtoSQL(db.BaseType)))
        Assert.True(db.ExecuteQueryWithResultNoNbr("SELECT Created FROM Report", rs))
        readDate.SQLToVB(rs.rdoColumns("Created").Value)
        Assert.True(readDate.DateIsNull)
        db.Dispose()
    End Sub

    <Fact>
    Public Sub NestedTransactionsCommitOnlyWhenEveryLevelSucceeded()
        Dim db As GMDB = Open()
        Assert.True(db.ExecuteQuery("CREATE TEMP TABLE T (Code varchar(10))"))
        Dim rs As GMDBResultSet = Nothing, n As Integer

        ' Two BeginTransaction calls nest. The failing insert at the inner level is ended with
        ' False.
        Assert.True(db.BeginTransaction())
        Assert.True(db.ExecuteQuery("INSERT INTO T VALUES (?)", "A"))
        Assert.True(db.BeginTransaction())
        Assert.False(db.ExecuteQuery("INSERT INTO Missing VALUES (1)"))
        ' The failed statement leaves its error in GB.Error with class GMDB.
        Assert.Equal("GMDB", GBGlobal.GB.Error.Class)
        Assert.True(db.EndTransaction(False))
        ' The outer level is ended with True, yet the A inserted before the inner level is gone.
        ' One failed level rolls back the whole transaction.
        Assert.True(db.EndTransaction(True))
        Assert.True(db.ExecuteQueryWithResult("SELECT Code FROM T", rs, n))
        Assert.Equal(0, n)

        ' A single level ended with True commits its insert, and B is found afterwards.
        Assert.True(db.BeginTransaction())
        Assert.True(db.ExecuteQuery("INSERT INTO T VALUES (?)", "B"))
        Assert.True(db.EndTransaction(True))
        Assert.True(db.ExecuteQueryWithResult("SELECT Code FROM T WHERE Code = ?", rs, n, "B"))
        Assert.Equal(1, n)
        db.Dispose()
    End Sub
End Class
