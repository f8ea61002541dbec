' Builds the recycled keycard report from a period or reporting calendar, three grouping levels,
' an operator company and a grid of filter criteria, and saves these settings as a named report
' model. The criteria rows live in the array X, which is bound to the grid. Its columns are
' criterion, equality, value and name, and nbList holds the row count. InitCollections turns X and
' the company list into the per-criterion collections and descriptor strings before a report run
' or a save. Load sets captions, value items and lists before LoadList binds X; for an existing
' model the stored settings then replace the defaults. The form registers itself in the main
' form's MDI collection when constructed and unregisters on close.
Imports GUIAccount.GDeclaration

Imports VB = Microsoft.VisualBasic

Friend Class mdiRecycledKeycardBook
    Inherits GGlobal.AbstractMDIForm

    ''' <summary>
    ''' Message indexes in the EUIAdRecycledKeycardBook domain, passed to FindMessage by
    ''' LoadMessage; each member's position is its message number, so reordering members changes
    ''' which text each control receives.
    ''' </summary>
    Public Enum ELabel
		EFormTitle
		ETitle
		EStartDate
		EEndDate
		ECalendar
		EReport
		EGraphic
		esave
		EcmdSaveTo
		EClose
		ETab1
		ETab2
		EExp
		EcmdNew
		EcmdDelete
		EError1
		EError2
		EDate
        EColCrit
        EColValue
        EColName
	End Enum

	''' <summary>
	''' Report model being created or edited: seeded from RCode and RLabel at load, filled by
	''' FindReport for an existing model, and written back by SaveData.
	''' </summary>
	Private Report As New GUIReport

	''' <summary>
	''' Key under which this form sits in the main form's MDIs collection; Closed removes the form
	''' with the same key.
	''' </summary>
	Private MDIKey As String
	'variable pour access
	Private X As New GUI.GXArray
	''' <summary>
	''' Column positions in X: criterion type, equality flag, value, display name.
	''' </summary>
	Private Const CCRIT As Short = 0
	Private Const CEGAL As Short = 1
	Private Const CVALUE As Short = 2
	Private Const CNAME As Short = 3
	''' <summary>
	''' Number of criteria rows in X; New, Delete and LoadList keep it in step, and it bounds the
	''' loop in InitCollections.
	''' </summary>
	Private nbList As Short

	''' <summary>
	''' Error texts loaded by LoadMessage; se2 is shown when the report period is rejected.
	''' </summary>
	Private se1, se2 As String

	'Companies variable
	Private nbrcomp As Short
	''' <summary>
	''' Chosen operator company code, taken from a saved model's company criterion or from lstExp in
	''' InitCollections.
	''' </summary>
	Private Companies As GBasic.GBString
	'Collection de donnees
	Private SerialNumbers As GReport.GCollectionGCriteria
	''' <summary>
	''' Per-criterion collections rebuilt from X by InitCollections, then passed to the report or
	''' saved as link criteria.
	''' </summary>
	Private RecycledDates As GReport.GCollectionGCriteria

	Private Users As GReport.GCollectionGCriteria
	Private Cashdesks As GReport.GCollectionGCriteria
	Private CashdeskModels As GReport.GCollectionGCriteria
	'Sets descriptors
	Private SCompanies As String
	Private SSerialNumbers As String
	Private SRecycledDates As String
	Private SUsers As String
	Private SCashdesks As String
	Private SCashdeskModels As String

    ''' <summary>
    ''' Attaches the form to the main MDI window, shows that window, then registers the form under a
    ''' fresh key.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()

        MdiParent = GGlobal.mdiMainForm

        GGlobal.mdiMainForm.Show()

        Call Form_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Sets every caption from the message table by ELabel index and caches the two error texts;
    ''' grid column 1, the equality column, keeps its designer caption.
    ''' </summary>
    Private Sub LoadMessage()
        Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIAdRecycledKeycardBook, ELabel.ETitle)
        fraDate.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIAdRecycledKeycardBook, ELabel.EDate)
        lblDeb.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIAdRecycledKeycardBook, ELabel.EStartDate)
        lblEnd.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIAdRecycledKeycardBook, ELabel.EEndDate)
        lblCalendar.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIAdRecycledKeycardBook, ELabel.ECalendar)
        cmdReport.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIAdRecycledKeycardBook, ELabel.EReport)
        cmdSave.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIAdRecycledKeycardBook, ELabel.esave)
        CmdSaveTo.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIAdRecycledKeycardBook, ELabel.EcmdSaveTo)
        cmdClose.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIAdRecycledKeycardBook, ELabel.EClose)
        SSTab1.TabPages(0).Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIAdRecycledKeycardBook, ELabel.ETab1)
        SSTab1.TabPages(1).Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIAdRecycledKeycardBook, ELabel.ETab2)
        cmdNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIAdRecycledKeycardBook, ELabel.EcmdNew)
        cmdDelete.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIAdRecycledKeycardBook, ELabel.EcmdDelete)

        se1 = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIAdRecycledKeycardBook, ELabel.EError1)
        se2 = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIAdRecycledKeycardBook, ELabel.EError2)

        ' The Edit caption comes from the global message set, not from this form's domain.
        cmdEdit.Text = UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EEdit)

        List.Columns(0).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIAdRecycledKeycardBook, ELabel.EColCrit)
        List.Columns(2).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIAdRecycledKeycardBook, ELabel.EColValue)
        List.Columns(3).Caption = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIAdRecycledKeycardBook, ELabel.EColName)
    End Sub

    Private Sub cmdClose_Click( _
                ByVal eventSender As System.Object, _
                ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Close()
    End Sub

    ''' <summary>
    ''' Removes the selected criteria row after a confirmation; any runtime error jumps to L0 and
    ''' leaves quietly without calling UpdateContext.
    ''' </summary>
    Private Sub cmdDelete_Click( _
                ByVal eventSender As System.Object, _
                ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        On Error GoTo L0

        Dim lValue As Short

        ' Bookmark is the zero-based index of the current row, used directly as the row of X.
        lValue = CShort(List.Bookmark)

        If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EDelete) = MsgBoxResult.Yes Then

            ' The count drops first, and pending grid edits are committed only when at least one
            ' row will remain.
            nbList = nbList - 1

            If nbList <> 0 Then
                List.UpdateData()
            End If

            'delete the element from the arraylist

            X.Delete(1, lValue)


            ' The cursor moves back one row: deleting row 3 leaves the bookmark on 2, and deleting
            ' row 0 keeps it on 0.
            If nbList > 0 Then
                If lValue > 0 Then
                    List.Bookmark = lValue - 1
                Else
                    List.Bookmark = 0
                End If
            End If


            List.Refresh()
            ' With no rows left there is nothing to delete, so the button is disabled.
            If nbList = 0 Then
                cmdDelete.Enabled = False
            End If
        End If

        UpdateContext()

L0:
        Exit Sub
    End Sub

    ''' <summary>
    ''' Opens frmCriteria on a blank criterion preset to recycled date with equality; on OK the
    ''' criterion becomes a new last row of X.
    ''' </summary>
    Private Sub cmdNew_Click( _
                ByVal eventSender As System.Object, _
                ByVal eventArgs As System.EventArgs) Handles cmdNew.Click

        Dim lCrit As New GReport.GCriteria
        lCrit.Criteria.Value = EReportCriteria.ERCRecycledDate
        lCrit.Egality.Value = True
        lCrit.Value.Value = String.Empty
        lCrit.Name.Value = String.Empty
        Dim frm As New frmCriteria
        ' The dialog receives column 0's value items, which are the five criteria registered in
        ' InitList.
        frm.Init(lCrit, List.Columns(0).ValueItems)
        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            nbList = nbList + 1

            ' Later rows first commit pending grid edits and then insert at index nbList-1. The
            ' first row instead redimensions X to rows 0..0 and columns 0..3, so a one-row,
            ' four-column array.
            If nbList <> 1 Then
                List.UpdateData()

                X.Insert(1, nbList - 1)

            Else
                X.Redim(0, nbList - 1, 0, 3)
            End If

            ' Equality is stored as an EEgalCriteria value; FetchRowStyle and InitCollections read
            ' it in that form.
            X.Value(nbList - 1, CCRIT) = CLng(lCrit.Criteria.Value)
            X.Value(nbList - 1, CEGAL) = CLng(VB.IIf(lCrit.Egality.Value, EEgalCriteria.EEgal, EEgalCriteria.ENoEgal))
            X.Value(nbList - 1, CVALUE) = lCrit.Value.Value
            X.Value(nbList - 1, CNAME) = lCrit.Name.Value

            ' The new row becomes current, so Delete and Edit act on it.
            List.Bookmark = nbList - 1
            List.Refresh()

            cmdDelete.Enabled = True
            UpdateContext()
        End If
    End Sub

    ''' <summary>
    ''' Checks the period, rebuilds the criteria collections, builds the report and shows it in a
    ''' window; on success the period becomes the session period.
    ''' </summary>
    Private Sub cmdReport_Click( _
                ByVal eventSender As System.Object, _
                ByVal eventArgs As System.EventArgs) Handles cmdReport.Click

        Dim lSaleReport As New GReport.GReportRecycledKeycard

        Dim lDateDeb As New GBasic.GBDate
        Dim lDateEnd As New GBasic.GBDate
        Dim lGrp1, lGrp3, lGrp2 As GReport.GDeclaration.ESaleBookGrpCriteria

        Dim lTitle As New GBasic.GBString()
        Dim lCalendarCode As GBasic.GBString = Nothing

        Dim lOK As Boolean

        ' Pending grid edits are committed so that X holds what the user typed before it is read.
        Call Refresh()
        List.UpdateData()

        lDateDeb.Value = mskDateDeb.Text
        lDateEnd.Value = mskDateEnd.Text

        ' The period must lie inside the configured data range: a start before the configured
        ' StartDate or an end after the configured EndDate is rejected.
        If DateDiff(DateInterval.Second, lDateDeb.Value, UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.StartDate.Value) > 0 _
            Or DateDiff(DateInterval.Second, lDateEnd.Value, UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.EndDate.Value) < 0 Then
            GUI.GErrorMessage.DisplaySingleMessage(se2)
            Exit Sub
        End If

        ' A start date later than the end date is rejected with the same message.
        If DateDiff(DateInterval.Second, lDateEnd.Value, lDateDeb.Value) > 0 Then
            GUI.GErrorMessage.DisplaySingleMessage(se2)
            Exit Sub
        End If

        ' The wait cursor is set only after validation, so early exits leave the cursor unchanged.
        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor

        ' The end is moved to the last second of its day, so that day is fully included; for
        ' example, 31/01 00:00:00 becomes 31/01 23:59:59.
        lDateEnd.Value = DateAdd(DateInterval.Day, 1, lDateEnd.Value)
        lDateEnd.Value = DateAdd(DateInterval.Second, -1, lDateEnd.Value)

        Call InitCollections()

        ' Grouping levels are the bound codes of the three lists; LoadGRPList defaults each one to
        ' 9.
        lGrp1 = CType(lstGrp1.BoundText, GReport.GDeclaration.ESaleBookGrpCriteria)
        lGrp2 = CType(lstGrp2.BoundText, GReport.GDeclaration.ESaleBookGrpCriteria)
        lGrp3 = CType(lstGrp3.BoundText, GReport.GDeclaration.ESaleBookGrpCriteria)

        ' The calendar code stays Nothing when no calendar is chosen, and Make, Header and Edit
        ' receive it that way.
        If GcmbCalendar.BoundText <> String.Empty Then
            lCalendarCode = New GBasic.GBString
            lCalendarCode.Value = GcmbCalendar.BoundText
        End If

        lOK = lSaleReport.Make( _
                    GGlobal.UI.company.Code, _
                    Users, Cashdesks, CashdeskModels, SerialNumbers, RecycledDates, lCalendarCode, _
                    lDateDeb, lDateEnd, _
                    lGrp1, _
                    lGrp2, _
                    lGrp3, _
                    GGlobal.mdiMainForm.MyStatusBar)

        If lOK Then

            ' The end date goes back to the typed day, without the 23:59:59 extension, for the
            ' header and the session period.
            lDateEnd.Value = mskDateEnd.Text

            Call lSaleReport.Header( _
                        GGlobal.UI.company, _
                        SCompanies, _
                        Users, _
                        CashdeskModels, _
                        Cashdesks, _
                        SerialNumbers, _
                        RecycledDates, _
                        lDateDeb, lDateEnd, lCalendarCode)

            ' A window title is built only for a model with a label and only when
            ' ReportNameFromModel is set; it takes the form "Label (Code)".
            If Report.Label.Value <> String.Empty And GGlobal.UI.ReportNameFromModel = True Then
                lTitle.Value = Report.Label.Value & " (" & Report.Code.Value & ")"
            End If

            Call lSaleReport.Edit( _
                        GUI.GReportViewer.DestinationEnum.EWindow, _
                        lGrp1, _
                        lGrp2, _
                        lGrp3, _
                        lTitle, _
                        lCalendarCode)

            ' The stored session end is the typed day, because lDateEnd was reset above.
            GGlobal.UI.StartDate.Value = lDateDeb.Value
            GGlobal.UI.EndDate.Value = lDateEnd.Value
        End If


        ' The status bar and cursor are restored whether or not Make succeeded.
        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default

        ' A failure is reported from the accounting module's current error.
        If Not lOK Then
            GUI.GErrorMessage.Display(UpgradeSupport.GAccountGAGlobal_definst.GA.Error, True)
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' A new model first needs a code and label from frmNewModel, and a cancel (cal True) aborts
    ''' the save; an existing model is saved directly.
    ''' </summary>
    Private Sub CmdSave_Click( _
                ByVal eventSender As System.Object, _
                ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
        Dim frmNmodel As New frmNewModel

        If Create = True Then
            frmNmodel.Report = Report
            frmNmodel.RType = EReportType.ERTRecycledKeycardBook
            frmNmodel.ShowDialog()

            If frmNmodel.cal = True Then
                Exit Sub
            End If
        End If

        Call SaveData()
    End Sub

    ''' <summary>
    ''' Save As always opens frmNewModel on the current Report; unless it is cancelled, its Create
    ''' flag decides whether SaveData inserts or updates.
    ''' </summary>
    Private Sub CmdSaveTo_Click( _
                ByVal eventSender As System.Object, _
                ByVal eventArgs As System.EventArgs) Handles CmdSaveTo.Click
        Dim frmNmodel As New frmNewModel

        frmNmodel.Report = Report

        frmNmodel.RType = EReportType.ERTRecycledKeycardBook
        frmNmodel.ShowDialog()

        If frmNmodel.cal = False Then
            Create = frmNmodel.Create
            Call SaveData()
        End If

    End Sub

    ''' <summary>
    ''' On every activation, focus goes to the start date and HandleShowReport receives a handler
    ''' that clicks the Report button.
    ''' </summary>
    Private Sub mdiRecycledKeycardBook_Activated( _
                ByVal eventSender As System.Object, _
                ByVal eventArgs As System.EventArgs) Handles MyBase.Activated

        mskDateDeb.Focus()

        HandleShowReport(New GUI.GLaunch.LaunchEventHandler(AddressOf cmdReport.PerformClick), Nothing)

    End Sub

    ''' <summary>
    ''' The current counter value becomes the key; for example, counter 7 gives key "7" once Trim
    ''' strips the leading space that Str adds. The counter is then incremented so the next form
    ''' gets a different key.
    ''' </summary>
    Private Sub Form_Initialize_Renamed()
        'simple form management
        MDIKey = Trim(Str(GGlobal.mdiMainForm.MDIKey))
        GGlobal.mdiMainForm.MDIs.Add( _
            Me, _
            MDIKey)

        GGlobal.mdiMainForm.MDIKey = GGlobal.mdiMainForm.MDIKey + 1
    End Sub

    ''' <summary>
    ''' Captions, grid value items and both lists are prepared before LoadList binds X; for an
    ''' existing model the stored calendar and group levels then overwrite the defaults.
    ''' </summary>
    Private Sub mdiRecycledKeycardBook_Load( _
                ByVal eventSender As System.Object, _
                ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor

        GGlobal.mdiMainForm.CenterMDI(Me)

        ' The period starts from the session dates shared with other report forms.
        mskDateDeb.Text = GGlobal.UI.StartDate.DateFormatString()
        mskDateEnd.Text = GGlobal.UI.EndDate.DateFormatString()

        ' RCode and RLabel identify the model to open and seed Report before it is loaded.
        Report.Code.Value = Trim(RCode.Value)
        Report.Label.Value = Trim(RLabel.Value)

        Call LoadMessage()

        Call InitList()

        Call LoadGcmbCalendar()

        Call LoadGRPList()
        Call LoadList()


        ' For an existing model, FindReport fills Report, whose calendar and group levels replace
        ' the list defaults.
        If Create = False Then
            GGlobal.MGUIAccount.FindReport(GGlobal.UI.company.Code, EReportType.ERTRecycledKeycardBook, RCode, Report)

            GcmbCalendar.BoundText = Report.CalendarCode.Value
            lstGrp1.BoundText = CType(Report.CumulType, Short)
            lstGrp2.BoundText = CType(Report.CumulType2, Short)
            lstGrp3.BoundText = CType(Report.CumulType3, Short)

            ' The caption gets the model code appended, as "title - code".
            Text = Text & " - " & Report.Code.Value

        End If

        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Registers the choices for the grid's criterion column (five criteria) and its equality
    ''' column (equal or not equal); Translate makes the grid show the message text instead of the
    ''' stored enum value.
    ''' </summary>
    Private Sub InitList()

        With List.Columns(0).ValueItems
            Dim value As C1.Win.C1TrueDBGrid.ValueItem

            value = New C1.Win.C1TrueDBGrid.ValueItem()
            value.Value = EReportCriteria.ERCUser
            value.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 1)
            .Values.Add(value)

            value = New C1.Win.C1TrueDBGrid.ValueItem()
            value.Value = EReportCriteria.ERCRecycledDate
            value.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 27)
            .Values.Add(value)

            value = New C1.Win.C1TrueDBGrid.ValueItem()
            value.Value = EReportCriteria.ERCSerialNumber
            value.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 28)
            .Values.Add(value)

            value = New C1.Win.C1TrueDBGrid.ValueItem()
            value.Value = EReportCriteria.ERCCashDesk
            value.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 3)
            .Values.Add(value)

            value = New C1.Win.C1TrueDBGrid.ValueItem()
            value.Value = EReportCriteria.ERCCashDeskModel
            value.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADReportCriteria, 2)
            .Values.Add(value)

            .Translate = True
        End With

        With List.Columns(1).ValueItems
            Dim value As C1.Win.C1TrueDBGrid.ValueItem

            value = New C1.Win.C1TrueDBGrid.ValueItem()
            value.Value = EEgalCriteria.EEgal
            value.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, 0)
            .Values.Add(value)

            value = New C1.Win.C1TrueDBGrid.ValueItem()
            value.Value = EEgalCriteria.ENoEgal
            value.DisplayValue = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADEgalCriteria, 1)
            .Values.Add(value)

            .Translate = True
        End With

    End Sub

    ''' <summary>
    ''' Each group list reads its entries from the recycled keycard criteria domain in the current
    ''' language and starts on code 9.
    ''' </summary>
    Private Sub LoadGRPList()

        lstGrp1.DatabaseName = GGlobal.UI.MDataBaseName
        lstGrp1.Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
        lstGrp1.Domain = CStr(EUIAccountDomain.EUIADRecycledKeycardCriteria)
        lstGrp1.BoundText = CStr(9)

        lstGrp2.DatabaseName = GGlobal.UI.MDataBaseName
        lstGrp2.Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
        lstGrp2.Domain = CStr(EUIAccountDomain.EUIADRecycledKeycardCriteria)
        lstGrp2.BoundText = CStr(9)

        lstGrp3.DatabaseName = GGlobal.UI.MDataBaseName
        lstGrp3.Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
        lstGrp3.Domain = CStr(EUIAccountDomain.EUIADRecycledKeycardCriteria)
        lstGrp3.BoundText = CStr(9)

    End Sub

    ''' <summary>
    ''' Fills the calendar combo with the current company's reporting calendars; the bound value is
    ''' the trimmed code and the shown text is the code followed by the label.
    ''' </summary>
    Private Sub LoadGcmbCalendar()
        Dim SQLQuery As String

        SQLQuery = "SELECT ltrim(rtrim(Code)) AS SCode, Code + ' ' + Label AS SLabel"
        SQLQuery = SQLQuery & " FROM Calendar"
        ' VBtoSQLEgal supplies the comparison and the literal for the company code.
        SQLQuery = SQLQuery & " WHERE CompanyCode" & GGlobal.UI.company.Code.VBtoSQLEgal

        SQLQuery = SQLQuery & " AND Type=" & GAccount.GAccount.GACalendarType.EReportingCalendar


        GcmbCalendar.DSN = UpgradeSupport.GDataGDGlobal_definst.GD.DSN
        GcmbCalendar.SQL = SQLQuery

        GcmbCalendar.BoundColumn = "SCode"
        GcmbCalendar.ListField = "SLabel"

    End Sub

    ''' <summary>
    ''' Unregisters with the key used at creation and closes the calendar combo's connection.
    ''' </summary>
    Private Sub mdiRecycledKeycardBook_Closed( _
                ByVal eventSender As System.Object, _
                ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        GGlobal.mdiMainForm.MDIs.Remove(MDIKey)
        GcmbCalendar.GConnectClose()
    End Sub

    ''' <summary>
    ''' Choosing or clearing a calendar switches the manual date fields on or off, so the context is
    ''' refreshed.
    ''' </summary>
    Private Sub GcmbCalendar_Change( _
                ByVal eventSender As System.Object, _
                ByVal eventArgs As System.EventArgs) Handles GcmbCalendar.Change
        Call UpdateContext()
    End Sub

    ''' <summary>
    ''' Rows with equality are drawn in blue and exclusion rows in red; the guard avoids reading X
    ''' before it holds any row.
    ''' </summary>
    Private Sub List_FetchRowStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles List.FetchRowStyle
        If X.NumberOfRows <> 0 Then
            If X.Value(e.Row, CEGAL) = EEgalCriteria.EEgal Then
                e.CellStyle.ForeColor = System.Drawing.Color.Blue
            Else
                e.CellStyle.ForeColor = System.Drawing.Color.Red
            End If
        End If
    End Sub


    ''' <summary>
    ''' A double-click opens the editor only when a row exists.
    ''' </summary>
    Private Sub List_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles List.DoubleClick
        If nbList > 0 Then cmdEdit_Click(Me, System.EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Creates empty collections, fills them from the saved model when editing, loads the company
    ''' selector, then copies every criterion into X and binds X to the grid.
    ''' </summary>
    Private Sub LoadList()
        Dim SQLQuery As String
        Dim MDMS As GBasic.GMDBResultSet = Nothing


        Companies = New GBasic.GBString()
        Companies.Value = String.Empty

        SerialNumbers = New GReport.GCollectionGCriteria()
        RecycledDates = New GReport.GCollectionGCriteria()
        RecycledDates = New GReport.GCollectionGCriteria()
        Users = New GReport.GCollectionGCriteria()
        Cashdesks = New GReport.GCollectionGCriteria()
        CashdeskModels = New GReport.GCollectionGCriteria()

        Report.RType = EReportType.ERTRecycledKeycardBook
        Report.CompanyCode.Value = UpgradeSupport.GDataGDGlobal_definst.GD.CompanyCode.Value

        If Create = False Then
            LoadReport()
        End If

        SQLQuery = " Select ltrim(rtrim(Code)) as CCode,Name"
        SQLQuery = SQLQuery + " from Company "
        SQLQuery = SQLQuery + " order by Code,Name"

        lstExp.DSN = UpgradeSupport.GDataGDGlobal_definst.GD.DSN
        lstExp.SQL = SQLQuery
        lstExp.BoundColumn = "CCode"
        lstExp.ListField = "Name"

        ' The same query runs again only to count companies; with exactly one company the selector
        ' is disabled.
        UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResult(SQLQuery, MDMS, nbrcomp)

        If nbrcomp = 1 Then
            lstExp.GEnabled = False
        End If

        ' A new model uses the current company, and an existing one uses the company stored in its
        ' criteria.
        If Create = True Then
            lstExp.BoundText = GGlobal.UI.company.Code.Value
        Else
            lstExp.BoundText = Companies.Value
        End If
        nbList = 0

        ' X is sized for all loaded criteria; for example, 2 users and 1 cash desk give rows 0..2.
        ' nbList is then reset to 0 before the five LoadCriteria calls, and the button states
        ' below read it afterwards.
        nbList = Users.Count + SerialNumbers.Count + RecycledDates.Count + Cashdesks.Count + CashdeskModels.Count
        X.Redim(0, nbList - 1, 0, 3)
        nbList = 0
        GGlobal.LoadCriteria(X, nbList, EReportCriteria.ERCUser, Users)

        GGlobal.LoadCriteria(X, nbList, EReportCriteria.ERCCashDeskModel, CashdeskModels)
        GGlobal.LoadCriteria(X, nbList, EReportCriteria.ERCCashDesk, Cashdesks)
        GGlobal.LoadCriteria(X, nbList, EReportCriteria.ERCSerialNumber, SerialNumbers)
        GGlobal.LoadCriteria(X, nbList, EReportCriteria.ERCRecycledDate, RecycledDates)

        ' Delete and Edit need at least one row.
        cmdDelete.Enabled = (nbList <> 0)
        cmdEdit.Enabled = (nbList <> 0)

        X.BindToGrid(List)

    End Sub

    ''' <summary>
    ''' Reads each criterion type of the saved model into its collection and stops at the first
    ''' failure; collections are one-based, so only the first company criterion is kept.
    ''' </summary>
    Private Sub LoadReport()

        Dim lOK As Boolean = True
        Dim ReportCriteria As GReport.GCollectionGCriteria


        If lOK Then

            ReportCriteria = New GReport.GCollectionGCriteria

            lOK = Report.LoadCriteria(EReportCriteria.ERCCompany, ReportCriteria)

            If lOK AndAlso ReportCriteria.Count <> 0 Then
                Companies.Value = ReportCriteria.Item(1).Value.Value
            End If
        End If

        If lOK Then
            lOK = Report.LoadCriteria(EReportCriteria.ERCSerialNumber, SerialNumbers)
        End If

        If lOK Then
            lOK = Report.LoadCriteria(EReportCriteria.ERCUser, Users)
        End If

        If lOK Then
            lOK = Report.LoadCriteria(EReportCriteria.ERCRecycledDate, RecycledDates)
        End If

        If lOK Then
            lOK = Report.LoadCriteria(EReportCriteria.ERCCashDesk, Cashdesks)
        End If

        If lOK Then
            lOK = Report.LoadCriteria(EReportCriteria.ERCCashDeskModel, CashdeskModels)
        End If

    End Sub

    ''' <summary>
    ''' Writes the model in a single transaction. For an existing model the old criteria are
    ''' deleted, the header is inserted or updated, and every criterion is added as a link.
    ''' EndTransaction receives the overall success flag.
    ''' </summary>
    Private Sub SaveData()

        Dim lOK As Boolean
        lOK = True

        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor

        ' The collections are rebuilt from X and lstExp first, because the saved links come from
        ' them.
        Call InitCollections()

        GGlobal.MDB.BeginTransaction()

        ' Old criteria of an existing model are removed before the new set is written, so the
        ' stored set matches the grid.
        If Not Create Then
            lOK = Report.DeleteAllCriteria(False)
        End If

        If lOK Then

            ' The three grouping levels and the calendar code are copied from the lists into the
            ' model header.
            Report.CumulType = CShort(lstGrp1.BoundText)

            Report.CumulType2 = CShort(lstGrp2.BoundText)
            Report.CumulType3 = CShort(lstGrp3.BoundText)


            Report.CalendarCode.Value = GcmbCalendar.BoundText

            If Create = True Then
                lOK = Report.AddNew(False)
            Else
                lOK = Report.Update(False)
            End If

        End If

        ' The company is stored as one equality criterion, and only when a company is chosen.
        If lOK AndAlso Companies.Value <> String.Empty Then

            Dim lCrit As New GReport.GCriteria
            lCrit.Egality.Value = True
            lCrit.Value.Value = Companies.Value

            lOK = Report.AddLinkCriteria(EReportCriteria.ERCCompany, lCrit, ECriteriaType.ECTGeneral, False)

        End If

        Dim i As Short


        ' Each loop stops at its first failed insert, and the loops after it are skipped because
        ' lOK is then False.
        If lOK AndAlso Not SerialNumbers Is Nothing Then
            For i = 1 To SerialNumbers.Count
                lOK = Report.AddLinkCriteria(EReportCriteria.ERCSerialNumber, SerialNumbers.Item(i), ECriteriaType.ECTGeneral, False)

                If Not lOK Then
                    Exit For
                End If
            Next i
        End If

        If lOK AndAlso Not Users Is Nothing Then
            For i = 1 To Users.Count
                lOK = Report.AddLinkCriteria(EReportCriteria.ERCUser, Users.Item(i), ECriteriaType.ECTGeneral, False)

                If Not lOK Then
                    Exit For
                End If
            Next i
        End If

        If lOK AndAlso Not Cashdesks Is Nothing Then
            For i = 1 To Cashdesks.Count
                lOK = Report.AddLinkCriteria(EReportCriteria.ERCCashDesk, Cashdesks.Item(i), ECriteriaType.ECTGeneral, False)

                If Not lOK Then
                    Exit For
                End If
            Next i
        End If

        If lOK AndAlso Not RecycledDates Is Nothing Then
            For i = 1 To RecycledDates.Count
                lOK = Report.AddLinkCriteria(EReportCriteria.ERCRecycledDate, RecycledDates.Item(i), ECriteriaType.ECTGeneral, False)

                If Not lOK Then
                    Exit For
                End If
            Next i
        End If

        If lOK AndAlso Not CashdeskModels Is Nothing Then
            For i = 1 To CashdeskModels.Count
                lOK = Report.AddLinkCriteria(EReportCriteria.ERCCashDeskModel, CashdeskModels.Item(i), ECriteriaType.ECTGeneral, False)

                If Not lOK Then
                    Exit For
                End If
            Next i
        End If

        ' One call closes the transaction for all the writes above, with lOK as the outcome.
        GGlobal.MDB.EndTransaction(lOK)

        ' The masked texts, when both hold a valid date, are stored as the session period.
        If IsDate(mskDateDeb.Text) And IsDate(mskDateEnd.Text) Then
            GGlobal.UI.StartDate.Value = CDate(mskDateDeb.Text)
            GGlobal.UI.EndDate.Value = CDate(mskDateEnd.Text)
        End If

        GGlobal.mdiMainForm.Cursor = System.Windows.Forms.Cursors.Default

        ' On failure Create keeps its value, so a later save takes the same insert or update path.
        If Not lOK Then
            GUI.GErrorMessage.Display(UpgradeSupport.GAccountGAGlobal_definst.GA.Error, True)
            Exit Sub
        End If

        ' After a successful save the model exists, so later saves update it and the caption shows
        ' its code.
        Create = False

        Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIAdRecycledKeycardBook, ELabel.ETitle) & " - " & Report.Code.Value
    End Sub

    Private Sub mskDateDeb_Change( _
                ByVal eventSender As System.Object, _
                ByVal eventArgs As System.EventArgs) Handles mskDateDeb.Change
        Call UpdateContext()
    End Sub

    Private Sub mskDateEnd_Change( _
            ByVal eventSender As System.Object, _
            ByVal eventArgs As System.EventArgs) Handles mskDateEnd.Change
        Call UpdateContext()
    End Sub

    ''' <summary>
    ''' Opens the period picker and copies the dates back only when it is not cancelled; setting the
    ''' texts fires their Change handlers.
    ''' </summary>
    Private Sub cmdPeriod_Click( _
                ByVal eventSender As System.Object, _
                ByVal eventArgs As System.EventArgs) Handles cmdPeriod.Click

        Dim lDateDeb As New GBasic.GBDate
        Dim lDateEnd As New GBasic.GBDate
        Dim lCancel As GBasic.GBBoolean = New GBasic.GBBoolean()

        UpgradeSupport.GUIGeskiGUIGlobal_definst.GUG.ShowPeriod(lDateDeb, lDateEnd, lCancel)

        If Not lCancel.Value Then
            mskDateDeb.Text = lDateDeb.DateFormatString
            mskDateEnd.Text = lDateEnd.DateFormatString
        End If
    End Sub

    ''' <summary>
    ''' Manual dates and the period button work only when no calendar is chosen. Report is enabled
    ''' when IsPeriodFieldValid accepts both date texts, and Edit needs at least one row.
    ''' </summary>
    Private Sub UpdateContext()
        mskDateDeb.GEnabled = (GcmbCalendar.BoundText = String.Empty)
        mskDateEnd.GEnabled = (GcmbCalendar.BoundText = String.Empty)

        cmdPeriod.Enabled = (GcmbCalendar.BoundText = String.Empty)

        cmdReport.Enabled = UpgradeSupport.GUIGUIGlobal_definst.GU.IsPeriodFieldValid(mskDateDeb.Text, mskDateEnd.Text, lblDeb, lblEnd)

        cmdEdit.Enabled = nbList > 0
    End Sub

    ''' <summary>
    ''' Rebuilds every collection and descriptor from X. Each row with a real value is passed to
    ''' FillColCrit once for each of the five target types, together with that type's collection and
    ''' descriptor. The company comes from lstExp, and CheckColCrit then runs on each collection
    ''' with its descriptor.
    ''' </summary>
    Private Sub InitCollections()

        Users = Nothing
        SerialNumbers = Nothing
        RecycledDates = Nothing
        Cashdesks = Nothing
        CashdeskModels = Nothing
        Companies.Value = String.Empty

        Users = New GReport.GCollectionGCriteria
        SerialNumbers = New GReport.GCollectionGCriteria
        RecycledDates = New GReport.GCollectionGCriteria
        Cashdesks = New GReport.GCollectionGCriteria
        CashdeskModels = New GReport.GCollectionGCriteria

        SCompanies = String.Empty
        SSerialNumbers = String.Empty
        SRecycledDates = String.Empty
        SUsers = String.Empty
        SCashdesks = String.Empty
        SCashdeskModels = String.Empty


        ' take the contain of the actual cell
        List.UpdateData()

        Dim i As Short


        For i = 0 To CShort(nbList - 1)
            ' A blank value or "*" stands for any value, so that row adds no filter; for example,
            ' a user row holding "*" leaves Users without it.
            If Not (Trim(X.Value(i, CVALUE)) = String.Empty Or Trim(X.Value(i, CVALUE)) = "*") Then

                ' Step 1 : for the User list

                Call GGlobal.FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), _
                                    CType(X.Value(i, CEGAL), EEgalCriteria), _
                                    X.Value(i, CVALUE), X.Value(i, CNAME), _
                                    EReportCriteria.ERCUser, Users, SUsers, False)


                ' Step 2 : for the CashDesk Models list

                Call GGlobal.FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), _
                                        CType(X.Value(i, CEGAL), EEgalCriteria), _
                                        X.Value(i, CVALUE), X.Value(i, CNAME), _
                                        EReportCriteria.ERCCashDeskModel, CashdeskModels, SCashdeskModels, False)

                ' Step 3 : for Serial Number list

                Call GGlobal.FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), _
                                        CType(X.Value(i, CEGAL), EEgalCriteria), _
                                        X.Value(i, CVALUE), X.Value(i, CNAME), _
                                        EReportCriteria.ERCSerialNumber, SerialNumbers, SSerialNumbers, False)

                ' Step 4 : for Recycled Date list

                Call GGlobal.FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), _
                                        CType(X.Value(i, CEGAL), EEgalCriteria), _
                                        X.Value(i, CVALUE), X.Value(i, CNAME), _
                                        EReportCriteria.ERCRecycledDate, RecycledDates, SRecycledDates, False)

                ' Step 5 : for Cash Desk list

                Call GGlobal.FillColCrit(CType(X.Value(i, CCRIT), EReportCriteria), _
                                        CType(X.Value(i, CEGAL), EEgalCriteria), _
                                        X.Value(i, CVALUE), X.Value(i, CNAME), _
                                        EReportCriteria.ERCCashDesk, Cashdesks, SCashdesks, False)
            End If

        Next i

        ' for the exploitant
        SCompanies = SCompanies & lstExp.defText
        ' Companies was cleared above and now takes the company code chosen in lstExp.
        Companies.Value = lstExp.BoundText


        ' Check if an evenement has been selected for the collections

        Call GGlobal.CheckColCrit(SerialNumbers, SSerialNumbers)

        Call GGlobal.CheckColCrit(RecycledDates, SRecycledDates)
        Call GGlobal.CheckColCrit(Users, SUsers)

        Call GGlobal.CheckColCrit(Cashdesks, SCashdesks)

        Call GGlobal.CheckColCrit(CashdeskModels, SCashdeskModels)

    End Sub

    ''' <summary>
    ''' Copies the current row into a criterion and opens frmCriteria; the edited fields are written
    ''' back to the same row only when lCrit.Label.Value is true after the dialog.
    ''' </summary>
    Private Sub cmdEdit_Click( _
            ByVal eventSender As System.Object, _
            ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click

        Dim lvalue As Short

        ' Bookmark indexes X directly, as in Delete.
        lvalue = CShort(List.Bookmark)

        Dim lCrit As New GReport.GCriteria
        lCrit.Criteria.Value = X.Value(CInt(lvalue), CCRIT)
        lCrit.Value.Value = X.Value(CInt(lvalue), CVALUE)
        ' The stored EEgalCriteria value is turned back into the Boolean the dialog works with.
        lCrit.Egality.Value = (X.Value(CInt(lvalue), CEGAL) = EEgalCriteria.EEgal)
        lCrit.Name.Value = X.Value(CInt(lvalue), CNAME)

        Dim frm As New frmCriteria

        frm.Init(lCrit, List.Columns(0).ValueItems)
        frm.ShowDialog()

        If lCrit.Label.Value Then

            ' After the write-back, List.Refresh reapplies FetchRowStyle, so a changed equality
            ' also changes the row colour.
            X.Value(CInt(lvalue), CCRIT) = CLng(lCrit.Criteria.Value)
            X.Value(CInt(lvalue), CEGAL) = CLng(VB.IIf(lCrit.Egality.Value, EEgalCriteria.EEgal, EEgalCriteria.ENoEgal))
            X.Value(CInt(lvalue), CVALUE) = lCrit.Value.Value
            X.Value(CInt(lvalue), CNAME) = lCrit.Name.Value

            'change the style of the line if the comparizon is Egal or different
            List.Refresh()

        End If
    End Sub

End Class
