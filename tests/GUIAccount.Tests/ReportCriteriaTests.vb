''' <summary>The criteria dialog of the report windows (frmCriteria), opened as they open it.</summary>
Public Class ReportCriteriaTests

    <Fact>
    Public Sub TheMoreInfoBooksDialogKeepsItsCriterionWhenAnotherMoreInfoIsPicked()
        Run(Sub()
                MainWindow()
                ' The more-info books open the dialog for the more-info criterion, the combo holding
                ' the more-info codes (mdiMoreInfoBook, mdiMIPaymentBook).
                Dim Codes As New C1.Win.C1TrueDBGrid.ValueItems
                Codes.Values.Add(New C1.Win.C1TrueDBGrid.ValueItem("NAT", "Nationality"))
                Codes.Values.Add(New C1.Win.C1TrueDBGrid.ValueItem("CTNUM", "Serial"))
                Dim Criterion As New GReport.GCriteria
                Criterion.Criteria.Value = "CTNUM"
                Dim Dialog As New frmCriteria
                Dialog.Init(GUIAccount.GDeclaration.EReportCriteria.ERCMoreInfo, Criterion, Codes, New GBDate(Today), New GBDate(Today))
                Dialog.Show()
                Dialog.cmbCriteria.SelectedIndex = 0
                Assert.Equal("NAT", Criterion.Criteria.Value)
                Assert.True(Dialog.PanelList.Visible)
                Dialog.Close()
            End Sub)
    End Sub
End Class
