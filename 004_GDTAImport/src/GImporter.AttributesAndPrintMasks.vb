' Imports catalogue attributes and print masks into local data records during a catalogue import.
' Attribute types become MoreInfo definitions, with InfoLists and list items for enumerations, and
' per-ticket attribute values become GTicketAttributes rows. AttributeManager links tickets to
' those definitions through external references built from an id, the attribute type id and the
' attribute key. Print masks become GPrintingFormat records that are found or created by external
' reference and cleared of fields when reused. They are then filled by walking the BasePrintMask
' chain from the root down. Failures are traced and usually raise the error event, and the print
' mask path also counts them in ErrCpt or WarnCpt.
Imports GACDTA
Imports System.Reflection
Imports System.Drawing
Imports System.Drawing.Image
Imports System.Math
Imports GACDTA.InventoryService
Imports System.Xml.Serialization

Imports GSDControl
Imports GData.GDeclaration
Imports GDevice.GDeclaration
Imports GDevice.GPrintingLibrary.GPrintingModel
Imports GBasic.GDeclaration
Imports GBasicCS
Imports GAccessControl
Imports System.Windows.Forms
Imports GACDTAInit

Partial Public Class GImporter

#Region "More Info"

    ''' <summary>
    ''' Stores one attribute value for a product under its consumer and price category keys. It
    ''' returns False only when getAttributeValue rejects the attribute type, or when both AddNew
    ''' and Find fail. An empty value is treated as nothing to store and succeeds.
    ''' </summary>
    Private Function ImportAttribute(ByVal ContCat As ContractorCatalogue, ByVal Cat As Catalog, ByVal ProdId As String, ByVal att As AttributeMapItem) As Boolean
        ' The record key combines the catalogue id, product id, attribute key and the consumer and
        ' price category ids from the map item key, so the same attribute can hold different
        ' values per category pair.
        Dim ats As New GACDTA.GTicketAttributes(ContCat.CatalogId, ProdId, att.Value.Attribute.Key, att.Key.ConsumerCategoryId, att.Key.PriceCategoryId)
        ats.AttributeTypeId.Value = att.Value.Attribute.AttributeTypeId

        Dim attval As String = String.Empty
        Dim attType As GData.GDeclaration.EMoreInfoType
        ' getAttributeValue also returns True with an empty string when the type or the value is
        ' missing, which lands in the empty-value case below.
        If Me.getAttributeValue(Cat, att.Value.Attribute, attval, attType) Then
            ats.StrValue.Value = attval
            ats.type = attType
        Else
            Return False
        End If

        If String.IsNullOrEmpty(attval) Then
            Return True
        ElseIf ats.AddNew() Then
            Return True
        ElseIf ats.Find Then
            Return True
        Else
            Return False

        End If
    End Function

    ''' <summary>
    ''' Makes sure a MoreInfo definition exists for an attribute type in a catalogue, looked up by
    ''' external reference. When one or more records already match, nothing is changed and True is
    ''' returned. When none match, a new record is built from the attribute type's limits and
    ''' default value. The AddNew result is only traced, so False comes only from the lookup, code
    ''' generation, list import or an unsupported type.
    ''' </summary>
    Private Function ImportAttribute(ByVal ContCat As ContractorCatalogue, ByVal Cat As Catalog, ByVal Attr As Attribute) As Boolean
        Dim tmpBStr As New GBasic.GBString          'GGlobalString to put Ids to find the MoreInfo

        Dim mi As New GData.GMoreInfo
        Dim mic As New GBasic.GGenericCollection(Of GData.GMoreInfo)
        If Attr Is Nothing Then
            Return True
        End If

        Dim Key As String
        ' The key falls back to the localized attribute name when no explicit key is set;
        ' AttributeManager uses the same rule when it builds ticket references.
        If String.IsNullOrEmpty(Attr.Key) Then
            Key = Me.GetLocText(Attr.Name)
        Else
            Key = Attr.Key

        End If
        tmpBStr = GACDTA.GAccessControlDTA.CreateExternalRefForMoreInfo(ContCat.CatalogId, Attr.AttributeTypeId, Key)

        ' A Nothing collection means the lookup itself failed, with the error taken from MyGdata;
        ' an empty collection only means no record exists yet.
        mic = GData.GMoreInfo.FindByExternalRef(tmpBStr)

        If mic Is Nothing Then
            GGlobal.Trace.Print(TraceLevel.Error, GGlobal.MyGdata.GD.Error.message.Message)
            Me.RaiseErrorEvent()
            Return False
        End If
        Dim ret As Boolean
        If mic.Count = 0 Then
            ' A fresh code must be reserved before the record is filled; if none can be had, no
            ' record is created.
            If Not GData.GCodeGenerator.GetNextMoreInfoCode(GGlobal.GDTAI.Company, mi.Code.Value) Then
                GGlobal.Trace.Print(TraceLevel.Error, GGlobal.GDTAI.Error.message.Message)
                Me.RaiseErrorEvent()
                Return False
            End If

            mi.CompanyCode.Value = GGlobal.GDTAI.Company.Code.Value
            mi.ExternalRef.Value = tmpBStr.Value

            If Not Attr.Name Is Nothing Then
                mi.Label.Value = Me.GetLocText(Attr.Name)
                If Me.NumberOfContractors > 1 Then
                    'if there are more than 1 contractor we add the contractor name in the more info label
                    mi.Label.Value &= Me.GetBracedText(ContCat.Name)
                End If
            End If

            ' Defaults for every new definition: empty default value, single line, no free edit,
            ' no processing, visible; the type branches below override only what their attribute
            ' type specifies.
            mi.DefaultValue.Value = ""
            mi.MultiLine.Value = False
            mi.FreeEdit.Value = False
            mi.ProcessType = EMoreInfoProcess.eProcessNone
            mi.Visible.Value = True
            Dim AtType As AttributeType = Me.GetAttributeType(Cat, Attr.AttributeTypeId)

            ' A missing attribute type leaves MIType unset but still creates the record; its label
            ' then comes only from Attr.Name, and stays empty if that is Nothing too.
            If AtType Is Nothing Then
            ElseIf TypeOf AtType Is StringAttributeType Then
                Dim at As StringAttributeType = AtType
                mi.MIType = GData.GDeclaration.EMoreInfoType.eMIString
                mi.RegExp.Value = at.RegularExpression
                If Not Attr.Value Is Nothing Then
                    ' The value is cast to the value class matching the type; a value of another
                    ' class would throw InvalidCastException.
                    mi.DefaultValue.Value = CType(Attr.Value, StringAttributeValue).Value
                End If
            ElseIf TypeOf AtType Is ImageAttributeType Then
                ' Image and binary attributes both map to eMIBinary and get no default value.
                mi.MIType = EMoreInfoType.eMIBinary
            ElseIf TypeOf AtType Is BinaryAttributeType Then
                mi.MIType = EMoreInfoType.eMIBinary
            ElseIf TypeOf AtType Is EnumAttributeType Then
                Dim at As EnumAttributeType = AtType
                mi.MIType = EMoreInfoType.eMIList
                Dim infl As New GData.GInfoList
                ' Enumerations need an InfoList; ImportReferenceList finds or creates it and
                ' rebuilds its items, and its codes are copied so this MoreInfo points at that
                ' list.
                If Not ImportReferenceList(ContCat, at, infl) Then
                    Return False
                End If
                mi.InfoList_CompanyCode.Value = infl.CompanyCode.Value
                mi.InfoListCode.Value = infl.Code.Value
                mi.FreeEdit.Value = False
            ElseIf TypeOf AtType Is IntAttributeType Then
                Dim at As IntAttributeType = AtType
                mi.MIType = EMoreInfoType.eMINumeric
                ' Limits are copied only when the catalogue marks them as specified, leaving
                ' MinValue and MaxValue empty otherwise; every numeric value becomes a string
                ' through GMoreInfo.GetStringValue.
                If at.MinIncludedSpecified Then
                    mi.MinValue.Value = GData.GMoreInfo.GetStringValue(at.MinIncluded)
                End If
                If at.MaxIncludedSpecified Then
                    mi.MaxValue.Value = GData.GMoreInfo.GetStringValue(at.MaxIncluded)
                End If
                If Not Attr.Value Is Nothing Then
                    mi.DefaultValue.Value = GData.GMoreInfo.GetStringValue(CType(Attr.Value, IntAttributeValue).Value)
                End If
            ElseIf TypeOf AtType Is LongAttributeType Then
                Dim at As LongAttributeType = AtType
                mi.MIType = EMoreInfoType.eMILong
                If at.MinIncludedSpecified Then
                    mi.MinValue.Value = GData.GMoreInfo.GetStringValue(at.MinIncluded)
                End If
                If at.MaxIncludedSpecified Then
                    mi.MaxValue.Value = GData.GMoreInfo.GetStringValue(at.MaxIncluded)
                End If
                If Not Attr.Value Is Nothing Then
                    mi.DefaultValue.Value = GData.GMoreInfo.GetStringValue(CType(Attr.Value, LongAttributeValue).Value)
                End If
            ElseIf TypeOf AtType Is UnsignedLongAttributeType Then
                Dim at As UnsignedLongAttributeType = AtType
                ' Unsigned long attributes become eMIInteger, long ones eMILong and int ones
                ' eMINumeric; getAttributeValue uses the same mapping, so stored values match
                ' their definitions.
                mi.MIType = EMoreInfoType.eMIInteger
                If at.MinIncludedSpecified Then
                    mi.MinValue.Value = GData.GMoreInfo.GetStringValue(at.MinIncluded)
                End If
                If at.MaxIncludedSpecified Then
                    mi.MaxValue.Value = GData.GMoreInfo.GetStringValue(at.MaxIncluded)
                End If
                If Not Attr.Value Is Nothing Then
                    mi.DefaultValue.Value = GData.GMoreInfo.GetStringValue(CType(Attr.Value, UnsignedLongAttributeValue).Value)
                End If
            ElseIf TypeOf AtType Is BooleanAttributeType Then
                Dim at As BooleanAttributeType = AtType
                mi.MIType = EMoreInfoType.eMIBoolean
                If Not Attr.Value Is Nothing Then
                    mi.DefaultValue.Value = GData.GMoreInfo.GetStringValue(CType(Attr.Value, BooleanAttributeValue).Value)
                End If
            ElseIf TypeOf AtType Is DateAttributeType Then
                Dim at As DateAttributeType = AtType
                mi.MIType = EMoreInfoType.eMIDate
                If Not Attr.Value Is Nothing Then
                    mi.DefaultValue.Value = GData.GMoreInfo.GetStringValue(CType(Attr.Value, DateAttributeValue).Value, EMoreInfoType.eMIDate)
                End If
            ElseIf TypeOf AtType Is DateTimeAttributeType Then
                Dim at As DateTimeAttributeType = AtType
                mi.MIType = EMoreInfoType.eMIDateTime
                If Not Attr.Value Is Nothing Then
                    mi.DefaultValue.Value = GData.GMoreInfo.GetStringValue(CType(Attr.Value, DateTimeAttributeValue).Value, EMoreInfoType.eMIDateTime)
                End If
            ElseIf TypeOf AtType Is DecimalAttributeType Then
                ' Decimal attributes are kept as strings; the default is the decimal's ToString,
                ' which follows the current culture's number format.
                mi.MIType = EMoreInfoType.eMIString
                If Not Attr.Value Is Nothing Then
                    Dim Val As DecimalAttributeValue = Attr.Value
                    mi.DefaultValue.Value = Val.Value.ToString()
                End If
            Else
                ' Any other attribute type stops the import of this attribute with a medium-level
                ' error naming the type.
                GGlobal.GDTAI.Error.InitWithString(GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.ErrNotSupportedAttributeType), EErrorLevel.MediumError, Me.GetType.Name, MethodInfo.GetCurrentMethod.Name, Me.GetLocText(AtType.Name))
                GGlobal.Trace.Print(TraceLevel.Error, GGlobal.GDTAI.Error.message.Message)
                Me.RaiseErrorEvent()
                Return False
            End If

            ' The type's name is used as label only when the attribute has no name; this runs
            ' after the type branches because it needs AtType.
            If Attr.Name Is Nothing AndAlso AtType IsNot Nothing Then
                mi.Label.Value = Me.GetLocText(AtType.Name)
                If Me.NumberOfContractors > 1 Then
                    'if there are more than 1 contractor we add the contractor name in the more info label
                    mi.Label.Value &= Me.GetBracedText(ContCat.Name)
                End If
            End If
            ret = mi.AddNew(False)
            ' The insert result is only reported in this trace line; the method returns True below
            ' whatever it was.
            GGlobal.Trace.Print(TraceLevel.Info, GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreateAttributes) & " " & mi.Label.Value & " [" & Attr.AttributeTypeId & "] ==> " & ret.ToString)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Converts an attribute's value to its string form and MoreInfo type, using the same type
    ''' mapping as ImportAttribute. With no attribute type or no value it returns True with an empty
    ''' string and eMIUndefined. Only an unsupported type returns False, after raising the error
    ''' event.
    ''' </summary>
    Private Function getAttributeValue(ByVal Cat As Catalog, ByVal attr As Attribute, ByRef atval As String, ByRef type As EMoreInfoType) As Boolean
        Dim attt As AttributeType = Me.GetAttributeType(Cat, attr.AttributeTypeId)

        type = EMoreInfoType.eMIUndefined
        atval = String.Empty

        If Not attt Is Nothing AndAlso Not attr.Value Is Nothing Then

            If TypeOf attt Is StringAttributeType Then
                type = EMoreInfoType.eMIString
                atval = CType(attr.Value, StringAttributeValue).Value
                Return True
            ElseIf TypeOf attt Is IntAttributeType Then
                type = EMoreInfoType.eMINumeric
                atval = GData.GMoreInfo.GetStringValue(CType(attr.Value, IntAttributeValue).Value)
                Return True
            ElseIf TypeOf attt Is LongAttributeType Then
                type = EMoreInfoType.eMILong
                atval = GData.GMoreInfo.GetStringValue(CType(attr.Value, LongAttributeValue).Value)
                Return True
            ElseIf TypeOf attt Is UnsignedLongAttributeType Then
                type = EMoreInfoType.eMIInteger
                atval = GData.GMoreInfo.GetStringValue(CType(attr.Value, UnsignedLongAttributeValue).Value)
                Return True
            ElseIf TypeOf attt Is BooleanAttributeType Then
                type = EMoreInfoType.eMIBoolean
                atval = GData.GMoreInfo.GetStringValue(CType(attr.Value, BooleanAttributeValue).Value)
                Return True
            ElseIf TypeOf attt Is DateAttributeType Then
                type = EMoreInfoType.eMIDate
                atval = GData.GMoreInfo.GetStringValue(CType(attr.Value, DateAttributeValue).Value, EMoreInfoType.eMIDate)
                Return True
            ElseIf TypeOf attt Is DateTimeAttributeType Then
                type = EMoreInfoType.eMIDateTime
                atval = GData.GMoreInfo.GetStringValue(CType(attr.Value, DateTimeAttributeValue).Value, EMoreInfoType.eMIDateTime)
                Return True
            ElseIf TypeOf attt Is EnumAttributeType Then
                type = EMoreInfoType.eMIList
                ' Enumeration values are read as StringAttributeValue, the same class
                ' ImportReferenceList accepts for item values, which it stores as each item's
                ' ExternalRef.
                atval = CType(attr.Value, StringAttributeValue).Value
                Return True
            ElseIf TypeOf attt Is DecimalAttributeType Then
                type = EMoreInfoType.eMIString
                Dim Val As DecimalAttributeValue = attr.Value
                atval = Val.Value.ToString()
                Return True
            Else
                ' Unlike ImportAttribute, the message here appends the value's ToString to the
                ' type name.
                GGlobal.GDTAI.Error.InitWithString(GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.ErrNotSupportedAttributeType), EErrorLevel.MediumError, Me.GetType.Name, MethodInfo.GetCurrentMethod.Name, Me.GetLocText(attt.Name) & attr.Value.ToString)
                GGlobal.Trace.Print(TraceLevel.Error, GGlobal.GDTAI.Error.message.Message)
                Me.RaiseErrorEvent()
                Return False

            End If

        End If
        Return True
    End Function

    ''' <summary>
    ''' Attaches MoreInfo references to the tickets created for a product. For each variable
    ''' attribute, every ticket in tickcol whose consumer and price group references match the
    ''' attribute's category keys gets a ProductAttribute. An empty category id in the key matches
    ''' every ticket, and products that are additional-only skip the price check.
    ''' </summary>
    Private Sub AttributeManager(ByVal contractorId As String, ByVal prod As Product, ByVal tickcol As GBasic.GGenericCollection(Of DTicket))
        If Not prod.Attributes Is Nothing AndAlso prod.Attributes.Length > 0 Then
            For Each att As AttributeMapItem In prod.Attributes
                If Me.AttributeToTake(att.Value.Attribute) Then
                    For Each tick As DTicket In tickcol
                        ' Matching uses EndsWith on the ticket's external reference, so a category
                        ' id "ADULT" matches any reference ending in "ADULT".
                        If String.IsNullOrEmpty(att.Key.ConsumerCategoryId) OrElse tick.Consumer_ExternalRef.EndsWith(att.Key.ConsumerCategoryId) Then
                            If String.IsNullOrEmpty(att.Key.PriceCategoryId) OrElse tick.PriceGroup_ExternalRef.EndsWith(att.Key.PriceCategoryId) OrElse prod.IsAdditionalProductOnly Then
                                ' AttributeToTake already returns True only for variable
                                ' attributes, so this repeats the same test.
                                If att.Value.Attribute.IsVariable Then
                                    Dim Key As String
                                    If String.IsNullOrEmpty(att.Value.Attribute.Key) Then
                                        Key = Me.GetLocText(att.Value.Attribute.Name)
                                    Else
                                        Key = att.Value.Attribute.Key

                                    End If
                                    Dim ea As New ProductAttribute
                                    ' Uses the same key rule and reference builder as
                                    ' ImportAttribute, here with contractorId as the first part.
                                    ea.Reference = GACDTA.GAccessControlDTA.CreateExternalRefForMoreInfo(contractorId, att.Value.Attribute.AttributeTypeId, Key)
                                    ' An unspecified sort order becomes 0.
                                    If att.Value.Attribute.SortOrderSpecified Then
                                        ea.Order = CType(att.Value.Attribute.SortOrder, Short)
                                    Else
                                        ea.Order = 0
                                    End If
                                    tick.MI_ExternalRefs.Add(ea)
                                End If
                            End If
                        End If
                    Next

                End If
            Next
        End If
    End Sub
#End Region

#Region "Attribute"

    ''' <summary>
    ''' Returns True for variable attributes; otherwise the function ends without a Return, so VB
    ''' yields the default False.
    ''' </summary>
    Private Function AttributeToTake(ByVal attr As Attribute) As Boolean
        If attr.IsVariable Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' Finds or creates the InfoList for an enumeration attribute type and replaces its items with
    ''' the catalogue's enumeration items, handing the list back through Reflist for the caller to
    ''' link. Zero matches create a new list, and one match reuses it after deleting all its items.
    ''' More than one match returns False without raising the error event.
    ''' </summary>
    Private Function ImportReferenceList(ByVal ContCat As ContractorCatalogue, ByVal attr As EnumAttributeType, ByRef Reflist As GData.GInfoList) As Boolean
        Dim refadded As Boolean = False
        Dim isnew As Boolean = False
        ' The reference is FormatId of the catalogue id and the enum type id, so each catalogue
        ' gets its own list for the same type id.
        Dim ReflistId As New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(attr.Id)))

        Dim mic As GBasic.GGenericCollection(Of GData.GInfoList) = GData.GInfoList.FindByExternalRef(ReflistId)
        If mic Is Nothing Then
            GGlobal.Trace.Print(TraceLevel.Error, GGlobal.MyGdata.GD.Error.message.Message)
            Me.RaiseErrorEvent()
            Return False
        End If
        If mic.Count = 0 Then
            Reflist = New GData.GInfoList
            If Not GData.GCodeGenerator.GetNextInfoListCode(GGlobal.GDTAI.Company, Reflist.Code.Value) Then
                GGlobal.Trace.Print(TraceLevel.Error, GGlobal.GDTAI.Error.message.Message)
                Me.RaiseErrorEvent()
                Return False
            End If
            Reflist.CompanyCode.Value = GGlobal.GDTAI.Company.Code.Value
            Reflist.ExternalRef.Value = ReflistId.Value
            Reflist.Label.Value = Me.GetLocText(attr.Name)

            If Me.NumberOfContractors > 1 Then
                'if there are more than 1 contractor we add the contractor name in the list label
                Reflist.Label.Value &= Me.GetBracedText(ContCat.Name)
            End If
            Reflist.Type = EInfoListType.eUndefined
            refadded = Reflist.AddNew
            GGlobal.Trace.Print(TraceLevel.Info, GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreateRefList) & " " & Reflist.Label.Value & " ==> " & refadded.ToString)
        ElseIf mic.Count = 1 Then
            Reflist = mic(1)
            GGlobal.Trace.Print(TraceLevel.Info, GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblUpdateRefList) & " " & Reflist.Label.Value & " ==> True")
            ' Here isnew marks a reused list whose old items must be cleared, not a newly created
            ' one.
            isnew = True
        End If
        ' Both flags are False when adding the new list failed or when several lists matched.
        If Not refadded AndAlso Not isnew Then
            Return False
        End If

        If isnew Then
            ' Items are collected first and deleted only after the walk, so the deletes don't
            ' change the list while FindFirst/FindNext step through it.
            Dim dic As New GBasic.GGenericCollection(Of GData.GInfoListItem)
            Dim recinfol As New GData.GInfoListItem
            refadded = Reflist.FindFirstInfoListItem(recinfol)
            While refadded
                dic.Add(recinfol)
                recinfol = New GData.GInfoListItem
                refadded = Reflist.FindNextInfoListItem(recinfol)
            End While
            For Each rec As GData.GInfoListItem In dic
                ' Deleting every old item makes the import a full replace: items dropped from the
                ' catalogue disappear instead of lingering.
                rec.Delete()
            Next
        End If

        If Not attr.EnumAttributeItems Is Nothing AndAlso attr.EnumAttributeItems.Length > 0 Then
            For Each aei As EnumAttributeItem In attr.EnumAttributeItems
                Dim mi As New GData.GInfoListItem
                mi.CompanyCode.Value = GGlobal.GDTAI.Company.Code.Value
                mi.InfoList_Code.Value = Reflist.Code.Value
                mi.Label.Value = Me.GetLocText(aei.Name)
                ' Each item gets its own code within the list; a failure here returns False with
                ' the list only partly filled.
                If Not GData.GCodeGenerator.GetNextInfoListItemCode(GGlobal.GDTAI.Company, Reflist.Code.Value, mi.Code.Value) Then
                    GGlobal.Trace.Print(TraceLevel.Error, GGlobal.GDTAI.Error.message.Message)
                    Me.RaiseErrorEvent()
                    Return False
                End If
                ' Only string values can become an item's ExternalRef. Other values are skipped
                ' with a low-level warning counted in WarnCpt, and the rest of the list is still
                ' imported.
                If TypeOf aei.Value Is StringAttributeValue Then
                    mi.ExternalRef.Value = CType(aei.Value, StringAttributeValue).Value
                    mi.AddNew()
                Else
                    GGlobal.GDTAI.Error.InitWithString(GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.ErrNotSupportedAttributeType), EErrorLevel.LowError, Me.GetType.Name, MethodInfo.GetCurrentMethod.Name, aei.Value.GetType.ToString)
                    GGlobal.Trace.Print(TraceLevel.Warning, GGlobal.GDTAI.Error.message.Message)
                    Me.WarnCpt += 1
                End If
            Next
        End If


        Return True
    End Function
#End Region

#Region "Print Mask"

    ''' <summary>
    ''' Finds or creates the printing format for a print mask and product, then fills it from the
    ''' mask's chain. The ByRef Code is part of the lookup reference on entry and holds the format's
    ''' code on exit. Errors bump ErrCpt and raise the error event, while unsupported printers or
    ''' unknown media bump WarnCpt and return False without importing.
    ''' </summary>
    Private Function ManageBasePrintMasks(ByVal ContCat As ContractorCatalogue, ByVal Cat As Catalog, ByVal pmid As String, ByVal product As Product, ByVal ConsumerId As String, ByVal PriceCatId As String, ByVal TicketMediaId As String, ByVal Use As PrintMaskUsageEnum, ByRef Code As String, ByVal Tick As GData.GTicket) As Boolean
        Dim pf As New GData.GPrintingFormat
        Dim pfList As New GBasic.GGenericCollection(Of GData.GPrintingFormat)
        ' Example: catalogue "C1", pmid "PM" and an incoming Code "" give FormatId("C1","PM"); a
        ' non-empty incoming Code yields a separate format per code.
        Dim tempBStr As New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(pmid & Code)))
        Dim PMTypeBStr As GBasic.GBString
        Dim NewPrintMask As Boolean = True
        ' pm is used below without a Nothing check, so pmid must name a mask in Cat.
        Dim pm As PrintMask = Me.GetPrintMask(Cat, pmid)


        pfList = GData.GPrintingFormat.FindByExternalRef(tempBStr)

        If pfList Is Nothing Then
            GGlobal.Trace.Print(TraceLevel.Error, GGlobal.MyGdata.GD.Error.message.Message)
            Me.RaiseErrorEvent()
            Me.ErrCpt += 1
            Return False
        End If
        If pfList.Count = 0 Then
            pf.CompanyCode.Value = GGlobal.GDTAI.Company.Code.Value
            pf.ExternalRef.Value = tempBStr.Value
            pf.OPOSUsage = EOPOSUsage.eNotUsed
            ' A mask with no printer type defaults to the PCI QuickLabel printer; a named type
            ' that GetPrinterType maps to eUndefined is skipped with a warning.
            If String.IsNullOrEmpty(pm.PrinterType) Then
                pf.PrinterType_Code = EPrinterType.ePrintPCIQuickLabel
            Else
                pf.PrinterType_Code = GetPrinterType(pm.PrinterType)
                If pf.PrinterType_Code = EPrinterType.eUndefined Then
                    GGlobal.Trace.Print(TraceLevel.Warning, "WARNING: Printing Layout for " & pm.PrinterType & " NOT IMPORTED")
                    Me.WarnCpt += 1
                    Return False
                End If
            End If

            If Not GData.GCodeGenerator.GetNextPrintingFormatCode(GGlobal.GDTAI.Company, pf.Code.Value) Then
                GGlobal.Trace.Print(TraceLevel.Error, GGlobal.GDTAI.Error.message.Message)
                Me.RaiseErrorEvent()
                Me.ErrCpt += 1
                Return False
            End If
            Code = pf.Code.Value

            ' Media are looked up by FormatId of the catalogue id and TicketMediaId; a missing
            ' medium means no layout, with a separate warning text for the barcode medium.
            PMTypeBStr = New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(TicketMediaId)))

            Dim Consumer As Category = Me.GetConsumer(Cat, ConsumerId)
            Dim mb As GData.GSupport = Me.GetMedium(PMTypeBStr)
            If mb Is Nothing Then
                If TicketMediaId = BarCodeMediumId Then
                    GGlobal.Trace.Print(TraceLevel.Warning, "WARNING: Printing Layout for barcode support NOT IMPORTED")
                Else
                    GGlobal.Trace.Print(TraceLevel.Warning, "WARNING: Printing Layout for unknown support NOT IMPORTED")
                End If
                Me.WarnCpt += 1
                Return False
            End If

            pf.Support_Code.Value = mb.Code.Value
            pf.Support_CompanyCode.Value = mb.CompanyCode.Value
            ' The consumer name goes into the label only when the product has more than one
            ' consumer category, e.g. "Pass Adult-Card" rather than "Pass-Card".
            If product.ConsumerCategoryIds IsNot Nothing AndAlso product.ConsumerCategoryIds.Length > 1 AndAlso Consumer IsNot Nothing Then
                pf.Label.Value = GetLocText(product.Name) & " " & GetLocText(Consumer.Name) & "-" & mb.Label.Value
            Else
                pf.Label.Value = GetLocText(product.Name) & "-" & mb.Label.Value
            End If

            pf.XDim = Convert.ToInt16(pm.Height)
            pf.YDim = Convert.ToInt16(pm.Width)

            NewPrintMask = pf.AddNew
            GGlobal.Trace.Print(TraceLevel.Info, GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreatePrintMask) & " " & pf.Label.Value & "[" & pf.Code.Value & "] ==> " & NewPrintMask.ToString)
            If Not NewPrintMask Then
                Me.RaiseErrorEvent()
                Me.ErrCpt += 1
                Return False
            End If
        ElseIf pfList.Count = 1 Then
            ' An existing format keeps its code, printer type and dimensions; only its support and
            ' label are refreshed, and a missing medium returns False with no warning or counter.
            pf = pfList(1)
            Code = pf.Code.Value

            PMTypeBStr = New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(TicketMediaId)))

            Dim Consumer As Category = Me.GetConsumer(Cat, ConsumerId)
            Dim mb As GData.GSupport = Me.GetMedium(PMTypeBStr)
            If mb Is Nothing Then
                Return False
            End If

            pf.Support_Code.Value = mb.Code.Value
            pf.Support_CompanyCode.Value = mb.CompanyCode.Value
            If product.ConsumerCategoryIds IsNot Nothing AndAlso product.ConsumerCategoryIds.Length > 1 AndAlso Consumer IsNot Nothing Then
                pf.Label.Value = GetLocText(product.Name) & " " & GetLocText(Consumer.Name) & "-" & mb.Label.Value
            Else
                pf.Label.Value = GetLocText(product.Name) & "-" & mb.Label.Value
            End If

            ' Update and the four DeleteAll calls run as a chain that stops at the first failure,
            ' leaving an emptied format that the field import below fills again.
            NewPrintMask = pf.Update
            If NewPrintMask Then
                NewPrintMask = pf.DeleteAllBackground
            End If
            If NewPrintMask Then
                NewPrintMask = pf.DeleteAllBarCodeField
            End If
            If NewPrintMask Then
                NewPrintMask = pf.DeleteAllPictureField
            End If
            If NewPrintMask Then
                NewPrintMask = pf.DeleteAllTextField
            End If
            GGlobal.Trace.Print(TraceLevel.Info, "Printing layout already exists " & pf.Label.Value & "[" & pf.Code.Value & "]")
            If Not NewPrintMask Then
                Me.RaiseErrorEvent()
                Me.ErrCpt += 1
                Return False
            End If
        Else
            ' Several formats with the same reference are ambiguous, so none of them is touched.
            GGlobal.Trace.Print(TraceLevel.Error, "ERROR: Printing Layout " & tempBStr.Value & " found more than once, NOT IMPORTED")
            Me.ErrCpt += 1
            Return False
        End If

        ' Reached only after the format is saved and, if reused, emptied of its fields.
        Return Me.ImportBasePrintMasks(ContCat, Cat, pm, product, ConsumerId, PriceCatId, TicketMediaId, Use, Tick, pf)
    End Function

    ''' <summary>
    ''' Imports a mask's base chain before the mask itself, recursing through BasePrintMask so the
    ''' root mask's fields go into pf first and each derived mask adds its own after. The chain must
    ''' end in a mask with an empty BasePrintMask. Only the result for pm itself is returned.
    ''' </summary>
    Private Function ImportBasePrintMasks(ByVal ContCat As ContractorCatalogue, ByVal Cat As Catalog, ByVal pm As PrintMask, ByVal product As Product, ByVal ConsumerId As String, ByVal PriceCatId As String, ByVal TicketMediaId As String, ByVal Use As PrintMaskUsageEnum, ByVal Tick As GData.GTicket, ByVal pf As GData.GPrintingFormat) As Boolean
        If Not String.IsNullOrEmpty(pm.BasePrintMask) Then
            Dim basepm As PrintMask = Me.GetPrintMask(Cat, pm.BasePrintMask)
            Me.ImportBasePrintMasks(ContCat, Cat, basepm, product, ConsumerId, PriceCatId, TicketMediaId, Use, Tick, pf)
        End If
        Return Me.ImportPrintMasks(ContCat, Cat, pm, product, ConsumerId, PriceCatId, TicketMediaId, Use, Tick, pf)
    End Function

    ''' <summary>
    ''' Lays out the mask's fields in pf, then handles the mask for additional products; neither
    ''' call's result is checked and True is always returned.
    ''' </summary>
    Private Function ImportPrintMasks(ByVal ContCat As ContractorCatalogue, ByVal Cat As Catalog, ByVal pm As PrintMask, ByVal product As Product, ByVal ConsumerId As String, ByVal PriceCatId As String, ByVal TicketMediaId As String, ByVal Use As PrintMaskUsageEnum, ByVal Tick As GData.GTicket, ByVal pf As GData.GPrintingFormat) As Boolean
        Me.ImportLayoutFields(ContCat, Cat, product, ConsumerId, PriceCatId, TicketMediaId, Use, pm, pf, Tick)
        Me.PrintMaskInAdditionalProduct(ContCat, Cat, product, ConsumerId, PriceCatId, TicketMediaId, Use, pf)
        Return True
    End Function


#End Region

End Class
