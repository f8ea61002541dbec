' Shows a form where the user picks a company and an end date, then builds a report and displays
' it in a window. On load, the date field is set to today, captions are loaded from the message
' table, and the company list is bound to a query on the Company table. The report button checks
' the typed date against the configured start and end dates. It then passes the last second of
' that day to report generation, and the date as typed to the header.
Option Strict Off
Option Explicit On
Imports GReport
Friend Class frmDeskStockState
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Error text loaded in LoadMessage and shown by cmdReport_Click when the end date is outside
	''' the configured period.
	''' </summary>
	Dim SErrDate As String

    ''' <summary>
    ''' Each value is the message index that FindMessage looks up for one caption, together with the
    ''' form's domain.
    ''' </summary>
    Private Enum ELabel
        Etitle = 0
        ECmdReport = 1
        EcmdCancel = 2
        ElblDateEnd = 3
        EfraDate = 4
        EerrDate = 5
        elblexp = 6
    End Enum

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Close()
    End Sub

    Private Sub LoadMessage()
        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADDeskStockStateBook, ELabel.Etitle)
        Me.cmdClose.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADDeskStockStateBook, ELabel.EcmdCancel)
        Me.cmdReport.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADDeskStockStateBook, ELabel.ECmdReport)
        Me.lblDateEnd.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADDeskStockStateBook, ELabel.ElblDateEnd)
        Me.fraDate.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADDeskStockStateBook, ELabel.EfraDate)
        SErrDate = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADDeskStockStateBook, ELabel.EerrDate)
        Me.lblexp.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADDeskStockStateBook, ELabel.elblexp)
    End Sub

    Private Sub cmdReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReport.Click
        Dim report As New GReportDeskStockStateBook
        Dim VDateEnd As New GBasic.GBDate()
        Dim bscompany As New GBasic.GBString

        Refresh()
        bscompany.Value = lstExp.BoundText

        ' CDate raises an error on unparseable text; the Leave handler below tries to keep the
        ' user in the field until the text is a date.
        VDateEnd.Value = CDate(mskDateEnd.Text)
        ' The first test rejects an end date after EndDate, and the second rejects one before
        ' StartDate. Dates equal to either bound pass.
        If DateDiff(Microsoft.VisualBasic.DateInterval.Second, VDateEnd.Value, UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.EndDate.Value) < 0 Or _
            DateDiff(Microsoft.VisualBasic.DateInterval.Second, VDateEnd.Value, UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.StartDate.Value) > 0 Then
            GUI.GErrorMessage.DisplaySingleMessage(SErrDate)
            mskDateEnd.Focus()
            Exit Sub
        End If
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        ' Example: 31/03 00:00:00 becomes 01/04 00:00:00, then 31/03 23:59:59, so the whole end
        ' day falls inside the report.
        VDateEnd.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Day, 1, VDateEnd.Value)
        VDateEnd.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Second, -1, VDateEnd.Value)
        report.Make(bscompany, VDateEnd, GGlobal.mdiMainForm.MyStatusBar)

        ' Re-read the typed date so the header shows it without the 23:59:59 adjustment.
        VDateEnd.Value = CDate(mskDateEnd.Text)
        report.Header(GGlobal.UI.company, lstExp.defText, VDateEnd)

        report.Edit(GUI.GReportViewer.DestinationEnum.EWindow)

        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub frmDeskStockState_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim VDate As New GBasic.GBDate()
        Dim rs As GBasic.GMDBResultSet = Nothing

        VDate.Value = Today
        mskDateEnd.Text = VDate.DateFormatString()
        LoadMessage()

        Dim cmdText As String
        cmdText = "SELECT ltrim(rtrim(Code)) as CCode,Name"
        cmdText = cmdText & " FROM Company"
        cmdText = cmdText & " ORDER BY Code, Name"

        lstExp.DSN = UpgradeSupport.GDataGDGlobal_definst.GD.DSN
        lstExp.SQL = cmdText
        lstExp.BoundColumn = "CCode"
        lstExp.ListField = "Name"

        Dim nbrec As Integer
        UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResult(cmdText, rs, nbrec)

        lstExp.BoundText = GGlobal.UI.company.Code.Value
        ' The list is enabled only when nbrec, set by running the same query, is greater than 1.
        lstExp.GEnabled = nbrec > 1
    End Sub

    Private Sub mskDateEnd_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateEnd.Leave
        If IsDate(mskDateEnd.Text) = False Then
            mskDateEnd.Focus()
        End If
    End Sub
End Class
