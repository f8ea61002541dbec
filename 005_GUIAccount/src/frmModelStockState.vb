' Produces the stock-state report for one company up to a chosen end date. On load, the form fills
' its captions and error text from message group EUIADModelStockStateBook, defaults the end date
' to today and fills the company picker from the Company table with the current company selected.
' Each change to the date re-runs UpdateContext, so the report button is enabled only while the
' date text is valid. On click, the date is checked against the configured accounting period,
' widened to the last second of that day and passed to the report's Make, Header and Edit steps in
' that order.
Option Strict Off
Option Explicit On
Friend Class frmModelStockState
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Out-of-range date message, filled by LoadMessage, so LoadMessage must run before any report
	''' click.
	''' </summary>
	Private SErrDate As String
	
	
	''' <summary>
	''' Values are message indexes within message group EUIADModelStockStateBook, so each number must keep matching its
	''' text there.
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
    Private Sub LoadMessage()
        Me.Text = MMessage.FindMessage(EUIAccountDomain.EUIADModelStockStateBook, ELabel.ETitle)
        cmdClose.Text = MMessage.FindMessage(EUIAccountDomain.EUIADModelStockStateBook, ELabel.EcmdCancel)
        cmdReport.Text = MMessage.FindMessage(EUIAccountDomain.EUIADModelStockStateBook, ELabel.EcmdReport)
        lblDateEnd.Text = MMessage.FindMessage(EUIAccountDomain.EUIADModelStockStateBook, ELabel.ElblDateEnd)
        Me.fraDate.Text = MMessage.FindMessage(EUIAccountDomain.EUIADModelStockStateBook, ELabel.EfraDate)
        SErrDate = MMessage.FindMessage(EUIAccountDomain.EUIADModelStockStateBook, ELabel.EerrDate)
        lblexp.Text = MMessage.FindMessage(EUIAccountDomain.EUIADModelStockStateBook, ELabel.Elblexp)
    End Sub
    Private Sub cmdReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReport.Click
        Dim lo_Report As New GReport.GReportModelStockStateBook
        Dim lo_DateE As New GBasic.GBDate
        Dim lo_co As New GBasic.GBString

        Refresh()
        lo_co.Value = lstExp.BoundText
        lo_DateE.Value = CDate(mskDateEnd.Text)
        ' Rejects a date after the configured EndDate (negative difference) or before StartDate
        ' (positive difference); a date equal to either bound is accepted.
        If (DateDiff(Microsoft.VisualBasic.DateInterval.Second, lo_DateE.Value, GDataGDGlobal_definst.GD.GDConfig.EndDate.Value) < 0) Or (DateDiff(Microsoft.VisualBasic.DateInterval.Second, lo_DateE.Value, GDataGDGlobal_definst.GD.GDConfig.StartDate.Value) > 0) Then
            GUI.GErrorMessage.DisplaySingleMessage((SErrDate))
            mskDateEnd.Focus()
            Exit Sub
        End If
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        ' Adding one day and then subtracting one second covers the whole chosen day, e.g. 31/03
        ' 00:00:00 becomes 01/04 00:00:00, then 31/03 23:59:59.
        lo_DateE.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Day, 1, lo_DateE.Value)
        lo_DateE.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Second, -1, lo_DateE.Value)
        lo_Report.Make(lo_co, lo_DateE, mdiMainForm.MyStatusBar)
        ' Restores the typed date so the header shows the day itself rather than the 23:59:59
        ' cutoff used for the data.
        lo_DateE.Value = CDate(mskDateEnd.Text)
        lo_Report.Header(UI.company, lstExp.defText, lo_DateE)
        lo_Report.Edit()
        mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady)
        Cursor = System.Windows.Forms.Cursors.Default

    End Sub

    Private Sub frmModelStockState_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim lo_Today As New GBasic.GBDate
        Dim lo_rs As GBasic.GMDBResultSet
        Dim ls_SQL As String
        Dim nItem As Integer

        lo_Today.Value = Today

        mskDateEnd.Text = lo_Today.DateFormatString()

        LoadMessage()
        ls_SQL = " SELECT ltrim(rtrim(Code)) as CCode,Name"
        ls_SQL = ls_SQL & " FROM Company "
        ls_SQL = ls_SQL & " ORDER BY Code, Name"
        lstExp.DSN = GDataGDGlobal_definst.GD.DSN
        lstExp.SQL = ls_SQL
        lstExp.BoundColumn = "CCode"
        lstExp.ListField = "Name"
        ' Runs the same query only to count the companies in nItem.
        GDataGDGlobal_definst.GD.ExecuteQueryWithResult(ls_SQL, lo_rs, nItem)
        lstExp.BoundText = UI.company.Code.Value
        ' The picker stays locked to the current company unless more than one company exists.
        lstExp.GEnabled = nItem > 1
        UpdateContext()
    End Sub

    Private Sub mskDateEnd_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateEnd.Change
        UpdateContext()
    End Sub
    Private Sub UpdateContext()
        Dim lo_Valid As Boolean

        lo_Valid = True
        ' Validity is combined with And so more field checks can be chained in the same way.
        lo_Valid = lo_Valid And GUIGUIGlobal_definst.GU.IsFieldValid(GUIGUIGlobal_definst.GU.IsDateFieldValid(mskDateEnd.Text), lblDateEnd)

        cmdReport.Enabled = lo_Valid

    End Sub
End Class
