Partial Class mdiLoading
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		Form_Initialize_Renamed()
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
	Friend WithEvents fpCalendar As AxCalObjXLib.AxfpCalendar
	Public WithEvents cmdLoadAll As System.Windows.Forms.Button
    Public WithEvents cmdValidateDay As System.Windows.Forms.Button
    Public WithEvents cmdUnvalidateDay As System.Windows.Forms.Button
    Friend WithEvents lblMonthTitle As System.Windows.Forms.Label
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Public WithEvents cmdValidateSeasonMonth As System.Windows.Forms.Button
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents TableLayoutPanelTree As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents TableLayoutPanelContent As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents FlowLayoutPanel2 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents treeSeasonMonth As System.Windows.Forms.TreeView
    Public WithEvents cmdClose As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(mdiLoading))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.fpCalendar = New AxCalObjXLib.AxfpCalendar
        Me.cmdLoadAll = New System.Windows.Forms.Button
        Me.cmdUnvalidateDay = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.lblMonthTitle = New System.Windows.Forms.Label
        Me.cmdValidateDay = New System.Windows.Forms.Button
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.cmdValidateSeasonMonth = New System.Windows.Forms.Button
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.TableLayoutPanelTree = New System.Windows.Forms.TableLayoutPanel
        Me.treeSeasonMonth = New System.Windows.Forms.TreeView
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel
        Me.TableLayoutPanelContent = New System.Windows.Forms.TableLayoutPanel
        Me.FlowLayoutPanel2 = New System.Windows.Forms.FlowLayoutPanel
        CType(Me.fpCalendar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.TableLayoutPanelTree.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanelContent.SuspendLayout()
        Me.FlowLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'fpCalendar
        '
        Me.fpCalendar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fpCalendar.Location = New System.Drawing.Point(0, 30)
        Me.fpCalendar.Margin = New System.Windows.Forms.Padding(0)
        Me.fpCalendar.Name = "fpCalendar"
        Me.fpCalendar.OcxState = CType(resources.GetObject("fpCalendar.OcxState"), System.Windows.Forms.AxHost.State)
        Me.fpCalendar.Size = New System.Drawing.Size(576, 370)
        Me.fpCalendar.TabIndex = 0
        '
        'cmdLoadAll
        '
        Me.cmdLoadAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdLoadAll.BackColor = System.Drawing.SystemColors.Control
        Me.cmdLoadAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdLoadAll.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdLoadAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdLoadAll.Location = New System.Drawing.Point(289, 3)
        Me.cmdLoadAll.Name = "cmdLoadAll"
        Me.cmdLoadAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdLoadAll.Size = New System.Drawing.Size(97, 27)
        Me.cmdLoadAll.TabIndex = 2
        Me.cmdLoadAll.Text = "Tout charger"
        Me.cmdLoadAll.UseVisualStyleBackColor = True
        '
        'cmdUnvalidateDay
        '
        Me.cmdUnvalidateDay.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdUnvalidateDay.BackColor = System.Drawing.SystemColors.Control
        Me.cmdUnvalidateDay.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdUnvalidateDay.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdUnvalidateDay.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdUnvalidateDay.Location = New System.Drawing.Point(392, 3)
        Me.cmdUnvalidateDay.Name = "cmdUnvalidateDay"
        Me.cmdUnvalidateDay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdUnvalidateDay.Size = New System.Drawing.Size(89, 27)
        Me.cmdUnvalidateDay.TabIndex = 3
        Me.cmdUnvalidateDay.Text = "Unvalidate"
        Me.cmdUnvalidateDay.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(700, 453)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(80, 27)
        Me.cmdClose.TabIndex = 4
        Me.cmdClose.Text = "&Annuler"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'lblMonthTitle
        '
        Me.lblMonthTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMonthTitle.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMonthTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblMonthTitle.Margin = New System.Windows.Forms.Padding(0)
        Me.lblMonthTitle.Name = "lblMonthTitle"
        Me.lblMonthTitle.Size = New System.Drawing.Size(576, 30)
        Me.lblMonthTitle.TabIndex = 0
        Me.lblMonthTitle.Text = "Label2"
        Me.lblMonthTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdValidateDay
        '
        Me.cmdValidateDay.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdValidateDay.BackColor = System.Drawing.SystemColors.Control
        Me.cmdValidateDay.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdValidateDay.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdValidateDay.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdValidateDay.Image = CType(resources.GetObject("cmdValidateDay.Image"), System.Drawing.Image)
        Me.cmdValidateDay.Location = New System.Drawing.Point(487, 3)
        Me.cmdValidateDay.Name = "cmdValidateDay"
        Me.cmdValidateDay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdValidateDay.Size = New System.Drawing.Size(80, 27)
        Me.cmdValidateDay.TabIndex = 1
        Me.cmdValidateDay.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdValidateDay.UseVisualStyleBackColor = True
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "blank.png")
        Me.ImageList1.Images.SetKeyName(1, "lock_ok.png")
        '
        'cmdValidateSeasonMonth
        '
        Me.cmdValidateSeasonMonth.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdValidateSeasonMonth.BackColor = System.Drawing.SystemColors.Control
        Me.cmdValidateSeasonMonth.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdValidateSeasonMonth.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdValidateSeasonMonth.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdValidateSeasonMonth.Image = CType(resources.GetObject("cmdValidateSeasonMonth.Image"), System.Drawing.Image)
        Me.cmdValidateSeasonMonth.Location = New System.Drawing.Point(108, 3)
        Me.cmdValidateSeasonMonth.Name = "cmdValidateSeasonMonth"
        Me.cmdValidateSeasonMonth.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdValidateSeasonMonth.Size = New System.Drawing.Size(80, 27)
        Me.cmdValidateSeasonMonth.TabIndex = 6
        Me.cmdValidateSeasonMonth.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdValidateSeasonMonth.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer1.Location = New System.Drawing.Point(6, 5)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.TableLayoutPanelTree)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.TableLayoutPanelContent)
        Me.SplitContainer1.Size = New System.Drawing.Size(781, 442)
        Me.SplitContainer1.SplitterDistance = 199
        Me.SplitContainer1.TabIndex = 7
        '
        'TableLayoutPanelTree
        '
        Me.TableLayoutPanelTree.ColumnCount = 1
        Me.TableLayoutPanelTree.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelTree.Controls.Add(Me.treeSeasonMonth, 0, 0)
        Me.TableLayoutPanelTree.Controls.Add(Me.FlowLayoutPanel1, 0, 1)
        Me.TableLayoutPanelTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelTree.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanelTree.Name = "TableLayoutPanelTree"
        Me.TableLayoutPanelTree.RowCount = 2
        Me.TableLayoutPanelTree.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelTree.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanelTree.Size = New System.Drawing.Size(197, 440)
        Me.TableLayoutPanelTree.TabIndex = 8
        '
        'treeSeasonMonth
        '
        Me.treeSeasonMonth.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.treeSeasonMonth.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treeSeasonMonth.FullRowSelect = True
        Me.treeSeasonMonth.HideSelection = False
        Me.treeSeasonMonth.ImageIndex = 0
        Me.treeSeasonMonth.ImageList = Me.ImageList1
        Me.treeSeasonMonth.Location = New System.Drawing.Point(0, 0)
        Me.treeSeasonMonth.Margin = New System.Windows.Forms.Padding(0)
        Me.treeSeasonMonth.Name = "treeSeasonMonth"
        Me.treeSeasonMonth.SelectedImageIndex = 0
        Me.treeSeasonMonth.ShowLines = False
        Me.treeSeasonMonth.ShowPlusMinus = False
        Me.treeSeasonMonth.Size = New System.Drawing.Size(197, 400)
        Me.treeSeasonMonth.TabIndex = 8
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.cmdValidateSeasonMonth)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(3, 403)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(191, 34)
        Me.FlowLayoutPanel1.TabIndex = 6
        '
        'TableLayoutPanelContent
        '
        Me.TableLayoutPanelContent.ColumnCount = 1
        Me.TableLayoutPanelContent.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelContent.Controls.Add(Me.lblMonthTitle, 0, 0)
        Me.TableLayoutPanelContent.Controls.Add(Me.fpCalendar, 0, 1)
        Me.TableLayoutPanelContent.Controls.Add(Me.FlowLayoutPanel2, 0, 2)
        Me.TableLayoutPanelContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelContent.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanelContent.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanelContent.Name = "TableLayoutPanelContent"
        Me.TableLayoutPanelContent.RowCount = 3
        Me.TableLayoutPanelContent.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanelContent.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelContent.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanelContent.Size = New System.Drawing.Size(576, 440)
        Me.TableLayoutPanelContent.TabIndex = 0
        '
        'FlowLayoutPanel2
        '
        Me.FlowLayoutPanel2.Controls.Add(Me.cmdValidateDay)
        Me.FlowLayoutPanel2.Controls.Add(Me.cmdUnvalidateDay)
        Me.FlowLayoutPanel2.Controls.Add(Me.cmdLoadAll)
        Me.FlowLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel2.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.FlowLayoutPanel2.Location = New System.Drawing.Point(3, 403)
        Me.FlowLayoutPanel2.Name = "FlowLayoutPanel2"
        Me.FlowLayoutPanel2.Size = New System.Drawing.Size(570, 34)
        Me.FlowLayoutPanel2.TabIndex = 1
        '
        'mdiLoading
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(793, 490)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.cmdClose)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MinimumSize = New System.Drawing.Size(809, 529)
        Me.Name = "mdiLoading"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Choix de la journée"
        CType(Me.fpCalendar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.TableLayoutPanelTree.ResumeLayout(False)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanelContent.ResumeLayout(False)
        Me.FlowLayoutPanel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
