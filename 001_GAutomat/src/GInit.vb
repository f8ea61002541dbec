' Brings the automat up in a fixed order and then opens and closes individual sale sessions. Init
' calls each subsystem's Init in sequence and stops at the first failure, then checks the season
' dates. It then resolves the company and cash desk from the local ini file, connects the sale
' databases and cashier, and loads calendar, supervision, transmission and external ticket support
' settings. InitSale and EndSale bracket a sale session: EndSale disconnects the cash desk,
' databases and print task, and the DataBaseDisconnected flag makes the next InitSale reconnect
' and reread the cash desk before going on. InitSaleDone lets EndSale tear down only after a fully
' successful InitSale.
Option Strict On
Option Explicit On

Imports GBasicCS.TraceLevel
Imports GDevice.GDeclaration.EContext

Friend Class GInit
    Private TskPrinting As Object

    ''' <summary>
    ''' Calendar of the current cash desk model, set by LoadCalendar; Nothing means no calendar
    ''' restriction, so CheckCalendar then accepts any time.
    ''' </summary>
    Private CalendarAut As GData.GCalendar
    ''' <summary>
    ''' Set only after InitSale has fully succeeded and cleared by EndSale, so a failed InitSale or
    ''' a second EndSale leads to no teardown.
    ''' </summary>
    Private InitSaleDone As Boolean
    ''' <summary>
    ''' Set by DisconnectDatabases and cleared only by a successful ReconnectDatabases; while True,
    ''' InitSale reconnects first before using any data.
    ''' </summary>
    Private DataBaseDisconnected As Boolean

    ''' <summary>
    ''' Returns True only when every step succeeds; any failure falls out of the nested Ifs to the
    ''' single LogGError below and returns False. Each subsystem Init is skipped once an earlier one
    ''' has failed.
    ''' </summary>
    Public Function Init(ByVal ConfigAutomat As GConfigAutomat) As Boolean
        GGlobal.Trace(Information, "GAutomat is starting")

        GB.SetNoMsgBoxForError()

        If GB.Init(True) Then
            If GU.Init() Then
                If GD.Init() Then

                    If GDev.Init() Then
                        If GSL.Init() Then
                            If GT.Init Then
                                If GGSDC.Init() Then
                                    If GGC.Init(False, "Gautomat") Then
                                        ' InitAutomat runs after the data layers are up because it
                                        ' resolves the company and cash desk through GD and fills
                                        ' UI and GGlobal.Cfg, which every later step reads.
                                        If InitAutomat() Then
                                            GGlobal.Cfg.GetConfigAutomat(ConfigAutomat)

                                            ' The season window is enforced unless the access
                                            ' control type is RiskManagement; both bounds are
                                            ' evaluated (Or, not OrElse), and a time before
                                            ' StartDate or after EndDate logs the error and makes
                                            ' Init return False.
                                            If GSDControl.GAccessControl.CurrentAccessControlType <> GSDControl.GAccessControl.AccessControlTypeEnum.RiskManagement AndAlso _
                                                    ((Now < GD.GDConfig.StartDate.Value) Or (Now > GD.GDConfig.EndDate.Value)) Then
                                                LogError("Date is outside of the season")
                                            Else
                                                GGlobal.TraceRemoteDBConnectionStatus()

                                                ' A missing CRM connection is only traced and does
                                                ' not stop Init.
                                                If GGC.IsConnected Then
                                                    GGC.CConfig.Find(GGlobal.UI.CompanyCode)
                                                Else
                                                    Trace(Warning, "CRM database (GGClient) connection error (see gsale.log/gmdb.log)")
                                                End If

                                                If GDTA.Init() Then
                                                    If ConnectGuiSale() Then
                                                        If ConnectSale() Then

                                                            ' These four run only after ConnectSale, because
                                                            ' LoadCalendar reads UI.CashDeskModel set there,
                                                            ' while InitStateSuper and FindConfigTransmission
                                                            ' use UI.CashDesk found in InitAutomat; none of them
                                                            ' can make Init fail.
                                                            LoadCalendar()
                                                            InitStateSuper()
                                                            FindConfigTransmission()
                                                            FindExternalSupport()

                                                            Return True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        GGlobal.LogGError("Error Init (GInit.Init)")

        Return False
    End Function

    ''' <summary>
    ''' Resolves which company and cash desk this automat runs as and copies the cash desk's automat
    ''' settings into GGlobal.Cfg. Returns True only on the path that reaches the Return; every
    ''' other path, including CheckCashdesk returning False, drops to ErrorExit, logs and returns
    ''' the default False.
    ''' </summary>
    Private Function InitAutomat() As Boolean
        Dim strValue As String = ""

        Dim ConfigLocal As New GBasic.GConfig
        Dim ConfigLocalKey As New GBasic.GBString
        Dim LockKey As New GBasic.GBString
        Dim CompanyCode As String = ""

        ' GAutomat.ini under GB.GLocalPath supplies the message database path, the
        ' ReloadNoCheckCompany value and, when there are several companies, the company code.
        ConfigLocal.Init(GB.GLocalPath & "\LocalIni\GAutomat.ini")
        ConfigLocal.ReadString("Database", "Message", "Message\GMGAutomat.mdb", strValue, False)
        ConfigLocal.ReadLong("Config", "ReloadNoCheckCompany", 0, ReloadNoCheckCompany)
        ' The configured message path is relative: the default Message\GMGAutomat.mdb is appended
        ' to GB.G7Path.
        strValue = GB.G7Path & "\" & strValue
        If MMessage.Init(strValue) Then
            ' With exactly one company that company is used and the ini CompanyCode is ignored;
            ' otherwise a missing CompanyCode entry is an error.
            If GD.NumberOfCompany() = 1 Then
                'Renvoyer notre seule et unique compagnie
                UI.CompanyCode.Value = GD.CompanyCode.Value
            Else
                'Lire le code de notre compagnie dans GAutomat.ini
                If ConfigLocal.ReadString("Param", "CompanyCode", "", CompanyCode, False) Then
                    UI.CompanyCode.Value = CompanyCode
                Else
                    GoTo ErrorExit
                End If
            End If

            ' A non-empty ForcedCashDeskCode overrides the lock key lookup; otherwise the cash
            ' desk is the one matching the key GB.LockKey returns, and either lookup failing
            ' aborts.
            If ForcedCashDeskCode <> "" Then
                LockKey.Value = ForcedCashDeskCode
                If Not GD.FindCashDesk(UI.CompanyCode, LockKey, UI.CashDesk) Then GoTo ErrorExit
            Else
                'Force l'utilisation de la caisse
                If Not GB.LockKey(ConfigLocalKey) OrElse _
                        Not GD.FindCashDeskWithLockKey(UI.CompanyCode, ConfigLocalKey, UI.CashDesk) Then GoTo ErrorExit
            End If

            If GGlobal.Cfg.CheckCashdesk() Then
                Dim CashDeskLocal As GData.GCashDesk
                CashDeskLocal = UI.CashDesk
                GGlobal.Cfg.UserCode.Value = CashDeskLocal.AutomatUserCode.Value
                GGlobal.Cfg.CashDeskModelCode.Value = CashDeskLocal.AutomatCaskDeskModelCode.Value
                GGlobal.Cfg.PaymentType.Value = CashDeskLocal.AutomatPaymentType.Value
                ' An empty automat cash payment type on the cash desk falls back to the cash
                ' payment code in GD.GDConfig.
                If (CashDeskLocal.AutomatCashPaymentType.Value <> "") Then
                    GGlobal.Cfg.CashPaymentType.Value = CashDeskLocal.AutomatCashPaymentType.Value
                Else
                    GGlobal.Cfg.CashPaymentType.Value = GD.GDConfig.CashPayment_Code.Value
                End If
                CashDeskLocal = Nothing
                GGlobal.Trace(Information, "InitAutomat=" & GGlobal.UI.CashDesk.Code.Value & "  (Forced=" & GGlobal.ForcedCashDeskCode & ")")
                Return True
            End If
        End If
ErrorExit:
        GGlobal.LogGError("InitAutomat")
    End Function

    ''' <summary>
    ''' Chooses the external ticket support in priority order: a Duo printer, then a key detector gate,
    ''' then a USB printer with IsSwatchGloves, then any IsSwatchGloves source. Globals are reset
    ''' first because CheckReloadExtension calls this again on every InitSale.
    ''' </summary>
    Private Sub FindExternalSupport()
        Dim prtGSE As GData.GPrintSupport
        Dim config As GBasic.GConfig

        Dim modelSB As Short

        ' ceci devrait S'ETEINDRE : assigner un printsupport ici semble d'importance tres mineure,
        ' alors qu'ON A TOUTES LES PRINTSOURCES... et qu'il faut aussi des paymentsources
        ' => pour l'instant on ne touche pas
        GGlobal.NumPortKd = 0
        GGlobal.PrintSupportForExternal = Nothing
        GGlobal.ViewSupportForExternal = Nothing
        GGlobal.bKDDuoStandAlone = False

        ' First pass: a Duo printer or a key detector gate wins at once, whichever comes first in
        ' the support list; the later passes run only when neither exists.
        For Each prtGSE In GData.GPrintSupport.GetSupports(GDevice.GDeclaration.SupportTypeEnum.GetExtTicket)
            If prtGSE.Printer.PrinterTypeCode = GDevice.GDeclaration.EPrinterType.Duo Then
                GGlobal.PrintSupportForExternal = prtGSE
                ' The port is the text of Param before its first comma, taken from the fourth
                ' character on: a Param of COM3,9600 gives Left = COM3, then Mid(...,4) = 3. Param
                ' must contain a comma and the extracted text must convert to a Short.
                GGlobal.NumPortKd = CShort(Mid(Left(prtGSE.Printer.Param, InStr(prtGSE.Printer.Param, ",", CompareMethod.Binary) - 1), 4))
                GGlobal.bKDDuoStandAlone = True
                Exit Sub
            ElseIf prtGSE.Printer.PrinterTypeCode = GDevice.GDeclaration.EPrinterType.EPTKeyDetectorGate Then
                GGlobal.PrintSupportForExternal = prtGSE
                GGlobal.ViewSupportForExternal = FindViewSupportForExternal()
                Exit Sub
            End If
        Next

        For Each prtGSE In GData.GPrintSupport.GetSupports(GDevice.GDeclaration.SupportTypeEnum.GetExtTicket)
            ' Second pass: a USB printer whose print source has the flag set. The non
            ' short-circuit And reads PrinterSource for every support.
            If prtGSE.Printer.PrinterTypeCode = GDevice.GDeclaration.EPrinterType.USBPrinter And prtGSE.PrinterSource.IsSwatchGloves Then
                GGlobal.PrintSupportForExternal = prtGSE
                config = New GBasic.GConfig
                config.Init(GB.GLocalPath & "\LocalIni\GEvoSB.ini")
                config.ReadInteger("Param", "KDModel", 0, modelSB)
                ' A non-zero KDModel in GEvoSB.ini jumps past the third pass, leaving this USB
                ' support selected with no view support and NumPortKd at 0; a zero model reads the
                ' port from the same ini instead.
                If modelSB <> 0 Then
                    GoTo CheckInside
                Else
                    config.ReadInteger("Param", "Port", 0, NumPortKd)
                    Exit Sub
                End If
            End If
        Next
        ' Third pass: the first support whose print source has the flag, whatever its printer
        ' type, also gets the first view permission support.
        For Each prtGSE In GData.GPrintSupport.GetSupports(GDevice.GDeclaration.SupportTypeEnum.GetExtTicket)
            If prtGSE.PrinterSource.IsSwatchGloves Then
                GGlobal.PrintSupportForExternal = prtGSE
                GGlobal.ViewSupportForExternal = FindViewSupportForExternal()
                Exit For
            End If
        Next
CheckInside:

    End Sub

    ''' <summary>
    ''' Returns the first entry of ViewPermissionSupports, or Nothing when that array is empty.
    ''' </summary>
    Private Function FindViewSupportForExternal() As GData.GViewSupport
        If GData.GViewSupport.ViewPermissionSupports.Length > 0 Then
            Return GData.GViewSupport.ViewPermissionSupports(0)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Opens the GuiSale database for the active season, kept in its own folder under LocalDB. The
    ''' shared LocalDB\GuiSale.mdb is a template copied in only when the season's file does not
    ''' exist yet, so an existing season database is never overwritten. Returns False after logging
    ''' when MDB.Init fails.
    ''' </summary>
    Private Function ConnectGuiSale() As Boolean
        Dim szPath As String
        Dim szDataBaseFile As String

        szPath = GB.GLocalPath & "\LocalDB\" & GB.ActiveSeasonCode
        szDataBaseFile = szPath & "\GuiSale.mdb"

        If Not System.IO.Directory.Exists(szPath) Then MkDir(szPath)
        If Dir(szDataBaseFile) = "" Then FileCopy(GB.GLocalPath & "\LocalDB\GuiSale.mdb", szDataBaseFile)

        If MDB.Init(szDataBaseFile, False) Then
            Return True
        Else
            LogGError("ConnectGuiSale")
        End If
    End Function

    ''' <summary>
    ''' Logs the cashier in on the resolved company and cash desk: looks up the company, the cash
    ''' desk model and the cashier from Cfg values set in InitAutomat, then connects with the
    ''' cashier's stored password. Any failed lookup or connect falls through to ErrorExit and
    ''' returns False.
    ''' </summary>
    Private Function ConnectSale() As Boolean
        Dim Cashier As New GData.GCashier
        Dim CashDesk As New GData.GCashDesk

        If GD.FindCompany(UI.CompanyCode, MyCompany) Then
            UI.CompanyLabel.Value = MyCompany.Name.Value

            If GD.FindCashDeskModel(UI.CompanyCode, Cfg.CashDeskModelCode, UI.CashDeskModel) Then
                If GD.FindCashier(UI.CompanyCode, Cfg.UserCode, Cashier) Then
                    If GD.Connect(UI.CompanyCode, Cfg.UserCode, Cashier.Password, True, UI.Cashier, CashDesk) Then

                        ' GSL.SCashState is keyed by the same company, user, model and cash desk
                        ' codes that were just used for the connection.
                        GSL.SCashState.CompanyCode.Value = UI.CompanyCode.Value
                        GSL.SCashState.UserCode.Value = Cfg.UserCode.Value
                        GSL.SCashState.CashDeskModelCode.Value = Cfg.CashDeskModelCode.Value
                        GSL.SCashState.CashDeskCode.Value = UI.CashDesk.Code.Value

                        ' Unless bNoAccount is set, a cash desk account record must exist: a
                        ' missing one is created with only the company and cash desk codes, and
                        ' NumControlTicket starts from its NumTicket.
                        If Not bNoAccount Then
                            If Not MSCashDesk.FindSCashDesk(UI.CompanyCode, UI.CashDesk.Code, SCashDesk) Then
                                SCashDesk.CompanyCode.Value = UI.CompanyCode.Value
                                SCashDesk.CashDeskCode.Value = UI.CashDesk.Code.Value
                                If Not SCashDesk.AddNew(True) Then GoTo ErrorExit
                            End If
                            NumControlTicket = SCashDesk.NumTicket
                        End If

                        Return True

                    End If
                End If
            End If
        End If
ErrorExit:
        LogGError("ConnectSale")
    End Function

    ''' <summary>
    ''' Loads the transmission configuration of the export master cash desk into TCAutomat. When no
    ''' master is found TCAutomat is left Nothing, so code reading it must check for Nothing. The
    ''' result of FindByCashDeskCode is not checked; the trace shows whatever NetworkPath the config
    ''' then holds.
    ''' </summary>
    Private Sub FindConfigTransmission()
        Dim cashDesk As New GData.GCashDesk

        ' recherche de la caisse pour le CrmLocal / cashdesk
        TCAutomat = New GTransmission.GTransmissionConfig
        If UI.CashDesk.FindMaster(cashDesk, GData.GDeclaration.ETransmissionDirection.Export) Then
            GTransmission.GTransmissionConfig.FindByCashDeskCode(cashDesk.CompanyCode, cashDesk.Code, TCAutomat)
        Else
            TCAutomat = Nothing
            Trace(Information, "Data Transfer Configuration: cash desk not found")
            Exit Sub
        End If

        Trace(Information, "Data Transfer Configuration: NetWorkPath=" & TCAutomat.NetworkPath.Value)
    End Sub

    ''' <summary>
    ''' Opens a sale session and returns True only when every step succeeds; failures log at
    ''' ErrorExit, except a failed print task start, which InitTskPrinting logs itself. After
    ''' EndSale the databases are reconnected and the cash desk is reread by its code and rechecked
    ''' before the calendar is reloaded.
    ''' </summary>
    Public Function InitSale() As Boolean
        If DataBaseDisconnected Then
            If Not ReconnectDatabases() Then
                GoTo ErrorExit
            ElseIf GD.FindCashDesk(UI.CompanyCode, UI.CashDesk.Code, UI.CashDesk) _
                    AndAlso GGlobal.Cfg.CheckCashdesk() Then
                LoadCalendar()
            Else
                GoTo ErrorExit
            End If
        End If

        ' The 1 passed here matches the Disconnect(1) in EndSale.
        If UI.CashDesk.Connect(UI.CashDeskModel, UI.Cashier.Code, 1) Then

            GB.MakeDirectory(GB.GLocalPath & "\Photo\SkiBadge")
            GB.MakeDirectory(GD.GSharedPath & "\Photo\Control")
            ' Three payment types must resolve: the card type from Cfg.PaymentType, the cash type
            ' from Cfg.CashPaymentType and the customer term payment from GD.GDConfig; any missing
            ' one aborts the session.
            If GD.FindPaymentType(Cfg.PaymentType, CBPaymentType) Then
                If GD.FindPaymentType(Cfg.CashPaymentType, CashPaymentType) Then
                    If GD.FindPaymentType(GD.GDConfig.TermPayment_CompanyCode, GD.GDConfig.TermPayment_Code, CustomerPaymentType) Then
                        ' Card price categories are loaded only when bUseTPE is set; a Nothing
                        ' result aborts.
                        If bUseTPE Then
                            CBPriceCategories = GGlobal.MTicket.LoadCashDeskModelPriceCategories(GDeclaration.EContext.EContextCB)
                            If CBPriceCategories Is Nothing Then GoTo ErrorExit
                        End If

                        ' nouveau concept..
                        ' appelé deux fois car 1/ les ACD sont parfois en KO, 2/ les priceCategory sont initialisées (pas les Access Control)
                        CheckReloadExtension()
                        ' With no current access control, or one without DiskCheck support, OrElse
                        ' skips the online check; otherwise
                        ' GDTA.CheckOnlineAndFindEletronicPaymentType must return True or the
                        ' session fails.
                        If GSDControl.GAccessControl.CurrentAccessControl Is Nothing OrElse Not GSDControl.GAccessControl.CurrentAccessControl.IsAccessControlFeatureSupported(GSDControl.GAccessControl.AccessControlFeaturesEnum.DiskCheck) OrElse GDTA.CheckOnlineAndFindEletronicPaymentType() Then

                            ' InitSaleDone is set only after the print task has started, so
                            ' EndSale does nothing for a session that failed before this point.
                            If Not InitTskPrinting() Then Return False
                            Me.InitSaleDone = True
                            Return True
                        End If
                    End If
                End If
            End If
        End If
ErrorExit:
        LogGError("InitSale")
    End Function

    ''' <summary>
    ''' Recomputes the reload, extension and pay later options for the current cash desk, each of
    ''' which needs a selected external print support, so FindExternalSupport runs first. Extension
    ''' also needs its enabled flag, a price group code and a found group; AndAlso runs
    ''' FindPriceGroup only when the others hold. GPermission reads bUseReload when it computes a
    ''' permission's reload status.
    ''' </summary>
    Private Sub CheckReloadExtension()
        ' support de sortie
        FindExternalSupport()

        With UI.CashDesk
            bUseReload = False
            '   - Reload
            If .AReloadEnabled.Value And (Not PrintSupportForExternal Is Nothing) Then
                ' A reload price group code on the cash desk gives a single reload price category
                ' built from that group; without one, the model's reload categories are loaded.
                ' bUseReload becomes True only when the group is found or a category list comes
                ' back.
                If .AutomatReloadPriceGroupCode.Value <> "" Then
                    Dim pricegroup As GData.GPriceGroup = GData.GDataProxy.GetPriceGroup(UI.CashDesk.AReloadPGroup_CompanyCode, .AutomatReloadPriceGroupCode)
                    If Not pricegroup Is Nothing Then
                        GGlobal.bUseReload = True
                        GGlobal.ReloadPriceCategories = New GPriceCategory() {New GPriceCategory(GDeclaration.EContext.EContextReload, Nothing, pricegroup)}
                    End If
                Else
                    Dim pricecategories As List(Of GPriceCategory) = GGlobal.MTicket.LoadCashDeskModelPriceCategories(GDeclaration.EContext.EContextReload)
                    If (Not pricecategories Is Nothing) Then
                        GGlobal.ReloadPriceCategories = pricecategories.ToArray()
                        GGlobal.bUseReload = True
                    End If
                End If
            End If

            '   - Extension
            bUseExtension = (Not PrintSupportForExternal Is Nothing) AndAlso .AExtensionEnabled.Value _
                    AndAlso (Not .AutomatExtensionPriceGroupCode.Value = "") _
                    AndAlso GD.FindPriceGroup(.AExtensionPGroup_CompanyCode, .AutomatExtensionPriceGroupCode, ExtensionPriceGroup)

            '   - PayLater
            GGlobal.bUsePayLater = (Not GGlobal.PrintSupportForExternal Is Nothing) AndAlso .APayLaterEnabled.Value
            ' The pay later filter group is looked up only when a filter code is set; a failed
            ' lookup leaves PayLaterFilter as Nothing.
            If GGlobal.bUsePayLater And Not .APayLaterFilter_Code.Value = "" Then
                PayLaterFilter = New GData.GGroup
                If Not GD.FindGroup(.APayLaterFilter_CompanyCode, .APayLaterFilter_GroupType, .APayLaterFilter_Code, PayLaterFilter) Then
                    PayLaterFilter = Nothing
                End If
            End If
        End With

    End Sub

    ''' <summary>
    ''' Closes a session opened by InitSale: disconnects the cash desk, then the databases, which
    ''' sets DataBaseDisconnected so the next InitSale reconnects, then stops the print task. A
    ''' second call does nothing because InitSaleDone is cleared first.
    ''' </summary>
    Public Sub EndSale()
        If InitSaleDone Then

            InitSaleDone = False

            UI.CashDesk.Disconnect(1)
            DisconnectDatabases()

            EndTskPrinting()
        End If

    End Sub

    ''' <summary>
    ''' With bNoPrint no print task is started and the call succeeds. Otherwise the INPROCESS and
    ''' WAIT spool folders are emptied before the task starts, so print files left from an earlier
    ''' session are removed; a failed start is logged and returns False.
    ''' </summary>
    Private Function InitTskPrinting() As Boolean

        If GGlobal.bNoPrint Then
            Return True
        Else
            GB.DeleteFilesInDirectory(GB.GLocalPath & "\PRINT\INPROCESS", "*.*", Nothing)
            GB.DeleteFilesInDirectory(GB.GLocalPath & "\PRINT\WAIT", "*.*", Nothing)

            If Not GDevice.GTskPrinting.StartTskPrinting(GDevice.GTskPrinting.StartModeEnum.KeepFilesInQueue) Then GoTo ErrorExit

            Return True
        End If
ErrorExit:
        LogGError("InitTskPrinting")

    End Function

    Private Sub EndTskPrinting()
        GDevice.GTskPrinting.StopTskPrinting(True)
    End Sub

    ''' <summary>
    ''' Rebuilds CalendarAut from the current cash desk model: reset to Nothing first, and set only
    ''' when the model names a calendar and FindCalendar finds it, with Calendar_Type converted to
    ''' ECalendarType.
    ''' </summary>
    Private Sub LoadCalendar()
        CalendarAut = Nothing
        With UI.CashDeskModel
            If .Calendar_Code.Value <> "" Then
                CalendarAut = New GData.GCalendar
                If Not GD.FindCalendar(.Calendar_CompanyCode, .Calendar_Code, CType(.Calendar_Type.Value, GData.GDeclaration.ECalendarType), CalendarAut) Then
                    CalendarAut = Nothing
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' With no calendar any time is accepted; otherwise True only when FindPeriodType finds a
    ''' period type for the current time. The found period type itself is discarded.
    ''' </summary>
    Public Function CheckCalendar() As Boolean
        Dim AutomatDate As New GBasic.GBDate
        Dim PTAut As New GData.GPeriodType

        If CalendarAut Is Nothing Then
            Return True
        Else
            AutomatDate.Value = Now
            Return CalendarAut.FindPeriodType(AutomatDate, PTAut)
        End If
    End Function

    ''' <summary>
    ''' Prepares the supervision file for this cash desk, named after its code with a .txt extension
    ''' in the SupervisionAutomat folder under GB.GPath, writing both feeder states as -1. Every
    ''' other file in that folder is then deleted. Any runtime error jumps to ErrorExit and ends the
    ''' sub without logging.
    ''' </summary>
    Private Sub InitStateSuper()
        Dim ConfigState As New GBasic.GConfig
        Dim sPath As String
        Dim sFileName As String
        Dim sFileCashDesk As String
        Dim iPos As Integer
        On Error GoTo ErrorExit

        ' Permet de créer des fichiers .TXT dans le path SUPERVISION
        ' Ces fichiers serviront à remonter au serveur des informations pour le suivi à distance du terminal
        ConfigState.bUseOpenFile = True
        sPath = GB.GPath & "\SupervisionAutomat"
        GB.MakeDirectory(sPath)
        ConfigState.Init(sPath & "\" & UI.CashDesk.Code.Value & ".txt")
        'Machine à Tiquets
        ConfigState.WriteInteger("Feeder", "State1", -1)
        ConfigState.WriteInteger("Feeder", "State2", -1)
        'Effacer les anciens fichiers
        sFileName = Dir(sPath & "\*.*")
        ' A file's cash desk part is its name up to the first dot, or the whole name when there is
        ' no dot: with code C12, C12.txt is kept and C7.txt is deleted.
        Do While sFileName <> ""
            iPos = InStr(sFileName, ".", CompareMethod.Binary)
            If iPos = 0 Then iPos = Len(sFileName) + 1
            sFileCashDesk = Left(sFileName, iPos - 1)
            If sFileCashDesk <> UI.CashDesk.Code.Value Then
                Kill(sPath & "\" & sFileName)
            End If
            ' Dir() without arguments continues the enumeration started above.
            sFileName = Dir()
        Loop
ErrorExit:
    End Sub

    ''' <summary>
    ''' Sets DataBaseDisconnected before disconnecting, so InitSale reconnects even if a call below
    ''' raises. Card databases and card components are closed only when bUseMonetic is set.
    ''' </summary>
    Private Sub DisconnectDatabases()
        DataBaseDisconnected = True

        GD.DisconnectDB()
        GGSDC.DisconnectDB()
        If Not GSDControl.GAccessControl.CurrentAccessControl Is Nothing Then
            GSDControl.GAccessControl.CurrentAccessControl.DisconnectDB()
        End If
        If bUseMonetic Then
            GC.DisconnectDB()
            GGCS.DisconnectDB()
            GC.DisconnectAllCardComponents()
        End If

    End Sub
    ''' <summary>
    ''' Reconnects the same groups DisconnectDatabases closed. Returns True and clears
    ''' DataBaseDisconnected only when every connect succeeds; otherwise returns the default False
    ''' with the flag still set, so the next InitSale tries again.
    ''' </summary>
    Private Function ReconnectDatabases() As Boolean

        If GD.ConnectDB() AndAlso GGSDC.ConnectDB() Then
            If Not GSDControl.GAccessControl.CurrentAccessControl Is Nothing Then
                If Not GSDControl.GAccessControl.CurrentAccessControl.ConnectDB() Then
                    GoTo ErrorExit
                End If
            End If

            If bUseMonetic Then
                If (Not GC.ConnectDB()) OrElse (Not GGCS.ConnectDB()) OrElse (Not GC.ConnectAllCardComponents()) Then
                    GoTo ErrorExit
                End If
            End If

            DataBaseDisconnected = False
            Return True
        End If
ErrorExit:
    End Function

End Class
