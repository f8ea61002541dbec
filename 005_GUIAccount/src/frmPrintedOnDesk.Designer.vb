<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrintedOnDesk
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	Public WithEvents picSale As System.Windows.Forms.PictureBox
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents mskDateEnd As GXMask.GMask
	Public WithEvents lstExp As GXCombo.GCombo
	Public WithEvents lblexp As System.Windows.Forms.Label
	Public WithEvents lblDateEnd As System.Windows.Forms.Label
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents fraDate As System.Windows.Forms.GroupBox
	Public WithEvents cmdClose As System.Windows.Forms.Button
	Public WithEvents cmdReport As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrintedOnDesk))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.fraDate = New System.Windows.Forms.GroupBox
		Me.picSale = New System.Windows.Forms.PictureBox
		Me.mskDateEnd = New GXMask.GMask
		Me.lstExp = New GXCombo.GCombo
		Me.lblexp = New System.Windows.Forms.Label
		Me.lblDateEnd = New System.Windows.Forms.Label
		Me.cmdClose = New System.Windows.Forms.Button
		Me.cmdReport = New System.Windows.Forms.Button
		Me.fraDate.SuspendLayout()
		CType(Me.picSale, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.mskDateEnd, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lstExp, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'fraDate
		'
		Me.fraDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.fraDate.BackColor = System.Drawing.SystemColors.Control
		Me.fraDate.Controls.Add(Me.picSale)
		Me.fraDate.Controls.Add(Me.mskDateEnd)
		Me.fraDate.Controls.Add(Me.lstExp)
		Me.fraDate.Controls.Add(Me.lblexp)
		Me.fraDate.Controls.Add(Me.lblDateEnd)
		Me.fraDate.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraDate.Location = New System.Drawing.Point(7, 6)
		Me.fraDate.Name = "fraDate"
		Me.fraDate.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraDate.Size = New System.Drawing.Size(508, 68)
		Me.fraDate.TabIndex = 0
		Me.fraDate.TabStop = False
		Me.fraDate.Text = "Frame1"
		Me.fraDate.UseCompatibleTextRendering = True
		'
		'picSale
		'
		Me.picSale.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.picSale.BackColor = System.Drawing.SystemColors.Control
		Me.picSale.Cursor = System.Windows.Forms.Cursors.Default
		Me.picSale.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.picSale.ForeColor = System.Drawing.SystemColors.WindowText
		Me.picSale.Image = CType(resources.GetObject("picSale.Image"), System.Drawing.Image)
		Me.picSale.Location = New System.Drawing.Point(466, 23)
		Me.picSale.Name = "picSale"
		Me.picSale.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.picSale.Size = New System.Drawing.Size(32, 32)
		Me.picSale.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.picSale.TabIndex = 0
		Me.picSale.TabStop = False
		'
		'mskDateEnd
		'
		Me.mskDateEnd.BackColor = System.Drawing.SystemColors.Window
		Me.mskDateEnd.BorderStyle = CType(1, Short)
		Me.mskDateEnd.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.mskDateEnd.FontBold = False
		Me.mskDateEnd.FontSize = CType(10, Short)
		Me.mskDateEnd.GEnabled = True
		Me.mskDateEnd.Location = New System.Drawing.Point(60, 28)
		Me.mskDateEnd.Mask = "##/##/####"
		Me.mskDateEnd.MaxLength = CType(0, Short)
		Me.mskDateEnd.Name = "mskDateEnd"
		Me.mskDateEnd.PasswordChar = Nothing
		Me.mskDateEnd.PromptInclude = True
		Me.mskDateEnd.Size = New System.Drawing.Size(109, 23)
		Me.mskDateEnd.TabIndex = 1
		Me.mskDateEnd.UpperLower = True
		'
		'lstExp
		'
		Me.lstExp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lstExp.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.lstExp.BoundColumn = Nothing
		Me.lstExp.BoundText = ""
		Me.lstExp.DSN = Nothing
		Me.lstExp.FontSize = CType(10, Short)
		Me.lstExp.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lstExp.GEnabled = True
		Me.lstExp.ListField = Nothing
		Me.lstExp.Location = New System.Drawing.Point(309, 27)
		Me.lstExp.Mask = Nothing
		Me.lstExp.MaxLength = CType(0, Short)
		Me.lstExp.Name = "lstExp"
		Me.lstExp.SelectedIndex = -1
		Me.lstExp.Size = New System.Drawing.Size(143, 24)
		Me.lstExp.SQL = Nothing
		Me.lstExp.TabIndex = 3
		Me.lstExp.Tabul = True
		Me.lstExp.TextProportion = 0.16
		Me.lstExp.UpperLower = True
		Me.lstExp.VisibleText = False
		'
		'lblexp
		'
		Me.lblexp.AutoSize = True
		Me.lblexp.BackColor = System.Drawing.SystemColors.Control
		Me.lblexp.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblexp.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblexp.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblexp.Location = New System.Drawing.Point(183, 31)
		Me.lblexp.Name = "lblexp"
		Me.lblexp.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblexp.Size = New System.Drawing.Size(121, 16)
		Me.lblexp.TabIndex = 2
		Me.lblexp.Text = "Pour le compte de :"
		'
		'lblDateEnd
		'
		Me.lblDateEnd.AutoSize = True
		Me.lblDateEnd.BackColor = System.Drawing.SystemColors.Control
		Me.lblDateEnd.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblDateEnd.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblDateEnd.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblDateEnd.Location = New System.Drawing.Point(6, 31)
		Me.lblDateEnd.Name = "lblDateEnd"
		Me.lblDateEnd.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblDateEnd.Size = New System.Drawing.Size(38, 16)
		Me.lblDateEnd.TabIndex = 0
		Me.lblDateEnd.Text = "End :"
		'
		'cmdClose
		'
		Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
		Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdClose.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdClose.Location = New System.Drawing.Point(435, 92)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdClose.Size = New System.Drawing.Size(80, 27)
		Me.cmdClose.TabIndex = 2
		Me.cmdClose.Text = "Cancel"
		Me.cmdClose.UseVisualStyleBackColor = True
		'
		'cmdReport
		'
		Me.cmdReport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdReport.BackColor = System.Drawing.SystemColors.Control
		Me.cmdReport.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdReport.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdReport.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdReport.Location = New System.Drawing.Point(349, 92)
		Me.cmdReport.Name = "cmdReport"
		Me.cmdReport.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdReport.Size = New System.Drawing.Size(80, 27)
		Me.cmdReport.TabIndex = 1
		Me.cmdReport.Text = "Display"
		Me.cmdReport.UseVisualStyleBackColor = True
		'
		'frmPrintedOnDesk
		'
		Me.AcceptButton = Me.cmdReport
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdClose
		Me.ClientSize = New System.Drawing.Size(520, 131)
		Me.Controls.Add(Me.fraDate)
		Me.Controls.Add(Me.cmdClose)
		Me.Controls.Add(Me.cmdReport)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(4, 23)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.MinimumSize = New System.Drawing.Size(528, 165)
		Me.Name = "frmPrintedOnDesk"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Form1"
		Me.fraDate.ResumeLayout(False)
		Me.fraDate.PerformLayout()
		CType(Me.picSale, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.mskDateEnd, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lstExp, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
End Class
