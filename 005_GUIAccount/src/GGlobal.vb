' Holds the accounting UI's shared state and its entry point. main either shows a connection
' dialog and then runs the MDI main window, or, when command-line arguments are given, loads one
' day's cash states unattended and mails the run log. ShowForm loops over modal list dialogs
' through the shared FormToShow and ShowAction fields; GAbstractFormList.ShowMdi sets both and
' then closes itself, so the loop can open or focus an MDI child. The criteria helpers fill report
' criteria collections and build their display strings, and InsertInfo keeps entries that share a
' criterion code next to each other.
Option Strict Off
Option Explicit On
Imports GBasic
Imports GBasicCS
Imports GData
Imports GAccount
Imports GSale
Imports GUI
Imports GReport
Imports Skidata.Internationalization

Module GGlobal

    ''' <summary>
    ''' Created by main only on the manual path; ShowForm's EShowMdi branch and
    ''' GAbstractFormList.IsOpen both read it.
    ''' </summary>
    Public mdiMainForm As frmAccount

    Public MGUIAccount As New GMGUIAccount

    ''' <summary>
    ''' Created in main before Init is called; RunAuto, LoadCSFromTo and the mail helpers read the
    ''' company and cashier from it.
    ''' </summary>
    Public UI As GGUIAccount

    Public MMessage As GMMessage
    Public MHelp As GMHelp

    Public MDB As GMDB

    Public Config As GConfig

    ''' <summary>The error object that frmRefUnitBookList clears before a delete or a count: VB's Err.</summary>
    Public ReadOnly Property CErr() As ErrObject
        Get
            Return Err()
        End Get
    End Property

    ''' <summary>
    ''' Keyed string store used by ChangeCurRows, GetCurRows and SaveCurRows; it must be assigned
    ''' before any of them runs.
    ''' </summary>
    Public CurRows As Collection
    Public bUnloadBecauseDongle As Boolean

    ''' <summary>
    ''' Column width passed to GB.Tabul when MakeMoreInfoSColCrit pads each criterion label.
    ''' </summary>
    Const TABINFO As Short = 17
    ''' <summary>
    ''' Outcome of the automatic run. LoadCSFromTo sets it from IsSeasonCurrent and clears it when a
    ''' day is already validated, when a load fails or when no rows are written. RunAuto then passes
    ''' it to InitMailParam to pick the recipients.
    ''' </summary>
    Public IsAutoOK As Boolean
    ''' <summary>
    ''' Opened by LoadCSFromTo in a time-stamped folder; InitMailParam attaches its file to the
    ''' mail.
    ''' </summary>
    Private Log As New GLogFile

    ''' <summary>
    ''' FormToShow and ShowAction are written by the open dialog and read by ShowForm once
    ''' ShowDialog returns.
    ''' </summary>
    Public FormToShow As Form
    Public ShowAction As EShowAction
    Public Enum EShowAction
        ECancel
        EShowList
        EShowNew
        EShowMdi
        EFocusMdi
    End Enum

    ''' <summary>
    ''' Tells a newly shown MDI child what to launch. HandleShowReport reads it and then resets it
    ''' to ENone.
    ''' </summary>
    Public Enum EShowMdiAction
        ENone
        EDisplayReport
        EDisplayGraphic
    End Enum

    ''' <summary>
    ''' Each EShowList pass resets ShowAction to ECancel before it shows the list, so closing the
    ''' list without making a choice ends the loop. Example: the list sets EShowNew along with a new
    ''' FormToShow; that form is shown modally and the list then comes back. EShowMdi and EFocusMdi
    ''' show the child without blocking and leave the loop.
    ''' </summary>
    Public Sub ShowForm(ByVal frmList As Form)

        ShowAction = EShowAction.EShowList
        Do
            Select Case ShowAction
                Case EShowAction.ECancel
                    Exit Do
                Case EShowAction.EShowList
                    ShowAction = EShowAction.ECancel
                    FormToShow = frmList
                    FormToShow.ShowDialog()
                Case EShowAction.EShowNew
                    ' Set before the dialog opens, so the new form can still replace this choice
                    ' while it is shown.
                    ShowAction = EShowAction.EShowList
                    FormToShow.ShowDialog()
                Case EShowAction.EShowMdi
                    ' The child is modeless, so the loop has to end here instead of waiting on it.
                    FormToShow.MdiParent = mdiMainForm
                    FormToShow.Show()
                    Exit Do
                Case EShowAction.EFocusMdi
                    FormToShow.WindowState = FormWindowState.Normal
                    FormToShow.Focus()
                    Exit Do
            End Select
        Loop

    End Sub

    ''' <summary>
    ''' With no arguments the run is manual and the main window opens only when the connect dialog
    ''' returns OK. Any argument switches to RunAuto. The Finally block disposes the resource
    ''' manager on every path, including the early returns.
    ''' </summary>
    <STAThread()> Sub main()

        HandleException.ActivateExceptionHandler()

        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)

        Try
            ' The returned array includes this process, so an upper bound above zero means another
            ' instance with the same name is already running.
            If UBound(System.Diagnostics.Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)) > 0 Then Return
            UI = New GGUIAccount()

            Dim args As ObjectModel.ReadOnlyCollection(Of String) = My.Application.CommandLineArgs

            Dim bManual As Boolean = (args.Count = 0)
            If (Not UI.Init(bManual)) Then Return

            If bManual Then
                Dim frm As New frmConnect()
                If frm.ShowDialog() = DialogResult.OK Then
                    mdiMainForm = New frmAccount
                    Application.Run(mdiMainForm)
                End If
            Else
                RunAuto(args)
            End If

        Finally
            ResourceFileManager.MyInstance.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' The first argument, trimmed but with its case kept, is the company code. Any argument
    ''' starting with "accdate", in any case, gives a day offset from today; when several do, the
    ''' last one wins. Mail is sent only if the company is found, GA.Init succeeds and InitMailParam
    ''' finds a sender, a server and recipients.
    ''' </summary>
    Private Sub RunAuto(ByVal Args As ObjectModel.ReadOnlyCollection(Of String))

        Dim StrCompany As String = String.Empty
        Dim StrReceiver As String = String.Empty
        Dim strDate As String = String.Empty

        For i As Integer = 0 To Args.Count - 1
            ' Lowercased only for the prefix test; strDate keeps the argument's original text.
            Dim CurArg As String = Trim(Args(i).ToLower)
            If i = 0 Then
                StrCompany = Trim(Args(i))
            End If

            If CurArg.StartsWith("accdate") Then
                strDate = Args(i)
            End If

        Next i

        Dim confirmParam As GUI.MSMailParam = Nothing

        Dim bFind As Boolean
        bFind = GDataGDGlobal_definst.GD.FindCompany(New GBString(StrCompany), UI.company)
        If bFind Then

            'Creating a Notifytion ball
            Dim notif As NotifyIcon = New System.Windows.Forms.NotifyIcon()
            Dim frm As frmDateLoading = New frmDateLoading()

            ' Shows a tray icon with the loading form's icon while the load runs; it is disposed
            ' once the load is done.
            notif.Icon = frm.Icon
            notif.Visible = True

            ' The automatic run acts under a fixed cashier code and name that belong to the
            ' selected company.
            UI.Cashier.CompanyCode.Value = UI.company.Code.Value
            UI.Cashier.Code.Value = "AUTO"
            UI.Cashier.Name.Value = "AutoRun"

            Dim CurDate As GBDate = New GBDate(Today())

            ' Example: "accdate=-1" leaves "-1" after the '='. That text parses to -1, so the day
            ' before today is loaded; text that does not parse keeps today.
            If (Not String.IsNullOrEmpty(strDate) AndAlso strDate.IndexOf("="c) > 0) Then

                strDate = strDate.Substring(strDate.IndexOf("="c) + 1)
                Dim nb As Integer

                If (Integer.TryParse(strDate, nb)) Then
                    CurDate.Value = CurDate.Value.AddDays(nb)
                End If

            End If

            Dim bFindComp As Boolean

            bFindComp = GAccountGAGlobal_definst.GA.Init(UI.company.Code)

            If bFindComp Then
                ' The same date is passed as start and end, so the loop covers exactly one day.
                LoadCSFromTo(CurDate, CurDate)
                confirmParam = InitMailParam(IsAutoOK)
            End If

            notif.Dispose()
        End If

        If (Not confirmParam Is Nothing) Then

            GUI.GGUI.SendToEMail(confirmParam)

        End If

    End Sub

#Region "Date Loading"

    ''' <summary>
    ''' Loads the days from StartDate through EndDate, both included. The loop advances its own
    ''' GBDate, strDateLoaded, so StartDate and EndDate are not moved, and RunAuto can pass one
    ''' object as both. For each day it collects the account cash states, then the sale cash states,
    ''' and hands the sale states to GA.LoadSCashStates. A failed day is logged and the next day is
    ''' still processed.
    ''' </summary>
    Private Sub LoadCSFromTo(ByRef StartDate As GBDate, ByRef EndDate As GBDate)

        Dim strDate As String
        Dim NbRowWritten As Integer
        Dim TotalRowWritten As Integer = 0
        Dim NbRowRead As Integer
        Dim NbRowDeleted As Integer
        Dim NbRowAdded As Integer
        Dim NbRowNotAdded As Integer
        Dim OK As Boolean
        Dim sStatus As String = String.Empty
        Dim cl As GCollectionGCashState
        Dim cashState As GCashState
        Dim clSCS As GSale.GCollectionGSCashState
        Dim scashState As GSale.GSCashState
        Dim strDateLoaded As GBDate = New GBDate()

        strDate = MMessage.FindMessage(EUIAccountDomain.EUIADLoading, 13)
        Dim strCurDate As String = MMessage.FindMessage(EUIAccountDomain.EUIADLoading, 15)
        strDateLoaded.Value = StartDate.Value

        ' Log path: GB.GPath\History\LoadShift\ then the current time as yyyyMMddHHmm with "00"
        ' appended, then log.txt.
        Log.Init(GBasicGBGlobal_definst.GB.GPath & "\History\LoadShift\" & Now.ToString("yyyyMMddHHmm") & "00\log.txt")
        Log.Log(strDate & StartDate.DateFormatString() & " -> " & EndDate.DateFormatString(), True, True)

        ' A season that is not current stops the run before any day is read.
        IsAutoOK = GBasicGBGlobal_definst.GB.IsSeasonCurrent

        If (Not IsAutoOK) Then
            Log.Log(MMessage.FindMessage(EUIAccountDomain.EUIADGGlobal, Elabel.ERRNotCurrent), True, True)
            Exit Sub
        End If

        Do While strDateLoaded.IsInfOrEgalTo(EndDate)
            clSCS = New GCollectionGSCashState()
            cl = New GCollectionGCashState()

            cashState = New GCashState()
            OK = GAccountGAGlobal_definst.GA.FindFirstCashState(UI.company.Code, strDateLoaded, cashState)

            While (OK)
                cl.Add(cashState, cashState.InternalRef.Value)

                ' A fresh object is created before each fetch, so the one just added to cl is not
                ' filled again by the next lookup.
                cashState = New GCashState()
                OK = GAccountGAGlobal_definst.GA.FindNextCashState(UI.company.Code, strDateLoaded, cashState)
            End While

            If (GDataGDGlobal_definst.GD.GDConfig.FrenchFiscalRule AndAlso cl.Count > 0) Then

                For Each Act As GCashState In cl

                    ' Under the French fiscal rule, a single cash state with bit 64 set makes the
                    ' code log the day as validated. It then closes the log and stops the whole
                    ' run, so later days and the zero-row check are skipped.
                    If ((Act.Status And 64) = 64) Then
                        Log.Log(MMessage.FindMessage(EUIAccountDomain.EUIADLoading, 14) & strDateLoaded.DateFormatString, True, True)
                        Log.Log("Journée validée", True, True)
                        Log.CloseLog()
                        IsAutoOK = False
                        Exit Sub
                    End If

                Next Act

            End If

            scashState = New GSale.GSCashState

            OK = GSaleGSLGlobal_definst.GSL.FindFirstSCashStateWithDate(UI.company.Code, strDateLoaded, True, sStatus, scashState)

            While (OK)
                ' Sale cash states with bit 8 set are left out of the load.
                If ((scashState.Status And 8) <> 8) Then
                    clSCS.Add(scashState, scashState.InternalRef.Value)
                End If

                scashState = New GSale.GSCashState
                OK = GSaleGSLGlobal_definst.GSL.FindNextSCashStateWithDate(UI.company.Code, strDateLoaded, True, sStatus, scashState)
            End While

            ' Called even when clSCS is empty. The counts come back through the ByRef arguments,
            ' and only NbRowWritten is logged and added to the total.
            OK = GAccountGAGlobal_definst.GA.LoadSCashStates(clSCS, UI.company.AutomaticMoreInfoCancel.Value, NbRowWritten, NbRowDeleted, NbRowRead, NbRowAdded, NbRowNotAdded)
            Log.Log("-----> " & strDateLoaded.DateFormatString() & "  " & strCurDate & NbRowWritten, True, True)

            ' Failure shows the GA error, logs it and clears IsAutoOK, but the loop still moves on
            ' to the next day.
            If Not OK Then
                GErrorMessage.Display(GAccountGAGlobal_definst.GA.Error)

                Log.Log(MMessage.FindMessage(EUIAccountDomain.EUIADLoading, 14) & strDateLoaded.DateFormatString, True, True)
                Log.Log(GAccountGAGlobal_definst.GA.Error.message.Message, True, True)
                IsAutoOK = False
            End If

            strDateLoaded.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Day, 1, strDateLoaded.Value)

            TotalRowWritten = TotalRowWritten + NbRowWritten
        Loop

        ' Zero rows written over the whole range counts as a failed run, even when no error was
        ' raised.
        If (TotalRowWritten = 0) Then
            IsAutoOK = False
        Else
            strDate = MMessage.FindMessage(EUIAccountDomain.EUIADLoading, 16)
            Log.Log(strDate, True, True)
        End If

        Log.CloseLog()

    End Sub

#Region "Mail"

    ''' <summary>
    ''' The log file is attached, and the subject and body are both the localized subject followed
    ''' by the current date and time. Nothing is returned, with a log entry, when the company has no
    ''' sender address or server name, or when GetMailToList returns no recipients.
    ''' </summary>
    Private Function InitMailParam(ByVal AllIsOK As Boolean) As GUI.MSMailParam

        Dim Param As New GUI.MSMailParam

        Param.MSMail_AttachmentName = Log.GetFilePath
        Param.MSMail_DeliveryNotification = False
        Param.MSMail_From = UI.company.Mail.Value

        If String.IsNullOrEmpty(Param.MSMail_From) Then
            Log.Log(MMessage.FindMessage(EUIAccountDomain.EUIADGGlobal, Elabel.ERRNoSender), True, True)
            Return Nothing
        End If

        Dim sMessage As String = MMessage.FindMessage(EUIAccountDomain.EUIADGGlobal, Elabel.ESubject) & " " & Now.ToShortDateString & " " & Now.ToShortTimeString

        Param.MSMail_Message = sMessage
        Param.MSMail_Password = UI.company.MailServerPwd.Value
        Param.MSMail_Port = UI.company.MailServerPort
        Param.MSMail_Server = UI.company.MailServerName.Value
        If String.IsNullOrEmpty(Param.MSMail_Server) Then
            Log.Log(MMessage.FindMessage(EUIAccountDomain.EUIADGGlobal, Elabel.ERRNoServer), True, True)
            Return Nothing
        End If

        Param.MSMail_SSL = UI.company.MailSSL.Value
        Param.MSMail_Subject = sMessage
        Param.MSMail_ToList = GetMailToList(AllIsOK)
        If String.IsNullOrEmpty(Param.MSMail_ToList) Then
            Log.Log(MMessage.FindMessage(EUIAccountDomain.EUIADGGlobal, Elabel.ERRNoReceiver), True, True)
            Return Nothing
        End If

        Param.MSMail_User = UI.company.MailServerLogin.Value

        Return Param

    End Function

    ''' <summary>
    ''' These values are message numbers within message group EUIADGGlobal.
    ''' </summary>
    Private Enum Elabel
        ERRNotCurrent = 1
        ERRNoSender = 2
        ESubject = 3
        ERRNoServer = 4
        ERRNoReceiver = 5
    End Enum

    ''' <summary>
    ''' OK runs go to cashiers set for an alert on every verification, failed runs to those set for
    ''' an alert on error. Their addresses are joined with ";": cashiers with "a" and "b" give
    ''' "a;b". A Nothing or empty list gives an empty string.
    ''' </summary>
    Private Function GetMailToList(ByVal AllIsOk As Boolean) As String

        Dim strMail As String = String.Empty
        Dim advertType As GCashier.EMailAdvertType

        If (AllIsOk) Then
            advertType = GCashier.EMailAdvertType.OnEveryVerification
        Else
            advertType = GCashier.EMailAdvertType.OnError
        End If

        Dim lstCashiers As List(Of GData.GCashier) = GDataGDGlobal_definst.GD.GetCashiersWithComptaMailAlert(UI.company.Code, advertType)
        If (lstCashiers Is Nothing OrElse lstCashiers.Count = 0) Then Return strMail

        Dim IsFirst As Boolean = True

        For Each Act As GData.GCashier In lstCashiers

            If (Not IsFirst) Then
                strMail += ";"
            End If

            strMail += Act.Mail.Value
            IsFirst = False

        Next Act

        Return strMail

    End Function

#End Region

#End Region

    ''' <summary>
    ''' On Error Resume Next makes Remove harmless for a key that is not stored, so the pair acts as
    ''' insert-or-replace; any failure in Add is ignored too.
    ''' </summary>
    Public Sub ChangeCurRows(ByRef key As String, ByRef v As String)

        On Error Resume Next
        CurRows.Remove(key)
        CurRows.Add(v, key)

    End Sub

    ''' <summary>
    ''' CurRows.Item raises an error when the key is missing, because no error handling is set here.
    ''' </summary>
    Public Function GetCurRows(ByRef key As String) As String

        GetCurRows = CurRows.Item(key)

    End Function

    ''' <summary>
    ''' Stores v only when nbr is positive; otherwise the key is set to an empty string.
    ''' </summary>
    Public Sub SaveCurRows(ByRef key As String, ByRef nbr As Short, ByRef v As String)

        If (nbr > 0) Then
            ChangeCurRows(key, v)
        Else
            ChangeCurRows(key, "")
        End If

    End Sub

    ''' <summary>
    ''' Base for MDI report windows. A list form fills RCode and RLabel from its grid, and IsOpen
    ''' matches windows by exact type and trimmed RCode.
    ''' </summary>
    Friend Class AbstractMDIForm

        Inherits Form

        Public RCode As New GBString
        Public RLabel As New GBString
        Public Create As Boolean

        Public DisplayReportAction As EShowMdiAction

        ''' <summary>
        ''' Builds a launcher for the report or graphic handler that DisplayReportAction selects,
        ''' then resets the action to ENone, so later calls do nothing until a list form sets it
        ''' again. A graphic request with no graphic handler launches nothing. The Static local
        ''' keeps the last launcher referenced for this form.
        ''' </summary>
        Public Sub HandleShowReport(ByVal HandleReport As GUI.GLaunch.LaunchEventHandler, Optional ByVal HandleGraphic As GUI.GLaunch.LaunchEventHandler = Nothing)

            Static Launcher As GUI.GLaunch

            Select Case DisplayReportAction
                Case EShowMdiAction.EDisplayReport
                    Launcher = New GUI.GLaunch(HandleReport)
                Case EShowMdiAction.EDisplayGraphic
                    If (Not HandleGraphic Is Nothing) Then Launcher = New GUI.GLaunch(HandleGraphic)
            End Select

            DisplayReportAction = EShowMdiAction.ENone
        End Sub

    End Class

#Region " Global TAble "

    ''' <summary>
    ''' The label is looked up with the untrimmed XCrit, while the stored code is trimmed. The value
    ''' is set only when XValue is non-empty, and Egality is True only for EEgal.
    ''' </summary>
    Public Sub FillMIColCrit(ByVal XCrit As String, ByVal XEgality As EEgalCriteria, ByVal XValue As String, ByVal XName As String, ByRef LabelInfos As GCollectionString, ByRef Infos As GCollectionGCriteria, ByRef nbInfo As Short)

        Dim Crit As New GReport.GCriteria

        Crit.Criteria.Value = Trim(XCrit)
        Crit.Label.Value = LabelInfos.Item(XCrit)
        If XValue <> "" Then Crit.Value.Value = Trim(XValue)
        Crit.Egality.Value = (XEgality = EEgalCriteria.EEgal)
        Crit.Name.Value = Trim(XName)

        InsertInfo(Crit, Infos, nbInfo)

    End Sub

    <Obsolete()> _
    Public Sub FillMIColCrit(ByVal XCrit As String, ByVal XEgality As EEgalCriteria, ByVal XValue As String, ByRef LabelInfos As GCollectionString, ByRef Infos As GCollectionGCriteria, ByRef nbInfo As Short)

        Dim Crit As New GReport.GCriteria

        Crit.Criteria.Value = Trim(XCrit)
        Crit.Label.Value = LabelInfos.Item(XCrit)
        If XValue <> "" Then Crit.Value.Value = Trim(XValue)
        Crit.Egality.Value = (XEgality = EEgalCriteria.EEgal)

        InsertInfo(Crit, Infos, nbInfo)

    End Sub

    ''' <summary>
    ''' Keeps entries with the same criterion code together and counts distinct codes in nbInfo. A
    ''' new code is added at the end: nbInfo becomes 1 for an empty collection and is otherwise
    ''' incremented. A code already present leaves nbInfo unchanged, and the new entry is placed
    ''' relative to the first match, or to the last entry of the matching run when their Egality
    ''' values differ the other way.
    ''' </summary>
    Private Sub InsertInfo(ByRef crit As GReport.GCriteria, ByRef Infos As GCollectionGCriteria, ByRef nbInfo As Short)

        Dim i As Integer
        Dim j As Short
        Dim FoundI As Short = -1

        For i = 1 To Infos.Count
            If Infos.Item(i).Criteria.Value = crit.Criteria.Value Then
                FoundI = i
                Exit For
            End If
        Next

        If FoundI = -1 Then
            If Infos.Count = 0 Then
                nbInfo = 1
                Infos.Add(crit)
            Else
                nbInfo = nbInfo + 1
                Infos.Add(crit, , , Infos.Count)
            End If
            Exit Sub
        End If

        If Infos.Item(FoundI).Egality.Value = crit.Egality.Value Then

            Infos.Add(crit, , , FoundI)

        ElseIf Infos.Item(FoundI).Egality.Value = False And crit.Egality.Value = True Then

            Infos.Add(crit, , FoundI)

        Else
            ' After Exit For, i still equals the first match, so this walks the adjacent run of
            ' the same code and leaves FoundI at its last index.
            For j = i To Infos.Count

                If Infos.Item(j).Criteria.Value = crit.Criteria.Value Then
                    FoundI = j

                Else
                    Exit For
                End If

            Next
            Infos.Add(crit, , , FoundI)
        End If

    End Sub

    ''' <summary>
    ''' Does nothing unless RCrit equals XCrit, so callers can pass every criterion and keep one
    ''' type. Example: with SCrit "A", value "B,C" and EDifferent, SCrit becomes "A,(-)B,(-)C". With
    ''' Label True, contract type labels are appended instead.
    ''' </summary>
    Public Sub FillColCrit(ByVal XCrit As EReportCriteria, ByVal XEgality As EEgalCriteria, ByVal XValue As String, ByVal XName As String, ByVal RCrit As EReportCriteria, ByRef ColCrit As GReport.GCollectionGCriteria, ByRef SCrit As String, Optional ByRef Label As Boolean = False)

        If RCrit <> XCrit Then Exit Sub
        Dim Crit As New GReport.GCriteria

        Crit.Value.Value = Trim(XValue)
        Crit.Egality.Value = (XEgality = EEgalCriteria.EEgal)
        Crit.Name.Value = Trim(XName)
        If Trim(SCrit) <> "" Then SCrit = SCrit & ","
        If Label = False Then
            SCrit = SCrit & PrepareSColCrit(Crit.Value.Value, Crit.Egality.Value)
        Else
            SCrit = SCrit & GetContractTypeLabels(Crit.Value.Value)
        End If
        ColCrit.Add(Crit)

    End Sub

    ''' <summary>
    ''' Each trimmed code from the comma list is looked up in message group 60, and the results are
    ''' joined with ", ". A null or empty value gives an empty string.
    ''' </summary>
    Public Function GetContractTypeLabels(ByVal XValue As String) As String

        Dim l As String = String.Empty

        If Not String.IsNullOrEmpty(XValue) Then

            Dim crCT() As String = XValue.Split(","c)

            If Not crCT Is Nothing AndAlso crCT.Length > 0 Then

                Dim crCTmM() As String = New String(crCT.Length - 1) {}
                For i As Integer = 0 To crCT.Length - 1

                    crCTmM(i) = Trim(crCT(i))

                    If Not String.IsNullOrEmpty(l) Then
                        l += ", "
                    End If

                    l += GDataGDGlobal_definst.GD.MMessage.FindMessage(60, Trim(crCT(i)))

                Next i

            End If

        End If

        Return l

    End Function

    ''' <summary>
    ''' d starts non-empty so the loop runs at least once. Each pass splits b at "," into c and d,
    ''' prefixes c with "(-)" when Egality is False, adds a comma while d is still non-empty and
    ''' then goes on with d. Example: "X, Y" not equal gives "(-)X,(-)Y".
    ''' </summary>
    Public Function PrepareSColCrit(ByRef Criteria As String, ByRef Egality As Boolean) As String

        Dim b As New GBString
        Dim c As String = String.Empty
        Dim d As String
        Dim e As String = String.Empty

        b.Value = Trim(Criteria)
        d = "A"
        While Trim(d) <> String.Empty
            b.Separate(",", c, d)
            If Egality = False Then e = e & "(-)"
            e = e & Trim(c) & IIf(Trim(d) = String.Empty, String.Empty, ",")
            b.Value = d
        End While
        PrepareSColCrit = e

    End Function

    Public Sub MakeMoreInfoSColCrit(ByRef Infos As GReport.GCollectionGCriteria, ByRef SInfos As String)

        Dim i As Short
        Dim Info As String

        Dim OldCrit As String = String.Empty

        SInfos = "FRHInfo=' "

        For i = 1 To Infos.Count
            If Infos.Item(i).Criteria.Value <> OldCrit Then
                OldCrit = Infos.Item(i).Criteria.Value
                If i > 1 Then SInfos = SInfos & "' + {@FVbCrlf} + ' "
                Info = GBasicGBGlobal_definst.GB.Tabul(Infos.Item(i).Label.VBtoCR(), TABINFO) & " :"
                Info = GBasicGBGlobal_definst.GB.VBtoCR(Info) & " "
                SInfos = SInfos & Info
            Else
                SInfos = SInfos & ", "
            End If
            SInfos = SInfos & PrepareSColCrit(Infos.Item(i).Value.VBtoCR(), Infos.Item(i).Egality.Value)
        Next

        SInfos = SInfos & "'"

    End Sub

    ''' <summary>
    ''' Moves each equal criterion from position 2 onward to the front; the item at position 1
    ''' already sits there. Removing at i and inserting at 1 keeps i pointing at the next item.
    ''' Example: [N1,E2,E3] becomes [E2,N1,E3], then [E3,E2,N1].
    ''' </summary>
    Private Sub SortCollection(ByRef myCollec As GReport.GCollectionGCriteria)

        Dim Crit As New GReport.GCriteria
        Dim i As Short

        For i = 2 To myCollec.Count

            Crit = myCollec.Item(i)
            If Crit.Egality.Value = True Then
                myCollec.Remove(i)
                myCollec.Add(Crit, , 1)
            End If

        Next

    End Sub

    ''' <summary>
    ''' An empty collection is replaced by Nothing for the caller and SLimit becomes "*". Otherwise
    ''' equal criteria are moved first and SLimit is cut to 200 characters.
    ''' </summary>
    Public Sub CheckColCrit(ByRef Limits As GReport.GCollectionGCriteria, ByRef SLimit As String)

        If Limits.Count = 0 Then
            Limits = Nothing
            SLimit = "*"
            Exit Sub

        End If
        SortCollection(Limits)
        SLimit = Left(SLimit, 200)

    End Sub

    ''' <summary>
    ''' Writes rows NbList through NbList+Count-1: the criterion type number, "0" for equal or "1"
    ''' for not equal, the value, the name, and an empty fifth column when X.UpperBound(2) is 4.
    ''' NbList becomes the next free row: from 3 with two items, rows 3 and 4 are written and NbList
    ''' becomes 5. An empty list leaves it unchanged.
    ''' </summary>
    Public Sub LoadCriteria(ByRef X As GXArray, ByRef NbList As Short, ByVal CriteriaType As EReportCriteria, ByVal List As GReport.GCollectionGCriteria)

        Dim i As Integer
        For i = NbList To NbList + List.Count - 1
            X.Value(i, 0) = CStr(CriteriaType)
            If List.Item(i - NbList + 1).Egality.Value = True Then
                X.Value(i, 1) = CStr(0)
            Else
                X.Value(i, 1) = CStr(1)
            End If
            X.Value(i, 2) = List.Item(i - NbList + 1).Value.Value
            X.Value(i, 3) = List.Item(i - NbList + 1).Name.Value
            If X.UpperBound(2) = 4 Then X.Value(i, 4) = String.Empty
        Next

        NbList = i

    End Sub


    ''' <summary>
    ''' Base for list dialogs whose grid TL holds the code in column 0 and the label in column 1.
    ''' MdiType, set by the second constructor, is the MDI window type to open.
    ''' </summary>
    Friend Class GAbstractFormList
        Inherits Form

        Protected Const CCODE As Short = 0
        Protected Const CLABEL As Short = 1

        Protected TL As C1.Win.C1TrueDBGrid.C1TrueDBGrid

        Public Sub New()

        End Sub

        Private MdiType As Type

        Public Sub New(ByVal mdiType As Type)
            Me.MdiType = mdiType
        End Sub

        ''' <summary>
        ''' Activator needs a parameterless constructor on MdiType, and DirectCast fails if the
        ''' created object is not an AbstractMDIForm.
        ''' </summary>
        Protected Overridable Function CreateMdi() As AbstractMDIForm

            Return DirectCast(Activator.CreateInstance(MdiType), AbstractMDIForm)

        End Function

        ''' <summary>
        ''' Reuses an open window of the same type and code, which ShowForm then restores and
        ''' focuses. Otherwise it creates one from the grid's current row. Closing this dialog
        ''' returns control to ShowForm, which acts on the ShowAction and FormToShow set here.
        ''' </summary>
        Protected Overridable Sub ShowMdi(ByVal Action As EShowMdiAction)

            Dim xForm As AbstractMDIForm = IsOpen()
            If Not xForm Is Nothing Then
                ShowAction = EShowAction.EFocusMdi
            Else
                xForm = CreateMdi()
                xForm.RCode.Value = TL.Columns(CCODE).Text
                xForm.RLabel.Value = TL.Columns(CLABEL).Text
                ShowAction = EShowAction.EShowMdi
            End If
            xForm.DisplayReportAction = Action

            FormToShow = xForm

            Me.Close()

        End Sub

        Protected Function IsOpen() As AbstractMDIForm

            ' The type comparison is exact, so a subclass of MdiType does not match; codes are
            ' compared after trimming.
            For Each xForm As AbstractMDIForm In mdiMainForm.MDIs
                If xForm.GetType() Is MdiType AndAlso Trim(xForm.RCode.Value) = Trim(TL.Columns(CCODE).Text) Then

                    Return xForm

                End If
            Next
            Return Nothing
        End Function

    End Class

#End Region

End Module
