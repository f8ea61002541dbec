' Writes access-control catalogue data into the local database: it labels this computer's cash
' desk after the configured point of sale, makes sure the product group and four entry-card groups
' exist, and turns catalogue validity periods into calendars. Existing records are found by an
' ExternalRef that FormatId builds from a catalogue id or company code plus an id. Validity
' periods arrive as time-period nodes that refer to each other by id; MakeFlexiblePeriods walks
' them recursively, expanding daily and weekday series into one period per day and combining
' subtrees by intersection (And), union (Or) or gaps (Not). Each failure path shown traces the
' relevant error message and raises the error event before returning False.
Option Strict On
Option Explicit On

Imports GSDControl
Imports System
Imports System.Collections.Generic
Imports GData
Imports GACDTA
Imports GBasic
Imports GDevice
Imports GBasicCS
Imports System.Linq

Partial Public Class GImporter

    ''' <summary>
    ''' Returns False without touching the database when the name is empty or no cash desk is bound
    ''' to this computer; otherwise the outcome of the cash desk's Update decides the result.
    ''' </summary>
    Private Function UpdateCashDesk(ByVal POS_Name As String) As Boolean
        If String.IsNullOrEmpty(POS_Name) Then Return False

        Dim gcd As GCashDesk = GDataProxy.GetThisComputerCashDesk
        If Not gcd Is Nothing Then
            gcd.Label.Value = POS_Name
            Return gcd.Update()
        End If

        Return False
    End Function

    ''' <summary>
    ''' Prefers the Name held by the sales configuration service for the configured point of sale,
    ''' and falls back to the configured string itself when the service returns nothing, so the cash
    ''' desk is still labelled.
    ''' </summary>
    Private Function ImportCashDeskName() As Boolean
        Dim posname As GACDTA.SalesConfigurationService.PointOfSale
        posname = GACDTA.GAccessControlDTA.GetPointOfSaleByName(GDTAI.Connector.PointOfSale)
        If posname IsNot Nothing Then
            Return UpdateCashDesk(posname.Name)
        Else
            Return UpdateCashDesk(GDTAI.Connector.PointOfSale)
        End If
    End Function

    ''' <summary>
    ''' Ensures the product group for the contractor catalogue and four company-wide entry-card
    ''' groups exist. The product group's label is refreshed when exactly one record matches, but an
    ''' existing entry-card group is left untouched. The result of AddNew or Update is only traced,
    ''' so a failed save does not make the method return False; only a failed lookup or code
    ''' generation does.
    ''' </summary>
    Private Function CreateGroup(ByVal ContCat As ContractorCatalogue, ByVal Cat As GACDTA.InventoryService.Catalog) As Boolean
        Dim grp As GGroup
        Dim gcol As GGenericCollection(Of GGroup)
        Dim catid As GBString
        Dim outbuf As Boolean

        grp = New GGroup
        gcol = New GGenericCollection(Of GGroup)
        ' The product group's external reference combines the contractor's catalogue id with the
        ' MAINPROD suffix, so each contractor catalogue gets its own product group.
        catid = New GBString(FormatId(New GBString(ContCat.CatalogId), New GBString(MAINPROD)))

        ' The product group step is skipped only when PriceCategories is a non-null empty array; a
        ' Nothing array still counts as having prices.
        If Cat.PriceCategories Is Nothing OrElse Cat.PriceCategories.Length > 0 Then
            ' A Nothing collection means the lookup itself failed, as opposed to an empty
            ' collection, which means no record yet.
            gcol = GGroup.FindByExternalRef(catid)
            If gcol Is Nothing Then
                GGlobal.Trace.Print(TraceLevel.Error, MyGdata.GD.Error.message.Message)
                Call RaiseErrorEvent()
                Return False
            End If
            If gcol.Count = 0 Then      'Not in database
                ' The new group code is written straight into grp.Code.Value by the generator
                ' before the other fields are filled.
                If Not GCodeGenerator.GetNextGroupCode(GDTAI.Company, GData.GDeclaration.EGroupTypeCode.PRODUCT, grp.Code.Value) Then
                    GGlobal.Trace.Print(TraceLevel.Error, GDTAI.Error.message.Message)
                    Call RaiseErrorEvent()
                    Return False
                End If
                grp.CompanyCode.Value = GDTAI.Company.Code.Value
                grp.ExternalRef.Value = catid.Value
                grp.GroupType_Code = MyGdata.GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.PRODUCT)
                grp.Label.Value = MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblGroupOfSellableProduct)
                ' With several contractors the catalogue name is appended in braces so the product
                ' groups of different contractors can be told apart.
                If NumberOfContractors > 1 Then grp.Label.Value &= GetBracedText(ContCat.Name)
                outbuf = grp.AddNew()
                GGlobal.Trace.Print(TraceLevel.Info, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreateProductGroup) & " " & grp.Label.Value & " ==> " & outbuf.ToString)
            ElseIf gcol.Count = 1 Then  'One and only one in database
                ' Index 1 takes the single match, and nothing is done when more than one record
                ' matches.
                grp = gcol(1)
                grp.Label.Value = MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblGroupOfSellableProduct)
                If NumberOfContractors > 1 Then grp.Label.Value &= GetBracedText(ContCat.Name)
                outbuf = grp.Update()
                GGlobal.Trace.Print(TraceLevel.Info, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblUpdateProductGroup) & " " & grp.Label.Value & " ==> " & outbuf.ToString)
            End If
        End If
        '
        catid = New GBString(FormatId(GDTAI.Company.Code, New GBString(GAccessControlDTA.Merchandize_Group)))
        gcol = GGroup.FindByExternalRef(catid)
        If gcol Is Nothing Then
            GGlobal.Trace.Print(TraceLevel.Error, MyGdata.GD.Error.message.Message)
            Call RaiseErrorEvent()
            Return False
        End If
        If gcol.Count = 0 Then      'Not in database
            ' Unlike the product group, a failed code generation here is reported inside the Else
            ' branch, and an existing group (count of one or more) is left as it is.
            If GCodeGenerator.GetNextGroupCode(GDTAI.Company, GData.GDeclaration.EGroupTypeCode.ENTRYCARD, grp.Code.Value) Then
                grp.CompanyCode.Value = GDTAI.Company.Code.Value
                grp.ExternalRef.Value = catid.Value
                grp.GroupType_Code = MyGdata.GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.ENTRYCARD)
                grp.Label.Value = MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblMerchandize)
                outbuf = grp.AddNew()
                GGlobal.Trace.Print(TraceLevel.Info, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreateProductGroup) & " " & grp.Label.Value & " ==> " & outbuf.ToString)
            Else
                GGlobal.Trace.Print(TraceLevel.Error, GDTAI.Error.message.Message)
                Call RaiseErrorEvent()
                Return False
            End If
        End If
        '
        catid = New GBString(FormatId(GDTAI.Company.Code, New GBString(GAccessControlDTA.PaperTicket_Group)))
        gcol = GGroup.FindByExternalRef(catid)
        If gcol Is Nothing Then
            GGlobal.Trace.Print(TraceLevel.Error, MyGdata.GD.Error.message.Message)
            Call RaiseErrorEvent()
            Return False
        End If
        If gcol.Count = 0 Then      'Not in database
            If GCodeGenerator.GetNextGroupCode(GDTAI.Company, GData.GDeclaration.EGroupTypeCode.ENTRYCARD, grp.Code.Value) Then
                grp.CompanyCode.Value = GDTAI.Company.Code.Value
                grp.ExternalRef.Value = catid.Value
                grp.GroupType_Code = MyGdata.GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.ENTRYCARD)
                grp.Label.Value = MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblPaperTicket)
                outbuf = grp.AddNew()
                GGlobal.Trace.Print(TraceLevel.Info, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreateProductGroup) & " " & grp.Label.Value & " ==> " & outbuf.ToString)
            Else
                GGlobal.Trace.Print(TraceLevel.Error, GDTAI.Error.message.Message)
                Call RaiseErrorEvent()
                Return False
            End If
        End If
        '
        catid = New GBString(FormatId(GDTAI.Company.Code, New GBString(GAccessControlDTA.Controlled_Group)))
        gcol = GGroup.FindByExternalRef(catid)
        If gcol Is Nothing Then
            GGlobal.Trace.Print(TraceLevel.Error, MyGdata.GD.Error.message.Message)
            Call RaiseErrorEvent()
            Return False
        End If
        If gcol.Count = 0 Then      'Not in database
            If GCodeGenerator.GetNextGroupCode(GDTAI.Company, GData.GDeclaration.EGroupTypeCode.ENTRYCARD, grp.Code.Value) Then
                grp.CompanyCode.Value = GDTAI.Company.Code.Value
                grp.ExternalRef.Value = catid.Value
                grp.GroupType_Code = MyGdata.GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.ENTRYCARD)
                grp.Label.Value = MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblControlledTicket)
                outbuf = grp.AddNew()
                GGlobal.Trace.Print(TraceLevel.Info, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreateProductGroup) & " " & grp.Label.Value & " ==> " & outbuf.ToString)
            Else
                GGlobal.Trace.Print(TraceLevel.Error, GDTAI.Error.message.Message)
                Call RaiseErrorEvent()
                Return False
            End If
        End If
        '
        catid = New GBString(FormatId(GDTAI.Company.Code, New GBString(GAccessControlDTA.Package_Group)))
        gcol = GGroup.FindByExternalRef(catid)
        If gcol Is Nothing Then
            GGlobal.Trace.Print(TraceLevel.Error, MyGdata.GD.Error.message.Message)
            Call RaiseErrorEvent()
            Return False
        End If
        If gcol.Count = 0 Then      'Not in database
            If GCodeGenerator.GetNextGroupCode(GDTAI.Company, GData.GDeclaration.EGroupTypeCode.ENTRYCARD, grp.Code.Value) Then
                grp.CompanyCode.Value = GDTAI.Company.Code.Value
                grp.ExternalRef.Value = catid.Value
                grp.GroupType_Code = MyGdata.GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.ENTRYCARD)
                grp.Label.Value = MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblPackage)
                outbuf = grp.AddNew()
                GGlobal.Trace.Print(TraceLevel.Info, MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.LblCreateProductGroup) & " " & grp.Label.Value & " ==> " & outbuf.ToString)
            Else
                GGlobal.Trace.Print(TraceLevel.Error, GDTAI.Error.message.Message)
                Call RaiseErrorEvent()
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Creates one PERIOD calendar, one period type and its periods for each distinct validity
    ''' period used by the catalogue's merchandize products. Nothing to import counts as success. A
    ''' period whose expansion yields Nothing or an empty list (such as a monthly or yearly series)
    ''' produces no calendar and is skipped without error.
    ''' </summary>
    Private Function ImportValidityCalendar(ByVal Contcat As ContractorCatalogue, ByVal cat As GACDTA.InventoryService.Catalog) As Boolean
        Dim vp As Dictionary(Of String, GACDTA.InventoryService.TimePeriod)
        Dim dayList As List(Of TmpPeriod)
        Dim cal As GData.GCalendar
        Dim idstr As GBString
        Dim pt As GData.GPeriodType

        vp = GetValidityPeriodList(cat)
        If (vp Is Nothing) OrElse (vp.Count = 0) Then Return True

        For Each kvp As KeyValuePair(Of String, GACDTA.InventoryService.TimePeriod) In vp
            dayList = MakeFlexiblePeriods(kvp.Value, cat)
            If dayList IsNot Nothing AndAlso dayList.Count > 0 Then
                cal = New GData.GCalendar
                ' The generated code is written into cal.Code.Value; the calendar must be saved
                ' before the period type and periods, which copy its code, type and company.
                If Not GCodeGenerator.GetNextCalendarCode(GDTAI.Company, cal.Code.Value) Then
                    GGlobal.Trace.Print(TraceLevel.Error, GDTAI.Error.message.Message)
                    Call RaiseErrorEvent()
                    Return False
                End If
                cal.CompanyCode.Value = GDTAI.Company.Code.Value
                cal.CType = GData.GDeclaration.ECalendarType.PERIOD
                ' The catalogue id plus the time-period id make the external reference, which the
                ' period type also reuses below.
                idstr = New GBString(FormatId(New GBString(Contcat.CatalogId), New GBString(kvp.Value.Id)))
                cal.ExternalRef.Value = idstr.Value
                cal.Label.Value = GetLocText(kvp.Value.Name)
                ' An empty localized name falls back to a fixed English label so the calendar is
                ' never saved without one.
                If String.IsNullOrEmpty(cal.Label.Value) Then
                    cal.Label.Value = "Validity Calendar"
                End If
                If Not cal.AddNew() Then
                    GGlobal.Trace.Print(TraceLevel.Error, GDTAI.Error.message.Message)
                    Call RaiseErrorEvent()
                    Return False
                End If
                '
                pt = New GData.GPeriodType
                pt.Calendar_Code.Value = cal.Code.Value
                pt.Calendar_Type = cal.CType
                ' Every calendar gets a period type with the same fixed code and label; periods
                ' are attached to it through PeriodType_Code.
                pt.Code.Value = "GESKI"
                pt.CompanyCode.Value = cal.CompanyCode.Value
                pt.ExternalRef.Value = cal.ExternalRef.Value
                pt.Label.Value = "GESKI"
                If Not pt.AddNew() Then
                    GGlobal.Trace.Print(TraceLevel.Error, GDTAI.Error.message.Message)
                    Call RaiseErrorEvent()
                    Return False
                End If
                ' Each period is stamped with the calendar's keys just before saving; the first
                ' failed save stops the import with False, leaving already saved records in place.
                For Each p As TmpPeriod In dayList
                    p.Calendar_Code.Value = cal.Code.Value
                    p.Calendar_Type = cal.CType
                    p.CompanyCode.Value = cal.CompanyCode.Value
                    p.PeriodType_Code.Value = pt.Code.Value
                    If Not p.AddNew Then
                        GGlobal.Trace.Print(TraceLevel.Error, GDTAI.Error.message.Message)
                        Call RaiseErrorEvent()
                        Return False
                    End If
                Next
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Dispatches on the runtime type of the node. A TimeRange gives one period valid from today to
    ''' the configured end date; And, Or and Not nodes recurse through their referenced ids; daily
    ''' and weekday series expand day by day. Monthly and yearly series only raise a message and,
    ''' like a Nothing node, return Nothing.
    ''' </summary>
    Private Function MakeFlexiblePeriods(ByVal tp As GACDTA.InventoryService.TimePeriod, ByVal Cat As GACDTA.InventoryService.Catalog) As List(Of TmpPeriod)
        Dim dayList As List(Of TmpPeriod)
        Dim tmpP As TmpPeriod
        Dim atn As GACDTA.InventoryService.AndTimePeriodNode
        Dim otn As GACDTA.InventoryService.OrTimePeriodNode
        Dim ntn As GACDTA.InventoryService.NotTimePeriodNode
        Dim tstn As GACDTA.InventoryService.DailyTimePeriodSeries
        Dim twdtn As GACDTA.InventoryService.WeekdayTimePeriodSeries
        Dim tmtn As GACDTA.InventoryService.MonthlyTimePeriodSeries
        Dim tytn As GACDTA.InventoryService.YearlyTimePeriodSeries
        Dim tr As GACDTA.InventoryService.TimeRange

        dayList = Nothing
        If tp Is Nothing Then
            Return dayList
        ElseIf TypeOf tp Is GACDTA.InventoryService.TimeRange Then
            ' Uses the range's own start and end as the period bounds.
            dayList = New List(Of TmpPeriod)
            tr = CType(tp, GACDTA.InventoryService.TimeRange)
            tmpP = New TmpPeriod
            tmpP.ValidFrom = Today()
            tmpP.ValidTo = MyGdata.GD.GDConfig.EndDate.Value
            tmpP.EndDate.Value = tr.End
            tmpP.StartDate.Value = tr.Start
            dayList.Add(tmpP)
        ElseIf TypeOf tp Is GACDTA.InventoryService.AndTimePeriodNode Then
            ' The list created here is replaced by the helper's result, which may be Nothing.
            dayList = New List(Of TmpPeriod)
            atn = CType(tp, GACDTA.InventoryService.AndTimePeriodNode)
            dayList = MakePeriodsFromAndNode(atn, Cat)
        ElseIf TypeOf tp Is GACDTA.InventoryService.OrTimePeriodNode Then
            dayList = New List(Of TmpPeriod)
            otn = CType(tp, GACDTA.InventoryService.OrTimePeriodNode)
            dayList = MakePeriodsFromOrNode(otn, Cat)
        ElseIf TypeOf tp Is GACDTA.InventoryService.NotTimePeriodNode Then
            dayList = New List(Of TmpPeriod)
            ntn = CType(tp, GACDTA.InventoryService.NotTimePeriodNode)
            dayList = MakePeriodsFromNotNode(ntn, Cat)
        ElseIf TypeOf tp Is GACDTA.InventoryService.TimePeriodSeriesBase Then
            If TypeOf tp Is GACDTA.InventoryService.DailyTimePeriodSeries Then
                tstn = CType(tp, GACDTA.InventoryService.DailyTimePeriodSeries)
                ' An empty forbidden-day dictionary tells MakePeriodsFromTimeSeries to keep every
                ' day.
                Dim forbiddenDay As Dictionary(Of DayOfWeek, Boolean)
                forbiddenDay = New Dictionary(Of DayOfWeek, Boolean)
                dayList = MakePeriodsFromTimeSeries(tstn, forbiddenDay)
            ElseIf TypeOf tp Is GACDTA.InventoryService.WeekdayTimePeriodSeries Then
                twdtn = CType(tp, GACDTA.InventoryService.WeekdayTimePeriodSeries)
                Dim forbiddenDay As Dictionary(Of DayOfWeek, Boolean)
                forbiddenDay = GetForbidenDay(twdtn)
                dayList = MakePeriodsFromTimeSeries(twdtn, forbiddenDay)
            ElseIf TypeOf tp Is GACDTA.InventoryService.MonthlyTimePeriodSeries Then
                tmtn = CType(tp, GACDTA.InventoryService.MonthlyTimePeriodSeries)
                RaiseEvent MessageEvent(MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.ErrUnmanagedDataType) & " (" & tmtn.GetType.FullName & ") : " & Me.GetLocText(tmtn.Name))
            ElseIf TypeOf tp Is GACDTA.InventoryService.YearlyTimePeriodSeries Then
                tytn = CType(tp, GACDTA.InventoryService.YearlyTimePeriodSeries)
                RaiseEvent MessageEvent(MMessage.FindMessage(EGDTAImportDomain.EGimporter, GImporter_Text.ErrUnmanagedDataType) & " (" & tytn.GetType.FullName & ") : " & Me.GetLocText(tytn.Name))
            End If
        End If

        Return dayList
    End Function

    ''' <summary>
    ''' Builds the gaps around the periods of the referenced node: from the first period's ValidFrom
    ''' to its start, then between the end of each period and the start of the next, and finally
    ''' from the last period's end to its ValidTo. For example, periods 08:00–12:00 and 14:00–18:00
    ''' on the same day give ValidFrom–08:00, 12:00–14:00 and 18:00–ValidTo. An empty input list
    ''' gives an empty result; the result periods carry no ValidFrom or ValidTo.
    ''' </summary>
    Private Function MakePeriodsFromNotNode(ByVal atn As GACDTA.InventoryService.NotTimePeriodNode, ByVal Cat As GACDTA.InventoryService.Catalog) As List(Of TmpPeriod)
        Dim tpd1 As GACDTA.InventoryService.TimePeriod
        Dim dl1 As List(Of TmpPeriod)
        Dim dl As List(Of TmpPeriod)
        Dim tmpP1 As TmpPeriod

        ' Get the first time period's ID from Dictionary
        tpd1 = GetTimePeriod(Cat, atn.TimePeriodId)
        If tpd1 Is Nothing Then Return Nothing
        dl1 = MakeFlexiblePeriods(tpd1, Cat)
        If dl1 Is Nothing Then Return Nothing
        dl = New List(Of TmpPeriod)
        tmpP1 = Nothing
        ' merge the timesteps
        For Each tp In dl1
            ' First time data
            If dl.Count = 0 Then
                tmpP1 = New TmpPeriod
                ' Only the very first gap starts at ValidFrom; later gaps start at the previous
                ' period's end, set below.
                tmpP1.StartDate.Value = tp.ValidFrom
            End If
            ' Overwrites the provisional end (the previous period's ValidTo) with this period's
            ' start, closing the gap before it.
            tmpP1.EndDate.Value = tp.StartDate.Value
            dl.Add(tmpP1)

            tmpP1 = New TmpPeriod
            tmpP1.StartDate.Value = tp.EndDate.Value
            tmpP1.EndDate.Value = tp.ValidTo
        Next

        ' have to add the last period ?
        If tmpP1 IsNot Nothing Then
            dl.Add(tmpP1)
        End If

        Return dl
    End Function

    ''' <summary>
    ''' Both referenced ids must resolve and expand to a list, otherwise the whole node yields
    ''' Nothing and its calendar is skipped.
    ''' </summary>
    Private Function MakePeriodsFromAndNode(ByVal atn As GACDTA.InventoryService.AndTimePeriodNode, ByVal Cat As GACDTA.InventoryService.Catalog) As List(Of TmpPeriod)
        Dim tpd1 As GACDTA.InventoryService.TimePeriod
        Dim tpd2 As GACDTA.InventoryService.TimePeriod
        Dim dl1 As List(Of TmpPeriod)
        Dim dl2 As List(Of TmpPeriod)

        ' Get the first time period's ID from Dictionary
        tpd1 = GetTimePeriod(Cat, atn.TimePeriod1Id)
        If tpd1 Is Nothing Then Return Nothing
        dl1 = MakeFlexiblePeriods(tpd1, Cat)
        If dl1 Is Nothing Then Return Nothing

        ' Get the second time period's ID from Dictionary
        tpd2 = GetTimePeriod(Cat, atn.TimePeriod2Id)
        If tpd2 Is Nothing Then Return Nothing
        dl2 = MakeFlexiblePeriods(tpd2, Cat)
        If dl2 Is Nothing Then Return Nothing

        ' Merge periods
        Return MergePeriodAnd(dl1, dl2)
    End Function

    ''' <summary>
    ''' Intersects every period of the first list with every period of the second, adding one result
    ''' per overlapping pair. For example, 08:00–12:00 and 10:00–14:00 give 10:00–12:00. Periods
    ''' that only touch (one ends exactly when the other starts) produce nothing, and the result is
    ''' neither sorted nor merged.
    ''' </summary>
    Private Function MergePeriodAnd(ByVal lst As List(Of TmpPeriod), ByVal lst2 As List(Of TmpPeriod)) As List(Of TmpPeriod)
        Dim lstRes As New List(Of TmpPeriod)
        Dim tmpP As TmpPeriod

        For Each tp1 In lst
            For Each tp2 In lst2
                ' No Common part ? 
                If tp1.EndDate.Value <= tp2.StartDate.Value OrElse _
                   tp1.StartDate.Value >= tp2.EndDate.Value Then
                    ' No common part.
                Else
                    ' Common part has been found
                    tmpP = New TmpPeriod
                    ' Takes the later start and, below, the earlier end of the pair, which is the
                    ' overlap.
                    If tp2.StartDate.Value >= tp1.StartDate.Value Then
                        tmpP.StartDate.Value = tp2.StartDate.Value
                    Else
                        tmpP.StartDate.Value = tp1.StartDate.Value
                    End If
                    If tp2.EndDate.Value <= tp1.EndDate.Value Then
                        tmpP.EndDate.Value = tp2.EndDate.Value
                    Else
                        tmpP.EndDate.Value = tp1.EndDate.Value
                    End If
                    lstRes.Add(tmpP)
                End If
            Next
        Next
        Return lstRes
    End Function

    ''' <summary>
    ''' Both referenced ids must resolve and expand to a list, otherwise the whole node yields
    ''' Nothing and its calendar is skipped.
    ''' </summary>
    Private Function MakePeriodsFromOrNode(ByVal atn As GACDTA.InventoryService.OrTimePeriodNode, ByVal Cat As GACDTA.InventoryService.Catalog) As List(Of TmpPeriod)
        Dim tpd1 As GACDTA.InventoryService.TimePeriod
        Dim tpd2 As GACDTA.InventoryService.TimePeriod
        Dim dl1 As List(Of TmpPeriod)
        Dim dl2 As List(Of TmpPeriod)

        ' Get the first time period's ID from Dictionary
        tpd1 = GetTimePeriod(Cat, atn.TimePeriod1Id)
        If tpd1 Is Nothing Then Return Nothing
        dl1 = MakeFlexiblePeriods(tpd1, Cat)
        If dl1 Is Nothing Then Return Nothing

        ' Get the second time period's ID from Dictionary
        tpd2 = GetTimePeriod(Cat, atn.TimePeriod2Id)
        If tpd2 Is Nothing Then Return Nothing
        dl2 = MakeFlexiblePeriods(tpd2, Cat)
        If dl2 Is Nothing Then Return Nothing

        ' Merge periods
        Return MergePeriodOr(dl1, dl2)
    End Function

    ''' <summary>
    ''' Unions two period lists into a sorted list of non-overlapping periods. Starts are used as
    ''' keys of a sorted dictionary, then a single sweep in start order merges any period that
    ''' begins no later than the current end. For example, 08:00–10:00, 09:00–12:00 and 13:00–14:00
    ''' give 08:00–12:00 and 13:00–14:00.
    ''' </summary>
    Private Function MergePeriodOr(ByVal lst As List(Of TmpPeriod), ByVal lst2 As List(Of TmpPeriod)) As List(Of TmpPeriod)
        Dim lstBeg As SortedDictionary(Of DateTime, TmpPeriod)
        Dim lstFinal As List(Of TmpPeriod)
        Dim tmpP As TmpPeriod
        Dim tmpP1 As TmpPeriod

        ' Populate the first dictionary
        lstBeg = New SortedDictionary(Of DateTime, TmpPeriod)
        For Each tp In lst
            tmpP1 = New TmpPeriod
            tmpP1.StartDate.Value = tp.StartDate.Value
            tmpP1.EndDate.Value = tp.EndDate.Value
            ' SortedDictionary.Add throws ArgumentException if two periods of the first list share
            ' a start; only the second list gets the duplicate-start check below.
            lstBeg.Add(tmpP1.StartDate.Value, tmpP1)
        Next

        ' Add LST2 periods in LSTBEG
        For Each tp In lst2
            ' Populates the list. Start day must be unique !
            If lstBeg.ContainsKey(tp.StartDate.Value) Then
                ' On an equal start only the longer end is kept, so the shorter period, which lies
                ' inside it, is absorbed.
                If tp.EndDate.Value > lstBeg.Item(tp.StartDate.Value).EndDate.Value Then
                    lstBeg.Item(tp.StartDate.Value).EndDate.Value = tp.EndDate.Value
                End If
            Else
                tmpP1 = New TmpPeriod
                tmpP1.StartDate.Value = tp.StartDate.Value
                tmpP1.EndDate.Value = tp.EndDate.Value
                lstBeg.Add(tmpP1.StartDate.Value, tmpP1)
            End If
        Next

        ' Final List. 
        ' Compact data if needed
        lstFinal = New List(Of TmpPeriod)
        tmpP = Nothing
        ' Keys come out in ascending start order, which the merge below relies on.
        For Each startdate In lstBeg.Keys
            ' The first key opens the current period; the checks below then neither close nor
            ' extend it.
            If tmpP Is Nothing Then
                tmpP = New TmpPeriod
                tmpP.StartDate.Value = startdate
                tmpP.EndDate.Value = lstBeg.Item(startdate).EndDate.Value
            End If
            ' A strict gap closes the current period; a start equal to the current end joins it,
            ' so touching periods are merged.
            If tmpP.EndDate.Value < startdate Then
                lstFinal.Add(tmpP)
                tmpP = New TmpPeriod
                tmpP.StartDate.Value = startdate
                tmpP.EndDate.Value = lstBeg.Item(startdate).EndDate.Value
            ElseIf tmpP.EndDate.Value < lstBeg.Item(startdate).EndDate.Value Then
                ' Extend endDate
                tmpP.EndDate.Value = lstBeg.Item(startdate).EndDate.Value
            End If
        Next
        ' The last open period is still pending after the loop; it stays Nothing only when both
        ' inputs were empty.
        If tmpP IsNot Nothing Then
            lstFinal.Add(tmpP)
        End If

        Return lstFinal
    End Function

    ''' <summary>
    ''' Returns the weekdays the series excludes: all seven are marked forbidden and each listed
    ''' weekday is removed. If all seven are listed the dictionary ends up empty, which
    ''' MakePeriodsFromTimeSeries also reads as no restriction. Weekdays must not be Nothing, as For
    ''' Each over Nothing throws.
    ''' </summary>
    Private Function GetForbidenDay(ByVal wp As GACDTA.InventoryService.WeekdayTimePeriodSeries) As Dictionary(Of DayOfWeek, Boolean)
        Dim forbiddenDay As New Dictionary(Of System.DayOfWeek, Boolean)

        forbiddenDay.Add(DayOfWeek.Friday, True)
        forbiddenDay.Add(DayOfWeek.Monday, True)
        forbiddenDay.Add(DayOfWeek.Saturday, True)
        forbiddenDay.Add(DayOfWeek.Sunday, True)
        forbiddenDay.Add(DayOfWeek.Thursday, True)
        forbiddenDay.Add(DayOfWeek.Tuesday, True)
        forbiddenDay.Add(DayOfWeek.Wednesday, True)

        For Each week In wp.Weekdays
            ' Maps the service's own weekday enumeration onto System.DayOfWeek one value at a
            ' time; values not matched by a Case leave the dictionary unchanged.
            Select Case week
                Case GACDTA.InventoryService.DayOfWeekEnum.FRIDAY
                    forbiddenDay.Remove(DayOfWeek.Friday)
                Case GACDTA.InventoryService.DayOfWeekEnum.MONDAY
                    forbiddenDay.Remove(DayOfWeek.Monday)
                Case GACDTA.InventoryService.DayOfWeekEnum.SATURDAY
                    forbiddenDay.Remove(DayOfWeek.Saturday)
                Case GACDTA.InventoryService.DayOfWeekEnum.SUNDAY
                    forbiddenDay.Remove(DayOfWeek.Sunday)
                Case GACDTA.InventoryService.DayOfWeekEnum.THURSDAY
                    forbiddenDay.Remove(DayOfWeek.Thursday)
                Case GACDTA.InventoryService.DayOfWeekEnum.TUESDAY
                    forbiddenDay.Remove(DayOfWeek.Tuesday)
                Case GACDTA.InventoryService.DayOfWeekEnum.WEDNESDAY
                    forbiddenDay.Remove(DayOfWeek.Wednesday)
            End Select
        Next
        Return forbiddenDay
    End Function

    ''' <summary>
    ''' Emits one period per allowed day from ValidFrom to ValidTo inclusive, each valid from
    ''' midnight to 23:59:59 of that day and running from the series' StartTime to its EndTime.
    ''' curdate keeps the time part of ValidFrom, so the last day is included only if its time is
    ''' not past ValidTo.
    ''' </summary>
    Private Function MakePeriodsFromTimeSeries(ByVal tp As GACDTA.InventoryService.TimePeriodSeriesBase, ByVal forbidenDay As Dictionary(Of System.DayOfWeek, Boolean)) As List(Of TmpPeriod)
        Dim tmpP As TmpPeriod
        Dim dl As New List(Of TmpPeriod)
        Dim curdate As DateTime
        Dim bounddate As DateTime

        curdate = tp.ValidFrom
        bounddate = tp.ValidTo
        While curdate <= bounddate
            ' A day is kept when nothing is forbidden or its weekday is not among the forbidden
            ' keys.
            If forbidenDay.Count = 0 OrElse Not forbidenDay.ContainsKey(curdate.DayOfWeek) Then
                tmpP = New TmpPeriod
                tmpP.ValidFrom = New Date(curdate.Year, curdate.Month, curdate.Day)
                tmpP.ValidTo = New Date(curdate.Year, curdate.Month, curdate.Day, 23, 59, 59)
                tmpP.EndDate.Value = New Date(curdate.Year, curdate.Month, curdate.Day, tp.EndTime.Hour, tp.EndTime.Minute, tp.EndTime.Second)
                tmpP.StartDate.Value = New Date(curdate.Year, curdate.Month, curdate.Day, tp.StartTime.Hour, tp.StartTime.Minute, tp.StartTime.Second)
                ' A start later than the end means the slot crosses midnight: with 22:00 and 06:00
                ' the end moves to 06:00 of the next day.
                If tmpP.StartDate.Value > tmpP.EndDate.Value Then
                    tmpP.EndDate.Value = tmpP.EndDate.Value.AddDays(1)
                End If
                dl.Add(tmpP)
            End If
            curdate = DateAdd(DateInterval.Day, 1, curdate)
        End While

        Return dl
    End Function

    ''' <summary>
    ''' Collects each distinct IssueValidityPeriodId used by a merchandize product, paired with its
    ''' time period, so that each period yields only one calendar. Returns Nothing when no product
    ''' carries an id, which the caller treats like an empty dictionary. Ids not found in the
    ''' catalogue are left out and looked up again each time they recur.
    ''' </summary>
    Private Function GetValidityPeriodList(ByVal cat As GACDTA.InventoryService.Catalog) As Dictionary(Of String, GACDTA.InventoryService.TimePeriod)
        Dim vp As Dictionary(Of String, GACDTA.InventoryService.TimePeriod)
        Dim mp As GACDTA.InventoryService.MerchandizeProduct
        Dim tp As GACDTA.InventoryService.TimePeriod

        vp = Nothing
        If cat.Products IsNot Nothing AndAlso cat.Products.Length > 0 Then
            For Each prod In cat.Products
                If TypeOf prod Is GACDTA.InventoryService.MerchandizeProduct Then
                    mp = CType(prod, GACDTA.InventoryService.MerchandizeProduct)
                    If Not String.IsNullOrEmpty(mp.IssueValidityPeriodId) Then
                        If vp Is Nothing Then
                            vp = New Dictionary(Of String, GACDTA.InventoryService.TimePeriod)
                        End If
                        If Not vp.ContainsKey(mp.IssueValidityPeriodId) Then
                            tp = GetTimePeriod(cat, mp.IssueValidityPeriodId)
                            If tp IsNot Nothing Then
                                vp.Add(mp.IssueValidityPeriodId, tp)
                            End If
                        Else
                            'Do Nothing 
                            ' The TP is inserted in the previous created list
                        End If
                    End If
                End If
            Next
        End If

        Return vp
    End Function

    ''' <summary>
    ''' Linear search of the catalogue's time periods returning the first one whose Id equals the
    ''' given id; returns Nothing when there is no match or the catalogue has no time periods.
    ''' </summary>
    Private Function GetTimePeriod(ByVal cat As GACDTA.InventoryService.Catalog, ByVal Id As String) As GACDTA.InventoryService.TimePeriod
        Dim result As GACDTA.InventoryService.TimePeriod

        result = Nothing
        If cat.TimePeriods IsNot Nothing AndAlso cat.TimePeriods.Length > 0 Then
            For Each tp In cat.TimePeriods
                If tp.Id = Id Then Return tp
            Next
        End If

        Return result
    End Function

End Class
