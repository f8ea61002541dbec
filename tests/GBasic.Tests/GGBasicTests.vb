''' <summary>
''' The rules of GB and the collections that the parts rest on, and the licence check.
''' </summary>
Public Class GGBasicTests
    <Fact>
    Public Sub DongleCheckRefusesWithoutDongle()
        Assert.False(GBGlobal.GB.Dongle.CheckDongleMsgBox("C1", True, 0))
        Assert.Equal("CheckDongleMsgBox", GBGlobal.GB.Error.Method)
    End Sub

    <Fact>
    Public Sub CollectionsCountFromOneWithKeysInAnyCase()
        Dim col As New GCollectionString
        col.Add("A", "k1")
        col.Add("C", "K3")
        col.Add("B", "k2", "k3")
        Assert.Equal(3, col.Count)
        Assert.Equal("A", col.Item(1))
        Assert.Equal("B", col(2))
        Assert.Equal("C", col.Item("k3"))
        Assert.True(col.ExistItem("K2"))
        Assert.Equal(String.Empty, col.FindItem("k9"))
        Assert.Throws(Of ArgumentException)(Sub() col.Add("D", "K1"))
        ' A walk may remove what it walks over.
        For Each s As String In col
            If s = "B" Then col.Remove("k2")
        Next
        Assert.Equal(2, col.Count)

        ' A value that is filled and added again is kept once per Add.
        Dim units As New GCollectionGBDouble, unit As New GBDouble
        unit.Value = 1.5 : units.Add(unit, "P")
        unit.Value = 2 : units.Add(unit, "J")
        Assert.Equal(1.5, units.FindItem("P").Value)
        Assert.Null(units.FindItem("X"))
    End Sub

    <Fact>
    Public Sub LimitationsTurnUserWildcardsIntoLike()
        Dim v As New GBString("AB*")
        Dim gb As GGBasic = GBGlobal.GB
        Assert.Equal(" SO.TicketCode LIKE 'AB%' ", gb.CreateSQLLimitation(True, "SO.TicketCode", v.TranslateLikeCriteria(False), False))
        Assert.Equal(" Code <> 'O''B' ", gb.CreateSQLLimitation(False, "Code", "O'B", False))
        Assert.Equal("'A','B'", gb.PrepareEnumCriteria("A, B"))
        Assert.Equal("'AB','CD'", gb.PrepareTicketEnumCriteria("AB05,CD12"))
        Dim ts As New GTicketCodeUsage("", "AB05")
        Assert.Equal("AB", ts.Code)
        Assert.Equal(5S, ts.Usage)
        ts = New GTicketCodeUsage("", "DAY1")
        Assert.Equal("DAY", ts.Code)
        Assert.Equal(1S, ts.Usage)
        ts = New GTicketCodeUsage("", "0000110")
        Assert.Equal("00001", ts.Code)
        Assert.Equal(10S, ts.Usage)
    End Sub
End Class
