''' <summary>
''' More-info maintenance of the loaded sales: a value replaced (frmUpdateMoreInfo), personal data
''' deleted for a period (mdiDTAOrder).
''' </summary>
Public Class MoreInfoTests

    ''' <summary>The loaded serial numbers (more-info CTNUM) of the company with that value.</summary>
    Private Shared Function Serials(ByVal Value As String) As Integer
        ' A separate connection to the accounting database counts SaleMoreInfo rows for CTNUM with
        ' the given value, and COUNT(*) always yields one row, so column 0 is read without
        ' checking N.
        Dim Accounting As New GMDB, RS As GMDBResultSet = Nothing, N As Integer
        Assert.True(Accounting.Init("GAccount"))
        Assert.True(Accounting.ExecuteQueryWithResult("SELECT COUNT(*) FROM SaleMoreInfo WHERE MoreInfoCompanyCode=? AND MoreInfoCode='CTNUM' AND Info=?", RS, N, Company, Value))
        Return CInt(RS.rdoColumns(0).Value)
    End Function

    <Fact>
    Public Sub AValueIsReplacedInTheLoadedSales()
        Dim Day As Date = Today.AddDays(-10)
        Run(Sub()
                MainWindow()
                SaleShift(Day)
                LoadDay(Day)
                ' Before also counts the SN2 rows from earlier tests of the same company, since
                ' every shift carries SN1 and SN2, and the update must move all of them to SNX.
                Dim Before As Integer = Serials("SN2")
                Dim Update As New frmUpdateMoreInfo()
                Update.Show()
                Update.GComboMoreInfo.BoundText = "CTNUM"
                Update.GMskValue.Text = "SN2"
                Update.GMskMoreInfo.Text = "SNX"
                Assert.True(Update.cmdUpdate.Enabled)
                ' The update shows two boxes, each answered Yes by Answering.
                Assert.Equal(2, Answering(Sub() Update.cmdUpdate.PerformClick()))
                Assert.Equal(0, Serials("SN2"))
                Assert.Equal(Before, Serials("SNX"))
                Update.Close()
            End Sub)
    End Sub

    <Fact>
    Public Sub ThePersonalDataOfThePeriodAreDeleted()
        Dim Day As Date = Today.AddDays(-9)
        Run(Sub()
                MainWindow()
                SaleShift(Day)
                LoadDay(Day)
                Assert.NotEqual(0, Serials("SN1"))

                Dim Deletion As New mdiDTAOrder With {.ForDeletionOfMoreInfo = True}
                Deletion.Show()
                Deletion.mskDateDeb.Text = New GBDate(Today).DateFormatString()
                Deletion.mskDateEnd.Text = New GBDate(Today).DateFormatString()
                ' One box is answered Yes during the run, and afterwards no SN1 row of the company
                ' remains, including rows loaded by other tests.
                Assert.Equal(1, Answering(Sub() Deletion.cmdReport.PerformClick()))
                Assert.Equal(0, Serials("SN1"))
            End Sub)
    End Sub
End Class
