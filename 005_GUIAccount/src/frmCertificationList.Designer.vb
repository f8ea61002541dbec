<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCertificationList
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Public WithEvents gpBoxFilters As System.Windows.Forms.GroupBox
    Public WithEvents cmdPeriod As System.Windows.Forms.Button
    Public WithEvents picSale As System.Windows.Forms.PictureBox
    Public WithEvents mskDateDeb As GXMask.GMask
    Public WithEvents mskDateEnd As GXMask.GMask
    Public WithEvents lblEnd As System.Windows.Forms.Label
    Public WithEvents lblDeb As System.Windows.Forms.Label
    Public WithEvents cmdOpen As System.Windows.Forms.Button
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents ImageList As System.Windows.Forms.ImageList
    Friend WithEvents List As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents chkNotCertified As System.Windows.Forms.CheckBox
    Public WithEvents cmdPrint As System.Windows.Forms.Button
    Public WithEvents cmdList As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCertificationList))
        Me.gpBoxFilters = New System.Windows.Forms.GroupBox()
        Me.chkNotCertified = New System.Windows.Forms.CheckBox()
        Me.cmdList = New System.Windows.Forms.Button()
        Me.cmdPeriod = New System.Windows.Forms.Button()
        Me.picSale = New System.Windows.Forms.PictureBox()
        Me.mskDateDeb = New GXMask.GMask()
        Me.mskDateEnd = New GXMask.GMask()
        Me.lblEnd = New System.Windows.Forms.Label()
        Me.lblDeb = New System.Windows.Forms.Label()
        Me.cmdOpen = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.List = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.cmdPrint = New System.Windows.Forms.Button()
        Me.gpBoxFilters.SuspendLayout()
        CType(Me.picSale, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mskDateDeb, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mskDateEnd, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.List, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gpBoxFilters
        '
        Me.gpBoxFilters.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gpBoxFilters.BackColor = System.Drawing.SystemColors.Control
        Me.gpBoxFilters.Controls.Add(Me.chkNotCertified)
        Me.gpBoxFilters.Controls.Add(Me.cmdList)
        Me.gpBoxFilters.Controls.Add(Me.cmdPeriod)
        Me.gpBoxFilters.Controls.Add(Me.picSale)
        Me.gpBoxFilters.Controls.Add(Me.mskDateDeb)
        Me.gpBoxFilters.Controls.Add(Me.mskDateEnd)
        Me.gpBoxFilters.Controls.Add(Me.lblEnd)
        Me.gpBoxFilters.Controls.Add(Me.lblDeb)
        Me.gpBoxFilters.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gpBoxFilters.Location = New System.Drawing.Point(3, 2)
        Me.gpBoxFilters.Name = "gpBoxFilters"
        Me.gpBoxFilters.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.gpBoxFilters.Size = New System.Drawing.Size(661, 64)
        Me.gpBoxFilters.TabIndex = 0
        Me.gpBoxFilters.TabStop = False
        Me.gpBoxFilters.Text = "Critère de filtre"
        Me.gpBoxFilters.UseCompatibleTextRendering = True
        '
        'chkNotCertified
        '
        Me.chkNotCertified.AutoSize = True
        Me.chkNotCertified.Checked = True
        Me.chkNotCertified.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkNotCertified.Location = New System.Drawing.Point(377, 27)
        Me.chkNotCertified.Name = "chkNotCertified"
        Me.chkNotCertified.Size = New System.Drawing.Size(105, 20)
        Me.chkNotCertified.TabIndex = 5
        Me.chkNotCertified.Text = "Non certifiées"
        Me.chkNotCertified.UseVisualStyleBackColor = True
        '
        'cmdList
        '
        Me.cmdList.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdList.BackColor = System.Drawing.SystemColors.Control
        Me.cmdList.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdList.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdList.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdList.Location = New System.Drawing.Point(526, 22)
        Me.cmdList.Name = "cmdList"
        Me.cmdList.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdList.Size = New System.Drawing.Size(89, 27)
        Me.cmdList.TabIndex = 6
        Me.cmdList.Text = "Lister"
        Me.cmdList.UseVisualStyleBackColor = True
        '
        'cmdPeriod
        '
        Me.cmdPeriod.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPeriod.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPeriod.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPeriod.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPeriod.Image = CType(resources.GetObject("cmdPeriod.Image"), System.Drawing.Image)
        Me.cmdPeriod.Location = New System.Drawing.Point(13, 23)
        Me.cmdPeriod.Name = "cmdPeriod"
        Me.cmdPeriod.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPeriod.Size = New System.Drawing.Size(26, 26)
        Me.cmdPeriod.TabIndex = 0
        Me.cmdPeriod.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdPeriod.UseVisualStyleBackColor = True
        '
        'picSale
        '
        Me.picSale.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picSale.BackColor = System.Drawing.SystemColors.Control
        Me.picSale.Cursor = System.Windows.Forms.Cursors.Default
        Me.picSale.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picSale.ForeColor = System.Drawing.SystemColors.WindowText
        Me.picSale.Image = CType(resources.GetObject("picSale.Image"), System.Drawing.Image)
        Me.picSale.Location = New System.Drawing.Point(621, 20)
        Me.picSale.Name = "picSale"
        Me.picSale.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picSale.Size = New System.Drawing.Size(32, 32)
        Me.picSale.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picSale.TabIndex = 24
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
        Me.mskDateDeb.Location = New System.Drawing.Point(101, 25)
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
        Me.mskDateEnd.Location = New System.Drawing.Point(262, 25)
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
        Me.lblEnd.Location = New System.Drawing.Point(226, 28)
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
        Me.lblDeb.Location = New System.Drawing.Point(49, 28)
        Me.lblDeb.Name = "lblDeb"
        Me.lblDeb.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDeb.Size = New System.Drawing.Size(45, 17)
        Me.lblDeb.TabIndex = 1
        Me.lblDeb.Text = "Début :"
        '
        'cmdOpen
        '
        Me.cmdOpen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOpen.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOpen.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOpen.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOpen.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOpen.Location = New System.Drawing.Point(403, 309)
        Me.cmdOpen.Name = "cmdOpen"
        Me.cmdOpen.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOpen.Size = New System.Drawing.Size(80, 27)
        Me.cmdOpen.TabIndex = 2
        Me.cmdOpen.Text = "Ouvrir"
        Me.cmdOpen.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(575, 309)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(80, 27)
        Me.cmdClose.TabIndex = 4
        Me.cmdClose.Text = "Fermer"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'ImageList
        '
        Me.ImageList.ImageStream = CType(resources.GetObject("ImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList.Images.SetKeyName(0, "warning16x16.png")
        Me.ImageList.Images.SetKeyName(1, "check16x16.png")
        '
        'List
        '
        Me.List.AllowColMove = False
        Me.List.AllowColSelect = False
        Me.List.AllowFilter = False
        Me.List.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.IndividualRows
        Me.List.AllowSort = False
        Me.List.AllowUpdate = False
        Me.List.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.List.CaptionHeight = 17
        Me.List.ExtendRightColumn = True
        Me.List.FetchRowStyles = True
        Me.List.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.List.GroupByCaption = "Drag a column header here to group by that column"
        Me.List.Images.Add(CType(resources.GetObject("List.Images"), System.Drawing.Image))
        Me.List.Location = New System.Drawing.Point(3, 72)
        Me.List.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.List.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.List.Name = "List"
        Me.List.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.List.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.List.PreviewInfo.ZoomFactor = 75.0R
        Me.List.PrintInfo.PageSettings = CType(resources.GetObject("List.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.List.RowHeight = 15
        Me.List.Size = New System.Drawing.Size(661, 231)
        Me.List.TabIndex = 1
        Me.List.Text = "C1TrueDBGrid1"
        Me.List.PropBag = resources.GetString("List.PropBag")
        '
        'cmdPrint
        '
        Me.cmdPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPrint.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPrint.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPrint.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPrint.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPrint.Location = New System.Drawing.Point(489, 309)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPrint.Size = New System.Drawing.Size(80, 27)
        Me.cmdPrint.TabIndex = 3
        Me.cmdPrint.Text = "Imprimer"
        Me.cmdPrint.UseVisualStyleBackColor = True
        '
        'frmCertificationList
        '
        Me.AcceptButton = Me.cmdList
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(667, 348)
        Me.Controls.Add(Me.cmdPrint)
        Me.Controls.Add(Me.List)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdOpen)
        Me.Controls.Add(Me.gpBoxFilters)
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MinimumSize = New System.Drawing.Size(683, 387)
        Me.Name = "frmCertificationList"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmCertificationList"
        Me.gpBoxFilters.ResumeLayout(False)
        Me.gpBoxFilters.PerformLayout()
        CType(Me.picSale, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mskDateDeb, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mskDateEnd, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.List, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
