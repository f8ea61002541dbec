' Imports contractor catalogues from the inventory service into the local data store.
' ImportContractors creates a sale profile, prepares the support collection and loads the
' configuration. It then walks GGlobal.catalogInfoList and, for each catalogue with a contractor,
' either skips it when the stored version is current or runs ImportCatalog and records the new
' version. ImportCatalog first invalidates the local objects tied to that catalogue, then runs the
' import steps in a fixed order. Progress, messages and errors reach callers through the three
' events, while ErrCpt, WarnCpt, firstShot and MediaList carry state across the steps.
Imports System.Globalization

Imports GBasic
Imports GBasicCS
Imports GData

Imports GACDTA.InventoryService

Partial Public Class GImporter

	''' <summary>
	''' Carries localized progress text; most messages raised here are also written to the trace.
	''' </summary>
	Public Delegate Sub MessageEventEventHandler(ByVal S As String)
	Public Event MessageEvent As MessageEventEventHandler

	''' <summary>
	''' RaiseErrorEvent passes whatever GGlobal.MyGbasic.GB.Error holds at that moment, even when
	''' the failing step recorded its details elsewhere.
	''' </summary>
	Public Delegate Sub ErrorEventEventHandler(ByVal GE As GBasic.GError)
	Public Event ErrorEvent As ErrorEventEventHandler

	''' <summary>
	''' ImportContractors raises (10000, 0) before each catalogue is fetched, and ImportCatalog
	''' raises (n*2, n*2) at its end, where n is the product count; 150 products give (300, 300).
	''' </summary>
	Public Delegate Sub ProgressEventEventHandler(ByVal Total As Integer, ByVal Current As Integer)
	Public Event ProgressEvent As ProgressEventEventHandler

	''' <summary>
	''' Both ids are reset to empty at the start of every ImportCatalog, so one catalogue's media
	''' ids never carry into the next.
	''' </summary>
	Private BarCodeMediumId As String = String.Empty
	Private KeycardMediumId As String = String.Empty
	Private DefaultSupport As New GData.GSupport
	''' <summary>
	''' UnvalidObjects sets this to Nothing for every catalogue, so nothing may rely on it before
	''' the later steps assign it again.
	''' </summary>
	Private DefaultPrintingFormat As New GData.GPrintingFormat
	''' <summary>
	''' Assigned only when CreateSaleProfile succeeds, which happens once at the start of
	''' ImportContractors.
	''' </summary>
	Private DefaultSaleProfile As GData.GCashDeskModel

	''' <summary>
	''' These names are combined with the company code through GGBasic.FormatId to build external
	''' references; DEFSALPROF tags the sale profile made by CreateSaleProfile.
	''' </summary>
	Private Const DEFSALPROF As String = "Artificial Sale Profile"
	Private Const MAINPROD As String = "Artificial MainProducts"
	Private Const DEFPROCAT As String = "Artificial Product category"
	Private Const VALFORMERC As String = "Artificial validity for merchandize"
	Private Const DEFPRIMAS As String = "Artificial PrintMask"
	Private Const VALCAT As String = "Artificial validity category "
	Private Const CANCELMEDIUM As String = "Medium for cancelation"
	Private Const DEFMEDIUM As String = "Artificial Medium"
	Private Const DEFTAXCODE As String = "EXO"
	Private Const DEFPRICAT As String = "Artificial Price category"
	Private Const CONSCAT As String = "Artificial Consumer category"

	''' <summary>
	''' Cleared by the first catalogue that ImportCatalog actually imports, so the cash desk names
	''' and the company name are set once per instance; catalogues skipped by the version check
	''' leave it unchanged.
	''' </summary>
	Private firstShot As Boolean = True
	''' <summary>
	''' Both counters are never reset here, so they add up over the whole life of the instance, and
	''' EndProcess prints a summary only when one of them is above zero.
	''' </summary>
	Private ErrCpt As Integer = 0
	Private WarnCpt As Integer = 0
	Private ACDTAConfig As GACDTA.GCConfig
	''' <summary>
	''' Rebuilt as an empty dictionary for each catalogue in UnvalidObjects and filled by
	''' CreateTicketMedia, keyed by support code.
	''' </summary>
	Private MediaList As Dictionary(Of String, MediaLink)
	''' <summary>
	''' UpdateSeasonBorder copies season dates only while this equals exactly 1.
	''' </summary>
	Private NumberOfContractors As Integer = 0
	''' <summary>
	''' Reset to False at the start of each catalogue import.
	''' </summary>
	Private WithPriceCategories As Boolean
	''' <summary>
	''' True after CreateTicketMedia only when _SupportCol held at least one support.
	''' </summary>
	Private IsReloadMedia As Boolean
	Private ProdsByVal As Dictionary(Of String, GACDTA.InventoryService.TicketProduct)
	Private TakenSize As Double
	Private OldStart As Double
	''' <summary>
	''' Filled by MakeSupportCol before the catalogue loop and read by CreateTicketMedia for every
	''' catalogue.
	''' </summary>
	Private _SupportCol As GBasic.GGenericCollection(Of GData.GSupport)
	Private deposits As List(Of String) = Nothing
	Private NbProductCat As Integer = 0
	Private NbConsumerCat As Integer = 0
	Private NbValidityCat As Integer = 0
	Private DefaultCurrency As String = ""

       Public Sub RaiseErrorEvent()
           RaiseEvent ErrorEvent(GGlobal.MyGbasic.GB.Error)
       End Sub

       ''' <summary>
       ''' Returns Nothing rather than an empty list when no catalogue list is loaded; entries whose
       ''' contractor is missing keep the default ContractorId.
       ''' </summary>
       Public Function GetCatalogInfos() As List(Of CatalogInfo)
           If GGlobal.catalogInfoList Is Nothing Then
               Return Nothing
           Else
               Dim res As New List(Of CatalogInfo)
               For Each catcat As ContractorCatalogue In GGlobal.catalogInfoList
                   Dim catinfo As New CatalogInfo
                   catinfo.CatalogId = catcat.CatalogId
                   If catcat.contractor IsNot Nothing Then
                       catinfo.ContractorId = catcat.contractor.Id
                   End If
                   catinfo.Name = catcat.CatalogName
                   res.Add(catinfo)
               Next
               Return res
           End If
       End Function

	''' <summary>
	''' The trace file is cleared first so the trace holds only this run. Any failure returns False
	''' at once, without EndProcess, so no summary is written. The method also returns False when no
	''' catalogue list is loaded, and returns True when every catalogue was skipped.
	''' </summary>
	Public Function ImportContractors(ByVal WithVersionCheck As Boolean) As Boolean
           GGlobal.Trace.DeleteTraceFile()
           If CreateSaleProfile() = False Then
               Return False
           End If
           MakeSupportCol()
           ACDTAConfig = GACDTA.GDataProxy.GetConfig()
		' Declared outside the loop so that, after the loop, it still refers to the last catalogue
		' iterated, whose contractor then drives UpdateSeasonBorder.
		Dim c_c As ContractorCatalogue = Nothing
           If GGlobal.catalogInfoList IsNot Nothing Then
               For Each c_c In GGlobal.catalogInfoList
                   ' A catalogue without a contractor gets no version check, no import and no
                   ' version record.
                   If c_c.contractor Is Nothing Then
                       Continue For
                   End If
                   ' Set before anything else touches this catalogue, so every later step sees
                   ' this contractor's default language.
                   GGlobal.ContractorLanguage = c_c.contractor.DefaultLanguageCode
                   Dim c As Catalog
                   ' AndAlso means the service is asked for the version only when a check is
                   ' requested. A failed or negative check falls through to a full import.
                   If WithVersionCheck AndAlso TestVersion(c_c.CatalogId) Then
                       GGlobal.Trace.Print(TraceLevel.INF, GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblVersionOK) & " " & c_c.Name)
                       RaiseEvent MessageEvent(GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblVersionOK) & " " & c_c.Name)
                   Else
                       If ImportContractor(c_c.contractor) = False Then
                           Return False
                       End If
                       RaiseEvent ProgressEvent(10000, 0)
                       c = GetCatalog(c_c.CatalogId)
                       If c Is Nothing Then
                           Return False
                       End If
                       ' ErrCpt is raised here, but the early return skips EndProcess, so this
                       ' count shows only in a later summary of the same instance.
                       If ImportCatalog(c_c, c) = False Then
                           ErrCpt += 1
                           Return False
                       End If
                       ' The version is stored only after a successful import, so a catalogue that
                       ' failed is imported again on the next run; the result is not checked.
                       SetVersion(c_c)
                   End If
               Next

               ' If the list was empty, c_c is still Nothing and the season dates are left alone.
               If Not c_c Is Nothing Then
                   UpdateSeasonBorder(c_c.contractor)
               End If
               EndProcess()

               Return True
           Else
               EndProcess()
               Return False
           End If
	End Function

	''' <summary>
	''' Only announces and traces the contractor and always returns True.
	''' </summary>
	Private Function ImportContractor(ByVal Contractor As GACDTA.InventoryService.Contractor) As Boolean
           RaiseEvent MessageEvent(GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblImportContractor) & " " & GetLocText(Contractor.Name))
           GGlobal.Trace.Print(TraceLevel.INF, "*********************************************************************")
           GGlobal.Trace.Print(TraceLevel.INF, GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblImportContractor) & " " & GetLocText(Contractor.Name) & " [" & Contractor.Id & "]")
           GGlobal.Trace.Print(TraceLevel.INF, "*********************************************************************")
           GGlobal.Trace.PrintObject(TraceLevel.INF, "Contractor detail: ", Contractor)
           Return True
       End Function
	''' <summary>
	''' The summary line is traced at warning level and raised as a message only when errors or
	''' warnings were counted. The closing banner is always written.
	''' </summary>
	Private Sub EndProcess()
		If ErrCpt > 0 Or WarnCpt > 0 Then
			Dim msg As String = GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblSummary)
			msg += " " & ErrCpt.ToString & " " & GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblErrorSummary)
			msg += ", " & WarnCpt.ToString & " " & GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblWarnSummary)
               GGlobal.Trace.Print(TraceLevel.WAR, msg)
               RaiseEvent MessageEvent(msg)
		End If
           GGlobal.Trace.Print(TraceLevel.INF, "*********************************************************************")
           GGlobal.Trace.Print(TraceLevel.INF, "End of import")
           GGlobal.Trace.Print(TraceLevel.INF, "*********************************************************************")
	End Sub

	Private Sub UpdateSeasonBorder(ByVal contractor As GACDTA.InventoryService.Contractor)
		' A last catalogue without contractor gives no season dates.
		If contractor Is Nothing Then Exit Sub
		Dim doUpdate As Boolean = False
		' Each date has its own Specified flag, so one of them can be updated alone. The
		' configuration is saved once, and only if at least one date changed.
		If Me.NumberOfContractors = 1 Then
			If contractor.SeasonStartDateSpecified Then
                   GGlobal.MyGdata.GD.GDConfig.StartDate.Value = contractor.SeasonStartDate
                   doUpdate = True
                   GGlobal.Trace.Print(TraceLevel.WAR, "Start Season date sets to " & contractor.SeasonStartDate.ToShortDateString)
               End If

			If contractor.SeasonEndDateSpecified Then
                   GGlobal.MyGdata.GD.GDConfig.EndDate.Value = contractor.SeasonEndDate
                   doUpdate = True
                   GGlobal.Trace.Print(TraceLevel.WAR, "End Season date sets to " & contractor.SeasonEndDate.ToShortDateString)
               End If
		End If

           If doUpdate Then
               GGlobal.MyGdata.GD.GDConfig.Update(False)
           End If

	End Sub

	''' <summary>
	''' Copies rounding, display format, ISO code, label and symbol layout from the service currency
	''' onto G7Currency. Existing Label and CodeAlpha values are kept when they are already filled.
	''' </summary>
	Private Sub TransfertCurrency(ByVal DTACurrency As GACDTA.InventoryService.Currency, ByRef G7Currency As GData.GCurrency)
		With G7Currency

			.BusinessRound.Value = Convert.ToDouble(DTACurrency.RoundingPrecision)

			' HalfUp maps to rmTruncate, Up and UpMagnitude map to rmUp, and Bucker and
			' UpSignificand map to rmDown. Any other rule leaves BusinessRoundRule as it was.
			Select Case DTACurrency.RoundingRule

				' arrondi standard
				Case RoundingRuleEnum.HalfUp
					.BusinessRoundRule = GBasic.GDeclaration.ERoundDoubleMode.rmTruncate
                   ' arrondi vers l'infini
				Case RoundingRuleEnum.Up
					.BusinessRoundRule = GBasic.GDeclaration.ERoundDoubleMode.rmUp
                   'arrondi up mais sur les positifs et arrondi down sur les négatifs
				Case RoundingRuleEnum.Bucker
					.BusinessRoundRule = GBasic.GDeclaration.ERoundDoubleMode.rmDown
					'arrondi standard down
				Case RoundingRuleEnum.UpSignificand
					.BusinessRoundRule = GBasic.GDeclaration.ERoundDoubleMode.rmDown
                   'arrondi a l'infini positif
				Case RoundingRuleEnum.UpMagnitude
					.BusinessRoundRule = GBasic.GDeclaration.ERoundDoubleMode.rmUp
               End Select

               ' Cash rounding reuses the business precision and rule, so both round alike.
               .CashPrecision.Value = Convert.ToDouble(DTACurrency.RoundingPrecision)
               .CashRoundRule = .BusinessRoundRule
               .CFormat.Value = "###,###,##0"

               ' Starts equal to the rounding precision and is replaced below when a digit count
               ' is given; with DigitsAfterDecimalPoint = 2 it becomes 10^-2 = 0.01 and CFormat
               ' gets ".00".
               .CurrencyPrecision.Value = .BusinessRound.Value

               If DTACurrency.DigitsAfterDecimalPointSpecified AndAlso _
                       DTACurrency.DigitsAfterDecimalPoint > 0 Then
                   .CFormat.Value &= "." & New String("0"c, DTACurrency.DigitsAfterDecimalPoint)
                   .CurrencyPrecision.Value = Math.Pow(10, -DTACurrency.DigitsAfterDecimalPoint)
               Else
                   ' Without a digit count, the decimals are taken from the rounding precision
                   ' printed in the invariant culture, so the separator is always '.'. For example
                   ' 0.05 prints as "0.05", leaving "05" and a format of "###,###,##0.00", while 1
                   ' has no separator and adds no decimals.
                   Dim inv As CultureInfo = System.Globalization.CultureInfo.InvariantCulture
                   Dim decs As String = DTACurrency.RoundingPrecision.ToString(inv)
                   Dim sepPos As Integer = decs.IndexOf(inv.NumberFormat.NumberDecimalSeparator)
                   If sepPos >= 0 Then
                       decs = decs.Substring(sepPos + 1)
                       .CFormat.Value &= "." & New String("0"c, decs.Length)
                   End If
               End If

               .CodeIso.Value = DTACurrency.CurrencyCode.ToString
               .CurrencyType = GData.GDeclaration.ECurrencyType.Scripted

               ' The label is filled only when empty, so a label already set on the currency
               ' survives a re-import.
               If String.IsNullOrEmpty(.Label.Value) Then
                   .Label.Value = GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCurrency) & " " & DTACurrency.CurrencyCode.ToString
               End If

               Dim nfInfo As NumberFormatInfo = CultureInfo.CurrentCulture.NumberFormat
               ' When the stored symbol differs from the current culture's symbol, it is only
               ' filled with the ISO code if empty. When it matches, the culture's own formatting
               ' of a sample amount decides the symbol position and spacing.
               If .CodeAlpha.Value <> nfInfo.CurrencySymbol Then
                   'Modif du CodeAlpha dans un premier temps en CurrencyCode
                   If String.IsNullOrEmpty(.CodeAlpha.Value) Then
                       .CodeAlpha.Value = DTACurrency.CurrencyCode.ToString
                   End If
               Else
                   .CodeAlpha.Value = nfInfo.CurrencySymbol
                   'Test if symbol is place before
                   Dim cost As Integer = 1212
                   ' If the "C" text starts with the symbol, the symbol goes first. WithBlank is
                   ' True when a plain space sits between the symbol and the number on that side.
                   Dim result_With_Currency_Symbol As String = cost.ToString("C", nfInfo)
                   Dim s As String = String.Empty
                   If result_With_Currency_Symbol.StartsWith(nfInfo.CurrencySymbol) Then
                       .SymbolFirst.Value = True
                       s = nfInfo.CurrencySymbol & " "
                   Else
                       .SymbolFirst.Value = False
                       s = " " & nfInfo.CurrencySymbol
                   End If
                   .WithBlank.Value = result_With_Currency_Symbol.Contains(s)
               End If
           End With
       End Sub

       ''' <summary>
       ''' The steps run in this fixed order, and the first one that fails stops the catalogue with
       ''' False. Old objects are invalidated first, then media, attributes, groups, calendars,
       ''' categories and print masks are created, and products, deposits and packages come last.
       ''' </summary>
       Private Function ImportCatalog(ByVal Contcat As ContractorCatalogue, ByVal Cat As Catalog) As Boolean
           GGlobal.Trace.PrintObject(TraceLevel.INF, "Catalogue: " & Contcat.Name, Cat)
           WithPriceCategories = False

           Me.BarCodeMediumId = String.Empty
           Me.KeycardMediumId = String.Empty

           If UnvalidObjects(Contcat) = False Then
               Return False
           End If

           If firstShot Then
               firstShot = False
               ' Neither failure here stops the import; each is only traced.
               If ImportCashDeskName() = False Then
                   GGlobal.Trace.Print(TraceLevel.ERR, "No point of sale in configuration")
               End If

               If UpdateCompany(GetLocText(Contcat.contractor.Name)) = False Then
                   GGlobal.Trace.Print(TraceLevel.ERR, "No name for company")
               End If
           End If


           If CreateTicketMedia() = False Then
               Return False
           End If

           If CreatePhotoAttribute() = False Then
               Return False
           End If

           If CreateGroup(Contcat, Cat) = False Then
               Return False
           End If

           If ImportValidityCalendar(Contcat, Cat) = False Then
               Return False
           End If

           If ImportPriceCategories(Contcat, Cat) = False Then
               Return False
           End If

           If ImportProductCategories(Contcat, Cat) = False Then
               Return False
           End If

           If ImportConsumerCategories(Contcat, Cat) = False Then
               Return False
           End If

           If ImportValidityCategories(Contcat, Cat) = False Then
               Return False
           End If

           If CreateValiditiesForPackages(Contcat, Cat) = False Then
               Return False
           End If

           If ImportMediaTypes(Contcat, Cat) = False Then
               Return False
           End If

           If ImportTicketMedias(Contcat, Cat) = False Then
               Return False
           End If

           If ImportAttributes(Contcat, Cat) = False Then
               Return False
           End If

           If ImportPrintMasks(Contcat, Cat) = False Then
               Return False
           End If

           If ImportProducts(Contcat, Cat) = False Then
               Return False
           End If

           If ImportDeposits(Contcat, Cat) = False Then
               Return False
           End If

           If ImportPackages(Contcat, Cat) = False Then
               Return False
           End If

           ' Reports completion for this catalogue with equal total and current values.
           RaiseEvent ProgressEvent(Cat.Products.Length * 2, Cat.Products.Length * 2)

           ' Forces a full collection and waits for pending finalizers before the next catalogue.
           System.GC.Collect()
           System.GC.WaitForPendingFinalizers()

           Return True
       End Function

       ''' <summary>
       ''' Returns True only when the service version is above zero and a stored record has a
       ''' version at least as high. Stored 7 against service 7 gives True, and the catalogue is
       ''' skipped. Stored 6 against service 7, a missing record or a service version of 0 gives
       ''' False, and the catalogue is imported.
       ''' </summary>
       Private Function TestVersion(ByVal CatalogId As String) As Boolean
           Dim request As New GetCatalogVersionRequest()
           Dim response As New GetCatalogVersionResponse()
           request.CatalogId = CatalogId

           ' A service failure is traced, raised as an error event and returns False, so the
           ' caller imports the catalogue in full.
           Try
               response = GGlobal.InvServ.GetCatalogVersion(request)
           Catch ex As Exception
               GGlobal.GDTAI.Error.InitWithString(ex.Message, GBasic.GDeclaration.EErrorLevel.EE_ERROR, Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, "", "", 0, "")
               GGlobal.Trace.Print(TraceLevel.FAT, ex.ToString)
               RaiseErrorEvent()
               Return False
           End Try

           If response.Version > 0 Then
               Dim cc As GACDTA.GContractorCatalogue = GACDTA.GContractorCatalogue.GetContractor(GGlobal.GDTAI.Company.Code, New GBasic.GBString(CatalogId))
               If cc Is Nothing Then
                   Return False
               Else
                   If CInt(cc.CatalogVersion.Value) < response.Version Then
                       Return False
                   Else
                       GGlobal.Trace.Print(TraceLevel.INF, GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblVersionOK) & " " & cc.Name.Value & " (" & response.Version.ToString & " vs " & cc.CatalogVersion.Value & ")")
                       Return True
                   End If
               End If
           End If
           Return False
       End Function

       ''' <summary>
       ''' Asks the service for the version again and stores it. A new record is created when none
       ''' exists for this company and catalogue, otherwise only CatalogVersion is updated.
       ''' </summary>
       Private Function SetVersion(ByVal ContrCat As ContractorCatalogue) As Boolean
           Dim request As New GetCatalogVersionRequest()
           Dim response As New GetCatalogVersionResponse()
           Dim cc As GACDTA.GContractorCatalogue
           request.CatalogId = ContrCat.CatalogId

           Try
               response = GGlobal.InvServ.GetCatalogVersion(request)
           Catch ex As Exception
               GGlobal.GDTAI.Error.InitWithString(ex.Message, GBasic.GDeclaration.EErrorLevel.EE_ERROR, Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, "", "", 0, "")
               GGlobal.Trace.Print(TraceLevel.FAT, ex.ToString)
               RaiseErrorEvent()
               Return False
           End Try

           cc = GACDTA.GContractorCatalogue.GetContractor(GGlobal.GDTAI.Company.Code, New GBasic.GBString(ContrCat.CatalogId))
           If cc Is Nothing Then
               ' The contractor here is never Nothing, because ImportContractors skips catalogues
               ' without one before calling this.
               cc = New GACDTA.GContractorCatalogue(GGlobal.GDTAI.Company.Code.Value, ContrCat.contractor.Id, ContrCat.CatalogId, ContrCat.Name, True, response.Version.ToString)
               Return cc.AddNew(False)
           Else
               cc.CatalogVersion.Value = response.Version.ToString
               Return cc.Update(False)
           End If
       End Function


       ''' <summary>
       ''' Prepares a catalogue for re-import. Matching tickets are invalidated and stripped, then
       ''' unlinked from the four groups, then validity calendars, supports and ticket attributes of
       ''' the catalogue are removed. Each phase runs only while Found is still True, and a failure
       ''' traces GD.Error, raises the error event and returns False.
       ''' </summary>
       Private Function UnvalidObjects(ByVal ContCat As ContractorCatalogue) As Boolean
           MediaList = New Dictionary(Of String, MediaLink)

           'Loop to unvalid all ticket
           'Make a list
           Dim ListOfTicket As New GBasic.GGenericCollection(Of GTicket)
           Dim Ticket As New GData.GTicket
           Dim Contractor As GBasic.GBString
           DefaultPrintingFormat = Nothing
           ' A new GTicket is made before each FindNext, so the instance already added to the list
           ' is not refilled. A ticket matches when the company-code part of its external
           ' reference equals the catalogue id.
           Dim Found As Boolean = GGlobal.MyGdata.GD.FindFirstTicketWithExternalRef(GGlobal.GDTAI.Company, True, Ticket)
           While Found
               If Not (String.IsNullOrEmpty(Ticket.ExternalRef.Value)) Then
                   Contractor = GGBasic.GetCompanyCodeFromId(Ticket.ExternalRef.Value)
               Else
                   Contractor = New GBasic.GBString
               End If

               If Contractor.Value = ContCat.CatalogId Then
                   ListOfTicket.Add(Ticket, Nothing, Nothing, Nothing)
               End If
               Ticket = New GData.GTicket
               Found = GGlobal.MyGdata.GD.FindNextTicketWithExternalRef(Ticket)
           End While


           'Unvalid these tickets
           Found = True
           Dim AllTicketsFound As Boolean = True
           For Each Ticket In ListOfTicket
               If Not (String.IsNullOrEmpty(Ticket.ExternalRef.Value)) Then
                   ' This code is used only in the trace line below.
                   Contractor = GGBasic.GetCodeFromId(Ticket.ExternalRef.Value)
               Else
                   Contractor = New GBasic.GBString
               End If
               ' Each ticket is made invalid and detached from its calendar. Its link tickets, MI,
               ' print masks and media are then deleted in a chain where each step runs only if
               ' the previous one succeeded, and Update comes last. The loop still visits every
               ' ticket after a failure, and AllTicketsFound keeps the combined result.
               Ticket.Valid.Value = False
               Ticket.Calendar_Code.Value = ""
               Ticket.Calendar_CompanyCode.Value = ""
               Ticket.Calendar_Type.Value = 0
               Found = Ticket.DeleteAllLinkTicketsForTicket(False)
               If Found Then
                   Found = Ticket.DeleteAllMIForTicket(False)
               End If
               If Found Then
                   Found = Ticket.DeleteAllPrintMaskForTicket(False)
               End If
               If Found Then
                   Found = Ticket.DeleteAllMediaForTicket(False)
               End If
               If Found Then
                   Found = Ticket.Update(False)
               End If

               GGlobal.Trace.Print(TraceLevel.INF, GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblUnvalidProduct) & " " & Ticket.Label.Value & " [" & Contractor.Value & "] ==> " & Found.ToString)
               AllTicketsFound = AllTicketsFound AndAlso Found
           Next
           Found = AllTicketsFound

           If Found Then
               ' The tickets are unlinked from the merchandize, paper ticket, controlled and
               ' package groups in that order, stopping at the first failure.
               Found = UnlinkTicket(ListOfTicket, GACDTA.GAccessControlDTA.Merchandize_Group)
               If Found Then
                   Found = UnlinkTicket(ListOfTicket, GACDTA.GAccessControlDTA.PaperTicket_Group)
               End If
               If Found Then
                   Found = UnlinkTicket(ListOfTicket, GACDTA.GAccessControlDTA.Controlled_Group)
               End If
               If Found Then
                   Found = UnlinkTicket(ListOfTicket, GACDTA.GAccessControlDTA.Package_Group)
               End If
           End If

           'Loop to unvalid Calendar
           If Found Then
               ' Only validity calendars whose external reference maps to this catalogue id are
               ' deleted.
               Dim Cals As GBasic.GGenericCollection(Of GCalendar) = GGlobal.MyGdata.GD.FindAllCalendar(GData.GDeclaration.ECalendarType.ctValidity)
               For Each Cal As GCalendar In Cals
                   If Not (String.IsNullOrEmpty(Cal.ExternalRef.Value)) Then
                       Contractor = GGBasic.GetCompanyCodeFromId(Cal.ExternalRef.Value)
                   Else
                       Contractor = New GBasic.GBString
                   End If
                   If Contractor.Value = ContCat.CatalogId Then
                       Found = Cal.Delete(False)
                   End If
               Next
           End If

           If Found Then
               DeleteAllSupport(ContCat)
           End If

           If Found Then
               ' supprimer tous les attributs du catalogue
               GACDTA.GTicketAttributes.DeleteAll(ContCat.CatalogId)
           End If
           If Found = False Then
               GGlobal.Trace.Print(TraceLevel.FAT, GGlobal.MyGdata.GD.Error.message.Message)
               RaiseErrorEvent()
               Return False
           End If
           Return True
       End Function
       ''' <summary>
       ''' Matching supports are collected first and deleted afterwards, so no deletion happens
       ''' while FindFirst/FindNext are still enumerating.
       ''' </summary>
       Private Sub DeleteAllSupport(ByVal contcat As ContractorCatalogue)
           Dim Supp As New GData.GSupport
           Dim Found As Boolean
           Dim SuppCol As New List(Of GData.GSupport)
           Found = GGlobal.MyGdata.GD.FindFirstSupport(GGlobal.GDTAI.Company.Code, Supp)
           While Found
               ' A support is removed when its external reference maps to this catalogue id.
               If Not String.IsNullOrEmpty(Supp.ExternalRef.Value) AndAlso _
                       GGBasic.GetCompanyCodeFromId(Supp.ExternalRef.Value).Value = contcat.CatalogId Then
                   SuppCol.Add(Supp)
               End If
               Supp = New GData.GSupport
               Found = GGlobal.MyGdata.GD.FindNextSupport(Supp)
           End While
           For Each Supp In SuppCol
               Supp.Delete(False)
           Next
       End Sub

       'Loop to unlink tickets
       Private Function UnlinkTicket(ByVal tickCol As GBasic.GGenericCollection(Of GData.GTicket), ByVal GroupName As String) As Boolean
           ' The group is looked up by an external reference built from the company code and the
           ' group name. Nothing is an error, while zero or several matches unlink nothing and
           ' still return True. Item(1) is the first element.
           Dim Groups As GBasic.GGenericCollection(Of GData.GGroup) = GData.GGroup.FindByExternalRef(New GBasic.GBString(GGBasic.FormatId(GGlobal.GDTAI.Company.Code, New GBasic.GBString(GroupName))))
           If Groups Is Nothing Then
               GGlobal.Trace.Print(TraceLevel.FAT, GGlobal.MyGdata.GD.Error.message.Message)
               RaiseErrorEvent()
               Return False
           End If

           If Groups.Count = 1 Then
               Dim MerchandizeGroup As GData.GGroup = Groups.Item(1)
               For Each Ticket As GData.GTicket In tickCol
                   If MerchandizeGroup.UnLinkTicket(Ticket, False) = False Then
                       Return False
                   End If
               Next
           End If
           Return True
       End Function

       ''' <summary>
       ''' Adds one MediaList entry per support, using the support code both as Code and as DTA_Id.
       ''' Media kind and support type are filled only when the support's type code is set and
       ''' found. A repeated support code makes Dictionary.Add throw.
       ''' </summary>
       Private Function CreateTicketMedia() As Boolean
           IsReloadMedia = False
           For Each Supp As GData.GSupport In _SupportCol
               Dim Link As New MediaLink
               Link.Code = Supp.Code.Value
               Link.CompanyCode = Supp.CompanyCode.Value
               Link.DTA_Id = Supp.Code.Value
               If Not (String.IsNullOrEmpty(Supp.SupportType_Code.Value)) Then
                   Dim SuppType As GData.GSupportType = GData.GSupportType.Find(Supp.SupportType_CompanyCode.Value, Supp.SupportType_Code.Value)
                   If SuppType IsNot Nothing Then
                       Link.MediaType = GetMediaKind(SuppType.Kind.Value)
                       Link.SupportTypeCode = SuppType.Code
                       Link.SupportTypeCompanyCode = SuppType.CompanyCode
                   End If
               End If
               MediaList.Add(Supp.Code.Value, Link)
               IsReloadMedia = True
           Next
           Return True
       End Function

       ''' <summary>
       ''' Asks for the next cash desk model code, then adds the profile tagged with the DEFSALPROF
       ''' external reference. It is linked to the company with a True flag and kept in
       ''' DefaultSaleProfile, and each successful call adds a new profile.
       ''' </summary>
       Private Function CreateSaleProfile() As Boolean
           Dim SaleProfile As New GData.GCashDeskModel
           If GData.GCodeGenerator.GetNextCashDeskModelCode(GGlobal.GDTAI.Company, SaleProfile.Code.Value) = False Then
               GGlobal.Trace.Print(TraceLevel.FAT, GGlobal.GDTAI.Error.message.Message)
               RaiseErrorEvent()
               Return False
           End If

           SaleProfile.CompanyCode.Value = GGlobal.GDTAI.Company.Code.Value
           SaleProfile.ExternalRef.Value = GGBasic.FormatId(GGlobal.GDTAI.Company.Code, New GBasic.GBString(DEFSALPROF))
           SaleProfile.Label.Value = GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCashDeskModel)
           SaleProfile.Geographic.Value = False
           SaleProfile.LockContractCustomer.Value = False
           SaleProfile.Valid.Value = True

           If SaleProfile.AddNew(False) = False Then
               GGlobal.Trace.Print(TraceLevel.FAT, GGlobal.GDTAI.Error.message.Message)
               RaiseErrorEvent()
               Return False
           End If

           GGlobal.Trace.Print(TraceLevel.INF, GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreateSaleProfile) & " " & SaleProfile.Label.Value & " ==> OK")
           SaleProfile.LinkCompany(GGlobal.GDTAI.Company, New GBasic.GBBoolean(True), False)
           DefaultSaleProfile = SaleProfile
           Return True
       End Function

       ''' <summary>
       ''' An empty label returns False without touching the company; ImportCatalog only traces that
       ''' case.
       ''' </summary>
       Private Function UpdateCompany(ByVal CompanyLabel As String) As Boolean
           If String.IsNullOrEmpty(CompanyLabel) Then
               Return False
           End If
           GGlobal.GDTAI.Company.Name.Value = CompanyLabel
           Return GGlobal.GDTAI.Company.Update(False)
       End Function
   End Class
