''' <summary>The certification control (frmCertificationList and its print, frmCashStateIncident) on loaded shifts.</summary>
Public Class CertificationTests

    ''' <summary>The shifts of Day that the list shows as not certified, as it prints them.</summary>
    Private Shared Function NotCertified(ByVal Day As Date) As DataRow()
        ' Shows the list for the single day with only not-certified shifts, lists them and prints.
        ' The printed rows are then read back through Report().
        Dim List As New frmCertificationList()
        List.Show()
        List.mskDateDeb.Text = New GBDate(Day).DateFormatString()
        List.mskDateEnd.Text = New GBDate(Day).DateFormatString()
        List.chkNotCertified.Checked = True
        List.cmdList.PerformClick()
        List.cmdPrint.PerformClick()
        NotCertified = Report().Select()
        ' The printed rows must match the grid's row count.
        Assert.Equal(List.List.RowCount, NotCertified.Length)
        List.Close()
    End Function

    <Fact>
    Public Sub ALoadedShiftIsCertifiedUntilItsAccountingRowsChange()
        ' Each test uses its own past day (−7, −8, −9), so one test's shifts don't appear in
        ' another's list.
        Dim Day As Date = Today.AddDays(-7)
        Run(Sub()
                MainWindow()
                Dim Ref As String = SaleShift(Day)
                LoadDay(Day)
                Assert.Empty(NotCertified(Day))

                Dim Accounting As New GMDB
                Assert.True(Accounting.Init("GAccount"))
                ' Changing the amount of the shift's sale rows in accounting makes that one shift
                ' show as not certified on its day.
                Assert.True(Accounting.ExecuteQuery("UPDATE SaleOperation SET Amount=25 WHERE CompanyCode=? AND CashState_InternalRef=?", Company, Ref))
                Assert.Equal(New GBDate(Day).DateFormatString(), NotCertified(Day).Single()("AccountingDate"))
            End Sub)
    End Sub

    <Fact>
    Public Sub OnlyASuperAdminWritesAShiftsIncident()
        Dim Day As Date = Today.AddDays(-8)
        Run(Sub()
                MainWindow()
                Dim Ref As New GBString(SaleShift(Day))
                LoadDay(Day)
                Assert.Equal(DialogResult.OK, Login(Company, "USR", "pw"))
                Dim Incident As New frmCashStateIncident(Ref, New GBDate(Day), New GBString("T-M1-USR-1"), False, True)
                Incident.Show()
                ' Logged in as USR, both the incident text and OK are disabled.
                Assert.False(Incident.textBoxIncident.Enabled OrElse Incident.cmdOk.Enabled)
                Incident.Close()

                Assert.Equal(DialogResult.OK, Login(Company, "ADM", "pw"))
                Incident = New frmCashStateIncident(Ref, New GBDate(Day), New GBString("T-M1-USR-1"), False, True)
                Incident.Show()
                Incident.textBoxIncident.Text = "Amount corrected"
                Incident.cmdOk.PerformClick()
                Dim Found As New GAccount.GCashStateIncident
                ' The incident written after the ADM login is read back with its label.
                Assert.True(UpgradeSupport.GAccountGAGlobal_definst.GA.FindCertifiedCashStateIncident(New GBString(Company), Ref, Found))
                Assert.Equal("Amount corrected", Found.Label.Value)
            End Sub)
    End Sub

    <Fact>
    Public Sub TheListGivesTheMainWindowItsCursorBackAndPrintsTheCompanyAsNamed()
        Dim Day As Date = Today.AddDays(-9)
        Dim Main As New GMDB
        Run(Sub()
                Assert.True(Main.Init("GData"))
                ' The apostrophe is doubled inside the SQL literal. Finally puts the company name
                ' back even if an assert fails.
                Assert.True(Main.ExecuteQuery("UPDATE Company SET Name='Station d''Aval' WHERE Code=?", Company))
                Try
                    Dim Window As frmAccount = MainWindow()
                    Dim List As New frmCertificationList()
                    List.Show()
                    Assert.Equal(Cursors.Default, Window.Cursor)
                    List.mskDateDeb.Text = New GBDate(Day).DateFormatString()
                    List.mskDateEnd.Text = List.mskDateDeb.Text
                    List.cmdList.PerformClick()
                    List.cmdPrint.PerformClick()
                    Dim Viewer As GUI.GReportViewer = Application.OpenForms.OfType(Of GUI.GReportViewer)().Last()
                    ' The viewer's single label shows the company name, with its apostrophe,
                    ' followed by its code in parentheses.
                    Assert.Contains("Station d'Aval (" & Company & ")", Viewer.Controls.OfType(Of Label)().Single().Text)
                    List.Close()
                Finally
                    Main.ExecuteQuery("UPDATE Company SET Name=? WHERE Code=?", "Station " & Company, Company)
                End Try
            End Sub)
    End Sub
End Class
