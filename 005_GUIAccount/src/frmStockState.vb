' Lets the user choose a company and an end date, then produces the stock-state report for them.
' On load, the form shows today's date, fills its captions from the message table through
' LoadMessage, binds the company list to a query on the Company table and selects the current
' company. UpdateContext runs on load and on every date change, and it enables the report button
' only while the date field validates. The report click checks the date against the configured
' start and end dates, then calls Make, Header and Edit on the report in that order.
Option Strict Off
Option Explicit On
Imports GBasic.EVB.Compatibility
Friend Class frmStockState
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Each member is passed to FindMessage as an index within the stock-state domain. Members
    ''' count up from ETitle = 0, so reordering them changes which message each caption gets.
    ''' </summary>
    Private Enum ELabel
        ETitle = 0
        EcmdReport
        EcmdCancel
        ElblDateEnd
        EfraDate
        EerrDate
        Elblexp
    End Enum
    ''' <summary>
    ''' Holds the error text loaded by LoadMessage, which cmdReport_Click shows when the date falls
    ''' outside the configured period.
    ''' </summary>
    Dim SErrDate As String
    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub
	Private Sub LoadMessage()
        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockStateBook, ELabel.ETitle)
        Me.cmdClose.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockStateBook, ELabel.EcmdCancel)
        Me.cmdReport.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockStateBook, ELabel.EcmdReport)
        Me.lblDateEnd.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockStateBook, ELabel.ElblDateEnd)
        Me.fraDate.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockStateBook, ELabel.EfraDate)
        SErrDate = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockStateBook, ELabel.EerrDate)
        Me.lblexp.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockStateBook, ELabel.Elblexp) 'Pour le compte de
    End Sub

    Private Sub cmdReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReport.Click
        Dim mReport As New GReport.GReportStockStateBook
        Dim mEndDate As New GBasic.GBDate
        Dim mCompany As New GBasic.GBString

        Me.Refresh()
        mCompany.Value = Me.lstExp.BoundText
        mEndDate.Value = CDate(Me.mskDateEnd.Text)
        ' The date is rejected when it falls after the configured end date (the first DateDiff is
        ' negative) or before the configured start date (the second is positive). With a period
        ' from 1 Jan to 31 Dec, 15 Jan passes.
        If DateDiff(DateInterval.Second, mEndDate.Value, GD.GDConfig.EndDate.Value) < 0 Or DateDiff(DateInterval.Second, mEndDate.Value, GD.GDConfig.StartDate.Value) > 0 Then
            GUI.GErrorMessage.DisplaySingleMessage(SErrDate)
            mskDateEnd.Focus()
        Else
            Me.Cursor = Cursors.WaitCursor
            ' Adding one day and then taking away one second turns 15 Jan 00:00:00 into 15 Jan
            ' 23:59:59, so Make covers the whole chosen day.
            mEndDate.Value = DateAdd(DateInterval.Day, 1, mEndDate.Value)
            mEndDate.Value = DateAdd(DateInterval.Second, -1, mEndDate.Value)
            mReport.Make(mCompany, mEndDate, GGlobal.mdiMainForm.MyStatusBar)
            ' The typed date is restored so that the header shows the plain day instead of the
            ' 23:59:59 end time.
            mEndDate.Value = CDate(Me.mskDateEnd.Text)
            mReport.Header(GGlobal.UI.company, Me.lstExp.defText, mEndDate)
            Call mReport.Edit()
            GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady)
            Me.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub frmStockState_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim mEndDate As New GBasic.GBDate
        Dim mQueryResult As GBasic.GMDBResultSet = Nothing
        Dim mSQL As String

        mEndDate.Value = Today
        Me.mskDateEnd.Text = mEndDate.DateFormatString()

        Call LoadMessage()

        mSQL = " SELECT ltrim(rtrim(Code)) as CCode,Name"
        mSQL = mSQL & " FROM Company "
        mSQL = mSQL & " ORDER BY Code, Name"

        Me.lstExp.DSN = GD.DSN
        Me.lstExp.SQL = mSQL
        Me.lstExp.BoundColumn = "CCode"
        Me.lstExp.ListField = "Name"

        Dim mNbCompanies As Integer
        ' Runs the same SQL again only to fill mNbCompanies, which decides whether the list stays
        ' enabled.
        GD.ExecuteQueryWithResult(mSQL, mQueryResult, mNbCompanies)
        Me.lstExp.BoundText = GGlobal.UI.company.Code.Value
        ' The company list is enabled only when the query sets mNbCompanies above 1. Otherwise it
        ' stays on the current company.
        Me.lstExp.GEnabled = mNbCompanies > 1

        Call UpdateContext()
    End Sub

    Private Sub mskDateEnd_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateEnd.Change
        Call UpdateContext()
    End Sub
    Private Sub UpdateContext()
        Dim mValid As Boolean

        mValid = True

        ' mValid starts as True so that further field checks can be chained here with And.
        mValid = mValid And GU.IsFieldValid(GU.IsDateFieldValid(Me.mskDateEnd.Text), Me.lblDateEnd)

        'cmdReport is enabled when all fields are valid
        Me.cmdReport.Enabled = mValid
    End Sub
End Class
