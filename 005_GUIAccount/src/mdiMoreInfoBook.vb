' Edits and runs a saved report model. The user chooses a period, an optional calendar, three
' grouping levels, a company and two lists of filter criteria, then either previews the report or
' saves these settings under the model. The general criteria are kept as rows in X, bound to the
' grid List, and the MoreInfo criteria as rows in XInfo, bound to ListInfo; buttons and the
' frmCriteria dialog edit those rows. InitCollections rebuilds one GCollectionGCriteria per
' criterion kind from the rows, and both cmdReport_Click and SaveData call it first, so what is
' printed or stored matches the grids at that moment. On load, an existing model is read by
' LoadReport into the same collections and copied into the rows by LoadListes, while frmLoaded
' keeps the change handlers inert until loading has finished.
Imports GReport.GDeclaration
Imports GUI.GDeclaration

Partial Friend Class mdiMoreInfoBook
    Inherits GGlobal.AbstractMDIForm

    ''' <summary>
    ''' Each member's position is the message number passed to FindMessage in the
    ''' EUIADMoreInfoBook group. Inserting, removing or reordering a member changes which
    ''' text every later label loads, so new entries go at the end.
    ''' </summary>
    Private Enum ELabel
        ETitle
        ELClose
        EColCrit
        EColvalue
        EcmdNew
        EcmdSup
        Elblexp
        ETab1
        ETab2
        ETab3
        EcmdReport
        EFraDates
        EDateDeb
        EDateFin
        ''' <summary>
        ''' E1 and E2 are not control labels: LoadMessage stores their texts in se1 and se2, and
        ''' cmdReport_Click shows them when the period checks fail.
        ''' </summary>
        E1
        E2
        EcmdSave
        EchkDetail
        EchkRefUnit
        ElblCalendar
        EcmdSaveTo
        EchkRefInfoBefore
        EColName
    End Enum

    ''' <summary>
    ''' Model being edited. When Create is False, mdiMoreInfoBook_Load fills it through
    ''' MGUIAccount.FindReport; SaveData writes it back, and its Label and Code supply the window
    ''' title and the preview's report name.
    ''' </summary>
    Private Report As GUIReport = New GUIReport
    ''' <summary>
    ''' Key under which this form is registered in mdiMainForm.MDIs. Form_Initialize_Renamed sets it
    ''' once, and mdiMoreInfoBook_Closed uses the same string to unregister the form.
    ''' </summary>
    Private MDIKey As String
    ''' <summary>
    ''' Rows of the general criteria grid List, with five columns addressed by the constants below;
    ''' the row count is kept separately in nbList and must be updated on every insert and delete.
    ''' </summary>
    Private X As GUI.GXArray = New GUI.GXArray
    ''' <summary>
    ''' Rows of the MoreInfo grid ListInfo, counted by nbListInfo; unlike X, its criterion column
    ''' holds a MoreInfo code string rather than a numeric criterion kind.
    ''' </summary>
    Private XInfo As GUI.GXArray = New GUI.GXArray
    ''' <summary>
    ''' Column indexes shared by X and XInfo. The Redim calls use 0 to 4 so that all five exist;
    ''' CCODE is filled only for contract type rows and is left empty otherwise.
    ''' </summary>
    Private Const CCRIT As Short = 0
    Private Const CEGAL As Short = 1
    Private Const CVALUE As Short = 2
    Private Const CNAME As Short = 3
    Private Const CCODE As Short = 4
    ''' <summary>
    ''' Row count of XInfo. It drives the loops over XInfo and enables edit and delete when it is
    ''' above zero.
    ''' </summary>
    Private nbListInfo As Short
    ''' <summary>
    ''' Row count of X. LoadListes first uses it for the total size of X, then as the next row to
    ''' write while filling X.
    ''' </summary>
    Private nbList As Short
    ''' <summary>
    ''' Reset to zero by InitCollections, passed to each FillMIColCrit call, and then handed to
    ''' rep.Make alongside Infos.
    ''' </summary>
    Private nbInfo As Short
    ''' <summary>
    ''' Label and code pairs of the visible MoreInfo entries for the company selected in lstExp.
    ''' LoadMoreInfo rebuilds it, FillMIColCrit receives it, and lstExp_Change uses it to drop rows
    ''' whose code no longer exists.
    ''' </summary>
    Private LabelInfos As GBasic.GCollectionString
    ''' <summary>
    ''' Error texts for the two period checks in cmdReport_Click, loaded once in LoadMessage.
    ''' </summary>
    Private se1 As String
    Private se2 As String
    ''' <summary>
    ''' Company code filter. It is created in the Load handler before LoadListes so that LoadReport
    ''' can write into it; InitCollections refills it from lstExp, and SaveData stores it as an
    ''' ERCCompany criterion when it is not empty.
    ''' </summary>
    Private company As GBasic.GBString
    ''' <summary>
    ''' One criteria collection per criterion kind. LoadListes and InitCollections replace each with
    ''' a new empty collection before filling it, so each rebuild starts clean and nothing carries
    ''' over.
    ''' </summary>
    Private Infos As GReport.GCollectionGCriteria
    Private Stats As GReport.GCollectionGCriteria
    Private shifts As GReport.GCollectionGCriteria
    Private Users As GReport.GCollectionGCriteria
    Private CDs As GReport.GCollectionGCriteria
    Private PVs As GReport.GCollectionGCriteria
    Private Tickets As GReport.GCollectionGCriteria
    Private ProductTypes As GReport.GCollectionGCriteria
    Private CustomerTypes As GReport.GCollectionGCriteria
    Private Units As GReport.GCollectionGCriteria
    Private Validities As GReport.GCollectionGCriteria
    Private Types As GReport.GCollectionGCriteria
    Private CCS As GReport.GCollectionGCriteria
    Private TCCS As GReport.GCollectionGCriteria
    Private TCS As GReport.GCollectionGCriteria
    Private CS As GReport.GCollectionGCriteria
    Private PGs As GReport.GCollectionGCriteria
    Private Accs As GReport.GCollectionGCriteria
    Private TicketPrices As GReport.GCollectionGCriteria
    ''' <summary>
    ''' Summary strings, each paired with the collection of similar name. InitCollections clears
    ''' them, and FillColCrit, CheckColCrit and MakeMoreInfoSColCrit then build them from the rows;
    ''' SCompany goes to rep.Header.
    ''' </summary>
    Private SCompany As String
    Private SInfos As String
    Private SStats As String
    Private sShifts As String
    Private SUsers As String
    Private SPVs As String
    Private SCDs As String
    Private STickets As String
    Private SProductTypes As String
    Private SCustomerTypes As String
    Private SUnits As String
    Private SValidities As String
    Private STypes As String
    Private SCCS As String
    Private STCCS As String
    Private STCS As String
    Private SCS As String
    Private SPGs As String
    Private SAccs As String
    Private STicketPrices As String
    ''' <summary>
    ''' False while mdiMoreInfoBook_Load sets up the controls. chkDetail_CheckStateChanged and
    ''' UpdateContext check it, so control changes made during loading do not enable or disable
    ''' anything early.
    ''' </summary>
    Private frmLoaded As Boolean

    ''' <summary>
    ''' Builds the designer controls, attaches the form to mdiMainForm as an MDI child and shows the
    ''' parent, then registers the form under a new key through Form_Initialize_Renamed.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Me.MdiParent = mdiMainForm
        mdiMainForm.Show()
        Form_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' The three grouping lists are usable only while detail is checked. During load this handler
    ''' does nothing, and the Load handler sets GEnabled directly from Report.detail instead.
    ''' </summary>
    Private Sub chkDetail_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkDetail.CheckStateChanged
        If frmLoaded Then
            lstGrp1.GEnabled = (chkDetail.CheckState = System.Windows.Forms.CheckState.Checked)
            lstGrp2.GEnabled = (chkDetail.CheckState = System.Windows.Forms.CheckState.Checked)
            lstGrp3.GEnabled = (chkDetail.CheckState = System.Windows.Forms.CheckState.Checked)
        End If
    End Sub

    ''' <summary>
    ''' Adds one general criterion. The dialog starts on the ticket criterion, set to equality with
    ''' an empty value and name, and a row is appended to X only when the dialog returns OK.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
        Dim criteria As New GReport.GCriteria
        criteria.Criteria.Value = CStr(EReportCriteria.ERCTicket)
        criteria.Egality.Value = True
        criteria.Value.Value = String.Empty
        criteria.Name.Value = String.Empty
        Dim frmCriteria As New frmCriteria
        InitFrmCriteriaForDate(criteria, frmCriteria)
        If frmCriteria.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

            ' Example: with three rows nbList becomes 4, the new row is written at index 3, and
            ' the bookmark moves to that last row.
            nbList = nbList + 1
            ' The first row creates the array with Redim. Later rows are inserted after UpdateData
            ' has pushed any pending cell edit from the grid into X, so that edit is kept before
            ' the array grows.
            If nbList <> 1 Then
                List.UpdateData()
                X.Insert(1, nbList - 1)
            Else
                X.Redim(0, nbList - 1, 0, 4)
            End If
            X.Value(nbList - 1, CCRIT) = CLng(criteria.Criteria.Value)
            X.Value(nbList - 1, CEGAL) = CLng(IIf(criteria.Egality.Value, EEgalCriteria.EEgal, EEgalCriteria.ENoEgal))
            X.Value(nbList - 1, CNAME) = criteria.Name.Value
            ' Contract type rows keep the dialog's value as a code in CCODE and show the text from
            ' GetContractTypeLabels in CVALUE. InitCollections and cmdEdit_Click read the code
            ' back from CCODE.
            If CLng(criteria.Criteria.Value) <> EReportCriteria.ERCContractType Then
                X.Value(nbList - 1, CVALUE) = criteria.Value.Value
                X.Value(nbList - 1, CCODE) = String.Empty
            Else
                X.Value(nbList - 1, CCODE) = criteria.Value.Value
                X.Value(nbList - 1, CVALUE) = GetContractTypeLabels(criteria.Value.Value)
            End If
            ' The bookmark selects the new row. Enabling delete and calling UpdateContext also
            ' turn on cmdEdit now that nbList is above zero.
            List.Bookmark = nbList - 1
            List.Refresh()
            cmdDelete.Enabled = True
            UpdateContext()
        End If
    End Sub

    ''' <summary>
    ''' Adds one MoreInfo criterion through the same dialog, set up for MoreInfo by
    ''' InitFrmCriteriaForMoreInfoPerDate, and appends it to XInfo on OK.
    ''' </summary>
    Private Sub CmdNewInfo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNewInfo.Click
        Dim criteria As GReport.GCriteria = New GReport.GCriteria
        ' Alimentation des valeurs par défaut
        criteria.Criteria.Value = ListInfo.Columns(CCRIT).ValueItems.Values.Item(0).Value
        criteria.Egality.Value = True
        criteria.Value.Value = String.Empty
        criteria.Name.Value = String.Empty
        Dim frmCriteria As frmCriteria = New frmCriteria
        InitFrmCriteriaForMoreInfoPerDate(criteria, frmCriteria)
        If frmCriteria.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

            nbListInfo = nbListInfo + 1
            ' Same growth rule as in cmdNew_Click: Redim for the first row, and insert after
            ' UpdateData for later rows.
            If nbListInfo <> 1 Then
                ListInfo.UpdateData()
                XInfo.Insert(1, nbListInfo - 1)
            Else
                XInfo.Redim(0, nbListInfo - 1, 0, 4)
            End If
            ' The criterion is stored as the code string unchanged, not converted with CLng as in
            ' X. CCODE stays empty because MoreInfo rows have no separate code.
            XInfo.Value(nbListInfo - 1, CCRIT) = criteria.Criteria.Value
            XInfo.Value(nbListInfo - 1, CEGAL) = CLng(IIf(criteria.Egality.Value, EEgalCriteria.EEgal, EEgalCriteria.ENoEgal))
            XInfo.Value(nbListInfo - 1, CVALUE) = criteria.Value.Value
            XInfo.Value(nbListInfo - 1, CNAME) = criteria.Name.Value
            XInfo.Value(nbListInfo - 1, CCODE) = String.Empty
            ' Selects the new row and turns on delete and edit for ListInfo.
            ListInfo.Bookmark = nbListInfo - 1
            ListInfo.Refresh()
            cmdDeleteInfo.Enabled = True
            UpdateContext()
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Previews the report. It validates the typed period, rebuilds the criteria collections from
    ''' the grids, checks the statistic groups, lets rep.Make compute the data, then calls
    ''' rep.Header and rep.Edit to show it in a window. A failure in the check or in Make skips the
    ''' preview and shows GA.Error.
    ''' </summary>
    Private Sub cmdReport_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdReport.Click
        Dim rep As New GReport.GReportMoreInfoBook
        Dim GrpCriteres1 As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim GrpCriteres2 As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim GrpCriteres3 As GReport.GDeclaration.ESaleBookGrpCriteria
        Dim Statistique As Boolean
        Dim CalendarCode As GBasic.GBString = Nothing
        Dim StartDate As GBasic.GBDate = New GBasic.GBDate
        Dim EndDate As GBasic.GBDate = New GBasic.GBDate
        Dim detail As Boolean
        Dim RefUnit As Boolean
        Dim RefInfoBefore As Boolean
        Dim reportName As GBasic.GBString = New GBasic.GBString
        ' Pending grid edits in both lists are committed before the masks are read and before
        ' InitCollections reads X and XInfo.
        Refresh()
        List.UpdateData()
        ListInfo.UpdateData()
        ' CDate parses the mask text. UpdateContext enables cmdReport according to
        ' GU.IsPeriodFieldValid, which is given the same two texts.
        StartDate.Value = CDate(mskDateDeb.Text) : EndDate.Value = CDate(mskDateEnd.Text)
        ' Rejects a start earlier than GD.GDConfig.StartDate or an end later than
        ' GD.GDConfig.EndDate. DateDiff(Second, a, b) is positive when b is later than a, so a
        ' positive first term means the typed start comes before the configured one.
        If DateDiff(DateInterval.Second, StartDate.Value, GD.GDConfig.StartDate.Value) > 0 _
           Or DateDiff(DateInterval.Second, EndDate.Value, GD.GDConfig.EndDate.Value) < 0 Then
            GUI.GErrorMessage.DisplaySingleMessage(se1)
            Exit Sub
        End If
        ' A positive difference here means the start comes after the end, which gives the se2
        ' message and no report.
        If DateDiff(DateInterval.Second, EndDate.Value, StartDate.Value) > 0 Then
            GUI.GErrorMessage.DisplaySingleMessage(se2)
            Exit Sub
        End If
        ' The wait cursor is set only after both checks pass, so the early exits above leave the
        ' cursor unchanged.
        mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor
        ' Extends the end to the last second of the typed day: day D at 00:00:00, plus one day and
        ' minus one second, gives D at 23:59:59, so activity during the last day is included in
        ' Make.
        EndDate.Value = EndDate.Value.AddDays(1)
        EndDate.Value = EndDate.Value.AddSeconds(-1)
        ' Rebuilds every collection, the company and the summary strings from the current rows of
        ' X and XInfo.
        InitCollections()
        detail = (chkDetail.CheckState = System.Windows.Forms.CheckState.Checked)
        RefInfoBefore = (chkRefInfoBefore.CheckState = System.Windows.Forms.CheckState.Checked)
        RefUnit = (chkRefUnit.CheckState = System.Windows.Forms.CheckState.Checked)
        ' Each grouping value is the BoundText of its list, "0" by default from LoadGRPList,
        ' converted with CShort into the grouping enum.
        GrpCriteres1 = CShort(lstGrp1.BoundText)
        GrpCriteres2 = CShort(lstGrp2.BoundText)
        GrpCriteres3 = CShort(lstGrp3.BoundText)
        ' si le groupe de stat n'est pas connecte, on veut quand meme etablir le nouveau livre de vente
        Statistique = GR.IsStatGroupDisconnected(GGlobal.UI.company.Code, GrpCriteres1, GrpCriteres2, GrpCriteres3, Stats)
        If Statistique Then
            ' CalendarCode stays Nothing unless a calendar is selected, and Make, Header and Edit
            ' all receive that Nothing.
            If GcmbCalendar.BoundText <> String.Empty Then
                CalendarCode = New GBasic.GBString
                CalendarCode.Value = GcmbCalendar.BoundText
            End If
            ' Statistique is overwritten with Make's result, so one flag covers both the group
            ' check and the computation.
            Statistique = rep.Make(company, Infos, nbInfo, Stats, shifts, Users, Tickets, Units, ProductTypes, CustomerTypes _
                                   , Validities, Accs, CDs, PVs, Types _
                                   , CCS, TCCS, TCS, CS, PGs, TicketPrices, StartDate, EndDate, GrpCriteres1, GrpCriteres2, GrpCriteres3 _
                                   , detail, RefInfoBefore, RefUnit, CalendarCode, mdiMainForm.MyStatusBar)
        End If
        If Statistique Then
            ' Before the header is built, EndDate goes back to the typed day without the 23:59:59
            ' extension, and this value is also what UI.EndDate keeps below.
            EndDate.Value = CDate(Me.mskDateEnd.Text)
            rep.Header(GGlobal.UI.company, Me.SCompany, Accs, Stats, shifts, Users, Infos, Tickets, Units, ProductTypes _
                       , CustomerTypes, Validities, CDs, PVs, Types _
                       , CCS, TCCS, TCS, CS, PGs, TicketPrices, StartDate, EndDate, CalendarCode)
            ' The model's name is used only when it has a label and UI.ReportNameFromModel is set.
            ' Example: label "Sales" and code "S1" give "Sales (S1)"; otherwise reportName stays
            ' as created.
            If Report.Label.Value <> String.Empty And UI.ReportNameFromModel Then
                reportName.Value = Report.Label.Value & " (" & Report.Code.Value & ")"
            End If
            rep.Edit(GUI.GReportViewer.DestinationEnum.EWindow, GrpCriteres1, GrpCriteres2, GrpCriteres3, detail, RefUnit, reportName, CalendarCode)
            ' The period that produced the preview becomes the UI default, which the next form of
            ' this kind copies into its masks when it loads.
            UI.StartDate.Value = StartDate.Value
            UI.EndDate.Value = EndDate.Value

        End If
        ' The status bar and cursor are reset whether or not the report was produced, before any
        ' error message appears.
        mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
        mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default
        If Statistique = False Then
            GUI.GErrorMessage.Display(GA.Error, True)
        End If
    End Sub

    ''' <summary>
    ''' Saves the current settings under a model that frmNewModel lets the user define, starting
    ''' from the defaults RCode and RLabel. When the dialog's cal flag is False, Create is taken
    ''' from the dialog and SaveData writes the model.
    ''' </summary>
    Private Sub CmdSaveTo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSaveTo.Click
        Dim frmNewModel As New frmNewModel
        frmNewModel.Report = Report
        frmNewModel.RType = EReportType.ERTMoreInfoBook
        frmNewModel.RDefaultCode = RCode.Value
        frmNewModel.RDefaultLabel = RLabel.Value
        frmNewModel.ShowDialog()
        If Not frmNewModel.cal Then
            Create = frmNewModel.Create
            SaveData()
        End If
    End Sub

    ''' <summary>
    ''' Loads the form. The steps run in order: the calendar combo and grouping lists are configured
    ''' before their BoundText is set from the model, the grid value lists are built before
    ''' LoadListes binds the rows, and company exists before LoadReport writes into it.
    ''' </summary>
    Private Sub mdiMoreInfoBook_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        frmLoaded = False
        mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor
        mdiMainForm.CenterMDI(Me)
        ' The masks start from the period held in GGlobal.UI, which cmdReport_Click and SaveData
        ' update.
        Me.mskDateDeb.Text = GGlobal.UI.StartDate.DateFormatString
        Me.mskDateEnd.Text = GGlobal.UI.EndDate.DateFormatString
        LoadGcmbCalendar()
        LoadMessage()
        LoadGRPList()
        ' initListInfo runs LoadMoreInfo, which reads lstExp.BoundText as it stands at this point;
        ' lstExp_Change reloads the MoreInfo list when the company selection changes later.
        initListInfo()
        InitList()
        ' For an existing model, the calendar, check boxes, grouping lists and title are taken
        ' from Report. Setting the check boxes fires chkDetail_CheckStateChanged, which does
        ' nothing yet because frmLoaded is False, so the group lists are enabled explicitly.
        If Not Create Then
            MGUIAccount.FindReport(GGlobal.UI.company.Code, EReportType.ERTMoreInfoBook, RCode, Report)
            GcmbCalendar.BoundText = Report.CalendarCode.Value
            chkDetail.CheckState = IIf(Report.detail.Value, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
            chkRefUnit.CheckState = IIf(Report.Check.Value, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
            chkRefInfoBefore.CheckState = IIf(Report.Check2.Value, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
            lstGrp1.GEnabled = Report.detail.Value
            lstGrp2.GEnabled = Report.detail.Value
            lstGrp3.GEnabled = Report.detail.Value
            ' CumulType values are turned into strings so that they match the bound column of the
            ' grouping lists.
            lstGrp1.BoundText = CStr(Report.CumulType)
            lstGrp2.BoundText = CStr(Report.CumulType2)
            lstGrp3.BoundText = CStr(Report.CumulType3)
            Me.Text = Me.Text & " - " & Report.Code.Value
        End If
        ' Created before LoadListes because LoadReport assigns company.Value from the model's
        ' ERCCompany criterion.
        company = New GBasic.GBString
        company.Value = String.Empty
        ' charger la liste des sociétés
        Dim sqlString As String
        Dim rdoResultset As GBasic.GMDBResultSet = Nothing
        ' Company list for lstExp: the trimmed code is the bound value and the name is shown,
        ' sorted by code.
        sqlString = " SELECT ltrim(rtrim(Code)) as CCode,Name"
        sqlString = sqlString & " FROM Company "
        sqlString = sqlString & " ORDER BY Code, Name"
        Me.lstExp.DSN = GD.DSN
        Me.lstExp.SQL = sqlString
        Me.lstExp.BoundColumn = "CCode"
        Me.lstExp.ListField = "Name"
        Dim nbCompany As Integer
        ' The query is also run directly, only to get the row count in nbCompany; the result set
        ' is closed at once because no rows are read.
        GD.ExecuteQueryWithResult(sqlString, rdoResultset, nbCompany)
        rdoResultset.Close()
        Dim NbC As Short = nbCompany
        ' Builds the criteria collections (from the model when it exists) and fills X and XInfo
        ' from them.
        LoadListes()
        ' A new model starts on the UI's current company. An existing one shows the company read
        ' from its criteria, which stays empty when the model stored none.
        If Create Then
            Me.lstExp.BoundText = GGlobal.UI.company.Code.Value
        Else
            Me.lstExp.BoundText = company.Value
        End If
        ' With exactly one company there is nothing to choose, so the list is disabled.
        If NbC = 1 Then Me.lstExp.GEnabled = False
        ' Only from here on do the handlers that call UpdateContext change control states, and
        ' this first call sets them all.
        frmLoaded = True
        UpdateContext()
        mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Deletes the selected row of X after confirmation and moves the selection to the previous
    ''' row. Any runtime error jumps to Error_Renamed, where the handler ends without a message and
    ''' without calling UpdateContext.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        On Error GoTo Error_Renamed

        Dim i As Short

        ' The row index is taken before the confirmation box, so the row deleted is the one
        ' selected when the button was pressed.
        i = List.Bookmark
        If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then
            nbList = nbList - 1
            ' UpdateData pushes a pending edit into X before the delete only when rows will
            ' remain.
            If nbList <> 0 Then List.UpdateData()
            X.Delete(1, i)
            If nbList > 0 Then
                ' Example: deleting row 2 of four leaves the bookmark on row 1; deleting row 0
                ' keeps it on row 0.
                If i > 0 Then
                    List.Bookmark = i - 1
                Else
                    List.Bookmark = 0
                End If
            End If
            List.Refresh()
            ' With no rows left, delete is disabled, and UpdateContext below disables edit.
            If nbList = 0 Then cmdDelete.Enabled = False
        End If
        UpdateContext()

Error_Renamed:

    End Sub

    ''' <summary>
    ''' Same delete sequence as cmdDelete_Click, applied to XInfo, nbListInfo and ListInfo, with the
    ''' same silent error exit.
    ''' </summary>
    Private Sub CmdDeleteInfo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDeleteInfo.Click
        On Error GoTo Error_Renamed

        Dim i As Short

        i = ListInfo.Bookmark
        If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then
            nbListInfo = nbListInfo - 1
            If nbListInfo <> 0 Then
                ' ListInfo.Update is called before the delete when rows will remain.
                ListInfo.Update()
            End If
            XInfo.Delete(1, i)
            If nbListInfo > 0 Then
                If i > 0 Then
                    ListInfo.Bookmark = i - 1
                Else
                    ListInfo.Bookmark = 0
                End If
            End If
            ListInfo.Refresh()
            If nbListInfo = 0 Then cmdDeleteInfo.Enabled = False
        End If
        UpdateContext()

Error_Renamed:

    End Sub

    ''' <summary>
    ''' Rebuilds the collections and refills both grids. All collections are recreated empty, an
    ''' existing model is read into them, X is sized to the total number of general criteria, and
    ''' each kind is written in turn.
    ''' </summary>
    Private Sub LoadListes()

        Accs = New GReport.GCollectionGCriteria
        Stats = New GReport.GCollectionGCriteria
        shifts = New GReport.GCollectionGCriteria
        Users = New GReport.GCollectionGCriteria
        CDs = New GReport.GCollectionGCriteria
        PVs = New GReport.GCollectionGCriteria
        Tickets = New GReport.GCollectionGCriteria
        ProductTypes = New GReport.GCollectionGCriteria
        CustomerTypes = New GReport.GCollectionGCriteria
        Units = New GReport.GCollectionGCriteria
        Validities = New GReport.GCollectionGCriteria
        Types = New GReport.GCollectionGCriteria
        Infos = New GReport.GCollectionGCriteria
        CCS = New GReport.GCollectionGCriteria
        TCCS = New GReport.GCollectionGCriteria
        TCS = New GReport.GCollectionGCriteria
        CS = New GReport.GCollectionGCriteria
        PGs = New GReport.GCollectionGCriteria
        TicketPrices = New GReport.GCollectionGCriteria
        ' For a new model LoadReport is skipped, so every count is zero and both grids start
        ' empty.
        If Not Create Then LoadReport()
        nbList = 0

        ' Adds up the sizes of the 18 general collections; Infos is left out because its rows go
        ' to XInfo.
        nbList = Accs.Count + Stats.Count + shifts.Count + Users.Count + PVs.Count + CDs.Count + Tickets.Count + Units.Count + ProductTypes.Count + CustomerTypes.Count + Validities.Count + Types.Count + CCS.Count + TCCS.Count + TCS.Count + CS.Count + PGs.Count + TicketPrices.Count
        X.Redim(0, nbList - 1, 0, 4)

        ' From here nbList is the index of the next row to write. Each LoadCriteria call takes it
        ' together with the kind and its collection, and this order of calls is the row order the
        ' grid shows.
        nbList = 0
        LoadCriteria(X, nbList, EReportCriteria.ERCUser, Users)
        LoadCriteria(X, nbList, EReportCriteria.ERCShift, shifts)
        LoadCriteria(X, nbList, EReportCriteria.ERCCashDeskModel, PVs)
        LoadCriteria(X, nbList, EReportCriteria.ERCCashDesk, CDs)
        LoadCriteria(X, nbList, EReportCriteria.ERCTicket, Tickets)
        LoadCriteria(X, nbList, EReportCriteria.ERCProductType, ProductTypes)
        LoadCriteria(X, nbList, EReportCriteria.ERCCustomerType, CustomerTypes)
        LoadCriteria(X, nbList, EReportCriteria.ERCUnit, Units)
        LoadCriteria(X, nbList, EReportCriteria.ERCValidity, Validities)
        LoadCriteria(X, nbList, EReportCriteria.ERCGRPTicketAcc, Accs)
        LoadCriteria(X, nbList, EReportCriteria.ERCGRPTicketType, Types)
        LoadCriteria(X, nbList, EReportCriteria.ERCPriceGroup, PGs)
        LoadCriteria(X, nbList, EReportCriteria.ERCContractCustomer, CCS)
        LoadCriteria(X, nbList, EReportCriteria.ERCContractCustomerType, TCCS)
        LoadCriteria(X, nbList, EReportCriteria.ERCContract, CS)
        LoadCriteria(X, nbList, EReportCriteria.ERCStatGroup, Stats)
        LoadCriteria(X, nbList, EReportCriteria.ERCTicketPrice, TicketPrices)

        ' Charger la collection contrat forfait type
        Dim i As Short
        ' Contract type rows are written here instead of by LoadCriteria so that the code and the
        ' label go into separate columns. Example: if nbList is 5 and TCS holds 2 items, rows 5
        ' and 6 take items 1 and 2.
        For i = nbList To nbList + TCS.Count - 1
            X.Value(i, CCRIT) = CLng(EReportCriteria.ERCContractType)
            ' TCS items are read 1-based, hence i - nbList + 1.
            If TCS.Item(i - nbList + 1).Egality.Value Then
                X.Value(i, CEGAL) = CLng(EEgalCriteria.EEgal)
            Else
                X.Value(i, CEGAL) = CLng(EEgalCriteria.ENoEgal)
            End If
            X.Value(i, CNAME) = TCS.Item(i - nbList + 1).Name.Value
            X.Value(i, CCODE) = TCS.Item(i - nbList + 1).Value.Value
            X.Value(i, CVALUE) = GetContractTypeLabels(TCS.Item(i - nbList + 1).Value.Value)
        Next
        ' After a completed For loop, i is one past the last row written: 7 in the example, or
        ' nbList unchanged when TCS is empty and the loop never runs.
        nbList = i
        cmdDelete.Enabled = (nbList <> 0)
        ' X is bound to List only once all rows are filled.
        X.BindToGrid(List)

        ' The MoreInfo rows come from Infos, read 1-based into rows counted from 0; CCODE is not
        ' written here.
        nbListInfo = Infos.Count
        XInfo.Redim(0, nbListInfo - 1, 0, 4)
        For i = 0 To nbListInfo - 1
            ' The code is trimmed so that it matches the trimmed codes that LoadMoreInfo puts into
            ' ListInfo's criterion column and into LabelInfos.
            XInfo.Value(i, CCRIT) = Trim(Infos.Item(i + 1).Criteria.Value)
            If Infos.Item(i + 1).Egality.Value Then
                XInfo.Value(i, CEGAL) = CLng(EEgalCriteria.EEgal)
            Else
                XInfo.Value(i, CEGAL) = CLng(EEgalCriteria.ENoEgal)
            End If
            XInfo.Value(i, CVALUE) = Infos.Item(i + 1).Value.Value
            XInfo.Value(i, CNAME) = Infos.Item(i + 1).Name.Value
        Next
        cmdDeleteInfo.Enabled = (nbListInfo <> 0)
        XInfo.BindToGrid(ListInfo)
    End Sub

    ''' <summary>
    ''' Sets the choices for List's criterion and equality columns. Each entry stores the numeric
    ''' enum as a string and shows its translated text, and Translate = True makes the grid display
    ''' that text instead of the stored number.
    ''' </summary>
    Private Sub InitList()
        ' InitFrmCriteriaForDate passes these same ValueItems to frmCriteria, so this list is also
        ' the set of kinds the dialog offers; ERCCompany and ERCMoreInfo are not among them.
        With List.Columns(CCRIT).ValueItems
            Dim vI As C1.Win.C1TrueDBGrid.ValueItem = New C1.Win.C1TrueDBGrid.ValueItem
            vI.Value = CStr(EReportCriteria.ERCStatGroup) : vI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBookGrpCriteria, CInt(EReportCriteria.ERCStatGroup))
            .Values.Add(vI)
            vI = New C1.Win.C1TrueDBGrid.ValueItem
            vI.Value = CStr(EReportCriteria.ERCShift) : vI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBookGrpCriteria, CInt(EReportCriteria.ERCShift))
            .Values.Add(vI)
            vI = New C1.Win.C1TrueDBGrid.ValueItem
            vI.Value = CStr(EReportCriteria.ERCUser) : vI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBookGrpCriteria, CInt(EReportCriteria.ERCUser))
            .Values.Add(vI)
            vI = New C1.Win.C1TrueDBGrid.ValueItem
            vI.Value = CStr(EReportCriteria.ERCCashDeskModel) : vI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBookGrpCriteria, CInt(EReportCriteria.ERCCashDeskModel))
            .Values.Add(vI)
            vI = New C1.Win.C1TrueDBGrid.ValueItem
            vI.Value = CStr(EReportCriteria.ERCCashDesk) : vI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBookGrpCriteria, CInt(EReportCriteria.ERCCashDesk))
            .Values.Add(vI)
            vI = New C1.Win.C1TrueDBGrid.ValueItem
            vI.Value = CStr(EReportCriteria.ERCTicket) : vI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBookGrpCriteria, CInt(EReportCriteria.ERCTicket))
            .Values.Add(vI)
            vI = New C1.Win.C1TrueDBGrid.ValueItem
            vI.Value = CStr(EReportCriteria.ERCUnit) : vI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBookGrpCriteria, CInt(EReportCriteria.ERCUnit))
            .Values.Add(vI)
            vI = New C1.Win.C1TrueDBGrid.ValueItem
            vI.Value = CStr(EReportCriteria.ERCProductType) : vI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBookGrpCriteria, CInt(EReportCriteria.ERCProductType))
            .Values.Add(vI)
            vI = New C1.Win.C1TrueDBGrid.ValueItem
            vI.Value = CStr(EReportCriteria.ERCCustomerType) : vI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBookGrpCriteria, CInt(EReportCriteria.ERCCustomerType))
            .Values.Add(vI)
            vI = New C1.Win.C1TrueDBGrid.ValueItem
            vI.Value = CStr(EReportCriteria.ERCValidity) : vI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBookGrpCriteria, CInt(EReportCriteria.ERCValidity))
            .Values.Add(vI)
            vI = New C1.Win.C1TrueDBGrid.ValueItem
            vI.Value = CStr(EReportCriteria.ERCGRPTicketType) : vI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBookGrpCriteria, CInt(EReportCriteria.ERCGRPTicketType))
            .Values.Add(vI)
            vI = New C1.Win.C1TrueDBGrid.ValueItem
            vI.Value = CStr(EReportCriteria.ERCPriceGroup) : vI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBookGrpCriteria, CInt(EReportCriteria.ERCPriceGroup))
            .Values.Add(vI)
            vI = New C1.Win.C1TrueDBGrid.ValueItem
            vI.Value = CStr(EReportCriteria.ERCGRPTicketAcc) : vI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBookGrpCriteria, CInt(EReportCriteria.ERCGRPTicketAcc))
            .Values.Add(vI)
            vI = New C1.Win.C1TrueDBGrid.ValueItem
            vI.Value = CStr(EReportCriteria.ERCContractCustomer) : vI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBookGrpCriteria, CInt(EReportCriteria.ERCContractCustomer))
            .Values.Add(vI)
            vI = New C1.Win.C1TrueDBGrid.ValueItem
            vI.Value = CStr(EReportCriteria.ERCContractCustomerType) : vI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBookGrpCriteria, CInt(EReportCriteria.ERCContractCustomerType))
            .Values.Add(vI)
            vI = New C1.Win.C1TrueDBGrid.ValueItem
            vI.Value = CStr(EReportCriteria.ERCContractType) : vI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBookGrpCriteria, CInt(EReportCriteria.ERCContractType))
            .Values.Add(vI)
            vI = New C1.Win.C1TrueDBGrid.ValueItem
            vI.Value = CStr(EReportCriteria.ERCContract) : vI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBookGrpCriteria, CInt(EReportCriteria.ERCContract))
            .Values.Add(vI)
            vI = New C1.Win.C1TrueDBGrid.ValueItem
            vI.Value = CStr(EReportCriteria.ERCTicketPrice) : vI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBookGrpCriteria, CInt(EReportCriteria.ERCTicketPrice))
            .Values.Add(vI)
            .Translate = True
        End With

        ' Equality codes shown as text. List_FetchRowStyle colours a row according to the same
        ' code.
        With List.Columns(CEGAL).ValueItems
            Dim vI As C1.Win.C1TrueDBGrid.ValueItem = New C1.Win.C1TrueDBGrid.ValueItem
            vI.Value = CStr(EEgalCriteria.EEgal) : vI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, CInt(EEgalCriteria.EEgal))
            .Values.Add(vI)
            vI = New C1.Win.C1TrueDBGrid.ValueItem
            vI.Value = CStr(EEgalCriteria.ENoEgal) : vI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, CInt(EEgalCriteria.ENoEgal))
            .Values.Add(vI)
            .Translate = True
        End With
    End Sub

    ''' <summary>
    ''' Fills ListInfo's criterion column with the current company's MoreInfo codes through
    ''' LoadMoreInfo, then sets the equality column exactly as InitList does for List.
    ''' </summary>
    Private Sub initListInfo()
        LoadMoreInfo()
        With ListInfo.Columns(CEGAL).ValueItems
            Dim vI As C1.Win.C1TrueDBGrid.ValueItem = New C1.Win.C1TrueDBGrid.ValueItem
            vI.Value = CStr(EEgalCriteria.EEgal) : vI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, CInt(EEgalCriteria.EEgal))
            .Values.Add(vI)
            vI = New C1.Win.C1TrueDBGrid.ValueItem
            vI.Value = CStr(EEgalCriteria.ENoEgal) : vI.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, CInt(EEgalCriteria.ENoEgal))
            .Values.Add(vI)
            .Translate = True
        End With
    End Sub


    ''' <summary>
    ''' All three grouping lists read the same EUIADMoreInfoBookGrpCriteria domain and start at "0".
    ''' </summary>
    Private Sub LoadGRPList()
        Me.lstGrp1.Language = GB.Language
        Me.lstGrp1.DatabaseName = GGlobal.UI.MDataBaseName
        Me.lstGrp1.Domain = CStr(EUIAccountDomain.EUIADMoreInfoBookGrpCriteria)
        Me.lstGrp1.BoundText = CStr(0)
        Me.lstGrp2.Language = GB.Language
        Me.lstGrp2.DatabaseName = GGlobal.UI.MDataBaseName
        Me.lstGrp2.Domain = CStr(EUIAccountDomain.EUIADMoreInfoBookGrpCriteria)
        Me.lstGrp2.BoundText = CStr(0)
        Me.lstGrp3.Language = GB.Language
        Me.lstGrp3.DatabaseName = GGlobal.UI.MDataBaseName
        Me.lstGrp3.Domain = CStr(EUIAccountDomain.EUIADMoreInfoBookGrpCriteria)
        Me.lstGrp3.BoundText = CStr(0)
    End Sub

    ''' <summary>
    ''' Loads every caption and error text from the EUIADMoreInfoBook message group, using the
    ''' ELabel position as the message number. se1 and se2 are kept for cmdReport_Click.
    ''' </summary>
    Private Sub LoadMessage()
        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.ETitle))
        Me.lblExp.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.Elblexp))
        Me.SSTab1.TabPages(0).Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.ETab1))
        Me.SSTab1.TabPages(1).Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.ETab2))
        Me.SSTab1.TabPages(2).Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.ETab3))
        Me.cmdReport.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.EcmdReport))
        Me.cmdSave.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.EcmdSave))
        Me.CmdSaveTo.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.EcmdSaveTo))

        Me.cmdClose.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.ELClose))
        Me.fraDate.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.EFraDates))
        Me.lblDeb.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.EDateDeb))
        Me.lblEnd.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.EDateFin))
        Me.lblCalendar.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.ElblCalendar))
        se1 = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.E1))
        se2 = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.E2))
        Me.chkDetail.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.EchkDetail))
        Me.chkRefUnit.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.EchkRefUnit))
        Me.chkRefInfoBefore.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.EchkRefInfoBefore))
        ' Both New buttons share EcmdNew and both Delete buttons share EcmdSup; the two Edit
        ' buttons take the global Edit text instead.
        Me.cmdNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.EcmdNew))
        Me.cmdDelete.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.EcmdSup))
        Me.cmdEdit.Text = GU.Translator.GetGlobalMessage(EGGUIDglobalMessages.EEdit)

        Me.cmdNewInfo.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.EcmdNew))
        Me.cmdDeleteInfo.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.EcmdSup))

        Me.cmdEditInfo.Text = GU.Translator.GetGlobalMessage(EGGUIDglobalMessages.EEdit)

        ' Only the criterion, value and name columns get captions here; the equality and code
        ' columns keep their designer captions.
        Me.List.Columns(CCRIT).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.EColCrit))
        Me.List.Columns(CVALUE).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.EColvalue))
        Me.List.Columns(CNAME).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.EColName))

        Me.ListInfo.Columns(CCRIT).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.EColCrit))
        Me.ListInfo.Columns(CVALUE).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.EColvalue))
        Me.ListInfo.Columns(CNAME).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.EColName))
    End Sub


    ''' <summary>
    ''' Releases the connections of the three grouping lists and the calendar combo, then
    ''' unregisters the form from mdiMainForm.MDIs under the key given in Form_Initialize_Renamed.
    ''' </summary>
    Private Sub mdiMoreInfoBook_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        ' Resume Next lets a failure in one GConnectClose call go past the remaining calls. GoTo 0
        ' restores normal error handling before the form is removed from MDIs.
        On Error Resume Next
        Me.lstGrp1.GConnectClose()
        Me.lstGrp2.GConnectClose()
        Me.lstGrp3.GConnectClose()
        Me.GcmbCalendar.GConnectClose()
        On Error GoTo 0
        mdiMainForm.MDIs.Remove(MDIKey)
    End Sub

    ''' <summary>
    ''' Reloads the visible MoreInfo entries of the company selected in lstExp, ordered by label,
    ''' into both LabelInfos and the choices of ListInfo's criterion column.
    ''' </summary>
    Private Sub LoadMoreInfo()
        Dim sqlString As String
        Dim Rdo As GBasic.GMDBResultSet = Nothing
        Dim i As Integer
        Dim lblCompany As GBasic.GBString
        lblCompany = New GBasic.GBString
        Dim vI As C1.Win.C1TrueDBGrid.ValueItem
        Dim Visible As GBasic.GBBoolean = New GBasic.GBBoolean
        Visible.Value = True
        LabelInfos = New GBasic.GCollectionString
        ' Both targets are cleared or recreated first, so switching company replaces the previous
        ' company's entries instead of adding to them.
        Me.ListInfo.Columns(CCRIT).ValueItems.Values.Clear()
        lblCompany.Value = Me.lstExp.BoundText
        sqlString = "SELECT CompanyCode,Code, Label"
        sqlString = sqlString & " FROM MoreInfo"
        ' VBtoSQLEgal builds the comparison for the company code taken from lstExp.BoundText, and
        ' Visible is turned into SQL according to GD.BaseType.
        sqlString = sqlString & " WHERE CompanyCode" & lblCompany.VBtoSQLEgal
        sqlString = sqlString & " AND Visible=" & Visible.VBtoSQL(GD.BaseType)
        sqlString = sqlString & " ORDER BY Label"
        GD.ExecuteQueryWithResult(sqlString, Rdo, i)

        With ListInfo.Columns(CCRIT).ValueItems
            While Not Rdo.EOF
                ' Code and label are trimmed before being stored, matching the trimmed codes in
                ' XInfo that lstExp_Change looks up.
                LabelInfos.Add(Trim(CStr(Rdo.rdoColumns("Label").Value)), Trim(CStr(Rdo.rdoColumns("Code").Value)), Nothing, Nothing)

                vI = New C1.Win.C1TrueDBGrid.ValueItem
                vI.Value = Trim(CStr(Rdo.rdoColumns("Code").Value))
                vI.DisplayValue = Trim(CStr(Rdo.rdoColumns("Label").Value))
                .Values.Add(vI)
                Rdo.MoveNext()
            End While
            .Translate = True
        End With
        Rdo.Close()

    End Sub

    ''' <summary>
    ''' Rows with equality are drawn in blue and the others in red. The early exit avoids reading X
    ''' when it has no rows.
    ''' </summary>
    Private Sub List_FetchRowStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles List.FetchRowStyle
        If X.NumberOfRows = 0 Then Exit Sub
        If X.Value(e.Row, CEGAL) = CLng(EEgalCriteria.EEgal) Then
            e.CellStyle.ForeColor = System.Drawing.Color.Blue
        Else
            e.CellStyle.ForeColor = System.Drawing.Color.Red
        End If
    End Sub

    ''' <summary>
    ''' Same colouring for ListInfo, based on XInfo's equality column.
    ''' </summary>
    Private Sub ListInfo_FetchRowStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles ListInfo.FetchRowStyle
        If XInfo.NumberOfRows = 0 Then Exit Sub
        If XInfo.Value(e.Row, CEGAL) = CLng(EEgalCriteria.EEgal) Then
            e.CellStyle.ForeColor = System.Drawing.Color.Blue
        Else
            e.CellStyle.ForeColor = System.Drawing.Color.Red
        End If
    End Sub

    ''' <summary>
    ''' A double-click opens the edit dialog only when there is at least one row to edit.
    ''' </summary>
    Private Sub List_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles List.DoubleClick
        If nbList > 0 Then cmdEdit_Click(Me, System.EventArgs.Empty)
    End Sub

    Private Sub ListInfo_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListInfo.DoubleClick
        If nbListInfo > 0 Then cmdEditInfo_Click(Me, System.EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Turns the grid rows into the report collections. Every collection, summary string and the
    ''' company are reset, each non-blank row of X is passed to FillColCrit once for every criterion
    ''' kind, each collection is then checked by CheckColCrit, and the rows of XInfo are converted
    ''' by FillMIColCrit.
    ''' </summary>
    Private Sub InitCollections()

        company.Value = String.Empty
        Infos = New GReport.GCollectionGCriteria
        Accs = New GReport.GCollectionGCriteria
        Stats = New GReport.GCollectionGCriteria
        shifts = New GReport.GCollectionGCriteria
        Users = New GReport.GCollectionGCriteria
        CDs = New GReport.GCollectionGCriteria
        PVs = New GReport.GCollectionGCriteria
        Tickets = New GReport.GCollectionGCriteria
        ProductTypes = New GReport.GCollectionGCriteria
        CustomerTypes = New GReport.GCollectionGCriteria
        Units = New GReport.GCollectionGCriteria
        Validities = New GReport.GCollectionGCriteria
        Types = New GReport.GCollectionGCriteria
        CCS = New GReport.GCollectionGCriteria
        TCCS = New GReport.GCollectionGCriteria
        TCS = New GReport.GCollectionGCriteria
        CS = New GReport.GCollectionGCriteria
        PGs = New GReport.GCollectionGCriteria
        TicketPrices = New GReport.GCollectionGCriteria

        SCompany = String.Empty
        SAccs = String.Empty
        SStats = String.Empty
        SUsers = String.Empty
        sShifts = String.Empty
        SPVs = String.Empty
        SCDs = String.Empty
        STickets = String.Empty
        SProductTypes = String.Empty
        SCustomerTypes = String.Empty
        SUnits = String.Empty
        SValidities = String.Empty
        STypes = String.Empty
        SCCS = String.Empty
        STCCS = String.Empty
        STCS = String.Empty
        SCS = String.Empty
        SPGs = String.Empty
        STicketPrices = String.Empty

        ' Commits a pending cell edit in List so that the loop reads the latest values from X.
        List.UpdateData()
        For i As Integer = 0 To nbList - 1
            ' Transfert dans la collection
            If Trim(CStr(X.Value(i, CVALUE))) <> String.Empty And Trim(CStr(X.Value(i, CVALUE))) <> "*" Then
                ' Each call receives the row's fields together with one kind and its target
                ' collection and summary string. Every row therefore goes through all 18 calls.
                FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), EReportCriteria.ERCStatGroup, Stats, SStats, False)
                FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), EReportCriteria.ERCShift, shifts, sShifts, False)
                FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), EReportCriteria.ERCUser, Users, SUsers, False)
                FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), EReportCriteria.ERCGRPTicketAcc, Accs, SAccs, False)
                FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), EReportCriteria.ERCCashDeskModel, PVs, SPVs, False)
                FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), EReportCriteria.ERCCashDesk, CDs, SCDs, False)
                FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), EReportCriteria.ERCTicket, Tickets, STickets, False)
                FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), EReportCriteria.ERCProductType, ProductTypes, SProductTypes, False)
                FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), EReportCriteria.ERCCustomerType, CustomerTypes, SCustomerTypes, False)
                FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), EReportCriteria.ERCUnit, Units, SUnits, False)
                FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), EReportCriteria.ERCValidity, Validities, SValidities, False)
                FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), EReportCriteria.ERCGRPTicketType, Types, STypes, False)
                FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), EReportCriteria.ERCPriceGroup, PGs, SPGs, False)
                FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), EReportCriteria.ERCContractCustomer, CCS, SCCS, False)
                FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), EReportCriteria.ERCContractCustomerType, TCCS, STCCS, False)
                ' For contract type rows the code from CCODE is passed instead of the displayed
                ' label, and this is the only call that passes True as its last argument.
                FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CCODE), X.Value(i, CNAME), EReportCriteria.ERCContractType, TCS, STCS, True)
                FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), EReportCriteria.ERCContract, CS, SCS, False)
                FillColCrit(X.Value(i, CCRIT), X.Value(i, CEGAL), X.Value(i, CVALUE), X.Value(i, CNAME), EReportCriteria.ERCTicketPrice, TicketPrices, STicketPrices, False)
            End If
        Next i

        ' SCompany was cleared at the top, so after this line it holds just lstExp's displayed
        ' text, and company holds the bound code.
        SCompany = SCompany & lstExp.defText
        company.Value = Me.lstExp.BoundText
        ' Each collection is checked together with its summary string once all rows have been
        ' distributed.
        CheckColCrit(Accs, SAccs)
        CheckColCrit(Stats, SStats)
        CheckColCrit(shifts, sShifts)
        CheckColCrit(Users, SUsers)
        CheckColCrit(PVs, SPVs)
        CheckColCrit(CDs, SCDs)
        CheckColCrit(Tickets, STickets)
        CheckColCrit(ProductTypes, SProductTypes)
        CheckColCrit(CustomerTypes, SCustomerTypes)
        CheckColCrit(Units, SUnits)
        CheckColCrit(Validities, SValidities)
        CheckColCrit(Types, STypes)
        CheckColCrit(PGs, SPGs)
        CheckColCrit(CCS, SCCS)
        CheckColCrit(TCCS, STCCS)
        CheckColCrit(TCS, STCS)
        CheckColCrit(CS, SCS)
        CheckColCrit(TicketPrices, STicketPrices)

        ' nbInfo starts from zero for each rebuild and is passed to each FillMIColCrit call with
        ' LabelInfos and Infos.
        nbInfo = 0
        For i As Integer = 0 To nbListInfo - 1
            FillMIColCrit(XInfo.Value(i, CCRIT), XInfo.Value(i, CEGAL), XInfo.Value(i, CVALUE), XInfo.Value(i, CNAME), LabelInfos, Infos, nbInfo)
        Next i
        ' SInfos is built from the MoreInfo collection after all XInfo rows have been added.
        MakeMoreInfoSColCrit(Infos, SInfos)

    End Sub

    ''' <summary>
    ''' Reads the stored criteria of the current model into the collections that LoadListes has just
    ''' created. Ok chains the calls, so after the first failed load the remaining kinds are skipped
    ''' and stay empty.
    ''' </summary>
    Private Sub LoadReport()
        Dim Tmp As GReport.GCollectionGCriteria = New GReport.GCollectionGCriteria
        Dim Ok As Boolean

        Ok = True

        ' The model stores the company as an ERCCompany criterion, and its first item's value
        ' becomes company; a model without one leaves company unchanged.
        If Ok Then Ok = Report.LoadCriteria(EReportCriteria.ERCCompany, Tmp) : If Ok AndAlso Tmp.Count <> 0 Then _
                        company.Value = Tmp.Item(1).Value.Value

        If Ok Then Ok = Report.LoadCriteria(EReportCriteria.ERCShift, shifts)
        If Ok Then Ok = Report.LoadCriteria(EReportCriteria.ERCCashDeskModel, PVs)
        If Ok Then Ok = Report.LoadCriteria(EReportCriteria.ERCGRPTicketAcc, Accs)

        If Ok Then Ok = Report.LoadCriteria(EReportCriteria.ERCStatGroup, Stats)
        If Ok Then Ok = Report.LoadCriteria(EReportCriteria.ERCUser, Users)
        If Ok Then Ok = Report.LoadCriteria(EReportCriteria.ERCCashDesk, CDs)
        If Ok Then Ok = Report.LoadCriteria(EReportCriteria.ERCTicket, Tickets)
        If Ok Then Ok = Report.LoadCriteria(EReportCriteria.ERCProductType, ProductTypes)
        If Ok Then Ok = Report.LoadCriteria(EReportCriteria.ERCCustomerType, CustomerTypes)
        If Ok Then Ok = Report.LoadCriteria(EReportCriteria.ERCUnit, Units)
        If Ok Then Ok = Report.LoadCriteria(EReportCriteria.ERCValidity, Validities)
        If Ok Then Ok = Report.LoadCriteria(EReportCriteria.ERCGRPTicketType, Types)

        ' The MoreInfo criteria are read through LoadStatCode, not LoadCriteria, which matches
        ' SaveData storing them with the ECTStatistic type.
        If Ok Then Ok = Report.LoadStatCode(Infos)

        If Ok Then Ok = Report.LoadCriteria(EReportCriteria.ERCPriceGroup, PGs)
        If Ok Then Ok = Report.LoadCriteria(EReportCriteria.ERCContractCustomer, CCS)
        If Ok Then Ok = Report.LoadCriteria(EReportCriteria.ERCContractCustomerType, TCCS)
        If Ok Then Ok = Report.LoadCriteria(EReportCriteria.ERCContractType, TCS)
        If Ok Then Ok = Report.LoadCriteria(EReportCriteria.ERCContract, CS)
        If Ok Then Ok = Report.LoadCriteria(EReportCriteria.ERCTicketPrice, TicketPrices)

    End Sub

    ''' <summary>
    ''' Takes the next key from mdiMainForm's counter, registers the form under it and advances the
    ''' counter, so each open form gets a different key.
    ''' </summary>
    Private Sub Form_Initialize_Renamed()
        ' Str puts a leading space before a non-negative number, and Trim removes it so that the
        ' key stored here is the same string Closed removes.
        Me.MDIKey = Trim(Str(mdiMainForm.MDIKey))
        mdiMainForm.MDIs.Add(Me, Me.MDIKey)
        mdiMainForm.MDIKey = mdiMainForm.MDIKey + 1
    End Sub

    ''' <summary>
    ''' Each time the form is activated, focus goes to the start date, and HandleShowReport is given
    ''' cmdReport.PerformClick as its callback.
    ''' </summary>
    Private Sub mdiMoreInfoBook_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        mskDateDeb.Focus()
        HandleShowReport(AddressOf Me.cmdReport.PerformClick, Nothing)
    End Sub

    ''' <summary>
    ''' Saves the model. A new model first goes through frmNewModel, and a set cal flag there stops
    ''' the save; an existing model is saved directly.
    ''' </summary>
    Private Sub CmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
        Dim frmNewModel As New frmNewModel
        If Create Then
            frmNewModel.Report = Report
            frmNewModel.RType = EReportType.ERTMoreInfoBook
            frmNewModel.ShowDialog()
            If frmNewModel.cal Then
                Exit Sub
            End If
        End If
        SaveData()
    End Sub


    ''' <summary>
    ''' After the company changes, reloads the MoreInfo list and removes every XInfo row whose code
    ''' the new company does not have. Errors after LoadMoreInfo jump to Error_Renamed and end the
    ''' handler silently.
    ''' </summary>
    Private Sub lstExp_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstExp.Change
        Dim BM As Integer
        Dim i As Short
        LoadMoreInfo()
        On Error GoTo Error_Renamed
        For i = 0 To nbListInfo - 1
            ' An empty result from LabelInfos.FindItem for the row's code marks the row for
            ' removal.
            If LabelInfos.FindItem(CStr(XInfo.Value(i, CCRIT))) = String.Empty Then
                BM = ListInfo.Bookmark
                nbListInfo = nbListInfo - 1
                If nbListInfo <> 0 Then
                    ListInfo.Update()
                End If
                XInfo.Delete(1, i)
                If nbListInfo > 0 Then
                    If BM > 0 Then
                        ListInfo.Bookmark = BM - 1
                    Else
                        ListInfo.Bookmark = 0
                    End If
                End If
                ' Stepping i back makes the loop test again the row that moved into the deleted
                ' slot. Example: with codes A, B, C and B missing, B is deleted at i = 1, i
                ' becomes 0, and Next brings it back to 1, where C now sits.
                i = i - 1
                ' Rebind refreshes ListInfo from XInfo after each removal, since the row count has
                ' changed.
                ListInfo.Rebind(True)
                ListInfo.Refresh()
                If nbListInfo = 0 Then cmdDeleteInfo.Enabled = False
            End If
        Next i

Error_Renamed:

    End Sub


    ''' <summary>
    ''' Editing either date re-runs UpdateContext, which re-validates the period for cmdReport.
    ''' </summary>
    Private Sub mskDateDeb_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateDeb.Change
        UpdateContext()
    End Sub

    Private Sub mskDateEnd_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateEnd.Change
        UpdateContext()
    End Sub

    ''' <summary>
    ''' Opens the period picker and copies its two dates into the masks unless the picker reports it
    ''' was cancelled.
    ''' </summary>
    Private Sub cmdPeriod_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPeriod.Click
        Dim PerStartDate As GBasic.GBDate = New GBasic.GBDate
        Dim PerEndDate As GBasic.GBDate = New GBasic.GBDate
        Dim PerCancelled As GBasic.GBBoolean = New GBasic.GBBoolean
        GUG.ShowPeriod(PerStartDate, PerEndDate, PerCancelled)
        If Not PerCancelled.Value Then
            Me.mskDateDeb.Text = PerStartDate.DateFormatString
            Me.mskDateEnd.Text = PerEndDate.DateFormatString
        End If
    End Sub

    ''' <summary>
    ''' Sets up the calendar combo: calendars of type ETCMoreInfo for the UI's current company,
    ''' bound to the trimmed code and shown as code followed by label. The filter uses
    ''' GGlobal.UI.company, not the lstExp selection.
    ''' </summary>
    Private Sub LoadGcmbCalendar()
        Dim SQLString As String
        SQLString = "SELECT ltrim(rtrim(Code)) AS SCode, Code + ' ' + Label AS SLabel"
        SQLString = SQLString & " FROM Calendar"
        SQLString = SQLString & " WHERE CompanyCode" & GGlobal.UI.company.Code.VBtoSQLEgal
        SQLString = SQLString & " AND Type=" & CStr(ETypeCalendar.ETCMoreInfo)
        Me.GcmbCalendar.DSN = GD.DSN
        Me.GcmbCalendar.SQL = SQLString
        Me.GcmbCalendar.BoundColumn = "SCode"
        Me.GcmbCalendar.ListField = "SLabel"
    End Sub

    ''' <summary>
    ''' Choosing or clearing a calendar changes whether the date fields are editable, so
    ''' UpdateContext is re-run.
    ''' </summary>
    Private Sub GcmbCalendar_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GcmbCalendar.Change
        UpdateContext()
    End Sub

    ''' <summary>
    ''' Sets control states once the form has loaded. With a calendar selected, the masks and period
    ''' button are disabled; the report button follows GU.IsPeriodFieldValid, and each Edit button
    ''' needs at least one row in its grid.
    ''' </summary>
    Private Sub UpdateContext()
        If frmLoaded Then
            Me.mskDateDeb.GEnabled = (Me.GcmbCalendar.BoundText = String.Empty)
            Me.mskDateEnd.GEnabled = (Me.GcmbCalendar.BoundText = String.Empty)
            Me.cmdPeriod.Enabled = (Me.GcmbCalendar.BoundText = String.Empty)
            Me.cmdReport.Enabled = GU.IsPeriodFieldValid(Me.mskDateDeb.Text, Me.mskDateEnd.Text, Me.lblDeb, Me.lblEnd)
            Me.cmdEdit.Enabled = (nbList > 0)
            Me.cmdEditInfo.Enabled = (nbListInfo > 0)
        End If
    End Sub

    ''' <summary>
    ''' Writes the model and all its criteria in one transaction. The collections are rebuilt from
    ''' the grids, an existing model's criteria are deleted, the header is added or updated, and
    ''' every criterion is linked again; after the first failure no further step runs and the
    ''' outcome is passed to MDB.EndTransaction.
    ''' </summary>
    Private Sub SaveData()
        Dim Ok As Boolean
        Dim i As Short
        Dim TmpCrit As GReport.GCriteria
        Ok = True
        ' The typed period is kept in UI whether or not the save succeeds, when both masks hold a
        ' valid date.
        If IsDate(mskDateDeb.Text) And IsDate(mskDateEnd.Text) Then
            UI.StartDate.Value = CDate(mskDateDeb.Text)
            UI.EndDate.Value = CDate(mskDateEnd.Text)
        End If
        mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor
        ' InitCollections runs before the transaction starts, so the collections saved are exactly
        ' the current grid rows.
        InitCollections()
        MDB.BeginTransaction()

        ' Existing criteria are removed first because every current criterion is added again
        ' below, so a row kept unchanged is not stored twice.
        If Not Create Then Ok = Report.DeleteAllCriteria(False)
        If Ok Then
            ' The grouping values go from BoundText through CShort to CByte; for example, "2" is
            ' stored as 2.
            Report.CumulType = CByte(CShort(lstGrp1.BoundText))
            Report.CumulType2 = CByte(CShort(lstGrp2.BoundText))
            Report.CumulType3 = CByte(CShort(lstGrp3.BoundText))
            Report.detail.Value = (chkDetail.CheckState = System.Windows.Forms.CheckState.Checked)
            Report.Check.Value = (chkRefUnit.CheckState = System.Windows.Forms.CheckState.Checked)
            Report.Check2.Value = (chkRefInfoBefore.CheckState = System.Windows.Forms.CheckState.Checked)
            Report.CalendarCode.Value = GcmbCalendar.BoundText
            ' Create chooses between inserting a new model and updating the existing one.
            If Create Then
                Ok = Report.AddNew(False)
            Else
                Ok = Report.Update(False)
            End If
            ' The company criterion is stored only when InitCollections found a company code.
            If Ok AndAlso company.Value <> String.Empty Then
                TmpCrit = New GReport.GCriteria
                TmpCrit.Egality.Value = True : TmpCrit.Value.Value = company.Value
                Ok = Report.AddLinkCriteria(EReportCriteria.ERCCompany, TmpCrit, ECriteriaType.ECTGeneral, False)
            End If
            ' Each kind's loop runs only while Ok holds and exits at the first failed link, so one
            ' failure stops all the later kinds too.
            If Ok AndAlso Not shifts Is Nothing Then
                For i = 1 To shifts.Count
                    Ok = Report.AddLinkCriteria(EReportCriteria.ERCShift, shifts.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Ok Then Exit For
                Next
            End If
            If Ok AndAlso Not PVs Is Nothing Then
                For i = 1 To PVs.Count
                    Ok = Report.AddLinkCriteria(EReportCriteria.ERCCashDeskModel, PVs.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Ok Then Exit For
                Next
            End If
            If Ok AndAlso Not Accs Is Nothing Then
                For i = 1 To Accs.Count
                    Ok = Report.AddLinkCriteria(EReportCriteria.ERCGRPTicketAcc, Accs.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Ok Then Exit For
                Next
            End If
            If Ok AndAlso Not Stats Is Nothing Then
                For i = 1 To Stats.Count
                    Ok = Report.AddLinkCriteria(EReportCriteria.ERCStatGroup, Stats.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Ok Then Exit For
                Next
            End If
            If Ok AndAlso Not Users Is Nothing Then
                For i = 1 To Users.Count
                    Ok = Report.AddLinkCriteria(EReportCriteria.ERCUser, Users.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Ok Then Exit For
                Next
            End If
            If Ok AndAlso Not CDs Is Nothing Then
                For i = 1 To CDs.Count
                    Ok = Report.AddLinkCriteria(EReportCriteria.ERCCashDesk, CDs.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Ok Then Exit For
                Next
            End If
            If Ok AndAlso Not Tickets Is Nothing Then
                For i = 1 To Tickets.Count
                    Ok = Report.AddLinkCriteria(EReportCriteria.ERCTicket, Tickets.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Ok Then Exit For
                Next
            End If
            If Ok AndAlso Not ProductTypes Is Nothing Then
                For i = 1 To ProductTypes.Count
                    Ok = Report.AddLinkCriteria(EReportCriteria.ERCProductType, ProductTypes.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Ok Then Exit For
                Next
            End If

            If Ok AndAlso Not CustomerTypes Is Nothing Then
                For i = 1 To CustomerTypes.Count
                    Ok = Report.AddLinkCriteria(EReportCriteria.ERCCustomerType, CustomerTypes.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Ok Then Exit For
                Next
            End If
            If Ok AndAlso Not Units Is Nothing Then
                For i = 1 To Units.Count
                    Ok = Report.AddLinkCriteria(EReportCriteria.ERCUnit, Units.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Ok Then Exit For
                Next
            End If
            If Ok AndAlso Not Validities Is Nothing Then
                For i = 1 To Validities.Count
                    Ok = Report.AddLinkCriteria(EReportCriteria.ERCValidity, Validities.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Ok Then Exit For
                Next
            End If
            If Ok AndAlso Not Types Is Nothing Then
                For i = 1 To Types.Count
                    Ok = Report.AddLinkCriteria(EReportCriteria.ERCGRPTicketType, Types.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Ok Then Exit For
                Next
            End If
            If Ok AndAlso Not CCS Is Nothing Then
                For i = 1 To CCS.Count
                    Ok = Report.AddLinkCriteria(EReportCriteria.ERCContractCustomer, CCS.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Ok Then Exit For
                Next
            End If
            If Ok AndAlso Not TCCS Is Nothing Then
                For i = 1 To TCCS.Count
                    Ok = Report.AddLinkCriteria(EReportCriteria.ERCContractCustomerType, TCCS.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Ok Then Exit For
                Next
            End If
            If Ok AndAlso Not TCS Is Nothing Then
                For i = 1 To TCS.Count
                    Ok = Report.AddLinkCriteria(EReportCriteria.ERCContractType, TCS.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Ok Then Exit For
                Next
            End If
            If Ok AndAlso Not CS Is Nothing Then
                For i = 1 To CS.Count
                    Ok = Report.AddLinkCriteria(EReportCriteria.ERCContract, CS.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Ok Then Exit For
                Next
            End If
            If Ok AndAlso Not PGs Is Nothing Then
                For i = 1 To PGs.Count
                    Ok = Report.AddLinkCriteria(EReportCriteria.ERCPriceGroup, PGs.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Ok Then Exit For
                Next
            End If
            If Ok AndAlso Not TicketPrices Is Nothing Then
                For i = 1 To TicketPrices.Count
                    Ok = Report.AddLinkCriteria(EReportCriteria.ERCTicketPrice, TicketPrices.Item(i), ECriteriaType.ECTGeneral, False)
                    If Not Ok Then Exit For
                Next
            End If
            ' MoreInfo criteria are linked with ECTStatistic, while all other kinds use
            ' ECTGeneral; LoadReport reads them back through LoadStatCode.
            If Ok AndAlso Not Infos Is Nothing Then
                For i = 1 To Infos.Count
                    Ok = Report.AddLinkCriteria(EReportCriteria.ERCMoreInfo, Infos.Item(i), ECriteriaType.ECTStatistic, False)
                    If Not Ok Then Exit For
                Next
            End If

        End If
        ' After a successful save the form treats the model as existing, so the next save takes
        ' the update path.
        If Ok Then Create = False
        ' The transaction is given the overall result, and on failure the cursor is reset and
        ' GA.Error shown before leaving.
        MDB.EndTransaction(Ok)
        If Not Ok Then
            mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default
            GUI.GErrorMessage.Display(GA.Error, True)
            Exit Sub
        End If
        ' The title is rebuilt from the base message rather than appended to, so repeated saves do
        ' not add the code more than once.
        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADMoreInfoBook, CInt(ELabel.ETitle))
        Me.Text = Me.Text & " - " & Report.Code.Value
        mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Edits the selected row of X in frmCriteria and writes the dialog's values back when it
    ''' reports a change. A contract type row is edited through its code and shown again with the
    ''' label from GetContractTypeLabels.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click

        Dim frmCriteria As frmCriteria
        Dim Criteria As GReport.GCriteria
        Dim i As Short

        i = List.Bookmark
        Criteria = New GReport.GCriteria
        Criteria.Criteria.Value = CStr(X.Value(i, CCRIT))
        Criteria.Egality.Value = (X.Value(i, CEGAL) = CLng(EEgalCriteria.EEgal))
        Criteria.Name.Value = CStr(X.Value(i, CNAME))
        ' For a contract type row the dialog receives the stored code, not the label shown in the
        ' grid.
        If CLng(Criteria.Criteria.Value) <> EReportCriteria.ERCContractType Then
            Criteria.Value.Value = CStr(X.Value(i, CVALUE))

        Else
            Criteria.Value.Value = CStr(X.Value(i, CCODE))
        End If
        frmCriteria = New frmCriteria()
        InitFrmCriteriaForDate(Criteria, frmCriteria) ' Alimentation des valeurs par défaut
        frmCriteria.ShowDialog()

        ' Whether to write back is read from Criteria.Label.Value converted to Boolean after the
        ' dialog closes, not from the ShowDialog result.
        If CBool(Criteria.Label.Value) Then
            X.Value(i, CCRIT) = CLng(Criteria.Criteria.Value)
            X.Value(i, CEGAL) = CLng(IIf(Criteria.Egality.Value, EEgalCriteria.EEgal, EEgalCriteria.ENoEgal))
            X.Value(i, CNAME) = Criteria.Name.Value
            If CLng(Criteria.Criteria.Value) <> EReportCriteria.ERCContractType Then
                X.Value(i, CCODE) = String.Empty
                X.Value(i, CVALUE) = Criteria.Value.Value
            Else
                X.Value(i, CCODE) = Criteria.Value.Value
                X.Value(i, CVALUE) = GetContractTypeLabels(Criteria.Value.Value)
            End If
            List.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Opens the criteria dialog on the current period and the kinds listed in List's criterion
    ''' column. A mask that does not hold a valid date falls back to the matching UI date.
    ''' </summary>
    Private Sub InitFrmCriteriaForDate(ByVal criteria As GReport.GCriteria, ByRef frmCriteria As frmCriteria)
        Dim StartDate As New GBasic.GBDate(CDate(IIf(IsDate(mskDateDeb.Text), mskDateDeb.Text, UI.StartDate.Value)).Date)
        ' The end becomes the last second of its day, the same extension cmdReport_Click applies,
        ' so the dialog sees the whole last day.
        Dim EndDate As New GBasic.GBDate(CDate(IIf(IsDate(mskDateEnd.Text), mskDateEnd.Text, UI.EndDate.Value)).Date.AddDays(1).AddSeconds(-1))
        frmCriteria.Init(criteria, List.Columns(CCRIT).ValueItems, StartDate, EndDate)
    End Sub

    ''' <summary>
    ''' Edits the selected XInfo row with the same dialog, set up for MoreInfo, and writes back when
    ''' criteria.Label.Value converts to True; CCODE is cleared as in CmdNewInfo_Click.
    ''' </summary>
    Private Sub cmdEditInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEditInfo.Click
        Dim frmCriteria As frmCriteria
        Dim criteria As GReport.GCriteria
        Dim i As Short
        i = ListInfo.Bookmark
        criteria = New GReport.GCriteria
        criteria.Criteria.Value = CStr(XInfo.Value(i, CCRIT))
        criteria.Value.Value = CStr(XInfo.Value(i, CVALUE))
        criteria.Egality.Value = (XInfo.Value(i, CEGAL) = CLng(EEgalCriteria.EEgal))
        criteria.Name.Value = CStr(XInfo.Value(i, CNAME))
        frmCriteria = New frmCriteria()
        InitFrmCriteriaForMoreInfoPerDate(criteria, frmCriteria) ' Alimentation des valeurs par défaut
        frmCriteria.ShowDialog()
        If CBool(criteria.Label.Value) Then
            XInfo.Value(i, CCRIT) = criteria.Criteria.Value
            XInfo.Value(i, CEGAL) = CLng(IIf(criteria.Egality.Value, EEgalCriteria.EEgal, EEgalCriteria.ENoEgal))
            XInfo.Value(i, CVALUE) = criteria.Value.Value
            XInfo.Value(i, CNAME) = criteria.Name.Value
            XInfo.Value(i, CCODE) = String.Empty
            ListInfo.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Same date handling as InitFrmCriteriaForDate, but passes ERCMoreInfo and ListInfo's codes,
    ''' so the dialog offers the current company's MoreInfo entries.
    ''' </summary>
    Private Sub InitFrmCriteriaForMoreInfoPerDate(ByVal criteria As GReport.GCriteria, ByRef frmCriteria As frmCriteria)
        Dim StartDate As New GBasic.GBDate(CDate(IIf(IsDate(mskDateDeb.Text), mskDateDeb.Text, UI.StartDate.Value)).Date)
        Dim EndDate As New GBasic.GBDate(CDate(IIf(IsDate(mskDateEnd.Text), mskDateEnd.Text, UI.EndDate.Value)).Date.AddDays(1).AddSeconds(-1))
        frmCriteria.Init(EReportCriteria.ERCMoreInfo, criteria, ListInfo.Columns(CCRIT).ValueItems, StartDate, EndDate)
    End Sub

End Class
