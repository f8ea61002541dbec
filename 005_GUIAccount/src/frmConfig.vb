' Lets the user edit two settings, the main window's background picture path and whether report
' names come from the model, and saves them to the configuration store. Load copies the current UI
' values into the controls and then clears the Modify flag. Any later edit sets Modify again. OK
' writes the settings and applies the picture to the main MDI window. Cancel sets cal before
' closing, and the Closing handler uses both flags to decide whether to ask for confirmation.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports GUI.GDeclaration
Imports GUI.GGlobal

Friend Class frmConfig
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Wraps this form for centering; Frm must be set before CenterScreen is called in Load.
    ''' </summary>
    Private MyForm As New GUI.GForm
    ''' <summary>
    ''' Set by the textbox and checkbox change handlers; when it is False, OK closes without writing
    ''' anything.
    ''' </summary>
    Public Modify As Boolean
    ''' <summary>
    ''' True only while a close was started by Cancel, so closing through OK or the window frame
    ''' never prompts.
    ''' </summary>
    Public cal As Boolean
    Private dt As String

    ''' <summary>
    ''' Values are message ids passed to FindMessage, numbered by position from ETitle = 0, so
    ''' reordering members changes which texts are loaded.
    ''' </summary>
    Private Enum ELabel
        ETitle
        ELCancel
        ELOK
        Elbllogo
        EcmdSearch
        Edt
        EcmdHelp
        ETab1
        ETab2

        EQuality
        EMoreQuality
        ELessQuality

        EchkReportName

        EPicture

    End Enum

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub chkReportName_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkReportName.CheckStateChanged
        Modify = True

    End Sub

    Private Sub cmdcancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        cal = True
        Me.Close()
    End Sub


    Private Sub cmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdHelp.Click
        MHelp.DisplayTopic(Me.Handle.ToInt32, "GUIAccount_Configuration.htm")
    End Sub

    ''' <summary>
    ''' Res starts True, so an unmodified form simply closes; the picture is written first and the
    ''' report flag is written only if that succeeded.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim Value As New GBasic.GBString
        Dim Res As Boolean = True
        Dim Index As Short

        If Modify = True Then
            mdiMainForm.Cursor = Windows.Forms.Cursors.WaitCursor

            If Res = True Then
                Res = Config.WriteString("Parameters", "Picture", mskLogo.Text)

                If Res = True Then
                    UI.PictureName = Trim(mskLogo.Text)
                    ' The background is applied only for non-admin cashiers; a file that cannot be
                    ' loaded as an image leaves no background instead of raising.
                    If UI.Cashier.IsAdmin = False Then
                        If UI.PictureName <> String.Empty Then
                            Try
                                mdiMainForm.BackgroundImage = System.Drawing.Image.FromFile(UI.PictureName)

                            Catch
                                mdiMainForm.BackgroundImage = Nothing

                            End Try
                        Else
                            mdiMainForm.BackgroundImage = Nothing

                        End If
                    End If

                End If

                ' Checked is stored as 1 and unchecked as 0 under Report/ReportName; the UI value
                ' changes even when the picture write has already failed.
                UI.ReportNameFromModel = chkReportName.CheckState = CheckState.Checked
                If UI.ReportNameFromModel = False Then
                    Index = 0
                Else
                    Index = 1
                End If
                If Res = True Then Res = Config.WriteInteger("Report", "ReportName", Index)

            End If

            mdiMainForm.Cursor = Windows.Forms.Cursors.Default
        End If

        If (Res = True) Then
            Me.Close()

        Else
            ' On a failed write the form stays open and the global error is shown.
            GErrorMessage.Display(GDataGDGlobal_definst.GD.Error, True)
        End If

    End Sub

    Private Sub cmdSearch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSearch.Click
        GUI.GGUI.PicBrowser(mskLogo.Text)
    End Sub

    Private Sub frmConfig_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated

        ' A focus failure is ignored so activation never raises.
        On Error Resume Next
        mskLogo.Focus()

    End Sub

    Private Sub frmConfig_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.Cursor = Cursors.WaitCursor

        MyForm.Frm = Me

        MyForm.CenterScreen()


        If UI.ReportNameFromModel = True Then
            chkReportName.CheckState = CheckState.Checked
        Else
            chkReportName.CheckState = CheckState.Unchecked
        End If

        '-----> For the picture


        mskLogo.Text = UI.PictureName

        ' Load Messages

        loadMessage()

        ' Cleared after the controls are filled, because setting mskLogo.Text and the check state
        ' fires the change handlers that set Modify.
        Modify = False
        cal = False

        Me.Cursor = Windows.Forms.Cursors.Default

        UpdateContext()

    End Sub

    Private Sub loadMessage()

        Me.Text = MMessage.FindMessage(EUIAccountDomain.EUIADConfig, ELabel.ETitle)

        cmdCancel.Text = MMessage.FindMessage(EUIAccountDomain.EUIADConfig, ELabel.ELCancel)
        cmdOK.Text = MMessage.FindMessage(EUIAccountDomain.EUIADConfig, ELabel.ELOK)
        cmdSearch.Text = MMessage.FindMessage(EUIAccountDomain.EUIADConfig, ELabel.EcmdSearch) & " ..."
        lblLogo.Text = MMessage.FindMessage(EUIAccountDomain.EUIADConfig, ELabel.Elbllogo)
        cmdHelp.Text = MMessage.FindMessage(EUIAccountDomain.EUIADConfig, ELabel.EcmdHelp)

        dt = MMessage.FindMessage(EUIAccountDomain.EUIADConfig, ELabel.Edt) & " ..."

        SSTab1.TabPages(0).Text = MMessage.FindMessage(EUIAccountDomain.EUIADConfig, ELabel.ETab1)
        SSTab1.TabPages(1).Text = MMessage.FindMessage(EUIAccountDomain.EUIADConfig, ELabel.ETab2)

        chkReportName.Text = MMessage.FindMessage(EUIAccountDomain.EUIADConfig, ELabel.EchkReportName)

    End Sub
    Private Sub UpdateContext()
        cmdOK.Enabled = True

    End Sub

    Private Sub mskLogo_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskLogo.TextChanged
        Modify = True

    End Sub

    Private Sub frmConfig_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
        ' Answering No cancels the close and clears cal, so a later close through OK does not ask
        ' again.
        If ((Modify = True) And (cal = True)) Then
            If (GUI.GMessageBox.Display(ETypeMessageBox.QUESTION_NO) = MsgBoxResult.No) Then
                e.Cancel = True
                cal = False

            End If


        End If

    End Sub
End Class
