''' <summary>The main window (frmAccount): its menus, the configuration dialog, the window menu.</summary>
Public Class MainWindowTests

    <Fact>
    Public Sub TheMainWindowIsLabelledFromTheMessagesAndEnabledByTheRights()
        Run(Sub()
                Dim Main As frmAccount = MainWindow()
                ' The menu text comes from the message table, so the second assertion guards
                ' against a message that resolved to an empty string.
                Assert.Equal(GGlobal.MMessage.FindMessage(1, 1), Main.mnuLoading.Text)
                Assert.NotEqual("", Main.mnuLoading.Text)
                Assert.True(Main.mnuLoading.Enabled)
                Assert.False(Main.mnuCard.Enabled)
                Assert.True(Main.mnuTest.Visible)
            End Sub)
    End Sub
    <Fact>
    Public Sub TheConfigurationIsWrittenAndTheBackgroundShownAtOnceToACashier()
        ' The configuration is written to a temporary copy of the installed ini file, and
        ' Config.Init(Ini) in the Finally block switches back to the real file.
        Dim Ini As String = Path.Combine(Environment.GetEnvironmentVariable("GPATH"), "ini", "GUIAccount.ini")
        Dim Copy As String = Path.GetTempFileName()
        ' An 8x8 bitmap saved under a temporary .bmp path gives the dialog a real picture to load
        ' as the background.
        Dim Picture As String = Path.GetTempFileName() & ".bmp"
        File.Copy(Ini, Copy, True)
        Using Bmp As New Bitmap(8, 8)
            Bmp.Save(Picture, Imaging.ImageFormat.Bmp)
        End Using
        Run(Sub()
                Dim Main As frmAccount = MainWindow()
                Assert.True(GGlobal.Config.Init(Copy))
                Try
                    ' The login is as the cashier, USR, to show that the configuration is applied
                    ' for a non-admin user.
                    Assert.Equal(DialogResult.OK, Login(Company, "USR", "pw"))
                    Dim Dialog As New frmConfig()
                    Dialog.Show()
                    Dialog.mskLogo.Text = Picture
                    Dialog.chkReportName.Checked = True
                    Dialog.cmdOK.PerformClick()
                    ' OK writes the ini and applies both the picture and the report-name flag at
                    ' once, with no reopening of the main window.
                    Assert.NotNull(Main.BackgroundImage)
                    Assert.True(GGlobal.UI.ReportNameFromModel)
                    Dim Written As String = File.ReadAllText(Copy)
                    Assert.Contains("Picture=" & Picture, Written)
                    Assert.Contains("ReportName=1", Written)

                    ' Opened again, the dialog shows what it wrote.
                    Dialog = New frmConfig()
                    ' A fresh frmConfig reads the copy back, so the values are shown to round-trip
                    ' through the file and not through the old dialog's fields.
                    Dialog.Show()
                    Assert.Equal(Picture, Dialog.mskLogo.Text)
                    Assert.True(Dialog.chkReportName.Checked)
                    Dialog.Close()
                Finally
                    GGlobal.Config.Init(Ini)
                    File.Delete(Copy)
                End Try
            End Sub)
    End Sub

    <Fact>
    Public Sub TheWindowMenuClosesEveryBook()
        Run(Sub()
                Dim Main As frmAccount = MainWindow()
                ' Before counts any windows left open by earlier tests that share this main
                ' window; after Close All, none may remain, whatever that count was.
                Dim Before As Integer = Main.MDIs.Count
                Main.mnuSaleBookNew.PerformClick()
                Main.mnuVATBookNew.PerformClick()
                Assert.Equal(Before + 2, Main.MDIs.Count)
                Main.mnuWindowCascade.PerformClick()
                Main.mnuWindowCloseAll.PerformClick()
                Assert.Equal(0, Main.MDIs.Count)
            End Sub)
    End Sub
End Class
