<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class mdiDTAOrder
    Inherits AbstractMDIForm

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

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(mdiDTAOrder))
        Me.fraDate = New System.Windows.Forms.GroupBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.cmdPeriod = New System.Windows.Forms.Button
        Me.mskDateDeb = New GXMask.GMask
        Me.mskDateEnd = New GXMask.GMask
        Me.lblEnd = New System.Windows.Forms.Label
        Me.lblDeb = New System.Windows.Forms.Label
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdReport = New System.Windows.Forms.Button
        Me.fraDate.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mskDateDeb, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mskDateEnd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'fraDate
        '
        Me.fraDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraDate.BackColor = System.Drawing.SystemColors.Control
        Me.fraDate.Controls.Add(Me.PictureBox1)
        Me.fraDate.Controls.Add(Me.cmdPeriod)
        Me.fraDate.Controls.Add(Me.mskDateDeb)
        Me.fraDate.Controls.Add(Me.mskDateEnd)
        Me.fraDate.Controls.Add(Me.lblEnd)
        Me.fraDate.Controls.Add(Me.lblDeb)
        Me.fraDate.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraDate.Location = New System.Drawing.Point(12, 12)
        Me.fraDate.Name = "fraDate"
        Me.fraDate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraDate.Size = New System.Drawing.Size(732, 63)
        Me.fraDate.TabIndex = 1
        Me.fraDate.TabStop = False
        Me.fraDate.Text = "Dates d'application"
        Me.fraDate.UseCompatibleTextRendering = True
        '
        'PictureBox1
        '
        Me.PictureBox1.ErrorImage = Nothing
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(693, 19)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(33, 34)
        Me.PictureBox1.TabIndex = 5
        Me.PictureBox1.TabStop = False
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
        'mskDateDeb
        '
        Me.mskDateDeb.BackColor = System.Drawing.SystemColors.Window
        Me.mskDateDeb.BorderStyle = 1
        Me.mskDateDeb.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mskDateDeb.FontBold = False
        Me.mskDateDeb.FontSize = 10
        Me.mskDateDeb.GEnabled = True
        Me.mskDateDeb.Location = New System.Drawing.Point(167, 26)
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
        Me.mskDateEnd.BorderStyle = 1
        Me.mskDateEnd.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mskDateEnd.FontBold = False
        Me.mskDateEnd.FontSize = 10
        Me.mskDateEnd.GEnabled = True
        Me.mskDateEnd.Location = New System.Drawing.Point(455, 26)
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
        Me.lblEnd.Location = New System.Drawing.Point(363, 29)
        Me.lblEnd.Name = "lblEnd"
        Me.lblEnd.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblEnd.Size = New System.Drawing.Size(34, 16)
        Me.lblEnd.TabIndex = 3
        Me.lblEnd.Text = "Fin :"
        '
        'lblDeb
        '
        Me.lblDeb.AutoSize = True
        Me.lblDeb.BackColor = System.Drawing.SystemColors.Control
        Me.lblDeb.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDeb.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDeb.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDeb.Location = New System.Drawing.Point(60, 28)
        Me.lblDeb.Name = "lblDeb"
        Me.lblDeb.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDeb.Size = New System.Drawing.Size(50, 16)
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
        Me.cmdClose.Location = New System.Drawing.Point(664, 106)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(80, 27)
        Me.cmdClose.TabIndex = 7
        Me.cmdClose.Text = "Fermer"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdReport
        '
        Me.cmdReport.BackColor = System.Drawing.SystemColors.Control
        Me.cmdReport.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdReport.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdReport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdReport.Location = New System.Drawing.Point(578, 106)
        Me.cmdReport.Name = "cmdReport"
        Me.cmdReport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdReport.Size = New System.Drawing.Size(80, 27)
        Me.cmdReport.TabIndex = 6
        Me.cmdReport.Text = "Exécuter"
        Me.cmdReport.UseVisualStyleBackColor = True
        '
        'mdiDTAOrder
        '
        Me.AcceptButton = Me.cmdReport
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(756, 142)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdReport)
        Me.Controls.Add(Me.fraDate)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "mdiDTAOrder"
        Me.Text = "mdiDTAOrder"
        Me.fraDate.ResumeLayout(False)
        Me.fraDate.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mskDateDeb, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mskDateEnd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents fraDate As System.Windows.Forms.GroupBox
    Public WithEvents cmdPeriod As System.Windows.Forms.Button
    Public WithEvents mskDateDeb As GXMask.GMask
    Public WithEvents mskDateEnd As GXMask.GMask
    Public WithEvents lblEnd As System.Windows.Forms.Label
    Public WithEvents lblDeb As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Public WithEvents cmdReport As System.Windows.Forms.Button
End Class
