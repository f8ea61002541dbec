<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGraphic
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		' This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents optBar As System.Windows.Forms.RadioButton
	Public WithEvents optLine As System.Windows.Forms.RadioButton
	Public WithEvents optPie As System.Windows.Forms.RadioButton
	Public WithEvents fraType As System.Windows.Forms.GroupBox
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.cmdCancel = New System.Windows.Forms.Button()
		Me.fraType = New System.Windows.Forms.GroupBox()
		Me.optBar = New System.Windows.Forms.RadioButton()
		Me.optLine = New System.Windows.Forms.RadioButton()
		Me.optPie = New System.Windows.Forms.RadioButton()
		Me.fraType.SuspendLayout()
		Me.SuspendLayout()
		'
		'fraType
		'
		Me.fraType.Controls.Add(Me.optBar)
		Me.fraType.Controls.Add(Me.optLine)
		Me.fraType.Controls.Add(Me.optPie)
		Me.fraType.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraType.Location = New System.Drawing.Point(8, 8)
		Me.fraType.Name = "fraType"
		Me.fraType.Size = New System.Drawing.Size(263, 105)
		Me.fraType.TabIndex = 0
		Me.fraType.TabStop = False
		'
		'optBar
		'
		Me.optBar.Checked = True
		Me.optBar.Location = New System.Drawing.Point(16, 22)
		Me.optBar.Name = "optBar"
		Me.optBar.Size = New System.Drawing.Size(230, 22)
		Me.optBar.TabIndex = 0
		Me.optBar.TabStop = True
		'
		'optLine
		'
		Me.optLine.Location = New System.Drawing.Point(16, 47)
		Me.optLine.Name = "optLine"
		Me.optLine.Size = New System.Drawing.Size(230, 22)
		Me.optLine.TabIndex = 1
		'
		'optPie
		'
		Me.optPie.Location = New System.Drawing.Point(16, 72)
		Me.optPie.Name = "optPie"
		Me.optPie.Size = New System.Drawing.Size(230, 22)
		Me.optPie.TabIndex = 2
		'
		'cmdOK
		'
		Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdOK.Location = New System.Drawing.Point(105, 121)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.Size = New System.Drawing.Size(80, 27)
		Me.cmdOK.TabIndex = 1
		Me.cmdOK.Text = "&OK"
		Me.cmdOK.UseVisualStyleBackColor = True
		'
		'cmdCancel
		'
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCancel.Location = New System.Drawing.Point(191, 121)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Size = New System.Drawing.Size(80, 27)
		Me.cmdCancel.TabIndex = 2
		Me.cmdCancel.UseVisualStyleBackColor = True
		'
		'frmGraphic
		'
		Me.AcceptButton = Me.cmdOK
		Me.CancelButton = Me.cmdCancel
		Me.ClientSize = New System.Drawing.Size(279, 156)
		Me.Controls.Add(Me.fraType)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.cmdCancel)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmGraphic"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.fraType.ResumeLayout(False)
		Me.ResumeLayout(False)
	End Sub
#End Region
End Class
