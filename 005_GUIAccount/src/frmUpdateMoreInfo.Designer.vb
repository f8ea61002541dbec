Option Strict Off
Option Explicit On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmUpdateMoreInfo
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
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
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents cmdComboValue As System.Windows.Forms.Button
	Public WithEvents GMskValue As GXMask.GMask
	Public WithEvents pctMoreInfo As System.Windows.Forms.PictureBox
	Public WithEvents txtMultiLine As System.Windows.Forms.TextBox
	Public WithEvents GNumMoreInfo As GXNumeric.GNumeric
	Public WithEvents GComboMoreInfo As GXCombo.GCombo
	Public WithEvents cmdClose As System.Windows.Forms.Button
	Public WithEvents cmdUpdate As System.Windows.Forms.Button
	Public WithEvents GMskMoreInfo As GXMask.GMask
	Public WithEvents lblUpdate As System.Windows.Forms.Label
	Public WithEvents lblValue As System.Windows.Forms.Label
	Public WithEvents lblMoreInfo As System.Windows.Forms.Label
	Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
	Friend WithEvents Panel1 As System.Windows.Forms.Panel
	Friend WithEvents DBLstMoreInfo As System.Windows.Forms.ListBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUpdateMoreInfo))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdComboValue = New System.Windows.Forms.Button
        Me.GMskValue = New GXMask.GMask
        Me.pctMoreInfo = New System.Windows.Forms.PictureBox
        Me.txtMultiLine = New System.Windows.Forms.TextBox
        Me.GNumMoreInfo = New GXNumeric.GNumeric
        Me.GComboMoreInfo = New GXCombo.GCombo
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdUpdate = New System.Windows.Forms.Button
        Me.GMskMoreInfo = New GXMask.GMask
        Me.lblUpdate = New System.Windows.Forms.Label
        Me.lblValue = New System.Windows.Forms.Label
        Me.lblMoreInfo = New System.Windows.Forms.Label
        Me.DBLstMoreInfo = New System.Windows.Forms.ListBox
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.Panel1 = New System.Windows.Forms.Panel
        CType(Me.GMskValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pctMoreInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GNumMoreInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GComboMoreInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GMskMoreInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdComboValue
        '
        Me.cmdComboValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdComboValue.BackColor = System.Drawing.SystemColors.Control
        Me.cmdComboValue.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdComboValue.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdComboValue.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdComboValue.Image = CType(resources.GetObject("cmdComboValue.Image"), System.Drawing.Image)
        Me.cmdComboValue.Location = New System.Drawing.Point(544, 58)
        Me.cmdComboValue.Name = "cmdComboValue"
        Me.cmdComboValue.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdComboValue.Size = New System.Drawing.Size(20, 25)
        Me.cmdComboValue.TabIndex = 4
        Me.cmdComboValue.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdComboValue.UseVisualStyleBackColor = True
        '
        'GMskValue
        '
        Me.GMskValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GMskValue.BackColor = System.Drawing.SystemColors.Window
        Me.GMskValue.BorderStyle = CType(1, Short)
        Me.GMskValue.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GMskValue.FontBold = False
        Me.GMskValue.FontSize = CType(10, Short)
        Me.GMskValue.GEnabled = True
        Me.GMskValue.Location = New System.Drawing.Point(196, 59)
        Me.GMskValue.Mask = Nothing
        Me.GMskValue.MaxLength = CType(0, Short)
        Me.GMskValue.Name = "GMskValue"
        Me.GMskValue.PasswordChar = Nothing
        Me.GMskValue.PromptInclude = False
        Me.GMskValue.Size = New System.Drawing.Size(346, 23)
        Me.GMskValue.TabIndex = 3
        Me.GMskValue.UpperLower = True
        '
        'pctMoreInfo
        '
        Me.pctMoreInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pctMoreInfo.BackColor = System.Drawing.SystemColors.Control
        Me.pctMoreInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.pctMoreInfo.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pctMoreInfo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.pctMoreInfo.Image = CType(resources.GetObject("pctMoreInfo.Image"), System.Drawing.Image)
        Me.pctMoreInfo.Location = New System.Drawing.Point(635, 7)
        Me.pctMoreInfo.Name = "pctMoreInfo"
        Me.pctMoreInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pctMoreInfo.Size = New System.Drawing.Size(32, 32)
        Me.pctMoreInfo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pctMoreInfo.TabIndex = 12
        Me.pctMoreInfo.TabStop = False
        '
        'txtMultiLine
        '
        Me.txtMultiLine.AcceptsReturn = True
        Me.txtMultiLine.BackColor = System.Drawing.SystemColors.Window
        Me.txtMultiLine.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtMultiLine.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtMultiLine.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMultiLine.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtMultiLine.Location = New System.Drawing.Point(0, 0)
        Me.txtMultiLine.MaxLength = 0
        Me.txtMultiLine.Multiline = True
        Me.txtMultiLine.Name = "txtMultiLine"
        Me.txtMultiLine.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtMultiLine.Size = New System.Drawing.Size(345, 87)
        Me.txtMultiLine.TabIndex = 7
        Me.txtMultiLine.Visible = False
        '
        'GNumMoreInfo
        '
        Me.GNumMoreInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GNumMoreInfo.BackColor = System.Drawing.SystemColors.Window
        Me.GNumMoreInfo.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GNumMoreInfo.FontSize = CType(10, Short)
        Me.GNumMoreInfo.GAllowEmpty = False
        Me.GNumMoreInfo.GEnabled = True
        Me.GNumMoreInfo.Location = New System.Drawing.Point(196, 103)
        Me.GNumMoreInfo.Name = "GNumMoreInfo"
        Me.GNumMoreInfo.Negative = False
        Me.GNumMoreInfo.Size = New System.Drawing.Size(368, 23)
        Me.GNumMoreInfo.TabIndex = 8
        Me.GNumMoreInfo.ViewFormat = ""
        Me.GNumMoreInfo.Visible = False
        '
        'GComboMoreInfo
        '
        Me.GComboMoreInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GComboMoreInfo.BackColor = System.Drawing.SystemColors.Window
        Me.GComboMoreInfo.BoundColumn = Nothing
        Me.GComboMoreInfo.BoundText = ""
        Me.GComboMoreInfo.DSN = Nothing
        Me.GComboMoreInfo.FontSize = CType(10, Short)
        Me.GComboMoreInfo.GEnabled = True
        Me.GComboMoreInfo.ListField = Nothing
        Me.GComboMoreInfo.Location = New System.Drawing.Point(196, 15)
        Me.GComboMoreInfo.Mask = Nothing
        Me.GComboMoreInfo.MaxLength = CType(0, Short)
        Me.GComboMoreInfo.Name = "GComboMoreInfo"
        Me.GComboMoreInfo.SelectedIndex = -1
        Me.GComboMoreInfo.Size = New System.Drawing.Size(368, 24)
        Me.GComboMoreInfo.SQL = Nothing
        Me.GComboMoreInfo.TabIndex = 1
        Me.GComboMoreInfo.Tabul = True
        Me.GComboMoreInfo.TextProportion = 0.2
        Me.GComboMoreInfo.UpperLower = False
        Me.GComboMoreInfo.VisibleText = True
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(359, 49)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(80, 27)
        Me.cmdClose.TabIndex = 11
        Me.cmdClose.Text = "Fermer"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdUpdate
        '
        Me.cmdUpdate.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdUpdate.BackColor = System.Drawing.SystemColors.Control
        Me.cmdUpdate.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdUpdate.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdUpdate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdUpdate.Location = New System.Drawing.Point(359, 16)
        Me.cmdUpdate.Name = "cmdUpdate"
        Me.cmdUpdate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdUpdate.Size = New System.Drawing.Size(80, 27)
        Me.cmdUpdate.TabIndex = 10
        Me.cmdUpdate.Text = "Remplacer"
        Me.cmdUpdate.UseVisualStyleBackColor = True
        '
        'GMskMoreInfo
        '
        Me.GMskMoreInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GMskMoreInfo.BackColor = System.Drawing.SystemColors.Window
        Me.GMskMoreInfo.BorderStyle = CType(1, Short)
        Me.GMskMoreInfo.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GMskMoreInfo.FontBold = False
        Me.GMskMoreInfo.FontSize = CType(10, Short)
        Me.GMskMoreInfo.GEnabled = True
        Me.GMskMoreInfo.Location = New System.Drawing.Point(196, 103)
        Me.GMskMoreInfo.Mask = Nothing
        Me.GMskMoreInfo.MaxLength = CType(0, Short)
        Me.GMskMoreInfo.Name = "GMskMoreInfo"
        Me.GMskMoreInfo.PasswordChar = Nothing
        Me.GMskMoreInfo.PromptInclude = False
        Me.GMskMoreInfo.Size = New System.Drawing.Size(368, 23)
        Me.GMskMoreInfo.TabIndex = 6
        Me.GMskMoreInfo.UpperLower = True
        Me.GMskMoreInfo.Visible = False
        '
        'lblUpdate
        '
        Me.lblUpdate.AutoSize = True
        Me.lblUpdate.BackColor = System.Drawing.SystemColors.Control
        Me.lblUpdate.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUpdate.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUpdate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUpdate.Location = New System.Drawing.Point(12, 102)
        Me.lblUpdate.Name = "lblUpdate"
        Me.lblUpdate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblUpdate.Size = New System.Drawing.Size(96, 16)
        Me.lblUpdate.TabIndex = 5
        Me.lblUpdate.Text = "Remplacé par :"
        '
        'lblValue
        '
        Me.lblValue.AutoSize = True
        Me.lblValue.BackColor = System.Drawing.SystemColors.Control
        Me.lblValue.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblValue.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblValue.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblValue.Location = New System.Drawing.Point(12, 62)
        Me.lblValue.Name = "lblValue"
        Me.lblValue.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblValue.Size = New System.Drawing.Size(54, 16)
        Me.lblValue.TabIndex = 2
        Me.lblValue.Text = "Valeur :"
        '
        'lblMoreInfo
        '
        Me.lblMoreInfo.AutoSize = True
        Me.lblMoreInfo.BackColor = System.Drawing.SystemColors.Control
        Me.lblMoreInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMoreInfo.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMoreInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMoreInfo.Location = New System.Drawing.Point(12, 19)
        Me.lblMoreInfo.Name = "lblMoreInfo"
        Me.lblMoreInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMoreInfo.Size = New System.Drawing.Size(179, 16)
        Me.lblMoreInfo.TabIndex = 0
        Me.lblMoreInfo.Text = "Information complémentaire :"
        '
        'DBLstMoreInfo
        '
        Me.DBLstMoreInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DBLstMoreInfo.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DBLstMoreInfo.IntegralHeight = False
        Me.DBLstMoreInfo.ItemHeight = 16
        Me.DBLstMoreInfo.Location = New System.Drawing.Point(0, 0)
        Me.DBLstMoreInfo.Name = "DBLstMoreInfo"
        Me.DBLstMoreInfo.Size = New System.Drawing.Size(345, 87)
        Me.DBLstMoreInfo.TabIndex = 13
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 78.7472!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 21.2528!))
        Me.TableLayoutPanel1.Controls.Add(Me.cmdUpdate, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdClose, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(194, 132)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(447, 93)
        Me.TableLayoutPanel1.TabIndex = 14
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.DBLstMoreInfo)
        Me.Panel1.Controls.Add(Me.txtMultiLine)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.TableLayoutPanel1.SetRowSpan(Me.Panel1, 2)
        Me.Panel1.Size = New System.Drawing.Size(345, 87)
        Me.Panel1.TabIndex = 12
        '
        'frmUpdateMoreInfo
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(679, 237)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.cmdComboValue)
        Me.Controls.Add(Me.GMskValue)
        Me.Controls.Add(Me.pctMoreInfo)
        Me.Controls.Add(Me.lblUpdate)
        Me.Controls.Add(Me.lblValue)
        Me.Controls.Add(Me.GComboMoreInfo)
        Me.Controls.Add(Me.GMskMoreInfo)
        Me.Controls.Add(Me.lblMoreInfo)
        Me.Controls.Add(Me.GNumMoreInfo)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(4, 23)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(687, 254)
        Me.Name = "frmUpdateMoreInfo"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Mise à jour des infos compl."
        CType(Me.GMskValue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pctMoreInfo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GNumMoreInfo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GComboMoreInfo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GMskMoreInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region 
End Class
