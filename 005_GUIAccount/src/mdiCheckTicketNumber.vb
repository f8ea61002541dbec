' Runs a check-ticket-number report for a chosen period, company and grouping, filtered by a
' user-editable list of criteria on users, cash-desk models and cash desks. The form registers
' itself with the main MDI window when constructed and removes itself when closed. Criteria rows
' live in the array X, which is bound to the List grid. The New, Edit and Delete buttons change X
' through frmCriteria and keep nbList equal to its row count. On Report, InitCollections turns the
' rows into three criteria collections, which GReportCheckTicketNumber receives with the period
' and grouping to build, head and show the report.
Imports GSale.GDeclaration
Imports GReport.GReportSales
Imports GSale
Imports GReport.GDeclaration
Imports GReport
Imports C1.Win.C1TrueDBGrid
Imports GData.GData

Friend Class mdiCheckTicketNumber
    Inherits GGlobal.AbstractMDIForm
	
	'variables application
	Private MDIKey As String
    ''' <summary>
    ''' Error texts for the period check in cmdReport_Click: se1 when the period leaves the
    ''' configured range, se2 when the start is after the end.
    ''' </summary>
    Private se1 As String
    Private se2 As String
	
    ''' <summary>
    ''' Backing array for the List grid, with one row per criterion and the four columns indexed by
    ''' the constants below.
    ''' </summary>
    Private X As New GUI.GXArray
    ''' <summary>
    ''' Column indexes into X and the grid: criterion kind, equality flag, value and display name.
    ''' CCRIT and CNAME also bound the column range given to X.Redim.
    ''' </summary>
    Private Const CCRIT As Short = 0
    Private Const CEGAL As Short = 1
    Private Const CVALUE As Short = 2
    Private Const CNAME As Short = 3

    ''' <summary>
    ''' Number of rows currently in X. LoadList, cmdNew_Click and cmdDelete_Click keep it in step,
    ''' and the row loop and button states depend on it.
    ''' </summary>
    Private nbList As Short
    Private nbrcomp As Short
    Private nbrUser As Short
    Private nbrPV As Short
    Private nbrCD As Short
    Private companys As GBasic.GBString

    Private Users As GCollectionGCriteria
    Private CDs As GCollectionGCriteria
    Private PVs As GCollectionGCriteria


    ''' <summary>
    ''' Descriptive strings built alongside the criteria collections by FillColCrit and
    ''' CheckColCrit. SCompanys holds the selected company text that is passed to the report header.
    ''' </summary>
    Private SCompanys As String
    Private SUsers As String
    Private SPVs As String
    Private SCDs As String


    ''' <summary>
    ''' The values are message indexes within EUIADCheckTicketNumber, so renumbering them changes the
    ''' captions.
    ''' </summary>
    Private Enum ELabel
		ETitle = 0
		ELClose = 1
        EColCrit = 2
        EColvalue = 3
        EcmdNew = 4
        EcmdSup = 5
        Elblexp = 6
        EColName = 7
		ETab1 = 10
		ETab2 = 11
		EcmdReport = 12
		EFraDates = 13
		EDateDeb = 14
		EDateFin = 15
		''' <summary>
		''' E1 and E2 hold the period error messages that LoadMessage stores in se1 and se2.
		''' </summary>
		E1 = 16
		E2 = 17
	End Enum

    Public Sub New()
        InitializeComponent()
        Me.MdiParent = GGlobal.mdiMainForm
        GGlobal.mdiMainForm.Show()
        ' Must run after MdiParent is set, because it registers the form in the main window's MDIs
        ' collection.
        Form_Initialize_Renamed()
    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub
	
	Private Sub mdiCheckTicketNumber_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
		mskDateDeb.Focus()
		' Hands the report button's PerformClick to HandleShowReport as a delegate, with no
		' further argument.
		HandleShowReport(AddressOf cmdReport.PerformClick, Nothing)
	End Sub
	
	Private Sub Form_Initialize_Renamed()
		
		' Str gives a leading space for non-negative numbers, so Trim makes the key "3" rather
		' than " 3". The same key is used to remove the form on close. The main form's counter is
		' then bumped so the next form gets a distinct key.
		MDIKey = Trim(Str(GGlobal.mdiMainForm.MDIKey))
        GGlobal.mdiMainForm.MDIs.Add(Me, MDIKey)
		GGlobal.mdiMainForm.MDIKey = GGlobal.mdiMainForm.MDIKey + 1
		
	End Sub
	
    Private Sub mdiCheckTicketNumber_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim sql As String
        Dim Reader As GBasic.GMDBResultSet = Nothing
        Dim y As Integer

        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor
		
        GGlobal.mdiMainForm.CenterMDI(CType(Me, System.Windows.Forms.Form))
		' Pre-fills the period with the last dates used, which cmdReport_Click saves after a
		' successful report.
		mskDateDeb.Text = GGlobal.UI.StartDate.DateFormatString
		mskDateEnd.Text = GGlobal.UI.EndDate.DateFormatString
		LoadMessage()
		LoadGRPList()
		InitList()
		
        'Init data exploitation
        sql = " Select LTRIM(rtrim(Code)) as CCode,Name"
        sql = sql & " from Company "
        sql = sql & " order by Code,Name"
		lstExp.DSN = GDataGDGlobal_definst.GD.DSN
        lstExp.SQL = sql
        lstExp.BoundColumn = "CCode"
        lstExp.ListField = "Name"

        ' y receives the number of company rows. With exactly one company, the selector is
        ' disabled because there is nothing to choose.
        GDataGDGlobal_definst.GD.ExecuteQueryWithResult((sql), Reader, y)
        If y = 1 Then lstExp.GEnabled = False

        ' Preselects the current company by its code, which matches the trimmed CCode bound
        ' column.
        lstExp.BoundText = GGlobal.UI.company.Code.Value

        LoadList()
        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default
	End Sub

    Private Sub mdiCheckTicketNumber_Closed(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        ' Errors while closing the grouping list's connection are ignored, so the form is still
        ' removed from MDIs.
        On Error Resume Next
        lstgrp.GConnectClose()
        On Error GoTo 0
        GGlobal.mdiMainForm.MDIs.Remove(MDIKey)
    End Sub
	
    Private Sub LoadMessage()
        ' Each caption is looked up in the form's message domain by its ELabel index.
        Me.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCheckTicketNumber, ELabel.ETitle)
        cmdClose.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCheckTicketNumber, ELabel.ELClose)
        lblexp.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCheckTicketNumber, ELabel.Elblexp)
        cmdReport.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCheckTicketNumber, ELabel.EcmdReport)
        fraDate.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCheckTicketNumber, ELabel.EFraDates)
        lblDeb.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCheckTicketNumber, ELabel.EDateDeb)
        lblEnd.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCheckTicketNumber, ELabel.EDateFin)
        se1 = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCheckTicketNumber, ELabel.E1)
        se2 = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCheckTicketNumber, ELabel.E2)
        SSTab1.TabPages(0).Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCheckTicketNumber, ELabel.ETab1)
        SSTab1.TabPages(1).Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCheckTicketNumber, ELabel.ETab2)
        List.Columns(CCRIT).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCheckTicketNumber, ELabel.EColCrit)
        List.Columns(CVALUE).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCheckTicketNumber, ELabel.EColvalue)
        List.Columns(CNAME).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCheckTicketNumber, ELabel.EColName)
        cmdNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCheckTicketNumber, ELabel.EcmdNew)
        cmdDelete.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCheckTicketNumber, ELabel.EcmdSup)
        cmdEdit.Text = GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EEdit)
    End Sub

    Private Sub mskDateDeb_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateDeb.Change
        UpdateContext()
    End Sub

	Private Sub mskDateEnd_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskDateEnd.Change
        UpdateContext()
    End Sub

    Private Sub UpdateContext()
        ' Report is allowed only while both date fields form a valid period. Edit is allowed only
        ' when at least one criterion row exists.
        cmdReport.Enabled = GUIGUIGlobal_definst.GU.IsPeriodFieldValid(mskDateDeb.Text, mskDateEnd.Text, lblDeb, lblEnd)
        cmdEdit.Enabled = nbList > 0
    End Sub

    Private Sub cmdReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReport.Click
		
        Dim MySaleReport As New GReportCheckTicketNumber
        Dim d1 As New GBasic.GBDate
        Dim d2 As New GBasic.GBDate
        Dim CC As GReport.GDeclaration.ECheckTicketNumberGrpCriteria
        Dim EditParam As New GBasic.GBString
        Dim Print As Boolean

        Me.Refresh()
        ' CDate throws on text that is not a date. The button is enabled only after
        ' IsPeriodFieldValid accepts the fields.
        d1.Value = CDate(mskDateDeb.Text)
        d2.Value = CDate(mskDateEnd.Text)
        SCompanys = lstExp.defText


        ' DateDiff(start, configured start) > 0 means the chosen start is earlier than the
        ' configured start. Likewise, a negative difference to the configured end means the chosen
        ' end is later than it.
        If DateDiff(DateInterval.Second, d1.Value, GDataGDGlobal_definst.GD.GDConfig.StartDate.Value) > 0 _
            Or DateDiff(DateInterval.Second, d2.Value, GDataGDGlobal_definst.GD.GDConfig.EndDate.Value) < 0 Then
            GUI.GErrorMessage.DisplaySingleMessage(se1)
            Exit Sub
        ElseIf DateDiff(DateInterval.Second, d2.Value, d1.Value) > 0 Then
            GUI.GErrorMessage.DisplaySingleMessage(se2)
            Exit Sub
        End If

        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor
        ' Moves the end to the last second of the chosen day, for example midnight becomes
        ' 23:59:59 of the same day, so that activity on the end day is included in Make.
        d2.Value = DateAdd(DateInterval.Day, 1, d2.Value)
        d2.Value = DateAdd(DateInterval.Second, -1, d2.Value)

        Call InitCollections()

        ' The grouping list's bound text is the numeric code of a grouping, cast to the report's
        ' grouping enum.
        CC = CType(lstgrp.BoundText, ECheckTicketNumberGrpCriteria)
        Print = MySaleReport.Make(GGlobal.UI.company.Code, Users, PVs, CDs, d1, d2, CC, GGlobal.mdiMainForm.MyStatusBar)

        If Print Then
            ' The header and the saved UI dates use the plain end date, not the extended one used
            ' by Make.
            d2.Value = CDate(mskDateEnd.Text)
            MySaleReport.Header(GGlobal.UI.company, SCompanys, Users, PVs, CDs, d1, d2)
            MySaleReport.Edit(GUI.GReportViewer.DestinationEnum.EWindow, CC, EditParam)
            d2.Value = CDate(mskDateEnd.Text)
            GGlobal.UI.StartDate.Value = d1.Value
            GGlobal.UI.EndDate.Value = d2.Value
        End If

        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default

        If Not Print Then
            ' Make returned False. The error recorded in GA.Error is shown after the cursor and
            ' status bar are reset.
            GUI.GErrorMessage.Display(GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)
        End If
    End Sub

    Private Sub InitCollections()
        Dim r As Integer
        Dim crit, eg, Vcrit As Integer
        Dim NCrit As String, Val As String

        ' The collections and their strings are rebuilt from scratch on each report, so rows
        ' removed since the last run leave no trace.
        companys.Value = String.Empty
        Users = Nothing
        CDs = Nothing
        PVs = Nothing

        Users = New GCollectionGCriteria
        CDs = New GCollectionGCriteria
        PVs = New GCollectionGCriteria

        SCompanys = String.Empty
        SUsers = String.Empty
        SPVs = String.Empty
        SCDs = String.Empty


        ' Commits any cell still being edited in the grid into X before the rows are read.
        List.UpdateData()

        For r = 0 To nbList - 1
            ' A row whose value is blank or "*" adds no criterion.
            If Not (Trim(X.Value(r, CVALUE)) = String.Empty Or Trim(X.Value(r, CVALUE)) = "*") Then
                crit = X.Value(r, CCRIT)
                eg = X.Value(r, CEGAL)
                Val = X.Value(r, CVALUE)
                NCrit = X.Value(r, CNAME)
                Vcrit = EReportCriteria.ERCUser
                ' Each row is offered to all three collections, with Vcrit naming the kind each
                ' one holds. FillColCrit gets both the row's kind and Vcrit and decides whether
                ' the row applies.
                Call GGlobal.FillColCrit(crit, eg, Val, NCrit, Vcrit, Users, SUsers, False)

                crit = X.Value(r, CCRIT)
                eg = X.Value(r, CEGAL)
                Val = X.Value(r, CVALUE)
                NCrit = X.Value(r, CNAME)
                Vcrit = EReportCriteria.ERCCashDeskModel
                Call GGlobal.FillColCrit(crit, eg, Val, NCrit, Vcrit, PVs, SPVs, False)

                crit = X.Value(r, CCRIT)
                eg = X.Value(r, CEGAL)
                Val = X.Value(r, CVALUE)
                NCrit = X.Value(r, CNAME)
                Vcrit = EReportCriteria.ERCCashDesk
                Call GGlobal.FillColCrit(crit, eg, Val, NCrit, Vcrit, CDs, SCDs, False)
            End If
        Next

        SCompanys = SCompanys & lstExp.defText
        companys.Value = lstExp.BoundText

        ' Each collection and its descriptive string are finalised after all rows have been
        ' offered.
        Call GGlobal.CheckColCrit(Users, SUsers)
        Call GGlobal.CheckColCrit(PVs, SPVs)
        Call GGlobal.CheckColCrit(CDs, SCDs)

    End Sub

    Private Sub InitList()
        Dim V As ValueItem

        V = New ValueItem
        V.Value = 1
        ' The criterion column stores the numbers 1 to 3. With Translate on, the grid shows their
        ' message texts instead.
        V.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCheckTicketNumberGrpCriteria, 1)
        List.Columns(CCRIT).ValueItems.Values.Add(V)

        V = New ValueItem
        V.Value = 2
        V.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCheckTicketNumberGrpCriteria, 2)
        List.Columns(CCRIT).ValueItems.Values.Add(V)

        V = New ValueItem
        V.Value = 3
        V.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADCheckTicketNumberGrpCriteria, 3)
        List.Columns(CCRIT).ValueItems.Values.Add(V)

        List.Columns(CCRIT).ValueItems.Translate = True


        V = New ValueItem
        V.Value = 0
        ' The equality column stores 0 or 1 and shows the matching EgalCriteria messages.
        V.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, 0)
        List.Columns(CEGAL).ValueItems.Values.Add(V)

        V = New ValueItem
        V.Value = 1
        V.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, 1)
        List.Columns(CEGAL).ValueItems.Values.Add(V)

        List.Columns(CEGAL).ValueItems.Translate = True

    End Sub

    Private Sub List_FetchRowStyle(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles List.FetchRowStyle
        ' Without this guard, styling would read X when it has no rows. Equality criteria are
        ' drawn blue and inequality criteria red.
        If X.NumberOfRows <> 0 Then
            If X.Value(e.Row, CEGAL) = EEgalCriteria.EEgal Then
                e.CellStyle.ForeColor = Color.Blue
            Else
                e.CellStyle.ForeColor = Color.Red
            End If
        End If
    End Sub

    Private Sub List_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles List.DoubleClick
        ' Double-click opens the edit dialog only when there is a row to edit.
        If nbList > 0 Then cmdEdit_Click(Me, EventArgs.Empty)
    End Sub

	Private Sub LoadGRPList()
		lstgrp.DatabaseName = GGlobal.UI.MDataBaseName
		lstgrp.Language = GBasicGBGlobal_definst.GB.Language
        lstgrp.Domain = CStr(EUIAccountDomain.EUIADCheckTicketNumberGrpCriteria)
        ' Starts with check-ticket-number grouping selected.
        lstgrp.BoundText = CStr(ECheckTicketNumberGrpCriteria.ECTNCheckTicketNumber)
	End Sub
	
    Private Sub LoadList()
        Dim Sql As String
        Dim reader As GBasic.GMDBResultSet = Nothing
        Dim y As Integer

        companys = New GBasic.GBString
        companys.Value = String.Empty
        Users = New GCollectionGCriteria
        CDs = New GCollectionGCriteria
        PVs = New GCollectionGCriteria

        'Init data exploitation
        Sql = " Select LTRIM(rtrim(Code)) as CCode,Name"
        Sql = Sql & " from Company "
        Sql = Sql & " order by Code,Name"
        lstExp.DSN = GDataGDGlobal_definst.GD.DSN
        lstExp.SQL = Sql
        lstExp.BoundColumn = "CCode"
        lstExp.ListField = "Name"

        GDataGDGlobal_definst.GD.ExecuteQueryWithResult(Sql, reader, y)
        ' The row count of the company query is kept. With one company, the selector is locked as
        ' in the Load handler.
        nbrcomp = CShort(y)
        If nbrcomp = 1 Then lstExp.GEnabled = False
        lstExp.BoundText = GGlobal.UI.company.Code.Value

        nbList = 0
        nbList = Users.Count + PVs.Count + CDs.Count
        ' Sizes X for the collections' total. nbList is then reset to 0 because LoadCriteria uses
        ' it as the next free row and advances it.
        X.Redim(0, nbList - 1, CCRIT, CNAME)

        nbList = 0

        ' Rows are appended in a fixed order: users, then cash-desk models, then cash desks.
        GGlobal.LoadCriteria(X, nbList, EReportCriteria.ERCUser, Users)
        GGlobal.LoadCriteria(X, nbList, EReportCriteria.ERCCashDeskModel, PVs)
        GGlobal.LoadCriteria(X, nbList, EReportCriteria.ERCCashDesk, CDs)

        cmdDelete.Enabled = nbList > 0

        X.BindToGrid(List)
    End Sub

    Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
        Dim ToSend As New GCriteria
        Dim OK As Boolean
        Dim FCriteria As frmCriteria

        ' A new criterion defaults to a user criterion with equality and an empty value and name.
        ToSend.Criteria.Value = EReportCriteria.ERCUser
        ToSend.Egality.Value = True
        ToSend.Value.Value = String.Empty
        ToSend.Name.Value = String.Empty

        FCriteria = New frmCriteria
        FCriteria.Init(ToSend, List.Columns(CCRIT).ValueItems)
        OK = FCriteria.ShowDialog() = System.Windows.Forms.DialogResult.OK

        If OK Then
            nbList = nbList + 1

            ' With rows already present, pending grid edits are committed and a row is inserted at
            ' the new last index. For the first row, X is redimensioned to one row instead.
            If nbList <> 1 Then
                List.UpdateData()
                X.Insert(1, nbList - 1)
            Else
                X.Redim(0, nbList - 1, CCRIT, CNAME)
            End If

            X.Value(nbList - 1, CCRIT) = CLng(ToSend.Criteria.Value)
            ' The dialog's boolean is stored as EEgal or ENoEgal, which drives the row colour in
            ' List_FetchRowStyle.
            X.Value(nbList - 1, CEGAL) = CLng(IIf(ToSend.Egality.Value, EEgalCriteria.EEgal, EEgalCriteria.ENoEgal))
            X.Value(nbList - 1, CVALUE) = ToSend.Value.Value
            X.Value(nbList - 1, CNAME) = ToSend.Name.Value

            ' Selects the new row so that Edit and Delete act on it.
            List.Bookmark = nbList - 1
            List.Refresh()
            cmdDelete.Enabled = True
            Call UpdateContext()
        End If
    End Sub

	Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
		Dim IndexSupp As Short
		' Any error jumps to the label at the end, so the rest of the handler is skipped without a
		' message.
		On Error GoTo Err_cmdSup_Click
		
		' The grid bookmark is the row index in X.
		IndexSupp = CShort(List.Bookmark)
		
		If (GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes) Then
			nbList = nbList - 1
			If nbList <> 0 Then
                ' Grid edits are committed only while rows remain, so the grid is not updated when
                ' it is about to be empty.
                List.UpdateData()
			End If
			X.Delete(1, CInt(IndexSupp))
			
			If nbList > 0 Then
				' Selection moves to the previous row, for example deleting row 3 selects row 2.
				' Deleting row 0 keeps row 0 selected.
				If IndexSupp > 0 Then
					List.Bookmark = IndexSupp - 1
				Else
					List.Bookmark = 0
				End If
			End If
			
			List.Refresh()
            If nbList = 0 Then cmdDelete.Enabled = False
		End If

        Call UpdateContext()

Err_cmdSup_Click: 
	End Sub

	Private Sub cmdPeriod_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPeriod.Click
		Dim D1 As New GBasic.GBDate
		Dim D2 As New GBasic.GBDate
		Dim cancel As New GBasic.GBBoolean
		' ShowPeriod fills D1, D2 and cancel. The date fields change only when the dialog was not
		' cancelled.
		GUIGeskiGUIGlobal_definst.GUG.ShowPeriod(D1, D2, cancel)
		If Not (cancel.Value) Then
			mskDateDeb.Text = D1.DateFormatString
			mskDateEnd.Text = D2.DateFormatString
		End If
	End Sub
	
	Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click
		Dim r As Short
		Dim Col As New GCriteria
		Dim FCriteria As frmCriteria

		' Edits the row under the grid bookmark.
		r = CType(List.Bookmark, Short)

        Col.Criteria.Value = CStr(X.Value(r, CCRIT))
        Col.Value.Value = CStr(X.Value(r, CVALUE))
		Col.Egality.Value = X.Value(r, CEGAL) = EEgalCriteria.EEgal
		Col.Name.Value = CStr(X.Value(r, CNAME))

		FCriteria = New frmCriteria
		FCriteria.Init(Col, List.Columns(CCRIT).ValueItems)
		FCriteria.ShowDialog()
		' Changes are written back only when the dialog leaves Col.Label set. The ShowDialog
		' result is not examined.
		If Col.Label.Value Then
			X.Value(r, CCRIT) = CLng(Col.Criteria.Value)
			X.Value(r, CEGAL) = CLng(IIf(Col.Egality.Value, EEgalCriteria.EEgal, EEgalCriteria.ENoEgal))
			X.Value(r, CVALUE) = Col.Value.Value
			X.Value(r, CNAME) = Col.Name.Value
			
			List.Refresh()
		End If
	End Sub
End Class
