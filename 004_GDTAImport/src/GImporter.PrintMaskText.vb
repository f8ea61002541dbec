' Converts inventory-service print-mask items into GTextField objects and makes sure each imported
' catalogue has a default printing format for those fields. ImportPrintMasks looks up the printing
' format by an external reference built from the catalogue id, creates it with one placeholder
' text field when none exists, and stores the result in DefaultPrintingFormat.
' TranslateTextPrintMaskItem starts from a field built by GetFieldProperties and fills its info,
' more-info and ticket properties according to the kind of item: fixed text, product attribute or
' placeholder. Besides returning the field, it sets the shared TakenSize to the width, measured by
' GiveWidth, of the field's text or of a sample string of a typical length.
Imports GBasic
Imports GBasicCS
Imports GData
Imports GACDTA

Imports GDevice

Partial Public Class GImporter

#Region "PrintMask"
    ''' <summary>
    ''' Builds one text field from the item at position index of the mask. It returns Nothing only
    ''' when a placeholder resolves to the MC_none info code. In every other case it returns the
    ''' field, and TakenSize holds the width measured for that branch.
    ''' </summary>
    Private Function TranslateTextPrintMaskItem(ContCat As ContractorCatalogue, Cat As GACDTA.InventoryService.Catalog, pit As GACDTA.InventoryService.TextPrintMaskItem,
                                                index As Integer, maxZone As Integer, product As GACDTA.InventoryService.Product,
                                                ConsumerId As String, PriceCatId As String, OrX As Integer, OrY As Integer) As GTextField

        ' Every kind of item starts from the same base field, with its position, zone and origin
        ' offsets, and is then cleared of any advert and made non-editable.
        Dim tf As GTextField = GetFieldProperties(pit, index, maxZone, OrX, OrY)
        tf.Advert_CompanyCode.Value = ""
        tf.Advert_Code.Value = ""
        tf.Editable.Value = False

        ' With a null or empty item array, the field is returned with only these base properties,
        ' and TakenSize is left unchanged.
        If Not pit.TextPrintItems Is Nothing AndAlso Not pit.TextPrintItems.Length = 0 Then
            Dim pi As GACDTA.InventoryService.TextPrintItem = pit.TextPrintItems(index)

            If TypeOf pi Is GACDTA.InventoryService.TextPrintItemFixText Then
                Dim pift As GACDTA.InventoryService.TextPrintItemFixText = CType(pi, InventoryService.TextPrintItemFixText)
                ' Empty fixed text leaves the field as GetFieldProperties built it and does not
                ' update TakenSize.
                If Not String.IsNullOrEmpty(pift.Text) Then
                    tf.Info.Value = pift.Text
                    tf.InfoCode = GData.GDeclaration.EInfoCode.MC_none
                    tf.InfoType = GData.GDeclaration.ETextFieldInfoType.MC_none
                    tf.MoreInfo_CompanyCode.Value = ""
                    tf.MoreInfo_Code.Value = ""
                    tf.Ticket_CompanyCode.Value = ""
                    tf.Ticket_Code.Value = ""
                    tf.Ticket_MinUnit.Value = CShort(0)
                    tf.TicketInfoType = GData.GDeclaration.ETicketInfoType.MC_none
                    tf.DisplayFormat = GData.GDeclaration.EFieldDisplayFormat.MC_none
                    TakenSize = GiveWidth(tf, tf.Info.Value)
                End If
            End If

            If TypeOf pi Is GACDTA.InventoryService.TextPrintItemAttributeName Then
                Dim ai As GACDTA.InventoryService.TextPrintItemAttributeName = CType(pi, InventoryService.TextPrintItemAttributeName)
                Dim isLong As Boolean = False
                ' isLong is read after this call and chooses whether the attribute is linked to a
                ' more-info record or printed inline.
                tf.Info.Value = getAttributeValue(product, ai.AttributeKey, ConsumerId, PriceCatId, isLong)
                tf.InfoCode = GData.GDeclaration.EInfoCode.MC_none
                tf.InfoType = GData.GDeclaration.ETextFieldInfoType.MC_none
                If isLong Then
                    ' A long attribute is linked to the catalogue's more-info entry for the same
                    ' key. If none is found, the more-info codes and TakenSize keep their earlier
                    ' values.
                    Dim mi As GMoreInfo = GetMoreInfoFromAttributeKey(ContCat, Cat, ai.AttributeKey)
                    If Not mi Is Nothing Then
                        tf.MoreInfo_CompanyCode.Value = mi.CompanyCode.Value
                        tf.MoreInfo_Code.Value = mi.Code.Value
                        TakenSize = GiveWidth(tf, "Example of string")
                    End If
                Else
                    ' Attribute keys ending in "CTNUM" are redirected to the company's "CTNUM"
                    ' more-info entry. Their width is measured on a fixed sample string rather
                    ' than on the current value.
                    If ai.AttributeKey.EndsWith("CTNUM") Then
                        tf.MoreInfo_CompanyCode.Value = GGlobal.GDTAI.Company.Code.Value
                        tf.MoreInfo_Code.Value = "CTNUM"
                        TakenSize = GiveWidth(tf, "30-16147115512941207778-3")
                    Else
                        tf.MoreInfo_CompanyCode.Value = ""
                        tf.MoreInfo_Code.Value = ""
                        TakenSize = GiveWidth(tf, tf.Info.Value)
                    End If
                End If
                tf.Ticket_CompanyCode.Value = ""
                tf.Ticket_Code.Value = ""
                tf.Ticket_MinUnit.Value = CShort(0)
                tf.TicketInfoType = GData.GDeclaration.ETicketInfoType.MC_none
                tf.DisplayFormat = GData.GDeclaration.EFieldDisplayFormat.MC_none

                ' For attributes, everything after the first '#' is passed to GetCharNumber, which
                ' sets the substring bounds FirstChar and NumberOfChar. Placeholders parse the
                ' same suffix inline further down.
                If Not String.IsNullOrEmpty(ai.FormatString) Then
                    If ai.FormatString.Contains("#") Then
                        Dim charnumber As String = ai.FormatString.Substring(ai.FormatString.IndexOf("#"c) + 1)
                        GetCharNumber(charnumber, tf.FirstChar, tf.NumberOfChar)
                    End If
                End If

            End If

            If TypeOf pi Is GACDTA.InventoryService.TextPrintItemPlaceHolder Then
                Dim ph As GACDTA.InventoryService.TextPrintItemPlaceHolder = CType(pi, InventoryService.TextPrintItemPlaceHolder)

                ' In read-only coder mode, the placeholder is remapped before dispatch and written
                ' back onto the item. DepositBoxId and DepositBoxPosition become None and fall
                ' through to the final Else branch. DepositBoxIdKeycard becomes DepositBoxNo.
                If GGlobal.MyGSDControl.GGSDC.CommonConfig.ReadOnlyModeForCoder Then
                    ph.PlaceHolder = CleanKeyCardFormat(ph.PlaceHolder)
                End If
                ' Date placeholders take their value from GetPlaceHolderValue, so the field prints
                ' literal text and carries no info code.
                If ph.PlaceHolder = GACDTA.InventoryService.TextPlaceHolderEnum.CurrentDate Or ph.PlaceHolder = GACDTA.InventoryService.TextPlaceHolderEnum.CurrentDateTime Then
                    tf.Info.Value = GetPlaceHolderValue(ph)
                    tf.InfoCode = GData.GDeclaration.EInfoCode.MC_none
                    tf.InfoType = GData.GDeclaration.ETextFieldInfoType.MC_none
                    tf.MoreInfo_CompanyCode.Value = ""
                    tf.MoreInfo_Code.Value = ""
                    tf.Ticket_CompanyCode.Value = ""
                    tf.Ticket_Code.Value = ""
                    tf.Ticket_MinUnit.Value = CShort(0)
                    tf.TicketInfoType = GData.GDeclaration.ETicketInfoType.MC_none
                    tf.DisplayFormat = GData.GDeclaration.EFieldDisplayFormat.MC_none
                    TakenSize = GiveWidth(tf, tf.Info.Value)

                ElseIf ph.PlaceHolder = GACDTA.InventoryService.TextPlaceHolderEnum.DepositBoxIdKeycard Then
                    tf.Info.Value = ""
                    tf.InfoCode = GData.GDeclaration.EInfoCode.MC_none
                    tf.InfoType = GData.GDeclaration.ETextFieldInfoType.MC_none
                    tf.MoreInfo_CompanyCode.Value = GGlobal.GDTAI.Company.Code.Value
                    tf.MoreInfo_Code.Value = "CTNUM"
                    tf.Ticket_CompanyCode.Value = ""
                    tf.Ticket_Code.Value = ""
                    tf.Ticket_MinUnit.Value = CShort(0)
                    tf.TicketInfoType = GData.GDeclaration.ETicketInfoType.MC_none
                    tf.DisplayFormat = GData.GDeclaration.EFieldDisplayFormat.MC_none
                    TakenSize = GiveWidth(tf, "30-16147115512941207778-3")

                ElseIf ph.PlaceHolder = GACDTA.InventoryService.TextPlaceHolderEnum.DepositBoxId Then
                    tf.Info.Value = ""
                    tf.InfoCode = GData.GDeclaration.EInfoCode.MC_none
                    tf.InfoType = GData.GDeclaration.ETextFieldInfoType.MC_none
                    tf.MoreInfo_CompanyCode.Value = GGlobal.GDTAI.Company.Code.Value
                    tf.MoreInfo_Code.Value = "CTNUM"
                    tf.Ticket_CompanyCode.Value = ""
                    tf.Ticket_Code.Value = ""
                    tf.Ticket_MinUnit.Value = CShort(0)
                    tf.TicketInfoType = GData.GDeclaration.ETicketInfoType.MC_DepositBoxId
                    tf.DisplayFormat = GData.GDeclaration.EFieldDisplayFormat.MC_none
                    TakenSize = GiveWidth(tf, "30")

                ElseIf ph.PlaceHolder = GACDTA.InventoryService.TextPlaceHolderEnum.DepositBoxPosition Then
                    tf.Info.Value = ""
                    tf.InfoCode = GData.GDeclaration.EInfoCode.MC_none
                    tf.InfoType = GData.GDeclaration.ETextFieldInfoType.MC_none
                    tf.MoreInfo_CompanyCode.Value = GGlobal.GDTAI.Company.Code.Value
                    tf.MoreInfo_Code.Value = "CTNUM"
                    tf.Ticket_CompanyCode.Value = ""
                    tf.Ticket_Code.Value = ""
                    tf.Ticket_MinUnit.Value = CShort(0)
                    tf.TicketInfoType = GData.GDeclaration.ETicketInfoType.MC_WldtsCode
                    tf.DisplayFormat = GData.GDeclaration.EFieldDisplayFormat.MC_none
                    TakenSize = GiveWidth(tf, "3")

                ElseIf ph.PlaceHolder = GACDTA.InventoryService.TextPlaceHolderEnum.DepositBoxNo Or ph.PlaceHolder = GACDTA.InventoryService.TextPlaceHolderEnum.DepositBoxNoKeycard Then
                    tf.Info.Value = ""
                    tf.InfoCode = GData.GDeclaration.EInfoCode.MC_none
                    tf.InfoType = GData.GDeclaration.ETextFieldInfoType.MC_none
                    tf.MoreInfo_CompanyCode.Value = GGlobal.GDTAI.Company.Code.Value
                    tf.MoreInfo_Code.Value = "CTNUM"
                    tf.Ticket_CompanyCode.Value = ""
                    tf.Ticket_Code.Value = ""
                    tf.Ticket_MinUnit.Value = CShort(0)
                    tf.TicketInfoType = GData.GDeclaration.ETicketInfoType.MC_DepositBoxNo
                    tf.DisplayFormat = GData.GDeclaration.EFieldDisplayFormat.MC_none
                    TakenSize = GiveWidth(tf, "16147115512941207778")

                Else
                    ' formatdate is filled in by GetPlaceHolder and tells whether the resolved
                    ' info code is shown through a date format.
                    Dim formatdate As Boolean = False
                    tf.Info.Value = ""

                    Dim InfoCode As GData.GDeclaration.EInfoCode = GetPlaceHolder(ph.PlaceHolder, formatdate)
                    If InfoCode = GData.GDeclaration.EInfoCode.MC_none Then
                        ' Callers must handle Nothing here, because the placeholder has no
                        ' printable info code.
                        Return Nothing

                    ElseIf InfoCode = GData.GDeclaration.EInfoCode.MC_Version Then
                        tf.InfoCode = InfoCode
                        tf.InfoType = GData.GDeclaration.ETextFieldInfoType.MC_none
                        tf.MoreInfo_CompanyCode.Value = ""
                        tf.MoreInfo_Code.Value = ""
                        tf.Ticket_CompanyCode.Value = ""
                        tf.Ticket_Code.Value = ""
                        tf.Ticket_MinUnit.Value = CShort(0)
                        tf.TicketInfoType = GData.GDeclaration.ETicketInfoType.MC_none
                        ' FormatString is replaced with an empty string when it is null, so that
                        ' the Length and Contains calls below cannot throw.
                        If String.IsNullOrEmpty(ph.FormatString) Then ph.FormatString = ""
                        ' The width is estimated as one '8' for each format character. For
                        ' example, a 10-character format is measured as "8888888888".
                        TakenSize = GiveWidth(tf, New String("8"c, ph.FormatString.Length))

                        ' A format such as "dd/MM/yyyy HH:mm" splits on the space into exactly two
                        ' parts. For the version code, only the first part becomes the display
                        ' format. Three or more parts give MC_none.
                        If ph.FormatString.Contains(" H") Then
                            Dim f As String() = ph.FormatString.Split(New Char() {" "c})
                            If f.Length = 2 Then
                                tf.DisplayFormat = GetDateFormat(f(0))
                            Else
                                tf.DisplayFormat = GData.GDeclaration.EFieldDisplayFormat.MC_none
                            End If
                        Else
                            tf.DisplayFormat = GetDateFormat(ph.FormatString)
                        End If

                    Else
                        tf.InfoCode = InfoCode
                        tf.InfoType = GData.GDeclaration.ETextFieldInfoType.MC_none
                        tf.MoreInfo_CompanyCode.Value = ""
                        tf.MoreInfo_Code.Value = ""
                        tf.Ticket_CompanyCode.Value = ""
                        tf.Ticket_Code.Value = ""
                        tf.Ticket_MinUnit.Value = CShort(0)
                        tf.TicketInfoType = GData.GDeclaration.ETicketInfoType.MC_none
                        If formatdate Then
                            If String.IsNullOrEmpty(ph.FormatString) Then
                                ph.FormatString = ""
                            End If
                            ' As for the version code, the width uses the length of the whole
                            ' format string, including any time part.
                            TakenSize = GiveWidth(tf, New String("8"c, ph.FormatString.Length))

                            ' For a two-part format such as "dd/MM/yyyy HH:mm", the date and time
                            ' are encoded as two macros joined by a fixed space and stored in
                            ' Info. InfoCode is then reset to MC_none, because the macros carry
                            ' the code themselves.
                            If ph.FormatString.Contains(" H") Then
                                Dim f As String() = ph.FormatString.Split(New Char() {" "c})
                                If f.Length = 2 Then
                                    tf.DisplayFormat = GetDateFormat(f(0))
                                    ' MakeMacro reads tf.DisplayFormat at the moment of the call.
                                    ' That is why DisplayFormat is reassigned between the two
                                    ' macros. Afterwards the field keeps the time-part format.
                                    Dim myInfo As String = GTextField.MakeMacro(tf.InfoCode, tf.DisplayFormat)
                                    myInfo += GTextField.MakeFixedText(" ")
                                    tf.DisplayFormat = GetDateFormat(f(1))
                                    myInfo += GTextField.MakeMacro(tf.InfoCode, tf.DisplayFormat)
                                    tf.Info.Value = myInfo
                                    tf.InfoCode = GData.GDeclaration.EInfoCode.MC_none
                                    ' The substring bounds are reset so that the whole composed
                                    ' text prints. A '#' suffix handled below can still override
                                    ' them.
                                    tf.FirstChar = 1
                                    tf.NumberOfChar = 0
                                Else
                                    tf.DisplayFormat = GData.GDeclaration.EFieldDisplayFormat.MC_none
                                End If
                            Else
                                tf.DisplayFormat = GetDateFormat(ph.FormatString)
                            End If

                        Else
                            ' Placeholders that are not dates are measured on a generic sample
                            ' string, because their value is unknown at import time.
                            TakenSize = GiveWidth(tf, "Example of string")
                            tf.DisplayFormat = GData.GDeclaration.EFieldDisplayFormat.MC_none

                        End If
                    End If

                End If

                ' The suffix after the first '#' must have the form "first.last" with first > 0
                ' and last > first. For example, "#3.7" gives FirstChar 3 and NumberOfChar 4.
                ' Anything else, such as "#7.3" or "#3", leaves the bounds unchanged.
                If Not String.IsNullOrEmpty(ph.FormatString) Then
                    If ph.FormatString.Contains("#") Then
                        Dim charnumber As String = ph.FormatString.Substring(ph.FormatString.IndexOf("#"c) + 1)
                        If charnumber.Length > 2 AndAlso charnumber.Contains(".") Then
                            Dim tags As String() = charnumber.Split(New Char() {"."c})
                            Dim FirstChar As Integer = 0
                            Dim LastChar As Integer = 0
                            If tags.Length = 2 AndAlso Integer.TryParse(tags(0), FirstChar) AndAlso Integer.TryParse(tags(1), LastChar) Then
                                If FirstChar > 0 And LastChar > FirstChar Then
                                    tf.FirstChar = CShort(FirstChar)
                                    tf.NumberOfChar = CShort(LastChar - FirstChar)
                                End If
                            End If
                        End If
                    End If
                End If

            End If
        End If
        ' Fixed-text and attribute items also reach this point, with TakenSize set in their own
        ' branches.
        Return tf
    End Function

    ''' <summary>
    ''' Used only in read-only coder mode. It maps DepositBoxId and DepositBoxPosition to None and
    ''' DepositBoxIdKeycard to DepositBoxNo, and returns every other placeholder unchanged.
    ''' </summary>
    Private Function CleanKeyCardFormat(placeHolder As GACDTA.InventoryService.TextPlaceHolderEnum) As GACDTA.InventoryService.TextPlaceHolderEnum
        If placeHolder = GACDTA.InventoryService.TextPlaceHolderEnum.DepositBoxId Then
            Return GACDTA.InventoryService.TextPlaceHolderEnum.None
        ElseIf placeHolder = GACDTA.InventoryService.TextPlaceHolderEnum.DepositBoxPosition Then
            Return GACDTA.InventoryService.TextPlaceHolderEnum.None
        ElseIf placeHolder = GACDTA.InventoryService.TextPlaceHolderEnum.DepositBoxIdKeycard Then
            Return GACDTA.InventoryService.TextPlaceHolderEnum.DepositBoxNo
        Else
            Return placeHolder
        End If
    End Function

    ''' <summary>
    ''' Returns 0 for null or empty text. Otherwise it measures the text with the field's YDim, font
    ''' and style (converted to a font style) and returns the width of the resulting extent.
    ''' </summary>
    Private Function GiveWidth(ByVal tf As GData.GTextField, ByVal chaine As String) As Single
        If String.IsNullOrEmpty(chaine) Then Return 0.0F
        Return GBasicCS.PrintContext.GetTextExtent(chaine, CType(tf.YDim, Single), 0, tf.Font.Value, GDevice.GGDevice.ConvertGDevStyleToFontStyle(tf.Style)).Width
    End Function

    ''' <summary>
    ''' Finds or creates the single default printing format for a catalog and stores it in
    ''' DefaultPrintingFormat. Returns False only when the lookup, the code generation or storing
    ''' the new format fails.
    ''' </summary>
    Private Function ImportPrintMasks(ContCat As ContractorCatalogue, cat As InventoryService.Catalog) As Boolean
        Dim pfi As New GPrintingFormat
        Dim cpfi As New GGenericCollection(Of GPrintingFormat)

        ' The external reference is derived only from the catalogue id and DEFPRIMAS. Repeated
        ' imports of the same catalogue therefore look up the same printing format.
        Dim externalRef As New GBString(GGBasic.FormatId(New GBString(ContCat.CatalogId), New GBString(DEFPRIMAS)))
        cpfi = GPrintingFormat.FindByExternalRef(externalRef)
        ' A null collection means the lookup itself failed, while an empty collection means no
        ' format exists yet. Only the null case aborts the import.
        If cpfi Is Nothing Then
            GGlobal.Trace.Print(GBasicCS.TraceLevel.Error, GGlobal.MyGdata.GD.Error.message.Message)
            RaiseErrorEvent()
            Return False
        End If

        If cpfi.Count = 0 Then
            ' The next free printing-format code is written straight into pfi.Code. The format
            ' cannot be stored without it.
            If Not GCodeGenerator.GetNextPrintingFormatCode(GGlobal.GDTAI.Company, pfi.Code.Value) Then
                GGlobal.Trace.Print(GBasicCS.TraceLevel.Error, GGlobal.GDTAI.Error.message.Message)
                RaiseErrorEvent()
                Return False
            End If

            pfi.CompanyCode.Value = GGlobal.GDTAI.Company.Code.Value
            pfi.ExternalRef.Value = externalRef.Value
            ' The label is the localised print-mask text followed by the catalogue name, formatted
            ' by GetBracedText.
            pfi.Label.Value = GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblPrintMask) & GetBracedText(ContCat.Name)
            pfi.OPOSUsage = GData.GDeclaration.EOPOSUsage.MC_none
            pfi.PrinterType_Code = GDevice.GDeclaration.EPrinterType.MC_none
            pfi.Support_Code.Value = "INDEF"
            pfi.XDim = 86
            pfi.YDim = 54

            Dim _v As Boolean
            ' The result is traced; if storing fails, no default field is added and False is returned.
            _v = pfi.AddNew(False)
            ' The creation result is traced at verbose level before it is checked, so failed
            ' attempts also appear in the trace.
            GGlobal.Trace.Print(GBasicCS.TraceLevel.Verbose, GGlobal.MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreatePrintMask) & " " & pfi.Label.Value & " ==> " & _v.ToString)
            If Not _v Then
                GGlobal.Trace.Print(GBasicCS.TraceLevel.Error, GGlobal.MyGdata.GD.Error.message.Message)
                RaiseErrorEvent()
                Return False
            End If

            'Default field
            Dim tf As New GTextField

            ' The default field only takes its printing format's code once that format has been
            ' stored. It therefore has to be created after the format's AddNew.
            tf.Advert_CompanyCode.Value = ""
            tf.Advert_Code.Value = ""
            tf.AutoIncr = 0
            tf.BackColor = 16777215
            tf.CompanyCode.Value = GGlobal.GDTAI.Company.Code.Value
            tf.DisplayFormat = GData.GDeclaration.EFieldDisplayFormat.MC_none
            tf.Editable.Value = False
            tf.FirstChar = 1
            tf.Font.Value = "Arial"
            tf.Info.Value = "."
            tf.InfoCode = GData.GDeclaration.EInfoCode.MC_none
            tf.InfoType = GData.GDeclaration.ETextFieldInfoType.MC_none
            tf.InternalRef = GGlobal.MyGbasic.GB.InternalRef()
            tf.Label.Value = "Text 1"
            tf.MoreInfo_CompanyCode.Value = ""
            tf.MoreInfo_Code.Value = ""
            tf.NumberOfChar = 0
            tf.PrintingFormat_Code.Value = pfi.Code.Value
            tf.Style = GData.GDeclaration.EFieldStyle.MC_Normal
            tf.TextColor = 0
            tf.Ticket_CompanyCode.Value = ""
            tf.Ticket_Code.Value = ""
            tf.Ticket_MinUnit.Value = CShort(0)
            tf.TicketInfoType = GData.GDeclaration.ETicketInfoType.MC_none
            tf.ULCase = GData.GDeclaration.EFieldULCase.MC_NoNe
            tf.WritingDirection = GDevice.GDeclaration.EFieldWritingDirection.MC_none
            tf.XDim = 1
            tf.XPos = 1
            tf.YDim = 1
            tf.YPos = 1

            ' This stores the one placeholder text field that belongs to a newly created format.
            ' When an existing format is reused, no field is added.
            tf.AddNew(False)
        Else
            If cpfi.Count = 1 Then
                ' The collection is indexed from 1 here, so this takes the only format found.
                pfi = cpfi(1)
            End If
        End If

        ' Set on every path that returns True. Later steps read it as the printing format for the
        ' catalogue being imported.
        DefaultPrintingFormat = pfi

        Return True
    End Function

#End Region

End Class
