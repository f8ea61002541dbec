''' <summary>The codes that the report windows' grouping lists start on, as the books read them.</summary>
Public Class GroupingListTests

    Public Sub New()
        AccountingData.Ensure()
    End Sub

    <Fact>
    Public Sub MIPaymentBookGroupsByTheContractCustomerItsListStartsOn()
        ' mdiMIPaymentBook's list (message group EDCumul) holds criterion codes and starts on ERCContractCustomer.
        Dim Book As New GReportMIPaymentBook
        Assert.True(Book.Make(AccountingData.Company, AccountingData.Criteria("R1", True, "RES"), 1, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                              New GBDate(AccountingData.Day1), New GBDate(AccountingData.Day2.AddDays(1).AddSeconds(-1)), EReportCriteria.ERCContractCustomer, 0, False, Nothing, Nothing), GBGlobal.GB.Error.ToString())
        Assert.Equal(New Dictionary(Of String, Double) From {{"CC1 Hotel", 85}}, AccountingData.Groups(Book.Table, "G2", "Group2", "SAmount"))
    End Sub
End Class
