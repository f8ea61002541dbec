''' <summary>
''' The library's windows as a host opens them (ShowBatchList, ShowExportList) and as a user works
''' them: a batch opened from the list and saved from its form, an export made in its form with a
''' table export picked from the list, a run's file shown from the batch's archive and the batch
''' tree printed.
''' </summary>
Public Class FormTests
    Private Shared ReadOnly Company As New GBString(Library.Company)

    ''' <summary>Does Open while Act works in the first window of type T it shows, then closes that window if Act left it open.</summary>
    Private Shared Sub InWindow(Of T As Form)(ByVal Open As Action, ByVal Act As Action(Of T))
        Dim Tick As New Timer With {.Interval = 100}
        AddHandler Tick.Tick, Sub()
                                  For Each Window As T In Application.OpenForms.OfType(Of T)().Where(Function(F) F.Visible).Take(1).ToList()
                                      Tick.Stop()
                                      Act(Window)
                                      If Window.Visible Then Window.Close()
                                  Next
                              End Sub
        Tick.Start()
        Open()
        Tick.Dispose()
    End Sub

    ''' <summary>Makes the row of that code the list's current one, as a click on it does.</summary>
    Private Shared Sub Pick(ByVal List As C1.Win.C1TrueDBGrid.C1TrueDBGrid, ByVal Code As String)
        Dim View As DataGridView = List.Controls.OfType(Of DataGridView)().Single()
        View.CurrentCell = View(0, View.Rows.Cast(Of DataGridViewRow)().Single(Function(R) Trim(CStr(R.Cells(0).Value)) = Code).Index)
    End Sub

    <Fact>
    Public Sub Batch_opened_from_the_list_is_saved_from_its_form()
        Dim B As GBatch = NewBatch(0, 0, NewExport())
        InWindow(Of frmBatchList)(AddressOf Library.Exp.ShowBatchList,
            Sub(List)
                Pick(List.TDBGrid1, B.Code.Value)
                InWindow(Of frmBatch)(AddressOf List.cmdOpen.PerformClick,
                    Sub(Form)
                        Form.txtLabel.Text = "Renamed"
                        Form.cmdOK.PerformClick()
                    End Sub)
            End Sub)
        Assert.True(B.Find(Company, B.Code))
        Assert.Equal("Renamed", B.Label.Value)
    End Sub

    <Fact>
    Public Sub Export_made_in_its_form_keeps_the_table_export_picked_from_the_list()
        Dim T As GTableExp = NewTableExp(EExportType.EETSale, EWorkingDate.EWDAccountingDate, NewLine(EExportType.EETSale, ERefInfoCode.ERIAmount, EOperation.EOSum, ""))
        Dim Code As String = Library.Code("F").Value
        InWindow(Of frmExportList)(AddressOf Library.Exp.ShowExportList,
            Sub(List) InWindow(Of frmExport)(AddressOf List.cmdNew.PerformClick,
                Sub(Form)
                    Form.mskCode.Text = Code
                    InWindow(Of frmTableExpList)(AddressOf Form.cmdAdd.PerformClick,
                        Sub(Pickup)
                            Pick(Pickup.TDBGrid1, T.Code.Value)
                            Pickup.cmdOpen.PerformClick()
                        End Sub)
                    Form.cmdOK.PerformClick()
                End Sub))
        Dim E As New GExport, Linked As New GTableExp
        Assert.True(E.Find(Company, New GBString(Code)))
        Assert.Equal(T.Label.Value, E.Label.Value)
        Assert.True(E.FindFirstTableExp(Linked))
        Assert.Equal(T.Code.Value, Linked.Code.Value)
    End Sub

    <Fact>
    Public Sub Run_file_is_shown_from_the_batch_archive_and_the_batch_tree_printed()
        Dim B As GBatch = NewBatch(61, 61, NewExport())
        Run(B)
        Dim Shown As String = Nothing
        InWindow(Of frmBatch)(AddressOf B.Show,
            Sub(Form)
                Form.SSTab.SelectedTab = Form.TabPage3
                Form.lstFiles.SelectedIndex = Form.lstFiles.Items.Count - 1
                InWindow(Of frmFileExp)(AddressOf Form.cmdView.PerformClick, Sub(File) Shown = File.txtFileExp.Text)
            End Sub)
        Assert.Contains("success", Shown)

        InWindow(Of frmBatchList)(AddressOf Library.Exp.ShowBatchList,
            Sub(List)
                Pick(List.TDBGrid1, B.Code.Value)
                List.cmdPrint.PerformClick()
            End Sub)
        Dim Viewer As Form = Application.OpenForms.OfType(Of GUI.GReportViewer)().Last()
        Assert.Equal(GGlobal.MMessage.FindMessage(51, 0), Viewer.Text)
        Assert.Contains(B.Code.Value, String.Join(vbLf, Viewer.Controls.OfType(Of Label)().Select(Function(L) L.Text)))
    End Sub

    <Fact>
    Public Sub Table_export_opens_in_its_form_when_its_type_offers_not_its_working_date()
        Dim T As GTableExp = NewTableExp(EExportType.EETPayment, EWorkingDate.EWDNone, NewLine(EExportType.EETPayment, ERefInfoCode.ERIAmount, EOperation.EOSum, ""))
        Dim Shown As Boolean
        ' Mono closes a window whose load fails, and the window asks whether to quit: Yes.
        Dim Answer As New Timer With {.Interval = 100}
        AddHandler Answer.Tick, Sub() Application.OpenForms.OfType(Of Form)().Where(Function(F) F.Modal AndAlso TypeOf F IsNot frmTableExp).ToList().ForEach(Sub(F) F.DialogResult = DialogResult.Yes)
        Answer.Start()
        InWindow(Of frmTableExp)(AddressOf T.Show,
            Sub(Form)
                Shown = True
                Assert.Equal(-1, Form.GcmbWorkingDate.SelectedIndex)
                Assert.False(Form.cmdOK.Enabled)
            End Sub)
        Answer.Dispose()
        Assert.True(Shown)
    End Sub

    ''' <summary>A counter past its end is shown so at once; with no end, OK waits for a step that is a number.</summary>
    <Fact>
    Public Sub Counter_form_shows_it_is_exceeded_and_takes_no_step_that_is_no_number()
        Dim Counter As New GNumCounter
        Counter.CompanyCode.Value = Library.Company
        Counter.Code = Library.Code("N")
        Counter.Label.Value = "Counter"
        Counter.CurrentValue.Value = 12
        Counter.EndValue.Value = 10
        Counter.StepValue.Value = 1
        Assert.True(Counter.AddNew(True), GBGlobal.GB.Error.ToString())
        Dim Found As New GNumCounter
        Assert.True(Found.Find(Company, Counter.Code))
        InWindow(Of frmNumCounter)(Sub() Found.Show(), Sub(Form) Assert.True(Form.lblExceeding.Visible))

        Found.EndValue.SetNull()
        InWindow(Of frmNumCounter)(Sub() Found.Show(),
            Sub(Form)
                Assert.True(Form.cmdOK.Enabled)
                Form.GNumStepValue.Text = ""
                Assert.False(Form.cmdOK.Enabled)
                ' Saved with an end, so that the window closes without asking.
                Form.GNumStepValue.Text = "2"
                Form.GNumEndValue.Text = "20"
                Form.cmdOK.PerformClick()
            End Sub)
    End Sub

    <Fact>
    Public Sub Limit_criterion_changed_to_another_date_criterion_drops_the_date_it_held()
        Dim Criterion As New GLimitCriteria
        Criterion.CompanyCode.Value = Library.Company
        Criterion.Criteria = ERefCriteria.ERCEndValidityDate
        Criterion.Comparison = 2
        Criterion.Val.Value = "SYS_LIMIT1"
        Criterion.RefCriteria = New GRefCriteria
        Assert.True(Criterion.RefCriteria.Find(ERefCriteria.ERCEndValidityDate))
        InWindow(Of frmLimitCriteria)(AddressOf Criterion.Show,
            Sub(Form)
                Assert.True(Form.cmdOK.Enabled)
                Form.cmbCriteria.SelectedIndex = Form.cmbCriteria.FindStringExact(GGlobal.MMessage.FindMessage(3, ERefCriteria.ERCStartValidityDate))
                Assert.Equal("", Form.txtVal.Text)
                Assert.False(Form.cmdOK.Enabled)
            End Sub)
    End Sub

    ''' <summary>A field picked in the picker is the one a new translation table keeps, though the list raises its selection again after the picker closed, as a double-click on it does.</summary>
    <Fact>
    Public Sub Translation_keeps_the_field_picked_when_the_list_raises_its_selection_after_the_picker_closed()
        Dim T As New GTranslation
        Dim Late As Exception = Nothing
        InWindow(Of frmTranslation)(AddressOf T.Show,
            Sub(Form)
                Form.mskCode.Text = Library.Code("T").Value
                InWindow(Of frmRefInfoList)(AddressOf Form.cmdSelectRefInfo.PerformClick,
                    Sub(Picker)
                        Picker.lstRefInfoDomains.SelectedIndex = Picker.lstRefInfoDomains.FindStringExact(GGlobal.MMessage.FindMessage(EGGEXPDomain.EGGEXPDRefInfo, ERefInfoCode.ERISign))
                        Picker.cmdOK.PerformClick()
                        Late = Record.Exception(Sub() Picker.lstRefInfoDomains.SelectedIndex = 0)
                    End Sub)
                Form.cmdOK.PerformClick()
            End Sub)
        Assert.Null(Late)
        Assert.Equal(ERefInfoCode.ERISign, T.RefInfo_Code)
    End Sub
End Class
