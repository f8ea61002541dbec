' Maps inventory-catalogue ticket media, attributes and photo requirements onto local ticket,
' support-type and more-info records during import. The two AssignMediaToTicket overloads get
' media ids from GetProductMediaList and a preferred media type from GetDefaultMediaTypeId and
' MediaTypeFromString. They check the ids with CheckMediaConsistency, then resolve each id through
' the shared MediaList dictionary and the DefaultSupport field. ImportMediaTypes clears
' DefaultSupport and creates or relabels one support type per catalogue media kind, so it is meant
' to run before tickets are given media. SaveMoreInfo links referenced more-info records and may
' add the "PHOTO" record that CreatePhotoAttribute guarantees exists.
Imports System.Collections.Generic
Imports GBasic
Imports GBasicCS
Imports GData
Imports GACDTA
Imports GDevice
Imports GSDControl

#Region "GImporter"

Partial Public Class GImporter

#Region "Ticket"

#Region "Media"
	''' <summary>
	''' Links every ticket-usage medium of the product as a Ticket support and every
	''' supplement-usage medium as a Coupon support, and picks the main support code for each group.
	''' When exactly one id is listed, that medium is used. When several are listed, the one whose
	''' type equals the product's default media type wins. If no default type is set, DefaultSupport
	''' is used when its code is among them. Always returns True; problems only show up as warnings
	''' from CheckMediaConsistency.
	''' </summary>
	Private Function AssignMediaToTicket(ByVal prod As InventoryService.Product, ByVal ConsumerId As String, ByVal PriceId As String, ByRef Tick As GTicket) As Boolean
		Dim defMedType As InventoryService.TicketMediaTypeEnum = Nothing
		Dim MedLink As MediaLink = Nothing
		Dim medList As List(Of String)
		If TypeOf prod Is InventoryService.TicketProduct Then
			Dim tpr As InventoryService.TicketProduct = DirectCast(prod, InventoryService.TicketProduct)
			' Stays at the enum's default value for non-ticket products, or when no matching
			' "defaultticketmediatype" attribute exists, and every `<> Nothing` test below treats
			' that value as "no preference".
			defMedType = MediaTypeFromString(GetDefaultMediaTypeId(tpr, ConsumerId, PriceId))
		End If
		medList = GetProductMediaList(prod, ConsumerId, PriceId, InventoryService.PrintMaskUsageEnum.Ticket) 'for unique ticket and first of compound
		' Ids that CheckMediaConsistency reports as unknown are still counted in medList.Count
		' below. For example, a single unknown id gives Count = 1 with MedLink still Nothing.
		CheckMediaConsistency(medList, defMedType, Tick.Label.Value)
		For Each mediumId As String In medList
			If MediaList.ContainsKey(mediumId) Then
				Dim med As MediaLink = MediaList(mediumId)
				Tick.LinkSupport(ETicketSupportType.Ticket, New GBString(med.CompanyCode), New GBString(med.Code), False)
				' With several media the main support is chosen by type or by DefaultSupport. If
				' neither matches, Support_Code keeps whatever value it already had.
				If medList.Count > 1 Then
					If defMedType <> Nothing Then
						If defMedType = med.MediaType Then
							Tick.Support_Code.Value = med.Code
							Tick.Support_CompanyCode.Value = med.CompanyCode
						End If
					ElseIf (Not DefaultSupport Is Nothing) AndAlso DefaultSupport.Code.Value = med.Code Then
						Tick.Support_Code.Value = DefaultSupport.Code.Value
						Tick.Support_CompanyCode.Value = DefaultSupport.CompanyCode.Value
					End If
				Else
					Tick.Support_Code.Value = med.Code
					Tick.Support_CompanyCode.Value = med.CompanyCode
					' Only remembered in the single-medium case, where it drives the barcode test
					' below.
					MedLink = med
				End If
			End If
		Next
		If medList.Count > 0 Then
			' Runs for a single non-barcode medium, for several media (MedLink stays Nothing), and
			' for a single id that is missing from MediaList.
			If (MedLink Is Nothing OrElse MedLink.MediaType <> InventoryService.TicketMediaTypeEnum.Barcode) Then
				If IsReloadMedia Then
					For Each mediumId As KeyValuePair(Of String, MediaLink) In MediaList
						' Only dictionary entries whose key equals the medium's own code are
						' linked in reload mode.
						If mediumId.Key = mediumId.Value.Code Then
							Tick.LinkSupport(ETicketSupportType.Ticket, New GBString(mediumId.Value.CompanyCode), New GBString(mediumId.Value.Code), False)
						End If
					Next
				End If
				' Fixed support only for exactly one listed medium without reload; two ids, or
				' reload mode, make the support variable. A single barcode medium never reaches
				' this line, so VariableSupport keeps its prior value.
				If medList.Count = 1 And IsReloadMedia = False Then Tick.VariableSupport.Value = False Else Tick.VariableSupport.Value = True
			End If
		End If
		medList = GetProductMediaList(prod, ConsumerId, PriceId, InventoryService.PrintMaskUsageEnum.TicketSupplement)
		For Each mediumId As String In medList
			If MediaList.ContainsKey(mediumId) Then
				Dim med As MediaLink = MediaList(mediumId)
				Tick.LinkSupport(ETicketSupportType.Coupon, New GBString(med.CompanyCode), New GBString(med.Code), False)
				' Unlike the ticket group, the default-type choice is applied even when only one
				' supplement medium is listed. Nothing here sets CSupport_Code unconditionally for
				' a single medium.
				If defMedType <> Nothing Then
					If defMedType = med.MediaType Then
						Tick.CSupport_Code.Value = med.Code
						Tick.CSupport_CompanyCode.Value = med.CompanyCode
					End If
				ElseIf (Not DefaultSupport Is Nothing) AndAlso DefaultSupport.Code.Value = med.Code Then
					Tick.CSupport_Code.Value = DefaultSupport.Code.Value
					Tick.CSupport_CompanyCode.Value = DefaultSupport.CompanyCode.Value
				End If
			End If
		Next
		' Any supplement medium turns on coupon retraining of type Close. CVariableSupport follows
		' the count: 1 gives False, 2 or more give True.
		If medList.Count > 0 Then
			Tick.CRetraining.Value = True
			Tick.CRetrainingType = ERetrainingType.Close
			If medList.Count = 1 Then Tick.CVariableSupport.Value = False Else Tick.CVariableSupport.Value = True
		Else
			Tick.CRetraining.Value = False
		End If

		Return True
	End Function

	''' <summary>
	''' Same media assignment as the GTicket overload, applied to a parameterised ticket. The only
	''' difference is that the label used in consistency warnings comes from the pattern ticket
	''' found by company code, code and minimum unit.
	''' </summary>
	Private Function AssignMediaToTicket(ByVal prod As InventoryService.Product, ByVal ConsumerId As String, ByVal PriceId As String, ByRef Tick As GParamTicket) As Boolean
		Dim defMedType As InventoryService.TicketMediaTypeEnum = Nothing
		Dim MedLink As MediaLink = Nothing
		Dim medList As List(Of String)
		Dim PackPat As New GTicket
		If TypeOf prod Is InventoryService.TicketProduct Then
			Dim tpr As InventoryService.TicketProduct = DirectCast(prod, InventoryService.TicketProduct)
			defMedType = MediaTypeFromString(GetDefaultMediaTypeId(tpr, ConsumerId, PriceId))
		End If
		medList = GetProductMediaList(prod, ConsumerId, PriceId, InventoryService.PrintMaskUsageEnum.Ticket) 'for unique ticket and first of compound
		' PackPat is only read for its label. If FindTicket finds nothing, the warning uses
		' whatever label a new GTicket carries.
		Call MyGdata.GD.FindTicket(Tick.Ticket_CompanyCode, Tick.Ticket_Code, Tick.Ticket_MinUnit, PackPat)
		CheckMediaConsistency(medList, defMedType, PackPat.Label.Value)
		For Each mediumId As String In medList
			If MediaList.ContainsKey(mediumId) Then
				Dim med As MediaLink = MediaList(mediumId)
				Tick.LinkSupport(ETicketSupportType.Ticket, New GBString(med.CompanyCode), New GBString(med.Code), False)
				If medList.Count > 1 Then
					If defMedType <> Nothing Then
						If defMedType = med.MediaType Then
							Tick.Support_Code.Value = med.Code
							Tick.Support_CompanyCode.Value = med.CompanyCode
						End If
					ElseIf (Not DefaultSupport Is Nothing) AndAlso DefaultSupport.Code.Value = med.Code Then
						Tick.Support_Code.Value = DefaultSupport.Code.Value
						Tick.Support_CompanyCode.Value = DefaultSupport.CompanyCode.Value
					End If
				Else
					Tick.Support_Code.Value = med.Code
					Tick.Support_CompanyCode.Value = med.CompanyCode
					MedLink = med
				End If
			End If
		Next
		If medList.Count > 0 Then
			If (MedLink Is Nothing OrElse MedLink.MediaType <> InventoryService.TicketMediaTypeEnum.Barcode) Then
				If IsReloadMedia Then
					For Each mediumId As KeyValuePair(Of String, MediaLink) In MediaList
						If mediumId.Key = mediumId.Value.Code Then
							Tick.LinkSupport(ETicketSupportType.Ticket, New GBString(mediumId.Value.CompanyCode), New GBString(mediumId.Value.Code), False)
						End If
					Next
				End If
				If medList.Count = 1 And IsReloadMedia = False Then Tick.VariableSupport.Value = False Else Tick.VariableSupport.Value = True
			End If
		End If
		medList = GetProductMediaList(prod, ConsumerId, PriceId, InventoryService.PrintMaskUsageEnum.TicketSupplement)
		For Each mediumId As String In medList
			If MediaList.ContainsKey(mediumId) Then
				Dim med As MediaLink = MediaList(mediumId)
				Tick.LinkSupport(ETicketSupportType.Coupon, New GBString(med.CompanyCode), New GBString(med.Code), False)
				If defMedType <> Nothing Then
					If defMedType = med.MediaType Then
						Tick.CSupport_Code.Value = med.Code
						Tick.CSupport_CompanyCode.Value = med.CompanyCode
					End If
				ElseIf (Not DefaultSupport Is Nothing) AndAlso DefaultSupport.Code.Value = med.Code Then
					Tick.CSupport_Code.Value = DefaultSupport.Code.Value
					Tick.CSupport_CompanyCode.Value = DefaultSupport.CompanyCode.Value
				End If
			End If
		Next
		If medList.Count > 0 Then
			Tick.CRetraining.Value = True
			Tick.CRetrainingType = ERetrainingType.Close
			If medList.Count = 1 Then Tick.CVariableSupport.Value = False Else Tick.CVariableSupport.Value = True
		Else
			Tick.CRetraining.Value = False
		End If

		Return True
	End Function
	''' <summary>
	''' Adds to WarnCpt and traces an error when the product has no media, for each id missing from
	''' MediaList, and once more when a default type is set but no listed known medium has that
	''' type. Warns only; the caller goes on either way.
	''' </summary>
	Private Sub CheckMediaConsistency(ByVal medList As List(Of String), ByVal defMedType As InventoryService.TicketMediaTypeEnum, ByVal ProductLabel As String)
		Dim defGood As Boolean = False

		If medList.Count = 0 Then
			WarnCpt += 1
			GGlobal.Trace.Print(TraceLevel.ERROR_LEVEL, "MEDIUM INCONSISTENT")
			GGlobal.Trace.Print(TraceLevel.ERROR_LEVEL, "No media for product " + ProductLabel)
			' Returning early means an empty list never also gets the default-type warning.
			Return
		End If

		For Each mediumId As String In medList
			If MediaList.ContainsKey(mediumId) Then
				Dim med As MediaLink = MediaList(mediumId)
				If defMedType = med.MediaType Then
					defGood = True
				End If
			Else
				WarnCpt += 1
				GGlobal.Trace.Print(TraceLevel.ERROR_LEVEL, "MEDIUM INCONSISTENT")
				GGlobal.Trace.Print(TraceLevel.ERROR_LEVEL, "Unknow media for product " + ProductLabel)
			End If
		Next

		' `And` evaluates both sides, but both are plain Boolean tests so nothing is skipped. The
		' warning needs a real default type, not the enum default.
		If defGood = False And defMedType <> Nothing Then
			WarnCpt += 1
			GGlobal.Trace.Print(TraceLevel.ERROR_LEVEL, "MEDIUM INCONSISTENT")
			GGlobal.Trace.Print(TraceLevel.ERROR_LEVEL, "Default media not available for product " + ProductLabel)
		End If
	End Sub
	''' <summary>
	''' Collects the TicketMediaId of every print-mask entry whose usage matches and whose consumer
	''' and price category keys are empty (a wildcard) or equal the given ids. Entries stay in map
	''' order and duplicates are kept. Null products, non-ticket products and products without a
	''' print-mask map all give an empty list, which the callers report as "No media".
	''' </summary>
	Private Function GetProductMediaList(ByVal prod As InventoryService.Product, ByVal ConsumerId As String, ByVal PriceId As String, ByVal Usage As InventoryService.PrintMaskUsageEnum) As List(Of String)
		Dim resMediaList As New List(Of String)
		If prod Is Nothing Then
			Return resMediaList
		End If
		If TypeOf prod Is InventoryService.TicketProduct Then
			Dim tpr As InventoryService.TicketProduct = DirectCast(prod, InventoryService.TicketProduct)
			If tpr.PrintMaskMap Is Nothing Then
				Return resMediaList
			End If
			GetDefaultMediaTypeId(tpr, ConsumerId, PriceId)
			For Each uMap As InventoryService.PrintMaskMapItem In tpr.PrintMaskMap
				If String.IsNullOrEmpty(uMap.Key.ConsumerCategoryId) OrElse (TestStringEqualWithNothing(ConsumerId, uMap.Key.ConsumerCategoryId)) Then
					If String.IsNullOrEmpty(uMap.Key.PriceCategoryId) OrElse (TestStringEqualWithNothing(PriceId, uMap.Key.PriceCategoryId)) Then
						If uMap.Key.PrintMaskUsage = Usage Then
							resMediaList.Add(uMap.Value.TicketMediaId)
						End If
					End If
				End If
			Next
		End If
		Return resMediaList
	End Function
	''' <summary>
	''' Scans the product attributes with the same wildcard-or-equal category matching as
	''' GetProductMediaList. It returns the string value of the last matching
	''' "defaultticketmediatype" attribute; the key is compared case-insensitively. Returns
	''' String.Empty when nothing matches.
	''' </summary>
	Private Function GetDefaultMediaTypeId(ByVal prod As InventoryService.TicketProduct, ByVal ConsumerId As String, ByVal PriceId As String) As String
		If (prod.Attributes Is Nothing) OrElse (prod.Attributes.Length = 0) Then
			Return String.Empty
		End If
		Dim res As String = String.Empty
		For Each uMap As InventoryService.AttributeMapItem In prod.Attributes
			If String.IsNullOrEmpty(uMap.Key.ConsumerCategoryId) OrElse (TestStringEqualWithNothing(ConsumerId, uMap.Key.ConsumerCategoryId)) Then
				If String.IsNullOrEmpty(uMap.Key.PriceCategoryId) OrElse (TestStringEqualWithNothing(PriceId, uMap.Key.PriceCategoryId)) Then
					' Attributes under this key whose value is not a StringAttributeValue are
					' skipped rather than cast.
					If uMap.Value.Attribute.Key.ToLower = "defaultticketmediatype" AndAlso (TypeOf uMap.Value.Attribute.Value Is InventoryService.StringAttributeValue) Then
						res = DirectCast(uMap.Value.Attribute.Value, InventoryService.StringAttributeValue).Value
					End If
				End If
			End If
		Next
		Return res
	End Function
	''' <summary>
	''' Case-insensitive: "Barcode" and "BARCODE" both give Barcode. Any other text, including
	''' String.Empty, gives the enum's default value, which callers read as "no default type".
	''' </summary>
	Private Function MediaTypeFromString(ByVal Value As String) As InventoryService.TicketMediaTypeEnum
		Select Case Value.ToLower
			Case "keycard"
				Return InventoryService.TicketMediaTypeEnum.Keycard
			Case "barcode"
				Return InventoryService.TicketMediaTypeEnum.Barcode
			Case "swatch"
				Return InventoryService.TicketMediaTypeEnum.Swatch
			Case Else
				Return Nothing
		End Select
	End Function
	''' <summary>
	''' Points the given support at the first local support type found for the media's kind in the
	''' importing company, then saves it. Returns False when the kind has no support type, otherwise
	''' the result of sup.Update.
	''' </summary>
	Private Function linkMediaToMediaType(ByVal sup As GSupport, ByVal tm As InventoryService.TicketMedia) As Boolean
		Dim f As New GSupportType
		Dim ftyps As GGenericCollection(Of GSupportType)
		Dim ftyp As MediaKind = GetKind(tm.TicketMediaType)
		ftyps = GSupportType.Find(GDTAI.Company.Code.Value, ftyp)
		If ftyps Is Nothing OrElse ftyps.Count = 0 Then
			Return False
		End If
		' Index 1 is the first element, the same index ImportMediaTypes reads when exactly one
		' support type is found.
		f = ftyps(1)
		sup.SupportType_Code.Value = f.Code
		sup.SupportType_CompanyCode.Value = f.CompanyCode
		Return sup.Update
	End Function

	''' <summary>
	''' Makes sure each catalogue media kind has a local support type. Kinds with none, or with
	''' several, get a new type with a freshly generated code. A kind with exactly one type has that
	''' type's label refreshed. Returns False only when code generation fails, and stops the loop at
	''' that point.
	''' </summary>
	Private Function ImportMediaTypes(ByVal ContCat As ContractorCatalogue, ByVal Cat As InventoryService.Catalog) As Boolean
		Dim f As New GSupportType
		' Cleared before any early return, so AssignMediaToTicket's DefaultSupport fallback cannot
		' pick up a support left from a previous catalogue.
		DefaultSupport = Nothing
		If Cat.TicketMedias Is Nothing OrElse Cat.TicketMedias.Length = 0 Then
			Return True ' no media types to import
		End If
		For Each tm As InventoryService.TicketMedia In Cat.TicketMedias
			Dim ftyp As MediaKind = GetKind(tm.TicketMediaType)
			Dim ftyps As GGenericCollection(Of GSupportType)
			' Media types that GetKind cannot map are skipped silently.
			If ftyp Is Nothing Then
				Continue For
			End If
			ftyps = GSupportType.Find(GDTAI.Company.Code.Value, ftyp)
			If ftyps Is Nothing Then
				ftyps = New GGenericCollection(Of GSupportType)
			End If
			' A kind that already has two or more support types also gets a new one, so the count
			' for that kind grows by one on each import.
			If ftyps.Count = 0 OrElse ftyps.Count > 1 Then
				f = New GSupportType
				If GCodeGenerator.GetNextSupportTypeCode(GDTAI.Company, f.Code) = False Then
					GGlobal.Trace.Print(TraceLevel.ERROR_LEVEL, GDTAI.Error.message.Message)
					RaiseErrorEvent()
					Return False
				End If
				f.CompanyCode = GDTAI.Company.Code.Value
				f.Label = GetLocText(tm.Name)
				f.Kind = ftyp
				' With several contractors the contractor catalogue name is appended in braces, so
				' identical media names from different contractors get different labels.
				If NumberOfContractors > 1 Then
					f.Label += GetBracedText(ContCat.Name)
				End If
				' The result is only traced; a failed AddNew does not stop the import.
				Dim res As Boolean = f.AddNew()
				GGlobal.Trace.Print(TraceLevel.MESSAGE, GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreateMedium) + " " + f.Label + " [" + tm.Id + "] ==> " + res.ToString)
			ElseIf ftyps.Count = 1 Then
				f = ftyps.Item(1)
				f.Label = GetLocText(tm.Name)
				If NumberOfContractors > 1 Then
					f.Label += GetBracedText(ContCat.Name)
				End If
				f.Update()
			End If
		Next
		Return True
	End Function
	 ''' <summary>
	 ''' Maps catalogue media types to device media kinds: Keycard to Keycard, Barcode to Tracks,
	 ''' Swatch to ICC. Any other type gives Nothing, which callers treat as "no kind".
	 ''' </summary>
	 Private Function GetKind(ByVal DtaType As InventoryService.TicketMediaTypeEnum) As MediaKind
		Select Case DtaType
			Case InventoryService.TicketMediaTypeEnum.Keycard
				Return New MediaKind(GDevice.MediaKindEnum.Keycard)
			Case InventoryService.TicketMediaTypeEnum.Barcode
				Return New MediaKind(GDevice.MediaKindEnum.Tracks)
			Case InventoryService.TicketMediaTypeEnum.Swatch
				Return New MediaKind(GDevice.MediaKindEnum.ICC)
			Case Else
				Return Nothing
		End Select
	End Function
	 ''' <summary>
	 ''' Inverse of GetKind. Unmapped kinds give the enum's default value rather than Nothing as a
	 ''' reference.
	 ''' </summary>
	 Private Function GetMediaKind(ByVal Gtype As GDevice.MediaKindEnum) As InventoryService.TicketMediaTypeEnum
		Select Case Gtype
			Case Is = GDevice.MediaKindEnum.Keycard
				Return InventoryService.TicketMediaTypeEnum.Keycard
			Case Is = GDevice.MediaKindEnum.Tracks
				Return InventoryService.TicketMediaTypeEnum.Barcode
			Case Is = GDevice.MediaKindEnum.ICC
				Return InventoryService.TicketMediaTypeEnum.Swatch
			Case Else
				Return Nothing
		End Select
	End Function
#End Region

#Region "Info"
	''' <summary>
	''' True when the product flag demands a contact. Otherwise it is True when some attribute named
	''' exactly "ContactRequired" (case-sensitive) applies to the ticket and holds True. An
	''' attribute applies when each category key is empty or is a suffix of the ticket's consumer or
	''' price-group external reference.
	''' </summary>
	Private Function IsContactRequired(ByVal tpr As InventoryService.TicketProduct, ByVal dt As DTicket) As Boolean
		If tpr.ContactRequired = True Then
			Return True
		End If
		If (Not tpr.Attributes Is Nothing) AndAlso tpr.Attributes.Length > 0 Then
			For Each uMap As InventoryService.AttributeMapItem In tpr.Attributes
				Dim Found As Boolean = False
				If String.IsNullOrEmpty(uMap.Key.ConsumerCategoryId) OrElse (dt.Consumer_ExternalRef.EndsWith(uMap.Key.ConsumerCategoryId)) Then
					Found = True
				End If
				If String.IsNullOrEmpty(uMap.Key.PriceCategoryId) OrElse (dt.PriceGroup_ExternalRef.EndsWith(uMap.Key.PriceCategoryId)) Then
					' Keeps the consumer result; the price check can only clear Found, never set
					' it.
					Found = Found And True
				Else
					Found = False
				End If
				If Found = True Then
					If uMap.Value.Attribute.Key = "ContactRequired" Then
						' CType throws if a "ContactRequired" value is not a
						' BooleanAttributeValue.
						Dim ava = CType(uMap.Value.Attribute.Value, InventoryService.BooleanAttributeValue)
						If ava.Value = True Then Return True
					End If
				End If
			Next
		End If
		Return False
	End Function

	''' <summary>
	''' Returns whether a photo more-info should be attached and sets mandatory when it must be
	''' filled. The product's PhotoRequired flag decides first: Yes gives True and mandatory,
	''' Optional gives True. Only No falls back to matching "PhotoRequired" attributes, which use
	''' the same suffix matching as IsContactRequired.
	''' </summary>
	Private Function checkAttributePhoto(ByVal tpr As InventoryService.TicketProduct, ByVal dt As DTicket, ByRef mandatory As Boolean) As Boolean
		mandatory = False
		If tpr.PhotoRequired = InventoryService.NoOptionalMandatoryEnum.No Then
			If (Not tpr.Attributes Is Nothing) AndAlso tpr.Attributes.Length > 0 Then
				For Each uMap As InventoryService.AttributeMapItem In tpr.Attributes
					Dim Found As Boolean = False
					If String.IsNullOrEmpty(uMap.Key.ConsumerCategoryId) OrElse (dt.Consumer_ExternalRef.EndsWith(uMap.Key.ConsumerCategoryId)) Then
						Found = True
					End If
					If String.IsNullOrEmpty(uMap.Key.PriceCategoryId) OrElse (dt.PriceGroup_ExternalRef.EndsWith(uMap.Key.PriceCategoryId)) Then
						Found = Found And True
					Else
						Found = False
					End If
					If Found = True Then
						If uMap.Value.Attribute.Key = "PhotoRequired" Then
							Dim ava = CType(uMap.Value.Attribute.Value, InventoryService.StringAttributeValue)
							' The first applicable attribute holding "mandatory" or "optional"
							' (any case) decides. Other values are skipped and the scan goes on.
							If ava.Value.ToLower = "mandatory" Then
								mandatory = True : Return True
							ElseIf ava.Value.ToLower = "optional" Then
								Return True
							End If
						End If
					End If
				Next
			End If
			Return False
		ElseIf tpr.PhotoRequired = InventoryService.NoOptionalMandatoryEnum.Optional Then
			Return True
		ElseIf tpr.PhotoRequired = InventoryService.NoOptionalMandatoryEnum.Yes Then
			mandatory = True
			Return True
		End If
		' Reached only for PhotoRequired values other than No, Optional and Yes, and treats them
		' as requiring a photo.
		Return True
	End Function

	''' <summary>
	''' Links every more-info record referenced by the ticket's external refs. Then, if none of them
	''' is a Contact type, it adds the "PHOTO" record when checkAttributePhoto calls for a photo.
	''' Links run from today to the configured end date for the ticket's minimum unit.
	''' </summary>
	Private Sub SaveMoreInfo(ByVal prod As InventoryService.Product, ByVal dt As DTicket, ByVal Tick As GTicket)
		Dim mi As GMoreInfo
		Dim PosInfo As Short = 0
		Dim ContactInfo As Boolean = False
		Dim flag As New GBBoolean
		For Each v As ProductAttribute In dt.MI_ExternalRefs
			mi = GetMoreInfo(v.Reference)
			If (Not mi Is Nothing) Then
				flag.Value = True
				If mi.MIType = EMoreInfoType.Contact Then
					ContactInfo = True
					' Contact-type records are linked with the flag set to False; every other
					' record gets True.
					flag.Value = False
				End If
				' An explicit order is used as given; otherwise the position counts on from the
				' previous one. For example, orders 0, 0, 5, 0 give positions 1, 2, 5, 6.
				If v.Order > 0 Then
					PosInfo = v.Order
				Else
					PosInfo += 1
				End If
				Tick.LinkMoreInfo(New GCodeAndCompany(mi.Code.Value, mi.CompanyCode.Value), flag, New GBBoolean(True), New GBDate(Today), MyGdata.GD.GDConfig.EndDate, dt.MinUnit, PosInfo, New GBBoolean(True), False)
			End If
		Next
		' CreatePhotoAttribute makes "PHOTO" itself a Contact-type record, so a photo is only
		' added when no other contact info was linked.
		If TypeOf prod Is InventoryService.TicketProduct AndAlso ContactInfo = False Then ' a photo information ?
			Dim tpr As InventoryService.TicketProduct = CType(prod, InventoryService.TicketProduct)
			Dim Mand As Boolean = False
			If checkAttributePhoto(tpr, dt, Mand) Then
				mi = New GMoreInfo
				If MyGdata.GD.FindMoreInfo(GDTAI.Company.Code, New GBString("PHOTO"), mi) Then
					' The photo link reuses the current PosInfo (the last position assigned, or 0
					' when nothing was linked) and takes its mandatory flag from
					' checkAttributePhoto.
					Tick.LinkMoreInfo(New GCodeAndCompany(mi.Code.Value, mi.CompanyCode.Value), New GBBoolean(False), New GBBoolean(Mand), New GBDate(Today), MyGdata.GD.GDConfig.EndDate, dt.MinUnit, PosInfo, New GBBoolean(True), False)
				End If
			End If

		End If
	End Sub

	''' <summary>
	''' Same more-info linking as the GTicket overload, applied to a parameterised ticket. Position
	''' numbering and the photo rule are identical.
	''' </summary>
	Private Sub SaveMoreInfo(ByVal prod As InventoryService.Product, ByVal dt As DTicket, ByVal Tick As GParamTicket)
		Dim mi As GMoreInfo
		Dim PosInfo As Short = 0
		Dim ContactInfo As Boolean = False
		Dim flag As New GBBoolean
		For Each v As ProductAttribute In dt.MI_ExternalRefs
			mi = GetMoreInfo(v.Reference)
			If (Not mi Is Nothing) Then
				flag.Value = True
				If mi.MIType = EMoreInfoType.Contact Then
					ContactInfo = True
					flag.Value = False
				End If
				If v.Order > 0 Then
					PosInfo = v.Order
				Else
					PosInfo += 1
				End If
				Tick.LinkMoreInfo(New GCodeAndCompany(mi.Code.Value, mi.CompanyCode.Value), flag, New GBBoolean(True), New GBDate(Today), MyGdata.GD.GDConfig.EndDate, dt.MinUnit, PosInfo, New GBBoolean(True), False)
			End If
		Next
		If TypeOf prod Is InventoryService.TicketProduct AndAlso ContactInfo = False Then ' a photo information ?
			Dim tpr As InventoryService.TicketProduct = CType(prod, InventoryService.TicketProduct)
			Dim Mand As Boolean = False
			If checkAttributePhoto(tpr, dt, Mand) Then
				mi = New GMoreInfo
				If MyGdata.GD.FindMoreInfo(GDTAI.Company.Code, New GBString("PHOTO"), mi) Then
					Tick.LinkMoreInfo(New GCodeAndCompany(mi.Code.Value, mi.CompanyCode.Value), New GBBoolean(False), New GBBoolean(Mand), New GBDate(Today), MyGdata.GD.GDConfig.EndDate, dt.MinUnit, PosInfo, New GBBoolean(True), False)
				End If
			End If

		End If
	End Sub
#End Region

#End Region

#Region "Attribute"

	''' <summary>
	''' Walks every attribute of every product. Variable attributes are imported through the
	''' catalogue-level ImportAttribute overload. The others go through the overload that also gets
	''' the product id and the full map item. The first failing import aborts the walk and returns
	''' False; a catalogue without products succeeds.
	''' </summary>
	Private Function ImportAttributes(ByVal ContCat As ContractorCatalogue, ByVal Cat As InventoryService.Catalog) As Boolean
		If Cat.Products Is Nothing OrElse Cat.Products.Length = 0 Then
			Return True
		End If
		For Each prd As InventoryService.Product In Cat.Products
			If prd.Attributes Is Nothing OrElse prd.Attributes.Length = 0 Then
				Continue For
			End If
			For Each uMap As InventoryService.AttributeMapItem In prd.Attributes
				If uMap.Value.Attribute.IsVariable = True Then
					If ImportAttribute(ContCat, Cat, uMap.Value.Attribute) = False Then Return False
				Else
					If ImportAttribute(ContCat, Cat, prd.Id, uMap) = False Then Return False
				End If
			Next
		Next
		Return True
	End Function
#End Region

#Region "Photo Attribute"

	''' <summary>
	''' Ensures the company has a more-info record coded "PHOTO", which SaveMoreInfo looks up by
	''' that code. An existing record is left unchanged and gives True. Otherwise a visible,
	''' non-editable, single-line Contact record with processing disabled is created, and the AddNew
	''' result is returned.
	''' </summary>
	Private Function CreatePhotoAttribute() As Boolean
		Dim f As New GMoreInfo
		Dim res As Boolean
		res = MyGdata.GD.FindMoreInfo(GDTAI.Company.Code, New GBString("PHOTO"), f)
		If res = True Then
			Return True
		End If
		f.CompanyCode.Value = GDTAI.Company.Code.Value
		f.Code.Value = "PHOTO"
		f.Label.Value = "Photo"
		f.MultiLine.Value = False
		f.FreeEdit.Value = False
		f.ProcessType = EMoreInfoProcess.Disabled
		f.Visible.Value = True
		f.MIType = EMoreInfoType.Contact
		res = f.AddNew(False)
		GGlobal.Trace.Print(TraceLevel.MESSAGE, GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreateAttributes) + " " + f.Label.Value + " ==> " + res.ToString)

		Return res
	End Function

#End Region

End Class

#End Region
