' Turns catalogue print masks into printing-format fields (text fields, QR bar codes and
' pictures), each saved with AddNew. ImportLayoutFields walks a mask's items, uses
' TranslateFrameOrigin to map each text frame into device coordinates and GetFieldProperties to
' build a base field, then merges runs of plain text fields with ConcatenateTextFields before
' saving. PrintMaskInAdditionalProduct finds the masks of a merchandise product's additional items
' and passes them to AddAdditionalProductFields, which ties each field to the ticket found by
' catalogue and product id. The class-level TakenSize and OldStart carry layout state between
' successive GetFieldProperties calls, so callers reset TakenSize to -1 before each group of
' zones.
Imports GACDTA.InventoryService
Imports System.Drawing
Imports GData

Partial Public Class GImporter

#Region "Manage Print Masks"


    ''' <summary>
    ''' Adds fields for the additional items of a merchandise product, but only when the usage is
    ''' neither Replace nor ReplaceByAdditionalItem. An additional item must match both the consumer
    ''' category and the price category. Its print-mask entries must then match the ticket media.
    ''' Each match calls AddAdditionalProductFields with that item's product id and mask id. Other
    ''' product types add nothing.
    ''' </summary>
    Private Sub PrintMaskInAdditionalProduct(ContCat As ContractorCatalogue, Cat As Catalog, product As Product, ConsumerId As String, PriceCatId As String, TicketMediaId As String, Use As PrintMaskUsageEnum, pf As GPrintingFormat)

        If Not (Use = PrintMaskUsageEnum.Replace Or Use = PrintMaskUsageEnum.ReplaceByAdditionalItem) Then

            If TypeOf (product) Is MerchandizeProduct Then

                Dim mpd As MerchandizeProduct = product

                ' A non-zero Length converts implicitly to True, so an empty array is skipped like
                ' Nothing.
                If mpd.AdditionalProductItems IsNot Nothing AndAlso mpd.AdditionalProductItems.Length Then

                    For Each item As AdditionalProductItemMapItem In mpd.AdditionalProductItems


                        ' Nothing and empty ids count as equal here, so an entry with no category
                        ' matches a caller passing Nothing or "".
                        If TestStringEqualWithNothing(item.Key.ConsumerCategoryId, ConsumerId) AndAlso _
                            TestStringEqualWithNothing(item.Key.PriceCategoryId, PriceCatId) Then

                            If item.Value.AdditionalProductItem.PrintMaskMap IsNot Nothing AndAlso item.Value.AdditionalProductItem.PrintMaskMap.Length Then

                                For Each pma As PrintMaskMapItem In item.Value.AdditionalProductItem.PrintMaskMap

                                    If TestStringEqualWithNothing(pma.Value.TicketMediaId, TicketMediaId) Then
                                        AddAdditionalProductFields(ContCat, Cat, item.Value.AdditionalProductItem.ProductId, pma.Value.PrintMaskId, pf)
                                    End If
                                Next
                            End If

                        End If

                    Next


                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Builds fields only for masks with exactly one print-mask item. Each Id or Description
    ''' placeholder zone, and each fixed-text zone, becomes one text field. The field is bound to
    ''' the single ticket whose external ref is formed from the catalogue id and the additional
    ''' product id. If a field cannot be built or the ticket is not unique, the whole method
    ''' returns, so later zones are not added either.
    ''' </summary>
    Private Sub AddAdditionalProductFields(ContCat As ContractorCatalogue, Cat As Catalog, productId As String, printmaskId As String, pf As GPrintingFormat)

        Dim pm As PrintMask = GetPrintMask(Cat, printmaskId)
        If pm Is Nothing Then Exit Sub

        If pm.PrintMaskItems IsNot Nothing AndAlso pm.PrintMaskItems.Length = 1 Then

            Dim HasPlaceHolder As Boolean = False
            Dim OrX As Integer = 0
            Dim OrY As Integer = 0
            ' PlaceHolder and FText keep their values across zones. Each zone's own branch
            ' overwrites the one it reads before it is used.
            Dim PlaceHolder As TextPlaceHolderEnum = TextPlaceHolderEnum.NotDefine
            Dim FText As String = String.Empty


            For Each pi As PrintMaskItem In pm.PrintMaskItems


                ' HasPlaceHolder is reset for each mask item and again for each zone, so a
                ' fixed-text zone after a placeholder zone is still treated as fixed text.
                HasPlaceHolder = False

                If TypeOf (pi) Is TextPrintMaskItem Then
                    Dim pit As TextPrintMaskItem = pi

                    If pit.TextPrintItems IsNot Nothing AndAlso pit.TextPrintItems.Length > 0 Then


                        For zone As Integer = 0 To pit.TextPrintItems.Length - 1

                            HasPlaceHolder = False

                            If TypeOf (pit.TextPrintItems(zone)) Is TextPrintItemPlaceHolder Then
                                Dim itemp As TextPrintItemPlaceHolder = pit.TextPrintItems(zone)
                                ' Only Id and Description placeholders apply to an additional
                                ' product; any other placeholder zone produces no field.
                                If itemp.PlaceHolder <> TextPlaceHolderEnum.Id AndAlso itemp.PlaceHolder <> TextPlaceHolderEnum.Description Then
                                    Continue For
                                Else
                                    PlaceHolder = itemp.PlaceHolder
                                    ' A fixed-text zone leaves it False and takes the FixedText
                                    ' ticket info type below.
                                    HasPlaceHolder = True
                                End If
                            ElseIf TypeOf (pit.TextPrintItems(zone)) Is TextPrintItemFixText Then
                                Dim itemf As TextPrintItemFixText = pit.TextPrintItems(zone)
                                FText = itemf.Text

                            Else

                                Continue For

                            End If

                            ' A TakenSize of -1 marks the start of a zone group for
                            ' GetFieldProperties. With maxZone 1 it only matters as the value that
                            ' fixed text overwrites below.
                            TakenSize = -1
                            TranslateFrameOrigin(pit, pm, OrX, OrY)

                            ' maxZone 1 means the field keeps the origin from TranslateFrameOrigin
                            ' and no multi-zone stepping happens.
                            Dim tf As GTextField = GetFieldProperties(pit, 0, 1, OrX, OrY)
                            If tf Is Nothing Then
                                Exit Sub
                            End If


                            ' The external ref is built by FormatId from the contractor catalogue
                            ' id and the product id. A result with zero or several tickets ends
                            ' the method.
                            Dim ticketlist As GBasic.GGenericCollection(Of GTicket) = GTicket.FindByExternalRef(New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(ContCat.CatalogId), New GBasic.GBString(productId))))

                            If ticketlist Is Nothing OrElse ticketlist.Count <> 1 Then
                                Exit Sub
                            End If


                            ' The collection is indexed from 1, so Item(1) is its only ticket.
                            Dim Tick As GTicket = ticketlist.Item(1)
                            tf.Ticket_Code.Value = Tick.Code.Value
                            tf.Ticket_CompanyCode.Value = Tick.CompanyCode.Value
                            tf.Ticket_MinUnit.Value = Tick.MinUnit

                            If HasPlaceHolder Then


                                If PlaceHolder = TextPlaceHolderEnum.Id Then
                                    tf.TicketInfoType = GData.GDeclaration.ETicketInfoType.AddProdCode
                                Else
                                    tf.TicketInfoType = GData.GDeclaration.ETicketInfoType.AddProdDescription
                                End If


                            Else
                                tf.TicketInfoType = GData.GDeclaration.ETicketInfoType.FixedText
                                tf.Info.Value = FText

                                ' The measured width of the fixed text is stored in the shared
                                ' TakenSize after the field is positioned.
                                TakenSize = GiveWidth(tf, tf.Info.Value)

                            End If

                            tf.PrintingFormat_Code.Value = pf.Code.Value
                            tf.CompanyCode.Value = pf.CompanyCode.Value
                            tf.Label.Value = pf.Label.Value


                            If tf.NumberOfChar = 0 Then
                                ' When no character count was derived, the count becomes the
                                ' position of the first "(" in the ticket label. For example,
                                ' "Cola (0.5l)" gives 5, the characters before the parenthesis.
                                ' IndexOf returns -1 when there is no "(", and the next line turns
                                ' that into 0.
                                tf.NumberOfChar = CShort(Tick.Label.Value.IndexOf("("c))
                                If tf.NumberOfChar = -1 Then tf.NumberOfChar = 0
                            End If

                            tf.InternalRef = GGlobal.MyGbasic.GB.InternalRef()
                            tf.AddNew()


                        Next

                    End If


                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Compares two strings, treating Nothing and "" as the same empty value. Examples: (Nothing,
    ''' "") gives True, ("A", Nothing) gives False, ("A", "A") gives True. Non-empty strings are
    ''' compared with the = operator, which follows the project's Option Compare setting.
    ''' </summary>
    Private Function TestStringEqualWithNothing(Str1 As String, Str2 As String) As Boolean


        If String.IsNullOrEmpty(Str1) Then
            If String.IsNullOrEmpty(Str2) Then
                Return True
            Else
                Return False
            End If
        Else

            If String.IsNullOrEmpty(Str2) Then
                Return False
            Else
                If (Str1 = Str2) Then
                    Return True
                Else
                    Return False
                End If
            End If
        End If


    End Function
    ''' <summary>
    ''' Prepares text for a single-line field. Carriage returns and line feeds are removed and tabs
    ''' become spaces, so "A" CR LF "B" tab "C" becomes "AB C". Null or empty input returns
    ''' String.Empty rather than a space.
    ''' </summary>
    Private Function CleanTextField(s As String) As String


        If String.IsNullOrEmpty(s) Then Return String.Empty

        'cleaning text
        Dim TextHandled As String = s.Replace(vbCr, String.Empty)
        TextHandled = TextHandled.Replace(vbLf, String.Empty)
        TextHandled = TextHandled.Replace(vbTab, " ")

        ' Trim also catches text that became blank only after cleaning, such as a lone line break.
        If String.IsNullOrEmpty(Trim(TextHandled)) Then
            Return " " ' to avoid to save nothing inside the text field
        Else
            Return TextHandled
        End If


    End Function
    ''' <summary>
    ''' Creates the device fields for one print mask in item order, using the given ticket and price
    ''' category. For a text item, the frame origin is computed once, each zone becomes a field, and
    ''' the group is merged and saved. For a bitmap item, one picture field is saved when a photo
    ''' code is found.
    ''' </summary>
    Private Sub ImportLayoutFields(ContCat As ContractorCatalogue, Cat As Catalog, product As Product, ConsumerId As String, PriceCatId As String, TicketMediaId As String, Use As PrintMaskUsageEnum, pm As PrintMask, pf As GPrintingFormat, Tick As GTicket)

        Dim OrX As Integer = 0
        Dim OrY As Integer = 0

        If pm.PrintMaskItems IsNot Nothing AndAlso pm.PrintMaskItems.Length > 0 Then

            For Each pi As PrintMaskItem In pm.PrintMaskItems

                If TypeOf (pi) Is TextPrintMaskItem Then

                    Dim pit As TextPrintMaskItem = pi
                    If pit.TextPrintItems IsNot Nothing AndAlso pit.TextPrintItems.Length > 0 Then

                        ' OrX and OrY are recomputed for each text item, so one item's origin
                        ' never carries over to the next.
                        TranslateFrameOrigin(pit, pm, OrX, OrY)

                        Dim tflist As New List(Of GTextField)

                        ' Resets the shared zone-stepping state so that the first zone of this
                        ' item starts at the frame origin.
                        TakenSize = -1

                        For index As Integer = 0 To pit.TextPrintItems.Length - 1


                            Dim printItem As TextPrintItem = pit.TextPrintItems(index)

                            ' Handle the condition on TextPrintItems
                            Dim cond As Boolean = True
                            If (printItem.ConditionSpecified) Then

                                ' Items with the NotPromo, SpecialOffer or ForcePrintOne condition
                                ' are left out. Items with no condition or any other condition are
                                ' printed.
                                Select Case printItem.Condition

                                    Case TextPrintItemConditionEnum.NotPromo,
                                        TextPrintItemConditionEnum.SpecialOffer,
                                        TextPrintItemConditionEnum.ForcePrintOne

                                        cond = False

                                    Case Else

                                        cond = True

                                End Select

                            End If

                            ' Treat the text-print item if conditon is true.
                            If (cond) Then

                                ' A Logo placeholder becomes a QR bar code placed from the field
                                ' that GetFieldProperties would have produced. Every other item
                                ' goes through TranslateTextPrintMaskItem.
                                If TypeOf (pit.TextPrintItems(index)) Is TextPrintItemPlaceHolder AndAlso CType(pit.TextPrintItems(index), TextPrintItemPlaceHolder).PlaceHolder = TextPlaceHolderEnum.Logo Then
                                    Dim pf2 As GTextField = GetFieldProperties(pit, index, 0, OrX, OrY)
                                    ' The non-short-circuit And evaluates all three tests. A bar
                                    ' code is skipped only when XPos is strictly between 5 and 20
                                    ' and the direction is TopToDown.
                                    If Not (pf2.XPos > 5 And pf2.XPos < 20 And pf2.WritingDirection = GDevice.GDeclaration.EFieldWritingDirection.TopToDown) Then ' We don't handle bar-code on traveling.
                                        Dim bc As New GBarCodeField()
                                        bc.CompanyCode.Value = GGlobal.GDTAI.Company.Code.Value
                                        bc.Format = GDevice.GDeclaration.EBarCodeFormat.QRCode
                                        bc.Info.Value = String.Empty
                                        bc.InfoCode.Value = InfoCodeEnum.TakeAwayDescription
                                        bc.InternalRef = GGlobal.MyGbasic.GB.InternalRef()
                                        bc.Label.Value = pf.Label.Value
                                        bc.PrintingFormat_Code.Value = pf.Code.Value
                                        bc.Style = GDevice.GDeclaration.EBarCodeStyle.Reduced
                                        bc.WritingDirection = pf2.WritingDirection
                                        bc.XDim = CShort(pf2.XDim)
                                        bc.XPos = CShort(pf2.XPos)
                                        bc.YDim = CShort(pf2.YDim)
                                        ' A height of 3 or less is raised to 10 so that the QR
                                        ' code keeps a usable size.
                                        If bc.YDim <= 3 Then bc.YDim = 10
                                        bc.YPos = CShort(pf2.YPos)
                                        bc.AddNew()
                                    End If
                                Else

                                    Dim tf As GTextField = TranslateTextPrintMaskItem(ContCat, Cat, pit, index, pit.TextPrintItems.Length, product, ConsumerId, PriceCatId, OrX, OrY)

                                    ' Items that TranslateTextPrintMaskItem cannot convert are
                                    ' dropped without stopping the remaining zones.
                                    If tf Is Nothing Then Continue For
                                    tf.CompanyCode.Value = GGlobal.GDTAI.Company.Code.Value
                                    tf.PrintingFormat_Code.Value = pf.Code.Value
                                    tf.Label.Value = pf.Label.Value
                                    tf.InternalRef = GGlobal.MyGbasic.GB.InternalRef()
                                    tf.Info.Value = CleanTextField(tf.Info.Value)
                                    tflist.Add(tf)

                                End If

                            End If

                        Next

                        ' Saving happens only after merging, so a run of adjacent plain text
                        ' fields is stored as one field. tflist is passed ByRef and may be
                        ' replaced by the shorter list.
                        ConcatenateTextFields(tflist)

                        For Each tf As GTextField In tflist

                            tf.AddNew()
                        Next


                    End If

                ElseIf TypeOf (pi) Is BitmapPrintMaskItem Then

                    Dim pif As BitmapPrintMaskItem = pi
                    Dim pic As New GPictureField()

                    pic.CompanyCode.Value = GGlobal.GDTAI.Company.Code.Value
                    pic.PrintingFormat_Code.Value = pf.Code.Value

                    ' Mask axes are swapped for the device. The mask's X becomes YPos, and XPos is
                    ' measured back from the format's XDim. For example, XDim 400, Location.Y 50
                    ' and Size.Y 100 give XPos 250.
                    pic.YPos = Decimal.ToInt16(pif.Location.X)
                    pic.XPos = Convert.ToInt16(pf.XDim - pif.Location.Y - pif.Size.Y)

                    pic.CompanyCode.Value = GGlobal.GDTAI.Company.Code.Value
                    pic.Format_Renamed = GData.GDeclaration.EPictureFormat.Bitmap
                    pic.InfoCode.Value = ""

                    pic.InternalRef = GGlobal.MyGbasic.GB.InternalRef()
                    pic.Label.Value = pf.Label.Value

                    ' An empty photo code skips this picture. The placeholder checks further down
                    ' can also skip it after the lookup has run.
                    pic.MoreInfo_Code.Value = FindMoreInfoPhotoCode(ContCat, Tick, PriceCatId)


                    If pic.MoreInfo_Code.Value = "" Then Continue For
                    pic.MoreInfo_CompanyCode.Value = GGlobal.GDTAI.Company.Code.Value

                    pic.ZoomY = Decimal.ToInt16(pif.Size.Y)
                    pic.ZoomX = Decimal.ToInt16(pif.Size.X)

                    If pif.BitmapPrintItem Is Nothing Then Continue For
                    If Not TypeOf (pif.BitmapPrintItem) Is BitmapPrintItemPlaceHolder Then Continue For
                    Dim bp As BitmapPrintItemPlaceHolder = pif.BitmapPrintItem
                    If bp.PlaceHolder <> BitmapPlaceHolderEnum.Image Then Continue For

                    pic.AddNew()

                End If
            Next

        End If


    End Sub

    ''' <summary>
    ''' Converts a text frame's mask position into a device origin by swapping axes: OrX counts down
    ''' from the mask height and OrY follows the mask X. At angle 0, with Height 200, Location.Y 50
    ''' and Font.Size 10, OrX is 140. Far line alignment with Size.Y 30 gives 120, and center
    ''' alignment gives 200-50-(30+10)/2 = 130. OrY equals Location.X. Rotated angles offset the
    ''' origin by half-sizes of the frame. Negative results are clamped to 0.
    ''' </summary>
    Private Sub TranslateFrameOrigin(pit As TextPrintMaskItem, pm As PrintMask, ByRef OrX As Integer, ByRef OrY As Integer)

        Select Case pit.Angle

            Case 0

                OrX = Convert.ToInt32(pm.Height - pit.Location.Y - pit.Font.Size)

                If pit.Size IsNot Nothing Then

                    If pit.LineAlignment = StringAlignmentEnum.FarAlignment Then
                        OrX = Convert.ToInt32(pm.Height - pit.Location.Y - pit.Size.Y)
                    ElseIf pit.LineAlignment = StringAlignmentEnum.CenterAlignment Then
                        OrX = Convert.ToInt32((pm.Height - pit.Location.Y - (pit.Size.Y + pit.Font.Size) / 2))

                    End If

                End If


                OrY = Convert.ToInt32(pit.Location.X)

            Case 90

                ' At 90 degrees the origin is shifted by half the difference between the frame's
                ' width and height.
                OrX = Convert.ToInt32(pm.Height - (pit.Location.Y - pit.Size.X / 2 + pit.Size.Y / 2))
                OrY = Convert.ToInt32(pit.Location.X + pit.Size.X / 2 - pit.Size.Y / 2)


            Case 180

                OrX = Convert.ToInt32(pm.Height - pit.Location.Y + pit.Size.Y)
                OrY = Convert.ToInt32(pit.Location.X + pit.Size.X)


            Case 270

                OrX = Convert.ToInt32(pm.Height - (pit.Location.Y + pit.Size.X / 2 + pit.Size.Y / 2))
                OrY = Convert.ToInt32(pit.Location.X + pit.Size.X / 2)

            ' Angles other than 90, 180 and 270 use the same rule as angle 0.
            Case Else

                OrX = Convert.ToInt32(pm.Height - pit.Location.Y - pit.Font.Size)

                If pit.Size IsNot Nothing Then

                    If pit.LineAlignment = StringAlignmentEnum.FarAlignment Then
                        OrX = Convert.ToInt32(pm.Height - pit.Location.Y - pit.Size.Y)
                    ElseIf pit.LineAlignment = StringAlignmentEnum.CenterAlignment Then
                        OrX = Convert.ToInt32((pm.Height - pit.Location.Y - (pit.Size.Y + pit.Font.Size) / 2))

                    End If

                End If


                OrY = Convert.ToInt32(pit.Location.X)

        End Select


        If OrX < 0 Then OrX = 0
        If OrY < 0 Then OrY = 0

    End Sub

    ''' <summary>
    ''' Returns the code of a Photo more-info linked to the ticket in the catalogue's price group.
    ''' If that group is absent, the company's default price group is used. It returns "" when
    ''' neither group is found or no photo link exists. When several photos are linked, the last one
    ''' enumerated wins.
    ''' </summary>
    Private Function FindMoreInfoPhotoCode(ContCat As ContractorCatalogue, Tick As GTicket, PriceCatId As String) As String

        Dim pg As GPriceGroup = GetG7PriceGroup(ContCat, PriceCatId)

        If pg Is Nothing Then
            pg = New GPriceGroup()
            If Not GGlobal.MyGdata.GD.FindPriceGroup(GGlobal.GDTAI.Company.PriceGroup_CompanyCode, GGlobal.GDTAI.Company.PriceGroup_Code, pg) Then
                Return ""
            End If
        End If

        Dim mi As New GMoreInfo()
        Dim NoSelOrNoRef As New GBasic.GBBoolean
        Dim NoRefresh As New GBasic.GBBoolean
        Dim NoprintPrintingGroup As New GBasic.GBBoolean
        Dim PeriodFrom As New GBasic.GBDate
        Dim PeriodTo As New GBasic.GBDate
        Dim ConsmerGroupId As Int16
        Dim PriceGroupId As Int16

        Dim found As Boolean
        Dim sFound As String = ""

        ' FindFirst and FindNext share the cursor state held in mi and the ByRef flags, so they
        ' must be called in this order with the same objects.
        found = Tick.FindFirstLinkMoreInfoInPG(pg, mi, NoSelOrNoRef, NoRefresh, PeriodFrom, PeriodTo, ConsmerGroupId, PriceGroupId, NoprintPrintingGroup)

        While found

            If mi.MIType = GData.GDeclaration.EMoreInfoType.Photo Then
                sFound = mi.Code.Value
            End If

            found = Tick.FindNextLinkMoreInfoInPG(mi, NoSelOrNoRef, NoRefresh, PeriodFrom, PeriodTo, ConsmerGroupId, PriceGroupId, NoprintPrintingGroup)
        End While

        Return sFound

    End Function

    ''' <summary>
    ''' Merges each run of two or more consecutive plain fields into the first field of the run. A
    ''' plain field has no more-info, advert or ticket code, has TicketInfoType None, and is not a
    ''' Promotion or Picture. For example, [fixed "Price:", price macro, ticket field] becomes [one
    ''' field, ticket field]. The first field's text becomes MakeFixedText("Price:") followed by the
    ''' macro, and its InfoCode becomes FixedText. Lists with fewer than two fields are left
    ''' untouched.
    ''' </summary>
    Private Sub ConcatenateTextFields(ByRef tflist As List(Of GTextField))

        If tflist.Count > 1 Then

            Dim NewList As New List(Of GData.GTextField)

            Dim i As Integer = 0

            Do

                Dim ConcatenateNumber As Integer = 0

                ' Counts the plain fields starting at i. The count stops at the first non-plain
                ' field, so a run never crosses a field that must stay separate.
                For N As Integer = i To tflist.Count - 1

                    Dim _tf As GTextField = tflist.Item(N)
                    If (String.IsNullOrEmpty(_tf.MoreInfo_Code.Value) And String.IsNullOrEmpty(_tf.Advert_Code.Value) And String.IsNullOrEmpty(_tf.Ticket_Code.Value) And _tf.TicketInfoType = GData.GDeclaration.ETicketInfoType.None) AndAlso _
                        _tf.InfoCode <> GData.GDeclaration.EInfoCode.Promotion AndAlso _tf.InfoCode <> GData.GDeclaration.EInfoCode.Picture Then

                        ConcatenateNumber = ConcatenateNumber + 1
                    Else
                        Exit For
                    End If

                Next

                ' A count of 0 or 1 means the field at i stays as it is, and i advances by one.
                If ConcatenateNumber > 1 Then

                    Dim ConCatText As String = ""

                    For k As Integer = 0 To ConcatenateNumber - 1

                        ' Text that already starts with "^{" is taken to be a merged fixed text
                        ' from an earlier pass, so it is appended without wrapping it again.
                        If tflist.Item(i + k).InfoCode = GData.GDeclaration.EInfoCode.FixedText Then
                            'avoid to concatenate already concatenated text

                            If tflist.Item(i + k).Info.Value.StartsWith("^{") Then
                                ConCatText = ConCatText + tflist.Item(i + k).Info.Value
                            Else
                                ConCatText = ConCatText + GData.GTextField.MakeFixedText(tflist.Item(i + k).Info.Value)
                            End If
                        Else
                            ConCatText = ConCatText + GData.GTextField.MakeMacro(tflist.Item(i + k).InfoCode, tflist.Item(i + k).DisplayFormat)
                        End If

                    Next

                    ' Only the first field of the run is kept. It takes the combined text and
                    ' loses any character window. The other fields of the run are dropped from the
                    ' new list.
                    tflist.Item(i).Info.Value = ConCatText
                    tflist.Item(i).InfoCode = GData.GDeclaration.EInfoCode.FixedText
                    tflist.Item(i).FirstChar = 1
                    tflist.Item(i).NumberOfChar = 0

                    NewList.Add(tflist.Item(i))
                    i = i + ConcatenateNumber


                Else
                    NewList.Add(tflist.Item(i))
                    i = i + 1
                End If


            Loop Until i >= tflist.Count

            tflist = NewList

        End If


    End Sub

    ''' <summary>
    ''' Maps the mask alignment to System.Drawing.StringAlignment. Any value other than Center or
    ''' Far, including undefined ones, becomes Near.
    ''' </summary>
    Private Function TransformAlignment(alignment As StringAlignmentEnum) As StringAlignment

        Select Case alignment

            Case StringAlignmentEnum.CenterAlignment

                Return StringAlignment.Center

            Case StringAlignmentEnum.FarAlignment

                Return StringAlignment.Far

            Case Else

                Return StringAlignment.Near

        End Select

    End Function

    ''' <summary>
    ''' Builds an unsaved text field with the colours, font style, size, frame, alignment and
    ''' character window of the text item at the given origin. When maxZone is above 1, each call
    ''' places its zone after the previous one using the shared OldStart and TakenSize. TakenSize -1
    ''' means the first zone starts at the origin; otherwise the zone starts TakenSize past the
    ''' previous start. With OrY 40 at angle 0, the first zone is placed at 40, and with TakenSize
    ''' 25 the next zone is placed at 65.
    ''' </summary>
    Private Function GetFieldProperties(pit As TextPrintMaskItem, index As Integer, maxZone As Integer, OrX As Integer, OrY As Integer) As GTextField

        Dim tf As New GTextField
        tf.AutoIncr = 0
        tf.BackColor = 16777215
        tf.TextColor = 0
        tf.Style = 0


        If pit.Frame IsNot Nothing Then
            ' Only pure white and pure black frame colours change the defaults. Any other colour
            ' keeps the white background.
            If pit.Frame.FrameColor.R = 255 And pit.Frame.FrameColor.G = 255 And pit.Frame.FrameColor.B = 255 Then tf.BackColor = 16777215
            If pit.Frame.FrameColor.R = 0 And pit.Frame.FrameColor.G = 0 And pit.Frame.FrameColor.B = 0 Then tf.BackColor = 0
        End If


        If pit.TextColor IsNot Nothing Then
            If pit.TextColor.R = 255 And pit.TextColor.G = 255 And pit.TextColor.B = 255 Then tf.TextColor = 16777215
            If pit.TextColor.R = 0 And pit.TextColor.G = 0 And pit.TextColor.B = 0 Then tf.TextColor = 0
        End If


        tf.Font.Value = pit.Font.Name

        If pit.Font IsNot Nothing Then

            If pit.Font.Style IsNot Nothing Then
                For Each st As FontStyleEnum In pit.Font.Style
                    ' Style flags are summed: bold 2, underline 4, italic 8, and 1 for reverse
                    ' video on a black background. Bold and underline on black therefore give 7.
                    If st = FontStyleEnum.Bold Then tf.Style += 2 'Bold
                    If st = FontStyleEnum.Italic Then tf.Style += 8 'Italic
                    If st = FontStyleEnum.Underline Then tf.Style += 4 'Underline
                Next
            End If


            tf.XDim = 0
            ' The font size is divided by the global SizeFactor and rounded to one decimal to get
            ' the field height. XDim is left at 0.
            tf.YDim = Math.Round(Convert.ToDouble(pit.Font.Size) / GGlobal.SizeFactor, 1)

        End If


        If tf.BackColor = 0 Then tf.Style += 1  'Revers Video

        tf.ULCase = GData.GDeclaration.EFieldULCase.NoChange

        tf.FrameWidth = Convert.ToDouble(Math.Round(pit.Size.X, 1))
        tf.FrameHeight = Convert.ToDouble(Math.Round(pit.Size.Y, 1))

        tf.Alignment = TransformAlignment(pit.Alignment)
        tf.LineAlignment = TransformAlignment(pit.LineAlignment)

        ' Without a valid "#first.last" format, the window starts at character 1. NumberOfChar
        ' becomes 1 when two W characters are wider than the frame and 0 otherwise.
        If Not GetCharNumber(pit, tf.FirstChar, tf.NumberOfChar) Then
            Dim Width As Double = GiveWidth(tf, "WW")
            tf.FirstChar = 1
            If Width > pit.Size.X Then
                tf.NumberOfChar = 1
            Else
                tf.NumberOfChar = 0
            End If
        End If

        Select Case pit.Angle


            ' At 90 degrees the zones are stepped along XPos, and each zone gets an equal share of
            ' the frame width.
            Case 90

                tf.YPos = OrY
                tf.XPos = OrX
                If maxZone > 1 Then
                    tf.Alignment = StringAlignment.Near
                    tf.FrameWidth = Convert.ToDouble(pit.Size.X / maxZone)
                    If TakenSize = -1 Then

                        OldStart = OrX

                    Else

                        tf.XPos = OldStart + TakenSize
                        OldStart = tf.XPos

                    End If
                End If

                tf.WritingDirection = GDevice.GDeclaration.EFieldWritingDirection.Vertical

            Case 180


                tf.XPos = OrX
                tf.YPos = OrY
                ' At 180 degrees the zones are stepped along YPos. The frame width is kept whole.
                If maxZone > 1 Then
                    tf.Alignment = StringAlignment.Near

                    If TakenSize = -1 Then

                        OldStart = OrY

                    Else

                        tf.YPos = OldStart + TakenSize
                        OldStart = tf.YPos

                    End If
                End If

                tf.WritingDirection = GDevice.GDeclaration.EFieldWritingDirection.DownToTop

            Case 270

                tf.YPos = OrY
                tf.XPos = OrX
                If maxZone > 1 Then
                    tf.Alignment = StringAlignment.Near
                    If TakenSize = -1 Then

                        OldStart = OrX

                    Else

                        tf.XPos = OldStart + TakenSize
                        OldStart = tf.XPos

                    End If
                End If

                tf.WritingDirection = GDevice.GDeclaration.EFieldWritingDirection.Reverse

            ' Any angle other than 90, 180 and 270 writes TopToDown. Its zones are stepped along
            ' YPos without forcing Near alignment.
            Case Else '0, 360

                tf.XPos = OrX
                tf.YPos = OrY
                If maxZone > 1 Then

                    If TakenSize = -1 Then

                        OldStart = OrY

                    Else

                        tf.YPos = OldStart + TakenSize
                        OldStart = tf.YPos

                    End If
                End If

                tf.WritingDirection = GDevice.GDeclaration.EFieldWritingDirection.TopToDown

        End Select

        tf.XPos = Math.Round(tf.XPos, 1)
        tf.YPos = Math.Round(tf.YPos, 1)


        Return tf

    End Function

    ''' <summary>
    ''' Reads a character window from the first text item's format when that format starts with "#".
    ''' For example, "#3.10" yields FirstChar 3 and a count of 8. The window is refused when the
    ''' item has several text items. Formats without "#" return False without logging.
    ''' </summary>
    Private Function GetCharNumber(pit As TextPrintMaskItem, ByRef FirstChar As Short, ByRef CharNumber As Short) As Boolean

        Dim FormatString As String = String.Empty
        If pit.TextPrintItems IsNot Nothing AndAlso Not String.IsNullOrEmpty(pit.TextPrintItems(0).FormatString) AndAlso pit.TextPrintItems(0).FormatString.StartsWith("#") Then
            If pit.TextPrintItems.Length > 1 Then

                GGlobal.Trace.Print(GBasicCS.TraceLevel.Error, "Not able to integer Custom Format (multiple fields)")
                Return False

            Else

                FormatString = pit.TextPrintItems(0).FormatString.Substring(pit.TextPrintItems(0).FormatString.IndexOf("#"c) + 1)
                Return GetCharNumber(FormatString, FirstChar, CharNumber)

            End If
        End If

        Return False

    End Function
    ''' <summary>
    ''' Parses "first.last" into a start and an inclusive count. "3.10" gives 3 and 8. A string of
    ''' two characters or fewer, a string with no dot or several dots, a non-numeric part, or last
    ''' before first all return False after logging. FirstChar may already be overwritten in that
    ''' case, which is why GetFieldProperties sets FirstChar to 1 itself.
    ''' </summary>
    Private Function GetCharNumber(ByVal FormatString As String, ByRef FirstChar As Short, ByRef CharNumber As Short) As Boolean

        If FormatString.Length > 2 AndAlso FormatString.Contains(".") Then

            Dim arrayString() = FormatString.Split("."c)
            If arrayString IsNot Nothing AndAlso arrayString.Length = 2 AndAlso _
                Short.TryParse(arrayString(0), FirstChar) Then

                Dim LastChar As Short = 0

                If Short.TryParse(arrayString(1), LastChar) Then

                    ' For equal bounds such as "4.4", the difference is 0, and adding 1 gives a
                    ' one-character window.
                    CharNumber = LastChar - FirstChar

                    If CharNumber >= 0 Then

                        CharNumber = CharNumber + 1
                        Return True

                    End If
                End If

            End If

        End If

        GGlobal.Trace.Print(GBasicCS.TraceLevel.Error, "Not able to integer Custom Format (Incorrect number value)" + FormatString)
        Return False

    End Function

#End Region


End Class
