' Form that produces a report for one company up to a chosen end date. On load it shows today's
' date, loads translated captions, fills the company list from the Company table and sets the
' report button's state. Each edit of the date re-checks it, and the report button is enabled only
' while the date text is valid. Clicking the button checks the date against the configured start
' and end dates, then builds the report, sets its header and shows it in a window.
Imports GUI.GErrorMessage

Partial Friend Class frmSendOnDesk
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Translated error text, filled by LoadMessage and shown when the end date falls outside the
    ''' configured period.
    ''' </summary>
    Private SErrDate As String

    ''' <summary>
    ''' Each value is a message index passed to FindMessage with the domain, so changing a number
    ''' changes which text a control gets.
    ''' </summary>
    Private Enum ELabel
        ETitle = 0
        EcmdReport = 1
        EcmdCancel = 2
        ElblDateEnd = 3
        EfraDate = 4
        EerrDate = 5
        Elblexp = 6
    End Enum

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ' ================================================================================================================================
    '   LoadMessage()
    '   Load the translated messages
    ' ================================================================================================================================
    Private Sub LoadMessage()
        Me.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSendOnDeskBook, ELabel.ETitle)
        cmdClose.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSendOnDeskBook, ELabel.EcmdCancel)
        cmdReport.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSendOnDeskBook, ELabel.EcmdReport)
        lblDateEnd.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSendOnDeskBook, ELabel.ElblDateEnd)
        fraDate.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSendOnDeskBook, ELabel.EfraDate)
        SErrDate = MMessage.FindMessage(EUIAccountDomain.EUIADSendOnDeskBook, ELabel.EerrDate)
        lblexp.Text = MMessage.FindMessage(EUIAccountDomain.EUIADSendOnDeskBook, ELabel.Elblexp)
    End Sub

    ' ================================================================================================================================
    '   cmdReport_Click()
    '   Evenement de l'impression
    ' ================================================================================================================================
    Private Sub cmdReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReport.Click
        Dim mSOD As New GReport.GReportSendOnDesk        'etat d'impression Send on desk
        Dim mDateEnd As New GBasic.GBDate
        Dim mCCompany As New GBasic.GBString

        Me.Refresh()
        mCCompany.Value = lstExp.BoundText
        mDateEnd.Value = CDate(mskDateEnd.Text)
        ' DateDiff returns the second date minus the first. A date after EndDate gives a negative
        ' result, and a date before StartDate gives a positive one, so both are rejected. Dates
        ' equal to either bound are accepted.
        If DateDiff(DateInterval.Second, mDateEnd.Value, GDataGDGlobal_definst.GD.GDConfig.EndDate.Value) < 0 Or DateDiff(DateInterval.Second, mDateEnd.Value, GDataGDGlobal_definst.GD.GDConfig.StartDate.Value) > 0 Then
            DisplaySingleMessage(SErrDate)
            mskDateEnd.Focus()
            Exit Sub
        End If
        Me.Cursor = Cursors.WaitCursor
        ' The end date is moved to the last second of that day before building the report, so the
        ' whole end day is included. For example, 31/12 00:00 plus one day is 01/01 00:00, and
        ' minus one second is 31/12 23:59:59.
        mDateEnd.Value = DateAdd(DateInterval.Day, 1, mDateEnd.Value)
        mDateEnd.Value = DateAdd(DateInterval.Second, -1, mDateEnd.Value)
        mSOD.Make(mCCompany, mDateEnd, mdiMainForm.MyStatusBar)
        ' The entered date is restored so the header shows it without the added time.
        mDateEnd.Value = CDate(mskDateEnd.Text)
        mSOD.Header(UI.company, lstExp.defText, mDateEnd)
        mSOD.Edit(GUI.GReportViewer.DestinationEnum.EWindow)
        ' Returns the status bar to ready after Make has used it.
        mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
        Me.Cursor = Cursors.Default
    End Sub

    ' ================================================================================================================================
    '   frmSendOnDesk_Load()
    '   Evenement a l'ouverture de l'ecran
    ' ================================================================================================================================
    Private Sub frmSendOnDesk_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim DateE As New GBasic.GBDate
        Dim rs As GBasic.GMDBResultSet = Nothing
        Dim nbr As Integer = 0
        Dim SQLCom As String

        'Initialise la date de fin
        DateE.Value = Today
        mskDateEnd.Text = DateE.DateFormatString()
        LoadMessage()

        ' Codes are trimmed so that list values can match the current company's code set in
        ' BoundText.
        SQLCom = " SELECT ltrim(rtrim(Code)) as CCode,Name"
        SQLCom = SQLCom & " FROM Company "
        SQLCom = SQLCom & " ORDER BY Code, Name"

        With lstExp
            .DSN = GDataGDGlobal_definst.GD.DSN
            .SQL = SQLCom
            .BoundColumn = "CCode"
            .ListField = "Name"
            ' The query runs only to count the companies. The list is enabled only when there is
            ' more than one, so a single company stays preselected.
            GDataGDGlobal_definst.GD.ExecuteQueryWithResult(SQLCom, rs, nbr)
            .BoundText = UI.company.Code.Value
            .GEnabled = (nbr > 1)
        End With
        UpdateContext()
    End Sub

    Private Sub mskDateEnd_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateEnd.Change
        UpdateContext()
    End Sub

    Private Sub UpdateContext()
        Dim EnableButton As Boolean
        EnableButton = True
        ' The button's state depends only on whether the end date text passes the date check.
        EnableButton = EnableButton And GUIGUIGlobal_definst.GU.IsFieldValid(GUIGUIGlobal_definst.GU.IsDateFieldValid(mskDateEnd.Text), lblDateEnd)
        cmdReport.Enabled = EnableButton
    End Sub
End Class
