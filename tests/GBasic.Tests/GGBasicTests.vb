''' <summary>
''' The rules of GB that the parts rest on, and the licence check.
''' </summary>
Public Class GGBasicTests
    <Fact>
    Public Sub DongleCheckRefusesWithoutDongle()
        ' With no dongle attached, the check returns False and GB.Error records the name of the
        ' method that raised the error.
        Assert.False(GBGlobal.GB.Dongle.CheckDongleMsgBox("C1", True, 0))
        Assert.Equal("CheckDongleMsgBox", GBGlobal.GB.Error.Method)
    End Sub

    <Fact>
    Public Sub LimitationsTurnUserWildcardsIntoLike()
        Dim v As New GBString("AB*")
        Dim gb As GGBasic = GBGlobal.GB
        ' TranslateLikeCriteria turns the user's * into %, which makes CreateSQLLimitation write a
        ' LIKE condition for the field.
        Assert.Equal(" SO.TicketCode LIKE 'AB%' ", gb.CreateSQLLimitation(True, "SO.TicketCode", v.TranslateLikeCriteria(False), False))
        ' The quote in O'B is doubled inside the SQL literal.
        Assert.Equal(" Code <> 'O''B' ", gb.CreateSQLLimitation(False, "Code", "O'B", False))
        Assert.Equal("'A','B'", gb.PrepareEnumCriteria("A, B"))
        ' Each ticket code in the list loses its trailing usage number before it is quoted.
        Assert.Equal("'AB','CD'", gb.PrepareTicketEnumCriteria("AB05,CD12"))
        Dim ts As New GTicketCodeUsage("", "AB05")
        Assert.Equal("AB", ts.Code)
        Assert.Equal(5S, ts.Usage)
        ts = New GTicketCodeUsage("", "DAY1")
        Assert.Equal("DAY", ts.Code)
        Assert.Equal(1S, ts.Usage)
        ' The three cases show the usage taken from at most the last two characters, as far as
        ' they are digits. AB05 gives AB and 5, DAY1 gives DAY and 1, and 0000110 gives 00001 and
        ' 10.
        ts = New GTicketCodeUsage("", "0000110")
        Assert.Equal("00001", ts.Code)
        Assert.Equal(10S, ts.Usage)
    End Sub
End Class
