''' <summary>
''' A login dialog that lets the user pick a company from a database-backed combo, checks the user's
''' credentials and "SAccount" permission, then initializes the accounting and reporting components
''' for that company. Load fills the captions and the combo. OK runs the checks in a fixed order and
''' sets mContinue. The Closed handler turns mContinue into DialogResult OK or Cancel. A failed
''' company lookup or initialization ends the whole application, while a failed user check keeps the
''' dialog open for another try.
''' </summary>
Friend Class frmConnect
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Reset in Load and set only by cmdOK_Click, so Cancel or closing the window yields
    ''' DialogResult.Cancel.
    ''' </summary>
    Private mContinue As Boolean
	''' <summary>
	''' Message ids within the connect domain, used by LoadMessage to fetch the caption of each
	''' control.
	''' </summary>
	Private Enum ELabel
		ELOK = 1
		ELCancel = 2
		ELlblPassword = 3
		ELlblUserCode = 4
		ELlblCompanyCode = 5
		ELFraUser = 6
	End Enum
'
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Close()
	End Sub
'
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim lCashDesk As New GData.GCashDesk
        Dim lUserCode, lUserPassword As New GBasic.GBString
        Dim lCompanyOK, lUserOk As Boolean

        lCompanyOK = True
        lUserOk = False

        UI.company.Code.Value = GComboExp.Text
        lUserCode.Value = mskUserCode.Text
        lUserPassword.Value = mskPassword.Text

        ' Fills UI.company from the chosen code. The user connection is tried only if the company
        ' is found.
        lCompanyOK = GDataGDGlobal_definst.GD.FindCompany(UI.company.Code, UI.company)

        If lCompanyOK Then
            lUserOk = GDataGDGlobal_definst.GD.Connect(UI.company.Code, lUserCode, lUserPassword, True, UI.Cashier, lCashDesk)
        End If
        ' Valid credentials still fail unless the cashier is allowed "SAccount".
        If lUserOk = True Then lUserOk = UI.Cashier.Allow("SAccount")
        UI.UserAdmin = False

        ' Account and report setup run only after both checks pass. A failure here clears
        ' lCompanyOK and is handled like a missing company.
        If lCompanyOK And lUserOk Then lCompanyOK = GAccountGAGlobal_definst.GA.Init(UI.company.Code)
        If lCompanyOK And lUserOk Then lCompanyOK = GReportGRGlobal_definst.GR.InitAccount(UI.company.Code)

        GAccountGAGlobal_definst.GA.ConnectingUser = UI.Cashier

        If Not lCompanyOK Then
            ' Passing True here goes with End, which terminates the application. A user failure
            ' instead exits the Sub and leaves the form open.
            GUI.GErrorMessage.Display(GDataGDGlobal_definst.GD.Error, True, "", "", Nothing)
            End
        ElseIf Not lUserOk Then
            GUI.GErrorMessage.Display(GDataGDGlobal_definst.GD.Error, False, "", "", Nothing)
            Exit Sub
        Else
            mContinue = True
        End If


        If (
                UI.company.WithDongle.Value And
                Not UI.Cashier.IsAdmin()) Then

            ' For dongle-protected companies, non-admin users also need the dongle check. If it
            ' fails, mContinue becomes False and closing returns Cancel.
            mContinue = GBasicGBGlobal_definst.GB.Dongle.CheckDongleMsgBox(UI.company.Code.Value, False, 0)

        End If

        Me.Cursor = Cursors.WaitCursor

        Me.Close()

    End Sub
	Private Sub frmConnect_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
		On Error Resume Next
        ' Focus goes to the combo while no company is chosen, otherwise to the user code. Focus
        ' errors are ignored.
        If GComboExp.BoundText = String.Empty Then
            GComboExp.Focus()
        Else
            mskUserCode.Focus()
        End If
		On Error GoTo 0

    End Sub
    Private Sub frmConnect_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        mContinue = False
        Me.Text = GGPLApplication_definst.GetApplicationTitle(GPLApplication.ApplicationEnum.Geski)
        Me.Icon = GGPLApplication_definst.GetApplicationIcon(GPLApplication.ApplicationEnum.Geski)
        LoadMessage()
        LoadCombo()

        ' With exactly one company, it is preselected and the combo is locked.
        If GDataGDGlobal_definst.GD.NumberOfCompany = 1 Then
            GComboExp.BoundText = GDataGDGlobal_definst.GD.CompanyCode.Value
            GComboExp.GEnabled = False
        End If

	End Sub
	Private Sub frmConnect_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed
        If mContinue Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If

		On Error Resume Next
        ' Errors while releasing the combo's connection are ignored so closing always completes.
        GComboExp.GConnectClose()
		On Error GoTo 0
	End Sub

    Private Sub LoadMessage()

        'cmdOK
        cmdOK.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADConnect, ELabel.ELOK)
        'cmdCancel
        cmdCancel.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADConnect, ELabel.ELCancel)
        'lblPassword
        lblPassword.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADConnect, ELabel.ELlblPassword)
        'lblUserCode
        lblUserCode.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADConnect, ELabel.ELlblUserCode)
        lblCompanyCode.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADConnect, ELabel.ELlblCompanyCode)
        fraUser.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADConnect, ELabel.ELFraUser)

    End Sub
    Private Sub LoadCombo()

        Dim lSQL As String

        ' The bound value is the trimmed code, while the shown text joins code and name.
        lSQL = "SELECT ltrim(rtrim(Code)) as CCode,Code+' '+Name As CodeLabel"
        lSQL = lSQL & " FROM Company "
        lSQL = lSQL & " ORDER BY Code,Name"

        GComboExp.DSN = GDataGDGlobal_definst.GD.DSN
        GComboExp.SQL = lSQL
        GComboExp.BoundColumn = "CCode"
        GComboExp.ListField = "CodeLabel"

    End Sub
End Class
