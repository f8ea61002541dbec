' Provides an MDI child window where the user sets a period, a company, two grouping levels,
' detail and range flags and a grid of criteria, then runs a stock control book report or saves
' these settings as a report model. On load it reads a saved model unless Create is set, fills the
' five criteria collections and copies their rows into the array X bound to the grid. Before a
' report or a save, InitCollections rebuilds the collections from X. frmLoaded stays false while
' controls are filled, so the change handlers and UpdateContext do nothing until Load ends.
' SaveData writes the model and all its criteria inside one database transaction.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Friend Class mdiStockControlBook
	Inherits GGlobal.AbstractMDIForm
    Private Report As New GUIReport
	
	''' <summary>
	''' Key under which this form is registered in the main form's MDIs collection; Closed uses the
	''' same key to remove it.
	''' </summary>
	Private MDIKey As String
    ''' <summary>
    ''' Number of criteria rows currently held in X and shown in the grid; rows are indexed 0 to
    ''' nbList - 1, and Edit and Delete are enabled only while it is above zero.
    ''' </summary>
    Private nbList As Short
    ''' <summary>
    ''' Error texts loaded by LoadMessage: err1 is shown when the period falls outside the
    ''' configured dates, err2 when the start date is after the end date.
    ''' </summary>
    Private err1 As String
    Private err2 As String
    ''' <summary>
    ''' Grid data with one row per criterion and four columns addressed by CCRIT, CEGAL, CVALUE and
    ''' CNAME; it is bound to List, so writes here show up after List.Refresh.
    ''' </summary>
    Private X As New GUI.GXArray
    Private XInfo As New GUI.GXArray

    ''' <summary>
    ''' Column indexes shared by X and the List grid; X is sized with columns 0 to 3 to match.
    ''' </summary>
    Private Const CCRIT As Short = 0
    Private Const CEGAL As Short = 1
    Private Const CVALUE As Short = 2
    Private Const CNAME As Short = 3

    ''' <summary>
    ''' Criteria collections, one per criteria type: loaded from the saved report, rebuilt from the
    ''' grid by InitCollections and passed to the report engine and SaveData.
    ''' </summary>
    Private Users As GReport.GCollectionGCriteria
    Private CDs As GReport.GCollectionGCriteria
    Private PVs As GReport.GCollectionGCriteria
    Private Papers As GReport.GCollectionGCriteria
    Private CSs As GReport.GCollectionGCriteria

    ''' <summary>
    ''' Strings paired with each collection and passed to FillColCrit and CheckColCrit;
    ''' InitCollections resets all of them to empty before each rebuild.
    ''' </summary>
    Private SUsers As String
    Private SCDs As String
    Private SPVs As String
    Private SPapers As String
    Private SCSs As String

    ''' <summary>
    ''' False until mdiStockControlBook_Load finishes, so events raised while controls are being
    ''' filled are ignored.
    ''' </summary>
    Private frmLoaded As Boolean

    ''' <summary>
    ''' These values are message numbers within message group EUIADStockControlBook, used by LoadMessage and SaveData.
    ''' </summary>
    Private Enum ELabel
        ETitle = 0
        ETab1 = 1
        ETab2 = 2
        EcmdReport = 3
        EcmdSave = 4
        EcmdClose = 5
        EFraDates = 6
        EDateDeb = 7
        EDateFin = 8
        Eerr1 = 9
        Eerr2 = 10
        EcmdNew = 11
        EcmdSup = 12
        EColCrit = 13
        EColvalue = 14
        EchkDetail = 15
        EchkRange = 16
        EcmdSaveTo = 17
        EColName = 18
    End Enum

#Region "Chargement"

    Public Sub New()

        ' The window is attached to the main MDI form and registered there before Load runs.
        MyBase.New()

        'Cet appel est requis par le Concepteur Windows Form.
        InitializeComponent()

        'Ajoutez tout code d'initialisation après l'appel à InitializeComponent()
        MdiParent = GGlobal.mdiMainForm
        GGlobal.mdiMainForm.Show()
        Form_Initialize_Renamed()

    End Sub

#End Region
#Region "Events Mgt"
#Region "Données de loptions"

    ''' <summary>
    ''' The two grouping lists can be changed only while detail is checked; the guard means states
    ''' set during Load do not change their enabled state.
    ''' </summary>
    Private Sub chkDetail_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkDetail.CheckStateChanged

        If Me.frmLoaded Then
            lstGrp1.GEnabled = (chkDetail.CheckState = System.Windows.Forms.CheckState.Checked)
            lstGrp2.GEnabled = (chkDetail.CheckState = System.Windows.Forms.CheckState.Checked)
        End If

    End Sub

#End Region
#Region "Bouton"

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
#End Region
#End Region
#Region "Others"
    ''' <summary>
    ''' Fills every caption, tab title, button label and grid column header from message group
    ''' EUIADStockControlBook, and keeps the two date error texts for cmdReport_Click.
    ''' </summary>
    Private Sub LoadMessage()

        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBook, ELabel.ETitle)
        Me.SSTab1.TabPages.Item(0).Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBook, ELabel.ETab1)
        Me.SSTab1.TabPages.Item(1).Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBook, ELabel.ETab2)
        cmdReport.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBook, ELabel.EcmdReport)
        cmdSave.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBook, ELabel.EcmdSave)
        CmdSaveTo.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBook, ELabel.EcmdSaveTo)
        cmdClose.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBook, ELabel.EcmdClose)
        fraDate.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBook, ELabel.EFraDates)
        Me.lblDeb.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBook, ELabel.EDateDeb)
        Me.lblEnd.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBook, ELabel.EDateFin)

        err1 = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBook, ELabel.Eerr1)
        err2 = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBook, ELabel.Eerr2)

        chkDetail.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBook, ELabel.EchkDetail)
        chkRange.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBook, ELabel.EchkRange)
        cmdNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBook, ELabel.EcmdNew)
        cmdDelete.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBook, ELabel.EcmdSup)
        ' The Edit caption comes from the global message table instead of this form's group.
        cmdEdit.Text = GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EEdit)

        ' The equality column keeps its caption; only the criteria, value and name columns are
        ' renamed.
        List.Columns(CCRIT).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBook, ELabel.EColCrit)
        List.Columns(CVALUE).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBook, ELabel.EColvalue)
        List.Columns(CNAME).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBook, ELabel.EColName)

    End Sub

    ''' <summary>
    ''' Both grouping lists read the same criteria domain in the current language and start on bound
    ''' value 8; Load replaces that with the saved CumulType values when a model exists.
    ''' </summary>
    Private Sub LoadGRPList()

        'Chargement de la liste
        lstGrp1.Language = GBasicGBGlobal_definst.GB.Language
        lstGrp1.DatabaseName = GGlobal.UI.mDataBaseName
        lstGrp1.Domain = CStr(EUIAccountDomain.EUIADStockControlBookGrpCriteria)
        lstGrp1.BoundText = CStr(8)

        lstGrp2.Language = GBasicGBGlobal_definst.GB.Language
        lstGrp2.DatabaseName = GGlobal.UI.mDataBaseName
        lstGrp2.Domain = CStr(EUIAccountDomain.EUIADStockControlBookGrpCriteria)
        lstGrp2.BoundText = CStr(8)

    End Sub

    ''' <summary>
    ''' Checks the period, builds the criteria collections from the grid, asks
    ''' GReportStockControlBook to compute the report with Make, then sets its header and opens it
    ''' in a window with Edit.
    ''' </summary>
    Private Sub cmdReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReport.Click

        Dim obj As New GReport.GReportStockControlBook
        Dim CCumType1 As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim CCumType2 As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim cal As Short
        Dim DateDeb As GBasic.GBDate
        Dim dateEnd As GBasic.GBDate
        Dim bDetail As Boolean
        Dim bRange As Boolean
        Dim eStr As GBasic.GBString
        Dim ret As Boolean
        Dim caption As GBasic.GBString

        ' UpdateData pushes any cell still being edited into X, so the criteria read afterwards
        ' match what is on screen.
        Me.Refresh()

        'mise à jour du tableau des données
        List.UpdateData()
        eStr = New GBasic.GBString
        caption = New GBasic.GBString
        eStr.Value = lstExp.BoundText

        'on teste les dates
        DateDeb = New GBasic.GBDate
        DateEnd = New GBasic.GBDate
        DateDeb.Value = CDate(mskDateDeb.Text)
        DateEnd.Value = CDate(mskDateEnd.Text)
        ' DateDiff(Second, a, b) is positive when b is later than a, so this rejects a start
        ' before the configured StartDate or an end after the configured EndDate.
        If (DateDiff(VB.DateInterval.Second, DateDeb.Value, GDataGDGlobal_definst.GD.GDConfig.StartDate.Value) > 0) Or (DateDiff(VB.DateInterval.Second, DateEnd.Value, GDataGDGlobal_definst.GD.GDConfig.EndDate.Value) < 0) Then
            ' Both date checks return before the wait cursor is set, so no cursor reset is needed
            ' on these paths.
            Call GUI.GErrorMessage.DisplaySingleMessage(err1)
            Exit Sub
        End If
        ' Rejects a start date later than the end date, for example 10/03 to 05/03.
        If (DateDiff(VB.DateInterval.Second, DateEnd.Value, DateDeb.Value) > 0) Then
            Call GUI.GErrorMessage.DisplaySingleMessage(err2)
            Exit Sub
        End If

        'We change cursor state
        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor

        'ajoute 1 jour à la date de fin/
        DateEnd.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Day, 1, DateEnd.Value)
        ' Moves the end to the last second of its day: an end of 31/03 becomes 01/04 00:00:00 and
        ' then 31/03 23:59:59, so that whole day is included in Make.
        DateEnd.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Second, -1, DateEnd.Value)


        ' Rebuilds Users, CDs, PVs, Papers and CSs from the grid rows before they are handed to
        ' Make.
        InitCollections()
        bDetail = (chkDetail.CheckState = System.Windows.Forms.CheckState.Checked)
        bRange = (chkRange.CheckState = System.Windows.Forms.CheckState.Checked)

        ' The bound texts of the grouping lists are numeric and are converted to the grouping
        ' criteria type.
        CCumType1 = CShort(lstGrp1.BoundText)
        CCumType2 = CShort(lstGrp2.BoundText)

        ret = obj.Make(eStr, GGlobal.UI.company.Code, Users, CDs, PVs, Papers, CSs, DateDeb, DateEnd, CCumType1, CCumType2, bDetail, bRange, GGlobal.mdiMainForm.MyStatusBar)


        If ret Then

            'affectation des parametres
            dateEnd.Value = CDate(mskDateEnd.Text)
            cal = obj.Header(GGlobal.UI.company, lstExp.defText, Papers, CDs, PVs, Users, CSs, DateDeb, DateEnd)

            If Report.Label.Value <> String.Empty Then
                ' The caption names the model only when it has a label and the UI setting asks for
                ' it; otherwise an empty caption goes to Edit.
                If GGlobal.UI.ReportNameFromModel Then caption.Value = Report.Label.Value & " (" & Report.Code.Value & ")"
            End If

            cal = obj.Edit(GUI.GReportViewer.DestinationEnum.EWindow, CCumType1, CCumType2, bDetail, bRange, caption)

        End If
        'We change cursor state
        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default

        If Not ret Then Call GUI.GErrorMessage.Display(GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)
    End Sub


    ''' <summary>
    ''' Saves the current settings under a model chosen in frmNewModel, prefilled with the current
    ''' code and label; Create is taken from the dialog, so the save may add a new model or update
    ''' one.
    ''' </summary>
    Private Sub CmdSaveTo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSaveTo.Click
        Dim frmRpModel As New frmNewModel

        frmRpModel.Report = Report
        frmRpModel.RType = GDeclaration.EReportType.ERTStockControlBook
        frmRpModel.RDefaultCode = Me.RCode.Value
        frmRpModel.RDefaultLabel = Me.RLabel.Value

        Call frmRpModel.ShowDialog()

        ' Nothing is saved when the dialog's cal flag is set.
        If Not frmRpModel.cal Then
            Create = frmRpModel.Create
            SaveData()
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Fills the window in order: default period, captions, grouping lists, grid value lists, then
    ''' the saved model if any, then the criteria rows and the company list.
    ''' </summary>
    Private Sub mdiStockControlBook_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim MRS As GBasic.GMDBResultSet = Nothing
        Dim SQL As String
        Dim nb As Integer

        ' Keeps change handlers idle while controls receive their first values; it becomes true
        ' just before UpdateContext.
        frmLoaded = False

        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor
        'Centrage de la feuille 
        GGlobal.mdiMainForm.CenterMDI(Me)

        mskDateDeb.Text = GGlobal.UI.StartDate.DateFormatString
        mskDateEnd.Text = GGlobal.UI.EndDate.DateFormatString
        LoadMessage()
        LoadGRPList()
        InitList()
        If Not Create Then
            ' For an existing model, FindReport loads Report by RCode, and its flags and grouping
            ' levels replace the defaults set by LoadGRPList.
            GGlobal.MGUIAccount.FindReport(GGlobal.UI.company.Code, GDeclaration.EReportType.ERTStockControlBook, Me.RCode, Me.Report)
            chkDetail.CheckState = IIf(Report.detail.Value, 1, 0)
            chkRange.CheckState = IIf(Report.check.Value, 1, 0)
            lstGrp1.BoundText = CStr(Report.CumulType)
            lstGrp2.BoundText = CStr(Report.CumulType2)
            Me.Text = Me.Text & " - " & Report.Code.Value

        End If

        LoadListes()
        ' Company codes are trimmed in the query, so the bound column holds the code without
        ' padding spaces.
        SQL = " SELECT ltrim(rtrim(Code)) as CCode,Name"
        SQL = SQL & " FROM Company "
        SQL = SQL & " ORDER BY Code, Name"

        lstExp.DSN = GDataGDGlobal_definst.GD.DSN
        lstExp.SQL = SQL
        lstExp.BoundColumn = "CCode"
        lstExp.ListField = "Name"
        ' The query is also run directly only to count companies; the list can be changed only
        ' when there is more than one.
        GDataGDGlobal_definst.GD.ExecuteQueryWithResult(SQL, MRS, nb)
        lstExp.BoundText = GGlobal.UI.company.Code.Value

        lstExp.GEnabled = nb > 1
        frmLoaded = True
        UpdateContext()
        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Registers the form in the main form's MDIs under the current counter value as text, then
    ''' advances the counter so the next window gets a new key.
    ''' </summary>
    Private Sub Form_Initialize_Renamed()
        MDIKey = Trim(Str(GGlobal.mdiMainForm.MDIKey))
        GGlobal.mdiMainForm.MDIs.Add(Me, MDIKey)
        GGlobal.mdiMainForm.MDIKey = GGlobal.mdiMainForm.MDIKey + 1
    End Sub

    Private Sub mdiStockControlBook_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        mskDateDeb.Focus()
        ' Passes cmdReport.PerformClick as a delegate to HandleShowReport, so the base form can
        ' start the report as if the button were pressed.
        HandleShowReport(New GUI.GLaunch.LaunchEventHandler(AddressOf cmdReport.PerformClick), Nothing)
    End Sub


    ''' <summary>
    ''' Opens the criteria dialog with a new validity-date criterion set to equal, with empty value
    ''' and name; on OK the result is added as the last grid row.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
        Dim criteria As GReport.GCriteria
        Dim frmCriteria As frmCriteria

        criteria = New GReport.GCriteria
        criteria.Criteria.Value = GReport.GDeclaration.EReportCriteria.ERCValidityDate
        criteria.Egality.Value = True
        criteria.Value.Value = String.Empty
        criteria.Name.Value = String.Empty
        frmCriteria = New frmCriteria
        InitFrmCriteriaForDate(criteria, frmCriteria)
        If frmCriteria.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' The first row needs X sized to one row with four columns; later rows first flush
            ' pending grid edits, then add a row so that index nbList - 1, written just below,
            ' exists.
            nbList = nbList + 1
            If nbList <> 1 Then
                List.UpdateData()
                X.Insert(1, nbList - 1)
            Else
                X.Redim(0, nbList - 1, 0, 3)
            End If
            X.Value(nbList - 1, CCRIT) = CLng(criteria.Criteria.Value)
            ' Equality is stored as the EEgal or ENoEgal code, the same values the grid's value
            ' items and FetchRowStyle test.
            X.Value(nbList - 1, CEGAL) = CLng(IIf(criteria.Egality.Value, GDeclaration.EEgalCriteria.EEgal, GDeclaration.EEgalCriteria.ENoEgal))
            X.Value(nbList - 1, CVALUE) = criteria.Value.Value
            X.Value(nbList - 1, CNAME) = criteria.Name.Value
            List.Bookmark = nbList - 1
            List.Refresh()
            cmdDelete.Enabled = True
        End If
        UpdateContext()
    End Sub

    ''' <summary>
    ''' Deletes the selected grid row after confirmation and keeps a nearby row selected: deleting
    ''' row 3 of 5 selects row 2, deleting row 0 selects row 0.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        Dim i As Short

        ' Any runtime error jumps to suite at the end, which also skips UpdateContext.
        On Error GoTo suite

        i = List.Bookmark
        If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then
            nbList = nbList - 1
            ' UpdateData is skipped when the last row is being removed.
            If nbList <> 0 Then
                List.UpdateData()
            End If
            X.Delete(1, i)
            If nbList > 0 Then
                If i > 0 Then
                    List.Bookmark = i - 1
                Else
                    List.Bookmark = 0
                End If
            End If

            List.Refresh()
            If nbList = 0 Then
                cmdDelete.Enabled = False
            End If
        End If
        UpdateContext()
suite:
    End Sub

    ''' <summary>
    ''' Sets the grid's value items so the criteria column shows names for its five criteria types
    ''' and the equality column shows names for EEgal and ENoEgal instead of numbers.
    ''' </summary>
    Private Sub InitList()
        Dim valItems As C1.Win.C1TrueDBGrid.ValueItems
        Dim val As C1.Win.C1TrueDBGrid.ValueItem

        valItems = List.Columns(CCRIT).ValueItems
        'First Criteria
        val = New C1.Win.C1TrueDBGrid.ValueItem
        val.Value = GDeclaration.EReportCriteria.ERCUser
        val.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GDeclaration.EReportCriteria.ERCUser)
        valItems.Values.Add(val)

        'Second Criteria
        val = New C1.Win.C1TrueDBGrid.ValueItem
        val.Value = GDeclaration.EReportCriteria.ERCCashDeskModel
        val.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GDeclaration.EReportCriteria.ERCCashDeskModel)
        valItems.Values.Add(val)

        'Third Criteria
        val = New C1.Win.C1TrueDBGrid.ValueItem
        val.Value = GDeclaration.EReportCriteria.ERCCashDesk
        val.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GDeclaration.EReportCriteria.ERCCashDesk)
        valItems.Values.Add(val)

		 'Four Criteria
		 val = New C1.Win.C1TrueDBGrid.ValueItem
		 val.Value = GDeclaration.EReportCriteria.ERCPaper
		 val.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GDeclaration.EReportCriteria.ERCPaper)
		 valItems.Values.Add(val)

		 'Five Criteria
		 val = New C1.Win.C1TrueDBGrid.ValueItem
		 val.Value = GDeclaration.EReportCriteria.ERCShift
		 val.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, GDeclaration.EReportCriteria.ERCShift)
		 valItems.Values.Add(val)

		 ' Translate makes the grid show DisplayValue in place of the stored number. Labels come
		 ' from message groups EUIADReportCriteria and EUIADEgalCriteria.
		 valItems.Translate = True

		 ' The equality column gets two value items, one for each code written by cmdNew_Click and
		 ' cmdEdit_Click.
		 valItems = List.Columns(CEGAL).ValueItems

		 'First egality
		 val = New C1.Win.C1TrueDBGrid.ValueItem
		 val.Value = GDeclaration.EEgalCriteria.EEgal
		 val.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, GDeclaration.EEgalCriteria.EEgal)
		 valItems.Values.Add(val)

		 'Second Egality
		 val = New C1.Win.C1TrueDBGrid.ValueItem
		 val.Value = GDeclaration.EEgalCriteria.ENoEgal
		 val.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, GDeclaration.EEgalCriteria.ENoEgal)
		 valItems.Values.Add(val)

		 valItems.Translate = True
	 End Sub

	 ''' <summary>
	 ''' Recreates the five collections, fills them from the saved report unless Create is set, then
	 ''' copies every criterion into X in the order Users, PVs, CDs, Papers, CSs and binds X to the
	 ''' grid.
	 ''' </summary>
	 Private Sub LoadListes()

		 Users = New GReport.GCollectionGCriteria
		 CDs = New GReport.GCollectionGCriteria
		 PVs = New GReport.GCollectionGCriteria
		 Papers = New GReport.GCollectionGCriteria
		 CSs = New GReport.GCollectionGCriteria

		 If Not Create Then
			 LoadReport()
		 End If

		 ' X is sized to the total count across the five collections before rows are written.
		 nbList = Users.Count + PVs.Count + CDs.Count + Papers.Count + CSs.Count
		 X.Redim(0, nbList - 1, 0, 3)

		 ' nbList is reset to 0 and passed to each LoadCriteria call; its final value decides
		 ' whether Delete is enabled.
		 nbList = 0
		 'Boucle de remplissage des listes des critères
		 LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCUser, Users)
		 LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCCashDeskModel, PVs)
		 LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCCashDesk, CDs)
		 LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCPaper, Papers)
		 LoadCriteria(X, nbList, GDeclaration.EReportCriteria.ERCShift, CSs)

		 cmdDelete.Enabled = (nbList <> CLng(0))
		 X.BindToGrid(List)
	 End Sub

#Region "Events Mgt"

	 Private Sub mdiStockControlBook_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		 ' Uses the key made in Form_Initialize_Renamed; Create is set back to True when the
		 ' window closes.
		 GGlobal.mdiMainForm.MDIs.Remove(MDIKey)
		 Create = True
	 End Sub
#End Region
#Region "Grid Mgt"

	 ''' <summary>
	 ''' Colours each row blue when its criterion is equal and red otherwise; the row count check
	 ''' keeps an empty X from being read.
	 ''' </summary>
	 Private Sub List_FetchRowStyle(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles List.FetchRowStyle

		 If X.NumberOfRows <> 0 Then
			 If X.Value(e.Row, CEGAL) = GDeclaration.EEgalCriteria.EEgal Then
				 e.CellStyle.ForeColor = Color.Blue
			 Else
				 e.CellStyle.ForeColor = Color.Red
			 End If
		 End If

	 End Sub

    Private Sub List_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles List.DoubleClick
        ' Double-click edits the selected row only when the grid has rows.
        If nbList > 0 Then cmdEdit_Click(Me, EventArgs.Empty)
    End Sub
#End Region

#Region "Date"

    Private Sub mskDateDeb_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateDeb.Change
        UpdateContext()
    End Sub
    Private Sub mskDateEnd_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateEnd.Change
        UpdateContext()
    End Sub
#End Region
#Region "Mgt de contexte"
    ''' <summary>
    ''' Enables Report only when both masks hold a valid period, and Edit only when there are rows;
    ''' nothing changes before Load has finished.
    ''' </summary>
    Private Sub UpdateContext()
        If frmLoaded Then
            cmdReport.Enabled = GUIGUIGlobal_definst.GU.IsPeriodFieldValid(mskDateDeb.Text, mskDateEnd.Text, Me.lblDeb, Me.lblEnd)
            cmdEdit.Enabled = (nbList > 0)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Loads the saved criteria of each type into its collection, stopping at the first failure, so
    ''' later collections stay empty; the result is not returned to LoadListes.
    ''' </summary>
    Private Sub LoadReport()
        Dim ret As Boolean = True

        If ret Then ret = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCashDeskModel, PVs)
        If ret Then ret = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCUser, Users)
        If ret Then ret = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCashDesk, CDs)
        If ret Then ret = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCPaper, Papers)
        If ret Then ret = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCShift, CSs)

    End Sub

    ''' <summary>
    ''' A new model first needs a code and label from frmNewModel, opened with empty defaults; an
    ''' existing model is saved directly.
    ''' </summary>
    Private Sub CmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click

        Dim frmRpModel As New frmNewModel

        If Create Then

            frmRpModel.Report = Report
            frmRpModel.RType = GDeclaration.EReportType.ERTStockControlBook
            frmRpModel.RDefaultCode = String.Empty
            frmRpModel.RDefaultLabel = String.Empty
            Call frmRpModel.ShowDialog()
            If frmRpModel.cal Then Exit Sub

        End If

        SaveData()

    End Sub

    ''' <summary>
    ''' Rebuilds the five collections and their paired strings from the grid rows; rows whose value
    ''' is blank or a single "*" are skipped.
    ''' </summary>
    Private Sub InitCollections()
        Dim i As Short

        Users = New GReport.GCollectionGCriteria
        CDs = New GReport.GCollectionGCriteria
        PVs = New GReport.GCollectionGCriteria
        Papers = New GReport.GCollectionGCriteria
        CSs = New GReport.GCollectionGCriteria


        SUsers = String.Empty
        SPVs = String.Empty
        SCDs = String.Empty
        SCSs = String.Empty
        SPapers = String.Empty

        Call List.UpdateData()

        For i = 0 To nbList - 1
            If Not ((Trim(CStr(X.Value(i, CVALUE))) = String.Empty) Or (Trim(CStr(X.Value(i, CVALUE))) = "*")) Then
                ' Each row is offered to all five FillColCrit calls, each given one criteria type
                ' with its own collection and string.
                Call FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCUser, Users, SUsers, False)
                Call FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCCashDeskModel, PVs, SPVs, False)
                Call FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCCashDesk, CDs, SCDs, False)
                Call FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCPaper, Papers, SPapers, False)
                Call FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), GDeclaration.EReportCriteria.ERCShift, CSs, SCSs, False)
		    End If
	    Next

	    ' CheckColCrit runs once per collection after all rows have been offered.
	    CheckColCrit(Users, SUsers)
	    CheckColCrit(PVs, SPVs)
	    CheckColCrit(CDs, SCDs)
	    CheckColCrit(Papers, SPapers)
	    CheckColCrit(CSs, SCSs)
    End Sub

    ''' <summary>
    ''' Copies the period chosen in the period dialog into the masks unless it was cancelled;
    ''' setting the masks raises Change, which calls UpdateContext.
    ''' </summary>
    Private Sub cmdPeriod_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPeriod.Click
        Dim dateDeb As GBasic.GBDate
        Dim dateEnd As GBasic.GBDate
        Dim cancel As GBasic.GBBoolean

        dateDeb = New GBasic.GBDate
        dateEnd = New GBasic.GBDate
        cancel = New GBasic.GBBoolean

        Call GUIGeskiGUIGlobal_definst.GUG.ShowPeriod(dateDeb, dateEnd, cancel)

        If Not cancel.Value Then
            mskDateDeb.Text = dateDeb.DateFormatString
            mskDateEnd.Text = dateEnd.DateFormatString
        End If

    End Sub

    ''' <summary>
    ''' Writes the model and its criteria in one transaction: old criteria are deleted for an
    ''' existing model, the header fields are set, the model is added or updated, and each
    ''' collection's criteria are linked in the order PVs, Users, CDs, Papers, CSs.
    ''' </summary>
    Private Sub SaveData()
        Dim i As Short
        Dim ret As Boolean = True

        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor


        ' Collections are rebuilt from the grid so the saved criteria match what is on screen.
        InitCollections()
        'Debut de la transaction
        GGlobal.MDB.BeginTransaction()

        If Not Create Then
            ret = Report.DeleteAllCriteria(False)
        End If

        If ret Then
            Report.CumulType = CType(lstGrp1.BoundText, GReport.GDeclaration.ESaleBookGrpCriteria)
            Report.CumulType2 = CType(lstGrp2.BoundText, GReport.GDeclaration.ESaleBookGrpCriteria)
            Report.detail.Value = chkDetail.CheckState = System.Windows.Forms.CheckState.Checked
            Report.check.Value = chkRange.CheckState = System.Windows.Forms.CheckState.Checked

            If Create Then
                ret = Report.AddNew(False)
            Else
                ret = Report.update(False)
            End If

            ' Each later step runs only while ret is still true, so the first failure stops the
            ' remaining links.
            If ret Then
                If Not (PVs Is Nothing) Then
                    With PVs
                        For i = 1 To .Count
                            ret = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCashDeskModel, .Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                            If Not ret Then
                                Exit For
                            End If
                        Next i
                    End With
                End If
            End If

            If ret Then
                If Not (Users Is Nothing) Then
                    With Users
                        For i = 1 To .Count
                            ret = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCUser, .Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                            If Not ret Then
                                Exit For
                            End If
                        Next i
                    End With
                End If
            End If

            If ret Then
                If Not (CDs Is Nothing) Then
                    With CDs
                        For i = 1 To .Count
                            ret = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCashDesk, .Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                            If Not ret Then
                                Exit For
                            End If
                        Next i
                    End With
                End If
            End If

            If ret Then
                If Not (Papers Is Nothing) Then
                    With Papers
                        For i = 1 To .Count
                            ret = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCPaper, .Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                            If Not ret Then
                                Exit For
                            End If
                        Next i
                    End With
                End If
            End If

            If ret Then
                If Not (CSs Is Nothing) Then
                    With CSs
                        For i = 1 To .Count
                            ret = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCShift, .Item(i), GDeclaration.ECriteriaType.ECTGeneral, False)
                            If Not ret Then
                                Exit For
                            End If
                        Next i
                    End With
                End If
            End If
        End If


        'Change Form Caption & Code
        If ret Then
            Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADStockControlBook, ELabel.ETitle)
            Me.Text = Me.Text & " - " & Report.Code.Value

            ' After a successful save Create is cleared, so the next save updates this model.
            Create = False
        End If
        'end of transaction
        GGlobal.MDB.EndTransaction(ret)

        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default
        If Not ret Then Call GUI.GErrorMessage.Display(GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)
    End Sub


    ''' <summary>
    ''' Copies the selected row into a GCriteria, opens the criteria dialog on it, and writes the
    ''' values back to that row when the dialog leaves criteria.Label.Value true.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click
        Dim i As Short
        Dim criteria As GReport.GCriteria
        Dim frmCriteria As frmCriteria

        i = List.Bookmark
        criteria = New GReport.GCriteria
        criteria.Criteria.Value = CStr(X.Value(i, CCRIT))
        criteria.Value.Value = CStr(X.Value(i, CVALUE))
        criteria.Egality.Value = (X.Value(i, CEGAL) = GDeclaration.EEgalCriteria.EEgal)
        criteria.Name.Value = CStr(X.Value(i, CNAME))
        frmCriteria = New frmCriteria
        InitFrmCriteriaForDate(criteria, frmCriteria)
        Call frmCriteria.ShowDialog()
        If criteria.Label.Value Then
            X.Value(i, CCRIT) = CLng(criteria.Criteria.Value)
            X.Value(i, CEGAL) = CLng(IIf(criteria.Egality.Value, GDeclaration.EEgalCriteria.EEgal, GDeclaration.EEgalCriteria.ENoEgal))
            X.Value(i, CVALUE) = criteria.Value.Value
            X.Value(i, CNAME) = criteria.Name.Value
            List.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Passes the criterion, the criteria column's value items and the current period to the
    ''' criteria dialog.
    ''' </summary>
    Private Sub InitFrmCriteriaForDate(ByVal criteria As GReport.GCriteria, ByRef frmCriteria As frmCriteria)
        Dim dateDeb As GBasic.GBDate
        Dim dateEnd As GBasic.GBDate

        ' The start date has its time removed and falls back to GGlobal.UI.StartDate when the mask
        ' holds no valid date.
        dateDeb = New GBasic.GBDate(CDate(IIf(IsDate(mskDateDeb.Text), mskDateDeb.Text, GGlobal.UI.StartDate.Value)).Date)
        Dim nextDate As Date = CDate(IIf(IsDate(mskDateEnd.Text), mskDateEnd.Text, GGlobal.UI.EndDate.Value)).Date
        nextDate = nextDate.AddDays(1)
        ' This uses the same end-of-day rule as the report, so the criteria dialog sees D at
        ' 23:59:59 for an end date D. A mask that holds no valid date gives the period last used.
        dateEnd = New GBasic.GBDate(nextDate.AddSeconds(-1))

        frmCriteria.Init(criteria, List.Columns(CCRIT).ValueItems, dateDeb, dateEnd)
    End Sub
End Class
