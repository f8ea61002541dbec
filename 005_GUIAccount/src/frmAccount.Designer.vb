Partial Class frmAccount
#Region "Windows Form Designer generated code "
	Public ToolTip1 As System.Windows.Forms.ToolTip
    Private components As System.ComponentModel.IContainer
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAccount))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tmrDongle = New System.Windows.Forms.Timer(Me.components)
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.mnuAccount = New System.Windows.Forms.MenuItem()
        Me.mnuLoading = New System.Windows.Forms.MenuItem()
        Me.mnuCertification = New System.Windows.Forms.MenuItem()
        Me.mnuS5 = New System.Windows.Forms.MenuItem()
        Me.mnuConfig = New System.Windows.Forms.MenuItem()
        Me.mnuS = New System.Windows.Forms.MenuItem()
        Me.mnuExit = New System.Windows.Forms.MenuItem()
        Me.mnuReport = New System.Windows.Forms.MenuItem()
        Me.mnuSaleBook = New System.Windows.Forms.MenuItem()
        Me.mnuSaleBookNew = New System.Windows.Forms.MenuItem()
        Me.mnuModelSaleBook = New System.Windows.Forms.MenuItem()
        Me.mnuVATBook = New System.Windows.Forms.MenuItem()
        Me.mnuVATBookNew = New System.Windows.Forms.MenuItem()
        Me.mnuModelVATBook = New System.Windows.Forms.MenuItem()
        Me.mnuS1 = New System.Windows.Forms.MenuItem()
        Me.mnuTermBook = New System.Windows.Forms.MenuItem()
        Me.mnuTermBookNew = New System.Windows.Forms.MenuItem()
        Me.mnuModelTermBook = New System.Windows.Forms.MenuItem()
        Me.mnuCancel = New System.Windows.Forms.MenuItem()
        Me.mnuCancelNew = New System.Windows.Forms.MenuItem()
        Me.mnuModelCancel = New System.Windows.Forms.MenuItem()
        Me.mnuFree = New System.Windows.Forms.MenuItem()
        Me.mnuFreeNew = New System.Windows.Forms.MenuItem()
        Me.mnuModelFree = New System.Windows.Forms.MenuItem()
        Me.mnuS3 = New System.Windows.Forms.MenuItem()
        Me.mnuPayment = New System.Windows.Forms.MenuItem()
        Me.mnuPaymentNew = New System.Windows.Forms.MenuItem()
        Me.mnuModelPayment = New System.Windows.Forms.MenuItem()
        Me.mnuTermPayment = New System.Windows.Forms.MenuItem()
        Me.mnuTermPaymentNew = New System.Windows.Forms.MenuItem()
        Me.mnuModelTermPayment = New System.Windows.Forms.MenuItem()
        Me.mnuStatReport = New System.Windows.Forms.MenuItem()
        Me.mnuMoreInfoBook = New System.Windows.Forms.MenuItem()
        Me.mnuMoreInfoBookNew = New System.Windows.Forms.MenuItem()
        Me.mnuModelMoreInfoBook = New System.Windows.Forms.MenuItem()
        Me.mnuSeparator = New System.Windows.Forms.MenuItem()
        Me.mnuUpdateMoreInfo = New System.Windows.Forms.MenuItem()
        Me.mnuMIPaymentBook = New System.Windows.Forms.MenuItem()
        Me.mnuMIPaymentBookNew = New System.Windows.Forms.MenuItem()
        Me.mnuModelMIPaymentBook = New System.Windows.Forms.MenuItem()
        Me.mnuS6 = New System.Windows.Forms.MenuItem()
        Me.mnuRefUnitBook = New System.Windows.Forms.MenuItem()
        Me.mnuRefUnitBookNew = New System.Windows.Forms.MenuItem()
        Me.mnuModelRefUnitBook = New System.Windows.Forms.MenuItem()
        Me.mnuSkiBook = New System.Windows.Forms.MenuItem()
        Me.mnuSkiBookNew = New System.Windows.Forms.MenuItem()
        Me.mnuModelSkiBook = New System.Windows.Forms.MenuItem()
        Me.mnuCrowdsBook = New System.Windows.Forms.MenuItem()
        Me.mnuCrowdsBookNew = New System.Windows.Forms.MenuItem()
        Me.mnuModelCrowdsBook = New System.Windows.Forms.MenuItem()
        Me.mnuControl = New System.Windows.Forms.MenuItem()
        Me.mnuStockReport = New System.Windows.Forms.MenuItem()
        Me.mnuStockControlBook = New System.Windows.Forms.MenuItem()
        Me.mnuStockControlNew = New System.Windows.Forms.MenuItem()
        Me.mnuModelStockControl = New System.Windows.Forms.MenuItem()
        Me.mnuStockStateBook = New System.Windows.Forms.MenuItem()
        Me.mnuGlobalStockState = New System.Windows.Forms.MenuItem()
        Me.mnuModelStockState = New System.Windows.Forms.MenuItem()
        Me.mnuDeskStockState = New System.Windows.Forms.MenuItem()
        Me.mnuStockOnDesk = New System.Windows.Forms.MenuItem()
        Me.mnuSendOnDesk = New System.Windows.Forms.MenuItem()
        Me.mnuPrintedOnDesk = New System.Windows.Forms.MenuItem()
        Me.mnuCheckS1 = New System.Windows.Forms.MenuItem()
        Me.mnuStartCashList = New System.Windows.Forms.MenuItem()
        Me.mnuStartCashNew = New System.Windows.Forms.MenuItem()
        Me.mnuStartCashModel = New System.Windows.Forms.MenuItem()
        Me.mnuSep = New System.Windows.Forms.MenuItem()
        Me.mnuCheckTicketNumber = New System.Windows.Forms.MenuItem()
        Me.mnuSep2 = New System.Windows.Forms.MenuItem()
        Me.mnuSaleCancel = New System.Windows.Forms.MenuItem()
        Me.mnuSaleCancelNew = New System.Windows.Forms.MenuItem()
        Me.mnuModelSaleCancel = New System.Windows.Forms.MenuItem()
        Me.mnuSeparate = New System.Windows.Forms.MenuItem()
        Me.mnuRecycledKeycard = New System.Windows.Forms.MenuItem()
        Me.mnuRecycledKeycardNew = New System.Windows.Forms.MenuItem()
        Me.mnuRecycledKeycardModel = New System.Windows.Forms.MenuItem()
        Me.mnuSep5 = New System.Windows.Forms.MenuItem()
        Me.mnuAnomalies = New System.Windows.Forms.MenuItem()
        Me.mnuAnomaliesNew = New System.Windows.Forms.MenuItem()
        Me.mnuAnomaliesModel = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.mnuDTACheck = New System.Windows.Forms.MenuItem()
        Me.mnuCard = New System.Windows.Forms.MenuItem()
        Me.mnuCmq = New System.Windows.Forms.MenuItem()
        Me.mnuCmqNew = New System.Windows.Forms.MenuItem()
        Me.mnuModelCmq = New System.Windows.Forms.MenuItem()
        Me.mnuClub = New System.Windows.Forms.MenuItem()
        Me.mnuClubNew = New System.Windows.Forms.MenuItem()
        Me.mnuModelClub = New System.Windows.Forms.MenuItem()
        Me.mnuAction = New System.Windows.Forms.MenuItem()
        Me.mnuActionNew = New System.Windows.Forms.MenuItem()
        Me.mnuModelAction = New System.Windows.Forms.MenuItem()
        Me.mnuTempo = New System.Windows.Forms.MenuItem()
        Me.mnuTempoNew = New System.Windows.Forms.MenuItem()
        Me.mnuModelTempo = New System.Windows.Forms.MenuItem()
        Me.mnuTempoSep = New System.Windows.Forms.MenuItem()
        Me.mnuTempoDoublon = New System.Windows.Forms.MenuItem()
        Me.mnuHobbies = New System.Windows.Forms.MenuItem()
        Me.mnuHobbiesNew = New System.Windows.Forms.MenuItem()
        Me.mnuModelHobbies = New System.Windows.Forms.MenuItem()
        Me.mnuWindow = New System.Windows.Forms.MenuItem()
        Me.mnuWindowCascade = New System.Windows.Forms.MenuItem()
        Me.mnuWindowS1 = New System.Windows.Forms.MenuItem()
        Me.mnuWindowCloseAll = New System.Windows.Forms.MenuItem()
        Me.mnuHelp = New System.Windows.Forms.MenuItem()
        Me.mnuHelpSom = New System.Windows.Forms.MenuItem()
        Me.s10 = New System.Windows.Forms.MenuItem()
        Me.mnuAbout = New System.Windows.Forms.MenuItem()
        Me.mnuTest = New System.Windows.Forms.MenuItem()
        Me.StatBar = New System.Windows.Forms.StatusBar()
        Me.MyToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButtonLoadUnload = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButtonSaleBook = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonTermBook = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButtonPaymentList = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButtonMoreInfoBook = New System.Windows.Forms.ToolStripButton()
        Me.mnuSupressMoreInfo = New System.Windows.Forms.MenuItem()
        Me.MyToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'tmrDongle
        '
        Me.tmrDongle.Enabled = True
        Me.tmrDongle.Interval = 1000
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuAccount, Me.mnuReport, Me.mnuStatReport, Me.mnuControl, Me.mnuCard, Me.mnuWindow, Me.mnuHelp, Me.mnuTest})
        '
        'mnuAccount
        '
        Me.mnuAccount.Index = 0
        Me.mnuAccount.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuLoading, Me.mnuCertification, Me.mnuS5, Me.mnuConfig, Me.mnuS, Me.mnuExit})
        Me.mnuAccount.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuAccount.Text = "&Données comptables"
        '
        'mnuLoading
        '
        Me.mnuLoading.Index = 0
        Me.mnuLoading.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuLoading.Text = "&Chargement / Déchargement"
        '
        'mnuCertification
        '
        Me.mnuCertification.Index = 1
        Me.mnuCertification.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuCertification.Text = "Co&ntrôle des certifications"
        '
        'mnuS5
        '
        Me.mnuS5.Index = 2
        Me.mnuS5.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuS5.Text = "-"
        '
        'mnuConfig
        '
        Me.mnuConfig.Index = 3
        Me.mnuConfig.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuConfig.Text = "C&onfiguration"
        '
        'mnuS
        '
        Me.mnuS.Index = 4
        Me.mnuS.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuS.Text = "-"
        '
        'mnuExit
        '
        Me.mnuExit.Index = 5
        Me.mnuExit.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuExit.Text = "&Quitter"
        '
        'mnuReport
        '
        Me.mnuReport.Index = 1
        Me.mnuReport.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuSaleBook, Me.mnuVATBook, Me.mnuS1, Me.mnuTermBook, Me.mnuCancel, Me.mnuFree, Me.mnuS3, Me.mnuPayment, Me.mnuTermPayment})
        Me.mnuReport.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuReport.Text = "&Etats"
        '
        'mnuSaleBook
        '
        Me.mnuSaleBook.Index = 0
        Me.mnuSaleBook.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuSaleBookNew, Me.mnuModelSaleBook})
        Me.mnuSaleBook.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuSaleBook.Text = "Journal des ventes"
        '
        'mnuSaleBookNew
        '
        Me.mnuSaleBookNew.Index = 0
        Me.mnuSaleBookNew.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuSaleBookNew.Text = "Ouvrir"
        '
        'mnuModelSaleBook
        '
        Me.mnuModelSaleBook.Index = 1
        Me.mnuModelSaleBook.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuModelSaleBook.Text = "A partir d'un modèle ..."
        '
        'mnuVATBook
        '
        Me.mnuVATBook.Index = 1
        Me.mnuVATBook.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuVATBookNew, Me.mnuModelVATBook})
        Me.mnuVATBook.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuVATBook.Text = "Journal de TVA"
        '
        'mnuVATBookNew
        '
        Me.mnuVATBookNew.Index = 0
        Me.mnuVATBookNew.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuVATBookNew.Text = "Nouveau"
        '
        'mnuModelVATBook
        '
        Me.mnuModelVATBook.Index = 1
        Me.mnuModelVATBook.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuModelVATBook.Text = "A partir d'un modèle"
        '
        'mnuS1
        '
        Me.mnuS1.Index = 2
        Me.mnuS1.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuS1.Text = "-"
        '
        'mnuTermBook
        '
        Me.mnuTermBook.Index = 3
        Me.mnuTermBook.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuTermBookNew, Me.mnuModelTermBook})
        Me.mnuTermBook.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuTermBook.Text = "Journal des clients en compte"
        '
        'mnuTermBookNew
        '
        Me.mnuTermBookNew.Index = 0
        Me.mnuTermBookNew.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuTermBookNew.Text = "Nouveau"
        '
        'mnuModelTermBook
        '
        Me.mnuModelTermBook.Index = 1
        Me.mnuModelTermBook.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuModelTermBook.Text = "A partir d'un modèle"
        '
        'mnuCancel
        '
        Me.mnuCancel.Index = 4
        Me.mnuCancel.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuCancelNew, Me.mnuModelCancel})
        Me.mnuCancel.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuCancel.Text = "Journal des annulés"
        '
        'mnuCancelNew
        '
        Me.mnuCancelNew.Index = 0
        Me.mnuCancelNew.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuCancelNew.Text = "Nouveau"
        '
        'mnuModelCancel
        '
        Me.mnuModelCancel.Index = 1
        Me.mnuModelCancel.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuModelCancel.Text = "à partir d'un modèle ..."
        '
        'mnuFree
        '
        Me.mnuFree.Index = 5
        Me.mnuFree.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFreeNew, Me.mnuModelFree})
        Me.mnuFree.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuFree.Text = "Journal des gratuits"
        '
        'mnuFreeNew
        '
        Me.mnuFreeNew.Index = 0
        Me.mnuFreeNew.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuFreeNew.Text = "Nouveau"
        '
        'mnuModelFree
        '
        Me.mnuModelFree.Index = 1
        Me.mnuModelFree.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuModelFree.Text = "à partir d'un modèle"
        '
        'mnuS3
        '
        Me.mnuS3.Index = 6
        Me.mnuS3.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuS3.Text = "-"
        '
        'mnuPayment
        '
        Me.mnuPayment.Index = 7
        Me.mnuPayment.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuPaymentNew, Me.mnuModelPayment})
        Me.mnuPayment.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuPayment.Text = "Borderaux des réglements"
        '
        'mnuPaymentNew
        '
        Me.mnuPaymentNew.Index = 0
        Me.mnuPaymentNew.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuPaymentNew.Text = "Nouveau"
        '
        'mnuModelPayment
        '
        Me.mnuModelPayment.Index = 1
        Me.mnuModelPayment.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuModelPayment.Text = "A partir d'un modèle"
        '
        'mnuTermPayment
        '
        Me.mnuTermPayment.Index = 8
        Me.mnuTermPayment.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuTermPaymentNew, Me.mnuModelTermPayment})
        Me.mnuTermPayment.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuTermPayment.Text = "Bordereaux des règlements à terme"
        '
        'mnuTermPaymentNew
        '
        Me.mnuTermPaymentNew.Index = 0
        Me.mnuTermPaymentNew.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuTermPaymentNew.Text = "Nouveau"
        '
        'mnuModelTermPayment
        '
        Me.mnuModelTermPayment.Index = 1
        Me.mnuModelTermPayment.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuModelTermPayment.Text = "A partir d'un modèle"
        '
        'mnuStatReport
        '
        Me.mnuStatReport.Index = 2
        Me.mnuStatReport.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuMoreInfoBook, Me.mnuMIPaymentBook, Me.mnuS6, Me.mnuRefUnitBook, Me.mnuSkiBook, Me.mnuCrowdsBook})
        Me.mnuStatReport.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuStatReport.Text = "Stat"
        '
        'mnuMoreInfoBook
        '
        Me.mnuMoreInfoBook.Index = 0
        Me.mnuMoreInfoBook.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuMoreInfoBookNew, Me.mnuModelMoreInfoBook, Me.mnuSeparator, Me.mnuUpdateMoreInfo, Me.mnuSupressMoreInfo})
        Me.mnuMoreInfoBook.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuMoreInfoBook.Text = "Achats par info complémentaire"
        '
        'mnuMoreInfoBookNew
        '
        Me.mnuMoreInfoBookNew.Index = 0
        Me.mnuMoreInfoBookNew.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuMoreInfoBookNew.Text = "Nouveau"
        '
        'mnuModelMoreInfoBook
        '
        Me.mnuModelMoreInfoBook.Index = 1
        Me.mnuModelMoreInfoBook.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuModelMoreInfoBook.Text = "A partir d'un modèle"
        '
        'mnuSeparator
        '
        Me.mnuSeparator.Index = 2
        Me.mnuSeparator.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuSeparator.Text = "-"
        '
        'mnuUpdateMoreInfo
        '
        Me.mnuUpdateMoreInfo.Index = 3
        Me.mnuUpdateMoreInfo.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuUpdateMoreInfo.Text = "Mise à jour"
        '
        'mnuMIPaymentBook
        '
        Me.mnuMIPaymentBook.Index = 1
        Me.mnuMIPaymentBook.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuMIPaymentBookNew, Me.mnuModelMIPaymentBook})
        Me.mnuMIPaymentBook.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuMIPaymentBook.Text = "Info complémentaires sur règlement"
        '
        'mnuMIPaymentBookNew
        '
        Me.mnuMIPaymentBookNew.Index = 0
        Me.mnuMIPaymentBookNew.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuMIPaymentBookNew.Text = "Nouveau"
        '
        'mnuModelMIPaymentBook
        '
        Me.mnuModelMIPaymentBook.Index = 1
        Me.mnuModelMIPaymentBook.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuModelMIPaymentBook.Text = "A partir d'un modèle"
        '
        'mnuS6
        '
        Me.mnuS6.Index = 2
        Me.mnuS6.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuS6.Text = "-"
        '
        'mnuRefUnitBook
        '
        Me.mnuRefUnitBook.Index = 3
        Me.mnuRefUnitBook.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuRefUnitBookNew, Me.mnuModelRefUnitBook})
        Me.mnuRefUnitBook.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuRefUnitBook.Text = "Temps consommé"
        '
        'mnuRefUnitBookNew
        '
        Me.mnuRefUnitBookNew.Index = 0
        Me.mnuRefUnitBookNew.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuRefUnitBookNew.Text = "Nouveau"
        '
        'mnuModelRefUnitBook
        '
        Me.mnuModelRefUnitBook.Index = 1
        Me.mnuModelRefUnitBook.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuModelRefUnitBook.Text = "A partir d'un modèle"
        '
        'mnuSkiBook
        '
        Me.mnuSkiBook.Index = 4
        Me.mnuSkiBook.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuSkiBookNew, Me.mnuModelSkiBook})
        Me.mnuSkiBook.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuSkiBook.Text = "&Fréquentation"
        '
        'mnuSkiBookNew
        '
        Me.mnuSkiBookNew.Index = 0
        Me.mnuSkiBookNew.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuSkiBookNew.Text = "Nouveau"
        '
        'mnuModelSkiBook
        '
        Me.mnuModelSkiBook.Index = 1
        Me.mnuModelSkiBook.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuModelSkiBook.Text = "A partir d'un modèle"
        '
        'mnuCrowdsBook
        '
        Me.mnuCrowdsBook.Index = 5
        Me.mnuCrowdsBook.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuCrowdsBookNew, Me.mnuModelCrowdsBook})
        Me.mnuCrowdsBook.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuCrowdsBook.Text = "&Affluence"
        '
        'mnuCrowdsBookNew
        '
        Me.mnuCrowdsBookNew.Index = 0
        Me.mnuCrowdsBookNew.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuCrowdsBookNew.Text = "Nouveau"
        '
        'mnuModelCrowdsBook
        '
        Me.mnuModelCrowdsBook.Index = 1
        Me.mnuModelCrowdsBook.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuModelCrowdsBook.Text = "A partir d'un modèle"
        '
        'mnuControl
        '
        Me.mnuControl.Index = 3
        Me.mnuControl.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuStockReport, Me.mnuCheckS1, Me.mnuStartCashList, Me.mnuSep, Me.mnuCheckTicketNumber, Me.mnuSep2, Me.mnuSaleCancel, Me.mnuSeparate, Me.mnuRecycledKeycard, Me.mnuSep5, Me.mnuAnomalies, Me.MenuItem2, Me.mnuDTACheck})
        Me.mnuControl.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuControl.Text = "Control"
        '
        'mnuStockReport
        '
        Me.mnuStockReport.Index = 0
        Me.mnuStockReport.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuStockControlBook, Me.mnuStockStateBook, Me.mnuStockOnDesk})
        Me.mnuStockReport.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuStockReport.Text = "Stock"
        '
        'mnuStockControlBook
        '
        Me.mnuStockControlBook.Index = 0
        Me.mnuStockControlBook.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuStockControlNew, Me.mnuModelStockControl})
        Me.mnuStockControlBook.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuStockControlBook.Text = "StockControl"
        '
        'mnuStockControlNew
        '
        Me.mnuStockControlNew.Index = 0
        Me.mnuStockControlNew.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuStockControlNew.Text = "Nouveau"
        '
        'mnuModelStockControl
        '
        Me.mnuModelStockControl.Index = 1
        Me.mnuModelStockControl.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuModelStockControl.Text = "A partir d'un modèle"
        '
        'mnuStockStateBook
        '
        Me.mnuStockStateBook.Index = 1
        Me.mnuStockStateBook.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuGlobalStockState, Me.mnuModelStockState, Me.mnuDeskStockState})
        Me.mnuStockStateBook.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuStockStateBook.Text = "StockState"
        '
        'mnuGlobalStockState
        '
        Me.mnuGlobalStockState.Index = 0
        Me.mnuGlobalStockState.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuGlobalStockState.Text = "Global"
        '
        'mnuModelStockState
        '
        Me.mnuModelStockState.Index = 1
        Me.mnuModelStockState.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuModelStockState.Text = "Model"
        '
        'mnuDeskStockState
        '
        Me.mnuDeskStockState.Index = 2
        Me.mnuDeskStockState.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuDeskStockState.Text = "Desk"
        '
        'mnuStockOnDesk
        '
        Me.mnuStockOnDesk.Index = 2
        Me.mnuStockOnDesk.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuSendOnDesk, Me.mnuPrintedOnDesk})
        Me.mnuStockOnDesk.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuStockOnDesk.Text = "OnDesk"
        '
        'mnuSendOnDesk
        '
        Me.mnuSendOnDesk.Index = 0
        Me.mnuSendOnDesk.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuSendOnDesk.Text = "Send"
        '
        'mnuPrintedOnDesk
        '
        Me.mnuPrintedOnDesk.Index = 1
        Me.mnuPrintedOnDesk.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuPrintedOnDesk.Text = "Printed"
        '
        'mnuCheckS1
        '
        Me.mnuCheckS1.Index = 1
        Me.mnuCheckS1.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuCheckS1.Text = "-"
        '
        'mnuStartCashList
        '
        Me.mnuStartCashList.Index = 2
        Me.mnuStartCashList.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuStartCashNew, Me.mnuStartCashModel})
        Me.mnuStartCashList.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuStartCashList.Text = "Bordereaux de fond de caisse"
        '
        'mnuStartCashNew
        '
        Me.mnuStartCashNew.Index = 0
        Me.mnuStartCashNew.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuStartCashNew.Text = "Nouveau"
        '
        'mnuStartCashModel
        '
        Me.mnuStartCashModel.Index = 1
        Me.mnuStartCashModel.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuStartCashModel.Text = "A partir d'un modèle"
        '
        'mnuSep
        '
        Me.mnuSep.Index = 3
        Me.mnuSep.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuSep.Text = "-"
        '
        'mnuCheckTicketNumber
        '
        Me.mnuCheckTicketNumber.Index = 4
        Me.mnuCheckTicketNumber.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuCheckTicketNumber.Text = "Contrôle numéro de titre"
        '
        'mnuSep2
        '
        Me.mnuSep2.Index = 5
        Me.mnuSep2.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuSep2.Text = "-"
        '
        'mnuSaleCancel
        '
        Me.mnuSaleCancel.Index = 6
        Me.mnuSaleCancel.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuSaleCancelNew, Me.mnuModelSaleCancel})
        Me.mnuSaleCancel.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuSaleCancel.Text = "Rapprochement Vente/Annulation"
        '
        'mnuSaleCancelNew
        '
        Me.mnuSaleCancelNew.Index = 0
        Me.mnuSaleCancelNew.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuSaleCancelNew.Text = "Nouveau"
        '
        'mnuModelSaleCancel
        '
        Me.mnuModelSaleCancel.Index = 1
        Me.mnuModelSaleCancel.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuModelSaleCancel.Text = "A partir d'un modèle"
        '
        'mnuSeparate
        '
        Me.mnuSeparate.Index = 7
        Me.mnuSeparate.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuSeparate.Text = "-"
        '
        'mnuRecycledKeycard
        '
        Me.mnuRecycledKeycard.Index = 8
        Me.mnuRecycledKeycard.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuRecycledKeycardNew, Me.mnuRecycledKeycardModel})
        Me.mnuRecycledKeycard.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuRecycledKeycard.Text = "Journal des keycards recyclées"
        '
        'mnuRecycledKeycardNew
        '
        Me.mnuRecycledKeycardNew.Index = 0
        Me.mnuRecycledKeycardNew.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuRecycledKeycardNew.Text = "Nouveau"
        '
        'mnuRecycledKeycardModel
        '
        Me.mnuRecycledKeycardModel.Index = 1
        Me.mnuRecycledKeycardModel.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuRecycledKeycardModel.Text = "A partir d'un modèle"
        '
        'mnuSep5
        '
        Me.mnuSep5.Index = 9
        Me.mnuSep5.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuSep5.Text = "-"
        '
        'mnuAnomalies
        '
        Me.mnuAnomalies.Index = 10
        Me.mnuAnomalies.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuAnomaliesNew, Me.mnuAnomaliesModel})
        Me.mnuAnomalies.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuAnomalies.Text = "Journal des anomalies"
        '
        'mnuAnomaliesNew
        '
        Me.mnuAnomaliesNew.Index = 0
        Me.mnuAnomaliesNew.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuAnomaliesNew.Text = "Nouveau"
        '
        'mnuAnomaliesModel
        '
        Me.mnuAnomaliesModel.Index = 1
        Me.mnuAnomaliesModel.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuAnomaliesModel.Text = "A partir d'un modèle"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 11
        Me.MenuItem2.Text = "-"
        '
        'mnuDTACheck
        '
        Me.mnuDTACheck.Index = 12
        Me.mnuDTACheck.Text = "Contrôle intégration DTA"
        '
        'mnuCard
        '
        Me.mnuCard.Index = 4
        Me.mnuCard.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuCmq, Me.mnuClub, Me.mnuAction, Me.mnuTempo, Me.mnuHobbies})
        Me.mnuCard.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuCard.Text = "Monétique"
        '
        'mnuCmq
        '
        Me.mnuCmq.Index = 0
        Me.mnuCmq.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuCmqNew, Me.mnuModelCmq})
        Me.mnuCmq.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuCmq.Text = "Contremarque"
        '
        'mnuCmqNew
        '
        Me.mnuCmqNew.Index = 0
        Me.mnuCmqNew.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuCmqNew.Text = "Nouveau"
        '
        'mnuModelCmq
        '
        Me.mnuModelCmq.Index = 1
        Me.mnuModelCmq.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuModelCmq.Text = "A partir d'un modèle"
        '
        'mnuClub
        '
        Me.mnuClub.Index = 1
        Me.mnuClub.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuClubNew, Me.mnuModelClub})
        Me.mnuClub.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuClub.Text = "Carte Club"
        '
        'mnuClubNew
        '
        Me.mnuClubNew.Index = 0
        Me.mnuClubNew.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuClubNew.Text = "Nouveau"
        '
        'mnuModelClub
        '
        Me.mnuModelClub.Index = 1
        Me.mnuModelClub.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuModelClub.Text = "A partir d'unmodèle"
        '
        'mnuAction
        '
        Me.mnuAction.Index = 2
        Me.mnuAction.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuActionNew, Me.mnuModelAction})
        Me.mnuAction.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuAction.Text = "Carte Actionnaire"
        '
        'mnuActionNew
        '
        Me.mnuActionNew.Index = 0
        Me.mnuActionNew.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuActionNew.Text = "Nouveau"
        '
        'mnuModelAction
        '
        Me.mnuModelAction.Index = 1
        Me.mnuModelAction.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuModelAction.Text = "A partir d'un modèle"
        '
        'mnuTempo
        '
        Me.mnuTempo.Index = 3
        Me.mnuTempo.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuTempoNew, Me.mnuModelTempo, Me.mnuTempoSep, Me.mnuTempoDoublon})
        Me.mnuTempo.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuTempo.Text = "Temposki"
        '
        'mnuTempoNew
        '
        Me.mnuTempoNew.Index = 0
        Me.mnuTempoNew.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuTempoNew.Text = "Nouveau"
        '
        'mnuModelTempo
        '
        Me.mnuModelTempo.Index = 1
        Me.mnuModelTempo.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuModelTempo.Text = "A partir d'un modèle"
        '
        'mnuTempoSep
        '
        Me.mnuTempoSep.Index = 2
        Me.mnuTempoSep.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuTempoSep.Text = "-"
        '
        'mnuTempoDoublon
        '
        Me.mnuTempoDoublon.Index = 3
        Me.mnuTempoDoublon.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuTempoDoublon.Text = "Contrôle des doublons"
        '
        'mnuHobbies
        '
        Me.mnuHobbies.Index = 4
        Me.mnuHobbies.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuHobbiesNew, Me.mnuModelHobbies})
        Me.mnuHobbies.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuHobbies.Text = "Carte multiloisir"
        '
        'mnuHobbiesNew
        '
        Me.mnuHobbiesNew.Index = 0
        Me.mnuHobbiesNew.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuHobbiesNew.Text = "Nouveau"
        '
        'mnuModelHobbies
        '
        Me.mnuModelHobbies.Index = 1
        Me.mnuModelHobbies.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuModelHobbies.Text = "A partir d'un modèle"
        '
        'mnuWindow
        '
        Me.mnuWindow.Index = 5
        Me.mnuWindow.MdiList = True
        Me.mnuWindow.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuWindowCascade, Me.mnuWindowS1, Me.mnuWindowCloseAll})
        Me.mnuWindow.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuWindow.Text = "Fenetre"
        '
        'mnuWindowCascade
        '
        Me.mnuWindowCascade.Index = 0
        Me.mnuWindowCascade.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuWindowCascade.Text = "Cascade"
        '
        'mnuWindowS1
        '
        Me.mnuWindowS1.Index = 1
        Me.mnuWindowS1.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuWindowS1.Text = "-"
        '
        'mnuWindowCloseAll
        '
        Me.mnuWindowCloseAll.Index = 2
        Me.mnuWindowCloseAll.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuWindowCloseAll.Text = "Fermer toutes les fenêtres"
        '
        'mnuHelp
        '
        Me.mnuHelp.Index = 6
        Me.mnuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuHelpSom, Me.s10, Me.mnuAbout})
        Me.mnuHelp.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuHelp.Text = "&?"
        '
        'mnuHelpSom
        '
        Me.mnuHelpSom.Index = 0
        Me.mnuHelpSom.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuHelpSom.Text = "Sommaire de l'aide"
        '
        's10
        '
        Me.s10.Index = 1
        Me.s10.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.s10.Text = "-"
        '
        'mnuAbout
        '
        Me.mnuAbout.Index = 2
        Me.mnuAbout.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuAbout.Text = "A propos des Données Comptables"
        '
        'mnuTest
        '
        Me.mnuTest.Index = 7
        Me.mnuTest.Text = "Test"
        '
        'StatBar
        '
        Me.StatBar.Location = New System.Drawing.Point(0, 447)
        Me.StatBar.Name = "StatBar"
        Me.StatBar.Size = New System.Drawing.Size(616, 16)
        Me.StatBar.TabIndex = 5
        Me.StatBar.Text = "StatusBar1"
        '
        'MyToolStrip
        '
        Me.MyToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MyToolStrip.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.MyToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButtonLoadUnload, Me.ToolStripSeparator1, Me.ToolStripButtonSaleBook, Me.ToolStripButtonTermBook, Me.ToolStripSeparator2, Me.ToolStripButtonPaymentList, Me.ToolStripSeparator3, Me.ToolStripButtonMoreInfoBook})
        Me.MyToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MyToolStrip.Name = "MyToolStrip"
        Me.MyToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.MyToolStrip.Size = New System.Drawing.Size(616, 31)
        Me.MyToolStrip.TabIndex = 7
        Me.MyToolStrip.Text = "ToolStrip1"
        '
        'ToolStripButtonLoadUnload
        '
        Me.ToolStripButtonLoadUnload.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonLoadUnload.Image = CType(resources.GetObject("ToolStripButtonLoadUnload.Image"), System.Drawing.Image)
        Me.ToolStripButtonLoadUnload.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonLoadUnload.Name = "ToolStripButtonLoadUnload"
        Me.ToolStripButtonLoadUnload.Size = New System.Drawing.Size(28, 28)
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 31)
        '
        'ToolStripButtonSaleBook
        '
        Me.ToolStripButtonSaleBook.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonSaleBook.Image = CType(resources.GetObject("ToolStripButtonSaleBook.Image"), System.Drawing.Image)
        Me.ToolStripButtonSaleBook.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonSaleBook.Name = "ToolStripButtonSaleBook"
        Me.ToolStripButtonSaleBook.Size = New System.Drawing.Size(28, 28)
        '
        'ToolStripButtonTermBook
        '
        Me.ToolStripButtonTermBook.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonTermBook.Image = CType(resources.GetObject("ToolStripButtonTermBook.Image"), System.Drawing.Image)
        Me.ToolStripButtonTermBook.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonTermBook.Name = "ToolStripButtonTermBook"
        Me.ToolStripButtonTermBook.Size = New System.Drawing.Size(28, 28)
        Me.ToolStripButtonTermBook.Text = "ToolStripButton1"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 31)
        '
        'ToolStripButtonPaymentList
        '
        Me.ToolStripButtonPaymentList.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonPaymentList.Image = CType(resources.GetObject("ToolStripButtonPaymentList.Image"), System.Drawing.Image)
        Me.ToolStripButtonPaymentList.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonPaymentList.Name = "ToolStripButtonPaymentList"
        Me.ToolStripButtonPaymentList.Size = New System.Drawing.Size(28, 28)
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 31)
        '
        'ToolStripButtonMoreInfoBook
        '
        Me.ToolStripButtonMoreInfoBook.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonMoreInfoBook.Image = CType(resources.GetObject("ToolStripButtonMoreInfoBook.Image"), System.Drawing.Image)
        Me.ToolStripButtonMoreInfoBook.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonMoreInfoBook.Name = "ToolStripButtonMoreInfoBook"
        Me.ToolStripButtonMoreInfoBook.Size = New System.Drawing.Size(28, 28)
        '
        'mnuSupressMoreInfo
        '
        Me.mnuSupressMoreInfo.Index = 4
        Me.mnuSupressMoreInfo.Text = "Suppression"
        '
        'frmAccount
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.ClientSize = New System.Drawing.Size(616, 463)
        Me.Controls.Add(Me.MyToolStrip)
        Me.Controls.Add(Me.StatBar)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Location = New System.Drawing.Point(11, 49)
        Me.Menu = Me.MainMenu1
        Me.Name = "frmAccount"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "Données Comptables"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MyToolStrip.ResumeLayout(False)
        Me.MyToolStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
	Public WithEvents tmrDongle As System.Windows.Forms.Timer
    Public WithEvents mnuLoading As System.Windows.Forms.MenuItem
    Public WithEvents mnuS5 As System.Windows.Forms.MenuItem
    Public WithEvents mnuConfig As System.Windows.Forms.MenuItem
    Public WithEvents mnuS As System.Windows.Forms.MenuItem
    Public WithEvents mnuExit As System.Windows.Forms.MenuItem
    Public WithEvents mnuAccount As System.Windows.Forms.MenuItem
    Public WithEvents mnuSaleBookNew As System.Windows.Forms.MenuItem
    Public WithEvents mnuModelSaleBook As System.Windows.Forms.MenuItem
    Public WithEvents mnuSaleBook As System.Windows.Forms.MenuItem
    Public WithEvents mnuVATBookNew As System.Windows.Forms.MenuItem
    Public WithEvents mnuModelVATBook As System.Windows.Forms.MenuItem
    Public WithEvents mnuVATBook As System.Windows.Forms.MenuItem
    Public WithEvents mnuS1 As System.Windows.Forms.MenuItem
    Public WithEvents mnuTermBookNew As System.Windows.Forms.MenuItem
    Public WithEvents mnuModelTermBook As System.Windows.Forms.MenuItem
    Public WithEvents mnuTermBook As System.Windows.Forms.MenuItem
    Public WithEvents mnuCancelNew As System.Windows.Forms.MenuItem
    Public WithEvents mnuModelCancel As System.Windows.Forms.MenuItem
    Public WithEvents mnuCancel As System.Windows.Forms.MenuItem
    Public WithEvents mnuFreeNew As System.Windows.Forms.MenuItem
    Public WithEvents mnuModelFree As System.Windows.Forms.MenuItem
    Public WithEvents mnuFree As System.Windows.Forms.MenuItem
    Public WithEvents mnuS3 As System.Windows.Forms.MenuItem
    Public WithEvents mnuPaymentNew As System.Windows.Forms.MenuItem
    Public WithEvents mnuModelPayment As System.Windows.Forms.MenuItem
    Public WithEvents mnuPayment As System.Windows.Forms.MenuItem
    Public WithEvents mnuTermPaymentNew As System.Windows.Forms.MenuItem
    Public WithEvents mnuModelTermPayment As System.Windows.Forms.MenuItem
    Public WithEvents mnuTermPayment As System.Windows.Forms.MenuItem
    Public WithEvents mnuReport As System.Windows.Forms.MenuItem
    Public WithEvents mnuMoreInfoBookNew As System.Windows.Forms.MenuItem
    Public WithEvents mnuModelMoreInfoBook As System.Windows.Forms.MenuItem
    Public WithEvents mnuSeparator As System.Windows.Forms.MenuItem
    Public WithEvents mnuUpdateMoreInfo As System.Windows.Forms.MenuItem
    Public WithEvents mnuMoreInfoBook As System.Windows.Forms.MenuItem
    Public WithEvents mnuMIPaymentBookNew As System.Windows.Forms.MenuItem
    Public WithEvents mnuModelMIPaymentBook As System.Windows.Forms.MenuItem
    Public WithEvents mnuMIPaymentBook As System.Windows.Forms.MenuItem
    Public WithEvents mnuS6 As System.Windows.Forms.MenuItem
    Public WithEvents mnuRefUnitBookNew As System.Windows.Forms.MenuItem
    Public WithEvents mnuModelRefUnitBook As System.Windows.Forms.MenuItem
    Public WithEvents mnuRefUnitBook As System.Windows.Forms.MenuItem
    Public WithEvents mnuSkiBookNew As System.Windows.Forms.MenuItem
    Public WithEvents mnuModelSkiBook As System.Windows.Forms.MenuItem
    Public WithEvents mnuSkiBook As System.Windows.Forms.MenuItem
    Public WithEvents mnuCrowdsBookNew As System.Windows.Forms.MenuItem
    Public WithEvents mnuModelCrowdsBook As System.Windows.Forms.MenuItem
    Public WithEvents mnuCrowdsBook As System.Windows.Forms.MenuItem
    Public WithEvents mnuStatReport As System.Windows.Forms.MenuItem
    Public WithEvents mnuStockControlNew As System.Windows.Forms.MenuItem
    Public WithEvents mnuModelStockControl As System.Windows.Forms.MenuItem
    Public WithEvents mnuStockControlBook As System.Windows.Forms.MenuItem
    Public WithEvents mnuGlobalStockState As System.Windows.Forms.MenuItem
    Public WithEvents mnuModelStockState As System.Windows.Forms.MenuItem
    Public WithEvents mnuDeskStockState As System.Windows.Forms.MenuItem
    Public WithEvents mnuStockStateBook As System.Windows.Forms.MenuItem
    Public WithEvents mnuSendOnDesk As System.Windows.Forms.MenuItem
    Public WithEvents mnuPrintedOnDesk As System.Windows.Forms.MenuItem
    Public WithEvents mnuStockOnDesk As System.Windows.Forms.MenuItem
    Public WithEvents mnuStockReport As System.Windows.Forms.MenuItem
    Public WithEvents mnuCheckS1 As System.Windows.Forms.MenuItem
    Public WithEvents mnuStartCashNew As System.Windows.Forms.MenuItem
    Public WithEvents mnuStartCashModel As System.Windows.Forms.MenuItem
    Public WithEvents mnuStartCashList As System.Windows.Forms.MenuItem
	Public WithEvents mnuSep As System.Windows.Forms.MenuItem
    Public WithEvents mnuCheckTicketNumber As System.Windows.Forms.MenuItem
	Public WithEvents mnuSep2 As System.Windows.Forms.MenuItem
    Public WithEvents mnuSaleCancelNew As System.Windows.Forms.MenuItem
    Public WithEvents mnuModelSaleCancel As System.Windows.Forms.MenuItem
    Public WithEvents mnuSaleCancel As System.Windows.Forms.MenuItem
    Public WithEvents mnuSeparate As System.Windows.Forms.MenuItem
    Public WithEvents mnuRecycledKeycardNew As System.Windows.Forms.MenuItem
    Public WithEvents mnuRecycledKeycardModel As System.Windows.Forms.MenuItem
    Public WithEvents mnuRecycledKeycard As System.Windows.Forms.MenuItem
    Public WithEvents mnuSep5 As System.Windows.Forms.MenuItem
    Public WithEvents mnuAnomaliesNew As System.Windows.Forms.MenuItem
    Public WithEvents mnuAnomaliesModel As System.Windows.Forms.MenuItem
    Public WithEvents mnuAnomalies As System.Windows.Forms.MenuItem
    Public WithEvents mnuControl As System.Windows.Forms.MenuItem
    Public WithEvents mnuCmqNew As System.Windows.Forms.MenuItem
    Public WithEvents mnuModelCmq As System.Windows.Forms.MenuItem
    Public WithEvents mnuCmq As System.Windows.Forms.MenuItem
    Public WithEvents mnuClubNew As System.Windows.Forms.MenuItem
    Public WithEvents mnuModelClub As System.Windows.Forms.MenuItem
    Public WithEvents mnuClub As System.Windows.Forms.MenuItem
    Public WithEvents mnuActionNew As System.Windows.Forms.MenuItem
    Public WithEvents mnuModelAction As System.Windows.Forms.MenuItem
    Public WithEvents mnuAction As System.Windows.Forms.MenuItem
    Public WithEvents mnuTempoNew As System.Windows.Forms.MenuItem
    Public WithEvents mnuModelTempo As System.Windows.Forms.MenuItem
    Public WithEvents mnuTempoSep As System.Windows.Forms.MenuItem
    Public WithEvents mnuTempoDoublon As System.Windows.Forms.MenuItem
    Public WithEvents mnuTempo As System.Windows.Forms.MenuItem
    Public WithEvents mnuHobbiesNew As System.Windows.Forms.MenuItem
    Public WithEvents mnuModelHobbies As System.Windows.Forms.MenuItem
    Public WithEvents mnuHobbies As System.Windows.Forms.MenuItem
    Public WithEvents mnuCard As System.Windows.Forms.MenuItem
    Public WithEvents mnuWindowCascade As System.Windows.Forms.MenuItem
    Public WithEvents mnuWindowS1 As System.Windows.Forms.MenuItem
    Public WithEvents mnuWindowCloseAll As System.Windows.Forms.MenuItem
    Public WithEvents mnuWindow As System.Windows.Forms.MenuItem
    Public WithEvents mnuHelpSom As System.Windows.Forms.MenuItem
    Public WithEvents s10 As System.Windows.Forms.MenuItem
    Public WithEvents mnuAbout As System.Windows.Forms.MenuItem
    Public WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Public MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents StatBar As System.Windows.Forms.StatusBar
    Friend WithEvents MyToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButtonLoadUnload As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButtonSaleBook As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButtonPaymentList As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButtonMoreInfoBook As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonTermBook As System.Windows.Forms.ToolStripButton
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem

    Friend WithEvents mnuDTACheck As System.Windows.Forms.MenuItem
    Public WithEvents mnuCertification As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSupressMoreInfo As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTest As System.Windows.Forms.MenuItem
#End Region
End Class
