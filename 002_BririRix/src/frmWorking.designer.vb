Option Strict Off
Option Explicit On
Partial Class frmWorking
	Inherits System.Windows.Forms.Form

	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub

	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents txtFileExp As System.Windows.Forms.TextBox
	Public WithEvents picWorking As System.Windows.Forms.PictureBox
	Public WithEvents cmdDisplay As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents lblTitle As System.Windows.Forms.Label
	Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
	Friend WithEvents MyToolStripStatusLabel As System.Windows.Forms.ToolStripStatusLabel
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWorking))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtFileExp = New System.Windows.Forms.TextBox
        Me.picWorking = New System.Windows.Forms.PictureBox
        Me.cmdDisplay = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.lblTitle = New System.Windows.Forms.Label
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.MyToolStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel
        CType(Me.picWorking, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtFileExp
        '
        Me.txtFileExp.AcceptsReturn = True
        Me.txtFileExp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txtFileExp.BackColor = System.Drawing.SystemColors.Window
        Me.txtFileExp.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFileExp.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFileExp.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFileExp.Location = New System.Drawing.Point(7, 52)
        Me.txtFileExp.MaxLength = 0
        Me.txtFileExp.Multiline = True
        Me.txtFileExp.Name = "txtFileExp"
        Me.txtFileExp.ReadOnly = True
        Me.txtFileExp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFileExp.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtFileExp.Size = New System.Drawing.Size(733, 299)
        Me.txtFileExp.TabIndex = 5
        Me.txtFileExp.WordWrap = False
        '
        'picWorking
        '
        Me.picWorking.BackColor = System.Drawing.SystemColors.Control
        Me.picWorking.Cursor = System.Windows.Forms.Cursors.Default
        Me.picWorking.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picWorking.ForeColor = System.Drawing.SystemColors.WindowText
        Me.picWorking.Image = CType(resources.GetObject("picWorking.Image"), System.Drawing.Image)
        Me.picWorking.Location = New System.Drawing.Point(10, 10)
        Me.picWorking.Name = "picWorking"
        Me.picWorking.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picWorking.Size = New System.Drawing.Size(33, 34)
        Me.picWorking.TabIndex = 3
        Me.picWorking.TabStop = False
        '
        'cmdDisplay
        '
        Me.cmdDisplay.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDisplay.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDisplay.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdDisplay.Enabled = False
        Me.cmdDisplay.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDisplay.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDisplay.Location = New System.Drawing.Point(532, 363)
        Me.cmdDisplay.Name = "cmdDisplay"
        Me.cmdDisplay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdDisplay.Size = New System.Drawing.Size(101, 27)
        Me.cmdDisplay.TabIndex = 0
        Me.cmdDisplay.Text = "cmdDisplay"
        Me.cmdDisplay.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdOK.Enabled = False
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(639, 363)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(101, 27)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "cmdOK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.SystemColors.Control
        Me.lblTitle.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle.Location = New System.Drawing.Point(53, 17)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTitle.Size = New System.Drawing.Size(188, 18)
        Me.lblTitle.TabIndex = 4
        Me.lblTitle.Text = "lblTitle"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MyToolStripStatusLabel})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 405)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(748, 22)
        Me.StatusStrip1.TabIndex = 6
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'MyToolStripStatusLabel
        '
        Me.MyToolStripStatusLabel.Name = "MyToolStripStatusLabel"
        Me.MyToolStripStatusLabel.Size = New System.Drawing.Size(111, 17)
        Me.MyToolStripStatusLabel.Text = "ToolStripStatusLabel1"
        '
        'frmWorking
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 16)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdOK
        Me.ClientSize = New System.Drawing.Size(748, 427)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.txtFileExp)
        Me.Controls.Add(Me.picWorking)
        Me.Controls.Add(Me.cmdDisplay)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblTitle)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Location = New System.Drawing.Point(3, 23)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(756, 454)
        Me.Name = "frmWorking"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmWorking"
        CType(Me.picWorking, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
