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

    <Fact>
    Public Sub AUserCodeTypedTwiceOpensAgainAsOneSelectedUser()
        Run(Sub()
                MainWindow()
                ' A sale book's user criterion, its value typed as free text with a code twice.
                Dim Criterion As New GReport.GCriteria
                Criterion.Criteria.Value = CStr(CInt(GUIAccount.GDeclaration.EReportCriteria.ERCUser))
                Criterion.Value.Value = "USR, USR"
                Dim Codes As New C1.Win.C1TrueDBGrid.ValueItems
                Codes.Values.Add(New C1.Win.C1TrueDBGrid.ValueItem(Criterion.Criteria.Value, "User"))
                Dim Dialog As New frmCriteria
                Dialog.Init(Criterion, Codes)
                ' It opens without a message (answered No, so that the program stays), the user selected.
                Assert.Equal(0, Answering(Sub() Dialog.Show(), DialogResult.No))
                Assert.False(Dialog.TextBoxValueText.Enabled)
                Dialog.Close()
            End Sub)
    End Sub
End Class
