' Dialog that collects a code and a label for a report of the type the caller sets in RType,
' enabling OK only while both are non-blank. Before showing it, the caller must set Report and may
' set RDefaultCode and RDefaultLabel; a default code means an existing report is being edited, so
' Create starts False. On OK, the report is looked up by company, type and code to reject
' duplicate codes. The cal, Create and Report fields carry the outcome back to the caller.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Friend Class frmNewModel
	Inherits System.Windows.Forms.Form
	
    Private MyForm As New GUI.GForm
    Public RType As GDeclaration.EReportType
	Public Report As GUIReport
    Public cal As Boolean
    Public RDefaultLabel As String
    Public RDefaultCode As String
	Private ChangeLabel As Boolean = False
	Private ChangeCode As Boolean = False
    Private formLoaded As Boolean = False
	Public Create As Boolean = False
    Private Enum ELabel
        ETitle
        ELFraId
        ELlblCode
        ELCancel
        ELOK
        ELlblLabel
        EMessageErr
    End Enum
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		' Marks the dialog as cancelled; Load resets it to False.
		cal = True
		Me.Close()
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		Dim RepRes As New GUIReport
		
		Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
		
        ' Report must already be assigned by the caller, since its fields are overwritten here.
        Report.CompanyCode.Value = GGlobal.UI.company.Code.Value
        Report.Code.Value = mskCode.Text.Trim
        Report.Label.Value = mskLabel.Text.Trim
		Report.RType = RType
		
        ' A match is accepted only when the label was edited and the code was not. For example,
        ' with default code A1 and only the label changed, the match on A1 is the report itself,
        ' so the form closes with Create False. A typed code that is already in use shows the
        ' error and keeps the dialog open.
        If GGlobal.MGUIAccount.FindReport(Report.CompanyCode, Report.RType, Report.Code, RepRes) Then
			If ChangeLabel And Not ChangeCode Then
				Create = False
				Me.Close()
			Else
                GUI.GErrorMessage.DisplaySingleMessage(GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADNewModel, ELabel.EMessageErr))
				mskCode.Focus()
				Me.Cursor = System.Windows.Forms.Cursors.Default
			End If
			Exit Sub
		End If
		 Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Close()
    End Sub

    Private Sub frmNewModel_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ChangeLabel = False
        ChangeCode = False
        MyForm.Frm = Me
        MyForm.CenterScreen()

        LoadMessage()
        cal = False
        UpdateContext()
        formLoaded = True
    End Sub

	Private Sub LoadMessage()
        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADNewModel, ELabel.ETitle) & " ..."
        fraId.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADNewModel, ELabel.ELFraId)
        lblCode.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADNewModel, ELabel.ELlblCode)
        cmdCancel.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADNewModel, ELabel.ELCancel)
        cmdOK.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADNewModel, ELabel.ELOK)
        lblLabel.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADNewModel, ELabel.ELlblLabel)
        ' Create is decided from the defaults before any user edit.
        If Not String.IsNullOrWhiteSpace(RDefaultCode) Then
            Create = False
            mskCode.Text = RDefaultCode.Trim
        Else
            Create = True
        End If
        If Not String.IsNullOrWhiteSpace(RDefaultLabel) Then
            mskLabel.Text = RDefaultLabel.Trim
        End If
    End Sub

	Private Sub UpdateContext()
		Dim AllOK As Boolean
		
		AllOK = True
        ' And does not short-circuit, so both fields are always passed to IsFieldValid.
        AllOK = AllOK And UpgradeSupport.GUIGUIGlobal_definst.GU.IsFieldValid(Not String.IsNullOrWhiteSpace(mskCode.Text), lblCode)
        AllOK = AllOK And UpgradeSupport.GUIGUIGlobal_definst.GU.IsFieldValid(Not String.IsNullOrWhiteSpace(mskLabel.Text), lblLabel)
		cmdOK.Enabled = AllOK
	End Sub
	
	Private Sub mskLabel_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskLabel.Change
		' Setting the defaults in LoadMessage raises Change before formLoaded is True, so defaults
		' are not counted as edits.
		If formLoaded Then
			ChangeLabel = True
			UpdateContext()
		End If
	End Sub
	
	Private Sub mskCode_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskCode.Change
		If formLoaded Then
			' Any code edit makes the result a new report.
			Create = True
			ChangeCode = True
			UpdateContext()
		End If
	End Sub
End Class
