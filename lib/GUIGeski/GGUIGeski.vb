''' <summary>The dialogs of the ski-resort programs: the choice of a period.</summary>
Public Class GGUIGeski

    ''' <summary>Reads the active season (GB), which ShowPeriod offers.</summary>
    Public Function Init() As Boolean
        ' The result is the one GB.Init returns. ShowPeriod reads GB's season dates and label, so
        ' call this before it.
        Return GBGlobal.GB.Init()
    End Function

    ''' <summary>
    ''' Lets the user choose a period: a day, a week, a month or the season, or two dates.
    ''' StartDate and EndDate get it; Cancel is True when the dialog is cancelled, and the dates
    ''' are left as they were.
    ''' </summary>
    Public Sub ShowPeriod(ByRef StartDate As GBDate, ByRef EndDate As GBDate, ByRef Cancel As GBBoolean)
        Dim T As GTranslator = GUI.GUIGlobal.GU.Translator
        Dim Today As Date = Date.Today
        ' DayOfWeek runs from Sunday = 0 to Saturday = 6, so (DayOfWeek + 6) Mod 7 is the number
        ' of days since Monday: a Wednesday (3) goes back 2 days, a Sunday (0) goes back 6, and a
        ' Monday stays put.
        Dim Monday As Date = Today.AddDays(-((Today.DayOfWeek + 6) Mod 7))
        Dim Month As New Date(Today.Year, Today.Month, 1)
        Dim Periods As New List(Of KeyValuePair(Of String, Date()))
        ' Each entry pairs a label with its {first, last} dates. The list keeps the order of the
        ' ListBox lines, so SelectedIndexChanged can find a line's dates by its index.
        Periods.Add(New KeyValuePair(Of String, Date())(T.GetGlobalMessage(EGGUIDglobalMessages.EToday), {Today, Today}))
        Periods.Add(New KeyValuePair(Of String, Date())(T.GetGlobalMessage(EGGUIDglobalMessages.EYesterday), {Today.AddDays(-1), Today.AddDays(-1)}))
        Periods.Add(New KeyValuePair(Of String, Date())(T.GetGlobalMessage(EGGUIDglobalMessages.EThisWeek), {Monday, Monday.AddDays(6)}))
        Periods.Add(New KeyValuePair(Of String, Date())(T.GetGlobalMessage(EGGUIDglobalMessages.ELastWeek), {Monday.AddDays(-7), Monday.AddDays(-1)}))
        ' The month ends on the day before the first of the next month, so months of 30 or 31 days
        ' and February all end on their true last day.
        Periods.Add(New KeyValuePair(Of String, Date())(T.GetGlobalMessage(EGGUIDglobalMessages.EThisMonth), {Month, Month.AddMonths(1).AddDays(-1)}))
        ' Last month runs from the first of the month before to the day before this month's first.
        Periods.Add(New KeyValuePair(Of String, Date())(T.GetGlobalMessage(EGGUIDglobalMessages.ELastMonth), {Month.AddMonths(-1), Month.AddDays(-1)}))
        ' The season line is offered only when GB has a start date; .Date drops any time part from
        ' both ends.
        If GBGlobal.GB.SeasonStartDate <> Date.MinValue Then
            Periods.Add(New KeyValuePair(Of String, Date())(GBGlobal.GB.ActiveSeasonLabel, {GBGlobal.GB.SeasonStartDate.Date, GBGlobal.GB.SeasonEndDate.Date}))
        End If

        Dim Dlg As New Form With {.Text = T.GetGlobalMessage(EGGUIDglobalMessages.EPeriod), .StartPosition = FormStartPosition.CenterParent, .MinimizeBox = False, .MaximizeBox = False, .ShowInTaskbar = False, .Size = New Size(320, 330)}
        Dim Choices As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}
        Dim Dates As New TableLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 64, .ColumnCount = 2}
        Dim FromDate As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Value = Today}
        Dim ToDate As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Value = Today}
        Dates.Controls.Add(New Label With {.Text = T.GetGlobalMessage(EGGUIDglobalMessages.EBegin), .AutoSize = True})
        Dates.Controls.Add(FromDate)
        Dates.Controls.Add(New Label With {.Text = T.GetGlobalMessage(EGGUIDglobalMessages.EEnd), .AutoSize = True})
        Dates.Controls.Add(ToDate)
        Dim Buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
        Dim CancelButton As New Button With {.Text = T.GetGlobalMessage(EGGUIDglobalMessages.EDGMCancel), .DialogResult = DialogResult.Cancel}
        Dim OKButton As New Button With {.Text = T.GetGlobalMessage(EGGUIDglobalMessages.EDGMOK), .DialogResult = DialogResult.OK}
        Buttons.Controls.AddRange(New Control() {CancelButton, OKButton})
        Dlg.AcceptButton = OKButton
        Dlg.CancelButton = CancelButton
        For Each P As KeyValuePair(Of String, Date()) In Periods
            Choices.Items.Add(P.Key)
        Next
        ' Picking a line only copies its dates into the two pickers, and the user can still edit
        ' them. The pickers, not the line, give the result. Lines with an index below 0 are
        ' ignored, because that is what a cleared selection reports.
        AddHandler Choices.SelectedIndexChanged,
            Sub()
                If Choices.SelectedIndex < 0 Then Exit Sub
                FromDate.Value = Periods(Choices.SelectedIndex).Value(0)
                ToDate.Value = Periods(Choices.SelectedIndex).Value(1)
            End Sub
        ' PerformClick fires OKButton, whose DialogResult of OK then closes the dialog, so a
        ' double click works the same as picking a line and pressing OK.
        AddHandler Choices.DoubleClick, Sub() OKButton.PerformClick()
        ' Docked controls are laid out from the last one added to the first. Buttons takes the
        ' very bottom, Dates sits above it, and Choices fills the rest.
        Dlg.Controls.AddRange(New Control() {Choices, Dates, Buttons})

        ' Any result other than OK counts as cancelled: the Cancel button, Escape or the close
        ' box.
        Cancel.Value = Dlg.ShowDialog() <> DialogResult.OK
        If Not Cancel.Value Then
            ' .Date drops the time part the pickers may hold, so only whole days are returned.
            StartDate.Value = FromDate.Value.Date
            EndDate.Value = ToDate.Value.Date
        End If
        ' A form shown with ShowDialog is not disposed when it closes, so it is released here.
        Dlg.Dispose()
    End Sub
End Class
