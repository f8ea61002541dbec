<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class mdiStartBook
#Region "Windows Form Designer generated code "
	Private components As System.ComponentModel.IContainer
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(mdiStartBook))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CmdSaveTo = New System.Windows.Forms.Button
        Me.cmdSave = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.fraDate = New System.Windows.Forms.GroupBox
        Me.cmdPeriod = New System.Windows.Forms.Button
        Me.picSale = New System.Windows.Forms.PictureBox
        Me.mskDateDeb = New GXMask.GMask
        Me.mskDateEnd = New GXMask.GMask
        Me.lblEnd = New System.Windows.Forms.Label
        Me.lblDeb = New System.Windows.Forms.Label
        Me.cmdReport = New System.Windows.Forms.Button
        Me.fraLim = New System.Windows.Forms.GroupBox
        Me.List = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.cmdEdit = New System.Windows.Forms.Button
        Me.cmdNew = New System.Windows.Forms.Button
        Me.cmdDelete = New System.Windows.Forms.Button
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.fraDate.SuspendLayout()
        CType(Me.picSale, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mskDateDeb, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mskDateEnd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraLim.SuspendLayout()
        CType(Me.List, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'CmdSaveTo
        '
        Me.CmdSaveTo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdSaveTo.BackColor = System.Drawing.SystemColors.Control
        Me.CmdSaveTo.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdSaveTo.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdSaveTo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdSaveTo.Location = New System.Drawing.Point(507, 396)
        Me.CmdSaveTo.Name = "CmdSaveTo"
        Me.CmdSaveTo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdSaveTo.Size = New System.Drawing.Size(153, 27)
        Me.CmdSaveTo.TabIndex = 4
        Me.CmdSaveTo.Text = "CmdSaveTo"
        Me.CmdSaveTo.UseVisualStyleBackColor = True
        '
        'cmdSave
        '
        Me.cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSave.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSave.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSave.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSave.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSave.Location = New System.Drawing.Point(366, 396)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSave.Size = New System.Drawing.Size(135, 27)
        Me.cmdSave.TabIndex = 3
        Me.cmdSave.Text = "cmdSave"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(666, 396)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(80, 27)
        Me.cmdClose.TabIndex = 5
        Me.cmdClose.Text = "cmdClose"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'fraDate
        '
        Me.fraDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraDate.BackColor = System.Drawing.SystemColors.Control
        Me.fraDate.Controls.Add(Me.cmdPeriod)
        Me.fraDate.Controls.Add(Me.picSale)
        Me.fraDate.Controls.Add(Me.mskDateDeb)
        Me.fraDate.Controls.Add(Me.mskDateEnd)
        Me.fraDate.Controls.Add(Me.lblEnd)
        Me.fraDate.Controls.Add(Me.lblDeb)
        Me.fraDate.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraDate.Location = New System.Drawing.Point(8, 0)
        Me.fraDate.Name = "fraDate"
        Me.fraDate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraDate.Size = New System.Drawing.Size(738, 64)
        Me.fraDate.TabIndex = 0
        Me.fraDate.TabStop = False
        Me.fraDate.Text = "Dates d'application"
        Me.fraDate.UseCompatibleTextRendering = True
        '
        'cmdPeriod
        '
        Me.cmdPeriod.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPeriod.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPeriod.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPeriod.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPeriod.Image = CType(resources.GetObject("cmdPeriod.Image"), System.Drawing.Image)
        Me.cmdPeriod.Location = New System.Drawing.Point(14, 23)
        Me.cmdPeriod.Name = "cmdPeriod"
        Me.cmdPeriod.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPeriod.Size = New System.Drawing.Size(26, 26)
        Me.cmdPeriod.TabIndex = 0
        Me.cmdPeriod.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdPeriod.UseVisualStyleBackColor = True
        '
        'picSale
        '
        Me.picSale.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        Me.picSale.BackColor = System.Drawing.SystemColors.Control
        Me.picSale.Cursor = System.Windows.Forms.Cursors.Default
        Me.picSale.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picSale.ForeColor = System.Drawing.SystemColors.WindowText
        Me.picSale.Image = CType(resources.GetObject("picSale.Image"), System.Drawing.Image)
        Me.picSale.Location = New System.Drawing.Point(698, 20)
        Me.picSale.Name = "picSale"
        Me.picSale.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picSale.Size = New System.Drawing.Size(32, 32)
        Me.picSale.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picSale.TabIndex = 5
        Me.picSale.TabStop = False
        '
        'mskDateDeb
        '
        Me.mskDateDeb.BackColor = System.Drawing.SystemColors.Window
        Me.mskDateDeb.BorderStyle = CType(1, Short)
        Me.mskDateDeb.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mskDateDeb.FontBold = False
        Me.mskDateDeb.FontSize = CType(10, Short)
        Me.mskDateDeb.GEnabled = True
        Me.mskDateDeb.Location = New System.Drawing.Point(111, 25)
        Me.mskDateDeb.Mask = "##/##/####"
        Me.mskDateDeb.MaxLength = CType(0, Short)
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
        Me.mskDateEnd.BorderStyle = CType(1, Short)
        Me.mskDateEnd.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mskDateEnd.FontBold = False
        Me.mskDateEnd.FontSize = CType(10, Short)
        Me.mskDateEnd.GEnabled = True
        Me.mskDateEnd.Location = New System.Drawing.Point(278, 25)
        Me.mskDateEnd.Mask = "##/##/####"
        Me.mskDateEnd.MaxLength = CType(0, Short)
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
        Me.lblEnd.Location = New System.Drawing.Point(238, 28)
        Me.lblEnd.Name = "lblEnd"
        Me.lblEnd.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblEnd.Size = New System.Drawing.Size(34, 16)
        Me.lblEnd.TabIndex = 3
        Me.lblEnd.Text = "Fin :"
        '
        'lblDeb
        '
        Me.lblDeb.BackColor = System.Drawing.SystemColors.Control
        Me.lblDeb.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDeb.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDeb.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDeb.Location = New System.Drawing.Point(55, 28)
        Me.lblDeb.Name = "lblDeb"
        Me.lblDeb.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDeb.Size = New System.Drawing.Size(45, 17)
        Me.lblDeb.TabIndex = 1
        Me.lblDeb.Text = "Début :"
        '
        'cmdReport
        '
        Me.cmdReport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdReport.BackColor = System.Drawing.SystemColors.Control
        Me.cmdReport.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdReport.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdReport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdReport.Location = New System.Drawing.Point(280, 396)
        Me.cmdReport.Name = "cmdReport"
        Me.cmdReport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdReport.Size = New System.Drawing.Size(80, 27)
        Me.cmdReport.TabIndex = 2
        Me.cmdReport.Text = "cmdReport"
        Me.cmdReport.UseVisualStyleBackColor = True
        '
        'fraLim
        '
        Me.fraLim.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraLim.BackColor = System.Drawing.SystemColors.Control
        Me.fraLim.Controls.Add(Me.TableLayoutPanel1)
        Me.fraLim.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraLim.Location = New System.Drawing.Point(8, 73)
        Me.fraLim.Name = "fraLim"
        Me.fraLim.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraLim.Size = New System.Drawing.Size(738, 317)
        Me.fraLim.TabIndex = 1
        Me.fraLim.TabStop = False
        Me.fraLim.Text = "fraLim"
        Me.fraLim.UseCompatibleTextRendering = True
        '
        'List
        '
        Me.List.AllowColMove = False
        Me.List.AllowColSelect = False
        Me.List.AllowSort = False
        Me.List.AllowUpdate = False
        Me.List.CaptionHeight = 17
        Me.List.Dock = System.Windows.Forms.DockStyle.Fill
        Me.List.ExtendRightColumn = True
        Me.List.FetchRowStyles = True
        Me.List.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.List.GroupByCaption = "Drag a column header here to group by that column"
        Me.List.Images.Add(CType(resources.GetObject("List.Images"), System.Drawing.Image))
        Me.List.Location = New System.Drawing.Point(3, 3)
        Me.List.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.List.Name = "List"
        Me.List.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.List.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.List.PreviewInfo.ZoomFactor = 75.0R
        Me.List.PrintInfo.PageSettings = CType(resources.GetObject("List.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.List.RowHeight = 15
        Me.TableLayoutPanel1.SetRowSpan(Me.List, 3)
        Me.List.Size = New System.Drawing.Size(585, 274)
        Me.List.TabIndex = 0
        Me.List.Text = "C1TrueDBGrid1"
        Me.List.PropBag = resources.GetString("List.PropBag")
        '
        'cmdEdit
        '
        Me.cmdEdit.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdEdit.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEdit.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEdit.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEdit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEdit.Location = New System.Drawing.Point(594, 93)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEdit.Size = New System.Drawing.Size(119, 27)
        Me.cmdEdit.TabIndex = 1
        Me.cmdEdit.Text = "cmdEdit"
        Me.cmdEdit.UseVisualStyleBackColor = True
        '
        'cmdNew
        '
        Me.cmdNew.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.cmdNew.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNew.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdNew.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNew.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdNew.Location = New System.Drawing.Point(594, 126)
        Me.cmdNew.Name = "cmdNew"
        Me.cmdNew.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdNew.Size = New System.Drawing.Size(119, 27)
        Me.cmdNew.TabIndex = 2
        Me.cmdNew.Text = "cmdNew"
        Me.cmdNew.UseVisualStyleBackColor = True
        '
        'cmdDelete
        '
        Me.cmdDelete.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.cmdDelete.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDelete.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdDelete.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDelete.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDelete.Location = New System.Drawing.Point(594, 159)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdDelete.Size = New System.Drawing.Size(119, 27)
        Me.cmdDelete.TabIndex = 3
        Me.cmdDelete.Text = "cmdDelete"
        Me.cmdDelete.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 125.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.cmdEdit, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.List, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdNew, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdDelete, 1, 2)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(11, 27)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 33.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(716, 280)
        Me.TableLayoutPanel1.TabIndex = 4
        '
        'mdiStartBook
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 16)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(754, 432)
        Me.Controls.Add(Me.CmdSaveTo)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.fraDate)
        Me.Controls.Add(Me.cmdReport)
        Me.Controls.Add(Me.fraLim)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 24)
        Me.MinimumSize = New System.Drawing.Size(762, 466)
        Me.Name = "mdiStartBook"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "mdiStartBook"
        Me.fraDate.ResumeLayout(False)
        Me.fraDate.PerformLayout()
        CType(Me.picSale, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mskDateDeb, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mskDateEnd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraLim.ResumeLayout(False)
        CType(Me.List, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents CmdSaveTo As System.Windows.Forms.Button
    Public WithEvents cmdSave As System.Windows.Forms.Button
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Public WithEvents cmdPeriod As System.Windows.Forms.Button
    Public WithEvents picSale As System.Windows.Forms.PictureBox
    Public WithEvents mskDateDeb As GXMask.GMask
    Public WithEvents mskDateEnd As GXMask.GMask
    Public WithEvents lblEnd As System.Windows.Forms.Label
    Public WithEvents lblDeb As System.Windows.Forms.Label
    Public WithEvents fraDate As System.Windows.Forms.GroupBox
    Public WithEvents cmdReport As System.Windows.Forms.Button
    Public WithEvents cmdEdit As System.Windows.Forms.Button
    Public WithEvents cmdNew As System.Windows.Forms.Button
    Public WithEvents cmdDelete As System.Windows.Forms.Button
    Public WithEvents fraLim As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents List As C1.Win.C1TrueDBGrid.C1TrueDBGrid
#End Region 
End Class
