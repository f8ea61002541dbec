Partial Class frmTermPaymentList
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents cmdGraphic As System.Windows.Forms.Button
	Public WithEvents cmdAfficher As System.Windows.Forms.Button
	Public WithEvents cmdDelete As System.Windows.Forms.Button
	Public WithEvents cmdClose As System.Windows.Forms.Button
	Public WithEvents cmdOpen As System.Windows.Forms.Button
	Friend WithEvents TDBGrid1 As C1.Win.C1TrueDBGrid.C1TrueDBGrid

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTermPaymentList))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.cmdGraphic = New System.Windows.Forms.Button
		Me.cmdAfficher = New System.Windows.Forms.Button
		Me.cmdDelete = New System.Windows.Forms.Button
		Me.cmdClose = New System.Windows.Forms.Button
		Me.cmdOpen = New System.Windows.Forms.Button
		Me.TDBGrid1 = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
		CType(Me.TDBGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'cmdGraphic
		'
		Me.cmdGraphic.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		Me.cmdGraphic.BackColor = System.Drawing.SystemColors.Control
		Me.cmdGraphic.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdGraphic.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdGraphic.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdGraphic.Location = New System.Drawing.Point(230, 248)
		Me.cmdGraphic.Name = "cmdGraphic"
		Me.cmdGraphic.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdGraphic.Size = New System.Drawing.Size(80, 27)
		Me.cmdGraphic.TabIndex = 3
		Me.cmdGraphic.Text = "&Graphique"
		Me.cmdGraphic.UseVisualStyleBackColor = True
		'
		'cmdAfficher
		'
		Me.cmdAfficher.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		Me.cmdAfficher.BackColor = System.Drawing.SystemColors.Control
		Me.cmdAfficher.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdAfficher.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdAfficher.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdAfficher.Location = New System.Drawing.Point(144, 248)
		Me.cmdAfficher.Name = "cmdAfficher"
		Me.cmdAfficher.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdAfficher.Size = New System.Drawing.Size(80, 27)
		Me.cmdAfficher.TabIndex = 2
		Me.cmdAfficher.Text = "&Afficher"
		Me.cmdAfficher.UseVisualStyleBackColor = True
		'
		'cmdDelete
		'
		Me.cmdDelete.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		Me.cmdDelete.BackColor = System.Drawing.SystemColors.Control
		Me.cmdDelete.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdDelete.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdDelete.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdDelete.Location = New System.Drawing.Point(316, 248)
		Me.cmdDelete.Name = "cmdDelete"
		Me.cmdDelete.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdDelete.Size = New System.Drawing.Size(80, 27)
		Me.cmdDelete.TabIndex = 4
		Me.cmdDelete.Text = "&Supprimer"
		Me.cmdDelete.UseVisualStyleBackColor = True
		'
		'cmdClose
		'
		Me.cmdClose.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
		Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdClose.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdClose.Location = New System.Drawing.Point(402, 248)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdClose.Size = New System.Drawing.Size(80, 27)
		Me.cmdClose.TabIndex = 5
		Me.cmdClose.Text = "&Fermer"
		Me.cmdClose.UseVisualStyleBackColor = True
		'
		'cmdOpen
		'
		Me.cmdOpen.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		Me.cmdOpen.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOpen.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOpen.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdOpen.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOpen.Location = New System.Drawing.Point(58, 248)
		Me.cmdOpen.Name = "cmdOpen"
		Me.cmdOpen.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOpen.Size = New System.Drawing.Size(80, 27)
		Me.cmdOpen.TabIndex = 1
		Me.cmdOpen.Text = "&Ouvrir"
		Me.cmdOpen.UseVisualStyleBackColor = True
		'
		'TDBGrid1
		'
		Me.TDBGrid1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.TDBGrid1.CaptionHeight = 17
		Me.TDBGrid1.GroupByCaption = "Drag a column header here to group by that column"
		Me.TDBGrid1.Images.Add(CType(resources.GetObject("TDBGrid1.Images"), System.Drawing.Image))
		Me.TDBGrid1.Location = New System.Drawing.Point(9, 6)
		Me.TDBGrid1.Name = "TDBGrid1"
		Me.TDBGrid1.PreviewInfo.Location = New System.Drawing.Point(0, 0)
		Me.TDBGrid1.PreviewInfo.Size = New System.Drawing.Size(0, 0)
		Me.TDBGrid1.PreviewInfo.ZoomFactor = 75
		Me.TDBGrid1.PrintInfo.PageSettings = CType(resources.GetObject("TDBGrid1.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
		Me.TDBGrid1.RowHeight = 15
		Me.TDBGrid1.Size = New System.Drawing.Size(474, 233)
		Me.TDBGrid1.TabIndex = 0
		Me.TDBGrid1.Text = "C1TrueDBGrid1"
		Me.TDBGrid1.PropBag = resources.GetString("TDBGrid1.PropBag")
		'
		'frmTermPaymentList
		'
		Me.AcceptButton = Me.cmdOpen
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdClose
		Me.ClientSize = New System.Drawing.Size(494, 287)
		Me.Controls.Add(Me.TDBGrid1)
		Me.Controls.Add(Me.cmdGraphic)
		Me.Controls.Add(Me.cmdAfficher)
		Me.Controls.Add(Me.cmdDelete)
		Me.Controls.Add(Me.cmdClose)
		Me.Controls.Add(Me.cmdOpen)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(3, 32)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.MinimumSize = New System.Drawing.Size(502, 321)
		Me.Name = "frmTermPaymentList"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Form1"
		CType(Me.TDBGrid1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
#End Region 
End Class
