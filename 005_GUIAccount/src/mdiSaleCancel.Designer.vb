<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class mdiSaleCancel
#Region "Windows Form Designer generated code "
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
	Public WithEvents cmdClose As System.Windows.Forms.Button
	Public WithEvents cmdReport As System.Windows.Forms.Button
	Public WithEvents cmdSave As System.Windows.Forms.Button
	Public WithEvents CmdSaveTo As System.Windows.Forms.Button
	Public WithEvents cmdPeriod As System.Windows.Forms.Button
	Public WithEvents mskDateDeb As GXMask.GMask
	Public WithEvents mskDateEnd As GXMask.GMask
	Public WithEvents lblDeb As System.Windows.Forms.Label
	Public WithEvents lblEnd As System.Windows.Forms.Label
	Public WithEvents chkDetail As System.Windows.Forms.CheckBox
	Public WithEvents fraDate As System.Windows.Forms.GroupBox
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(mdiSaleCancel))
		Me.fraDate = New System.Windows.Forms.GroupBox()
		Me.cmdPeriod = New System.Windows.Forms.Button()
		Me.lblDeb = New System.Windows.Forms.Label()
		Me.mskDateDeb = New GXMask.GMask()
		Me.lblEnd = New System.Windows.Forms.Label()
		Me.mskDateEnd = New GXMask.GMask()
		Me.chkDetail = New System.Windows.Forms.CheckBox()
		Me.cmdReport = New System.Windows.Forms.Button()
		Me.cmdSave = New System.Windows.Forms.Button()
		Me.CmdSaveTo = New System.Windows.Forms.Button()
		Me.cmdClose = New System.Windows.Forms.Button()
		Me.fraDate.SuspendLayout()
		CType(Me.mskDateDeb, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.mskDateEnd, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'fraDate
		'
		Me.fraDate.Controls.Add(Me.cmdPeriod)
		Me.fraDate.Controls.Add(Me.lblDeb)
		Me.fraDate.Controls.Add(Me.mskDateDeb)
		Me.fraDate.Controls.Add(Me.lblEnd)
		Me.fraDate.Controls.Add(Me.mskDateEnd)
		Me.fraDate.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraDate.Location = New System.Drawing.Point(8, 8)
		Me.fraDate.Name = "fraDate"
		Me.fraDate.Size = New System.Drawing.Size(440, 60)
		Me.fraDate.TabIndex = 0
		Me.fraDate.TabStop = False
		'
		'cmdPeriod
		'
		Me.cmdPeriod.Image = CType(resources.GetObject("cmdPeriod.Image"), System.Drawing.Image)
		Me.cmdPeriod.Location = New System.Drawing.Point(14, 23)
		Me.cmdPeriod.Name = "cmdPeriod"
		Me.cmdPeriod.Size = New System.Drawing.Size(26, 26)
		Me.cmdPeriod.TabIndex = 0
		Me.cmdPeriod.UseVisualStyleBackColor = True
		'
		'lblDeb
		'
		Me.lblDeb.Location = New System.Drawing.Point(48, 28)
		Me.lblDeb.Name = "lblDeb"
		Me.lblDeb.Size = New System.Drawing.Size(60, 18)
		Me.lblDeb.TabIndex = 1
		'
		'mskDateDeb
		'
		Me.mskDateDeb.Location = New System.Drawing.Point(111, 25)
		Me.mskDateDeb.Mask = "##/##/####"
		Me.mskDateDeb.Name = "mskDateDeb"
		Me.mskDateDeb.Size = New System.Drawing.Size(109, 23)
		Me.mskDateDeb.TabIndex = 2
		'
		'lblEnd
		'
		Me.lblEnd.Location = New System.Drawing.Point(228, 28)
		Me.lblEnd.Name = "lblEnd"
		Me.lblEnd.Size = New System.Drawing.Size(45, 18)
		Me.lblEnd.TabIndex = 3
		'
		'mskDateEnd
		'
		Me.mskDateEnd.Location = New System.Drawing.Point(278, 25)
		Me.mskDateEnd.Mask = "##/##/####"
		Me.mskDateEnd.Name = "mskDateEnd"
		Me.mskDateEnd.Size = New System.Drawing.Size(109, 23)
		Me.mskDateEnd.TabIndex = 4
		'
		'chkDetail
		'
		Me.chkDetail.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkDetail.Location = New System.Drawing.Point(16, 76)
		Me.chkDetail.Name = "chkDetail"
		Me.chkDetail.Size = New System.Drawing.Size(300, 22)
		Me.chkDetail.TabIndex = 1
		'
		'cmdReport
		'
		Me.cmdReport.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdReport.Location = New System.Drawing.Point(8, 108)
		Me.cmdReport.Name = "cmdReport"
		Me.cmdReport.Size = New System.Drawing.Size(84, 27)
		Me.cmdReport.TabIndex = 2
		Me.cmdReport.UseVisualStyleBackColor = True
		'
		'cmdSave
		'
		Me.cmdSave.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdSave.Location = New System.Drawing.Point(96, 108)
		Me.cmdSave.Name = "cmdSave"
		Me.cmdSave.Size = New System.Drawing.Size(100, 27)
		Me.cmdSave.TabIndex = 3
		Me.cmdSave.UseVisualStyleBackColor = True
		'
		'CmdSaveTo
		'
		Me.CmdSaveTo.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CmdSaveTo.Location = New System.Drawing.Point(200, 108)
		Me.CmdSaveTo.Name = "CmdSaveTo"
		Me.CmdSaveTo.Size = New System.Drawing.Size(156, 27)
		Me.CmdSaveTo.TabIndex = 4
		Me.CmdSaveTo.UseVisualStyleBackColor = True
		'
		'cmdClose
		'
		Me.cmdClose.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdClose.Location = New System.Drawing.Point(364, 108)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.Size = New System.Drawing.Size(84, 27)
		Me.cmdClose.TabIndex = 5
		Me.cmdClose.UseVisualStyleBackColor = True
		'
		'mdiSaleCancel
		'
		Me.ClientSize = New System.Drawing.Size(456, 143)
		Me.Controls.Add(Me.fraDate)
		Me.Controls.Add(Me.chkDetail)
		Me.Controls.Add(Me.cmdReport)
		Me.Controls.Add(Me.cmdSave)
		Me.Controls.Add(Me.CmdSaveTo)
		Me.Controls.Add(Me.cmdClose)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Name = "mdiSaleCancel"
		CType(Me.mskDateDeb, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.mskDateEnd, System.ComponentModel.ISupportInitialize).EndInit()
		Me.fraDate.ResumeLayout(False)
		Me.ResumeLayout(False)
	End Sub
#End Region
End Class
