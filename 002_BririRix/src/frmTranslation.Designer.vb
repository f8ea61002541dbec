Partial Class frmTranslation
#Region "Windows Form Designer generated code "
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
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
    Public WithEvents txtRefInfo As System.Windows.Forms.TextBox
    Public WithEvents cmdSelectRefInfo As System.Windows.Forms.Button
    Public WithEvents cmdPrint As System.Windows.Forms.Button
    Public WithEvents txtLabel As System.Windows.Forms.TextBox
    Public WithEvents picExe As System.Windows.Forms.PictureBox
    Public WithEvents mskCode As GXMask.GMask
    Public WithEvents lblCode As System.Windows.Forms.Label
    Public WithEvents lblCodeValue As System.Windows.Forms.Label
    Public WithEvents lblLabel As System.Windows.Forms.Label
    Public WithEvents fraIdentification As System.Windows.Forms.GroupBox
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents List As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Public WithEvents lblRefInfo As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTranslation))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtRefInfo = New System.Windows.Forms.TextBox()
        Me.cmdSelectRefInfo = New System.Windows.Forms.Button()
        Me.cmdPrint = New System.Windows.Forms.Button()
        Me.fraIdentification = New System.Windows.Forms.GroupBox()
        Me.txtLabel = New System.Windows.Forms.TextBox()
        Me.picExe = New System.Windows.Forms.PictureBox()
        Me.mskCode = New GXMask.GMask()
        Me.lblCode = New System.Windows.Forms.Label()
        Me.lblCodeValue = New System.Windows.Forms.Label()
        Me.lblLabel = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.List = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.lblRefInfo = New System.Windows.Forms.Label()
        Me.fraIdentification.SuspendLayout()
        CType(Me.picExe, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mskCode, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.List, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtRefInfo
        '
        Me.txtRefInfo.AcceptsReturn = True
        Me.txtRefInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRefInfo.BackColor = System.Drawing.SystemColors.Window
        Me.txtRefInfo.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtRefInfo.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRefInfo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRefInfo.Location = New System.Drawing.Point(224, 73)
        Me.txtRefInfo.MaxLength = 0
        Me.txtRefInfo.Name = "txtRefInfo"
        Me.txtRefInfo.ReadOnly = True
        Me.txtRefInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtRefInfo.Size = New System.Drawing.Size(308, 22)
        Me.txtRefInfo.TabIndex = 8
        '
        'cmdSelectRefInfo
        '
        Me.cmdSelectRefInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSelectRefInfo.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSelectRefInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSelectRefInfo.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSelectRefInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSelectRefInfo.Location = New System.Drawing.Point(538, 73)
        Me.cmdSelectRefInfo.Name = "cmdSelectRefInfo"
        Me.cmdSelectRefInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSelectRefInfo.Size = New System.Drawing.Size(34, 22)
        Me.cmdSelectRefInfo.TabIndex = 9
        Me.cmdSelectRefInfo.Text = "..."
        Me.cmdSelectRefInfo.UseVisualStyleBackColor = True
        '
        'cmdPrint
        '
        Me.cmdPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPrint.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPrint.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPrint.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPrint.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPrint.Location = New System.Drawing.Point(269, 369)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPrint.Size = New System.Drawing.Size(101, 27)
        Me.cmdPrint.TabIndex = 12
        Me.cmdPrint.Text = "cmdPrint"
        Me.cmdPrint.UseVisualStyleBackColor = True
        '
        'fraIdentification
        '
        Me.fraIdentification.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraIdentification.BackColor = System.Drawing.SystemColors.Control
        Me.fraIdentification.Controls.Add(Me.txtLabel)
        Me.fraIdentification.Controls.Add(Me.picExe)
        Me.fraIdentification.Controls.Add(Me.mskCode)
        Me.fraIdentification.Controls.Add(Me.lblCode)
        Me.fraIdentification.Controls.Add(Me.lblCodeValue)
        Me.fraIdentification.Controls.Add(Me.lblLabel)
        Me.fraIdentification.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraIdentification.Location = New System.Drawing.Point(8, 5)
        Me.fraIdentification.Name = "fraIdentification"
        Me.fraIdentification.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraIdentification.Size = New System.Drawing.Size(583, 58)
        Me.fraIdentification.TabIndex = 0
        Me.fraIdentification.TabStop = False
        Me.fraIdentification.Text = "fraIdentification"
        Me.fraIdentification.UseCompatibleTextRendering = True
        '
        'txtLabel
        '
        Me.txtLabel.AcceptsReturn = True
        Me.txtLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLabel.BackColor = System.Drawing.SystemColors.Window
        Me.txtLabel.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtLabel.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtLabel.Location = New System.Drawing.Point(216, 20)
        Me.txtLabel.MaxLength = 0
        Me.txtLabel.Name = "txtLabel"
        Me.txtLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtLabel.Size = New System.Drawing.Size(308, 22)
        Me.txtLabel.TabIndex = 5
        '
        'picExe
        '
        Me.picExe.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picExe.BackColor = System.Drawing.SystemColors.Control
        Me.picExe.Cursor = System.Windows.Forms.Cursors.Default
        Me.picExe.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picExe.ForeColor = System.Drawing.SystemColors.WindowText
        Me.picExe.Image = CType(resources.GetObject("picExe.Image"), System.Drawing.Image)
        Me.picExe.Location = New System.Drawing.Point(531, 15)
        Me.picExe.Name = "picExe"
        Me.picExe.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picExe.Size = New System.Drawing.Size(33, 34)
        Me.picExe.TabIndex = 6
        Me.picExe.TabStop = False
        '
        'mskCode
        '
        Me.mskCode.BackColor = System.Drawing.SystemColors.Window
        Me.mskCode.BorderStyle = 1
        Me.mskCode.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mskCode.FontBold = False
        Me.mskCode.FontSize = 10
        Me.mskCode.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.mskCode.GEnabled = True
        Me.mskCode.Location = New System.Drawing.Point(84, 21)
        Me.mskCode.Mask = "AAAAA"
        Me.mskCode.MaxLength = 0
        Me.mskCode.Name = "mskCode"
        Me.mskCode.PasswordChar = ""
        Me.mskCode.PromptInclude = False
        Me.mskCode.Size = New System.Drawing.Size(69, 23)
        Me.mskCode.TabIndex = 2
        Me.mskCode.UpperLower = False
        '
        'lblCode
        '
        Me.lblCode.AutoSize = True
        Me.lblCode.BackColor = System.Drawing.SystemColors.Control
        Me.lblCode.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCode.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCode.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCode.Location = New System.Drawing.Point(20, 24)
        Me.lblCode.Name = "lblCode"
        Me.lblCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCode.Size = New System.Drawing.Size(50, 16)
        Me.lblCode.TabIndex = 1
        Me.lblCode.Text = "lblCode"
        '
        'lblCodeValue
        '
        Me.lblCodeValue.AutoSize = True
        Me.lblCodeValue.BackColor = System.Drawing.SystemColors.Control
        Me.lblCodeValue.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCodeValue.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCodeValue.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblCodeValue.Location = New System.Drawing.Point(85, 25)
        Me.lblCodeValue.Name = "lblCodeValue"
        Me.lblCodeValue.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCodeValue.Size = New System.Drawing.Size(90, 16)
        Me.lblCodeValue.TabIndex = 3
        Me.lblCodeValue.Text = "lblCodeValue"
        '
        'lblLabel
        '
        Me.lblLabel.AutoSize = True
        Me.lblLabel.BackColor = System.Drawing.SystemColors.Control
        Me.lblLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLabel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLabel.Location = New System.Drawing.Point(159, 24)
        Me.lblLabel.Name = "lblLabel"
        Me.lblLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLabel.Size = New System.Drawing.Size(51, 16)
        Me.lblLabel.TabIndex = 4
        Me.lblLabel.Text = "lblLabel"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(484, 369)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(101, 27)
        Me.cmdCancel.TabIndex = 13
        Me.cmdCancel.Text = "cmdCancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(377, 369)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(101, 27)
        Me.cmdOK.TabIndex = 11
        Me.cmdOK.Text = "cmdOK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'List
        '
        Me.List.AllowColMove = False
        Me.List.AllowColSelect = False
        Me.List.AllowFilter = False
        Me.List.AllowRowSelect = False
        Me.List.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.List.AllowSort = False
        Me.List.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.List.CaptionHeight = 17
        Me.List.ExtendRightColumn = True
        Me.List.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.List.GroupByCaption = "Drag a column header here to group by that column"
        Me.List.Images.Add(CType(resources.GetObject("List.Images"), System.Drawing.Image))
        Me.List.Location = New System.Drawing.Point(10, 118)
        Me.List.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.FloatingEditor
        Me.List.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.List.Name = "List"
        Me.List.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.List.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.List.PreviewInfo.ZoomFactor = 75.0R
        Me.List.PrintInfo.PageSettings = CType(resources.GetObject("List.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.List.RecordSelectors = False
        Me.List.RowHeight = 18
        Me.List.Size = New System.Drawing.Size(575, 239)
        Me.List.TabIndex = 10
        Me.List.PropBag = resources.GetString("List.PropBag")
        '
        'lblRefInfo
        '
        Me.lblRefInfo.AutoSize = True
        Me.lblRefInfo.BackColor = System.Drawing.SystemColors.Control
        Me.lblRefInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblRefInfo.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRefInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblRefInfo.Location = New System.Drawing.Point(28, 73)
        Me.lblRefInfo.Name = "lblRefInfo"
        Me.lblRefInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblRefInfo.Size = New System.Drawing.Size(62, 16)
        Me.lblRefInfo.TabIndex = 7
        Me.lblRefInfo.Text = "lblRefInfo"
        '
        'frmTranslation
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 16)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(598, 408)
        Me.Controls.Add(Me.txtRefInfo)
        Me.Controls.Add(Me.cmdSelectRefInfo)
        Me.Controls.Add(Me.cmdPrint)
        Me.Controls.Add(Me.fraIdentification)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.List)
        Me.Controls.Add(Me.lblRefInfo)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 23)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTranslation"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmTranslation"
        Me.fraIdentification.ResumeLayout(False)
        Me.fraIdentification.PerformLayout()
        CType(Me.picExe, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mskCode, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.List, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
