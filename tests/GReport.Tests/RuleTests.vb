''' <summary>The rules the books rest on: how criteria keep operations, and the statistic-group check.</summary>
Public Class RuleTests
    Public Sub New()
        AccountingData.Ensure()
    End Sub

    <Fact>
    Public Sub AnExclusionWinsOverAnInclusionAndExclusionsAloneKeepTheRest()
        ' Criteria with a False second argument builds exclusions. Its item (1) joins an inclusion
        ' list of AD and CH, so CH is both included and excluded.
        Dim Criteria As GCollectionGCriteria = AccountingData.Criteria("AD, CH")
        Criteria.Add(AccountingData.Criteria("CH", False)(1))
        Assert.True(GCollectionGCriteria.Pass(Criteria, "AD"))
        Assert.False(GCollectionGCriteria.Pass(Criteria, "CH"))
        ' KC is in no inclusion, and a list that has inclusions refuses everything outside them.
        Assert.False(GCollectionGCriteria.Pass(Criteria, "KC"))
        ' A list of exclusions only keeps every code it does not name.
        Assert.True(GCollectionGCriteria.Pass(AccountingData.Criteria("CH", False), "KC"))
    End Sub

    <Fact>
    Public Sub GroupingByStatGroupsRefusesATicketInTwoOfThem()
        Dim GR As GGReport = GRGlobal.GR
        ' With no criteria, grouping by statistic group is refused and the error info names AD.
        ' Excluding S3 lets it through, and grouping by user is never checked.
        Assert.False(GR.IsStatGroupDisconnected(AccountingData.Company, ESaleBookGrpCriteria.ESBGStatGroup, 0, 0, Nothing))
        Assert.Contains("AD", GBGlobal.GB.Error.Info)
        Assert.True(GR.IsStatGroupDisconnected(AccountingData.Company, ESaleBookGrpCriteria.ESBGStatGroup, 0, 0, AccountingData.Criteria("S3", False)))
        Assert.True(GR.IsStatGroupDisconnected(AccountingData.Company, ESaleBookGrpCriteria.ESBGUser, 0, 0, Nothing))
    End Sub

    <Fact>
    Public Sub FreeTextCriteriaListTheValuesOfTheAccounting()
        Dim Shifts As GItemList = GRGlobal.GR.MakeItemListAccount(EReportCriteria.ERCShift, New GBDate(AccountingData.Day1), New GBDate(AccountingData.Day2))
        ' The codes are sorted before comparing, so the order of the list doesn't matter. Cards
        ' are asked for on Day2 alone.
        Assert.Equal({"D1-M1-U1-1", "D2-M1-U2-1"}, Shifts.Select(Function(I) I.Code).OrderBy(Function(C) C).ToArray())
        Dim Cards As GItemList = GRGlobal.GR.MakeItemListAccount(EReportCriteria.ERCCardNumber, New GBDate(AccountingData.Day2), New GBDate(AccountingData.Day2))
        Assert.Equal({"C7", "C8"}, Cards.Select(Function(I) I.Code).OrderBy(Function(C) C).ToArray())
    End Sub
End Class
