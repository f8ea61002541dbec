Imports GSale
Imports System.Collections.Generic

''' <summary>
''' Form for one accounting day that lists two kinds of cash state side by side. Account-side states
''' from GAccount are shown with status SLoad and are unchecked. Sale-side states from GSale are
''' shown with status SUnLoad and are checked. The buttons load checked sale-side states into
''' accounting, unload checked account-side states, or launch the sale program to adjust or consult
''' one account-side state. The caller reads State after the form closes.
''' </summary>
Friend Class frmDateLoading
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Read by UpdateContext: when False, the Load and Unload buttons stay disabled whatever is
    ''' checked.
    ''' </summary>
    Public LoadingUnloadingAllowed As Boolean
    ''' <summary>
    ''' When True, Load, Unload and Adjust stay disabled, the caption gets a validated suffix, and
    ''' closing sets State to 4.
    ''' </summary>
    Public DayIsValidated As Boolean
    ''' <summary>
    ''' Result code set only by cmdClose_Click: 4 validated day, 0 both lists empty, 3 only
    ''' sale-side states, 2 only account-side states, 1 both present.
    ''' </summary>
    Public State As Short
    ''' <summary>
    ''' Accounting day whose cash states LoadList reads; it also forms the window caption.
    ''' </summary>
    Public Day As GBasic.GBDate = New GBasic.GBDate
    Private MyForm As New GUI.GForm

    ''' <summary>
    ''' One grid row before sorting; LoadList fills a list of these so CompareCdk can order rows
    ''' before they are copied into X.
    ''' </summary>
    Private Class cdk
        Public InternalRef As String
        Public CashDeskCode As String
        Public CashDeskModelCode As String
        Public UserCode As String
        Public PositionNumber As Integer
        Public Status As String
        Public Chk As Boolean
    End Class

    ''' <summary>
    ''' Members take implicit consecutive values starting at 0 and are passed to
    ''' MMessage.FindMessage, so inserting or reordering a member changes the message fetched for
    ''' every later member.
    ''' </summary>
    Private Enum Label

        EcmdClose
        ECCASHIER
        ECCASHDESK
        ECCASHDESKMODEL
        ECPOSITION
        ECSTATUS
        ECCASE

        'LOAD
        ELoad
        EunLoad
        'TITLE
        etitleload
        etitleunload

        eState

        eSaleOp
        eOrderOp
        ePayOp

        eDont

        'RESULT
        eResLoad
        eResUnload

        efrapos

        ecmdload
        ecmdunload
        eStatusmessage

        EcmdAdjust
        ESaleAlreadyActive
        EErrorGuiSale
        EAdjustOK
        ETitleAdjust
        EcmdConsult
        EValidate
        ENbLoadedCashStates
        ENbUnLoadedCashStates
        ECertificationWarning
    End Enum

    'COLUMN NUMBER IN THE GRID
    Private Const CREF As Short = 6
    ''' <summary>
    ''' Grid and X hold seven columns, 0 to 6; CREF keeps the internal reference that keys both cash
    ''' state collections.
    ''' </summary>
    Private Const CCASHIER As Short = 4
    Private Const CCASHDESK As Short = 2
    Private Const CCASHDESKMODEL As Short = 3
    Private Const CPOSITION As Short = 5
    Private Const CSTATUS As Short = 1
    ''' <summary>
    ''' Checkbox column; CompareCdk sorts it by the status text, the same as CSTATUS.
    ''' </summary>
    Private Const CCASE As Short = 0

    'LOAD MESSAGES
    Private SLoad As String
    ''' <summary>
    ''' Status texts written into each row by LoadList; all button handlers compare CSTATUS against
    ''' them, so they must be loaded before LoadList runs.
    ''' </summary>
    Private SUnLoad As String

    ' ARRAY
    Private X As GUI.GXArray

    'TITLE MESSAGES
    Private STitleLoad As String
    Private STitleUnload As String
    Private SState As String

    'LAST MOVEMENT OPERATION MESSAGES
    Private SSaleOp As String
    Private SOrderOp As String
    Private SPayOp As String

    Private SDont As String
    Private SResLoad As String
    Private SResUnload As String
    Private StatusMessage As String

    ''' <summary>
    ''' Both collections are rebuilt from storage on every LoadList call, and their combined count
    ''' is the row count of X.
    ''' </summary>
    Private CCashStates As GAccount.GCollectionGCashState
    Private CSCashStates As GSale.GCollectionGSCashState
    ''' <summary>
    ''' Cashier's "SAdjustment" permission, read once at load and used only to enable the Adjust
    ''' button.
    ''' </summary>
    Private bCashierAllowAdjustment As Boolean

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click

        ' Checked from most specific to least: a validated day wins over any count.
        If DayIsValidated Then
            State = 4
        Else
            ' Both zero gives 0; with exactly one empty, 3 means only sale-side states exist and 2
            ' means only account-side states exist.
            If CCashStates.Count = 0 And CSCashStates.Count = 0 Then
                State = 0
            Else
                If CCashStates.Count = 0 Then
                    State = 3
                Else
                    If CSCashStates.Count = 0 Then
                        State = 2
                    Else
                        State = 1
                    End If
                End If
            End If
        End If

        Me.Close()

    End Sub

    ''' <summary>
    ''' Sends every checked sale-side row to LoadSCashStates, reports the counts, then re-reads the
    ''' day.
    ''' </summary>
    Private Sub cmdLoad_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdLoad.Click
        Dim Index As Short
        Dim Failure As Integer
        Dim Success As Integer
        Dim NoOp As Integer
        Dim SkipUpdate As Integer
        Dim SkipInsert As Integer
        Dim CashState As GSale.GSCashState
        Dim T As String
        Dim MsgStyle As MsgBoxStyle

        ' Commits any pending grid edit so X holds the latest checkbox values before it is read.
        List.Update()
        Me.Cursor = Cursors.WaitCursor
        ' LoadingUnloadingAllowed = DEB 'CHECK WETHER LOADING SCENARIO ACCEPTS A NEW DAY
        For Index = 0 To CCashStates.Count + CSCashStates.Count - 1
            ' Unchecked sale-side rows are dropped from the collection so that only checked ones
            ' are loaded.
            If CBool(X.Value(Index, CCASE) = False) AndAlso X.Value(Index, CSTATUS) = SUnLoad Then
                CSCashStates.Remove(X.Value(Index, CREF))
            End If
        Next Index

        If Not GAccountGAGlobal_definst.GA.LoadSCashStates(CSCashStates, GGlobal.UI.company.AutomaticMoreInfoCancel.Value, Success, Failure, NoOp, SkipUpdate, SkipInsert) Then

            GUI.GErrorMessage.Display(GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)

        End If

        ' The second figure is the count after removals; for example 3 succeeding out of 4 checked
        ' rows shows "3/4", followed by the NoOp, SkipInsert and SkipUpdate counts with their
        ' labels.
        T = MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.ENbLoadedCashStates) & " " & Success & "/" & Trim(CSCashStates.Count) & vbCrLf & SDont & vbCrLf & Trim(NoOp) & " " & SSaleOp & " ; " & Trim(SkipInsert) & " " & SOrderOp & " ; " & Trim(SkipUpdate) & " " & SPayOp

        MsgStyle = vbInformation
        ' A certification warning is appended, and the icon raised to exclamation, only under the
        ' fiscal configuration flag and when successes outnumber failures.
        If Success > Failure AndAlso GDataGDGlobal_definst.GD.GDConfig.FrenchFiscalRule Then
            MsgStyle = vbExclamation
            T = T & vbNewLine & vbNewLine & MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.ECertificationWarning)
        End If
        MsgBox(T, MsgStyle, STitleLoad)
        ' Reloads from storage so the moved states change sides in the grid and the status bar
        ' counts are current.
        LoadList()
        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, CStr(CCashStates.Count) & " " & StatusMessage & " " & CStr(CCashStates.Count + CSCashStates.Count))
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Mirror of cmdLoad_Click for account-side rows: unchecked SLoad rows are removed and the rest
    ''' are passed to UnLoadCashStates.
    ''' </summary>
    Private Sub cmdUnload_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUnload.Click
        Dim Index As Short
        Dim Failure As Integer

        List.Update()
        Me.Cursor = Cursors.WaitCursor
        ' LoadingUnloadingAllowed = DEB 'CHECK WETHER LOADING SCENARIO ACCEPTS A NEW DAY

        For Index = 0 To CCashStates.Count + CSCashStates.Count - 1
            If CBool(X.Value(Index, CCASE) = False) AndAlso X.Value(Index, CSTATUS) = SLoad Then
                CCashStates.Remove(X.Value(Index, CREF))
            End If
        Next Index

        If Not GAccountGAGlobal_definst.GA.UnLoadCashStates(CCashStates, Failure) Then

            GUI.GErrorMessage.Display(GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)

        End If
        ' Shows the count returned in Failure over the number of states sent to UnLoadCashStates.
        MsgBox(MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.ENbUnLoadedCashStates) & " " & Trim(Failure) & "/" & Trim(CCashStates.Count), MsgBoxStyle.Information, STitleUnload)
        LoadList()
        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, CStr(CCashStates.Count) & " " & StatusMessage & " " & CStr(CCashStates.Count + CSCashStates.Count))
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub cmdAdjust_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdjust.Click

        ViewCashState(True)

    End Sub

    Private Sub cmdConsult_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdConsult.Click

        ViewCashState(False)

    End Sub

    Public ProcessGuiSale As System.Diagnostics.Process

    ''' <summary>
    ''' Asks the sale process to close its main window if it is still running, then forgets the
    ''' reference either way.
    ''' </summary>
    Public Sub CloseGuiSale()
        If ProcessGuiSale IsNot Nothing AndAlso Not ProcessGuiSale.HasExited Then
            ProcessGuiSale.CloseMainWindow()
        End If
        ProcessGuiSale = Nothing
    End Sub
    ''' <summary>
    ''' Launches the sale program on the single checked account-side row and blocks this UI until
    ''' that process exits. With Adjust set, that state is first unloaded from accounting and, once
    ''' the process has exited, loaded back from the sale side.
    ''' </summary>
    Private Sub ViewCashState(ByRef Adjust As Boolean)

        Dim Index As Short
        Dim pos As Integer
        Dim CSelCashState As String = String.Empty
        Dim EncodedParams As String = String.Empty
        Dim MB As New GUI.GMessageBox
        Dim CashState As GAccount.GCashState
        Dim SCashState As GSale.GSCashState
        Dim Failure As Integer
        Dim NoOp As Integer
        Dim SkipUpdate As Integer
        Dim SkipInsert As Integer

        List.Update()

        ' Only one sale program instance may run, because the form waits on the one it starts.
        If GBasic.GGBasic.ExistInstance("GUISale") OrElse GBasic.GGBasic.ExistInstance("GUICashDesk") Then
            GUI.GErrorMessage.DisplaySingleMessage(MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.ESaleAlreadyActive))
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor
        For Index = 0 To CCashStates.Count + CSCashStates.Count - 1
            ' Only account-side rows take part; sale-side rows are skipped whether checked or not.
            If X.Value(Index, CSTATUS) <> SLoad Then
                Continue For
            End If
            If X.Value(Index, CCASE) = False Then
                ' In adjust mode the unchecked account states are removed so the later
                ' UnLoadCashStates call touches only the selected one.
                If Adjust Then
                    CCashStates.Remove(X.Value(Index, CREF))
                End If
            Else
                ' UpdateContext enables Adjust and Consult only when exactly one account-side row
                ' is checked, so this branch normally runs once and CSelCashState names that row.
                CSelCashState = X.Value(Index, CREF)
                CashState = CCashStates.Item(CSelCashState)
                With CashState
                    ' New cash desk program: parameters are produced by GAutoLogonEncryptor, whose
                    ' mode is chosen from Adjust.
                    If GBasic.GGBasic.IsNewCashDesk Then
                        Dim encryptor As New GSale.GAutoLogonEncryptor()
                        encryptor.Company = GGlobal.UI.company
                        encryptor.Cashier = GGlobal.UI.Cashier
                        encryptor.CashierPassword = GGlobal.UI.Cashier.Password.Value
                        encryptor.LoginMode = CType(IIf(Adjust, GSale.GDeclaration.AutoLogonModeEnum.AdjustmentMode, GSale.GDeclaration.AutoLogonModeEnum.AutomaticMode), GSale.GDeclaration.AutoLogonModeEnum)
                        ' ShiftPath is set only when a matching sale-side cash state exists for
                        ' the same company, date, user, model, desk and position.
                        If GSaleGSLGlobal_definst.GSL.GetSCashState( _
                            .CompanyCode, .AccountingDate, .UserCode, .CashDeskModelCode, .CashDeskCode, .PositionNumber) Then
                            encryptor.ShiftPath = GSaleGSLGlobal_definst.GSL.SCashState.GetFileName()
                        End If
                        EncodedParams = encryptor.GetEncryptedString()
                    Else
                        ' Sale program format: two-digit password length, password, cashier code,
                        ' then the date as yyyyMMdd, company, user, model, desk and position
                        ' joined by "-"; a 5-character password starts the string with "05".
                        EncodedParams = Len(GGlobal.UI.Cashier.Password.Value).ToString("00") & GGlobal.UI.Cashier.Password.Value & GGlobal.UI.Cashier.Code.Value & "-" & .AccountingDate.Value.ToString("yyyyMMdd") & "-" & .CompanyCode.Value & "-" & .UserCode.Value & "-" & .CashDeskModelCode.Value & "-" & .CashDeskCode.Value & "-" & .PositionNumber
                    End If
                End With
            End If
        Next Index

        ' The selected state is taken out of accounting before launch so the sale program can
        ' adjust it; on failure nothing is launched.
        If Adjust AndAlso Not GAccountGAGlobal_definst.GA.UnLoadCashStates(CCashStates, Failure) Then
            Me.Cursor = Cursors.Default
            GUI.GErrorMessage.Display(GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)
            Exit Sub
        End If

        Dim pro As System.Diagnostics.Process
        Try
            ' Target program and argument prefix depend on IsNewCashDesk: GuiSale gets "adjpos:",
            ' GUICashDesk gets "autologon:".
            Dim cmd As String = GBasic.GGBasic.GetExePath() & "\GuiSale"
            Dim parm As String = "adjpos:" & EncodedParams
            If GBasic.GGBasic.IsNewCashDesk Then
                cmd = GBasic.GGBasic.GetExePath() & "\GUICashDesk"
                parm = "autologon:" & EncodedParams
            End If
            pro = System.Diagnostics.Process.Start(cmd, parm)
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            GUI.GErrorMessage.DisplaySingleMessage(MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.EErrorGuiSale) & vbNewLine & ex.Message)
            Exit Sub
        End Try

        ' This form and its owner are moved 10000 pixels up and the main window is hidden while
        ' the sale program runs; the same offsets are added back below.
        Me.Top -= 10000
        Me.Owner.Top -= 10000
        GGlobal.mdiMainForm.Visible = False

        ' Pumps Windows messages until the child process exits, keeping this UI responsive without
        ' letting the user work in it.
        While Not pro.HasExited
            System.Windows.Forms.Application.DoEvents()
        End While

        GGlobal.mdiMainForm.Visible = True
        Me.Top += 10000
        Me.Owner.Top += 10000
        Me.Refresh()

        ' Adjustment follow-up: re-read the day, keep only the adjusted sale-side state and load
        ' it back into accounting.
        If Adjust Then
            LoadList()
            ' Every sale-side state whose reference differs from the adjusted one is removed, so
            ' exactly one should remain.
            For Each SCashState In CSCashStates
                If SCashState.InternalRef.Value <> CSelCashState Then
                    CSCashStates.Remove(SCashState.InternalRef.Value)
                End If
            Next
            If CSCashStates.Count <> 1 Then
                Me.Cursor = Cursors.Default
                MsgBox("Error: CashState not found after adjustment")
                Exit Sub
            End If
            ' Only CSCashStates, now holding the adjusted state, is loaded; the count outputs go
            ' into Failure and pos.
            If Not GAccountGAGlobal_definst.GA.LoadSCashStates(CSCashStates, GGlobal.UI.company.AutomaticMoreInfoCancel.Value, Failure, pos, NoOp, SkipUpdate, SkipInsert) Then
                Me.Cursor = Cursors.Default
                GUI.GErrorMessage.Display(GAccountGAGlobal_definst.GA.Error, True, "", "", Nothing)
                Exit Sub
            End If
            LoadList()
            Me.Cursor = Cursors.Default
            Me.Refresh()
            MsgBox(MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.EAdjustOK), MsgBoxStyle.Information, MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.ETitleAdjust))
        End If

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Order matters: LoadMessage sets the status texts that LoadList and UpdateContext compare
    ''' against, and the permission flag must be read before LoadList calls UpdateContext.
    ''' </summary>
    Private Sub frmDateLoading_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        GGlobal.mdiMainForm.Cursor = Cursors.WaitCursor
        MyForm.Frm = Me
        MyForm.CenterScreen()
        LoadMessage()

        bCashierAllowAdjustment = GGlobal.UI.Cashier.Allow("SAdjustment")

        GUI.GTDBGrid.SetFlatStyle(List)

        LoadList()

        ' Caption is the day as full weekday, day, short month and year, with the validated label
        ' in parentheses when DayIsValidated is set.
        Text = Day.Value.ToString("dddd d MMM yyyy") & IIf(DayIsValidated, " (" & MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.EValidate) & ")", String.Empty)
        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, CCashStates.Count & " " & StatusMessage & " " & CStr(CCashStates.Count + CSCashStates.Count))
        GGlobal.mdiMainForm.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Fills column captions, button texts and the cached status and message texts from the message
    ''' table.
    ''' </summary>
    Private Sub LoadMessage()

        List.Columns.Item(CCASE).Caption = String.Empty
        List.Columns.Item(CCASHDESK).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.ECCASHDESK)
        List.Columns.Item(CCASHDESKMODEL).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.ECCASHDESKMODEL)
        List.Columns.Item(CCASHIER).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.ECCASHIER)
        List.Columns.Item(CPOSITION).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.ECPOSITION)
        List.Columns.Item(CSTATUS).Caption = MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.ECSTATUS)
        cmdClose.Text = MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.EcmdClose)
        SLoad = MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.ELoad)
        SUnLoad = MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.EunLoad)
        SState = MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.eState)
        SSaleOp = MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.eSaleOp)
        SOrderOp = MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.eOrderOp)
        SPayOp = MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.ePayOp)
        SDont = MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.eDont)
        SResLoad = MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.eResLoad)
        SResUnload = MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.eResUnload)
        STitleLoad = MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.etitleload)
        STitleUnload = MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.etitleunload)
        FraPos.Text = MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.efrapos)
        cmdLoad.Text = MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.ecmdload)
        cmdUnload.Text = MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.ecmdunload)
        StatusMessage = MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.eStatusmessage)
        cmdAdjust.Text = MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.EcmdAdjust)
        cmdConsult.Text = MMessage.FindMessage(EUIAccountDomain.EUIADDateLoading, Label.EcmdConsult)
    End Sub

    ''' <summary>
    ''' Clears the status bar text this form wrote.
    ''' </summary>
    Private Sub frmDateLoading_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed

        GGlobal.mdiMainForm.MyStatusBar.State(GUI.GDeclaration.SBStateErrors.SBSEReady, String.Empty)

    End Sub

    ''' <summary>
    ''' Rebuilds both collections and the X array from storage, sorts the rows by the current header
    ''' choice, binds them to the grid and refreshes button states. Any checkbox edits are reset,
    ''' because checks are re-derived from status.
    ''' </summary>
    Private Sub LoadList()
        Dim Finished As Boolean
        Dim SDescription As String
        Dim ALL As New System.Collections.Generic.List(Of cdk)

        SDescription = String.Empty

        CSCashStates = New GSale.GCollectionGSCashState
        CCashStates = New GAccount.GCollectionGCashState

        X = New GUI.GXArray

        Dim CashState As New GAccount.GCashState
        ' FindFirst/FindNext fill the passed object and return False at the end; a new object is
        ' created each time because the collection keeps the previous one.
        Finished = GAccountGAGlobal_definst.GA.FindFirstCashState(GGlobal.UI.company.Code, Day, CashState)
        While Finished
            CCashStates.Add(CashState, CashState.InternalRef.Value, Nothing, Nothing)
            CashState = New GAccount.GCashState
            Finished = GAccountGAGlobal_definst.GA.FindNextCashState(GGlobal.UI.company.Code, Day, CashState)
        End While

        Dim SCashState As New GSale.GSCashState
        Finished = GSaleGSLGlobal_definst.GSL.FindFirstSCashStateWithDate(GGlobal.UI.company.Code, Day, True, SDescription, SCashState)
        While Finished
            ' Bitmask test: sale-side states with the Archived flag set are not listed.
            If (SCashState.Status And GSale.GDeclaration.SCashStateStatus.Archived) <> GSale.GDeclaration.SCashStateStatus.Archived Then
                CSCashStates.Add(SCashState, SCashState.InternalRef.Value, Nothing, Nothing)
            End If
            SCashState = New GSale.GSCashState
            Finished = GSaleGSLGlobal_definst.GSL.FindNextSCashStateWithDate(GGlobal.UI.company.Code, Day, True, SDescription, SCashState)
        End While

        Dim NbOfRows As Int32 = CCashStates.Count + CSCashStates.Count
        For Each CashState In CCashStates
            Dim Entry As New cdk()
            Entry.CashDeskCode = CashState.CashDeskCode.Value
            Entry.CashDeskModelCode = CashState.CashDeskModelCode.Value
            ' Account-side rows start unchecked and sale-side rows start checked, so pressing Load
            ' straight away loads every listed sale-side state.
            Entry.Chk = False
            Entry.InternalRef = CashState.InternalRef.Value
            Entry.PositionNumber = CashState.PositionNumber
            Entry.Status = SLoad
            Entry.UserCode = CashState.UserCode.Value
            ALL.Add(Entry)
        Next
        For Each SCashState In CSCashStates
            Dim Entry As New cdk()
            Entry.CashDeskCode = SCashState.CashDeskCode.Value
            Entry.CashDeskModelCode = SCashState.CashDeskModelCode.Value
            Entry.Chk = True
            Entry.InternalRef = SCashState.InternalRef.Value
            Entry.PositionNumber = SCashState.PositionNumber
            Entry.Status = SUnLoad
            Entry.UserCode = SCashState.UserCode.Value
            ALL.Add(Entry)
        Next

        ' Rows 0 to NbOfRows-1 and columns 0 to 6, one row per collected cash state.
        X.Redim(0, NbOfRows - 1, 0, 6)
        ALL.Sort(AddressOf CompareCdk)

        Dim i As Integer = 0
        For Each Entry As cdk In ALL
            X.Value(i, CREF) = Entry.InternalRef
            X.Value(i, CCASHDESK) = Entry.CashDeskCode
            X.Value(i, CCASHDESKMODEL) = Entry.CashDeskModelCode
            X.Value(i, CCASHIER) = Entry.UserCode
            X.Value(i, CPOSITION) = Entry.PositionNumber
            X.Value(i, CSTATUS) = Entry.Status
            ' The checkbox is derived from status, not from Entry.Chk: sale-side rows are checked.
            X.Value(i, CCASE) = (Entry.Status = SUnLoad)
            i += 1
        Next
        UpdateContext()
        X.BindToGrid(List)
        List.Refresh()

        ' Called after both scans finish.
        GSaleGSLGlobal_definst.GSL.DisconnectSCashState()

    End Sub

    ''' <summary>
    ''' Shared, so the sort column and direction persist across instances of the form; the default
    ''' of 1 is the status column.
    ''' </summary>
    Private Shared colOrder As Int16 = 1
    Private Shared descOrder As Boolean = False
    ''' <summary>
    ''' Comparison for List.Sort: Nothing sorts first, the position column compares numerically, and
    ''' other columns compare their text with String.CompareTo. For example, positions 2 and 10
    ''' order as 2 then 10, whereas their text would put "10" first. An unknown column makes s1
    ''' equal to s2, so all rows compare equal. descOrder negates the result.
    ''' </summary>
    Private Shared Function CompareCdk(ByVal c1 As cdk, ByVal c2 As cdk) As Integer
        Dim result As Integer = 0
        If c1 Is Nothing Then
            result = If(c2 Is Nothing, 0, -1)
        ElseIf c2 Is Nothing Then
            result = 1
        Else
            Dim s1 As String = String.Empty
            Dim s2 As String = String.Empty
            Select Case colOrder
                Case CREF
                    s1 = c1.InternalRef
                    s2 = c2.InternalRef
                Case CCASHDESK
                    s1 = c1.CashDeskCode
                    s2 = c2.CashDeskCode
                Case CCASHDESKMODEL
                    s1 = c1.CashDeskModelCode
                    s2 = c2.CashDeskModelCode
                Case CCASHIER
                    s1 = c1.UserCode
                    s2 = c2.UserCode
                Case CSTATUS, CCASE
                    s1 = c1.Status
                    s2 = c2.Status
                Case CPOSITION
                    s1 = c1.PositionNumber.ToString()
                    s2 = c2.PositionNumber.ToString()
                Case Else
                    s1 = s2
            End Select
            result = If(colOrder = CPOSITION, c1.PositionNumber.CompareTo(c2.PositionNumber), s1.CompareTo(s2))
        End If
        If descOrder Then
            result *= -1
        End If
        Return result
    End Function

    ''' <summary>
    ''' Derives button states from the checked rows. Selected means any checked sale-side row, and
    ''' Loadable means any checked account-side row. NbUnloaded counts checked account-side rows:
    ''' with two checked, Unload can be enabled but Adjust and Consult cannot.
    ''' </summary>
    Private Sub UpdateContext()

        Dim NB As Short
        Dim RowIndex As Short
        Dim Selected As Boolean

        Dim Loadable As Boolean
        Dim NbUnloaded As Short

        ' Relies on X having exactly this many rows, which holds because LoadList sized it from
        ' the same two counts.
        NB = CSCashStates.Count + CCashStates.Count
        Selected = False
        Loadable = False

        For RowIndex = 0 To NB - 1
            If (X.Value(RowIndex, CCASE) = True) And (X.Value(RowIndex, CSTATUS) = SUnLoad) Then
                Selected = True
            End If
            If X.Value(RowIndex, CCASE) = True And X.Value(RowIndex, CSTATUS) = SLoad Then
                NbUnloaded = NbUnloaded + 1
                Loadable = True
            End If
        Next RowIndex

        cmdAdjust.Enabled = bCashierAllowAdjustment And (NbUnloaded = 1) And Not DayIsValidated
        cmdLoad.Enabled = (Selected And Not DayIsValidated) And LoadingUnloadingAllowed
        cmdUnload.Enabled = Loadable And Not DayIsValidated And LoadingUnloadingAllowed
        ' Consult ignores DayIsValidated and the cashier permission, unlike Adjust.
        cmdConsult.Enabled = (NbUnloaded = 1)

    End Sub

    ''' <summary>
    ''' Copies only checkbox edits back into X, using the grid bookmark as the X row index, then
    ''' re-evaluates the buttons.
    ''' </summary>
    Private Sub List_AfterColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles List.AfterColUpdate

        Dim Row As Short

        Row = List.Bookmark
        If e.ColIndex = CCASE Then X.Value(Row, e.ColIndex) = List.Columns(e.ColIndex).Value
        UpdateContext()

    End Sub

    ''' <summary>
    ''' Colours rows by side: red for sale-side and blue for account-side, but magenta for every row
    ''' when there are no account-side states.
    ''' </summary>
    Private Sub List_FetchRowStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles List.FetchRowStyle
        If X.NumberOfRows <> 0 Then
            If CCashStates.Count = 0 Then
                e.CellStyle.ForeColor = Color.Magenta
            Else
                If X.Value(e.Row, CSTATUS) = SUnLoad Then
                    e.CellStyle.ForeColor = Color.Red
                Else
                    e.CellStyle.ForeColor = Color.Blue
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clicking the current sort column toggles the direction; a different column sorts ascending.
    ''' LoadList then re-reads from storage, so unsaved checkbox changes are lost.
    ''' </summary>
    Private Sub List_HeadClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles List.HeadClick

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        If e.ColIndex = colOrder Then
            descOrder = Not descOrder
        Else
            descOrder = False
        End If
        colOrder = e.ColIndex
        LoadList()
        Me.Cursor = System.Windows.Forms.Cursors.Default

    End Sub

End Class
