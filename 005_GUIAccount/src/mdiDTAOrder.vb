' A form that either shows a DTA order report or deletes personal "more info" data over a chosen
' date period, depending on ForDeletionOfMoreInfo. The constructor registers the form in
' mdiMainForm.MDIs under a numeric key, and FormClosing removes it again. ForDeletionOfMoreInfo
' must be set before the form loads, because LoadMessage reads it to choose the title and
' cmdReport_Click reads it to choose the action. Edits to either date field re-validate the period
' and enable or disable the Execute button.
Imports GUI

Imports GBasic.GFunctions
Imports GBasic.GError
Imports GBasic.GControlFunctions
Imports GUI.GGUIFunctions
Imports GUI.GGUITranslator
Imports GUI.GFormFunctions
Imports GReport.GReportFunctions
Imports GBasic.GEnvironment

Friend Class mdiDTAOrder
    Inherits AbstractMDIForm

#Region "Constant"

    ''' <summary>
    ''' Indices passed with the DTA order domain to MMessage.FindMessage to fetch the window titles
    ''' and the end-of-run messages.
    ''' </summary>
    Private Enum ELabel
        ETitle = 0
        ETitleForDeletion = 1
        EEndOfTreatment = 2
        ETreatmentAborted = 3
    End Enum

#End Region

    ''' <summary>
    ''' Key under which this form sits in mdiMainForm.MDIs, kept so FormClosing can remove the same
    ''' entry.
    ''' </summary>
    Private MDIKey As String
    ''' <summary>
    ''' Switches the form from report mode to deletion mode; it has no effect once Load has run
    ''' LoadMessage.
    ''' </summary>
    Public ForDeletionOfMoreInfo As Boolean = False

#Region " Constructor "

    Friend Sub New()

        MyBase.New()

        'Cet appel est requis par le Concepteur Windows Form.
        InitializeComponent()

        'Ajoute cette nouvelle MDI à la liste des MDIs déjà chargées
        MDIKey = Trim(Str(mdiMainForm.MDIKey))
        mdiMainForm.MDIs.Add(Me, MDIKey)
        ' The counter is incremented after use so each form gets its own key: counter 3 gives key
        ' "3" and leaves the counter at 4.
        mdiMainForm.MDIKey = mdiMainForm.MDIKey + 1

    End Sub

#End Region

#Region "Events"

    Private Sub cmdPeriod_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPeriod.Click

        Dim dDate As New GBasic.GBDate()
        Dim eDate As New GBasic.GBDate()
        Dim Cancel As New GBasic.GBBoolean()
        ' ShowPeriod fills both dates and the Cancel flag; on cancel the fields keep their current
        ' text.
        GUIGeskiGUIGlobal_definst.GUG.ShowPeriod(dDate, eDate, Cancel)
        If Cancel.Value = True Then
            Exit Sub
        End If
        mskDateDeb.Text = dDate.DateFormatString()
        mskDateEnd.Text = eDate.DateFormatString()

    End Sub

    Private Sub mdiDTAOrder_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        mdiMainForm.MDIs.Remove(MDIKey)

    End Sub

    Private Sub mdiDTAOrder_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        mdiMainForm.Cursor = Cursors.WaitCursor
        mdiMainForm.CenterMDI(Me)
        ' The fields start from the shared UI period, which report mode writes back after each
        ' run.
        mskDateDeb.Text = UI.StartDate.DateFormatString
        mskDateEnd.Text = UI.EndDate.DateFormatString

        LoadMessage()
        mdiMainForm.Cursor = Cursors.Default

    End Sub

    Private Sub LoadMessage()

        If ForDeletionOfMoreInfo = True Then
            Me.Text = MMessage.FindMessage(EUIAccountDomain.EUIADDTAOrder, ELabel.ETitleForDeletion)
            ' Deletion mode shows no icon and no picture.
            Me.Icon = Nothing
            PictureBox1.Visible = False
        Else
            Me.Text = MMessage.FindMessage(EUIAccountDomain.EUIADDTAOrder, ELabel.ETitle)
        End If

        cmdClose.Text = GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EClose)
        cmdReport.Text = GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EExecute)
        fraDate.Text = GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EDateApply)
        lblDeb.Text = GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EBegin)
        lblEnd.Text = GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EEnd)
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click

        Me.Close()

    End Sub

    Private Sub cmdReport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdReport.Click

        Dim StartDate As New GBasic.GBDate()
        Dim EndDate As New GBasic.GBDate()

        Me.Refresh()
        ' CType throws on text that is not a date, so this relies on UpdateContext having enabled
        ' the button only for a valid period.
        StartDate.Value = CType(mskDateDeb.Text, Date)
        EndDate.Value = CType(mskDateEnd.Text, Date)
        ' Extends the end to the last millisecond of its day so that the whole day is included;
        ' for example, 31.01 00:00 becomes 31.01 23:59:59.999.
        EndDate.Value = EndDate.Value.AddDays(1).AddMilliseconds(-1)
        mdiMainForm.Cursor = Cursors.WaitCursor

        If ForDeletionOfMoreInfo = True Then
            Dim MoreInfos As List(Of GBasic.GCodeAndCompany) = GDataGDGlobal_definst.GD.FindAllMoreInfoCodesForPersonalData
            ' With no codes to process, the form closes without showing any message.
            If MoreInfos Is Nothing OrElse MoreInfos.Count = 0 Then
                mdiMainForm.Cursor = Cursors.Default
                Me.Close()
                Exit Sub
            End If
            Dim DeletionOK As Boolean = True
            ' Codes are deleted one at a time, and the first failure stops the loop, so the codes
            ' after it are left untouched and the aborted message is shown.
            For Each MoreInfo As GBasic.GCodeAndCompany In MoreInfos
                DeletionOK = GAccountGAGlobal_definst.GA.DeletePersonalMoreInfo(MoreInfo.CompanyCode, MoreInfo.Code, StartDate, EndDate)
                If DeletionOK = False Then
                    Exit For
                End If
            Next MoreInfo
            mdiMainForm.Cursor = Cursors.Default
            Dim MsgBoxText As String = MMessage.FindMessage(EUIAccountDomain.EUIADDTAOrder, ELabel.EEndOfTreatment)
            Dim MsgBoxStyle As MsgBoxStyle = MsgBoxStyle.Information
            If DeletionOK = False Then
                MsgBoxStyle = MsgBoxStyle.Exclamation
                MsgBoxText = MMessage.FindMessage(EUIAccountDomain.EUIADDTAOrder, ELabel.ETreatmentAborted)
            End If
            MsgBox(MsgBoxText, MsgBoxStyle, MMessage.FindMessage(EUIAccountDomain.EUIADDTAOrder, ELabel.ETitleForDeletion))
            Me.Close()
        Else
            Dim ReportDTAOrder As New GReport.GReportDTAOrder()
            ReportDTAOrder.Make(UI.company.Code, StartDate, EndDate)
            ReportDTAOrder.Header(UI.company, StartDate, EndDate)
            ReportDTAOrder.Edit(GUI.GReportViewer.DestinationEnum.EWindow)
            ' Saves the period for the next form, including the extended end time.
            UI.StartDate.Value = StartDate.Value
            UI.EndDate.Value = EndDate.Value
            mdiMainForm.Cursor = Cursors.Default
        End If

    End Sub

    Private Sub mskDateDeb_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateDeb.Change
        UpdateContext()
    End Sub

    Private Sub mskDateEnd_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateEnd.Change
        UpdateContext()
    End Sub

    Private Sub UpdateContext()
        ' Called on every change to either field; the button stays disabled while
        ' IsPeriodFieldValid rejects the two texts.
        cmdReport.Enabled = GUIGUIGlobal_definst.GU.IsPeriodFieldValid(mskDateDeb.Text, mskDateEnd.Text, lblDeb, lblEnd)
    End Sub

#End Region

End Class
