' A window for editing and running a payment report model that is broken down by additional
' information criteria. The user picks a period or a fiscal calendar, two grouping levels, a
' detail flag, and filter rows in two grids, then runs the report or saves the model with its
' criteria. On load, an existing model is fetched by code and its criteria collections are
' flattened into the arrays X and XInfo, which back the grids List and ListInfo. Before each run
' or save, InitCollections rebuilds the collections from those arrays, so the arrays hold the
' working state. The frmLoaded flag keeps change handlers from toggling controls until loading has
' finished.
Imports VB = Microsoft.VisualBasic
Imports GUI.GUIUtility
Imports C1.Win.C1TrueDBGrid
Imports GUI.Translater
Imports System.Windows.Forms
Partial Friend Class mdiMIPaymentBook
	Inherits GGlobal.AbstractMDIForm
	''' <summary>
	''' Message numbers looked up in the EUIADMIPaymentBook domain by LoadMessage and SaveData. Each
	''' value selects one caption or error text, so renumbering an entry changes which text is
	''' shown.
	''' </summary>
	Private Enum EMIPaymentBook
		ETitle = 0
		EfraDate = 1
		ElblDeb = 2
		ElblEnd = 3
		EcmdReport = 4
		EcmdSave = 5
		EcmdClose = 6
		EssTabInfo = 7
		EcmdNewInfo = 8
		EcmdDeleteInfo = 9
		EListInfoCol1 = 10
		EListInfoCol3 = 11
		EssTabGroup = 12
		EchkDetail = 13
		EssTabLimit = 14
		EcmdNew = 15
		EcmdDelete = 16
		EListCol1 = 17
		EListCol3 = 18
		Ee1 = 19
		Ee2 = 20
		ElblCalendar = 21
		EcmdSaveTo = 22
		EListCol4 = 23
	End Enum
	
	' Variables
    Private Report As New GUIReport
	''' <summary>
	''' Key under which this form is registered in the main form's MDIs collection.
	''' Form_Initialize_Renamed sets it, and the Closed handler uses it to remove the same entry.
	''' </summary>
	Private MDIKey As String
	
	' Variable liste
    Private X As New GUI.GXArray
    ''' <summary>
    ''' Backing array for ListInfo, laid out like X. It has five columns addressed by CCRIT, CEGAL,
    ''' CVALUE, CNAME and CCODE.
    ''' </summary>
    Private XInfo As New GUI.GXArray
    ''' <summary>
    ''' Row counts of XInfo and X. The add and delete handlers change a count before resizing its
    ''' array, and UpdateContext and the double-click handlers read the counts to decide whether
    ''' editing is possible.
    ''' </summary>
    Dim nbListInfo As Short
	Dim nbList As Short
    ''' <summary>
    ''' Reset to zero in InitCollections, then passed to every FillMIColCrit call and finally to the
    ''' report's Make.
    ''' </summary>
    Dim nbInfo As Short
	
    ''' <summary>
    ''' Label and code of each visible additional information entry of the company, filled by
    ''' LoadMoreInfo and handed to FillMIColCrit when rows become criteria.
    ''' </summary>
    Dim LabelInfos As GBasic.GCollectionString
	
	''' <summary>
	''' Error texts for the period checks in cmdReport_Click. se1 is shown when the period lies
	''' outside the data configuration's range, se2 when the end precedes the start.
	''' </summary>
	Dim se1, se2 As String
	
    ''' <summary>
    ''' Additional information criteria, read from the model by LoadStatCode and rebuilt from XInfo
    ''' by FillMIColCrit.
    ''' </summary>
    Private Infos As GReport.GCollectionGCriteria
	
	''' <summary>
	''' One collection per general criterion kind, each paired in the code with its EReportCriteria
	''' value, for example PVs with ERCCashDeskModel and CDs with ERCCashDesk. LoadReport fills them
	''' from the model and InitCollections replaces them with what List holds.
	''' </summary>
	Private shifts As GReport.GCollectionGCriteria
	Private Users As GReport.GCollectionGCriteria
	Private PVs As GReport.GCollectionGCriteria
	Private CDs As GReport.GCollectionGCriteria
	Private CCS As GReport.GCollectionGCriteria
	Private TCCS As GReport.GCollectionGCriteria
	Private TCS As GReport.GCollectionGCriteria
	Private CS As GReport.GCollectionGCriteria
    Private PTypes As GReport.GCollectionGCriteria


	''' <summary>
	''' Built from Infos by MakeMoreInfoSColCrit at the end of InitCollections.
	''' </summary>
	Private SInfos As String

	''' <summary>
	''' Text forms built beside each general collection by FillColCrit and CheckColCrit.
	''' InitCollections resets them to vbNullString before every rebuild.
	''' </summary>
	Private sShifts As String
	Private SUsers As String
	Private SPVs As String
	Private SCDs As String
	Private SCCS As String
	Private STCCS As String
	Private STCS As String
	Private SCS As String
    Private SPTypes As String
	''' <summary>
	''' False while the Load handler sets controls itself, so UpdateContext and
	''' chkDetail_CheckStateChanged do nothing during loading. It becomes True just before the final
	''' UpdateContext call of the load.
	''' </summary>
	Private frmLoaded As Boolean
	''' <summary>
	''' Attaches the form to the application's main MDI form, shows that parent, then registers this
	''' child in its MDIs collection under a fresh key.
	''' </summary>
	Public Sub New()
		MyBase.New()
        InitializeComponent()
        Me.MdiParent = GGlobal.mdiMainForm
        GGlobal.mdiMainForm.Show()
        Call Me.Form_Initialize_Renamed()
	End Sub


#Region "Constantes"
    ''' <summary>
    ''' Column indices of X and XInfo, whose columns are always dimensioned 0 to 4. CCODE keeps the
    ''' raw code for rows whose CVALUE shows labels from GetContractTypeLabels.
    ''' </summary>
    Private Const CCRIT As Short = 0
    Private Const CEGAL As Short = 1
    Private Const CVALUE As Short = 2
    Private Const CNAME As Short = 3
    Private Const CCODE As Short = 4

    Private Const TABINFO As Short = 17
#End Region

#Region "Chargement du form"

    ' Load form
	Private Sub mdiMIPaymentBook_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		' variable pour etat de chargement
		frmLoaded = False
		
		' The wait cursor covers all database work of the load and is reset at the end.
		GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor
		
		' centrage de la fenêtre
		Call GGlobal.mdiMainForm.CenterMDI(Me)
		
		' Initialisation des masques de saisie
		Me.mskDateDeb.Text = GGlobal.UI.StartDate.DateFormatString()
        Me.mskDateEnd.Text = GGlobal.UI.EndDate.DateFormatString()
		
		' Order matters here. Lookups, captions and grid value items are prepared first; for an
		' existing model, Report is then fetched by RCode before LoadListes runs, because
		' LoadReport reads its criteria from Report.
		Call LoadGcmbCalendar()
		' Chargement du message
		Call LoadMessage()
		
		' InitListInfo fills ListInfo's criterion value items through LoadMoreInfo, so the codes
		' can be shown as labels once XInfo is bound in LoadListes.
		Call LoadGRPList()
        Call InitListInfo()
        Call InitList()
		' Chargement etat 
		If Not Create Then
            ' Only existing models are loaded. A new model keeps the grouping defaults from
            ' LoadGRPList and an empty calendar.
            Call GGlobal.MGUIAccount.FindReport(UI.company.Code, GDeclaration.EReportType.ERTMIPaymentBook, RCode, Report)
			
			Me.GcmbCalendar.BoundText = Report.CalendarCode.Value
			
			' A CheckState of 1 means checked. Because frmLoaded is still False, any
			' CheckStateChanged raised here is ignored, so the grouping lists are enabled directly
			' from the same flag.
			Me.chkDetail.CheckState = VB.IIf(Report.detail.Value, 1, 0)
			Me.lstGrp1.GEnabled = Report.detail.Value
			Me.lstGrp2.GEnabled = Report.detail.Value
			Me.lstGrp1.BoundText = CStr(Report.CumulType)
			Me.lstGrp2.BoundText = CStr(Report.CumulType2)
			
			' ecrire le code dans la barre de titre
			Me.Text = Me.Text & " - " & Report.Code.Value
		End If
		' chargement des listes
		Call LoadListes()
		frmLoaded = True
		
		' passage des propriétés enabled si necessaire
		Call UpdateContext()
		
		GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default
	End Sub

	''' <summary>
	''' Creates empty collections, fills them from the model when editing, then flattens them into X
	''' and XInfo and binds the arrays to the grids. Collection items are read with 1-based indexes,
	''' while array rows start at 0.
	''' </summary>
	Private Sub LoadListes()
		Infos = New GReport.GCollectionGCriteria
		
		shifts = New GReport.GCollectionGCriteria
		Users = New GReport.GCollectionGCriteria
		PVs = New GReport.GCollectionGCriteria
		CDs = New GReport.GCollectionGCriteria
		CCS = New GReport.GCollectionGCriteria
		TCCS = New GReport.GCollectionGCriteria
		TCS = New GReport.GCollectionGCriteria
		CS = New GReport.GCollectionGCriteria
        PTypes = New GReport.GCollectionGCriteria
		
		' chargement des valeurs criteres pour les rapports existants
        If Not (Me.Create) Then Call Me.LoadReport()
		
		' nbList first holds the total row count used to size X, then is reset and reused as the
		' running row index passed to each LoadCriteria call.
		nbList = 0
		
        ' The nine collection sizes are summed. For example, 2 users, 1 shift and 3 contract types
        ' give 6 rows, indices 0 to 5.
        nbList = CShort(Users.Count + shifts.Count + PVs.Count + CDs.Count + CCS.Count + TCCS.Count + TCS.Count + CS.Count + PTypes.Count)
		Me.X.Redim(0, nbList - 1, 0, 4)
		
		nbList = 0
		
		' The rows of each collection follow those already written, so the order of these calls
		' fixes the row order shown in List.
		Call LoadCriteria(Me.X, nbList, GDeclaration.EReportCriteria.ERCUser, Users)
		Call LoadCriteria(Me.X, nbList, GDeclaration.EReportCriteria.ERCShift, shifts)
		
		Call LoadCriteria(Me.X, nbList, GDeclaration.EReportCriteria.ERCCashDeskModel, PVs)
		Call LoadCriteria(Me.X, nbList, GDeclaration.EReportCriteria.ERCCashDesk, CDs)
		Call LoadCriteria(Me.X, nbList, GDeclaration.EReportCriteria.ERCContractCustomer, CCS)
		Call LoadCriteria(Me.X, nbList, GDeclaration.EReportCriteria.ERCContractCustomerType, TCCS)
		Call LoadCriteria(Me.X, nbList, GDeclaration.EReportCriteria.ERCContract, CS)
        Call LoadCriteria(Me.X, nbList, GDeclaration.EReportCriteria.ERCPaymentType, PTypes)
		
		Dim i, j As Short
		' Contract-type rows are written here: CCODE keeps the stored code and CVALUE shows the
		' labels from GetContractTypeLabels. With j = 5 and TCS.Count = 2, rows 5 and 6 are filled
		' from items 1 and 2.
		j = nbList
		For i = j To j + TCS.Count - 1
			Me.X.Value(i, CCRIT) = CLng(GDeclaration.EReportCriteria.ERCContractType)
			If TCS.Item(i - j + 1).Egality.Value Then
				Me.X.Value(i, CEGAL) = CLng(GDeclaration.EEgalCriteria.EEgal)
			Else
				Me.X.Value(i, CEGAL) = CLng(GDeclaration.EEgalCriteria.ENoEgal)
			End If
            Me.X.Value(i, CNAME) = TCS.Item(i - j + 1).Name.Value
            Me.X.Value(i, CCODE) = TCS.Item(i - j + 1).Value.Value
			Me.X.Value(i, CVALUE) = GetContractTypeLabels(TCS.Item(i - j + 1).Value.Value)
		Next 
		' After a For loop the counter is one past the last value, so nbList becomes j +
		' TCS.Count, 7 in the example above. With an empty TCS the loop does not run and nbList
		' stays at j.
		nbList = i
		
		' Delete is only enabled when at least one row exists.
		Me.cmdDelete.Enabled = (nbList <> 0)
		
		Me.X.BindToGrid(Me.List)

        ' criteres de types informations complémentaires
        '-----------------------------------------------------------------------------
        nbListInfo = CShort(Infos.Count)
        ' Same layout as X. Additional information rows keep the trimmed code in CCRIT, which
        ' ListInfo's value items show as a label; CCODE is not written here.
        Me.XInfo.Redim(0, nbListInfo - 1, 0, 4)

        For i = 0 To nbListInfo - 1
            Me.XInfo.Value(i, CCRIT) = VB.Trim(Infos.Item(i + 1).Criteria.Value)
            If Infos.Item(i + 1).Egality.Value Then
                Me.XInfo.Value(i, CEGAL) = CLng(GDeclaration.EEgalCriteria.EEgal)
            Else
                Me.XInfo.Value(i, CEGAL) = CLng(GDeclaration.EEgalCriteria.ENoEgal)
            End If
            Me.XInfo.Value(i, CNAME) = Infos.Item(i + 1).Name.Value
            Me.XInfo.Value(i, CVALUE) = Infos.Item(i + 1).Value.Value
        Next i
        ' initialisation de l'état des boutons
        Me.cmdDeleteInfo.Enabled = (nbListInfo <> 0)
        Me.XInfo.BindToGrid(Me.ListInfo)

	End Sub

    ''' <summary>
    ''' Fills the value items of List's criterion and equality columns so that the numeric codes
    ''' stored in X display as translated texts keyed by their enum values. InitFrmCriteriaForDate
    ''' later hands the criterion items to the criteria dialog as its choices, so a kind missing
    ''' here cannot be picked there.
    ''' </summary>
    Private Sub InitList()
        With Me.List.Columns(CCRIT).ValueItems
            Dim vs As New ValueItem
            vs.Value = GDeclaration.EReportCriteria.ERCShift
            vs.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, vs.Value)
            .Values.Add(vs)

            vs = New ValueItem
            vs.Value = GDeclaration.EReportCriteria.ERCUser
            vs.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, vs.Value)
            .Values.Add(vs)

            vs = New ValueItem
            vs.Value = GDeclaration.EReportCriteria.ERCCashDeskModel
            vs.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, vs.Value)
            .Values.Add(vs)

            vs = New ValueItem
            vs.Value = GDeclaration.EReportCriteria.ERCCashDesk
            vs.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, vs.Value)
            .Values.Add(vs)

            vs = New ValueItem
            vs.Value = GDeclaration.EReportCriteria.ERCPaymentType
            vs.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, vs.Value)
            .Values.Add(vs)

            vs = New ValueItem
            vs.Value = GDeclaration.EReportCriteria.ERCContractCustomer
            vs.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, vs.Value)
            .Values.Add(vs)

            vs = New ValueItem
            vs.Value = GDeclaration.EReportCriteria.ERCContractCustomerType
            vs.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, vs.Value)
            .Values.Add(vs)

            vs = New ValueItem
            vs.Value = GDeclaration.EReportCriteria.ERCContractType
            vs.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, vs.Value)
            .Values.Add(vs)

            vs = New ValueItem
            vs.Value = GDeclaration.EReportCriteria.ERCContract
            vs.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, vs.Value)
            .Values.Add(vs)

            ' With Translate set, the grid shows DisplayValue instead of the stored value.
            .Translate = True
        End With

        ' Maps EEgal and ENoEgal to their texts. List_FetchRowStyle colours rows by the same
        ' stored value.
        With List.Columns(CEGAL).ValueItems
            Dim vs As New ValueItem
            vs.Value = GDeclaration.EEgalCriteria.EEgal
            vs.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, vs.Value)
            .Values.Add(vs)

            vs = New ValueItem
            vs.Value = GDeclaration.EEgalCriteria.ENoEgal
            vs.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, vs.Value)
            .Values.Add(vs)

            .Translate = True
        End With

    End Sub

    ''' <summary>
    ''' Loads the additional information codes into ListInfo's criterion column, then builds the
    ''' same two-entry equality mapping as in List.
    ''' </summary>
    Private Sub InitListInfo()
        ' charger les critères Informations complémentaires
        LoadMoreInfo()

        With ListInfo.Columns(CEGAL).ValueItems
            Dim vs As New ValueItem
            vs.Value = GDeclaration.EEgalCriteria.EEgal
            vs.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, vs.Value)
            .Values.Add(vs)

            vs = New ValueItem
            vs.Value = GDeclaration.EEgalCriteria.ENoEgal
            vs.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, vs.Value)
            .Values.Add(vs)

            .Translate = True
        End With
    End Sub


#End Region

	
    ''' <summary>
    ''' Both grouping lists take their choices from the EUIADMIPaymentBookGrpCriteria domain and
    ''' start on the contract-customer level. For an existing model, the Load handler overwrites
    ''' BoundText with the stored CumulType values.
    ''' </summary>
    Private Sub LoadGRPList()

        With lstGrp1
            .Language = GBasicGBGlobal_definst.GB.Language
            .DatabaseName = GGlobal.UI.MDataBaseName
            .Domain = EUIAccountDomain.EUIADMIPaymentBookGrpCriteria
            .BoundText = CStr(GDeclaration.EReportCriteria.ERCContractCustomer)
        End With

        With lstGrp2
            .Language = GBasicGBGlobal_definst.GB.Language
            .DatabaseName = GGlobal.UI.MDataBaseName
            .Domain = EUIAccountDomain.EUIADMIPaymentBookGrpCriteria
            .BoundText = CStr(GDeclaration.EReportCriteria.ERCContractCustomer)
        End With

    End Sub

	Private Sub mdiMIPaymentBook_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		' Errors while closing the list connections are ignored, so the form is still removed from
		' the main form's MDIs collection.
		On Error Resume Next
		Me.lstGrp1.GConnectClose()
		Me.lstGrp2.GConnectClose()
		Me.GcmbCalendar.GConnectClose()
		On Error GoTo 0
		GGlobal.mdiMainForm.MDIs.Remove(Me.MDIKey)
	End Sub

    ''' <summary>
    ''' Queries the visible additional information entries of the current company, ordered by label.
    ''' For each entry it records the label and code in LabelInfos and adds a value item mapping
    ''' code to label in ListInfo's criterion column. The column's items are cleared first, so a
    ''' second call does not duplicate entries.
    ''' </summary>
    Private Sub LoadMoreInfo()
        Dim SQLInfos As String
        Dim rs As GBasic.GMDBResultSet
        Dim iRows As Integer
        Dim item As ValueItem

        Dim IsVisible As New GBasic.GBBoolean
        IsVisible.Value = True

        LabelInfos = New GBasic.GCollectionString

        ' Vider la liste des criteres
        Me.ListInfo.Columns(CCRIT).ValueItems.Values.Clear()

        SQLInfos = "SELECT CompanyCode,Code, Label"
        SQLInfos = SQLInfos & " FROM MoreInfo"
        SQLInfos = SQLInfos & " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal
        ' Visible is compared with a boolean converted for the database type in use.
        SQLInfos = SQLInfos & " AND Visible=" & IsVisible.VBtoSQL(GDataGDGlobal_definst.GD.BaseType)
        SQLInfos = SQLInfos & " ORDER BY Label"

        ' Charger la liste des critères
        GDataGDGlobal_definst.GD.ExecuteQueryWithResult(SQLInfos, rs, iRows)

        With Me.ListInfo.Columns(CCRIT).ValueItems

            Do While Not rs.EOF
                ' Code and label are trimmed, matching the trimmed codes that LoadListes writes
                ' into XInfo's criterion column.
                LabelInfos.Add(Trim(rs.rdoColumns("Label").Value), Trim(rs.rdoColumns("Code").Value))

                ' Ajouter un critère dans la liste 
                item = New ValueItem
                item.Value = Trim(rs.rdoColumns("Code").Value)
                item.DisplayValue = Trim(rs.rdoColumns("Label").Value)
                .Values.Add(item)

                rs.MoveNext()
            Loop
            .Translate = True
        End With

    End Sub

    ''' <summary>
    ''' Equal rows are shown in blue and different ones in red. The NumberOfRows test skips styling
    ''' while X has no rows to read.
    ''' </summary>
    Private Sub List_FetchRowStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles List.FetchRowStyle
        If Me.X.NumberOfRows <> 0 Then
            If Me.X.Value(e.Row, CEGAL) = CLng(GDeclaration.EEgalCriteria.EEgal) Then
                ' égal affiché en bleu
                e.CellStyle.ForeColor = Color.Blue
            Else
                ' différent affiché en rouge
                e.CellStyle.ForeColor = Color.Red
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same colouring as List_FetchRowStyle, read from XInfo.
    ''' </summary>
    Private Sub ListInfo_FetchRowStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles ListInfo.FetchRowStyle
        If Me.XInfo.NumberOfRows <> 0 Then
            If Me.XInfo.Value(e.Row, CEGAL) = CLng(GDeclaration.EEgalCriteria.EEgal) Then
                ' égal affiché en bleu
                e.CellStyle.ForeColor = Color.Blue
            Else
                ' différent affiché en rouge
                e.CellStyle.ForeColor = Color.Red
            End If
        End If
    End Sub

	''' <summary>
	''' Only opens the editor when a row exists, since cmdEdit_Click reads the bookmarked row.
	''' </summary>
	Private Sub List_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles List.DoubleClick
		If Me.nbList > 0 Then cmdEdit_Click(Me, New System.EventArgs())
	End Sub
    ''' <summary>
    ''' Only opens the editor when ListInfo has a row.
    ''' </summary>
    Private Sub ListInfo_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListInfo.DoubleClick
        If Me.nbListInfo > 0 Then cmdEditInfo_Click(Me, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Rebuilds every criteria collection and its text from the current array contents. It runs
    ''' before saving and before running the report, so both use exactly what the grids show.
    ''' </summary>
    Private Sub InitCollections()
        Infos = New GReport.GCollectionGCriteria

        shifts = New GReport.GCollectionGCriteria
        Users = New GReport.GCollectionGCriteria
        CDs = New GReport.GCollectionGCriteria
        PVs = New GReport.GCollectionGCriteria
        PTypes = New GReport.GCollectionGCriteria
        CCS = New GReport.GCollectionGCriteria
        TCCS = New GReport.GCollectionGCriteria
        TCS = New GReport.GCollectionGCriteria
        CS = New GReport.GCollectionGCriteria

        SUsers = vbNullString
        sShifts = vbNullString
        SPVs = vbNullString
        SCDs = vbNullString
        SCCS = vbNullString
        STCCS = vbNullString
        STCS = vbNullString
        SCS = vbNullString
        SPTypes = vbNullString

        Dim i As Short
        ' UpdateData commits a cell still being edited in List into X before the rows are read.
        Me.List.UpdateData()
        For i = 0 To nbList - 1
            ' Rows whose value is empty or "*" are skipped and produce no criterion. Each
            ' remaining row is passed to all nine FillColCrit calls, each naming one criterion
            ' kind together with its collection and text.
            If Not (Trim(CStr(X.Value(i, CVALUE))) = vbNullString Or Trim(CStr(X.Value(i, CVALUE))) = "*") Then
                GGlobal.FillColCrit(CType(Me.X.Value(i, CCRIT), GDeclaration.EReportCriteria), _
                                    CType(Me.X.Value(i, CEGAL), GDeclaration.EEgalCriteria), CStr(Me.X.Value(i, CVALUE)), _
                                    CStr(Me.X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCShift, shifts, sShifts)

                GGlobal.FillColCrit(CType(Me.X.Value(i, CCRIT), GDeclaration.EReportCriteria), _
                                    CType(Me.X.Value(i, CEGAL), GDeclaration.EEgalCriteria), CStr(Me.X.Value(i, CVALUE)), _
                                    CStr(Me.X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCUser, Users, SUsers)


                GGlobal.FillColCrit(CType(Me.X.Value(i, CCRIT), GDeclaration.EReportCriteria), _
                                    CType(Me.X.Value(i, CEGAL), GDeclaration.EEgalCriteria), CStr(Me.X.Value(i, CVALUE)), _
                                    CStr(Me.X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCCashDeskModel, PVs, SPVs)


                GGlobal.FillColCrit(CType(Me.X.Value(i, CCRIT), GDeclaration.EReportCriteria), _
                                    CType(Me.X.Value(i, CEGAL), GDeclaration.EEgalCriteria), CStr(Me.X.Value(i, CVALUE)), _
                                    CStr(Me.X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCCashDesk, CDs, SCDs)


                GGlobal.FillColCrit(CType(Me.X.Value(i, CCRIT), GDeclaration.EReportCriteria), _
                                    CType(Me.X.Value(i, CEGAL), GDeclaration.EEgalCriteria), CStr(Me.X.Value(i, CVALUE)), _
                                    CStr(Me.X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCContractCustomer, CCS, SCCS)


                GGlobal.FillColCrit(CType(Me.X.Value(i, CCRIT), GDeclaration.EReportCriteria), _
                                    CType(Me.X.Value(i, CEGAL), GDeclaration.EEgalCriteria), CStr(Me.X.Value(i, CVALUE)), _
                                    CStr(Me.X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCPaymentType, PTypes, SPTypes)

                GGlobal.FillColCrit(CType(Me.X.Value(i, CCRIT), GDeclaration.EReportCriteria), _
                                    CType(Me.X.Value(i, CEGAL), GDeclaration.EEgalCriteria), CStr(Me.X.Value(i, CVALUE)), _
                                    CStr(Me.X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCContractCustomerType, TCCS, STCCS)


                ' Contract-type rows pass CCODE rather than CVALUE, because CVALUE only holds the
                ' display labels, and they add a final True argument that the other calls do not.
                GGlobal.FillColCrit(CType(Me.X.Value(i, CCRIT), GDeclaration.EReportCriteria), _
                                    CType(Me.X.Value(i, CEGAL), GDeclaration.EEgalCriteria), CStr(Me.X.Value(i, CCODE)), _
                                    CStr(Me.X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCContractType, TCS, STCS, True)

                GGlobal.FillColCrit(CType(Me.X.Value(i, CCRIT), GDeclaration.EReportCriteria), _
                                    CType(Me.X.Value(i, CEGAL), GDeclaration.EEgalCriteria), CStr(Me.X.Value(i, CVALUE)), _
                                    CStr(Me.X.Value(i, CNAME)), GDeclaration.EReportCriteria.ERCContract, CS, SCS)
            End If
        Next i

        ' CheckColCrit runs once per collection, with its matching text, after all rows have been
        ' offered.
        CheckColCrit(shifts, sShifts)

        CheckColCrit(Users, SUsers)
        CheckColCrit(PVs, SPVs)
        CheckColCrit(CDs, SCDs)
        CheckColCrit(CCS, SCCS)
        CheckColCrit(TCCS, STCCS)
        CheckColCrit(TCS, STCS)
        CheckColCrit(CS, SCS)
        CheckColCrit(PTypes, SPTypes)

        '' critère informations complémentaires
        Me.nbInfo = 0
        ' Additional information rows are not tested for an empty or "*" value; each one goes to
        ' FillMIColCrit with LabelInfos, and nbInfo is updated along the way.
        For i = 0 To nbListInfo - 1
            Call FillMIColCrit(CStr(Me.XInfo.Value(i, CCRIT)), CType(Me.XInfo.Value(i, CEGAL), GDeclaration.EEgalCriteria), CStr(Me.XInfo.Value(i, CVALUE)), _
                                CStr(Me.XInfo.Value(i, CNAME)), Me.LabelInfos, Me.Infos, Me.nbInfo)
        Next i
        ' SInfos is produced from the finished Infos collection.
        Call MakeMoreInfoSColCrit(Me.Infos, Me.SInfos)
    End Sub


	' charge les criteres du rapport
	Private Sub LoadReport()
		' Each load runs only while all earlier ones succeeded. After the first failure, the
		' remaining collections stay as the empty ones created in LoadListes, and the outcome is
		' not reported to the caller.
		Dim found As Boolean = True

        If found Then found = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCShift, shifts)
        If found Then found = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCUser, Users)
        If found Then found = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCashDeskModel, PVs)
        If found Then found = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCCashDesk, CDs)
        If found Then found = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCPaymentType, PTypes)

        If found Then found = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCContractCustomer, CCS)
        If found Then found = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCContractCustomerType, TCCS)
        If found Then found = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCContractType, TCS)
        If found Then found = Report.LoadCriteria(GDeclaration.EReportCriteria.ERCContract, CS)

		' Additional information criteria come through LoadStatCode rather than LoadCriteria.
		If found Then found = Report.LoadStatCode(Infos)
	End Sub

	'Sub de d'initialisation depuis le formulaire MdiMain
	Private Sub Form_Initialize_Renamed()
		'on donne à la clé la valeur du prochain MDI
		MDIKey = Trim(Str(GGlobal.mdiMainForm.MDIKey))
		'on utilise cette clé pour ajouter le formulaire à la collection des MDIs
		Call GGlobal.mdiMainForm.MDIs.Add(Me, MDIKey)
		'on incrémente la clé
		GGlobal.mdiMainForm.MDIKey = GGlobal.mdiMainForm.MDIKey + 1
		
	End Sub
	
	
	''' <summary>
	''' On every activation, the start-date mask gets focus and the report button's click is passed
	''' to HandleShowReport as a callback.
	''' </summary>
	Private Sub mdiMIPaymentBook_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        Me.mskDateDeb.Focus()
        HandleShowReport(AddressOf Me.cmdReport.PerformClick, Nothing)
	End Sub

	''' <summary>
	''' A new model first asks frmNewModel for its identity, sharing the same Report object. If that
	''' dialog sets cal, the save is abandoned; existing models are saved straight away under their
	''' current code.
	''' </summary>
	Private Sub CmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
		
		
		Dim frmNewModel As New frmNewModel
		
		
		If Create Then
			
			frmNewModel.Report = Report
            frmNewModel.RType = GDeclaration.EReportType.ERTMIPaymentBook
			frmNewModel.ShowDialog()
			If frmNewModel.cal Then Exit Sub
		End If
		
		Call SaveData()
		
	End Sub
    ''' <summary>
    ''' Any edit of the period reruns UpdateContext, which revalidates the period and enables or
    ''' disables the report button.
    ''' </summary>
    Private Sub mskDateDeb_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateDeb.Change
        Call UpdateContext()

    End Sub
    Private Sub mskDateEnd_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateEnd.Change
        Call UpdateContext()
    End Sub

	''' <summary>
	''' ShowPeriod fills the three objects passed in. The masks are overwritten only when Cancel
	''' stays False, and writing them raises their Change handlers.
	''' </summary>
	Private Sub cmdPeriod_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPeriod.Click
		
		Dim DateDeb As New GBasic.GBDate
		Dim DateFin As New GBasic.GBDate
		Dim Cancel As New GBasic.GBBoolean

        GUIGeskiGUIGlobal_definst.GUG.ShowPeriod(DateDeb, DateFin, Cancel)
		If Cancel.Value = False Then
			'renseigner les dates
			Me.mskDateDeb.Text = DateDeb.DateFormatString()
			Me.mskDateEnd.Text = DateFin.DateFormatString()
		End If
		DateDeb = Nothing
		DateFin = Nothing
		Cancel = Nothing
	End Sub

	''' <summary>
	''' Sets up the calendar combo to list the company's fiscal-model calendars. The bound value is
	''' the code trimmed on both sides, and the shown text is the code followed by the label.
	''' </summary>
	Private Sub LoadGcmbCalendar()
		Dim SQL As String
		
		' charge les calendriers dans le gcombo
		SQL = "SELECT LTRIM(rtrim(Code)) AS SCode, Code + ' ' + Label AS SLabel"
		SQL = SQL & " FROM Calendar"
		SQL = SQL & " WHERE CompanyCode" & UI.company.Code.VBtoSQLEgal
		SQL = SQL & " AND Type=" & GDeclaration.ECalendarType.ECTFiscalModel
		
		Me.GcmbCalendar.DSN = GDataGDGlobal_definst.GD.DSN
		Me.GcmbCalendar.SQL = SQL
		Me.GcmbCalendar.BoundColumn = "SCode"
		Me.GcmbCalendar.ListField = "SLabel"
	End Sub
	
	Private Sub GcmbCalendar_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GcmbCalendar.Change
		Call UpdateContext()
	End Sub
	
	''' <summary>
	''' Choosing a calendar disables the manual period fields and the period picker; clearing it
	''' enables them again. The report button follows the period validity check even when a calendar
	''' is chosen, and each edit button needs at least one row in its grid.
	''' </summary>
	Private Sub UpdateContext()

        If frmLoaded Then

            Me.mskDateDeb.GEnabled = (GcmbCalendar.BoundText = vbNullString)
            Me.mskDateEnd.GEnabled = (GcmbCalendar.BoundText = vbNullString)
            Me.cmdPeriod.Enabled = (GcmbCalendar.BoundText = vbNullString)
				
            Me.cmdReport.Enabled = GUIGUIGlobal_definst.GU.IsPeriodFieldValid(Me.mskDateDeb.Text, Me.mskDateEnd.Text, Me.lblDeb, Me.lblEnd)
            Me.cmdEdit.Enabled = (Me.nbList > 0)
            Me.cmdEditInfo.Enabled = (Me.nbListInfo > 0)
			
        End If
			
	End Sub
	
	''' <summary>
	''' Writes the model and all its criteria in one transaction. The grids are first turned into
	''' collections, existing criteria are deleted, the model header is added or updated, and each
	''' collection is linked in turn. The first failing step sets found to False, which skips every
	''' later step, and EndTransaction receives that outcome.
	''' </summary>
	Private Sub SaveData()
		
		Dim found As Boolean = True
		
		' The period is remembered only when both masks hold a valid date.
		If IsDate(Me.mskDateDeb.Text) And IsDate(Me.mskDateEnd.Text) Then
			GGlobal.UI.StartDate.Value = CDate(Me.mskDateDeb.Text)
            UI.EndDate.Value = CDate(Me.mskDateEnd.Text)
		End If
		
		GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor
		
		Call Me.InitCollections()
		
		MDB.BeginTransaction()

		' supprimer tous les critères de l'état courant
		If Not Create Then found = Me.Report.DeleteAllCriteria()
		
		If found Then
			' The grouping levels, detail flag and calendar code are copied onto Report before
			' AddNew or Update, so they are stored with the model header.
			Report.CumulType = CShort(Me.lstGrp1.BoundText)
			Report.CumulType2 = CShort(Me.lstGrp2.BoundText)
			Report.detail.Value = (Me.chkDetail.CheckState = 1)
			Report.CalendarCode.Value = Me.GcmbCalendar.BoundText
			
			' Sauvegarder le rapport
			If Create Then
				found = Report.AddNew()
			Else
				found = Report.Update()
			End If
			
			Dim i As Short
			
			If found Then
                If Not shifts Is Nothing Then
                    For i = 1 To shifts.Count
                        found = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCShift, shifts.Item(i), GDeclaration.ECriteriaType.ECTGeneral)
                        If Not found Then Exit For
                    Next i
                End If
            End If
            If found Then
                If Not PVs Is Nothing Then
                    For i = 1 To PVs.Count
                        found = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCashDeskModel, PVs.Item(i), GDeclaration.ECriteriaType.ECTGeneral)
                        If Not found Then Exit For
                    Next i
                End If
            End If

            If found Then
                If Not Users Is Nothing Then
                    For i = 1 To Users.Count
                        found = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCUser, Users.Item(i), GDeclaration.ECriteriaType.ECTGeneral)
                        If Not found Then Exit For
                    Next i
                End If
            End If
            If found Then
                If Not CDs Is Nothing Then
                    For i = 1 To CDs.Count
                        found = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCCashDesk, CDs.Item(i), GDeclaration.ECriteriaType.ECTGeneral)
                        If Not found Then Exit For
                    Next i
                End If
            End If
            If found Then
                If Not CCS Is Nothing Then
                    For i = 1 To CCS.Count
                        found = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCContractCustomer, CCS.Item(i), GDeclaration.ECriteriaType.ECTGeneral)
                        If Not found Then Exit For
                    Next i
                End If
            End If
            If found Then
                If Not TCCS Is Nothing Then
                    For i = 1 To TCCS.Count
                        found = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCContractCustomerType, TCCS.Item(i), GDeclaration.ECriteriaType.ECTGeneral)
                        If Not found Then Exit For
                    Next i
                End If
            End If
            If found Then
                If Not TCS Is Nothing Then
                    For i = 1 To TCS.Count
                        found = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCContractType, TCS.Item(i), GDeclaration.ECriteriaType.ECTGeneral)
                        If Not found Then Exit For
                    Next i
                End If
            End If

            If found Then
                If Not CS Is Nothing Then
                    For i = 1 To CS.Count
                        found = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCContract, CS.Item(i), GDeclaration.ECriteriaType.ECTGeneral)
                        If Not found Then Exit For
                    Next i
                End If
            End If

            If found Then
                If Not PTypes Is Nothing Then
                    For i = 1 To PTypes.Count
                        found = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCPaymentType, PTypes.Item(i), GDeclaration.ECriteriaType.ECTGeneral)
                        If Not found Then Exit For
                    Next i
                End If
            End If

			
            ' Additional information criteria are linked as ECTStatistic, while all other kinds
            ' are linked as ECTGeneral.
            If found Then
                If Not Infos Is Nothing Then
                    For i = 1 To Infos.Count
                        found = Report.AddLinkCriteria(GDeclaration.EReportCriteria.ERCMoreInfo, Infos.Item(i), GDeclaration.ECriteriaType.ECTStatistic)
                        If Not found Then Exit For
                    Next i
                End If
            End If
        End If

        ' Create is cleared once the save succeeds, so the next save goes through Update.
        If found Then Me.Create = False
        MDB.EndTransaction(found)
        ' On failure the cursor is reset before the error is shown, and the window title is left
        ' unchanged.
        If Not found Then
            GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default
            GUI.GErrorMessage.Display(GAccountGAGlobal_definst.GA.Error, True)
            Exit Sub
        End If

        ' ecrire le titre dans la barre de titre
        Me.Text = MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBook, EMIPaymentBook.ETitle) & " - " & Report.Code.Value

        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
	
	' Edition d'un critere dates de valeur existantes
	Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click
		' The grid's bookmark is used as the row index into X, so grid rows and array rows must
		' stay in the same order.
		Dim i As Short = CShort(List.Bookmark)
		
		Dim criteria As New GReport.GCriteria
		criteria.Criteria.Value = CStr(X.Value(i, CCRIT))
		criteria.Egality.Value = (X.Value(i, CEGAL) = 0)
		criteria.Name.Value = CStr(X.Value(i, CNAME))
		
		' A criterion value of 33 takes its value from CCODE instead of CVALUE, so the dialog
		' receives the stored code rather than the labels shown in the grid. The same split
		' applies when the row is written back.
		If CLng(criteria.Criteria.Value) <> 33 Then
			criteria.Value.Value = CStr(X.Value(i, CVALUE))
		Else
			criteria.Value.Value = CStr(X.Value(i, CCODE))
		End If
		
		' The dialog works on this criteria object, and the lines below read its fields back;
		' criteria.Label tells whether anything was changed.
		Dim frmCriteria As New frmCriteria
		Call Me.InitFrmCriteriaForDate(criteria, frmCriteria)
		frmCriteria.ShowDialog()
		
		' modification effectuée ?
		If criteria.Label.Value Then
			' maj ligne
            X.Value(i, CCRIT) = CLng(criteria.Criteria.Value)
			X.Value(i, CEGAL) = CLng(VB.IIf(criteria.Egality.Value, GDeclaration.EEgalCriteria.EEgal, GDeclaration.EEgalCriteria.ENoEgal))
			X.Value(i, CNAME) = criteria.Name.Value
			
			' For other criteria CCODE is cleared, so a row that changes kind does not keep a code
			' from its previous kind.
			If CLng(criteria.Criteria.Value) <> 33 Then
				' valeur operateur logique
				X.Value(i, CCODE) = vbNullString
				X.Value(i, CVALUE) = criteria.Value.Value
			Else
				' type de contrat
				X.Value(i, CCODE) = criteria.Value.Value
				X.Value(i, CVALUE) = GetContractTypeLabels(criteria.Value.Value)
			End If
			List.Refresh()
		End If
		
	End Sub

	''' <summary>
	''' Gives the dialog the criterion column's value items as choices, plus a date range. Each
	''' bound is the mask's date when it is valid, otherwise the stored global date, and the end is
	''' moved to the last second of its day; for example, an end of 31/01 becomes 31/01 23:59:59.
	''' </summary>
	Private Sub InitFrmCriteriaForDate(ByVal criteria As GReport.GCriteria, ByRef frmCriteria As frmCriteria)
		
        Dim DateDeb As New GBasic.GBDate(CDate(IIf(IsDate(mskDateDeb.Text), mskDateDeb.Text, GGlobal.UI.StartDate.Value)).Date)
        Dim DateFin As New GBasic.GBDate(CDate(IIf(IsDate(mskDateEnd.Text), mskDateEnd.Text, GGlobal.UI.EndDate.Value)).Date.AddDays(1).AddSeconds(-1))

		
		frmCriteria.Init(criteria, Me.List.Columns(CCRIT).ValueItems, DateDeb, DateFin)
		
	End Sub

	''' <summary>
	''' Same flow as cmdEdit_Click but on XInfo, with the literal columns 0 to 4 standing for CCRIT,
	''' CEGAL, CVALUE, CNAME and CCODE.
	''' </summary>
	Private Sub cmdEditInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditInfo.Click
		Dim i As Short = CShort(ListInfo.Bookmark)
		
		Dim criteria As New GReport.GCriteria
        criteria.Criteria.Value = CStr(XInfo.Value(i, 0))
        criteria.Value.Value = CStr(XInfo.Value(i, 2))
        criteria.Egality.Value = (XInfo.Value(i, 1) = 0)
        criteria.Name.Value = CStr(XInfo.Value(i, 3))
		
		Dim frmCriteria As New frmCriteria
		Call Me.InitFrmCriteriaForPaymentMoreInfo(criteria, frmCriteria)
		frmCriteria.ShowDialog()
		
		' modification effectuée ?
		If criteria.Label.Value Then
			' maj ligne
            XInfo.Value(i, 0) = criteria.Criteria.Value
            XInfo.Value(i, 1) = CLng(VB.IIf(criteria.Egality.Value, GDeclaration.EEgalCriteria.EEgal, GDeclaration.EEgalCriteria.ENoEgal))
            XInfo.Value(i, 2) = criteria.Value.Value
            XInfo.Value(i, 3) = criteria.Name.Value
			' valeur operateur logique
            XInfo.Value(i, 4) = vbNullString
			
			ListInfo.Refresh()
		End If
		
	End Sub

	''' <summary>
	''' Same period bounds as InitFrmCriteriaForDate, but the dialog is opened for the ERCMoreInfo
	''' kind with ListInfo's codes as choices.
	''' </summary>
	Private Sub InitFrmCriteriaForPaymentMoreInfo(ByVal criteria As GReport.GCriteria, ByRef frmCriteria As frmCriteria)
		
        Dim DateDeb As New GBasic.GBDate(CDate(IIf(IsDate(mskDateDeb.Text), mskDateDeb.Text, GGlobal.UI.StartDate.Value)).Date)
        Dim DateFin As New GBasic.GBDate(CDate(IIf(IsDate(mskDateEnd.Text), mskDateEnd.Text, GGlobal.UI.EndDate.Value)).Date.AddDays(1).AddSeconds(-1))
		
        frmCriteria.Init(GDeclaration.EReportCriteria.ERCMoreInfo, criteria, ListInfo.Columns(CCRIT).ValueItems, DateDeb, DateFin)
		
	End Sub


	''' <summary>
	''' The grouping lists apply only when detail is checked. Changes during loading are ignored,
	''' because the Load handler sets the lists itself.
	''' </summary>
	Private Sub chkDetail_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkDetail.CheckStateChanged
		If Me.frmLoaded Then
			lstGrp1.GEnabled = (chkDetail.CheckState = 1)
			lstGrp2.GEnabled = (chkDetail.CheckState = 1)
		End If
	End Sub

#Region "Evènements de la barre d'outils"


    ' Sub de creation d'un critere dates de valeur present sur requête a l'existant
    Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
        ' New rows start as an equal payment-type criterion with no value or name, and nothing is
        ' added unless the dialog returns OK.
        Dim criteria As New GReport.GCriteria
        criteria.Criteria.Value = GDeclaration.EReportCriteria.ERCPaymentType
        criteria.Egality.Value = True
        criteria.Value.Value = vbNullString
        criteria.Name.Value = vbNullString

        Dim frmCriteria As New frmCriteria
        Call Me.InitFrmCriteriaForDate(criteria, frmCriteria)

        If frmCriteria.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub

        ' sauvegarder la ligne de critere
        Me.nbList = CShort(Me.nbList + 1)

        ' For the first row the array is redimensioned to exactly one row, since X may hold none
        ' yet. Otherwise pending edits are committed and one row is inserted at index nbList - 1,
        ' which the lines below fill.
        If Me.nbList <> 1 Then
            Me.List.UpdateData()
            Me.X.Insert(1, Me.nbList - 1)
        Else
            Me.X.Redim(0, Me.nbList - 1, 0, 4)
        End If

        Me.X.Value(Me.nbList - 1, Me.CCRIT) = CLng(criteria.Criteria.Value)
        Me.X.Value(Me.nbList - 1, Me.CEGAL) = CLng(VB.IIf(criteria.Egality.Value, GDeclaration.EEgalCriteria.EEgal, GDeclaration.EEgalCriteria.ENoEgal))
        Me.X.Value(Me.nbList - 1, Me.CNAME) = criteria.Name.Value
        If CLng(criteria.Criteria.Value) <> 33 Then
            Me.X.Value(Me.nbList - 1, Me.CVALUE) = criteria.Value.Value
            Me.X.Value(Me.nbList - 1, Me.CCODE) = vbNullString
        Else
            Me.X.Value(Me.nbList - 1, Me.CCODE) = criteria.Value.Value
            Me.X.Value(Me.nbList - 1, Me.CVALUE) = GGlobal.GetContractTypeLabels(criteria.Value.Value)
        End If

        ' Selects the new last row so that it is visible.
        Me.List.Bookmark = Me.nbList - 1
        Me.List.Refresh()

        ' initialisation de l'état des boutons
        Me.cmdDelete.Enabled = True
        Call Me.UpdateContext()
    End Sub

    Private Sub cmdNewInfo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNewInfo.Click
        ' sub gérant l'édition d'un critere realisable pour chacunes des lignes
        ' note : valeur non utilisée et donc à vide

        ' creation d'un objet criteria
        Dim criteria As New GReport.GCriteria
        ' The proposed criterion is the first value item of ListInfo's criterion column, which
        ' LoadMoreInfo fills in label order, so the alphabetically first entry is offered.
        criteria.Criteria.Value = CStr(ListInfo.Columns(Me.CCRIT).ValueItems.Values.Item(0).Value)

        criteria.Egality.Value = True
        criteria.Value.Value = vbNullString
        criteria.Name.Value = vbNullString

        ' faire appel à la form critères
        Dim frmCriteria As New frmCriteria
        Call Me.InitFrmCriteriaForPaymentMoreInfo(criteria, frmCriteria)

        If frmCriteria.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub

        ' sauvegarder la ligne de critere
        Me.nbListInfo = CShort(Me.nbListInfo + 1)

        ' Same growth rule as in cmdNew_Click: redimension for the first row, otherwise commit
        ' edits and insert one row at index nbListInfo - 1.
        If Me.nbListInfo <> 1 Then
            Me.ListInfo.UpdateData()
            Me.XInfo.Insert(1, Me.nbListInfo - 1)
        Else
            Me.XInfo.Redim(0, Me.nbListInfo - 1, 0, 4)
        End If

        Me.XInfo.Value(Me.nbListInfo - 1, Me.CCRIT) = criteria.Criteria.Value
        Me.XInfo.Value(Me.nbListInfo - 1, Me.CEGAL) = CLng(VB.IIf(criteria.Egality.Value, GDeclaration.EEgalCriteria.EEgal, GDeclaration.EEgalCriteria.ENoEgal))
        Me.XInfo.Value(Me.nbListInfo - 1, Me.CVALUE) = criteria.Value.Value
        Me.XInfo.Value(Me.nbListInfo - 1, Me.CNAME) = criteria.Name.Value
        Me.XInfo.Value(Me.nbListInfo - 1, Me.CCODE) = vbNullString

        Me.ListInfo.Bookmark = Me.nbListInfo - 1
        Me.ListInfo.Refresh()

        ' initialisation de l'état des boutons
        Me.cmdDeleteInfo.Enabled = True
        Call Me.UpdateContext()
    End Sub

	''' <summary>
	''' Runs the report from the current screen state. It commits grid edits, validates and stores
	''' the period, rebuilds the criteria collections, then calls Make, Header and Edit on a new
	''' GReportMIPaymentBook; Header and Edit run only when Make succeeds.
	''' </summary>
	Private Sub cmdReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReport.Click
		
		Dim ESumType As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim ESumType2 As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim MIPaymentBook As New GReport.GReportMIPaymentBook
		Dim DateDeb As New GBasic.GBDate
		Dim DateFin As New GBasic.GBDate
		Dim detail As Boolean
		
		Dim titleLabel As New GBasic.GBString
		Dim s As GBasic.GBString = Nothing

		Dim found As Boolean
		
		Me.Refresh()
		
		' maj de la liste des critères
		Me.List.UpdateData()
		Me.ListInfo.UpdateData()

		
		' Est-ce que la date de début est inférieure à la date de fin 
        DateDeb.Value = CDate(Me.mskDateDeb.Text)
        DateFin.Value = CDate(Me.mskDateEnd.Text)
		
		' The period becomes the user's default before it is checked, so a period rejected below
		' is still stored.
		GGlobal.UI.StartDate.Value = DateDeb.Value
        UI.EndDate.Value = DateFin.Value
		
        ' se1 is shown when the start lies before, or the end after, the range in the data
        ' configuration; se2 when the end precedes the start. For example, a start of 10/03 and an
        ' end of 05/03, both inside the range, gives se2.
        If DateDiff(DateInterval.Second, DateDeb.Value, GDataGDGlobal_definst.GD.GDConfig.StartDate.Value) > 0 Or DateDiff(DateInterval.Second, DateFin.Value, GDataGDGlobal_definst.GD.GDConfig.EndDate.Value) < 0 Then
			' Sinon erreur fatale
            GUI.GErrorMessage.DisplaySingleMessage(se1)
            Exit Sub
        ElseIf DateDiff(DateInterval.Second, DateFin.Value, DateDeb.Value) > 0 Then
            GUI.GErrorMessage.DisplaySingleMessage(se2)
            Exit Sub
		End If
		
		' affichage du sablier
		GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor
		
		' The end is pushed to the last second of its day so the whole end date is included; for
		' example, 31/03 becomes 31/03 23:59:59.
		DateFin.Value = DateAdd(DateInterval.Day, 1, DateFin.Value)
		DateFin.Value = DateAdd(DateInterval.Second, -1, DateFin.Value)
		
		' initialisation des collections
        Call InitCollections()

		
		detail = (Me.chkDetail.CheckState = 1)
		
        ' The bound codes of the grouping lists are cast to the sale-book grouping enum that Make
        ' and Edit take.
        ESumType = CType(CShort(Me.lstGrp1.BoundText), GReport.GDeclaration.ESaleBookGrpCriteria)
        ESumType2 = CType(CShort(Me.lstGrp2.BoundText), GReport.GDeclaration.ESaleBookGrpCriteria)

		' s stays Nothing when no calendar is chosen; otherwise it carries the calendar code to
		' Make, Header and Edit.
		If Me.GcmbCalendar.BoundText <> vbNullString Then
			s = New GBasic.GBString
			s.Value = Me.GcmbCalendar.BoundText
		End If
		'execution du rapport

		found = MIPaymentBook.Make(UI.company.Code, Infos, nbInfo, shifts, Users, CDs, PVs, CCS, TCCS, TCS, CS, PTypes, DateDeb, DateFin, ESumType, ESumType2, detail, s, GGlobal.mdiMainForm.MyStatusBar)
		
		If found Then
			
			' Edition du header
			' Interessant d'afficher la date de fin reelle'
            DateFin.Value = CDate(Me.mskDateEnd.Text)
			
			' Header receives the end date as typed, without the end-of-day time added for Make.
			Call MIPaymentBook.Header(UI.company, Infos, shifts, Users, CDs, PVs, CCS, TCCS, TCS, CS, PTypes, DateDeb, DateFin, s)
			
			'Insérer le nom de l'état dans la liste des titres
            If Report.Label.Value <> vbNullString And GGlobal.UI.ReportNameFromModel Then
                ' The title carries the model's label and code only when the model has a label and
                ' ReportNameFromModel is on; otherwise titleLabel is passed as created.
                titleLabel.Value = Report.Label.Value & " (" & Report.Code.Value & ")"
			End If
			
			' Edition dans table commune et ecran
			Call MIPaymentBook.Edit(GUI.GReportViewer.DestinationEnum.EWindow, ESumType, ESumType2, detail, titleLabel, s)
			
		End If
		
		' effacer la ligne du statusbar
		GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, vbNullString)
		
		' The status bar and cursor are reset whether or not Make succeeded, and the error is
		' shown afterwards.
		GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default
		
		
		' Erreur possible si rapport vide, seul la table commune existe
		
		If Not found Then GUI.GErrorMessage.Display(GAccountGAGlobal_definst.GA.Error, True)

	End Sub
	
	''' <summary>
	''' Always opens frmNewModel, prefilled with the current code and label. The dialog's Create
	''' decides whether SaveData adds a new model or updates the existing one, and cal abandons the
	''' save.
	''' </summary>
	Private Sub CmdSaveTo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSaveTo.Click
		Dim frmNewModel As New frmNewModel
		
		frmNewModel.Report = Report
        frmNewModel.RType = GDeclaration.EReportType.ERTMIPaymentBook
		frmNewModel.RDefaultCode = Me.RCode.Value
		frmNewModel.RDefaultLabel = Me.RLabel.Value
		frmNewModel.ShowDialog()
		
		If frmNewModel.cal Then Exit Sub
		
		Create = frmNewModel.Create
		Call SaveData()
		
	End Sub


	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
#End Region

    ' Sub generique de suppression d'un critere submit ou select
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        ' Any runtime error jumps to lCancel at the end, skipping the remaining steps, including
        ' UpdateContext.
        On Error GoTo lCancel
        ' On cherche la ligne à  supprimer
        Dim i As Integer = List.Bookmark

        If GUI.GMessageBox.Display() = MsgBoxResult.Yes Then

            ' The count is decremented before the array row is removed, and UpdateData is called
            ' only while rows remain. The selection then moves to the previous row, or to row 0
            ' when the first row was deleted.
            Me.nbList = CShort(Me.nbList - 1)

            If Me.nbList <> 0 Then Me.List.UpdateData()

            ' supprimer le tableau de my struct
            Me.X.Delete(1, i)

            If Me.nbList > 0 Then
                If i > 0 Then
                    Me.List.Bookmark = i - 1
                Else
                    Me.List.Bookmark = 0
                End If
            End If
            Me.List.Refresh()

            ' activer ou désactiver les boutons
            If Me.nbList = 0 Then Me.cmdDelete.Enabled = False
        End If

        Call Me.UpdateContext()
lCancel:
    End Sub


    ' Sub generique de suppression d'un critere submit ou select
    Private Sub CmdDeleteInfo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDeleteInfo.Click
        ' Same flow as cmdDelete_Click for XInfo and ListInfo, including the jump to lCancel on
        ' any error.
        On Error GoTo lCancel
        ' On cherche la ligne à  supprimer
        Dim i As Integer = Me.ListInfo.Bookmark

        If GUI.GMessageBox.Display() = MsgBoxResult.Yes Then

            Me.nbListInfo = CShort(Me.nbListInfo - 1)

            If Me.nbListInfo <> 0 Then Me.ListInfo.Update()

            Me.XInfo.Delete(1, i)

            If Me.nbListInfo > 0 Then
                If i > 0 Then
                    Me.ListInfo.Bookmark = i - 1
                Else
                    Me.ListInfo.Bookmark = 0
                End If
            End If
            Me.ListInfo.Refresh()

            ' activer ou désactiver les boutons
            If Me.nbListInfo = 0 Then Me.cmdDeleteInfo.Enabled = False
        End If

        Call Me.UpdateContext()
lCancel:
    End Sub

	' Sub de positionement des libelles
	Private Sub LoadMessage()
        ' Sets every caption from the EUIADMIPaymentBook messages using the EMIPaymentBook
        ' numbers, while both edit buttons use the global Edit text. It also fills se1 and se2,
        ' which cmdReport_Click shows when the period checks fail.
        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBook, EMIPaymentBook.ETitle)

        Me.SSTab.TabPages(0).Text = MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBook, EMIPaymentBook.EssTabInfo)
        Me.SSTab.TabPages(1).Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBook, EMIPaymentBook.EssTabGroup)
        Me.SSTab.TabPages(2).Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBook, EMIPaymentBook.EssTabLimit)
        Me.cmdReport.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBook, EMIPaymentBook.EcmdReport)
        Me.cmdSave.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBook, EMIPaymentBook.EcmdSave)
        Me.CmdSaveTo.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBook, EMIPaymentBook.EcmdSaveTo)
        Me.cmdClose.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBook, EMIPaymentBook.EcmdClose)
        Me.fraDate.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBook, EMIPaymentBook.EfraDate)
        Me.lblDeb.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBook, EMIPaymentBook.ElblDeb)
        Me.lblEnd.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBook, EMIPaymentBook.ElblEnd)
        Me.lblCalendar.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBook, EMIPaymentBook.ElblCalendar)
        se1 = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBook, EMIPaymentBook.Ee1)
        se2 = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBook, EMIPaymentBook.Ee2)
        Me.chkDetail.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBook, EMIPaymentBook.EchkDetail)
        Me.cmdNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBook, EMIPaymentBook.EcmdNew)
        Me.cmdDelete.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBook, EMIPaymentBook.EcmdDelete)
        Me.cmdEdit.Text = GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EEdit)

        Me.cmdNewInfo.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBook, EMIPaymentBook.EcmdNewInfo)
        Me.cmdDeleteInfo.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBook, EMIPaymentBook.EcmdDeleteInfo)
        Me.cmdEditInfo.Text = GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EEdit)

        Me.List.Columns(Me.CCRIT).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBook, EMIPaymentBook.EListCol1)
        Me.List.Columns(Me.CVALUE).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBook, EMIPaymentBook.EListCol3)
        Me.List.Columns(Me.CNAME).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBook, EMIPaymentBook.EListCol4)

        Me.ListInfo.Columns(Me.CCRIT).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBook, EMIPaymentBook.EListInfoCol1)
        Me.ListInfo.Columns(Me.CVALUE).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBook, EMIPaymentBook.EListInfoCol3)
        ' ListInfo's name column reuses List's EListCol4 caption.
        Me.ListInfo.Columns(Me.CNAME).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMIPaymentBook, EMIPaymentBook.EListCol4)
	End Sub

End Class
