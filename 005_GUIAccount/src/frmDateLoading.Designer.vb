<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmDateLoading
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(Disposing)
	End Sub

	Private components As System.ComponentModel.IContainer

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDateLoading))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.FraPos = New System.Windows.Forms.GroupBox()
		Me.List = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
		Me.cmdConsult = New System.Windows.Forms.Button()
		Me.cmdAdjust = New System.Windows.Forms.Button()
		Me.cmdLoad = New System.Windows.Forms.Button()
		Me.cmdUnload = New System.Windows.Forms.Button()
		Me.cmdClose = New System.Windows.Forms.Button()
		Me.FraPos.SuspendLayout()
		CType(Me.List, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'FraPos
		'
		Me.FraPos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
			Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		Me.FraPos.BackColor = System.Drawing.SystemColors.Control
		Me.FraPos.Controls.Add(Me.List)
		Me.FraPos.Controls.Add(Me.cmdConsult)
		Me.FraPos.Controls.Add(Me.cmdAdjust)
		Me.FraPos.Controls.Add(Me.cmdLoad)
		Me.FraPos.Controls.Add(Me.cmdUnload)
		Me.FraPos.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FraPos.ForeColor = System.Drawing.SystemColors.ControlText
		Me.FraPos.Location = New System.Drawing.Point(7, 0)
		Me.FraPos.Name = "FraPos"
		Me.FraPos.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.FraPos.Size = New System.Drawing.Size(623, 398)
		Me.FraPos.TabIndex = 0
		Me.FraPos.TabStop = False
		'
		'List
		'
		Me.List.AllowColMove = False
		Me.List.AllowColSelect = False
		Me.List.AllowSort = False
		Me.List.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
			Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		Me.List.CaptionHeight = 17
		Me.List.ExtendRightColumn = True
		Me.List.FetchRowStyles = True
		Me.List.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.List.GroupByCaption = "Drag a column header here to group by that column"
		Me.List.Images.Add(CType(resources.GetObject("List.Images"), System.Drawing.Image))
		Me.List.Location = New System.Drawing.Point(10, 20)
		Me.List.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
		Me.List.Name = "List"
		Me.List.PreviewInfo.Location = New System.Drawing.Point(0, 0)
		Me.List.PreviewInfo.Size = New System.Drawing.Size(0, 0)
		Me.List.PreviewInfo.ZoomFactor = 75
		Me.List.PrintInfo.PageSettings = CType(resources.GetObject("List.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
		Me.List.RowHeight = 15
		Me.List.Size = New System.Drawing.Size(602, 298)
		Me.List.TabIndex = 5
		Me.List.Text = "C1TrueDBGrid1"
		Me.List.PropBag = resources.GetString("List.PropBag")
		'
		'cmdConsult
		'
		Me.cmdConsult.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdConsult.BackColor = System.Drawing.SystemColors.Control
		Me.cmdConsult.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdConsult.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdConsult.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdConsult.Image = CType(resources.GetObject("cmdConsult.Image"), System.Drawing.Image)
		Me.cmdConsult.ImageAlign = System.Drawing.ContentAlignment.TopCenter
		Me.cmdConsult.Location = New System.Drawing.Point(436, 324)
		Me.cmdConsult.Name = "cmdConsult"
		Me.cmdConsult.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdConsult.Size = New System.Drawing.Size(86, 57)
		Me.cmdConsult.TabIndex = 2
		Me.cmdConsult.Text = "cmdConsult"
		Me.cmdConsult.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.cmdConsult.UseVisualStyleBackColor = True
		'
		'cmdAdjust
		'
		Me.cmdAdjust.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdAdjust.BackColor = System.Drawing.SystemColors.Control
		Me.cmdAdjust.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdAdjust.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdAdjust.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdAdjust.Image = CType(resources.GetObject("cmdAdjust.Image"), System.Drawing.Image)
		Me.cmdAdjust.ImageAlign = System.Drawing.ContentAlignment.TopCenter
		Me.cmdAdjust.Location = New System.Drawing.Point(344, 324)
		Me.cmdAdjust.Name = "cmdAdjust"
		Me.cmdAdjust.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdAdjust.Size = New System.Drawing.Size(86, 57)
		Me.cmdAdjust.TabIndex = 1
		Me.cmdAdjust.Text = "cmdAdjust"
		Me.cmdAdjust.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.cmdAdjust.UseVisualStyleBackColor = True
		'
		'cmdLoad
		'
		Me.cmdLoad.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdLoad.BackColor = System.Drawing.SystemColors.Control
		Me.cmdLoad.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdLoad.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdLoad.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdLoad.Image = CType(resources.GetObject("cmdLoad.Image"), System.Drawing.Image)
		Me.cmdLoad.ImageAlign = System.Drawing.ContentAlignment.TopCenter
		Me.cmdLoad.Location = New System.Drawing.Point(252, 324)
		Me.cmdLoad.Name = "cmdLoad"
		Me.cmdLoad.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdLoad.Size = New System.Drawing.Size(86, 57)
		Me.cmdLoad.TabIndex = 0
		Me.cmdLoad.Text = "cmdLoad"
		Me.cmdLoad.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.cmdLoad.UseVisualStyleBackColor = True
		'
		'cmdUnload
		'
		Me.cmdUnload.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdUnload.BackColor = System.Drawing.SystemColors.Control
		Me.cmdUnload.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdUnload.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdUnload.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdUnload.Image = CType(resources.GetObject("cmdUnload.Image"), System.Drawing.Image)
		Me.cmdUnload.ImageAlign = System.Drawing.ContentAlignment.TopCenter
		Me.cmdUnload.Location = New System.Drawing.Point(528, 324)
		Me.cmdUnload.Name = "cmdUnload"
		Me.cmdUnload.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdUnload.Size = New System.Drawing.Size(86, 57)
		Me.cmdUnload.TabIndex = 3
		Me.cmdUnload.Text = "cmdUnload"
		Me.cmdUnload.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.cmdUnload.UseVisualStyleBackColor = True
		'
		'cmdClose
		'
		Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
		Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdClose.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdClose.Location = New System.Drawing.Point(550, 409)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdClose.Size = New System.Drawing.Size(80, 27)
		Me.cmdClose.TabIndex = 1
		Me.cmdClose.Text = "&Annuler"
		Me.cmdClose.UseVisualStyleBackColor = True
		'
		'frmDateLoading
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(6, 16)
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdClose
		Me.ClientSize = New System.Drawing.Size(636, 443)
		Me.Controls.Add(Me.FraPos)
		Me.Controls.Add(Me.cmdClose)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(3, 32)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.MinimumSize = New System.Drawing.Size(644, 477)
		Me.Name = "frmDateLoading"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "frmDateLoading"
		Me.FraPos.ResumeLayout(False)
		CType(Me.List, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents cmdConsult As System.Windows.Forms.Button
	Public WithEvents cmdAdjust As System.Windows.Forms.Button
	Public WithEvents cmdLoad As System.Windows.Forms.Button
	Public WithEvents cmdUnload As System.Windows.Forms.Button
	Public WithEvents FraPos As System.Windows.Forms.GroupBox
	Public WithEvents cmdClose As System.Windows.Forms.Button
	Friend WithEvents List As C1.Win.C1TrueDBGrid.C1TrueDBGrid
#End Region
End Class
