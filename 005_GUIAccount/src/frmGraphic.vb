''' <summary>
''' Asks which chart a book is drawn as: bars, lines or a pie. GType keeps EGTNone when the dialog
''' is cancelled, and the book then shows nothing.
''' </summary>
Friend Class frmGraphic
	Inherits System.Windows.Forms.Form

	Private MyForm As New GUI.GForm
	Public GType As GReport.GDeclaration.EGraphicType = GReport.GDeclaration.EGraphicType.EGTNone

	''' <summary>Values are message numbers in group EUIADfrmGraphic.</summary>
	Private Enum ELabel
		ETitle
		EfraType
		ECancel
		EOK
	End Enum

	Private Sub frmGraphic_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		MyForm.Frm = Me
		MyForm.CenterScreen()
		Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADfrmGraphic, ELabel.ETitle)
		fraType.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADfrmGraphic, ELabel.EfraType)
		cmdCancel.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADfrmGraphic, ELabel.ECancel)
		cmdOK.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADfrmGraphic, ELabel.EOK)
		' The chart names are the texts of group EUIADGraph, numbered as EGraphicType.
		optBar.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADGraph, GReport.GDeclaration.EGraphicType.EGTBar)
		optLine.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADGraph, GReport.GDeclaration.EGraphicType.EGTLine)
		optPie.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADGraph, GReport.GDeclaration.EGraphicType.EGTPie)
	End Sub

	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		If optLine.Checked Then
			GType = GReport.GDeclaration.EGraphicType.EGTLine
		ElseIf optPie.Checked Then
			GType = GReport.GDeclaration.EGraphicType.EGTPie
		Else
			GType = GReport.GDeclaration.EGraphicType.EGTBar
		End If
		Me.Close()
	End Sub

	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		GType = GReport.GDeclaration.EGraphicType.EGTNone
		Me.Close()
	End Sub
End Class
