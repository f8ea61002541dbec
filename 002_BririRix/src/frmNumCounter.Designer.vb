<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNumCounter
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
    Public WithEvents picExceeded As System.Windows.Forms.PictureBox
    Public WithEvents txtComment As System.Windows.Forms.TextBox
    Public WithEvents GNumEndValue As GXNumeric.GNumeric
    Public WithEvents GNumCurrentValue As GXNumeric.GNumeric
    Public WithEvents GNumStepValue As GXNumeric.GNumeric
    Public WithEvents lblComment As System.Windows.Forms.Label
    Public WithEvents lblCurrentValue As System.Windows.Forms.Label
    Public WithEvents lblEndValue As System.Windows.Forms.Label
    Public WithEvents lblStepValue As System.Windows.Forms.Label
    Public WithEvents fraParam As System.Windows.Forms.GroupBox
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents picExe As System.Windows.Forms.PictureBox
    Public WithEvents txtLabel As System.Windows.Forms.TextBox
    Public WithEvents mskCode As GXMask.GMask
    Public WithEvents lblCode As System.Windows.Forms.Label
    Public WithEvents lblCodeValue As System.Windows.Forms.Label
    Public WithEvents lblLabel As System.Windows.Forms.Label
    Public WithEvents fraIdentification As System.Windows.Forms.GroupBox
    Public WithEvents lblExceeding As System.Windows.Forms.Label
    Friend WithEvents updStepValue As System.Windows.Forms.VScrollBar
    Friend WithEvents updEndValue As System.Windows.Forms.VScrollBar
    Friend WithEvents updCurrentValue As System.Windows.Forms.VScrollBar
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNumCounter))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.picExceeded = New System.Windows.Forms.PictureBox
        Me.fraParam = New System.Windows.Forms.GroupBox
        Me.updStepValue = New System.Windows.Forms.VScrollBar
        Me.txtComment = New System.Windows.Forms.TextBox
        Me.GNumEndValue = New GXNumeric.GNumeric
        Me.GNumCurrentValue = New GXNumeric.GNumeric
        Me.GNumStepValue = New GXNumeric.GNumeric
        Me.lblComment = New System.Windows.Forms.Label
        Me.lblCurrentValue = New System.Windows.Forms.Label
        Me.lblEndValue = New System.Windows.Forms.Label
        Me.lblStepValue = New System.Windows.Forms.Label
        Me.updEndValue = New System.Windows.Forms.VScrollBar
        Me.updCurrentValue = New System.Windows.Forms.VScrollBar
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.fraIdentification = New System.Windows.Forms.GroupBox
        Me.picExe = New System.Windows.Forms.PictureBox
        Me.txtLabel = New System.Windows.Forms.TextBox
        Me.mskCode = New GXMask.GMask
        Me.lblCode = New System.Windows.Forms.Label
        Me.lblCodeValue = New System.Windows.Forms.Label
        Me.lblLabel = New System.Windows.Forms.Label
        Me.lblExceeding = New System.Windows.Forms.Label
        CType(Me.picExceeded, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraParam.SuspendLayout()
        CType(Me.GNumEndValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GNumCurrentValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GNumStepValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraIdentification.SuspendLayout()
        CType(Me.picExe, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mskCode, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picExceeded
        '
        Me.picExceeded.BackColor = System.Drawing.SystemColors.Control
        Me.picExceeded.Cursor = System.Windows.Forms.Cursors.Default
        Me.picExceeded.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picExceeded.ForeColor = System.Drawing.SystemColors.WindowText
        Me.picExceeded.Image = CType(resources.GetObject("picExceeded.Image"), System.Drawing.Image)
        Me.picExceeded.Location = New System.Drawing.Point(33, 325)
        Me.picExceeded.Name = "picExceeded"
        Me.picExceeded.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picExceeded.Size = New System.Drawing.Size(33, 34)
        Me.picExceeded.TabIndex = 18
        Me.picExceeded.TabStop = False
        '
        'fraParam
        '
        Me.fraParam.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraParam.BackColor = System.Drawing.SystemColors.Control
        Me.fraParam.Controls.Add(Me.updStepValue)
        Me.fraParam.Controls.Add(Me.txtComment)
        Me.fraParam.Controls.Add(Me.GNumEndValue)
        Me.fraParam.Controls.Add(Me.GNumCurrentValue)
        Me.fraParam.Controls.Add(Me.GNumStepValue)
        Me.fraParam.Controls.Add(Me.lblComment)
        Me.fraParam.Controls.Add(Me.lblCurrentValue)
        Me.fraParam.Controls.Add(Me.lblEndValue)
        Me.fraParam.Controls.Add(Me.lblStepValue)
        Me.fraParam.Controls.Add(Me.updEndValue)
        Me.fraParam.Controls.Add(Me.updCurrentValue)
        Me.fraParam.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraParam.Location = New System.Drawing.Point(10, 75)
        Me.fraParam.Name = "fraParam"
        Me.fraParam.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraParam.Size = New System.Drawing.Size(581, 246)
        Me.fraParam.TabIndex = 7
        Me.fraParam.TabStop = False
        Me.fraParam.UseCompatibleTextRendering = True
        '
        'updStepValue
        '
        Me.updStepValue.Location = New System.Drawing.Point(508, 104)
        Me.updStepValue.Maximum = 999999
        Me.updStepValue.Minimum = -999999
        Me.updStepValue.Name = "updStepValue"
        Me.updStepValue.Size = New System.Drawing.Size(16, 24)
        Me.updStepValue.TabIndex = 8
        '
        'txtComment
        '
        Me.txtComment.AcceptsReturn = True
        Me.txtComment.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtComment.BackColor = System.Drawing.SystemColors.Window
        Me.txtComment.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtComment.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtComment.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtComment.Location = New System.Drawing.Point(71, 168)
        Me.txtComment.MaxLength = 255
        Me.txtComment.Multiline = True
        Me.txtComment.Name = "txtComment"
        Me.txtComment.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtComment.Size = New System.Drawing.Size(436, 53)
        Me.txtComment.TabIndex = 10
        '
        'GNumEndValue
        '
        Me.GNumEndValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GNumEndValue.BackColor = System.Drawing.SystemColors.Window
        Me.GNumEndValue.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GNumEndValue.FontSize = CType(10, Short)
        Me.GNumEndValue.GAllowEmpty = True
        Me.GNumEndValue.GEnabled = True
        Me.GNumEndValue.Location = New System.Drawing.Point(256, 67)
        Me.GNumEndValue.Name = "GNumEndValue"
        Me.GNumEndValue.Negative = True
        Me.GNumEndValue.Size = New System.Drawing.Size(252, 23)
        Me.GNumEndValue.TabIndex = 4
        Me.GNumEndValue.ViewFormat = ""
        '
        'GNumCurrentValue
        '
        Me.GNumCurrentValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GNumCurrentValue.BackColor = System.Drawing.SystemColors.Window
        Me.GNumCurrentValue.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GNumCurrentValue.FontSize = CType(10, Short)
        Me.GNumCurrentValue.GAllowEmpty = False
        Me.GNumCurrentValue.GEnabled = True
        Me.GNumCurrentValue.Location = New System.Drawing.Point(256, 28)
        Me.GNumCurrentValue.Name = "GNumCurrentValue"
        Me.GNumCurrentValue.Negative = True
        Me.GNumCurrentValue.Size = New System.Drawing.Size(252, 23)
        Me.GNumCurrentValue.TabIndex = 1
        Me.GNumCurrentValue.ViewFormat = ""
        '
        'GNumStepValue
        '
        Me.GNumStepValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GNumStepValue.BackColor = System.Drawing.SystemColors.Window
        Me.GNumStepValue.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GNumStepValue.FontSize = CType(10, Short)
        Me.GNumStepValue.GAllowEmpty = False
        Me.GNumStepValue.GEnabled = True
        Me.GNumStepValue.Location = New System.Drawing.Point(256, 105)
        Me.GNumStepValue.Name = "GNumStepValue"
        Me.GNumStepValue.Negative = True
        Me.GNumStepValue.Size = New System.Drawing.Size(252, 23)
        Me.GNumStepValue.TabIndex = 7
        Me.GNumStepValue.ViewFormat = ""
        '
        'lblComment
        '
        Me.lblComment.AutoSize = True
        Me.lblComment.BackColor = System.Drawing.SystemColors.Control
        Me.lblComment.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblComment.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblComment.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblComment.Location = New System.Drawing.Point(71, 147)
        Me.lblComment.Name = "lblComment"
        Me.lblComment.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblComment.Size = New System.Drawing.Size(76, 16)
        Me.lblComment.TabIndex = 9
        Me.lblComment.Text = "lblComment"
        '
        'lblCurrentValue
        '
        Me.lblCurrentValue.AutoSize = True
        Me.lblCurrentValue.BackColor = System.Drawing.SystemColors.Control
        Me.lblCurrentValue.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCurrentValue.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCurrentValue.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCurrentValue.Location = New System.Drawing.Point(71, 27)
        Me.lblCurrentValue.Name = "lblCurrentValue"
        Me.lblCurrentValue.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCurrentValue.Size = New System.Drawing.Size(105, 16)
        Me.lblCurrentValue.TabIndex = 0
        Me.lblCurrentValue.Text = "lblCurrentValue :"
        '
        'lblEndValue
        '
        Me.lblEndValue.AutoSize = True
        Me.lblEndValue.BackColor = System.Drawing.SystemColors.Control
        Me.lblEndValue.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblEndValue.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEndValue.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEndValue.Location = New System.Drawing.Point(71, 68)
        Me.lblEndValue.Name = "lblEndValue"
        Me.lblEndValue.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblEndValue.Size = New System.Drawing.Size(83, 16)
        Me.lblEndValue.TabIndex = 3
        Me.lblEndValue.Text = "lblEndValue :"
        '
        'lblStepValue
        '
        Me.lblStepValue.AutoSize = True
        Me.lblStepValue.BackColor = System.Drawing.SystemColors.Control
        Me.lblStepValue.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblStepValue.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStepValue.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblStepValue.Location = New System.Drawing.Point(71, 105)
        Me.lblStepValue.Name = "lblStepValue"
        Me.lblStepValue.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblStepValue.Size = New System.Drawing.Size(88, 16)
        Me.lblStepValue.TabIndex = 6
        Me.lblStepValue.Text = "lblStepValue :"
        '
        'updEndValue
        '
        Me.updEndValue.Location = New System.Drawing.Point(508, 66)
        Me.updEndValue.Maximum = 999999
        Me.updEndValue.Minimum = -999999
        Me.updEndValue.Name = "updEndValue"
        Me.updEndValue.Size = New System.Drawing.Size(16, 24)
        Me.updEndValue.TabIndex = 5
        '
        'updCurrentValue
        '
        Me.updCurrentValue.Location = New System.Drawing.Point(508, 27)
        Me.updCurrentValue.Maximum = 999999
        Me.updCurrentValue.Minimum = -999999
        Me.updCurrentValue.Name = "updCurrentValue"
        Me.updCurrentValue.Size = New System.Drawing.Size(16, 24)
        Me.updCurrentValue.TabIndex = 2
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(383, 359)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(101, 27)
        Me.cmdOK.TabIndex = 16
        Me.cmdOK.Text = "cmdOK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(490, 360)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(101, 27)
        Me.cmdCancel.TabIndex = 17
        Me.cmdCancel.Text = "cmdCancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'fraIdentification
        '
        Me.fraIdentification.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraIdentification.BackColor = System.Drawing.SystemColors.Control
        Me.fraIdentification.Controls.Add(Me.picExe)
        Me.fraIdentification.Controls.Add(Me.txtLabel)
        Me.fraIdentification.Controls.Add(Me.mskCode)
        Me.fraIdentification.Controls.Add(Me.lblCode)
        Me.fraIdentification.Controls.Add(Me.lblCodeValue)
        Me.fraIdentification.Controls.Add(Me.lblLabel)
        Me.fraIdentification.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraIdentification.Location = New System.Drawing.Point(10, 2)
        Me.fraIdentification.Name = "fraIdentification"
        Me.fraIdentification.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraIdentification.Size = New System.Drawing.Size(581, 58)
        Me.fraIdentification.TabIndex = 0
        Me.fraIdentification.TabStop = False
        Me.fraIdentification.Text = "fraIdentification"
        Me.fraIdentification.UseCompatibleTextRendering = True
        '
        'picExe
        '
        Me.picExe.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picExe.BackColor = System.Drawing.SystemColors.Control
        Me.picExe.Cursor = System.Windows.Forms.Cursors.Default
        Me.picExe.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picExe.ForeColor = System.Drawing.SystemColors.WindowText
        Me.picExe.Image = CType(resources.GetObject("picExe.Image"), System.Drawing.Image)
        Me.picExe.Location = New System.Drawing.Point(529, 17)
        Me.picExe.Name = "picExe"
        Me.picExe.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picExe.Size = New System.Drawing.Size(33, 34)
        Me.picExe.TabIndex = 6
        Me.picExe.TabStop = False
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
        Me.txtLabel.Location = New System.Drawing.Point(260, 21)
        Me.txtLabel.MaxLength = 0
        Me.txtLabel.Name = "txtLabel"
        Me.txtLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtLabel.Size = New System.Drawing.Size(248, 22)
        Me.txtLabel.TabIndex = 5
        '
        'mskCode
        '
        Me.mskCode.BackColor = System.Drawing.SystemColors.Window
        Me.mskCode.BorderStyle = CType(1, Short)
        Me.mskCode.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mskCode.FontBold = False
        Me.mskCode.FontSize = CType(10, Short)
        Me.mskCode.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.mskCode.GEnabled = True
        Me.mskCode.Location = New System.Drawing.Point(75, 22)
        Me.mskCode.Mask = "AAAAA"
        Me.mskCode.MaxLength = CType(0, Short)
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
        Me.lblCode.Location = New System.Drawing.Point(17, 25)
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
        Me.lblCodeValue.Location = New System.Drawing.Point(75, 26)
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
        Me.lblLabel.Location = New System.Drawing.Point(190, 25)
        Me.lblLabel.Name = "lblLabel"
        Me.lblLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLabel.Size = New System.Drawing.Size(51, 16)
        Me.lblLabel.TabIndex = 4
        Me.lblLabel.Text = "lblLabel"
        '
        'lblExceeding
        '
        Me.lblExceeding.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblExceeding.BackColor = System.Drawing.SystemColors.Control
        Me.lblExceeding.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblExceeding.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExceeding.ForeColor = System.Drawing.Color.Red
        Me.lblExceeding.Location = New System.Drawing.Point(82, 326)
        Me.lblExceeding.Name = "lblExceeding"
        Me.lblExceeding.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblExceeding.Size = New System.Drawing.Size(434, 30)
        Me.lblExceeding.TabIndex = 19
        Me.lblExceeding.Text = "lblExceeding"
        '
        'frmNumCounter
        '
        Me.AcceptButton = Me.cmdOK
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(598, 408)
        Me.Controls.Add(Me.picExceeded)
        Me.Controls.Add(Me.fraParam)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.fraIdentification)
        Me.Controls.Add(Me.lblExceeding)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNumCounter"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.[Show]
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmNumCounter"
        CType(Me.picExceeded, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraParam.ResumeLayout(False)
        Me.fraParam.PerformLayout()
        CType(Me.GNumEndValue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GNumCurrentValue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GNumStepValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraIdentification.ResumeLayout(False)
        Me.fraIdentification.PerformLayout()
        CType(Me.picExe, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mskCode, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
