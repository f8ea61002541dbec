Partial Class mdiSkiBook
#Region "Windows Form Designer generated code "
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(mdiSkiBook))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.CmdSaveTo = New System.Windows.Forms.Button
        Me.picSale = New System.Windows.Forms.PictureBox
        Me.cmdSave = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.fraDate = New System.Windows.Forms.GroupBox
        Me.cmdPeriod = New System.Windows.Forms.Button
        Me.mskDateDeb = New GXMask.GMask
        Me.mskDateEnd = New GXMask.GMask
        Me.lblEnd = New System.Windows.Forms.Label
        Me.lblDeb = New System.Windows.Forms.Label
        Me.cmdReport = New System.Windows.Forms.Button
        Me.SSTab1 = New System.Windows.Forms.TabControl
        Me._SSTab1_TabPage0 = New System.Windows.Forms.TabPage
        Me.ChkAMPM = New System.Windows.Forms.CheckBox
        Me.frmUnit = New System.Windows.Forms.GroupBox
        Me.GComboAM = New GXCombo.GCombo
        Me.GComboPM = New GXCombo.GCombo
        Me.GComboSeason = New GXCombo.GCombo
        Me.lblSeason = New System.Windows.Forms.Label
        Me.lblPM = New System.Windows.Forms.Label
        Me.lblAM = New System.Windows.Forms.Label
        Me._SSTab1_TabPage1 = New System.Windows.Forms.TabPage
        Me.lstGrp2 = New GXEList.GEList
        Me.lstGrp1 = New GXEList.GEList
        Me._SSTab1_TabPage2 = New System.Windows.Forms.TabPage
        Me.List = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.cmdEdit = New System.Windows.Forms.Button
        Me.cmdNew = New System.Windows.Forms.Button
        Me.cmdDelete = New System.Windows.Forms.Button
        Me.lstExp = New GXCombo.GCombo
        Me.lblExp = New System.Windows.Forms.Label
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
        Me.Panel1 = New System.Windows.Forms.Panel
        CType(Me.picSale, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraDate.SuspendLayout()
        CType(Me.mskDateDeb, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mskDateEnd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SSTab1.SuspendLayout()
        Me._SSTab1_TabPage0.SuspendLayout()
        Me.frmUnit.SuspendLayout()
        CType(Me.GComboAM, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GComboPM, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GComboSeason, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._SSTab1_TabPage1.SuspendLayout()
        CType(Me.lstGrp2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lstGrp1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._SSTab1_TabPage2.SuspendLayout()
        CType(Me.List, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lstExp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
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
        Me.CmdSaveTo.Text = "Enregistrer sous"
        Me.CmdSaveTo.UseVisualStyleBackColor = True
        '
        'picSale
        '
        Me.picSale.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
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
        Me.picSale.TabIndex = 25
        Me.picSale.TabStop = False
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
        Me.cmdSave.Text = "Exécuter"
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
        Me.cmdClose.Text = "Fermer"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'fraDate
        '
        Me.fraDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraDate.BackColor = System.Drawing.SystemColors.Control
        Me.fraDate.Controls.Add(Me.cmdPeriod)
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
        Me.cmdPeriod.Location = New System.Drawing.Point(18, 23)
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
        Me.mskDateDeb.BorderStyle = CType(1, Short)
        Me.mskDateDeb.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mskDateDeb.FontBold = False
        Me.mskDateDeb.FontSize = CType(10, Short)
        Me.mskDateDeb.GEnabled = True
        Me.mskDateDeb.Location = New System.Drawing.Point(122, 25)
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
        Me.mskDateEnd.Location = New System.Drawing.Point(313, 25)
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
        Me.lblEnd.Location = New System.Drawing.Point(273, 28)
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
        Me.lblDeb.Location = New System.Drawing.Point(66, 28)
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
        Me.cmdReport.Text = "Exécuter"
        Me.cmdReport.UseVisualStyleBackColor = True
        '
        'SSTab1
        '
        Me.SSTab1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SSTab1.Controls.Add(Me._SSTab1_TabPage0)
        Me.SSTab1.Controls.Add(Me._SSTab1_TabPage1)
        Me.SSTab1.Controls.Add(Me._SSTab1_TabPage2)
        Me.SSTab1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SSTab1.ItemSize = New System.Drawing.Size(42, 18)
        Me.SSTab1.Location = New System.Drawing.Point(8, 73)
        Me.SSTab1.Name = "SSTab1"
        Me.SSTab1.SelectedIndex = 0
        Me.SSTab1.Size = New System.Drawing.Size(738, 317)
        Me.SSTab1.TabIndex = 1
        '
        '_SSTab1_TabPage0
        '
        Me._SSTab1_TabPage0.Controls.Add(Me.ChkAMPM)
        Me._SSTab1_TabPage0.Controls.Add(Me.frmUnit)
        Me._SSTab1_TabPage0.Location = New System.Drawing.Point(4, 22)
        Me._SSTab1_TabPage0.Name = "_SSTab1_TabPage0"
        Me._SSTab1_TabPage0.Size = New System.Drawing.Size(730, 291)
        Me._SSTab1_TabPage0.TabIndex = 0
        Me._SSTab1_TabPage0.Text = "UnitRef"
        '
        'ChkAMPM
        '
        Me.ChkAMPM.BackColor = System.Drawing.SystemColors.Control
        Me.ChkAMPM.Cursor = System.Windows.Forms.Cursors.Default
        Me.ChkAMPM.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkAMPM.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ChkAMPM.Location = New System.Drawing.Point(125, 33)
        Me.ChkAMPM.Name = "ChkAMPM"
        Me.ChkAMPM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkAMPM.Size = New System.Drawing.Size(249, 20)
        Me.ChkAMPM.TabIndex = 0
        Me.ChkAMPM.Text = "Matin/Après-midi"
        Me.ChkAMPM.UseVisualStyleBackColor = False
        '
        'frmUnit
        '
        Me.frmUnit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.frmUnit.BackColor = System.Drawing.SystemColors.Control
        Me.frmUnit.Controls.Add(Me.GComboAM)
        Me.frmUnit.Controls.Add(Me.GComboPM)
        Me.frmUnit.Controls.Add(Me.GComboSeason)
        Me.frmUnit.Controls.Add(Me.lblSeason)
        Me.frmUnit.Controls.Add(Me.lblPM)
        Me.frmUnit.Controls.Add(Me.lblAM)
        Me.frmUnit.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frmUnit.Location = New System.Drawing.Point(125, 61)
        Me.frmUnit.Name = "frmUnit"
        Me.frmUnit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmUnit.Size = New System.Drawing.Size(481, 153)
        Me.frmUnit.TabIndex = 1
        Me.frmUnit.TabStop = False
        Me.frmUnit.Text = "Unite d'usage"
        Me.frmUnit.UseCompatibleTextRendering = True
        '
        'GComboAM
        '
        Me.GComboAM.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GComboAM.BackColor = System.Drawing.SystemColors.Window
        Me.GComboAM.BoundColumn = Nothing
        Me.GComboAM.BoundText = ""
        Me.GComboAM.DSN = Nothing
        Me.GComboAM.FontSize = CType(10, Short)
        Me.GComboAM.GEnabled = True
        Me.GComboAM.ListField = Nothing
        Me.GComboAM.Location = New System.Drawing.Point(120, 32)
        Me.GComboAM.Mask = Nothing
        Me.GComboAM.MaxLength = CType(0, Short)
        Me.GComboAM.Name = "GComboAM"
        Me.GComboAM.SelectedIndex = -1
        Me.GComboAM.Size = New System.Drawing.Size(337, 24)
        Me.GComboAM.SQL = Nothing
        Me.GComboAM.TabIndex = 1
        Me.GComboAM.Tabul = True
        Me.GComboAM.TextProportion = 0.16
        Me.GComboAM.UpperLower = True
        Me.GComboAM.VisibleText = False
        '
        'GComboPM
        '
        Me.GComboPM.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GComboPM.BackColor = System.Drawing.SystemColors.Window
        Me.GComboPM.BoundColumn = Nothing
        Me.GComboPM.BoundText = ""
        Me.GComboPM.DSN = Nothing
        Me.GComboPM.FontSize = CType(10, Short)
        Me.GComboPM.GEnabled = True
        Me.GComboPM.ListField = Nothing
        Me.GComboPM.Location = New System.Drawing.Point(120, 72)
        Me.GComboPM.Mask = Nothing
        Me.GComboPM.MaxLength = CType(0, Short)
        Me.GComboPM.Name = "GComboPM"
        Me.GComboPM.SelectedIndex = -1
        Me.GComboPM.Size = New System.Drawing.Size(337, 24)
        Me.GComboPM.SQL = Nothing
        Me.GComboPM.TabIndex = 3
        Me.GComboPM.Tabul = True
        Me.GComboPM.TextProportion = 0.16
        Me.GComboPM.UpperLower = True
        Me.GComboPM.VisibleText = False
        '
        'GComboSeason
        '
        Me.GComboSeason.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GComboSeason.BackColor = System.Drawing.SystemColors.Window
        Me.GComboSeason.BoundColumn = Nothing
        Me.GComboSeason.BoundText = ""
        Me.GComboSeason.DSN = Nothing
        Me.GComboSeason.FontSize = CType(10, Short)
        Me.GComboSeason.GEnabled = True
        Me.GComboSeason.ListField = Nothing
        Me.GComboSeason.Location = New System.Drawing.Point(120, 112)
        Me.GComboSeason.Mask = Nothing
        Me.GComboSeason.MaxLength = CType(0, Short)
        Me.GComboSeason.Name = "GComboSeason"
        Me.GComboSeason.SelectedIndex = -1
        Me.GComboSeason.Size = New System.Drawing.Size(337, 24)
        Me.GComboSeason.SQL = Nothing
        Me.GComboSeason.TabIndex = 5
        Me.GComboSeason.Tabul = True
        Me.GComboSeason.TextProportion = 0.16
        Me.GComboSeason.UpperLower = True
        Me.GComboSeason.VisibleText = False
        '
        'lblSeason
        '
        Me.lblSeason.BackColor = System.Drawing.SystemColors.Control
        Me.lblSeason.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSeason.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeason.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSeason.Location = New System.Drawing.Point(16, 116)
        Me.lblSeason.Name = "lblSeason"
        Me.lblSeason.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSeason.Size = New System.Drawing.Size(97, 17)
        Me.lblSeason.TabIndex = 4
        Me.lblSeason.Text = "lblSeason"
        '
        'lblPM
        '
        Me.lblPM.BackColor = System.Drawing.SystemColors.Control
        Me.lblPM.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPM.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPM.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPM.Location = New System.Drawing.Point(16, 76)
        Me.lblPM.Name = "lblPM"
        Me.lblPM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPM.Size = New System.Drawing.Size(97, 17)
        Me.lblPM.TabIndex = 2
        Me.lblPM.Text = "Après-Midi :"
        '
        'lblAM
        '
        Me.lblAM.BackColor = System.Drawing.SystemColors.Control
        Me.lblAM.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAM.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAM.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAM.Location = New System.Drawing.Point(16, 36)
        Me.lblAM.Name = "lblAM"
        Me.lblAM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblAM.Size = New System.Drawing.Size(105, 17)
        Me.lblAM.TabIndex = 0
        Me.lblAM.Text = "Matin :"
        '
        '_SSTab1_TabPage1
        '
        Me._SSTab1_TabPage1.Controls.Add(Me.TableLayoutPanel1)
        Me._SSTab1_TabPage1.Location = New System.Drawing.Point(4, 22)
        Me._SSTab1_TabPage1.Name = "_SSTab1_TabPage1"
        Me._SSTab1_TabPage1.Size = New System.Drawing.Size(730, 291)
        Me._SSTab1_TabPage1.TabIndex = 1
        Me._SSTab1_TabPage1.Text = "Regroupement"
        '
        'lstGrp2
        '
        Me.lstGrp2.BoundText = ""
        Me.lstGrp2.DatabaseName = Nothing
        Me.lstGrp2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstGrp2.Domain = "0"
        Me.lstGrp2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstGrp2.FontSize = 10
        Me.lstGrp2.GEnabled = True
        Me.lstGrp2.Language = Nothing
        Me.lstGrp2.Location = New System.Drawing.Point(365, 3)
        Me.lstGrp2.Name = "lstGrp2"
        Me.lstGrp2.Size = New System.Drawing.Size(356, 276)
        Me.lstGrp2.Sorted = True
        Me.lstGrp2.TabIndex = 4
        '
        'lstGrp1
        '
        Me.lstGrp1.BoundText = ""
        Me.lstGrp1.DatabaseName = Nothing
        Me.lstGrp1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstGrp1.Domain = "0"
        Me.lstGrp1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstGrp1.FontSize = 10
        Me.lstGrp1.GEnabled = True
        Me.lstGrp1.Language = Nothing
        Me.lstGrp1.Location = New System.Drawing.Point(3, 3)
        Me.lstGrp1.Name = "lstGrp1"
        Me.lstGrp1.Size = New System.Drawing.Size(356, 276)
        Me.lstGrp1.Sorted = True
        Me.lstGrp1.TabIndex = 3
        '
        '_SSTab1_TabPage2
        '
        Me._SSTab1_TabPage2.Controls.Add(Me.TableLayoutPanel2)
        Me._SSTab1_TabPage2.Location = New System.Drawing.Point(4, 22)
        Me._SSTab1_TabPage2.Name = "_SSTab1_TabPage2"
        Me._SSTab1_TabPage2.Size = New System.Drawing.Size(730, 291)
        Me._SSTab1_TabPage2.TabIndex = 2
        Me._SSTab1_TabPage2.Text = "Sélection"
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
        Me.List.Location = New System.Drawing.Point(3, 38)
        Me.List.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.List.Name = "List"
        Me.List.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.List.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.List.PreviewInfo.ZoomFactor = 75
        Me.List.PrintInfo.PageSettings = CType(resources.GetObject("List.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.List.RowHeight = 15
        Me.TableLayoutPanel2.SetRowSpan(Me.List, 3)
        Me.List.Size = New System.Drawing.Size(593, 244)
        Me.List.TabIndex = 2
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
        Me.cmdEdit.Location = New System.Drawing.Point(602, 113)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEdit.Size = New System.Drawing.Size(119, 27)
        Me.cmdEdit.TabIndex = 3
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
        Me.cmdNew.Location = New System.Drawing.Point(602, 146)
        Me.cmdNew.Name = "cmdNew"
        Me.cmdNew.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdNew.Size = New System.Drawing.Size(119, 27)
        Me.cmdNew.TabIndex = 4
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
        Me.cmdDelete.Location = New System.Drawing.Point(602, 179)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdDelete.Size = New System.Drawing.Size(119, 27)
        Me.cmdDelete.TabIndex = 5
        Me.cmdDelete.Text = "cmdDelete"
        Me.cmdDelete.UseVisualStyleBackColor = True
        '
        'lstExp
        '
        Me.lstExp.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstExp.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lstExp.BoundColumn = Nothing
        Me.lstExp.BoundText = ""
        Me.lstExp.DSN = Nothing
        Me.lstExp.FontSize = CType(10, Short)
        Me.lstExp.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lstExp.GEnabled = True
        Me.lstExp.ListField = Nothing
        Me.lstExp.Location = New System.Drawing.Point(135, 3)
        Me.lstExp.Mask = Nothing
        Me.lstExp.MaxLength = CType(0, Short)
        Me.lstExp.Name = "lstExp"
        Me.lstExp.SelectedIndex = -1
        Me.lstExp.Size = New System.Drawing.Size(458, 24)
        Me.lstExp.SQL = Nothing
        Me.lstExp.TabIndex = 1
        Me.lstExp.Tabul = True
        Me.lstExp.TextProportion = 0.16
        Me.lstExp.UpperLower = True
        Me.lstExp.VisibleText = False
        '
        'lblExp
        '
        Me.lblExp.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblExp.AutoSize = True
        Me.lblExp.BackColor = System.Drawing.SystemColors.Control
        Me.lblExp.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblExp.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExp.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblExp.Location = New System.Drawing.Point(6, 7)
        Me.lblExp.Name = "lblExp"
        Me.lblExp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblExp.Size = New System.Drawing.Size(121, 16)
        Me.lblExp.TabIndex = 0
        Me.lblExp.Text = "Pour le compte de :"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.lstGrp1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lstGrp2, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 4)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(724, 282)
        Me.TableLayoutPanel1.TabIndex = 5
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 125.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.Panel1, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.List, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.cmdEdit, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.cmdDelete, 1, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.cmdNew, 1, 2)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 4
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 33.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(724, 285)
        Me.TableLayoutPanel2.TabIndex = 6
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lstExp)
        Me.Panel1.Controls.Add(Me.lblExp)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(593, 29)
        Me.Panel1.TabIndex = 0
        '
        'mdiSkiBook
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 16)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(754, 432)
        Me.Controls.Add(Me.CmdSaveTo)
        Me.Controls.Add(Me.picSale)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.fraDate)
        Me.Controls.Add(Me.cmdReport)
        Me.Controls.Add(Me.SSTab1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(2, 18)
        Me.MinimumSize = New System.Drawing.Size(762, 466)
        Me.Name = "mdiSkiBook"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "mdiSkiBook"
        CType(Me.picSale, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraDate.ResumeLayout(False)
        Me.fraDate.PerformLayout()
        CType(Me.mskDateDeb, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mskDateEnd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SSTab1.ResumeLayout(False)
        Me._SSTab1_TabPage0.ResumeLayout(False)
        Me.frmUnit.ResumeLayout(False)
        CType(Me.GComboAM, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GComboPM, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GComboSeason, System.ComponentModel.ISupportInitialize).EndInit()
        Me._SSTab1_TabPage1.ResumeLayout(False)
        CType(Me.lstGrp2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lstGrp1, System.ComponentModel.ISupportInitialize).EndInit()
        Me._SSTab1_TabPage2.ResumeLayout(False)
        CType(Me.List, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lstExp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents CmdSaveTo As System.Windows.Forms.Button
    Public WithEvents picSale As System.Windows.Forms.PictureBox
    Public WithEvents cmdSave As System.Windows.Forms.Button
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Public WithEvents cmdPeriod As System.Windows.Forms.Button
    Public WithEvents mskDateDeb As GXMask.GMask
    Public WithEvents mskDateEnd As GXMask.GMask
    Public WithEvents lblEnd As System.Windows.Forms.Label
    Public WithEvents lblDeb As System.Windows.Forms.Label
    Public WithEvents fraDate As System.Windows.Forms.GroupBox
    Public WithEvents cmdReport As System.Windows.Forms.Button
    Public WithEvents ChkAMPM As System.Windows.Forms.CheckBox
    Public WithEvents GComboAM As GXCombo.GCombo
    Public WithEvents GComboPM As GXCombo.GCombo
    Public WithEvents GComboSeason As GXCombo.GCombo
    Public WithEvents lblSeason As System.Windows.Forms.Label
    Public WithEvents lblPM As System.Windows.Forms.Label
    Public WithEvents lblAM As System.Windows.Forms.Label
    Public WithEvents frmUnit As System.Windows.Forms.GroupBox
    Public WithEvents _SSTab1_TabPage0 As System.Windows.Forms.TabPage
    Public WithEvents _SSTab1_TabPage1 As System.Windows.Forms.TabPage
    Public WithEvents cmdEdit As System.Windows.Forms.Button
    Public WithEvents cmdNew As System.Windows.Forms.Button
    Public WithEvents cmdDelete As System.Windows.Forms.Button
    Public WithEvents lstExp As GXCombo.GCombo
    Public WithEvents lblExp As System.Windows.Forms.Label
    Public WithEvents _SSTab1_TabPage2 As System.Windows.Forms.TabPage
    Public WithEvents SSTab1 As System.Windows.Forms.TabControl
    Public WithEvents lstGrp2 As GXEList.GEList
    Public WithEvents lstGrp1 As GXEList.GEList
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents List As C1.Win.C1TrueDBGrid.C1TrueDBGrid
End Class 'mdiSkiBook
