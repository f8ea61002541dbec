<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCashStateIncident
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents pictureOk As System.Windows.Forms.PictureBox
    Friend WithEvents labelCashState As System.Windows.Forms.Label
    Friend WithEvents labelAccountingDate As System.Windows.Forms.Label
    Friend WithEvents labelIncident As System.Windows.Forms.Label
    Friend WithEvents textBoxIncident As System.Windows.Forms.TextBox
    Public WithEvents pictureNok As System.Windows.Forms.PictureBox
    Friend WithEvents labelAccountingDateValue As System.Windows.Forms.Label
    Friend WithEvents labelCashStateValue As System.Windows.Forms.Label
    Friend WithEvents labelCertification As System.Windows.Forms.Label
    Friend WithEvents labelCertificationValue As System.Windows.Forms.Label
    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCashStateIncident))
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.pictureOk = New System.Windows.Forms.PictureBox()
        Me.labelCashState = New System.Windows.Forms.Label()
        Me.labelAccountingDate = New System.Windows.Forms.Label()
        Me.labelIncident = New System.Windows.Forms.Label()
        Me.textBoxIncident = New System.Windows.Forms.TextBox()
        Me.pictureNok = New System.Windows.Forms.PictureBox()
        Me.labelAccountingDateValue = New System.Windows.Forms.Label()
        Me.labelCashStateValue = New System.Windows.Forms.Label()
        Me.labelCertification = New System.Windows.Forms.Label()
        Me.labelCertificationValue = New System.Windows.Forms.Label()
        CType(Me.pictureOk, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pictureNok, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(423, 230)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(80, 27)
        Me.cmdCancel.TabIndex = 9
        Me.cmdCancel.Text = "Annuler"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(337, 230)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(80, 27)
        Me.cmdOk.TabIndex = 8
        Me.cmdOk.Text = "OK"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'pictureOk
        '
        Me.pictureOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pictureOk.BackColor = System.Drawing.SystemColors.Control
        Me.pictureOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.pictureOk.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pictureOk.ForeColor = System.Drawing.SystemColors.WindowText
        Me.pictureOk.Image = CType(resources.GetObject("pictureOk.Image"), System.Drawing.Image)
        Me.pictureOk.Location = New System.Drawing.Point(471, 6)
        Me.pictureOk.Name = "pictureOk"
        Me.pictureOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pictureOk.Size = New System.Drawing.Size(32, 32)
        Me.pictureOk.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pictureOk.TabIndex = 25
        Me.pictureOk.TabStop = False
        '
        'labelCashState
        '
        Me.labelCashState.AutoSize = True
        Me.labelCashState.Location = New System.Drawing.Point(12, 67)
        Me.labelCashState.Name = "labelCashState"
        Me.labelCashState.Size = New System.Drawing.Size(118, 16)
        Me.labelCashState.TabIndex = 4
        Me.labelCashState.Text = "Position de caisse :"
        '
        'labelAccountingDate
        '
        Me.labelAccountingDate.AutoSize = True
        Me.labelAccountingDate.Location = New System.Drawing.Point(12, 38)
        Me.labelAccountingDate.Name = "labelAccountingDate"
        Me.labelAccountingDate.Size = New System.Drawing.Size(106, 16)
        Me.labelAccountingDate.TabIndex = 2
        Me.labelAccountingDate.Text = "Date comptable :"
        '
        'labelIncident
        '
        Me.labelIncident.AutoSize = True
        Me.labelIncident.Location = New System.Drawing.Point(12, 96)
        Me.labelIncident.Name = "labelIncident"
        Me.labelIncident.Size = New System.Drawing.Size(62, 16)
        Me.labelIncident.TabIndex = 6
        Me.labelIncident.Text = "Incident :"
        '
        'textBoxIncident
        '
        Me.textBoxIncident.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.textBoxIncident.Enabled = False
        Me.textBoxIncident.Location = New System.Drawing.Point(15, 115)
        Me.textBoxIncident.MaxLength = 255
        Me.textBoxIncident.Multiline = True
        Me.textBoxIncident.Name = "textBoxIncident"
        Me.textBoxIncident.Size = New System.Drawing.Size(488, 109)
        Me.textBoxIncident.TabIndex = 7
        '
        'pictureNok
        '
        Me.pictureNok.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pictureNok.BackColor = System.Drawing.SystemColors.Control
        Me.pictureNok.Cursor = System.Windows.Forms.Cursors.Default
        Me.pictureNok.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pictureNok.ForeColor = System.Drawing.SystemColors.WindowText
        Me.pictureNok.Image = CType(resources.GetObject("pictureNok.Image"), System.Drawing.Image)
        Me.pictureNok.Location = New System.Drawing.Point(471, 6)
        Me.pictureNok.Name = "pictureNok"
        Me.pictureNok.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pictureNok.Size = New System.Drawing.Size(32, 32)
        Me.pictureNok.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pictureNok.TabIndex = 36
        Me.pictureNok.TabStop = False
        '
        'labelAccountingDateValue
        '
        Me.labelAccountingDateValue.AutoSize = True
        Me.labelAccountingDateValue.Location = New System.Drawing.Point(136, 38)
        Me.labelAccountingDateValue.Name = "labelAccountingDateValue"
        Me.labelAccountingDateValue.Size = New System.Drawing.Size(74, 16)
        Me.labelAccountingDateValue.TabIndex = 3
        Me.labelAccountingDateValue.Text = "01/01/2017"
        '
        'labelCashStateValue
        '
        Me.labelCashStateValue.AutoSize = True
        Me.labelCashStateValue.Location = New System.Drawing.Point(136, 67)
        Me.labelCashStateValue.Name = "labelCashStateValue"
        Me.labelCashStateValue.Size = New System.Drawing.Size(76, 16)
        Me.labelCashStateValue.TabIndex = 5
        Me.labelCashStateValue.Text = "99-CC-AA-1"
        '
        'labelCertification
        '
        Me.labelCertification.AutoSize = True
        Me.labelCertification.Location = New System.Drawing.Point(12, 9)
        Me.labelCertification.Name = "labelCertification"
        Me.labelCertification.Size = New System.Drawing.Size(85, 16)
        Me.labelCertification.TabIndex = 0
        Me.labelCertification.Text = "Certification :"
        '
        'labelCertificationValue
        '
        Me.labelCertificationValue.AutoSize = True
        Me.labelCertificationValue.Location = New System.Drawing.Point(136, 9)
        Me.labelCertificationValue.Name = "labelCertificationValue"
        Me.labelCertificationValue.Size = New System.Drawing.Size(107, 16)
        Me.labelCertificationValue.TabIndex = 1
        Me.labelCertificationValue.Text = "Valide/Non valide"
        '
        'frmCashStateIncident
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(515, 269)
        Me.Controls.Add(Me.labelCertificationValue)
        Me.Controls.Add(Me.labelCertification)
        Me.Controls.Add(Me.labelCashStateValue)
        Me.Controls.Add(Me.labelAccountingDateValue)
        Me.Controls.Add(Me.pictureNok)
        Me.Controls.Add(Me.textBoxIncident)
        Me.Controls.Add(Me.labelIncident)
        Me.Controls.Add(Me.labelAccountingDate)
        Me.Controls.Add(Me.labelCashState)
        Me.Controls.Add(Me.pictureOk)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MinimumSize = New System.Drawing.Size(531, 238)
        Me.Name = "frmCashStateIncident"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.[Show]
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmCashStateIncident"
        CType(Me.pictureOk, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pictureNok, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
