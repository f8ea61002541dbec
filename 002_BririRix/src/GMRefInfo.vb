''' <summary>
''' Fixed catalogue of exportable reference fields, keyed by code as text. Each entry takes its
''' label from message domain 0.
''' </summary>
Friend Class GMRefInfo
    Private RefInfos As New GCollectionGRefInfo

    Public Sub InitRefInfo()
        ' Flag is a bit mask of export types. A field is listed for an export type when all of
        ' that type's bits are set in its Flag. For example, &H2043 And &H40 gives &H40, so the
        ' field is listed for type &H40. &H2043 And &H4 gives 0, so it is not listed for type &H4.
        ' Translatable puts the field in the translation list. The order of these calls does not
        ' matter, because lists are sorted by label.
        AddNewRefInfo(1, 2, &H7FDF, False)      '// Instruction
        AddNewRefInfo(2, 1, &H7FDF, False)      '// StartDate
        AddNewRefInfo(3, 0, &H7FFF, False)      '// EndDate
        AddNewRefInfo(4, 0, &H7FFF, True)
        AddNewRefInfo(5, 0, &H1216, True)       '// FType (MIN,MAX...)
        AddNewRefInfo(6, 2, &H2343, False)      '// TotalPaid
        AddNewRefInfo(7, 4, &H2353, False)      '// Quantity
        AddNewRefInfo(8, 0, &H200, False)       '// Separator
        AddNewRefInfo(9, 0, &H33DF, False)      '// RoundCode (label)
        AddNewRefInfo(10, 0, &H33DF, True)      '// True if Roundcode is not specified
        AddNewRefInfo(11, 0, &H33DF, False)     '// AdjustedRoundCode (label)
        AddNewRefInfo(12, 0, &H2941, True)      '// PriceGroup (Label)
        AddNewRefInfo(13, 0, &H2941, False)     '// PriceListCode
        AddNewRefInfo(14, 0, &H2343, False)     '// TotalReduced
        AddNewRefInfo(15, 0, &H4, False)        '// Actor
        AddNewRefInfo(16, 4, &H2141, False)     '// ArticleMainCode !!!
        AddNewRefInfo(17, 0, &H8, True)         '// ArticleDFMode
        AddNewRefInfo(18, 0, &H2, False)        '// PriceListCode
        AddNewRefInfo(19, 0, &H400, False)      '// Variable
        AddNewRefInfo(20, 0, &H2043, True)      '// Column name or Gtie (Immo ?)
        AddNewRefInfo(21, 0, &H2143, True)      '// Row name or Gtie (Immo ?)
        AddNewRefInfo(22, 0, &H33DF, False)     '// Source RoundCode (Label)
        AddNewRefInfo(23, 0, &H33DF, False)     '// Target RoundCode (Label)
        AddNewRefInfo(24, 0, &H33DF, False)     '// Converted TotalToPay (ARRONDI ?)
        AddNewRefInfo(25, 0, &H33DF, False)     '// Rounded Added (ARRONDI ?)
        AddNewRefInfo(26, 0, &H33DF, False)     '// Round Accorted (ARRONDI ?)
        AddNewRefInfo(27, 0, &H2145, True)      '// Round Type (label)
        AddNewRefInfo(28, 2, &H4, False)        '// LineNum
        AddNewRefInfo(29, 2, &H4, False)        '// NumOrder
        AddNewRefInfo(30, 4, &H4, False)        '// Column index in TP
        AddNewRefInfo(31, 0, &H2141, True)      '// Article number. (Immo ?)
        AddNewRefInfo(32, 0, &H2043, True)      '// Column name (by period ?)
        AddNewRefInfo(33, 1, &H2043, False)     '// Group name or Gtie (Immo ?)
        AddNewRefInfo(34, 4, &H2, False)        '// Action Type
        AddNewRefInfo(35, 0, &H2841, False)     '// Target Printer Code
        AddNewRefInfo(36, 0, &H4400, False)     '// Repeat count (de la groupe ?)
        AddNewRefInfo(37, 0, &H33DF, False)     '// Formatted Quantity
        AddNewRefInfo(38, 0, &H33DF, False)     '// Formatted Discount
        AddNewRefInfo(39, 0, &H33DF, False)     '// Formatted Discounted amount
        AddNewRefInfo(40, 0, &H33DF, False)     '// Formatted RateXXX
        AddNewRefInfo(41, 0, &H33DF, False)     '// Formatted...
        AddNewRefInfo(42, 0, &H33DF, False)     '// Formatted...
        AddNewRefInfo(43, 0, &H33DF, False)     '// Formatted...
        AddNewRefInfo(44, 0, &H33DF, True)      '// Media Code
        AddNewRefInfo(45, 4, &H4, False)        '// NumOrderFirst (Ref. included in groupref where start an exclusive selection)
        AddNewRefInfo(46, 0, &H4400, False)     '// NumLinesInSelection
        AddNewRefInfo(47, 0, &H780, False)      '// Invoice Code
        AddNewRefInfo(48, 4, &H4, False)        '// TotalQuantityOK
        AddNewRefInfo(49, 4, &H4, False)        '// TotalQuantityNOK
        AddNewRefInfo(50, 4, &H4, False)        '// TicketQuantityOK
        AddNewRefInfo(51, 4, &H4, False)        '// TicketQuantityNOK
        AddNewRefInfo(52, 4, &H4, False)        '// TicketQuantityLoss
        AddNewRefInfo(53, 4, &H4, False)        '// TicketQuantityZero
        AddNewRefInfo(54, 4, &H4, False)        '// TicketQuantityException
        AddNewRefInfo(55, 4, &H4, False)        '// TicketQuantityCorrection
        AddNewRefInfo(56, 0, &H4, True)         '// TicketCountLabel
        AddNewRefInfo(57, 0, &H2, True)         '// TicketQuantity symbol
        AddNewRefInfo(58, 0, &H33DF, False)     '// LineDate
        AddNewRefInfo(59, 4, &H4, False)
        AddNewRefInfo(60, 2, &H4, False)
        AddNewRefInfo(61, 2, &H4, False)
        AddNewRefInfo(62, 0, &H2043, False)     '// Sector. Immo ?
        AddNewRefInfo(63, 0, &H2043, False)     '// Activity Immo ?
        AddNewRefInfo(64, 0, &H2043, False)     '// RunningBatch Immo ?
        AddNewRefInfo(65, 2, &H400, False)      '// Article Family code.
        AddNewRefInfo(66, 5, &H400, False)      '// Article Family Label
        AddNewRefInfo(67, 2, &H400, False)      '// Article SubFamily Code
        AddNewRefInfo(68, 0, &H400, False)      '// Article SubFamily Label
        AddNewRefInfo(69, 2, &H400, False)      '// Article,arketing Family Code
        AddNewRefInfo(70, 4, &H4, False)        '// Random number
        AddNewRefInfo(71, 0, &H4400, False)     '// PeriodLabel
        AddNewRefInfo(72, 1, &H800, False)      '// PrevPeriodstartDate
        AddNewRefInfo(73, 2, &H4, False)        '// ParentId
        AddNewRefInfo(74, 2, &H4, False)        '// CardNumOrder
        AddNewRefInfo(75, 0, &H800, False)      '// Account
        AddNewRefInfo(76, 0, &H800, False)      '// Title
        AddNewRefInfo(77, 2, &H33DF, False)     '// StopCode (add in G7).
        AddNewRefInfo(78, 0, &H33DF, True)      '// StopLabel (add in G7).
        AddNewRefInfo(79, 2, &H10, False)       '// LotCode (add in G7).
        AddNewRefInfo(80, 0, &H10, False)       '// LotCodeStart (add in G7).
        AddNewRefInfo(81, 0, &H10, False)       '// LotCodeEnd (add in G7).
        AddNewRefInfo(82, 0, &H10, False)       '// LotPatern (add in G7).
        AddNewRefInfo(83, 0, &H33DF, False)     '// TicketSerial (add in G7).
        AddNewRefInfo(84, 0, &H23DF, True)      '// ActionCode (add in G7). !!!!
        AddNewRefInfo(85, 4, &H2, False)        '// Group Export Return Status (G7)
        AddNewRefInfo(86, 0, &H2801, False)     '// ClientNum
        AddNewRefInfo(87, 0, &H2801, False)     '// CardNum                    
        AddNewRefInfo(88, 4, &H2141, False)     '// Main Article num
        AddNewRefInfo(89, 0, &H2001, False)     '// RunningBatchCode
        AddNewRefInfo(90, 0, &H10, True)        '// case Flag
        AddNewRefInfo(91, 2, &H2077, False)     '// ComplementaryTableEntry (Level 1)
        AddNewRefInfo(92, 2, &H2077, False)     '// ComplementaryTableEntryTurn (Level 2)
        AddNewRefInfo(93, 1, &H2141, False)     '// Article Group num.
        AddNewRefInfo(94, 4, &H2153, False)     '// Zone2
        AddNewRefInfo(95, 0, &H1000, False)     '//  LabelAction
        AddNewRefInfo(96, 0, &H33DF, False)     '// Complementary Table Entry or Turn label
        AddNewRefInfo(97, 0, &H33DF, False)     '// Forma Code
        AddNewRefInfo(98, 4, &H2, False)        '// VA Code
        AddNewRefInfo(99, 0, &H2141, True)      '// PromoCode pour BILLETTERIE
        AddNewRefInfo(100, 0, &H2141, True)     '// PromoQuantity pour BILLETTERIEIE
        AddNewRefInfo(101, 0, &H2141, True)     '// ReturnUrl pour BILLETTERIEIE
        AddNewRefInfo(102, 0, &H2141, True)     '// NextPage pour BILLETTERIEIE
        AddNewRefInfo(103, 2, &H33FF, False)    '// Currency decimals (Added in G7)
        AddNewRefInfo(104, 0, &H2941, True)     '// Card num
        AddNewRefInfo(105, 0, &H37FF, False)    '// package unit label
        AddNewRefInfo(106, 0, &H37DF, False)    '// Code Unit De packaging
        AddNewRefInfo(107, 2, &H37FF, False)    '// Code minimum condtionnement
        AddNewRefInfo(108, 2, &H37FF, False)    '// Code maximum condtionnement
        AddNewRefInfo(109, 0, &H2143, False)    '// Code uniteT
        AddNewRefInfo(110, 4, &H2141, False)    '// Code article parent
        AddNewRefInfo(111, 2, &H2141, False)    '// Code Magasin parent 
        AddNewRefInfo(112, 2, &H2141, False)    '// Code Magasin de l'article
        AddNewRefInfo(113, 0, &H37FF, False)    '// stockLabel unit Mouvement
        AddNewRefInfo(114, 0, &H37DF, False)    '// Code Unit Mouvement
        AddNewRefInfo(115, 0, &H37FF, False)    '// Movement Unit Label
        AddNewRefInfo(116, 2, &H6143, False)    '// Barcode
        AddNewRefInfo(117, 0, &H33DF, False)    '// Rateexchange Label
        AddNewRefInfo(118, 0, &H2145, True)     '// ReversementCode
        AddNewRefInfo(119, 0, &H4, True)        '// OperationNumId
        AddNewRefInfo(120, 2, &H6143, False)    '// coupon Barcode ou année
        AddNewRefInfo(121, 0, &H7783, False)    ' Operation Code
        AddNewRefInfo(122, 0, &H4780, False)    '// CCMCode
        AddNewRefInfo(123, 0, &H4780, False)    '// CCMAccount
        AddNewRefInfo(124, 0, &H4780, False)    '// CCMTitle    
        AddNewRefInfo(125, 2, &H4780, False)    '// CCMCurrencyCode
        AddNewRefInfo(126, 0, &H4780, False)    '// CCMDCValue
        AddNewRefInfo(127, 0, &H4780, False)    '// CCMCreditValue
        AddNewRefInfo(128, 0, &H4780, False)    '// CCMSubtotalValue
        AddNewRefInfo(129, 0, &H4780, False)    '// CCMTotalValue
        AddNewRefInfo(130, 0, &H4780, False)    '// TotalCCMCreditValue
        AddNewRefInfo(131, 0, &H4780, False)    '// totalCCMDCValue
        AddNewRefInfo(132, 0, &H4780, False)    '// TotalCCMSubtotalValue
        AddNewRefInfo(133, 0, &H4780, False)    '// tOTALcCMTotalValue
        AddNewRefInfo(134, 0, &H4780, False)    '// Collective format
        AddNewRefInfo(135, 2, &H4780, False)    '// CollectiveCurrencyCode
        AddNewRefInfo(136, 0, &H33DF, False)    '// Date de placement du ticket 
        AddNewRefInfo(137, 0, &H33DF, False)    '// Date de Creation du ticket
        AddNewRefInfo(138, 0, &H33DF, False)    '// Date de de cpact
        AddNewRefInfo(139, 0, &H33DF, False)    '// Date de de cvente
        AddNewRefInfo(140, 0, &H33DF, False)    '// Date de de DepartureDate
        AddNewRefInfo(141, 0, &H33DF, False)    '// Date de de ArrivalDate
        AddNewRefInfo(142, 1, &H4, False)       '// CurrencyCode
        AddNewRefInfo(143, 4, &H4, False)       '// Marketing Family Code
        AddNewRefInfo(144, 0, &H4, False)       '// ContractorCode Code
        AddNewRefInfo(145, 0, &H4, False)       '// ProducerCode Code
        AddNewRefInfo(146, 0, &H4, False)       '// EditCode Code
        AddNewRefInfo(147, 0, &H4, False)       '// BrandCode Code
        AddNewRefInfo(148, 0, &H33DF, False)    '//  EventActionLabel
        AddNewRefInfo(149, 0, &H33DF, False)    '//  EventRunningDateLabel
        AddNewRefInfo(150, 0, &H780, False)     '// Reversement number
        AddNewRefInfo(151, 0, &H1000, False)    '// Reversement date
        AddNewRefInfo(152, 0, &H4780, False)    '// percentage
        AddNewRefInfo(153, 0, &H77DF, False)    '// Export RunningID
        AddNewRefInfo(154, 0, &H77DF, False)    '// TableInfo RunningId
        AddNewRefInfo(155, 0, &H77DF, False)    '// InvoicTab1 id
        AddNewRefInfo(156, 0, &H77DF, False)    '// Invoicetab2 Id
        AddNewRefInfo(157, 1, &H77DF, False)    '// InvoicTab3 id
        AddNewRefInfo(158, 1, &H77DF, False)    '// InvoicTabInv Id
        AddNewRefInfo(159, 1, &H2143, False)    '// Export Row
        AddNewRefInfo(160, 0, &H2303, False)    '// Operation qty
        AddNewRefInfo(161, 0, &H6343, True)     '// Ticket Code Street  Price 
        AddNewRefInfo(162, 0, &H2101, False)    '// export running batch Code
        AddNewRefInfo(163, 0, &H2941, False)    '// DIxPlan
        AddNewRefInfo(164, 1, &H2901, False)    '// selection Code
        AddNewRefInfo(165, 1, &H2001, False)    '// TableName
        AddNewRefInfo(166, 0, &H2101, False)    '// EventName
        AddNewRefInfo(167, 0, &H2001, False)    '// EventActionLabel
        AddNewRefInfo(168, 0, &H103, False)     '// TotalLine
        AddNewRefInfo(169, 0, &H103, False)     '// PageCode
        AddNewRefInfo(170, 0, &H2157, False)    '// EventDate
        AddNewRefInfo(171, 0, &H2157, False)    '// EventOpDate
        AddNewRefInfo(172, 0, &H2157, False)    '// EventTime
        AddNewRefInfo(173, 1, &H2901, False)    '// Product Code
        AddNewRefInfo(174, 1, &H101, False)     '// Product SubFamily Code
        AddNewRefInfo(175, 1, &H2101, False)    '// Product Family Code
        AddNewRefInfo(176, 0, &H4, True)        '// The line is confirmed else line is unconfirmed
        ' Flag &H0 has no bits set, so this field matches no nonzero export type.
        AddNewRefInfo(177, 3, &H0, True)        '// DataExisting
        AddNewRefInfo(178, 1, &H77DF, False)    '// JcbCode
        AddNewRefInfo(179, 0, &H77FF, False)    '// List Step
        AddNewRefInfo(180, 2, &H4, False)       '// Break Level Num
        AddNewRefInfo(181, 2, &H33DF, False)    '// Break Reference
        AddNewRefInfo(182, 2, &H10, False)      '// Break Value
        AddNewRefInfo(183, 0, &H77DF, False)    '// JcbRunningCode
        AddNewRefInfo(184, 0, &H77DF, False)    '// JcbRunningNumOrder
        AddNewRefInfo(185, 0, &H303, False)     '// Time Code
        AddNewRefInfo(186, 0, &H100, False)     '// DayOfWeek
        AddNewRefInfo(187, 1, &H2141, False)    '// DetailDateCode
        AddNewRefInfo(188, 0, &H4780, True)     '// DetailDateCode
        AddNewRefInfo(189, 0, &H4780, False)    '// Time Slot Actual StartTime
        AddNewRefInfo(190, 0, &H4480, False)    '// Time Slot Actual StartTime Only Hour
        AddNewRefInfo(191, 0, &H4580, False)    '// Time Slot Actual StartTime Only Minute
        AddNewRefInfo(192, 5, &H4480, False)    '// Time Slot Actual StartTime Only Hour Translatable
        AddNewRefInfo(193, 5, &H4780, False)    '// Time Slot Actual StartTime Translatable
        AddNewRefInfo(194, 0, &H1000, False)    '// Time Slot Actual Duration
        AddNewRefInfo(195, 4, &H1000, False)    '// Time Slot Actual Duration Only Hour
        AddNewRefInfo(196, 2, &H1000, False)    '// Time Slot Actual EndTime Only Hour
        AddNewRefInfo(197, 2, &H1000, False)    '// Time Slot Actual EndTime Only Minute
        AddNewRefInfo(198, 0, &H33DF, False)    '// BreakStartDate      
        AddNewRefInfo(199, 0, &H33DF, False)    '// BreakStartDate      
        AddNewRefInfo(200, 0, &H33DF, False)    '// BreakNextStartDate  
        AddNewRefInfo(201, 0, &H33DF, False)    '// BreakPeriodLabel    
        AddNewRefInfo(202, 0, &H33DF, False)    '// BreakPeriodicityCode
        AddNewRefInfo(203, 0, &H33DF, False)    '// BreakStartDateLabel 
        AddNewRefInfo(204, 0, &H33DF, False)    '// BreakNextStartDateLabel
        AddNewRefInfo(205, 0, &H33DF, False)    '// BreakChangeFlagLabel
        AddNewRefInfo(206, 0, &H33DF, False)    '// BreakTicketChangeFlagLabel
        AddNewRefInfo(207, 0, &H33DF, False)    '// BreakYieldLabel
        AddNewRefInfo(208, 0, &H33DF, False)    '// BreakGroupYieldLabel
        AddNewRefInfo(209, 0, &H33DF, False)    '// BreakStepYieldLabel
        AddNewRefInfo(210, 0, &H33DF, False)    '// BreakUnitYieldLabel
        AddNewRefInfo(211, 0, &H33DF, False)    '// BreakValueCCM1
        AddNewRefInfo(212, 0, &H33DF, False)    '// BreakValueCCM2
        AddNewRefInfo(213, 0, &H33DF, True)     '// BreakLegend       
        AddNewRefInfo(214, 0, &H4, False)       '// FromCardRefNumOrder
        AddNewRefInfo(215, 0, &H2000, False)    '//  CrewCode
        AddNewRefInfo(216, 0, &H2000, False)    '//  CrewRoleCode
        AddNewRefInfo(217, 1, &H2141, False)    '//  CrewActorCode
        AddNewRefInfo(218, 0, &H2000, False)    '// ActorCrewCode
        AddNewRefInfo(219, 0, &H2000, False)    '// ActorCrewRoleCode
        AddNewRefInfo(220, 0, &H400, False)     '// BoxLibelle    
        AddNewRefInfo(221, 2, &H4, False)       '//  BoxcolumnIndex
        AddNewRefInfo(222, 2, &H4, False)       '//  BoxRowIndex ou rang
        AddNewRefInfo(223, 1, &H4000, False)    '//  BoxLabel
        AddNewRefInfo(224, 0, &H4000, False)    '//  BoxDateLabel
        AddNewRefInfo(225, 1, &H4, False)       '//  TemporaryOrderNumOrder
        AddNewRefInfo(226, 5, &H4780, False)    '//  StartHour
        AddNewRefInfo(227, 5, &H4780, False)    '//  EndHour
        AddNewRefInfo(228, 0, &H141, False)     '//  Taxcode
        AddNewRefInfo(229, 0, &H2, False)       '//  OkorNok
    End Sub
    Private Sub AddNewRefInfo(ByVal Code As Short, ByVal DataType As Byte, ByVal Flag As Integer, ByVal Translatable As Boolean)
        ' The label is looked up in message domain 0 under the field code, so each code needs a
        ' message there. Flag arrives as Integer but is narrowed with CShort, so values above
        ' &H7FFF would overflow.
        RefInfos.Add(New GRefInfo(CType(Code, ERefInfoCode), CType(DataType, EDataType), CShort(Flag), Translatable, GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDRefInfo, Code)), CInt(Code))
    End Sub
    Public Function Find(ByVal Code As ERefInfoCode, ByRef RefInfo As GRefInfo) As Boolean
        ' Fields are copied into the caller's object instead of returning the shared entry.
        ' RefInfo must not be Nothing. An unknown code returns False and leaves it as passed.
        If RefInfos.ExistItem(CInt(Code).ToString()) Then
            'copy of referted RefInfo to output RefInfo...
            Dim Source As GRefInfo = RefInfos(CInt(Code).ToString())
            With RefInfo
                .Code = Source.Code
                .DataType = Source.DataType
                .Flag = Source.Flag
                .Translatable = Source.Translatable
                .Label = Source.Label
            End With
            Return True
        Else
            Return False
        End If
    End Function
    'day20111026 - G7 - Add IsfixedRefInfo to select only different of refinfo which is not fixed 
    Public Function IsFixedRefInfo(ByVal RefInfoCode As ERefInfoCode) As Boolean
        'day2011106 - G7 - those three first codes to identify refinfo add also
        IsFixedRefInfo = RefInfoCode = ERefInfoCode.ERIFixedDate Or _
                         RefInfoCode = ERefInfoCode.ERIFixedNumber Or _
                         RefInfoCode = ERefInfoCode.ERIFixedText
    End Function

    '//dG2012 - Ajout de la function IsdbRefInfo
    Public Function IsDBRefInfo(ByVal RefInfoCode As ERefInfoCode) As Boolean
        ' Fixed entries are never database fields, so they skip the checks below.
        IsDBRefInfo = Not IsFixedRefInfo(RefInfoCode)
        If IsDBRefInfo Then 'Il ne faut pas appliquer IsDbRefInfo sur les RefInfo fixes
            Select Case RefInfoCode
                ' Instruction codes carry no database value.
                Case _
                        ERefInfoCode.ERISeparator, _
                        ERefInfoCode.ERIStartDate, _
                        ERefInfoCode.ERIEndDate, _
                        ERefInfoCode.ERIStartRunDate, _
                        ERefInfoCode.ERI_Season_Code, _
                        ERefInfoCode.ERINumCounter, _
                        ERefInfoCode.ERI_VersionG7
                    'dG2013 - G7 - 1
                    'Ces refInfo sont uniquement des instructions et ne sont donc pas des
                    'refInfo de base de donnée
                    IsDBRefInfo = False

                ' Run-level values such as season, running batch, running export and main currency
                ' are also not read from the database.
                Case _
                        ERefInfoCode.ERI_Season_Label, _
                        ERefInfoCode.ERI_Season_StartDate, _
                        ERefInfoCode.ERI_Season_EndDate, _
                        ERefInfoCode.ERI_RunningBatch_Code, _
                        ERefInfoCode.ERI_RunningBatch_Label, _
                        ERefInfoCode.ERI_RunningBatch_UserCode, _
                        ERefInfoCode.ERI_RunningExport_Code, _
                        ERefInfoCode.ERI_RunningExport_Label, _
                        ERefInfoCode.ERI_RunningTableExp_Code, _
                        ERefInfoCode.ERI_RunningTableExp_Label, _
                        ERefInfoCode.ERI_MainCurrency_Code, _
                        ERefInfoCode.ERI_MainCurrency_CodeAlpha, _
                        ERefInfoCode.ERI_MainCurrency_Label, _
                        ERefInfoCode.ERI_RunningExportNumOrder, _
                        ERefInfoCode.ERI_RunningTableExpNumOrder
                    'Ces refInfo sont uniquement des instructions et ne sont donc pas des
                    'refInfo de base de donnée
                    IsDBRefInfo = False

                ' These remain database fields, the same result as for any code not listed.
                Case _
                        ERefInfoCode.ERIPriceGroupCode, _
                        ERefInfoCode.ERIVoucher, _
                        ERefInfoCode.ERI_Ticket_Price, _
                        ERefInfoCode.ERI_Ticket_StartValidityDate, _
                        ERefInfoCode.ERI_Ticket_EndValidityDate, _
                        ERefInfoCode.ERIOperationDate

                Case Else

            End Select
        End If

    End Function

    'day 20060911 - insert in alphabétical order
    Public Sub GetListFromTypeExp(ByRef TypeExp As EExportType, ByRef List As GCollectionGRefInfo)
        ' A blank placeholder at position 1 gives InsertRefInfo an item to insert after, even for
        ' the first entry. It is removed once sorting is done. List must be empty on entry;
        ' otherwise Remove(1) drops a real item and the placeholder stays.
        List.Add(New GRefInfo)
        For Each Item_ As GRefInfo In RefInfos
            ' A field is kept only when every bit of TypeExp is set in its Flag. A TypeExp of 0
            ' keeps every field.
            If (Item_.Flag And TypeExp) = TypeExp Then
                ' Clones go into List rather than the catalogue entries themselves.
                InsertRefInfo(Item_.Clone, List)
            End If
        Next Item_

        List.Remove(1)
    End Sub

    'day20150709 - Export universel
    Public Sub GetListForTranslation(ByRef List As GCollectionGRefInfo)
        ' Same placeholder rule as GetListFromTypeExp, so List must start empty.
        List.Add(New GRefInfo)
        For Each Item_ As GRefInfo In RefInfos
            If Item_.Translatable Then
                InsertRefInfo(Item_.Clone, List)
            End If
        Next Item_

        List.Remove(1)

    End Sub

    Private Sub InsertRefInfo(ByRef RefInfo As GRefInfo, ByRef List As GCollectionGRefInfo)
        Dim Cpt As Short
        ' Scans back from the end to the last label that sorts strictly before the new one, and
        ' inserts after it. When no label does, the loop leaves Cpt at 1 and the item goes right
        ' after the placeholder, at the front of the list. Equal labels are skipped over, so ties
        ' end up in reverse order of insertion.
        For Cpt = CShort(List.Count) To 2 Step -1
            ' The comparison follows the Option Compare setting in force for this file.
            If RefInfo.Label > List(Cpt).Label Then Exit For
        Next Cpt
        List.Add(RefInfo, , , Cpt)
    End Sub
End Class
