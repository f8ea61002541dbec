' Shows a cash state's accounting date, name and certification status, and lets a super-admin add,
' edit or remove a free-text incident for a cash state that is not certified. The constructor
' fills the read-only labels and keeps the reference and certified flag; Load then looks up any
' existing incident and enables editing for super-admins only. Typing sets Modify, which OK uses
' to choose between create, update or delete, and which Closing uses to ask before discarding
' changes.
Imports GUI.GDeclaration
Imports GAccount.GDeclaration
Imports GBasic
Imports GBasic.GBDeclaration

Friend Class frmCashStateIncident

    ''' <summary>
    ''' Each value is a message index within message group EUIADCashStateIncident.
    ''' </summary>
    Private Enum ELabel
        ETitle = 0
        EAccountingDate = 1
        ECashState = 2
        EIncidentWithColon = 3
        EIncidentWithoutColon = 4
        EColon = 5
        ECertification = 6
        EValid = 7
        EInvalid = 8
        EMissingSignature = 9
    End Enum

    ''' <summary>
    ''' Kept from the constructor; it is the key for looking up the existing incident and for a new
    ''' one.
    ''' </summary>
    Private mSCashState_InternalRef As GBString

    Private mIsCashStateCertified As Boolean
    ''' <summary>
    ''' True once the incident text changes; Load clears it at its end because filling the text box
    ''' there raises TextChanged.
    ''' </summary>
    Private Modify As Boolean
    ''' <summary>
    ''' The incident found by Load, or Nothing if none exists; OK uses this to choose between adding
    ''' and updating or deleting.
    ''' </summary>
    Private SCashStateIncident As GAccount.GCashStateIncident

    Public Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal sCashState_InternalRef As GBString, ByVal sCashState_AccountingDate As GBDate, ByVal scashState_Name As GBString, ByVal isCashStateCertified As Boolean, ByVal isSignatureExist As Boolean)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.mSCashState_InternalRef = sCashState_InternalRef
        Me.mIsCashStateCertified = isCashStateCertified

        ' Valid when certified; otherwise Invalid, with the missing-signature message in brackets
        ' when no signature exists.
        If isCashStateCertified = True Then
            Me.labelCertificationValue.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCashStateIncident, ELabel.EValid)
        Else
            If isSignatureExist = True Then
                Me.labelCertificationValue.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCashStateIncident, ELabel.EInvalid)
            Else
                Me.labelCertificationValue.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCashStateIncident, ELabel.EInvalid) & " (" & GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCashStateIncident, ELabel.EMissingSignature) & ")"
            End If
        End If

        Me.labelAccountingDateValue.Text = sCashState_AccountingDate.DateFormatString()
        Me.labelCashStateValue.Text = scashState_Name.Value

        Me.pictureOk.Visible = isCashStateCertified
        Me.pictureNok.Visible = Not isCashStateCertified

    End Sub

    Private Sub textBoxIncident_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles textBoxIncident.TextChanged
        Modify = True
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click

        ' Starts True, so an unchanged form, or a click by a non-super-admin, closes with OK and
        ' leaves the incident untouched.
        Dim res As Boolean = True

        If Me.Modify Then

            If GGlobal.UI.Cashier.IsSuperAdmin() = True Then

                ' With no incident and non-blank text, a new one is created; with an incident,
                ' non-blank text updates it and blank or whitespace text deletes it. No incident
                ' and blank text does nothing.
                If SCashStateIncident Is Nothing AndAlso Not String.IsNullOrWhiteSpace(Me.textBoxIncident.Text) Then
                    Me.SCashStateIncident = New GAccount.GCashStateIncident()
                    Me.SCashStateIncident.CompanyCode = GGlobal.UI.company.Code
                    Me.SCashStateIncident.Label.Value = Me.textBoxIncident.Text
                    Me.SCashStateIncident.SCashState_InternalRef = Me.mSCashState_InternalRef
                    res = Me.SCashStateIncident.AddNew(True)
                ElseIf (Not SCashStateIncident Is Nothing) Then
                    If Not String.IsNullOrWhiteSpace(Me.textBoxIncident.Text) Then
                        Me.SCashStateIncident.Label.Value = Me.textBoxIncident.Text
                        res = Me.SCashStateIncident.Update(True)
                    Else
                        res = Me.SCashStateIncident.Delete(True)
                    End If

                End If

            End If

        End If

        ' Modify is cleared before Close so Closing does not ask for confirmation; on failure the
        ' form stays open and shows the error.
        If res Then
            Me.Modify = False
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            Call GUI.GErrorMessage.Display(UpgradeSupport.GDataGDGlobal_definst.GD.Error, True, "", "", Nothing)
        End If

    End Sub

    Private Sub frmCashStateIncident_Load(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' Must come first, because the incident caption set below replaces the default one.
        Me.LoadMessage()

        Me.textBoxIncident.Text = String.Empty
        ' Stays disabled for certified cash states, since only the branch below can enable it.
        Me.cmdOk.Enabled = False

        If Not Me.mIsCashStateCertified Then
            Me.SCashStateIncident = New GAccount.GCashStateIncident()
            ' Fills the passed object; when nothing is found it is set to Nothing, so OK will
            ' create a new incident.
            If UpgradeSupport.GAccountGAGlobal_definst.GA.FindCertifiedCashStateIncident(GGlobal.UI.company.Code, Me.mSCashState_InternalRef, Me.SCashStateIncident) Then
                ' Reads as the incident label, its creation date in brackets, then the colon.
                Me.labelIncident.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCashStateIncident, ELabel.EIncidentWithoutColon) & " (" & Me.SCashStateIncident.CreationDate.DateTimeFormatString() & ")" & GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCashStateIncident, ELabel.EColon)
                Me.textBoxIncident.Text = Me.SCashStateIncident.Label.Value
            Else
                Me.SCashStateIncident = Nothing
                Me.textBoxIncident.Text = String.Empty
            End If
            Me.textBoxIncident.Enabled = GGlobal.UI.Cashier.IsSuperAdmin()
            Me.cmdOk.Enabled = GGlobal.UI.Cashier.IsSuperAdmin()
        End If

        ' Reset after the text box was filled above, so only user edits count as changes.
        Me.Modify = False

    End Sub

    Private Sub frmCashStateIncident_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        ' Only super-admins with unsaved changes are asked; answering No cancels the close and
        ' keeps the dialog open.
        If Me.Modify Then
            If GGlobal.UI.Cashier.IsSuperAdmin() = True Then
                If GUI.GMessageBox.Display(ETypeMessageBox.EConfirmation) = MsgBoxResult.No Then
                    eventArgs.Cancel = True
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Static captions come from the message group by ELabel index; the button captions come from
    ''' the global translator.
    ''' </summary>
    Private Sub LoadMessage()

        Me.labelCertification.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCashStateIncident, ELabel.ECertification)
        Me.labelAccountingDate.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCashStateIncident, ELabel.EAccountingDate)

        Me.labelCashState.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCashStateIncident, ELabel.ECashState)

        Me.labelIncident.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCashStateIncident, ELabel.EIncidentWithColon)

        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCashStateIncident, ELabel.ETitle)

        Me.cmdCancel.Text = UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EDGMCancel)
        Me.cmdOk.Text = UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EDGMOK)

    End Sub

End Class
