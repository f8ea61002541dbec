' Hosts the menu bar and toolbar of the account application. Load localizes every label, sets the
' title and status bar, seeds CurRows with one empty key per list domain, and enables or hides
' menu entries from cashier and company rights. "New" handlers call GetMDIOpenAsNew to find an
' open window of the same type whose RCode is empty: if one exists it is restored and focused,
' otherwise a new child is created and shown. Popup handlers call CountModels against the Report
' table so each model entry is enabled only when that report type has models. Closing asks for
' confirmation unless the dongle timer forced it, and Closed saves the session and disconnects the
' cashier.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports System.IO
Imports System.Drawing

Imports GUIGeski.GUIGlobal
Imports GBasic.GGBasic
Imports GBasicCS.GBasicCSGlobal
Imports GData.GDGlobal
Imports GPLApplication.GPLApplicationGlobal


Friend Class frmAccount
    Inherits System.Windows.Forms.Form

	''' <summary>
	''' This form reads the collection in three places. CloseAll iterates it, the Window popup tests
	''' its count, and the dongle timer compares that count to 1. Nothing in this file adds to it.
	''' GetMDIOpenAsNew scans mdiMainForm.MDIs instead, so the two lists must be kept in mind
	''' separately when changing window handling.
	''' </summary>
	Public MDIs As New Collection
	Public MDIKey As Integer
	''' <summary>
	''' Public value that several "new" handlers assign before they decide whether to reuse a
	''' window, so it changes even when an existing window is only refocused. Handlers that never
	''' assign it (payment, cancel, term book, term payment, free, start cash) leave the previous
	''' value in place. Some values are shared: 12 by every card book entry, 8 by crowds and ski
	''' books, and 35 by both DTA entries.
	''' </summary>
	Public Choice As Short
	''' <summary>
	''' Created in Load around the StatBar control. It stays Nothing until Load has run, and
	''' mnuTest_Click passes it to the report tests and then sets it back to the ready state.
	''' </summary>
	Public MyStatusBar As GUI.GStatusBar

    ''' <summary>The panels of the main window's status bar, as MyStatusBar.State numbers them.</summary>
    Public Class hWndMain
        ''' <summary>
        ''' The only panel is numbered 1, the value MyStatusBar.State uses for the first panel.
        ''' </summary>
        Public Enum StatusPanel
            StatusPanelPanel1 = 1
        End Enum
    End Class
    ''' <summary>
    ''' Load binds this helper to the form through Frm before calling Title on it, so the title is
    ''' set on this window.
    ''' </summary>
    Public MyForm As New GUI.GForm

    ''' <summary>
    ''' InitializeComponent only builds the controls. Menu texts, rights and the status bar are
    ''' filled in later by the Load handler, so before Load every menu shows its designer text and
    ''' every item is enabled.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    '---------------------------------------------------------------
    ' Libellés du menu
    '---------------------------------------------------------------
    Private Enum ELabel
        ''' <summary>
        ''' Each value is a text index passed to FindMessage(EUIAccountDomain.EUIADAccount, ...) in LoadMessage. The number must
        ''' match message list EUIADAccount, not the position in this enum. 54 is not used.
        ''' </summary>
        EmnuAccount = 0
        ''' <summary>
        ''' LoadMessage passes each value as the message index. Renumbering a member therefore
        ''' changes which text a menu gets without any compile error.
        ''' </summary>
        EmnuLoading = 1
        EmnuClose = 2
        EmnuExit = 3
        EmnuReport = 4
        EmnuHelp = 5
        EmnuCertification = 6
        EmnuNew = 7
        EmnuModel = 8
        EmnuSaleBook = 9
        EmnutermBook = 10
        EmnutermPayment = 11
        EmnuPayment = 12
        '---------------------------------------------------------------
        ' Libellés des boutons toolbar
        '---------------------------------------------------------------
        ETTLoadUnLoad = 13
        ''' <summary>
        ''' From this point, toolbar tooltip indices (ETT) and menu indices (Emnu) are interleaved.
        ''' For example, 38 and 39 are tooltips between menu labels 37 and 40, so the prefix, not
        ''' the number range, tells which kind of control uses a value.
        ''' </summary>
        ETTSaleBook = 14
        ETTTermBook = 15
        ETTPaymentType = 16
        Emnucancel = 17
        EmnuWindow = 18
        EmnuStatReport = 19
        EmnuWindowCascade = 20
        EmnuWindowCloseAll = 21
        Emnuconfig = 22
        EmnuAbout = 23
        EmnuFree = 24
        EmnuMoreInfoBook = 25
        EmnuRefUnitBook = 26
        EmnuHelpSom = 27
        EmnuStockReport = 28
        EmnuStockStateBook = 29
        EmnuStockControlBook = 30
        EmnuSkiBook = 31
        ''' <summary>
        ''' VB names are case-insensitive, so the lowercase prefix here and on Emnucancel and
        ''' Emnuconfig does not matter to callers such as LoadMessage.
        ''' </summary>
        emnuCard = 32
        EmnuTempo = 33
        EmnuTempoDoublon = 34
        EmnuCMQ = 35
        EmnuClub = 36
        EmnuStart = 37
        ETTUpdateMoreInfo = 38
        ETTMoreInfoBook = 39
        EmnuCheckData = 40
        EmnuCheckTicketNumber = 41
        EmnuMIPaymentBook = 42
        EmnuStockGlobal = 43
        EmnuStockModel = 44
        EmnuStockDesk = 45
        EmnuStockOnDesk = 46
        EmnuSendOnDesk = 47
        EmnuPrintedOnDesk = 48
        EmnuVATBook = 49
        EmnuSaleCancel = 50
        EmnuUpdateMoreInfo = 51
        EmnuAction = 52
        EmnuCrowdsBook = 53
        ''' <summary>
        ''' Numbering resumes here after the gap the enum's note mentions. Each later member must
        ''' still equal its index in message list EUIADAccount.
        ''' </summary>
        EmnuHobbies = 55
        EmnuRecycledKeycard = 56
        EmnuAnomalies = 57
        EmnuDTACheck = 58 'This needs to be set here if program we want to add the menu 
        ' otherwise we get an error 'index out of boundaries'
        EmnuSupressMoreInfo = 59
    End Enum


#Region "Menu HandlersAccount"
    
    '---------------------------------------------------------------
    ' Centrage des Fenêtres filles par rapport à la Master
    '---------------------------------------------------------------
    Public Sub CenterMDI(ByRef M As System.Windows.Forms.Form)
        ' The "/" operator yields a Double, which Option Strict Off rounds into the Integer
        ' position with banker's rounding. With a client area 1000 wide and a child 301 wide,
        ' (1000-301)/2 = 349.5 gives Left 350. A child wider than the client area gets a negative
        ' Left and overhangs both edges equally.
        M.Left = (GGlobal.mdiMainForm.ClientRectangle.Width - M.Width) / 2
        M.Top = (GGlobal.mdiMainForm.ClientRectangle.Height - M.Height) / 2
    End Sub
    
    '********************************************************************************
    '********************************************************************************
    '*****************************               ************************************
    '***************************** MAIN MENU ****************************************
    '*****************************               ************************************
    '********************************************************************************
    '********************************************************************************
    
    Public Sub mnuActionNew_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuActionNew.Popup
        ' Routes the Popup event to the Click handler, so opening this entry as a submenu and
        ' clicking it both run the same window lookup and creation.
        mnuActionNew_Click(eventSender, eventArgs)
    End Sub
    
    
    ''' <summary>
    ''' Opens a new card book for action cards. It follows the pattern that the other "new" handlers
    ''' repeat: wait cursor, look for a reusable open window, focus it if found, otherwise build a
    ''' child with Create set and show it.
    ''' </summary>
    Public Sub mnuActionNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuActionNew.Click
        Dim Form As GGlobal.AbstractMDIForm
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        ' GetMDIOpenAsNew matches on the form type alone, not on CardType. An open card book with
        ' an empty RCode that was started for club, marketing or hobbies cards is therefore
        ' focused here instead of opening an action card book.
        Form = GetMDIOpenAsNew(GetType(mdiCardBook))
        Choice = 12
        ' The cursor is reset inside this branch because the early Return skips the reset at the
        ' end of the method.
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            ' Setting Normal restores a minimized or maximized child before Focus brings it
            ' forward.
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
            Return
        End If
        ' Create and CardType are set before Show, because Show raises the child's Load event. Any
        ' property the child reads while loading must already be in place.
        Dim Child As New mdiCardBook
        Child.Create = True
        Child.CardType = GCardBook.ECBCardTypeConst.ECBCTActions
        Child.Show()
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    
    Public Sub mnuAnomaliesModel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAnomaliesModel.Click
        ' This entry opens the list of anomaly report models. mnuControl_Popup enables it only
        ' when CountModels finds at least one ERTAnomaliesBook model for the company.
        Dim Form As New frmAnomaliesBookList()
        GGlobal.ShowForm(Form)
    End Sub
    
    Public Sub mnuAnomaliesNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAnomaliesNew.Click
        Dim Form As GGlobal.AbstractMDIForm
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        ' The lookup returns a reusable anomalies book only if one of that exact type is open with
        ' an empty RCode. Otherwise a fresh window is built below.
        Form = GetMDIOpenAsNew(GetType(mdiAnomaliesBook))
        Choice = 34
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
            Exit Sub
        End If
        ' Create is set before Show so the new child's Load sees it. The wait cursor stays on
        ' while the child is shown and is cleared afterwards.
        Dim Child As New mdiAnomaliesBook
        Child.Create = True
        Child.Show()
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    
    ''' <summary>
    ''' Runs at every opening of the control menu, so each model entry reflects the Report table at
    ''' that moment rather than at startup.
    ''' </summary>
    Public Sub mnuControl_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuControl.Popup
        Dim Count As Integer
        ' Count is filled by reference. If the company has 3 start book models, Count is 3 and the
        ' entry is enabled; with 0 it is disabled. If the query fails, the If is skipped and the
        ' entry keeps its previous Enabled state.
        If CountModels(GDeclaration.EReportType.ERTStartBook, Count) Then
            mnuStartCashModel.Enabled = Count > 0
        End If
        If CountModels(GDeclaration.EReportType.ERTAnomaliesBook, Count) Then
            mnuAnomaliesModel.Enabled = Count > 0
        End If

        ' Count is reused across the calls. Each successful CountModels overwrites it before it is
        ' read, so a stale value from the previous type is never tested.
        If CountModels(GDeclaration.EReportType.ERTRecycledKeycardBook, Count) Then
            mnuRecycledKeycardModel.Enabled = Count > 0
        End If
        If CountModels(GDeclaration.EReportType.ERTSaleCancel, Count) Then
            mnuModelSaleCancel.Enabled = Count > 0
        End If
        ' Si pas en mode complet on masque certains éléments
        Dim NotNewCashDesk As Boolean = Not GBasic.GGBasic.IsNewCashDesk
        ' NotNewCashDesk holds the negation of IsNewCashDesk, so the stock entries and the separators
        ' beside them are shown only when IsNewCashDesk is False. The cash float item is hidden in
        ' every case. This runs on each opening of the menu, so the state always follows the
        ' current flag.
        mnuStockReport.Visible = NotNewCashDesk
        mnuStartCashList.Visible = False
        mnuCheckS1.Visible = NotNewCashDesk
        mnuSep.Visible = NotNewCashDesk
    End Sub
    
    
    ''' <summary>
    ''' Unlike the handlers that return early, this one uses If/Else, so a single cursor reset at
    ''' the end covers both the reuse and the create paths.
    ''' </summary>
    Public Sub mnuCrowdsBookNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuCrowdsBookNew.Click
        Dim Form As GGlobal.AbstractMDIForm
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Form = GetMDIOpenAsNew(GetType(mdiCrowdsBook))
        Choice = 8
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
        Else
            ' Create is set before Show so the child's Load sees that a new book is wanted.
            Dim Child As New mdiCrowdsBook
            Child.Create = True
            Child.Show()
        End If
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    
    ''' <summary>
    ''' Load disables this entry when IsPaperCDStock finds no paper flagged for cash desk stock in
    ''' the company.
    ''' </summary>
    Public Sub mnuDeskStockState_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDeskStockState.Click
        ' ShowDialog makes the dialog modal: the menu window is blocked until it closes, and no
        ' reuse lookup is needed because only one can be open at a time from here.
        Dim Form As GUIAccount.frmDeskStockState : Form = New GUIAccount.frmDeskStockState
        Form.ShowDialog()
    End Sub
    
    
    ''' <summary>
    ''' Global stock state is opened modally. Unlike the desk entries, no rights or stock checks in
    ''' Load affect it.
    ''' </summary>
    Public Sub mnuGlobalStockState_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuGlobalStockState.Click
        Dim Form As GUIAccount.frmStockState : Form = New GUIAccount.frmStockState
        Form.ShowDialog()
    End Sub
    
    ''' <summary>
    ''' Identical to the action card handler except for CardType. Because the lookup ignores card
    ''' type, any open card book with an empty RCode is focused in place of a hobbies one.
    ''' </summary>
    Public Sub mnuHobbiesNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuHobbiesNew.Click
        Dim Form As GGlobal.AbstractMDIForm
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Form = GetMDIOpenAsNew(GetType(mdiCardBook))
        Choice = 12
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
            Return
        End If
        Dim Child As New mdiCardBook
        Child.Create = True
        ' CardType selects the card family the new book works on. It is set before Show for the
        ' same reason as Create.
        Child.CardType = GCardBook.ECBCardTypeConst.ECBCTHobbies
        Child.Show()
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    
    Public Sub mnuModelAction_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuModelAction.Click
        ' ReportType and CardType are set as a matching pair: ERTCardBookAction with ECBCTActions.
        ' mnuCard_Popup counts ERTCardBookAction to decide whether this entry is enabled.
        Dim Form As New frmCardBookList
        Form.ReportType = GDeclaration.EReportType.ERTCardBookAction
        Form.CardType = GCardBook.ECBCardTypeConst.ECBCTActions
        GGlobal.ShowForm(Form)
    End Sub
    
    Public Sub mnuModelHobbies_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuModelHobbies.Click
        ' The pair here is ERTBookHobbies with ECBCTHobbies. The same report type is counted in
        ' mnuCard_Popup to enable the entry.
        Dim Form As New frmCardBookList
        Form.ReportType = GDeclaration.EReportType.ERTBookHobbies
        Form.CardType = GCardBook.ECBCardTypeConst.ECBCTHobbies
        GGlobal.ShowForm(Form)
    End Sub
    
    Public Sub mnuRecycledKeycardModel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuRecycledKeycardModel.Click
        ' Enabled by mnuControl_Popup from the count of ERTRecycledKeycardBook models.
        Dim Form As New frmRecyledKeycardBookList
        GGlobal.ShowForm(Form)
    End Sub
    
    Public Sub mnuModelSaleCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuModelSaleCancel.Click
        ' Enabled by mnuControl_Popup from the count of ERTSaleCancel models.
        Dim Form As New frmSaleCancelList
        GGlobal.ShowForm(Form)
    End Sub
    
    Public Sub mnuModelStockState_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuModelStockState.Click
        ' Modal dialog. It is not governed by the IsPaperCDStock check that Load applies to the
        ' desk stock and send-on-desk entries.
        Dim Form As GUIAccount.frmModelStockState : Form = New GUIAccount.frmModelStockState
        Form.ShowDialog()
    End Sub
    
    Public Sub mnuModelVATBook_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuModelVATBook.Click

        ' Enabled by mnuReport_Popup from the count of ERTVATBook models.
        Dim Form As New frmVATBookList
        GGlobal.ShowForm(Form)
    End Sub
    
    Public Sub mnuPrintedOnDesk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPrintedOnDesk.Click
        ' Opened modally. Load applies no stock or rights check to this entry, so it stays enabled
        ' whatever IsPaperCDStock returns.
        Dim Form As GUIAccount.frmPrintedOnDesk : Form = New GUIAccount.frmPrintedOnDesk
        Form.ShowDialog()
    End Sub
    
    ''' <summary>
    ''' Opens a new recycled keycard book, or refocuses one whose RCode is still empty.
    ''' </summary>
    Public Sub mnuRecycledKeycardNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuRecycledKeycardNew.Click
        Dim Form As GGlobal.AbstractMDIForm
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Form = GetMDIOpenAsNew(GetType(mdiRecycledKeycardBook))
        Choice = 33
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
            Exit Sub
        End If
        Dim Child As New mdiRecycledKeycardBook
        Child.Create = True
        ' Here the cursor is reset before Show, so the default cursor is already back while the
        ' child loads. Handlers that reset after Show keep the wait cursor during loading.
        Cursor = System.Windows.Forms.Cursors.Default
        Child.Show()
    End Sub
    
    ''' <summary>
    ''' Choice becomes 30 before the lookup result is tested, whether or not a window is reused.
    ''' </summary>
    Public Sub mnuSaleCancelNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSaleCancelNew.Click
        Dim Form As GGlobal.AbstractMDIForm
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Form = GetMDIOpenAsNew(GetType(mdiSaleCancel))
        Choice = 30
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
            Exit Sub
        End If
        Dim Child As New mdiSaleCancel
        Child.Create = True
        Cursor = System.Windows.Forms.Cursors.Default
        Child.Show()
    End Sub
    Public Sub mnuSendOnDesk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSendOnDesk.Click
        ' Modal dialog. Load disables the entry when no paper is flagged for cash desk stock.
        Dim Form As GUIAccount.frmSendOnDesk : Form = New GUIAccount.frmSendOnDesk
        Form.ShowDialog()
    End Sub

    ''' <summary>
    ''' Follows the same reuse-or-create pattern, with Choice 29.
    ''' </summary>
    Public Sub mnuVATBookNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuVATBookNew.Click
        Dim Form As GGlobal.AbstractMDIForm
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Form = GetMDIOpenAsNew(GetType(mdiVATBook))
        Choice = 29
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
            Exit Sub
        End If
        Dim Child As New mdiVATBook
        Child.Create = True
        Cursor = System.Windows.Forms.Cursors.Default
        Child.Show()
    End Sub

    ''' <summary>
    ''' Routes the Popup event to the same cascade action as Click.
    ''' </summary>
    Public Sub mnuWindowCascade_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuWindowCascade.Popup
        mnuWindowCascade_Click(eventSender, eventArgs)
    End Sub
    
    
    Public Sub mnuWindowCascade_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuWindowCascade.Click
        ' LayoutMdi arranges the MDI children of mdiMainForm, not of this form, in overlapping
        ' cascade order.
        GGlobal.mdiMainForm.LayoutMdi(MdiLayout.Cascade)
    End Sub
    
    ''' <summary>
    ''' Routes the Popup event to the Click handler, so opening this entry closes the windows as a
    ''' click would.
    ''' </summary>
    Public Sub mnuWindowCloseAll_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuWindowCloseAll.Popup
        mnuWindowCloseAll_Click(eventSender, eventArgs)
    End Sub
    
    
    Public Sub mnuWindowCloseAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuWindowCloseAll.Click
        Dim Parcour As GGlobal.AbstractMDIForm
        ' For Each converts each element of this form's MDIs collection to AbstractMDIForm. With
        ' Option Strict Off that conversion is late-bound, so an element of another type would
        ' raise an InvalidCastException at run time. Each Close runs that child's own closing
        ' logic.
        For Each Parcour In MDIs
            Parcour.Close()
        Next Parcour
    End Sub

    ''' <summary>
    ''' The order matters here. Labels must be loaded before the title and rights are applied, and
    ''' CurRows is rebuilt from scratch at each load, so its default keys always start empty.
    ''' </summary>
    Private Sub frmAccount_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        '*************************************************************************
        ' Lancer la forme MDI
        '*************************************************************************
        MyForm.Frm = Me
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        ' The icon comes from the account application entry, the same value passed to Title and
        ' ShowAbout.
        Icon = GetApplicationIcon(GPLApplication.ApplicationEnum.EApplicationAccount)
        '---------------------------------------------------------------
        ' Chargement des libellés au bon format
        '---------------------------------------------------------------
        LoadMessage()

        '---------------------------------------------------------------
        ' Titre du menu
        '---------------------------------------------------------------
        MyForm.Title(GPLApplication.ApplicationEnum.EApplicationAccount, UI.company.Name.Value, _
                     UI.Cashier.Surname.Value + " " + UI.Cashier.Name.Value, _
                     String.Empty)

        ' Reset to 0 at each load.
        MDIKey = 0
        '---------------------------------------------------------------
        ' Creation de la status bar
        '---------------------------------------------------------------
        MyStatusBar = New GUI.GStatusBar(StatBar)
        ' Only non-admin cashiers get the background picture.
        If UI.Cashier.IsAdmin = False Then
            ' On Error Resume Next keeps a missing or unreadable picture file from aborting Load;
            ' the form simply stays without a background. On Error GoTo 0 then restores normal
            ' error handling for the rest of the method.
            On Error Resume Next
            Me.BackgroundImage = Drawing.Image.FromFile(UI.PictureName)
            On Error GoTo 0
        End If
        Cursor = System.Windows.Forms.Cursors.Default
        
        ' Initialisation des objets CurRows pour gérer les sélections
        Dim DefaultRowKey As String = String.Empty
        ' CurRows is replaced with a new Collection. Any keys left from an earlier load are
        ' discarded, and the Add calls below cannot hit duplicates from a previous run.
        CurRows = New Collection
        ' Remplissage du tableau de curRows par défaut
        CurRows.Add(DefaultRowKey, Trim(Str(GDeclaration.EUIAccountDomain.EUIADSaleBookList)))
        CurRows.Add(DefaultRowKey, Trim(Str(GDeclaration.EUIAccountDomain.EUIADTermBookList)))
        CurRows.Add(DefaultRowKey, Trim(Str(GDeclaration.EUIAccountDomain.EUIADListPaymentList)))
        CurRows.Add(DefaultRowKey, Trim(Str(GDeclaration.EUIAccountDomain.EUIADTermPaymentList)))
        CurRows.Add(DefaultRowKey, Trim(Str(GDeclaration.EUIAccountDomain.EUIADCancelBookList)))
        CurRows.Add(DefaultRowKey, Trim(Str(GDeclaration.EUIAccountDomain.EUIADFreeBookList)))
        CurRows.Add(DefaultRowKey, Trim(Str(GDeclaration.EUIAccountDomain.EUIADMoreInfoBookList)))
        CurRows.Add(DefaultRowKey, Trim(Str(GDeclaration.EUIAccountDomain.EUIADRefUnitBookList)))
        CurRows.Add(DefaultRowKey, Trim(Str(GDeclaration.EUIAccountDomain.EUIADSkiBookList)))
        CurRows.Add(DefaultRowKey, Trim(Str(GDeclaration.EUIAccountDomain.EUIADStockControlBookList)))
        CurRows.Add(DefaultRowKey, Trim(Str(GDeclaration.EUIAccountDomain.EUIADTempoBookList)))
        CurRows.Add(DefaultRowKey, Trim(Str(GDeclaration.EUIAccountDomain.EUIADCardBookList)))
        CurRows.Add(DefaultRowKey, Trim(Str(GDeclaration.EUIAccountDomain.EUIADStartCashList)))
        CurRows.Add(DefaultRowKey, Trim(Str(GDeclaration.EUIAccountDomain.EUIADUpdateMoreInfo)))
        CurRows.Add(DefaultRowKey, Trim(Str(GDeclaration.EUIAccountDomain.EUIADCheckTicketNumber)))
        CurRows.Add(DefaultRowKey, Trim(Str(GDeclaration.EUIAccountDomain.EUIADMIPaymentBookList)))
        CurRows.Add(DefaultRowKey, Trim(Str(GDeclaration.EUIAccountDomain.EUIADVATBookList)))
        CurRows.Add(DefaultRowKey, Trim(Str(GDeclaration.EUIAccountDomain.EUIADSaleCancelList)))
        CurRows.Add(DefaultRowKey, Trim(Str(GDeclaration.EUIAccountDomain.EUIADCrowdsBookList)))
        CurRows.Add(DefaultRowKey, Trim(Str(GDeclaration.EUIAccountDomain.EUIADRecycledKeycardBookList)))
        CurRows.Add(DefaultRowKey, Trim(Str(GDeclaration.EUIAccountDomain.EUIADAnomaliesBookList)))
        '---------------------------------------------------------------
        ' Gestion torative des droits
        '---------------------------------------------------------------
        ' droits mnuReport_Click
        If Not UI.Cashier.Allow("SAReportAcc") Then
            ' Without SAReportAcc, the report menu and its three toolbar shortcuts are disabled
            ' together. Otherwise each button would still reach a model list through PerformClick.
            mnuReport.Enabled = False
            ToolStripButtonSaleBook.Enabled = False
            ToolStripButtonTermBook.Enabled = False
            ToolStripButtonPaymentList.Enabled = False
        End If
        ' droits mnuReportStat_Click
        If Not UI.Cashier.Allow("SAReportStat") Then
            ' Without SAReportStat, the statistics menu and its MoreInfo toolbar shortcut are
            ' disabled together.
            mnuStatReport.Enabled = False
            ToolStripButtonMoreInfoBook.Enabled = False
        Else
            ' SAUpdateMoreInfo is checked only when statistics are allowed. When they are not, the
            ' parent menu is already disabled, so the child entry is never reached.
            If Not UI.Cashier.Allow("SAUpdateMoreInfo") Then
                mnuUpdateMoreInfo.Enabled = False
            End If
        End If
        ' droits mnuCard_Click
        If Not UI.Cashier.Allow("SAReportMon") Then
            ' Without SAReportMon, the whole card menu is disabled and the company options below
            ' are not examined.
            mnuCard.Enabled = False
        Else
            ' EnableCard turns True as soon as the company allows any one of the five card
            ' families. Each family not allowed has its own submenu disabled.
            Dim EnableCard As Boolean = False
            If Not UI.company.Allow("SEPContreMarque") Then
                mnuCmq.Enabled = False
            Else
                EnableCard = True
            End If
            If Not UI.company.Allow("SEPClubCard") Then
                mnuClub.Enabled = False
            Else
                EnableCard = True
            End If
            If Not UI.company.Allow("SSkitime") Then
                mnuTempo.Enabled = False
            Else
                EnableCard = True
            End If
            If Not UI.company.Allow("SEPActionCard") Then
                mnuAction.Enabled = False
            Else
                EnableCard = True
            End If
            If Not UI.company.Allow("SEPHobbiesCard") Then
                mnuHobbies.Enabled = False
            Else
                EnableCard = True
            End If
            ' With only SEPClubCard allowed, for example, mnuClub stays enabled, the other four
            ' are disabled, and mnuCard is enabled. With none allowed, mnuCard is disabled as
            ' well.
            mnuCard.Enabled = EnableCard
        End If
        '---------------------------------------------------------------
        ' Controle integration DTA
        '---------------------------------------------------------------
        mnuDTACheck.Enabled = UI.company.Allow("SIEI") AndAlso UI.Cashier.Allow("SIEISaleGeneration")
        ' droits mnuLoading_Click
        If Not UI.Cashier.Allow("SALoadUnLoad") Then
            ' The menu entry and the toolbar button for loading are disabled together. Both call
            ' LoadingShow.
            mnuLoading.Enabled = False
            ToolStripButtonLoadUnload.Enabled = False
        End If

        '---------------------------------------------------------------
        ' Suivant la règle fiscale Française on peut ou non bénéficier 
        '---------------------------------------------------------------
        mnuCertification.Visible = GD.GDConfig.FrenchFiscalRule

        '---------------------------------------------------------------
        ' Gestion des droits sur le stock point de vente
        '---------------------------------------------------------------
        If Not IsPaperCDStock() Then
            ' IsPaperCDStock queries the Paper table. When it returns False, including when its
            ' query fails, both desk stock entries are disabled.
            mnuDeskStockState.Enabled = False
            mnuSendOnDesk.Enabled = False
        End If

        ' Controle des reports comptables possible si pas en mode transfert UI
        If UI.UserAdmin Then
            ' This runs after the SALoadUnLoad check, so the menu entry is turned back on for
            ' UserAdmin even if the cashier lacks that right. The toolbar button keeps whatever
            ' state the earlier check gave it.
            mnuLoading.Enabled = True
            mnuControl.Enabled = False
        End If

        ' The report test entry is visible only to admin cashiers.
        mnuTest.Visible = UI.Cashier.IsAdmin
    End Sub
    
    ''' <summary>
    ''' Runs for Me.Close from mnuExit and from the dongle timer, and for any other close request on
    ''' this window.
    ''' </summary>
    Private Sub frmAccount_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Cancel starts from the incoming flag, converted from Boolean to Short (True becomes -1),
        ' so a cancellation made earlier in the close is kept.
        Dim Cancel As Short = eventArgs.Cancel
        ' When the dongle timer set bUnloadBecauseDongle, no question is asked and the close
        ' proceeds.
        If bUnloadBecauseDongle = False Then
            ' Any answer other than Yes cancels the close. For example, No sets Cancel to -1,
            ' which converts back to True when assigned to eventArgs.Cancel.
            If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EQuestionYesNo) <> MsgBoxResult.Yes Then
                Cancel = True
            End If
        End If
        eventArgs.Cancel = Cancel
    End Sub
    
    ''' <summary>
    ''' Runs only after Closing let the window close. The session is saved before the cashier is
    ''' disconnected.
    ''' </summary>
    Private Sub frmAccount_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        UI.Save()
        UI.Cashier.Disconnect()
    End Sub
    
    '---------------------------------------------------------------
    ' Chargement des libellés au bon format
    '---------------------------------------------------------------
    Private Sub LoadMessage()
        ' Menu
        mnuAccount.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuAccount)
        ' Each FindMessage call looks up the text with index equal to the ELabel member's value in
        ' domain EUIADAccount. The controls already exist because InitializeComponent ran in the
        ' constructor.
        mnuLoading.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuLoading)
        mnuCertification.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuCertification)
        mnuExit.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuExit)
        mnuReport.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuReport)
        mnuStatReport.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuStatReport)
        mnuStockReport.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuStockReport)
        mnuHelp.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuHelp)
        mnuConfig.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.Emnuconfig)
        mnuCard.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.emnuCard)
        ' The control menu uses the EmnuCheckData text; it has no label of its own.
        mnuControl.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuCheckData)
        mnuSaleBook.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuSaleBook)
        mnuVATBook.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuVATBook)
        mnuTermBook.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnutermBook)
        mnuPayment.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuPayment)
        mnuTermPayment.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnutermPayment)
        mnuCancel.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.Emnucancel)
        mnuFree.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuFree)
        mnuUpdateMoreInfo.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuUpdateMoreInfo)
        mnuMoreInfoBook.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuMoreInfoBook)
        mnuRefUnitBook.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuRefUnitBook)
        mnuStockControlBook.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuStockControlBook)
        mnuStockStateBook.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuStockStateBook)
        mnuGlobalStockState.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuStockGlobal)
        mnuModelStockState.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuStockModel)
        mnuDeskStockState.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuStockDesk)
        mnuStockOnDesk.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuStockOnDesk)
        mnuSendOnDesk.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuSendOnDesk)
        mnuPrintedOnDesk.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuPrintedOnDesk)
        mnuSaleCancel.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuSaleCancel)
        mnuSkiBook.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuSkiBook)
        mnuCrowdsBook.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuCrowdsBook)
        mnuTempo.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuTempo)
        mnuTempoDoublon.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuTempoDoublon)
        mnuCmq.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuCMQ)
        mnuClub.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuClub)
        mnuAction.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuAction)
        mnuStartCashList.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuStart)
        mnuCheckTicketNumber.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuCheckTicketNumber)
        mnuMIPaymentBook.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuMIPaymentBook)
        mnuHobbies.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuHobbies)
        '---------------------------------------------------------------
        ' Nouveau
        '---------------------------------------------------------------
        mnuFreeNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuNew)
        ' Every "new" entry shares the EmnuNew text, so changing that message renames all of them
        ' at once.
        mnuCancelNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuNew)
        mnuPaymentNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuNew)
        mnuTermBookNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuNew)
        mnuSaleBookNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuNew)
        mnuTermPaymentNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuNew)
        mnuMoreInfoBookNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuNew)
        mnuRefUnitBookNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuNew)
        mnuStockControlNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuNew)
        mnuSkiBookNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuNew)
        mnuTempoNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuNew)
        mnuCmqNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuNew)
        mnuClubNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuNew)
        mnuActionNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuNew)
        mnuStartCashNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuNew)
        mnuMIPaymentBookNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuNew)
        mnuSaleCancelNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuNew)
        mnuCrowdsBookNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuNew)
        mnuHobbiesNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuNew)
        '---------------------------------------------------------------
        ' A partir d'un modèle
        '---------------------------------------------------------------
        mnuModelSaleBook.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuModel) & " ..."
        ' The model entries get " ..." appended to the EmnuModel text. The recycled keycard and
        ' anomalies model entries further down get the EmnuModel text without it.
        mnuModelPayment.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuModel) & " ..."
        mnuModelCancel.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuModel) & " ..."
        mnuModelFree.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuModel) & " ..."
        mnuModelTermPayment.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuModel) & " ..."
        mnuModelTermBook.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuModel) & " ..."
        mnuModelMoreInfoBook.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuModel) & " ..."
        mnuModelRefUnitBook.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuModel) & " ..."
        mnuModelStockControl.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuModel) & " ..."
        mnuModelSkiBook.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuModel) & " ..."
        mnuModelTempo.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuModel) & " ..."
        mnuModelCmq.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuModel) & " ..."
        mnuModelClub.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuModel) & " ..."
        mnuModelAction.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuModel) & " ..."
        mnuStartCashModel.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuModel) & " ..."
        mnuModelMIPaymentBook.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuModel) & " ..."
        mnuModelSaleCancel.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuModel) & " ..."
        mnuModelCrowdsBook.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuModel) & " ..."
        mnuModelHobbies.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuModel) & " ..."
        mnuWindow.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuWindow)
        mnuWindowCascade.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuWindowCascade)
        mnuWindowCloseAll.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuWindowCloseAll)
        mnuAbout.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuAbout)
        mnuHelpSom.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuHelpSom)
        '---------------------------------------------------------------
        ' Libellés des boutons toolbar
        '---------------------------------------------------------------
        ToolStripButtonLoadUnload.ToolTipText = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.ETTLoadUnLoad)
        ' Toolbar buttons receive tooltips only; their Text is left as designed.
        ToolStripButtonSaleBook.ToolTipText = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.ETTSaleBook)
        ToolStripButtonTermBook.ToolTipText = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.ETTTermBook)
        ' The payment list button uses the ETTPaymentType text.
        ToolStripButtonPaymentList.ToolTipText = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.ETTPaymentType)
        ToolStripButtonMoreInfoBook.ToolTipText = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.ETTMoreInfoBook)

        ' This entry's text is also set among the menu labels above; this assignment reads the
        ' same index again.
        mnuVATBook.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuVATBook)
        ' A partir d'un modèle
        mnuModelVATBook.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuModel) & " ..."
        ' nouveau
        mnuVATBookNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuNew)
        'RecycledKeycardBook
        mnuRecycledKeycard.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuRecycledKeycard)
        ' nouveau
        mnuRecycledKeycardNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuNew)
        ' A partir d'un modèle
        mnuRecycledKeycardModel.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuModel)
        ' Anomalies book
        mnuAnomalies.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuAnomalies)
        ' nouveau
        mnuAnomaliesNew.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuNew)
        ' A partir d'un modèle
        mnuAnomaliesModel.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuModel)

        ' Both values must exist in the enum and in message list EUIADAccount, as the enum's own note
        ' requires.
        mnuDTACheck.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuDTACheck)
        mnuSupressMoreInfo.Text = GGlobal.MMessage.FindMessage(EUIAccountDomain.EUIADAccount, ELabel.EmnuSupressMoreInfo)
    End Sub
    
    Public Sub mnuHelpSom_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuHelpSom.Click
        ' The help window receives this form's handle converted to a 32-bit integer.
        MHelp.Display(Me.Handle.ToInt32)
    End Sub
    
    Public Sub mnuAbout_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAbout.Click
        ' Shows the About box for the account application entry, the same one used for the icon
        ' and title.
        GU.ShowAbout(GPLApplication.ApplicationEnum.EApplicationAccount)
    End Sub
    
    Public Sub mnuConfig_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuConfig.Click
        ' The configuration dialog is modal, so the menu window is blocked until it closes.
        Dim Form As New frmConfig
        Form.ShowDialog()
    End Sub
    
    Public Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
        ' Me.Close raises Closing, so leaving through this menu still asks for confirmation.
        Me.Close()
    End Sub
    '* Updated to VB 2005 *
    Public Sub mnuLoading_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuLoading.Click
        '*************************************************************************
        ' Ouvrir la fenetre loading
        '*************************************************************************
        LoadingShow()
    End Sub

    Public Sub mnuModelCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuModelCancel.Click
        ' Enabled by mnuReport_Popup from the count of ERTCancelBook models.
        Dim Form As New frmCancelBookList
        GGlobal.ShowForm(Form)
    End Sub

    Public Sub mnuModelClub_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuModelClub.Click
        ' The pair here is ERTCardBookClub with ECBCTClub. mnuCard_Popup counts ERTCardBookClub to
        ' enable this entry.
        Dim Form As New frmCardBookList
        Form.ReportType = GDeclaration.EReportType.ERTCardBookClub
        Form.CardType = GCardBook.ECBCardTypeConst.ECBCTClub
        GGlobal.ShowForm(Form)
    End Sub
    
    Public Sub mnuModelCmq_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuModelCmq.Click
        ' The pair here is ERTCardBook with ECBCTMkt. mnuCard_Popup counts ERTCardBook to enable
        ' this entry.
        Dim Form As New frmCardBookList
        Form.ReportType = GDeclaration.EReportType.ERTCardBook
        Form.CardType = GCardBook.ECBCardTypeConst.ECBCTMkt
        GGlobal.ShowForm(Form)
    End Sub
    
    Public Sub mnuModelFree_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuModelFree.Click
        ' Enabled by mnuReport_Popup from the count of ERTFreeBook models.
        Dim Form As New frmFreeBookList
        GGlobal.ShowForm(Form)
    End Sub
    
    Public Sub mnuUpdateMoreInfo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuUpdateMoreInfo.Click
        ' Modal dialog. Load disables the entry without SAUpdateMoreInfo, and the whole statistics
        ' menu without SAReportStat.
        Dim Form As frmUpdateMoreInfo : Form = New frmUpdateMoreInfo
        Form.ShowDialog()
    End Sub
    
    Public Sub mnuModelMIPaymentBook_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuModelMIPaymentBook.Click
        ' Enabled by mnuStatReport_Popup from the count of ERTMIPaymentBook models.
        Dim Form As New frmMIPaymentBookList
        GGlobal.ShowForm(Form)
    End Sub

    Public Sub mnuModelMoreInfoBook_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuModelMoreInfoBook.Click
        ' Also reached from the MoreInfo toolbar button through PerformClick. mnuStatReport_Popup
        ' enables it from ERTMoreInfoBook.
        Dim Form As New frmMoreInfoBookList
        GGlobal.ShowForm(Form)
    End Sub
    
    Public Sub mnuModelRefUnitBook_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuModelRefUnitBook.Click
        ' Enabled by mnuStatReport_Popup from the count of ERTRefUnitBook models.
        Dim Form As New frmRefUnitBookList
        GGlobal.ShowForm(Form)
    End Sub

    Public Sub mnuModelSaleBook_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuModelSaleBook.Click
        ' Also reached from the sale book toolbar button. mnuReport_Popup enables it from
        ' ERTSaleBook.
        Dim Form As New frmSaleBookList
        GGlobal.ShowForm(Form)
    End Sub

    Public Sub mnuModelPayment_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuModelPayment.Click
        ' Also reached from the payment list toolbar button. mnuReport_Popup enables it from
        ' ERTListPayment.
        Dim Form As New frmListPaymentList
        GGlobal.ShowForm(Form)
    End Sub
    
    Public Sub mnuModelCrowdsBook_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuModelCrowdsBook.Click
        ' Both mnuReport_Popup and mnuStatReport_Popup set this entry's Enabled from the same
        ' ERTCrowdsBook count, so whichever menu opened last decides it.
        Dim form As New frmCrowdsBookList
        GGlobal.ShowForm(form)
    End Sub
    
    Public Sub mnuModelSkiBook_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuModelSkiBook.Click
        ' Enabled by mnuStatReport_Popup from the count of ERTSkiBook models.
        Dim Form As New frmSkiBookList
        GGlobal.ShowForm(Form)
    End Sub
    
    Public Sub mnuModelStockControl_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuModelStockControl.Click
        ' Enabled by mnuStockReport_Popup from the count of ERTStockControlBook models.
        Dim Form As New frmStockControlBookList
        GGlobal.ShowForm(Form)
    End Sub
    
    Public Sub mnuModelTempo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuModelTempo.Click
        ' Enabled by mnuCard_Popup from the count of ERTTempoBook models.
        Dim Form As New frmTempoBookList
        GGlobal.ShowForm(Form)
    End Sub
    
    Public Sub mnuModelTermBook_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuModelTermBook.Click
        ' Also reached from the term book toolbar button. mnuReport_Popup enables it from
        ' ERTTermBook.
        Dim Form As New frmTermBookList
        GGlobal.ShowForm(Form)
    End Sub

    Public Sub mnuStartCashModel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuStartCashModel.Click
        ' Enabled by mnuControl_Popup from the count of ERTStartBook models.
        Dim Form As New frmStartCashList
        GGlobal.ShowForm(Form)
    End Sub

    Public Sub mnuModelTermPayment_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuModelTermPayment.Click
        ' Enabled by mnuReport_Popup from the count of ERTTermPayment models.
        Dim Form As New frmTermPaymentList
        GGlobal.ShowForm(Form)
    End Sub

    ''' <summary>
    ''' Recounts eight report types at every opening. Each entry is enabled only if its type has at
    ''' least one model, and an entry whose query fails keeps its previous state.
    ''' </summary>
    Public Sub mnuReport_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuReport.Popup
        Dim Count As Integer
        Dim Type As GDeclaration.EReportType
        Type = GDeclaration.EReportType.ERTSaleBook
        ' Type is passed by reference but CountModels does not change it. Count is overwritten on
        ' each success.
        If CountModels(Type, Count) Then
            mnuModelSaleBook.Enabled = Count > 0
        End If
        Type = GDeclaration.EReportType.ERTTermBook
        If CountModels(Type, Count) Then
            mnuModelTermBook.Enabled = Count > 0
        End If
        Type = GDeclaration.EReportType.ERTListPayment
        If CountModels(Type, Count) Then
            mnuModelPayment.Enabled = Count > 0
        End If
        Type = GDeclaration.EReportType.ERTTermPayment
        If CountModels(Type, Count) Then
            mnuModelTermPayment.Enabled = Count > 0
        End If
        Type = GDeclaration.EReportType.ERTCancelBook
        If CountModels(Type, Count) Then
            mnuModelCancel.Enabled = Count > 0
        End If
        Type = GDeclaration.EReportType.ERTFreeBook
        If CountModels(Type, Count) Then
            mnuModelFree.Enabled = Count > 0
        End If
        Type = GDeclaration.EReportType.ERTVATBook
        If CountModels(Type, Count) Then
            mnuModelVATBook.Enabled = Count > 0
        End If
        ' The crowds book count is also taken in mnuStatReport_Popup for the same entry.
        Type = GDeclaration.EReportType.ERTCrowdsBook
        If CountModels(Type, Count) Then
            mnuModelCrowdsBook.Enabled = Count > 0
        End If
    End Sub
    
    ''' <summary>
    ''' Only the stock control model entry depends on the Report table. The visibility of the stock
    ''' menu itself is set in mnuControl_Popup.
    ''' </summary>
    Public Sub mnuStockReport_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuStockReport.Popup
        Dim Count As Integer
        Dim Type As GDeclaration.EReportType
        Type = GDeclaration.EReportType.ERTStockControlBook
        If CountModels(Type, Count) Then
            mnuModelStockControl.Enabled = Count > 0
        End If
    End Sub
    
    ''' <summary>
    ''' Counts five card report types. Entries of card families the company does not allow were
    ''' disabled at Load, and this count can enable them again when models exist.
    ''' </summary>
    Public Sub mnuCard_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuCard.Popup
        Dim Count As Integer, Type As GDeclaration.EReportType
        Type = GDeclaration.EReportType.ERTTempoBook
        If CountModels(Type, Count) Then
            mnuModelTempo.Enabled = Count > 0
        End If
        Type = GDeclaration.EReportType.ERTCardBook
        If CountModels(Type, Count) Then
            mnuModelCmq.Enabled = Count > 0
        End If
        Type = GDeclaration.EReportType.ERTCardBookClub
        If CountModels(Type, Count) Then
            mnuModelClub.Enabled = Count > 0
        End If
        Type = GDeclaration.EReportType.ERTCardBookAction
        If CountModels(Type, Count) Then
            mnuModelAction.Enabled = Count > 0
        End If
        Type = GDeclaration.EReportType.ERTBookHobbies
        If CountModels(Type, Count) Then
            mnuModelHobbies.Enabled = Count > 0
        End If
    End Sub
    
    ''' <summary>
    ''' Recounts four statistics report types, including ERTCrowdsBook shared with the report menu.
    ''' </summary>
    Public Sub mnuStatReport_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuStatReport.Popup
        Dim Count As Integer
        Dim Type As GDeclaration.EReportType
        Type = GDeclaration.EReportType.ERTMoreInfoBook
        If CountModels(Type, Count) Then
            mnuModelMoreInfoBook.Enabled = Count > 0
        End If
        Type = GDeclaration.EReportType.ERTMIPaymentBook
        If CountModels(Type, Count) Then
            mnuModelMIPaymentBook.Enabled = Count > 0
        End If
        Type = GDeclaration.EReportType.ERTRefUnitBook
        If CountModels(Type, Count) Then
            mnuModelRefUnitBook.Enabled = Count > 0
        End If
        Type = GDeclaration.EReportType.ERTSkiBook
        If CountModels(Type, Count) Then
            mnuModelSkiBook.Enabled = Count > 0
        End If
        Type = GDeclaration.EReportType.ERTCrowdsBook
        If CountModels(Type, Count) Then
            mnuModelCrowdsBook.Enabled = Count > 0
        End If
    End Sub
    
    ''' <summary>
    ''' Counts rows in Report for the current company and report type. It returns True with nbr set
    ''' to that count, or False when the query fails. Callers change an entry's Enabled only on
    ''' True.
    ''' </summary>
    Private Function CountModels(ByRef ReportType As GDeclaration.EReportType, ByRef nbr As Integer) As Boolean
        Dim Sql As String
        Dim Rs As GBasic.GMDBResultSet = Nothing
        Sql = "SELECT count(*) as Nbr"
        Sql = Sql + " FROM Report"
        Sql = Sql + " WHERE CompanyCode" + UI.company.Code.VBtoSQLEgal
        ' The enum's numeric value is appended with &. The WHERE clause combines the company code,
        ' already formatted as an SQL equality by VBtoSQLEgal, with "AND RType= " followed by that
        ' number.
        Sql = Sql + " AND RType= " & ReportType
        ' The Boolean result of the query becomes the function result. nbr is handed to the call
        ' and then replaced below by the counted value.
        CountModels = MDB.ExecuteQueryWithResult(Sql, Rs, nbr)
        ' On failure, Rs is neither read nor closed, and nbr holds whatever the query call left in
        ' it.
        If Not CountModels Then Return False
        ' COUNT(*) always yields one row. With no models, Nbr is 0 and callers disable the entry.
        nbr = Rs.rdoColumns("Nbr").Value
        ' The result set is closed before returning, on the success path only.
        Rs.Close()
        Return CountModels
    End Function

    ''' <summary>
    ''' Start cash books open through the same reuse-or-create pattern, but Choice is left
    ''' unchanged.
    ''' </summary>
    Public Sub mnuStartCashNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuStartCashNew.Click
        Dim Form As GGlobal.AbstractMDIForm
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Form = GetMDIOpenAsNew(GetType(mdiStartBook))
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
            Exit Sub
        End If
        Dim Child As New mdiStartBook
        Child.Create = True
        Cursor = System.Windows.Forms.Cursors.Default
        Child.Show()
    End Sub

    
    ''' <summary>
    ''' Choice 28. A single cursor reset at the end covers both branches.
    ''' </summary>
    Public Sub mnuMIPaymentBookNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuMIPaymentBookNew.Click
        Dim Form As GGlobal.AbstractMDIForm
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Form = GetMDIOpenAsNew(GetType(mdiMIPaymentBook))
        Choice = 28
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
        Else
            Dim Child As New mdiMIPaymentBook
            Child.Create = True
            Child.Show()
        End If
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    
    ''' <summary>
    ''' Choice 8 is the same value the crowds book handler assigns.
    ''' </summary>
    Public Sub mnuSkiBookNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSkiBookNew.Click
        Dim Form As GGlobal.AbstractMDIForm
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Form = GetMDIOpenAsNew(GetType(mdiSkiBook))
        Choice = 8
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
        Else
            Dim Child As New mdiSkiBook
            Child.Create = True
            Child.Show()
        End If
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    
    ''' <summary>
    ''' Choice is left unchanged. The cursor is reset before Show in the create path.
    ''' </summary>
    Public Sub mnuPaymentnew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPaymentNew.Click
        Dim Form As GGlobal.AbstractMDIForm
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Form = GetMDIOpenAsNew(GetType(mdiListPayment))
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
            Return
        End If
        Dim Child As New mdiListPayment
        Child.Create = True
        Cursor = System.Windows.Forms.Cursors.Default
        Child.Show()
    End Sub
    
    ''' <summary>
    ''' Choice 0 is assigned even when an open sale book is only refocused.
    ''' </summary>
    Public Sub mnuSaleBooknew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSaleBookNew.Click
        Dim Form As GGlobal.AbstractMDIForm
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Form = GetMDIOpenAsNew(GetType(mdiSaleBook))
        Choice = 0
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
            Return
        End If
        Dim child As New mdiSaleBook
        child.Create = True
        Cursor = System.Windows.Forms.Cursors.Default
        child.Show()
    End Sub
    
    ''' <summary>
    ''' Choice is left unchanged here. A new cancel book is shown after the cursor reset.
    ''' </summary>
    Public Sub mnuCancelNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuCancelNew.Click
        Dim Form As GGlobal.AbstractMDIForm
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Form = GetMDIOpenAsNew(GetType(mdiCancelBook))
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
            Exit Sub
        End If
        Dim Child As New mdiCancelBook
        Child.Create = True
        Cursor = System.Windows.Forms.Cursors.Default
        Child.Show()
    End Sub

    ''' <summary>
    ''' Form is typed as the concrete window class. With Option Strict Off, the AbstractMDIForm
    ''' returned by the lookup is converted implicitly, and Nothing passes through unchanged.
    ''' </summary>
    Public Sub mnuCheckTicketNumber_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuCheckTicketNumber.Click
        Dim Form As mdiCheckTicketNumber
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Form = GetMDIOpenAsNew(GetType(mdiCheckTicketNumber))
        Choice = 27
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
        Else
            ' Create is not set on this window, unlike the book windows.
            Dim Child As New mdiCheckTicketNumber
            Child.Show()
        End If
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    
    ''' <summary>
    ''' Same as the other card book handlers, with CardType ECBCTClub. Any open card book with an
    ''' empty RCode is focused instead.
    ''' </summary>
    Public Sub mnuClubNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuClubNew.Click
        Dim Form As GGlobal.AbstractMDIForm
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Form = GetMDIOpenAsNew(GetType(mdiCardBook))
        Choice = 12
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
            Return
        End If
        ' The fully qualified name refers to the same mdiCardBook type that the lookup searched
        ' for.
        Dim Child As GUIAccount.mdiCardBook : Child = New GUIAccount.mdiCardBook
        Child.Create = True
        Child.CardType = GCardBook.ECBCardTypeConst.ECBCTClub
        Child.Show()
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    
    ''' <summary>
    ''' CardType ECBCTMkt is set on the new child. As in the other card entries, the reuse lookup
    ''' ignores card type.
    ''' </summary>
    Public Sub mnuCmqNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuCmqNew.Click
        Dim Form As GGlobal.AbstractMDIForm
        Dim child As mdiCardBook
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Form = GetMDIOpenAsNew(GetType(mdiCardBook))
        Choice = 12
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
            Return
        End If
        child = New mdiCardBook
        child.Create = True
        child.CardType = GCardBook.ECBCardTypeConst.ECBCTMkt
        child.Show()
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    
    ' *********************************************************************************
    ' *********************************************************************************
    ' *********************************************************************************
    ' Show form loading 
    ' PURPOSE :
    '   - Modify stock by redressment
    ' MODIFY :
    '   - stock
    ' *********************************************************************************
    ' *********************************************************************************
    ' *********************************************************************************
    Private Sub LoadingShow()
        ' Shared by the loading menu entry and its toolbar button. An open loading window with an
        ' empty RCode is refocused rather than duplicated.
        Dim Form As GGlobal.AbstractMDIForm
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Form = GetMDIOpenAsNew(GetType(mdiLoading))
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
            Exit Sub
        End If
        ' The cursor is reset before ShowDialog, because ShowDialog blocks until the loading
        ' window closes.
        Cursor = System.Windows.Forms.Cursors.Default
        Dim Child As GUIAccount.mdiLoading : Child = New GUIAccount.mdiLoading
        Child.ShowDialog()
    End Sub
    
    ' *********************************************************************************
    ' *********************************************************************************
    ' *********************************************************************************
    ' Show certification form
    ' *********************************************************************************
    ' *********************************************************************************
    ' *********************************************************************************
    Private Sub CertificationShow()

        ' The list opens modally with the default cursor, and the cursor is default again once it
        ' closes.
        Cursor = System.Windows.Forms.Cursors.Default
        Dim Form As GUIAccount.frmCertificationList : Form = New GUIAccount.frmCertificationList
        Form.ShowDialog()
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Free books open through the same reuse-or-create pattern, and Choice is left unchanged.
    ''' </summary>
    Public Sub mnuFreeNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFreeNew.Click
        Dim Form As GGlobal.AbstractMDIForm
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Form = GetMDIOpenAsNew(GetType(mdiFreeBook))
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
            Exit Sub
        End If
        Dim Child As New mdiFreeBook
        Child.Create = True
        Cursor = System.Windows.Forms.Cursors.Default
        Child.Show()
    End Sub
    
    ''' <summary>
    ''' Choice 6. Create is set before Show so the new book's Load sees it.
    ''' </summary>
    Public Sub mnuMoreInfoBookNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuMoreInfoBookNew.Click
        Dim Form As GGlobal.AbstractMDIForm
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Form = GetMDIOpenAsNew(GetType(mdiMoreInfoBook))
        Choice = 6
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
        Else
            Dim Child As New mdiMoreInfoBook
            Child.Create = True
            Child.Show()
        End If
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    
    ''' <summary>
    ''' Choice 7. The else branch builds a new reference unit book only when no reusable one is
    ''' open.
    ''' </summary>
    Public Sub mnuRefUnitBookNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuRefUnitBookNew.Click
        Dim Form As GGlobal.AbstractMDIForm
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Form = GetMDIOpenAsNew(GetType(mdiRefUnitBook))
        Choice = 7
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
        Else
            Dim Child As New mdiRefUnitBook
            Child.Create = True
            Child.Show()
        End If
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    
    ''' <summary>
    ''' Choice 9. A single cursor reset at the end covers both branches.
    ''' </summary>
    Public Sub mnuStockControlNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuStockControlNew.Click
        Dim Form As GGlobal.AbstractMDIForm
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Form = GetMDIOpenAsNew(GetType(mdiStockControlBook))
        Choice = 9
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
        Else
            Dim Child As New mdiStockControlBook
            Child.Create = True
            Child.Show()
        End If
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    
    ''' <summary>
    ''' Choice 11. The window is typed as its own class and opened without Create, like the ticket
    ''' number check.
    ''' </summary>
    Public Sub mnuTempoDoublon_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTempoDoublon.Click
        Dim Form As mdiTempoDoublon
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Form = GetMDIOpenAsNew(GetType(mdiTempoDoublon))
        Choice = 11
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
        Else
            Dim Child As New mdiTempoDoublon
            Child.Show()
        End If
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    
    ''' <summary>
    ''' Choice 10. This tempo book window is a different type from the duplicate-check window, so
    ''' each has its own reuse lookup.
    ''' </summary>
    Public Sub mnuTempoNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTempoNew.Click
        Dim Form As GGlobal.AbstractMDIForm
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Form = GetMDIOpenAsNew(GetType(mdiTempoBook))
        Choice = 10
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
        Else
            Dim Child As New mdiTempoBook
            Child.Create = True
            Child.Show()
        End If
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    
    ''' <summary>
    ''' Choice is left unchanged. The early Return path resets the cursor itself.
    ''' </summary>
    Public Sub mnuTermBookNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTermBookNew.Click
        Dim Form As GGlobal.AbstractMDIForm
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Form = GetMDIOpenAsNew(GetType(mdiTermBook))
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
            Return
        End If
        Dim Child As New mdiTermBook
        Child.Create = True
        Cursor = System.Windows.Forms.Cursors.Default
        Child.Show()
    End Sub

    ''' <summary>
    ''' Term payment books open through the same reuse-or-create pattern, and Choice is left
    ''' unchanged.
    ''' </summary>
    Public Sub mnuTermPaymentNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTermPaymentNew.Click
        Dim Form As GGlobal.AbstractMDIForm
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Form = GetMDIOpenAsNew(GetType(mdiTermPayment))
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
            Exit Sub
        End If
        Dim Child As New mdiTermPayment
        Child.Create = True
        Cursor = System.Windows.Forms.Cursors.Default
        Child.Show()
    End Sub

    ''' <summary>
    ''' Cascade and close-all are enabled only while this form's MDIs collection holds at least one
    ''' entry. The check runs at every opening of the window menu.
    ''' </summary>
    Public Sub mnuWindow_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuWindow.Popup
        If MDIs.Count > 0 Then
            mnuWindowCascade.Enabled = True
            mnuWindowCloseAll.Enabled = True
        Else
            mnuWindowCascade.Enabled = False
            mnuWindowCloseAll.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Scans mdiMainForm.MDIs in collection order and returns the first window whose runtime type
    ''' is exactly TypeName and whose RCode is empty. It returns Nothing if there is no such window.
    ''' </summary>
    Private Function GetMDIOpenAsNew(ByVal TypeName As Type) As GGlobal.AbstractMDIForm
        Dim mdi As GGlobal.AbstractMDIForm
        For Each mdi In mdiMainForm.MDIs
            ' Is compares Type objects for identity, so a subclass of TypeName does not match.
            If mdi.GetType() Is TypeName Then
                ' A window with a non-empty RCode is skipped. If every open window of the type has
                ' one, the caller creates another window beside them.
                If mdi.RCode.Value = String.Empty Then
                    Return mdi
                End If
            End If
        Next

        Return Nothing
    End Function

    '********************************************************************************
    '********************************************************************************
    '*****************************               ************************************
    '***************************** Control mnuControl *******************************
    '*****************************               ************************************
    '********************************************************************************
    '********************************************************************************

    Private Function IsPaperCDStock() As Boolean
        ' Returns True when at least one Paper row of the current company has CashDeskStock set.
        ' Load uses it to enable the desk stock entries.
        Dim Sql As String
        Dim Rs As GBasic.GMDBResultSet = Nothing
        Dim Count As Integer
        Dim CashDeskStock As New GBasic.GBBoolean
        ' The flag's value is formatted by VBtoSQL for GD.BaseType, so the literal matches the
        ' database in use.
        CashDeskStock.Value = True
        Sql = "SELECT Code FROM Paper WHERE CashDeskStock=" + CashDeskStock.VBtoSQL(GD.BaseType)
        Sql = Sql & " AND CompanyCode" & UI.company.Code.VBtoSQLEgal
        ' When the query fails, the function is never assigned and returns its default of False.
        ' The desk stock entries are then disabled.
        If GD.ExecuteQueryWithResult(Sql, Rs, Count) Then
            '-------------------------------------------------------------
            ' Record Found
            '-------------------------------------------------------------
            IsPaperCDStock = Count > 0
            Rs.Close()
        End If
    End Function

    ''' <summary>
    ''' Each tick checks the dongle only when the company uses a dongle, the cashier is not an
    ''' admin, and this form's MDIs collection holds exactly one entry.
    ''' </summary>
    Private Sub tmrDongle_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrDongle.Tick
        Dim res As Boolean
        ' And is not short-circuiting, so all three conditions are evaluated on every tick.
        If UI.company.WithDongle.Value And Not UI.Cashier.IsAdmin And MDIs.Count = 1 Then
            res = gb.Dongle.CheckDongleMsgBox(UI.company.Code.Value, False, 120)
            If (res = False) Then
                ' The flag is set before Close, so Closing skips the confirmation question and the
                ' window closes.
                GGlobal.bUnloadBecauseDongle = True
                Me.Close()
            End If
        End If
    End Sub
    
    
    ''' <summary>
    ''' Visible only to admin cashiers. It runs the sale book, payment list and cancel book report
    ''' tests over a fixed period, logging to a file and the status bar.
    ''' </summary>
    Private Sub mnuTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTest.Click
        Dim SaleBookReport As New GReport.GReportSaleBook
        Dim ListPaymentReport As New GReport.GReportListPayment
        Dim CancelBookReport As New GReport.GReportCancelBook
        Dim FreeBookReport As New GReport.GReportFreeBook
        Dim Col As New GBasic.GCollectionGMessage
        Dim LogFile As New GBasic.GLogFile
        Dim StartDate As New GBasic.GBDate
        Dim EndDate As New GBasic.GBDate

        StartDate.Value = "01/10/2004"
        EndDate.Value = "30/09/2005"

        ' Adding one day and then subtracting one second moves the end bound to 23:59:59 of the
        ' end day, so that whole day is included.
        EndDate.Value = DateAdd(DateInterval.Day, 1, EndDate.Value)
        EndDate.Value = DateAdd(DateInterval.Second, -1, EndDate.Value)

        Dim ret As Boolean = True
        Cursor = Cursors.WaitCursor
        ' The log is initialized and then reset before the tests run.
        LogFile.Init("TestGReport.log", False)
        LogFile.Reset()
        ' Each test runs only if the previous one returned True, so the first failure stops the
        ' chain. Col is refilled with that report's grouping criteria before each test.
        If ret Then
            GGlobal.MMessage.GetList(EUIAccountDomain.EUIADSaleBookGrpCriteria, Col)
            ret = SaleBookReport.Test(UI.company.Code, StartDate, EndDate, Col, LogFile, MyStatusBar)
        End If
        If ret Then
            GGlobal.MMessage.GetList(EUIAccountDomain.EUIADListPaymentGrpCriteria, Col)
            ret = ListPaymentReport.Test(UI.company.Code, StartDate, EndDate, Col, LogFile, MyStatusBar)
        End If
        If ret Then
            GGlobal.MMessage.GetList(EUIAccountDomain.EUIADCancelBookGrpCriteria, Col)
            ret = CancelBookReport.Test(UI.company.Code, StartDate, EndDate, Col, LogFile, MyStatusBar)
        End If
        ' The status bar is returned to the ready state whatever the outcome.
        MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)
        Cursor = Cursors.Default
        ' One message box reports the overall result: success only if every test that ran returned
        ' True.
        If ret = True Then
            MsgBox("Test OK", MsgBoxStyle.Information)
        Else
            MsgBox("Echec", MsgBoxStyle.Critical)
        End If
    End Sub

    Private Sub ToolStripButtonLoadUnload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonLoadUnload.Click
        ' Uses the same method as the loading menu entry, so both paths share its reuse lookup and
        ' modal display.
        LoadingShow()
    End Sub

    Private Sub ToolStripButtonSaleBook_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonSaleBook.Click
        ' PerformClick raises the menu entry's Click, so the button opens the same sale book model
        ' list.
        mnuModelSaleBook.PerformClick()
    End Sub

    Private Sub ToolStripButtonTermBook_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonTermBook.Click
        ' PerformClick routes the button to the term book model list handler.
        mnuModelTermBook.PerformClick()
    End Sub

    Private Sub ToolStripButtonPaymentList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonPaymentList.Click
        ' PerformClick routes the button to the payment list model handler.
        mnuModelPayment.PerformClick()
    End Sub

    Private Sub ToolStripButtonMoreInfoBook_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonMoreInfoBook.Click
        ' PerformClick routes the button to the MoreInfo book model list handler.
        mnuModelMoreInfoBook.PerformClick()
    End Sub

    ''' <summary>
    ''' Load enables this entry only when the company allows SIEI and the cashier has
    ''' SIEISaleGeneration.
    ''' </summary>
    Private Sub mnuDTACheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDTACheck.Click
        Dim Form As GGlobal.AbstractMDIForm
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        ' The lookup is shared with the MoreInfo deletion entry. A reusable order window opened
        ' from either entry is refocused, keeping its own ForDeletionOfMoreInfo value.
        Form = GetMDIOpenAsNew(GetType(mdiDTAOrder))
        Choice = 35
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
        Else
            Dim Child As New mdiDTAOrder
            ' False opens the order window in the mode that does not delete MoreInfo. The flag is
            ' set before Show so the child's Load sees it.
            Child.ForDeletionOfMoreInfo = False
            Child.Show()
        End If
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub mnuCertification_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCertification.Click
        ' Load makes this entry visible only when FrenchFiscalRule is set.
        CertificationShow()
    End Sub

    ''' <summary>
    ''' Opens the same order window type as the DTA check, with Choice 35 as well.
    ''' </summary>
    Private Sub mnuSupressMoreInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSupressMoreInfo.Click
        Dim Form As GGlobal.AbstractMDIForm
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Form = GetMDIOpenAsNew(GetType(mdiDTAOrder))
        Choice = 35
        If Not (Form Is Nothing) Then
            Cursor = System.Windows.Forms.Cursors.Default
            Form.WindowState = System.Windows.Forms.FormWindowState.Normal
            Form.Focus()
        Else
            Dim Child As New mdiDTAOrder
            ' True is the only difference from the DTA check handler. It is set before Show so the
            ' child sees it during its Load.
            Child.ForDeletionOfMoreInfo = True
            Child.Show()
        End If
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub


#End Region

End Class
