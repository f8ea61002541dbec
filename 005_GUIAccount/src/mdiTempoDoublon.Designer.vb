Partial Class mdiTempoDoublon
#Region "Windows Form Designer generated code "
	Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(Disposing)
	End Sub

	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(mdiTempoDoublon))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.chkDetail = New System.Windows.Forms.CheckBox
		Me.fraDate = New System.Windows.Forms.GroupBox
		Me.cmdPeriod = New System.Windows.Forms.Button
		Me.picSale = New System.Windows.Forms.PictureBox
		Me.mskDateDeb = New GXMask.GMask
		Me.mskDateEnd = New GXMask.GMask
		Me.lblEnd = New System.Windows.Forms.Label
		Me.lblDeb = New System.Windows.Forms.Label
		Me.cmdClose = New System.Windows.Forms.Button
		Me.cmdReport = New System.Windows.Forms.Button
		Me.lstExp = New GXCombo.GCombo
		Me.lblexp = New System.Windows.Forms.Label
		Me.fraDate.SuspendLayout()
		CType(Me.picSale, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.mskDateDeb, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.mskDateEnd, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lstExp, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'chkDetail
		'
		Me.chkDetail.BackColor = System.Drawing.SystemColors.Control
		Me.chkDetail.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkDetail.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkDetail.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkDetail.Location = New System.Drawing.Point(22, 119)
		Me.chkDetail.Name = "chkDetail"
		Me.chkDetail.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkDetail.Size = New System.Drawing.Size(339, 23)
		Me.chkDetail.TabIndex = 3
		Me.chkDetail.Text = "chkDetail"
		Me.chkDetail.UseVisualStyleBackColor = False
		'
		'fraDate
		'
		Me.fraDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.fraDate.BackColor = System.Drawing.SystemColors.Control
		Me.fraDate.Controls.Add(Me.cmdPeriod)
		Me.fraDate.Controls.Add(Me.picSale)
		Me.fraDate.Controls.Add(Me.mskDateDeb)
		Me.fraDate.Controls.Add(Me.mskDateEnd)
		Me.fraDate.Controls.Add(Me.lblEnd)
		Me.fraDate.Controls.Add(Me.lblDeb)
		Me.fraDate.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraDate.Location = New System.Drawing.Point(7, 0)
		Me.fraDate.Name = "fraDate"
		Me.fraDate.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraDate.Size = New System.Drawing.Size(458, 63)
		Me.fraDate.TabIndex = 0
		Me.fraDate.TabStop = False
		Me.fraDate.Text = "Dates d'application"
		Me.fraDate.UseCompatibleTextRendering = True
		'
		'cmdPeriod
		'
		Me.cmdPeriod.BackColor = System.Drawing.SystemColors.Control
		Me.cmdPeriod.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdPeriod.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdPeriod.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdPeriod.Image = CType(resources.GetObject("cmdPeriod.Image"), System.Drawing.Image)
		Me.cmdPeriod.Location = New System.Drawing.Point(15, 23)
		Me.cmdPeriod.Name = "cmdPeriod"
		Me.cmdPeriod.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdPeriod.Size = New System.Drawing.Size(26, 26)
		Me.cmdPeriod.TabIndex = 0
		Me.cmdPeriod.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.cmdPeriod.UseVisualStyleBackColor = True
		'
		'picSale
		'
		Me.picSale.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.picSale.BackColor = System.Drawing.SystemColors.Control
		Me.picSale.Cursor = System.Windows.Forms.Cursors.Default
		Me.picSale.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.picSale.ForeColor = System.Drawing.SystemColors.WindowText
		Me.picSale.Image = CType(resources.GetObject("picSale.Image"), System.Drawing.Image)
		Me.picSale.Location = New System.Drawing.Point(416, 20)
		Me.picSale.Name = "picSale"
		Me.picSale.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.picSale.Size = New System.Drawing.Size(32, 32)
		Me.picSale.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.picSale.TabIndex = 5
		Me.picSale.TabStop = False
		'
		'mskDateDeb
		'
		Me.mskDateDeb.BackColor = System.Drawing.SystemColors.Window
		Me.mskDateDeb.BorderStyle = CType(1, Short)
		Me.mskDateDeb.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.mskDateDeb.FontBold = False
		Me.mskDateDeb.FontSize = 10
		Me.mskDateDeb.GEnabled = True
		Me.mskDateDeb.Location = New System.Drawing.Point(116, 25)
		Me.mskDateDeb.Mask = "##/##/####"
		Me.mskDateDeb.MaxLength = 0
		Me.mskDateDeb.Name = "mskDateDeb"
		Me.mskDateDeb.PasswordChar = Nothing
		Me.mskDateDeb.PromptInclude = True
		Me.mskDateDeb.Size = New System.Drawing.Size(109, 23)
		Me.mskDateDeb.TabIndex = 2
		Me.mskDateDeb.UpperLower = True
		'
		'mskDateEnd
		'
		Me.mskDateEnd.BackColor = System.Drawing.SystemColors.Window
		Me.mskDateEnd.BorderStyle = CType(1, Short)
		Me.mskDateEnd.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.mskDateEnd.FontBold = False
		Me.mskDateEnd.FontSize = 10
		Me.mskDateEnd.GEnabled = True
		Me.mskDateEnd.Location = New System.Drawing.Point(279, 25)
		Me.mskDateEnd.Mask = "##/##/####"
		Me.mskDateEnd.MaxLength = 0
		Me.mskDateEnd.Name = "mskDateEnd"
		Me.mskDateEnd.PasswordChar = Nothing
		Me.mskDateEnd.PromptInclude = True
		Me.mskDateEnd.Size = New System.Drawing.Size(109, 23)
		Me.mskDateEnd.TabIndex = 4
		Me.mskDateEnd.UpperLower = True
		'
		'lblEnd
		'
		Me.lblEnd.AutoSize = True
		Me.lblEnd.BackColor = System.Drawing.SystemColors.Control
		Me.lblEnd.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblEnd.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblEnd.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblEnd.Location = New System.Drawing.Point(233, 28)
		Me.lblEnd.Name = "lblEnd"
		Me.lblEnd.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblEnd.Size = New System.Drawing.Size(34, 16)
		Me.lblEnd.TabIndex = 3
		Me.lblEnd.Text = "Fin :"
		'
		'lblDeb
		'
		Me.lblDeb.BackColor = System.Drawing.SystemColors.Control
		Me.lblDeb.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblDeb.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblDeb.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblDeb.Location = New System.Drawing.Point(60, 28)
		Me.lblDeb.Name = "lblDeb"
		Me.lblDeb.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblDeb.Size = New System.Drawing.Size(45, 17)
		Me.lblDeb.TabIndex = 1
		Me.lblDeb.Text = "Début :"
		'
		'cmdClose
		'
		Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
		Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdClose.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdClose.Location = New System.Drawing.Point(385, 163)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdClose.Size = New System.Drawing.Size(80, 27)
		Me.cmdClose.TabIndex = 5
		Me.cmdClose.Text = "Fermer"
		Me.cmdClose.UseVisualStyleBackColor = True
		'
		'cmdReport
		'
		Me.cmdReport.BackColor = System.Drawing.SystemColors.Control
		Me.cmdReport.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdReport.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdReport.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdReport.Location = New System.Drawing.Point(299, 163)
		Me.cmdReport.Name = "cmdReport"
		Me.cmdReport.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdReport.Size = New System.Drawing.Size(80, 27)
		Me.cmdReport.TabIndex = 4
		Me.cmdReport.Text = "Exécuter"
		Me.cmdReport.UseVisualStyleBackColor = True
		'
		'lstExp
		'
		Me.lstExp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lstExp.BackColor = System.Drawing.Color.FromARGB(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.lstExp.BoundColumn = Nothing
		Me.lstExp.BoundText = ""
		Me.lstExp.DSN = Nothing
		Me.lstExp.FontSize = 10
		Me.lstExp.ForeColor = System.Drawing.Color.FromARGB(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lstExp.GEnabled = True
		Me.lstExp.ListField = Nothing
		Me.lstExp.Location = New System.Drawing.Point(147, 80)
		Me.lstExp.Mask = Nothing
		Me.lstExp.MaxLength = 0
		Me.lstExp.Name = "lstExp"
		Me.lstExp.SelectedIndex = -1
		Me.lstExp.Size = New System.Drawing.Size(318, 24)
		Me.lstExp.SQL = Nothing
		Me.lstExp.TabIndex = 2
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
		Me.lblexp.Location = New System.Drawing.Point(22, 84)
		Me.lblexp.Name = "lblexp"
		Me.lblexp.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblexp.Size = New System.Drawing.Size(121, 16)
		Me.lblexp.TabIndex = 1
		Me.lblexp.Text = "Pour le compte de :"
		'
		'mdiTempoDoublon
		'
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdClose
		Me.ClientSize = New System.Drawing.Size(473, 202)
		Me.Controls.Add(Me.chkDetail)
		Me.Controls.Add(Me.fraDate)
		Me.Controls.Add(Me.cmdClose)
		Me.Controls.Add(Me.cmdReport)
		Me.Controls.Add(Me.lstExp)
		Me.Controls.Add(Me.lblexp)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MinimumSize = New System.Drawing.Size(481, 236)
		Me.Name = "mdiTempoDoublon"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "mdiTempoDoublon"
		Me.fraDate.ResumeLayout(False)
		Me.fraDate.PerformLayout()
		CType(Me.picSale, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.mskDateDeb, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.mskDateEnd, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lstExp, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Public WithEvents chkDetail As System.Windows.Forms.CheckBox
	Public WithEvents cmdPeriod As System.Windows.Forms.Button
	Public WithEvents picSale As System.Windows.Forms.PictureBox
	Public WithEvents mskDateDeb As GXMask.GMask
	Public WithEvents mskDateEnd As GXMask.GMask
	Public WithEvents lblEnd As System.Windows.Forms.Label
	Public WithEvents lblDeb As System.Windows.Forms.Label
	Public WithEvents fraDate As System.Windows.Forms.GroupBox
	Public WithEvents cmdClose As System.Windows.Forms.Button
	Public WithEvents cmdReport As System.Windows.Forms.Button
	Public WithEvents lstExp As GXCombo.GCombo
	Public WithEvents lblexp As System.Windows.Forms.Label
#End Region
End Class
