' Sets up an automat installation through shared entry points. It resets the local databases and
' device INI from model copies, writes printer and support mappings, stores sale-channel settings,
' and imports or toggles catalogs from the inventory concentrator. The public operations usually
' run in one order: InitGBasic, an active-season check and a lock-file check, then InitGData and
' often InitControl, then the work, then DisconnectDatabases. GDev, GD and GGSDC live in shared
' fields; they are created on first use and only reconnected on later calls. Progress text goes
' out through the shared ImportEvent.
Imports System.IO

Imports GData
Imports GDevice
Imports GSDControl
Imports GACDTA
Imports GDevice.GDeclaration
Imports GDevice.GGDevice
Imports GSDControl.GGSDControl
Imports GData.GGData
Imports GACDTA.GAccessControlDTA
Imports GACDTA.InventoryService
Imports GDTAImport.GDTAImporter

''' <summary>
''' Configuration adaptée automat
'''   Les fichiers konfiguration,inventory sont copiés en même temps que les fichiers sai-son
'''   G7DBModel est copié spécifiquement
''' </summary>
''' <remarks></remarks>
Public Class GDTAConfigurator
#Region "Fields"
    ''' <summary>
    ''' Shared across all calls. It is created by the first successful InitGData and afterwards only
    ''' reconnected. A failed Init leaves it Nothing, so the next call retries a full Init.
    ''' </summary>
    Private Shared GDev As GGDevice
    ''' <summary>
    ''' Same lifecycle as GDev: set by InitGData and kept between calls. DisconnectDatabases
    ''' disconnects it but does not release it.
    ''' </summary>
    Private Shared GD As GGData
    ''' <summary>
    ''' Created once by InitControl and reconnected with ConnectDBAll on later calls.
    ''' UpdateGSDControl and GetSaleChannelConfig read its CommonConfig, so InitControl must succeed
    ''' first.
    ''' </summary>
    Private Shared GGSDC As GGSDControl
    ''' <summary>
    ''' Refreshed by every InitControl from GAccessControl.CurrentAccessControl. InitControl fails
    ''' when the current access control is not a GAccessControlDTA.
    ''' </summary>
    Private Shared ACDTA As GAccessControlDTA
#End Region
#Region "Event"
    ''' <summary>
    ''' Carries progress text to listeners. The public methods raise it directly, and during
    ''' ImportCatalogs HandleDTAImport relays the importer's messages through it. Because it is
    ''' Shared, a handler receives messages from every call.
    ''' </summary>
    Public Shared Event ImportEvent(ByVal message As String)

#End Region
#Region "Properties"
    Public Shared ReadOnly Property GPath As String
        Get
            ' Read through GBasicCS.GG7 on each access; nothing is cached here.
            Return GBasicCS.GG7.GetGPath
        End Get
    End Property

#End Region
#Region "Methods"
    ''' <summary>
    ''' Rebuilds the local databases from their model copies and then seeds them with
    ''' InitSkibadgeDTA. Unlike the other entry points, it checks no active season and leaves the
    ''' device INI untouched.
    ''' </summary>
    Public Shared Function CreateModel() As Boolean

        If Not InitGBasic() Then
            GGlobal.LogError("Init GBasic")
            Return False
        End If

        ' Returns before anything is copied when a lock file cannot be removed, since the model
        ' copy overwrites the database files.
        If IsG7Running() Then
            Return False
        End If

        If Not ResetFromModelDB() Then
            Return False
        End If

        If Not InitGData() Then
            GGlobal.LogGError("InitGData failed")
            ' From here on the handles may be open, so each failure path disconnects before
            ' returning.
            DisconnectDatabases()
            Return False
        End If

        If Not GD.InitSkibadgeDTA Then
            GGlobal.LogGError("Error InitSkibadgeDTA")
            DisconnectDatabases()
            Return False
        End If


        DisconnectDatabases()
        Return True

    End Function

    ''' <summary>
    ''' Replaces only the device side of the setup. GDevice.ini is restored from its model, printers
    ''' and supports are rebuilt from devConfig, and the coder read-only flag is stored. Any failure
    ''' after InitGData jumps to L_ERR, so the databases are disconnected on every exit from that
    ''' point.
    ''' </summary>
    Public Shared Function ChangeDeviceConfig(ByVal devConfig As DeviceConfig, ByVal readSerialNumberOnly As Boolean) As Boolean

        GGlobal.Trace(GBasicCS.TraceLevel.Verbose, "ChangeDeviceConfig begin. {0} readSerialNumberOnly:{1}", devConfig.ToExtendedString, readSerialNumberOnly)

        RaiseEvent ImportEvent("ChangeDeviceConfig - Initializing...")

        If Not InitGBasic() Then
            GGlobal.LogError("Init GBasic")
            Return False
        End If

        ' The season code also selects the LocalIni subfolder that ResetDeviceConfig writes into,
        ' so an empty code is refused first.
        If String.IsNullOrEmpty(GB.ActiveSeasonCode) Then
            GGlobal.LogError("No Active Season")
            Return False
        End If

        If IsG7Running() Then
            Return False
        End If

        ' The model INI is copied before InitGData opens or reconnects the device handle.
        If Not ResetDeviceConfig() Then
            Return False
        End If

        If Not InitGData() Then
            GGlobal.LogGError("InitGData failed")
            GoTo L_ERR
        End If

        If Not InitControl() Then
            GoTo L_ERR
        End If

        RaiseEvent ImportEvent("ChangeDeviceConfig - Updating config...")

        ' Clears existing printers and readers; UpdateDeviceConfig repeats the same reset before
        ' adding new ones.
        GDev.ResetPrintersAndReaders()

        If Not UpdateDeviceConfig(devConfig) Then
            GoTo L_ERR
        End If

        ' Stores readSerialNumberOnly as CommonConfig.ReadOnlyModeForCoder, using the GGSDC handle
        ' prepared by InitControl.
        If Not UpdateGSDControl(readSerialNumberOnly) Then
            GGlobal.LogGError("UpdateGSDControl")
            GoTo L_ERR
        End If

        DisconnectDatabases()
        GGlobal.Trace(GBasicCS.TraceLevel.Verbose, "ChangeDeviceConfig done. {0} readSerialNumberOnly:{1}", devConfig.ToExtendedString, readSerialNumberOnly)
        Return True

    ' Shared exit for every failure after InitGData, so the handles are disconnected before False
    ' is returned.
    L_ERR:

        DisconnectDatabases()
        Return False
    End Function

    ''' <summary>
    ''' Vérifie si une importation est nécessaire (Sync inventory + contractors)
    ''' </summary>
    ''' <remarks>
    ''' Hypothèses:
    ''' - la base de Gest a été initialisée (GDataExt, GDTADExt, ...)
    ''' </remarks>
    Public Enum CheckImportNeededEnum
        ''' <summary>
        ''' Returned for any local failure: setup, an empty company table, missing DTA access
        ''' control or config, importer Init, or a CheckContractors failure that does not set
        ''' upToDate.
        ''' </summary>
        ErrorOccured
        ''' <summary>
        ''' Returned when CheckContractors returns False but sets upToDate to True.
        ''' </summary>
        UpToDate
        ''' <summary>
        ''' Returned when CheckContractors returns True.
        ''' </summary>
        ImportNeeded
        ''' <summary>
        ''' Returned only when ConnectInventory fails, so callers can tell an unreachable
        ''' concentrator from local errors.
        ''' </summary>
        ErrorConnectionConcentrator
    End Enum
    ''' <summary>
    ''' Runs the same checks as an import but writes nothing. After the local setup it connects to
    ''' the inventory concentrator and lets CheckContractors decide. The Finally block disconnects
    ''' on every return inside the Try, including the early error returns.
    ''' </summary>
    Public Shared Function CheckImportNeeded() As CheckImportNeededEnum

        RaiseEvent ImportEvent("CheckImportNeeded: Initializing...")

        If Not InitGBasic() Then
            GGlobal.LogError("Init GBasic")
            Return CheckImportNeededEnum.ErrorOccured
        End If

        If String.IsNullOrEmpty(GB.ActiveSeasonCode) Then
            GGlobal.LogError("No Active Season")
            Return CheckImportNeededEnum.ErrorOccured
        End If

        Try
            If Not InitGData() Then
                GGlobal.LogGError("InitGData failed")
                Return CheckImportNeededEnum.ErrorOccured
            End If

            ' An empty company table is reported as ErrorOccured, not as ImportNeeded.
            ' GetCatalogInfos is the method that seeds the table in that case instead.
            If GD.NumberOfCompany = 0 Then
                GGlobal.LogError("Empty database (no company)")
                Return CheckImportNeededEnum.ErrorOccured
            End If


            If Not InitControl() Then
                Return CheckImportNeededEnum.ErrorOccured
            End If

            ' InitControl already checked the same cast; it is repeated here to get a local
            ' reference for FindConfig.
            Dim accessControl As GACDTA.GAccessControlDTA = TryCast(GSDControl.GAccessControl.CurrentAccessControl, GACDTA.GAccessControlDTA)
            If accessControl Is Nothing Then
                GGlobal.LogGError("DTA access control is not configured")
                Return CheckImportNeededEnum.ErrorOccured
            End If

            If accessControl.FindConfig Is Nothing Then
                GGlobal.LogGError("DTA is not configured (config is missing)")
                Return CheckImportNeededEnum.ErrorOccured
            End If

            ' Connexion à la concentrator inventory
            Dim GDtaImp As GDTAImport.GDTGlobal = New GDTAImport.GDTGlobal
            ' A new GDTGlobal is created on each call, so no importer object is reused between
            ' calls.
            If Not GDtaImp.GDTAImp.Init() Then
                GGlobal.LogGError("Error Init GDTAImport")
                Return CheckImportNeededEnum.ErrorOccured
            End If

            If Not GDtaImp.GDTAImp.ConnectInventory Then
                GGlobal.LogGError("Error ConnectInventory")
                Return CheckImportNeededEnum.ErrorConnectionConcentrator
            End If

            ' Check contractors : permet de voir si import est nécessaire
            Dim upToDate As Boolean = False
            ' CheckContractors reports through two values. True means changes exist. False with
            ' upToDate True means there is nothing to import. False with upToDate False is an
            ' error. The first argument is True, as in ImportCatalogs.
            If Not GDtaImp.GDTAImp.Importer.CheckContractors(True, upToDate) Then
                If upToDate Then
                    Return CheckImportNeededEnum.UpToDate
                Else
                    GGlobal.LogGError("Error CheckContractors")
                    Return CheckImportNeededEnum.ErrorOccured
                End If
            End If

            Return CheckImportNeededEnum.ImportNeeded

        Finally
            DisconnectDatabases()
        End Try

    End Function

    ''' <summary>
    ''' Send SaleChannelConfig from G7
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetSaleChannelConfig() As SaleChannelConfig
        ' Reads back the sale-channel settings stored in the DTA config. It returns Nothing when
        ' the company lacks the SDTAControl permission or when no DTA config exists. Unlike the
        ' other readers, it does not require an active season.
        If Not InitGBasic() Then
            GGlobal.LogError("Init GBasic")
            Return Nothing
        End If

        If Not InitGData() Then
            GGlobal.LogGError("InitGData failed")
            GoTo L_ERR
        End If

        ' Without a company code there is no company to check permissions on, so the method gives
        ' up before GetCompany.
        If String.IsNullOrWhiteSpace(GD.CompanyCode.Value) Then
            GoTo L_ERR
        End If
        Dim c As GCompany = GDataProxy.GetCompany(GD.CompanyCode)
        ' A company without SDTAControl leads to Nothing, exactly like any other failure.
        If Not c.Allow("SDTAControl") Then
            GoTo L_ERR
        End If

        If Not InitControl() Then
            GoTo L_ERR
        End If

        Dim accessControl As GAccessControlDTA = TryCast(GSDControl.GAccessControl.CurrentAccessControl, GACDTA.GAccessControlDTA)
        If accessControl Is Nothing Then
            GoTo L_ERR
        End If

        Dim cfg As GCConfig = accessControl.FindConfig()
        If cfg Is Nothing Then
            GoTo L_ERR
        End If
        ' The Boolean argument is derived: it is True for any encoding mode other than StandAlone,
        ' so StandAlone gives False. ReadOnlyModeForCoder comes from the GSDControl common config
        ' rather than from cfg.
        Dim scCfg As SaleChannelConfig = New SaleChannelConfig(cfg.ShortName, cfg.UserName, cfg.Password, cfg.BaseServiceURL, cfg.EncodingMode <> GAccessControl.EncodingModeEnum.StandAlone, _
                                                               cfg.PointOfSaleName, cfg.WorkingClient, GGSDC.CommonConfig.ReadOnlyModeForCoder)

        DisconnectDatabases()
        Return scCfg

' Every failure after InitGData lands here, so the databases are disconnected before Nothing is
' returned.
L_ERR:
        DisconnectDatabases()
        Return Nothing


    End Function


    ''' <summary>
    ''' Full automat setup in a fixed order: optional database reset from models, device INI reset,
    ''' connection, optional seeding, coder flag, DTA config, catalog import, device config, then
    ''' cash desk. Each step runs only if all earlier ones succeeded. In the nested Else chain, the
    ''' first failure falls through to the single DisconnectDatabases and False at the end.
    ''' </summary>
    Public Shared Function Import(ByVal resetInventory As Boolean, ByVal devConfig As DeviceConfig, ByVal scConfig As SaleChannelConfig, ByVal depot As Boolean) As Boolean

        ' devConfig and scConfig are dereferenced here, so both must be non-null even before any
        ' initialization.
        GGlobal.Trace(GBasicCS.TraceLevel.Verbose, "Import begin. resetInventory:{0} depot:{1} {2} {3} ", resetInventory, depot, devConfig.ToExtendedString, scConfig.ToExtendedString)

        RaiseEvent ImportEvent("Import started - Initializing...")

        If Not InitGBasic() Then
            GGlobal.LogError("Init GBasic")
            Return False
        End If

        If String.IsNullOrEmpty(GB.ActiveSeasonCode) Then
            GGlobal.LogError("No Active Season")
            Return False
        End If

        If IsG7Running() Then
            Return False
        End If


        ' With resetInventory, the local databases are overwritten from the models. The same flag
        ' later triggers InitSkibadgeDTA and makes an up-to-date contractor check an error in
        ' ImportCatalogs.
        If resetInventory Then
            RaiseEvent ImportEvent("Resetting Inventory...")
            If Not ResetFromModelDB() Then
                Return False
            End If
        End If

        If Not ResetDeviceConfig() Then
            Return False
        End If


        ' A failed InitGData is only logged here. Control skips the whole Else chain and ends at
        ' the common disconnect and False.
        If Not InitGData() Then
            GGlobal.LogGError("InitGData failed")
        Else
            If resetInventory Then
                If Not GD.InitSkibadgeDTA Then
                    GGlobal.LogGError("Error InitSkibadgeDTA")
                    DisconnectDatabases()
                    Return False
                End If
            End If

            ' InitControl logs its own failures, so the empty Then branch only routes to the final
            ' False.
            If Not InitControl() Then
            Else
                If Not UpdateGSDControl(scConfig.ReadSerialNumberOnly) Then
                    GGlobal.LogGError("UpdateGSDControl")
                Else
                    ' The sale-channel config is written before ImportCatalogs creates its
                    ' importer and connects to the concentrator.
                    If Not UpdateDTAConfig(scConfig) Then
                        GGlobal.LogGError("UpdateDTAConfig")
                    Else
                        RaiseEvent ImportEvent("Importing Catalogs...")

                        ' ImportCatalogs and UpdateDeviceConfig log their own errors, so their
                        ' empty Then branches add no message.
                        If Not ImportCatalogs(resetInventory) Then
                        Else
                            If Not UpdateDeviceConfig(devConfig) Then
                            Else
                                ' deposit becomes the cash desk's AutomatForceDeposit flag.
                                If Not UpdateCashDesk(depot) Then
                                    GGlobal.LogGError("UpdateCashDesk")
                                Else
                                    DisconnectDatabases()
                                    GGlobal.Trace(GBasicCS.TraceLevel.Verbose, "Import done. resetInventory:{0} depot:{1} {2} {3} ", resetInventory, depot, devConfig.ToExtendedString, scConfig.ToExtendedString)
                                    Return True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        End If

        DisconnectDatabases()
        Return False
    End Function

    ''' <summary>
    '''  Status de l'appel de la fonction GetCatalogInfos (potentielle erreurs)
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum GetCatalogInfosStatusEnum
        ' Aucun erreur n'est survenu
        Success
        ' Une erreur est survenu
        ErrorOccured
        ' Une erreur au niveau du concentrator qui contient les catalogs est survenu
        ErrorConnectionConcentrator
    End Enum

    ''' <summary>
    ''' Récupère les info des catalogs du concentrateur
    ''' </summary>
    ''' <param name="scConfig">SaleChannelConfig</param>
    ''' <returns> 
    ''' GetCatalogInfosStatusEnum detaille le code de retour
    ''' </returns>
    ''' <remarks></remarks>
    Public Shared Function GetCatalogInfos(ByVal scConfig As SaleChannelConfig, ByRef catalogs As Catalog()) As GetCatalogInfosStatusEnum
        ' Cleared first, so the caller receives Nothing for every result other than Success.
        catalogs = Nothing
        RaiseEvent ImportEvent("GetCatalogInfos: Initializing...")

        If Not InitGBasic() Then
            GGlobal.LogError("Init GBasic")
            Return GetCatalogInfosStatusEnum.ErrorOccured
        End If

        If String.IsNullOrEmpty(GB.ActiveSeasonCode) Then
            GGlobal.LogError("No Active Season")
            Return GetCatalogInfosStatusEnum.ErrorOccured
        End If

        Try
            If Not InitGData() Then
                GGlobal.LogGError("InitGData failed")
                Return GetCatalogInfosStatusEnum.ErrorOccured
            End If

            ' An empty company table is seeded with InitSkibadgeDTA here, instead of being
            ' rejected as in CheckImportNeeded.
            If GD.NumberOfCompany = 0 Then
                If Not GD.InitSkibadgeDTA Then
                    GGlobal.LogGError("Error InitSkibadgeDTA")
                    Return GetCatalogInfosStatusEnum.ErrorOccured
                End If
            End If

            If Not InitControl() Then
                Return GetCatalogInfosStatusEnum.ErrorOccured
            End If

            ' scConfig is saved as the DTA config before the concentrator is contacted. The stored
            ' config therefore reflects scConfig even when a later step fails.
            If Not UpdateDTAConfig(scConfig) Then
                GGlobal.LogGError("UpdateDTAConfig")
                Return GetCatalogInfosStatusEnum.ErrorOccured
            End If

            Dim accessControl As GACDTA.GAccessControlDTA = TryCast(GSDControl.GAccessControl.CurrentAccessControl, GACDTA.GAccessControlDTA)
            If accessControl Is Nothing Then
                GGlobal.LogGError("DTA access control is not configured")
                Return GetCatalogInfosStatusEnum.ErrorOccured
            End If

            If accessControl.FindConfig Is Nothing Then
                GGlobal.LogGError("DTA is not configured (config is missing)")
                Return GetCatalogInfosStatusEnum.ErrorOccured
            End If

            ' Connexion à la concentrator inventory
            Dim GDtaImp As GDTAImport.GDTGlobal = New GDTAImport.GDTGlobal
            If Not GDtaImp.GDTAImp.Init() Then
                GGlobal.LogGError("Error Init GDTAImport")
                Return GetCatalogInfosStatusEnum.ErrorOccured
            End If

            If Not GDtaImp.GDTAImp.ConnectInventory Then
                GGlobal.LogGError("Error ConnectInventory")
                Return GetCatalogInfosStatusEnum.ErrorConnectionConcentrator
            End If

            ' A Nothing list means the importer failed. An empty list yields an empty array
            ' together with Success.
            Dim categories As List(Of InventoryService.CatalogInfo) = GDtaImp.GDTAImp.Importer.GetCatalogInfos

            If categories Is Nothing Then
                GGlobal.LogGError("Error GetCatalogInfos")
                Return GetCatalogInfosStatusEnum.ErrorOccured
            End If

            Dim catalogLst As New List(Of Catalog)

            For Each category As InventoryService.CatalogInfo In categories
                ' Concentrator names are wrapped in brackets and marked enabled; for example,
                ' CatalogId 7 named Alpine becomes Catalog(7, [Alpine], True).
                catalogLst.Add(New Catalog(category.CatalogId, "[" + category.Name + "]", True))
            Next
            catalogs = catalogLst.ToArray
            Return GetCatalogInfosStatusEnum.Success

        Finally
            DisconnectDatabases()
        End Try
    End Function

    ''' <summary>
    ''' Récupère les catalogues du concentrateur 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetCatalogs() As Catalog()
        ' Lists the catalogs already stored locally as contractors, with their actual SaleEnabled
        ' state, instead of asking the concentrator. Returns Nothing on failure and an empty array
        ' when the company has no contractors.
        If Not InitGBasic() Then
            GGlobal.LogError("Init GBasic")
            Return Nothing
        End If

        If String.IsNullOrEmpty(GB.ActiveSeasonCode) Then
            GGlobal.LogError("No Active Season")
            Return Nothing
        End If

        If Not InitGData() Then
            GGlobal.LogGError("InitGData failed")
            GoTo L_ERR
        End If

        If Not InitControl() Then
            GoTo L_ERR
        End If

        Dim catalogLst As New List(Of Catalog)
        ' Contractors are looked up by GD.CompanyCode, so InitGData must have succeeded before
        ' this line.
        Dim contractors As List(Of GContractorCatalogue) = GContractorCatalogue.GetAllContractors(GD.CompanyCode)
        If contractors Is Nothing Then
            GGlobal.LogGError("GetAllContractors failed")
            GoTo L_ERR
        End If
        For Each contractor As GContractorCatalogue In contractors
            catalogLst.Add(New Catalog(contractor.CatalogId.Value, contractor.Name.Value, contractor.SaleEnabled.Value))
        Next

        DisconnectDatabases()
        Return catalogLst.ToArray

L_ERR:

        DisconnectDatabases()

        Return Nothing
    End Function

    ''' <summary>
    '''  Applique saleEnabled = True aux catalogues dont les Ids sont passés en paramètre, False pour les autres.
    ''' </summary>
    ''' <param name="catalogIds">Ids des catalogues à mettre en vente </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SetCatalogsEnabledForSale(ByVal catalogIds As String()) As Boolean
        ' Rewrites SaleEnabled for every contractor of the company: True when its CatalogId is in
        ' catalogIds, False otherwise. For example, contractors A, B and C with catalogIds {A, C}
        ' end as True, False, True. Nothing or an empty array disables all of them.
        If Not InitGBasic() Then
            GGlobal.LogError("Init GBasic")
            Return False
        End If

        If String.IsNullOrEmpty(GB.ActiveSeasonCode) Then
            GGlobal.LogError("No Active Season")
            Return False
        End If

        If Not InitGData() Then
            GGlobal.LogGError("InitGData failed")
            GoTo L_ERR
        End If

        If Not InitControl() Then
            GoTo L_ERR
        End If

        Dim contractors As List(Of GContractorCatalogue) = GContractorCatalogue.GetAllContractors(GD.CompanyCode)
        If contractors Is Nothing Then
            GGlobal.LogGError("GetAllContractors failed")
            GoTo L_ERR
        End If
        For Each contractor As GContractorCatalogue In contractors
            ' Reset first, so contractors whose id is absent from catalogIds end disabled.
            contractor.SaleEnabled.Value = False
            If (Not catalogIds Is Nothing) Then
                For Each Id As String In catalogIds
                    If Id = contractor.CatalogId.Value Then
                        contractor.SaleEnabled.Value = True
                        Exit For
                    End If
                Next
            End If
            ' Each contractor is saved as soon as it is changed. A failed Update stops the loop,
            ' leaving earlier contractors already saved and later ones unchanged.
            If (contractor.Update(True) = False) Then
                GGlobal.LogGError("Contractor Update failed")
                GoTo L_ERR
            End If
        Next

        DisconnectDatabases()
        Return True

L_ERR:
        DisconnectDatabases()
        Return False
    End Function

#Region "G7"
    Private Shared Function IsG7Running() As Boolean
        ' The check works by deleting each *.ldb file in the DB folder; a file that cannot be
        ' deleted is taken as held by a running G7 module. Deletable files are removed as a side
        ' effect, and the loop stops at the first failure.
        For Each fil As String In Directory.GetFiles(Path.Combine(GB.GPath, "DB"), "*.ldb")
            Try
                File.Delete(fil)
            Catch ex As System.Exception
                GGlobal.LogError("Cannot proceed because some G7 modules are still running. File in use <" & fil & "> " & ex.Message)
                Return True
            End Try
        Next

        Return False
    End Function

    Private Shared Function ResetFromModelDB() As Boolean
        ' The four databases are copied in this order and the first failure stops the rest, so a
        ' partly reset set of files can remain on disk.
        If Not CopyModelDB("GData") Then Return False
        If Not CopyModelDB("GSafe") Then Return False
        If Not CopyModelDB("GSDControl") Then Return False
        If Not CopyModelDB("GACDTA") Then Return False
        Return True
    End Function

#Region "DTA Control"

    ''' <summary>
    ''' Builds a new GCConfig from scConfig and saves it with Update. UseOCC is set to True whatever
    ''' the caller passes.
    ''' </summary>
    Private Shared Function UpdateDTAConfig(ByVal scConfig As SaleChannelConfig) As Boolean
        Dim Sconfig As GCConfig = New GCConfig
        Sconfig.ShortName = scConfig.ShortName
        Sconfig.UserName = scConfig.UserName
        Sconfig.Password = scConfig.Password
        Sconfig.BaseServiceURL = scConfig.BaseURL
        Sconfig.EncodingMode = GAccessControl.EncodingModeEnum.StandAlone
        Sconfig.EncodingMode = scConfig.EncodingMode
        Sconfig.PointOfSaleName = scConfig.PointOfSaleName
        Sconfig.WorkingClient = scConfig.WorkingClient
        Sconfig.UseOCC = True

        If Not Sconfig.Update() Then
            Return False
        End If

        Return True
    End Function
#End Region

    Private Shared Function UpdateCashDesk(ByVal deposit As Boolean) As Boolean

        ' The cash desk changed is the company's central one returned by FindCentral; if none is
        ' found, nothing is written.
        Dim cDesk As GCashDesk = New GData.GCashDesk
        If Not GD.FindCentral(GD.CompanyCode, cDesk) Then Return False

        cDesk.AutomatForceDeposit.Value = deposit
        ' A fixed model code is written on every call; it does not come from the arguments.
        cDesk.AutomatCaskDeskModelCode.Value = "00000"
        If Not cDesk.Update(True) Then Return False

        Return True
    End Function

    Private Shared Function ResetDeviceConfig() As Boolean
        ' Resets GDevice.ini for the active season from its model; CopyModelLocalIni builds both
        ' paths.
        Return CopyModelLocalIni("GDevice")
    End Function
#End Region

#Region "Device"
    ''' <summary>
    ''' Rebuilds all printers, readers and support mappings from devConfig. A main printer is
    ''' created from PrinterType, with its connection settings in Param, and EvolisSB with a KDGate
    ''' model may add a gate printer. Each company support is then mapped by MediaKind to a printer
    ''' and source. The lists are saved before GDev.Save commits.
    ''' </summary>
    Private Shared Function UpdateDeviceConfig(ByVal devConfig As DeviceConfig) As Boolean
        ' LPT1 is the fallback when no parallel port is reported; otherwise the first reported
        ' name is used. Only EPTSD370_TX_3 uses this value.
        Dim parallelPort As String = "LPT1"
        If GBasicCS.Tool.GetParallelPortNames().Length > 0 Then
            parallelPort = GBasicCS.Tool.GetParallelPortNames()(0)
        End If

        GDev.ResetPrintersAndReaders()

        Dim printer As GDevice.GPrinter = New GDevice.GPrinter
        Dim kdGatePrinter As GDevice.GPrinter
        Dim printSupports As List(Of GData.GPrintSupport)
        Dim viewSupports As List(Of GData.GViewSupport)

        With printer
            ' Unknown printer types are rejected before anything is added.
            .PrinterType = GDevice.GPrinterType.GetKnownPrinterType(devConfig.PrinterType)
            If .PrinterType Is Nothing Then
                GGlobal.LogError("UpdateDeviceConfig - Invalid PrinterType : " & devConfig.PrinterType.ToString())
                Return False
            End If
            .PrinterName = .PrinterType.ToString()
            .Connection = GB.GLocalPath
            .IsLocal = False

            Select Case devConfig.PrinterType
                Case GDeclaration.EAutPrinterType.EPTKeyDuo
                    ' The serial settings read port, baud, parity, data bits and stop bits;
                    ' SerialPortKeyDetector 3 gives COM3,19200,N,8,1.
                    .Param = "COM" & devConfig.SerialPortKeyDetector.ToString() & ",19200,N,8,1"
                Case GDeclaration.EAutPrinterType.EPTKeyDetectorGate
                    .Param = "COM" & devConfig.SerialPortKeyDetector.ToString() & ",115200,N,8,1"
                Case GDeclaration.EAutPrinterType.EPTEvolisSBT
                    .Param = "LPT1,"
                Case GDeclaration.EAutPrinterType.EPTEvolisSB
                    .Param = "LPT1,"
                    ' EvolisSB also stores port, rotation and KD model in GEvoSB.ini directly
                    ' under LocalIni, not in the season subfolder used by CopyModelLocalIni.
                    Dim evoConfig As GBasic.GConfig = New GBasic.GConfig
                    evoConfig.Init(GB.GLocalPath & "\LocalIni\GEvoSB.ini")
                    evoConfig.WriteInteger("Param", "Port", CShort(devConfig.SerialPortKeyDetector))
                    evoConfig.WriteBoolean("Param", "RotatePrint", (devConfig.RotatePrint))
                    evoConfig.WriteInteger("Param", "KDModel", CShort(devConfig.EvolisKDModel))
                Case GDeclaration.EAutPrinterType.EPTINTERMECPF4_USB
                    .Param = "USB,"
                Case GDeclaration.EAutPrinterType.EPTVirtualPrinter
                    .Param = ""
                Case GDeclaration.EAutPrinterType.EPTCoUnlimited1S, GDeclaration.EAutPrinterType.EPTCoUnlimited3S
                    .Param = "USB,"
                Case GDeclaration.EAutPrinterType.EPTSD370_TX_3
                    .Param = parallelPort & ","
                ' Printer types without a Param mapping here, such as EPTSDDTL, return False
                ' before AddNew, so no printer is added.
                Case Else
                    GGlobal.LogError("UpdateDeviceConfig - PrinterType not supported: " & devConfig.PrinterType.ToString())
                    Return False
            End Select

            .AddNew()
        End With

        ' kdGatePrinter is the printer used for SwatchGlove supports. For EvolisSB with KDGate, it
        ' is a separate gate printer on SerialPortKDGateExt, or Nothing when that port is 0 or
        ' less. In every other case it is the main printer.
        If devConfig.PrinterType = GDeclaration.EAutPrinterType.EPTEvolisSB And devConfig.EvolisKDModel = EvoKDModel.KDGate Then
            If devConfig.SerialPortKDGateExt > 0 Then
                kdGatePrinter = New GDevice.GPrinter
                kdGatePrinter.PrinterType = GDevice.GPrinterType.GetKnownPrinterType(GDevice.GDeclaration.EPrinterType.EPTKeyDetectorGate)
                kdGatePrinter.PrinterName = kdGatePrinter.PrinterType.ToString()
                kdGatePrinter.Connection = GB.GLocalPath
                kdGatePrinter.IsLocal = False
                With kdGatePrinter
                    .Param = "COM" & devConfig.SerialPortKDGateExt.ToString() & ",115200,N,8,1"
                    .AddNew()
                End With
            Else
                kdGatePrinter = Nothing
            End If
        Else
            kdGatePrinter = printer
        End If

        printSupports = New List(Of GData.GPrintSupport)
        viewSupports = New List(Of GData.GViewSupport)

        For Each support As GData.GSupport In GetAllSupports()
            If support.MediaKind IsNot Nothing Then
                Select Case support.MediaKind.Value
                    Case GDevice.GDeclaration.MediaKindEnum.SwatchGlove
                        ' SwatchGlove supports are skipped when no gate printer exists or its type
                        ' does not support that media kind.
                        If kdGatePrinter Is Nothing OrElse Not kdGatePrinter.PrinterType.IsMediaKindSupported(GDevice.MediaKind.SwatchGlove) Then
                            Continue For
                        End If
                        printSupports.Add(New GData.GPrintSupport(support, kdGatePrinter, GDevice.PrinterSource.OnitContactLess))
                        ' Each SwatchGlove support gets its own reader bound to the gate printer,
                        ' so it is also registered as a view support.
                        Dim reader As GDevice.GReader = New GDevice.GReader
                        reader.SetReaderPrinter(kdGatePrinter)
                        reader.AddNew()
                        viewSupports.Add(New GData.GViewSupport(support, reader, GDevice.PrinterSource.OnitContactLess))

                    Case GDevice.GDeclaration.MediaKindEnum.KeyCard, GDevice.GDeclaration.MediaKindEnum.Contactless
                        ' Printer types not listed here get no card support.
                        Select Case devConfig.PrinterType
                            Case GDeclaration.EAutPrinterType.EPTKeyDuo, GDeclaration.EAutPrinterType.EPTKeyDetectorGate
                                printSupports.Add(New GData.GPrintSupport(support, printer, GDevice.PrinterSource.OnitContactLess))
                            Case GDeclaration.EAutPrinterType.EPTEvolisSB
                                Dim cardSource As GDevice.GDeclaration.EPaperSource = GetPaperSourceEvolisSB(devConfig, True)
                                If cardSource <> GDevice.GDeclaration.EPaperSource.None Then
                                    printSupports.Add(New GData.GPrintSupport(support, printer, GDevice.PrinterSource.GetKnownPrinterSource(cardSource)))
                                End If
                            Case GDeclaration.EAutPrinterType.EPTCoUnlimited1S, GDeclaration.EAutPrinterType.EPTVirtualPrinter
                                printSupports.Add(New GData.GPrintSupport(support, printer, GDevice.PrinterSource.KeyCardStack))
                            Case GDeclaration.EAutPrinterType.EPTSD370_TX_3, GDeclaration.EAutPrinterType.EPTCoUnlimited3S
                                printSupports.Add(New GData.GPrintSupport(support, printer, GDevice.PrinterSource.KeyCardStack1))
                        End Select

                    Case GDevice.GDeclaration.MediaKindEnum.Paper
                        Select Case devConfig.PrinterType
                            ' These types accept paper supports but add no mapping for them, and
                            ' types not listed anywhere get none either.
                            Case GDeclaration.EAutPrinterType.EPTSDDTL, GDeclaration.EAutPrinterType.EPTINTERMECF4, GDeclaration.EAutPrinterType.EPTEpsonTM88, _
                                 GDeclaration.EAutPrinterType.EPTWinPrinter, GDeclaration.EAutPrinterType.EPTKeyDuo, GDeclaration.EAutPrinterType.EPTBCScanner, _
                                 GDeclaration.EAutPrinterType.EPTBGenericXML, GDeclaration.EAutPrinterType.EPTKeyDetectorGate
                            Case GDeclaration.EAutPrinterType.EPTEvolisSB
                                Dim paperSource As GDevice.GDeclaration.EPaperSource = GetPaperSourceEvolisSB(devConfig, False)
                                If paperSource <> GDevice.GDeclaration.EPaperSource.None Then
                                    printSupports.Add(New GData.GPrintSupport(support, printer, GDevice.PrinterSource.GetKnownPrinterSource(paperSource)))
                                End If
                            Case GDeclaration.EAutPrinterType.EPTCoUnlimited1S, GDeclaration.EAutPrinterType.EPTVirtualPrinter
                                printSupports.Add(New GData.GPrintSupport(support, printer, GDevice.PrinterSource.PaperBack))
                            Case GDeclaration.EAutPrinterType.EPTSD370_TX_3, GDeclaration.EAutPrinterType.EPTCoUnlimited3S
                                printSupports.Add(New GData.GPrintSupport(support, printer, GDevice.PrinterSource.PaperStack1))
                            Case GDeclaration.EAutPrinterType.EPTEvolisSBT, GDeclaration.EAutPrinterType.EPTINTERMECPF4_USB
                                printSupports.Add(New GData.GPrintSupport(support, printer, GDevice.PrinterSource.Paper))
                        End Select
                End Select
            End If
        Next

        ' Both lists are saved even when empty. After that, GDev.Save is the only step that can
        ' make the method return False.
        SavePrintSupports(printSupports)
        SaveViewSupports(viewSupports)

        If Not GDev.Save() Then
            GGlobal.LogGError("UpdateDeviceConfig")
            Return False
        End If

        Return True
    End Function

    Private Shared Sub SavePrintSupports(ByVal supports As List(Of GData.GPrintSupport))
        Dim deviceSupports As New List(Of GDevice.GDSupport)
        For Each printSupport As GData.GPrintSupport In supports
            ' Entries without a printer are dropped before the single SaveAll call.
            If printSupport.Printer IsNot Nothing Then
                deviceSupports.Add(New GDevice.GDSupport(printSupport.Support.CompanyCode.Value, printSupport.Support.Code.Value, printSupport.Printer, printSupport.PrinterSource))
            End If
        Next
        GDevice.GDSupport.SaveAll(deviceSupports.ToArray(), GDevice.GDeclaration.SupportTypeEnum.Print)
    End Sub

    Private Shared Sub SaveViewSupports(ByVal supports As List(Of GData.GViewSupport))
        Dim deviceSupports As New List(Of GDevice.GDSupportView)
        For Each viewSupport As GData.GViewSupport In supports
            If viewSupport.Reader IsNot Nothing Then
                deviceSupports.Add(New GDevice.GDSupportView(viewSupport.Support.CompanyCode.Value, viewSupport.Support.Code.Value, viewSupport.Reader, viewSupport.ReaderSource))
            End If
        Next
        GDevice.GDSupportView.SaveAll(deviceSupports.ToArray())
    End Sub

    Private Shared Function GetAllSupports() As List(Of GData.GSupport)
        ' A missing company yields an empty list, which leaves no supports mapped.
        Dim company As GData.GCompany = GData.GDataProxy.GetCompany(GD.CompanyCode)
        Dim supports As List(Of GData.GSupport)
        Dim items As GBasic.GItemList

        If company Is Nothing Then
            Return New List(Of GData.GSupport)
        End If

        supports = New List(Of GData.GSupport)
        items = GData.GSupport.MakeItemList(company, True)
        For Each item As GBasic.GItem In items
            ' Each item's Code and Suffix form the lookup key; items whose support cannot be
            ' loaded are skipped.
            Dim support As GData.GSupport = GData.GDataProxy.GetSupport(New GBasic.GCodeAndCompany(item.Code, item.Suffix))
            If support IsNot Nothing Then
                supports.Add(support)
            End If
        Next
        Return supports
    End Function

    Private Shared Function GetPaperSourceEvolisSB(ByVal devConfig As DeviceConfig, ByVal isContactless As Boolean) As GDevice.GDeclaration.EPaperSource
        ' Picks which Evolis stacks hold the requested media: both, stack 1, stack 2, or None. For
        ' example, MediaStack1 Contactless with MediaStack2 Paper gives KeyCardStack1 for cards
        ' and PaperStack2 for paper. None makes the caller add no support.
        If isContactless Then
            If devConfig.MediaStack1 = MediaType.Contactless And devConfig.MediaStack2 = MediaType.Contactless Then
                Return GDevice.GDeclaration.EPaperSource.KeyCardStack1And2
            ElseIf devConfig.MediaStack1 = MediaType.Contactless Then
                Return GDevice.GDeclaration.EPaperSource.KeyCardStack1
            ElseIf devConfig.MediaStack2 = MediaType.Contactless Then
                Return GDevice.GDeclaration.EPaperSource.KeyCardStack2
            Else
                Return GDevice.GDeclaration.EPaperSource.None
            End If
        Else
            If devConfig.MediaStack1 = MediaType.Paper And devConfig.MediaStack2 = MediaType.Paper Then
                Return GDevice.GDeclaration.EPaperSource.PaperStack1And2
            ElseIf devConfig.MediaStack1 = MediaType.Paper Then
                Return GDevice.GDeclaration.EPaperSource.PaperStack1
            ElseIf devConfig.MediaStack2 = MediaType.Paper Then
                Return GDevice.GDeclaration.EPaperSource.PaperStack2
            Else
                Return GDevice.GDeclaration.EPaperSource.None
            End If
        End If
    End Function
#End Region

#Region "Control"
    Private Shared Function InitGBasic() As Boolean
        ' Called first by each public operation except GetLastError; a failure ends the operation
        ' before any database is touched.
        Return GB.Init(True)
    End Function

    Private Shared Function InitGData() As Boolean
        ' The first call creates and inits the device handle; later calls only reconnect it. A
        ' failed Init resets the field so the next call starts over, while a failed ConnectDB
        ' keeps the existing object.
        If GDev Is Nothing Then
            GDev = New GDevGlobal().GDev
            If Not GDev.Init Then
                GDev = Nothing
                Return False
            End If
        ElseIf Not GDev.ConnectDB Then
            Return False
        End If

        ' If this part fails, GDev stays connected; the callers run DisconnectDatabases after an
        ' InitGData failure.
        If GD Is Nothing Then
            GD = New GDGlobal().GD
            If Not GD.Init Then
                GD = Nothing
                Return False
            End If
        ElseIf Not GD.ConnectDB Then
            Return False
        End If

        Return True
    End Function

    Private Shared Function InitControl() As Boolean

        If GGSDC Is Nothing Then
            GGSDC = New GSDControl.GSDGlobal().GGSDC
            If Not GGSDC.Init Then
                GGSDC = Nothing
                GGlobal.LogGError("InitControl failed")
                Return False
            End If
        ElseIf Not GGSDC.ConnectDBAll() Then
            GGlobal.LogGError("InitControl ConnectDBAll failed")
            Return False
        End If

        ' Re-read on every call, even when GGSDC already existed.
        ACDTA = TryCast(GAccessControl.CurrentAccessControl, GAccessControlDTA)
        If ACDTA Is Nothing Then
            GGlobal.LogError("Wrong Access Control Type : must be GAccessControlDTA")
            Return False
        End If

        Return True
    End Function

    Private Shared Function UpdateGSDControl(ByVal readSerialNumberOnly As Boolean) As Boolean
        ' Saved with Update; if Update fails, False is returned with the value still set in
        ' memory.
        GGSDC.CommonConfig.ReadOnlyModeForCoder = readSerialNumberOnly
        If Not GGSDC.CommonConfig.Update Then Return False

        Return True
    End Function

    Private Shared Sub DisconnectDatabases()
        ' Only handles that exist are disconnected. They stay allocated for reuse by the next
        ' InitGData or InitControl.
        If Not GDev Is Nothing Then GDev.DisconnectDB()
        If Not GD Is Nothing Then GD.DisconnectDB()
        If Not GGSDC Is Nothing Then GGSDC.DisconnectDBAll()
        ' A full collection followed by WaitForPendingFinalizers runs the finalizers of objects
        ' that are already unreachable before the method returns.
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>
    ''' Example: File "GData" copies &lt;G7Path&gt;\ModelDB\GData.mdb over
    ''' &lt;GPath&gt;\DB\GData.mdb. Any exception is logged and turned into False.
    ''' A database file stands for the database of its base name (GMDB), whose model is its
    ''' schema without rows, so that database's tables are emptied; a file without a database
    ''' (GSafe, GSDControl) stays a copy.
    ''' </summary>
    Private Shared Function CopyModelDB(ByVal File As String) As Boolean
        Dim source As String = Path.Combine(GB.G7Path, "ModelDB\" & File & ".mdb")
        Dim dest As String = Path.Combine(GB.GPath, "DB\" & File & ".mdb")
        Try
            System.IO.File.Copy(source, dest, True)
        Catch ex As Exception
            GGlobal.LogError("CopyModelDB " & ex.Message)
            Return False
        End Try
        ' After the copy, the file is opened as a GMDB. If Init fails, the plain copy counts as
        ' success.
        Using db As New GBasic.GMDB
            If Not db.Init(dest, False) Then Return True
            ' Each table listed in the public schema is truncated. The first failing TRUNCATE
            ' returns False, leaving later tables as copied.
            For Each table As DataRow In db.Query("SELECT tablename FROM pg_tables WHERE schemaname = 'public'", New Object() {}).Rows
                If Not db.ExecuteQuery("TRUNCATE TABLE " & CStr(table(0)), New Object() {}) Then
                    GGlobal.LogGError("CopyModelDB " & File)
                    Return False
                End If
            Next
        End Using
        Return True
    End Function

    Private Shared Function CopyModelLocalIni(ByVal File As String) As Boolean
        Dim source As String = Path.Combine(GB.G7Path, "ModelLocalIni\" & File & ".ini")

        ' The destination is LocalIni\<ActiveSeasonCode>\<File>.ini under GLocalPath; for example,
        ' GDevice goes to LocalIni\<season>\GDevice.ini. The folder is created if missing, and an
        ' existing file is overwritten.
        Dim subPath As String = Path.Combine(GB.GLocalPath, "LocalIni\" & GB.ActiveSeasonCode)
        Dim dest As String = Path.Combine(subPath, File & ".ini")
        Try
            Directory.CreateDirectory(subPath)
            System.IO.File.Copy(source, dest, True)
        Catch ex As Exception
            GGlobal.LogError("CopyModelLocalIni " & ex.Message)
            Return False
        End Try
        Return True
    End Function

#End Region

#Region "CatalogImport"

    ''' <summary>
    ''' Adapter with the importer's MessageEvent signature that re-raises the text as ImportEvent.
    ''' </summary>
    Private Shared Sub HandleDTAImport(ByVal message As String)
        RaiseEvent ImportEvent(message)
    End Sub

    ''' <summary>
    ''' Connects a new importer to the concentrator, checks for contractor changes and imports them.
    ''' razModel decides how an up-to-date result counts: after a database reset there must be
    ''' something to import, otherwise having nothing to do is success.
    ''' </summary>
    Private Shared Function ImportCatalogs(ByVal razModel As Boolean) As Boolean
        ' Connexion à la concentrator inventory
        Dim GDtaImp As GDTAImport.GDTGlobal = New GDTAImport.GDTGlobal
        If Not GDtaImp.GDTAImp.Init() Then
            GGlobal.LogGError("Error Init GDTAImport")
            Return False
        End If

        If Not GDtaImp.GDTAImp.ConnectInventory Then
            GGlobal.LogGError("Error ConnectInventory")
            Return False
        End If

        ' Check contractors : permet de voir si import est nécessaire
        Dim upToDate As Boolean = False
        If Not GDtaImp.GDTAImp.Importer.CheckContractors(True, upToDate) Then
            If upToDate Then
                If razModel Then
                    GGlobal.LogError("CheckContractors: nothing to import")
                    Return False
                Else
                    GGlobal.Trace(GBasicCS.TraceLevel.Verbose, "CheckContractors: nothing to do")
                    Return True
                End If
            Else
                GGlobal.LogGError("Error CheckContractors")
                Return False
            End If
        End If

        ' The handler is attached only for the duration of ImportContractors, so importer messages
        ' reach ImportEvent; it is removed right afterwards.
        AddHandler GDtaImp.GDTAImp.Importer.MessageEvent, AddressOf HandleDTAImport
        Dim imported As Boolean = GDtaImp.GDTAImp.Importer.ImportContractors(True)
        RemoveHandler GDtaImp.GDTAImp.Importer.MessageEvent, AddressOf HandleDTAImport
        If Not imported Then
            GGlobal.LogGError("Error ImportContractors")
            Return False
        End If

        Return True
    End Function
#End Region

    ''' <summary>
    ''' Returns the last error text recorded by GGlobal, for callers that only receive False or
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetLastError() As String
        Return GGlobal.GetLastError()
    End Function

#End Region

End Class
