''' <summary>The login of the accounting program (frmConnect): password, rights and licence dongle.</summary>
Public Class ConnectTests

    <Fact>
    Public Sub AWrongPasswordIsRefusedAndTheDialogStaysForAnotherTry()
        Run(Sub()
                Dim Boxes As Integer
                ' Login returns Nothing only when frmConnect is still visible after OK, that is,
                ' when it was left open for another try; Boxes counts the message boxes answered
                ' meanwhile.
                Assert.Null(Login(Company, "ADM", "bad", Boxes))
                Assert.Equal(1, Boxes)
                Assert.Contains("ADM", UpgradeSupport.GDataGDGlobal_definst.GD.Error.message.Message)
                Assert.Equal(DialogResult.OK, Login(Company, "ADM", "pw"))
            End Sub)
    End Sub

    <Fact>
    Public Sub WithoutADongleOnlyTheAdminOfACompanyThatNeedsOneGetsIn()
        Run(Sub()
                Dim Boxes As Integer
                ' DongleCompany is the company Start inserted with WithDongle true, and without a
                ' dongle its cashier gets Cancel after one message.
                Assert.Equal(DialogResult.Cancel, Login(DongleCompany, "USR", "pw", Boxes))
                Assert.Equal(1, Boxes)
                Assert.Equal(DialogResult.OK, Login(DongleCompany, "ADM", "pw"))
                Assert.Equal(DialogResult.OK, Login(Company, "USR", "pw"))
            End Sub)
    End Sub
End Class
