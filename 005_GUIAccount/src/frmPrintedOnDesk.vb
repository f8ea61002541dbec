' Lets the user pick a company and an end date, then builds, titles and edits the report from
' GReport.GReportPrintedOnDesk. Load fills captions from the message table, defaults the date to
' today and fills the company list. Each date change re-runs UpdateContext, which enables the
' report button only while the date field validates. The report click also rejects dates outside
' the configured start and end dates before building the report.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class frmPrintedOnDesk
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Each member's ordinal is passed to FindMessage as a message index, so reordering members
	''' changes which caption each control receives.
	''' </summary>
	Private Enum ELabel
		ETitle
		EcmdReport
		EcmdCancel
		ElblDateEnd
		EfraDate
		EerrDate
		Elblexp
	End Enum
	''' <summary>
	''' Filled by LoadMessage and shown when the end date falls outside the configured period.
	''' </summary>
	Private SErrDate As String
	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub

    Private Sub LoadMessage()
        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADPrintedOnDeskBook, ELabel.ETitle)
        Me.cmdClose.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADPrintedOnDeskBook, ELabel.EcmdCancel)
        Me.cmdReport.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADPrintedOnDeskBook, ELabel.EcmdReport)
        Me.lblDateEnd.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADPrintedOnDeskBook, ELabel.ElblDateEnd)
        Me.fraDate.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADPrintedOnDeskBook, ELabel.EfraDate)
        Me.SErrDate = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADPrintedOnDeskBook, ELabel.EerrDate)
		Me.lblexp.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADPrintedOnDeskBook, ELabel.Elblexp)
	End Sub
	
	Private Sub cmdReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReport.Click
		Dim myReport As GReport.GReportPrintedOnDesk
        Dim myEndDate As GBasic.GBDate
        Dim myCpy As GBasic.GBString

        myReport = New GReport.GReportPrintedOnDesk
        myEndDate = New GBasic.GBDate
        myCpy = New GBasic.GBString

        Me.Refresh()

        myCpy.Value = Me.lstExp.BoundText
        myEndDate.Value = CType(Me.mskDateEnd.Text, Date)

        ' Rejects dates after the configured end (first DateDiff negative) or before the
        ' configured start (second DateDiff positive); with a period of 1 Jan to 31 Dec, an entry
        ' of 5 Jan the next year fails the first test.
        If (DateDiff(DateInterval.Second, myEndDate.Value, GD.GDConfig.EndDate.Value) < 0) Or (DateDiff(DateInterval.Second, myEndDate.Value, GD.GDConfig.StartDate.Value) > 0) Then
            GErrorMessage.DisplaySingleMessage(Me.SErrDate)
            Me.mskDateEnd.Focus()
            Exit Sub
        End If

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        ' These two steps move the date to the last second of the chosen day, so 15 March becomes
        ' 16 March 00:00:00 and then 15 March 23:59:59, and the whole day is included.
        myEndDate.Value = DateAdd(DateInterval.Day, 1, myEndDate.Value)
        myEndDate.Value = DateAdd(DateInterval.Second, -1, myEndDate.Value)
        myReport.Make(myCpy, myEndDate, GGlobal.MDIMainForm.MyStatusBar)
        ' Restores the plain entered date so the header shows it without the 23:59:59 time.
        myEndDate.Value = CType(Me.mskDateEnd.Text, Date)
        myReport.Header(GGlobal.UI.company, Me.lstExp.defText, myEndDate)
        myReport.Edit()
        ' Returns the status bar, which Make received, to the ready state.
        GGlobal.MDIMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, System.String.Empty)
		Me.Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	
	Private Sub frmPrintedOnDesk_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim dEnd As GBasic.GBDate
        dEnd = New GBasic.GBDate
		
		Dim MyReader As GBasic.GMDBResultSet = Nothing
		Dim retRows As Integer
		dEnd.Value = Today
		Me.mskDateEnd.Text = dEnd.DateFormatString

        Call LoadMessage()

        Dim SQL As String = " SELECT Ltrim(rtrim(Code)) as CCode,Name"
        SQL = SQL & " FROM Company "
        SQL = SQL & " ORDER BY Code, Name"
        Me.lstExp.DSN = GD.DSN
        Me.lstExp.SQL = SQL
        Me.lstExp.BoundColumn = "CCode"
        Me.lstExp.ListField = "Name"
        GD.ExecuteQueryWithResult(SQL, MyReader, retRows)
        ' Preselects the current company.
        Me.lstExp.BoundText = GGlobal.UI.company.Code.Value
        ' The list is enabled only when the query returns more than one company.
        Me.lstExp.GEnabled = retRows > 1
        UpdateContext()
    End Sub

    Private Sub mskDateEnd_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateEnd.Change
        UpdateContext()
    End Sub

    Private Sub UpdateContext()
        Dim valid As Boolean

        valid = True
        ' Results are combined with And so that further field checks can be added to the same
        ' test.
        valid = valid And GU.IsFieldValid(GU.IsDateFieldValid(Me.mskDateEnd.Text), Me.lblDateEnd)
        Me.cmdReport.Enabled = valid
    End Sub
End Class
