' Declares the integer codes the account reports share: duration and month labels, report kinds,
' report criteria, message domains and calendar kinds, plus a line-break constant. Most enums
' count up implicitly from an explicit start, so a member's value depends on its place in the list
' and on the nearest explicit value above it. Several enums take their values from other enums,
' here or in GData, so one code is known under more than one name. Every calendar-type name ends
' up as 3.
Imports GUIGeski.GUIGlobal.ECMQ
Imports GUIaccount.GDeclaration.ECriteriaType
Module GDeclaration

    ''' <summary>
    ''' Values run from 0 without gaps: the months are 0 to 11, EDLYear 12, EDLSecond 19, EDLMonday
    ''' 20, EDLsMonday 27, EDLsJanuary 34 and EDLSeason 46. Inserting a member moves every later
    ''' value.
    ''' </summary>
    Public Enum EDurationLabel As Integer
        EDLJanuary = 0
        EDLFebruary
        EDLMarch
        EDLApril
        EDLMay
        EDLJune
        EDLJuly
        EDLAugust
        EDLSeptember
        EDLOctober
        EDLNovember
        EDLDecember
        EDLYear
        EDLQuarter
        EDLMonth
        EDLWeek
        EDLDay
        EDLHour
        EDLMinute
        EDLSecond
        EDLMonday
        EDLTuesday
        EDLWednesday
        EDLThursday
        EDLFriday
        EDLSaturday
        EDLSunday
        EDLsMonday
        EDLsTuesday
        EDLsWednesday
        EDLsThursday
        EDLsFriday
        EDLsSaturday
        EDLsSunday
        EDLsJanuary
        EDLsFebruary
        EDLsMarch
        EDLsApril
        EDLsMay
        EDLsJune
        EDLsJuly
        EDLsAugust
        EDLsSeptember
        EDLsOctober
        EDLsNovember
        EDLsDecember
        EDLSeason
    End Enum
    ''' <summary>
    ''' After ERTSaleBook the members count up by one, so ERTTempoDoublon is 11 and ERTCardBook is
    ''' 12.
    ''' </summary>
    Public Enum EReportType As Integer
        ERTSaleBook = 0
        ERTListPayment
        ERTTermBook
        ERTTermPayment
        ERTCancelBook
        ERTFreeBook
        ERTMoreInfoBook
        ERTRefUnitBook
        ERTSkiBook
        ERTStockControlBook
        ERTTempoBook
        ERTTempoDoublon
        ERTCardBook
        ''' <summary>
        ''' The explicit 12 repeats ERTCardBook's implicit value, so both names are the same code
        ''' and a comparison or Select Case cannot tell them apart. Values 14, 17, 21 to 23 and 31
        ''' have no name here.
        ''' </summary>
        ERTCardBookCmq = 12
        ERTCardBookPrivate = 13
        ERTCardBookClub = 15
        ERTCardBookAction = 16
        ERTCardBookLib = 18
        ERTCardBookPrivi = 19
        ERTBookHobbies = 20
        ERTCardBookFidel = 24
        ERTCardBookJag = 25
        ERTStartBook = 26
        ERTCheckTicketNumber = 27
        ERTMIPaymentBook = 28
        ERTVATBook = 29
        ERTSaleCancel = 30
        ERTCrowdsBook = 32
        ERTRecycledKeycardBook = 33
        ERTAnomaliesBook = 34
        ERTDTAOrderCheck = 35
    End Enum
    Public Enum EReportCriteria As Integer
        ERCCompany = 0
        ERCUser
        ERCCashDeskModel
        ERCCashDesk
        ERCTicket
        ERCGRPTicketType
        ERCGRPTicketAcc
        ERCPaymentType
        ERCContractCustomer
        ERCFree
        ''' <summary>
        ''' Each explicit value restarts the count. This leaves 10, 22 and 31 unnamed, and the
        ''' members after a reset count on from it, so ERCTicketPrice is 17, ERCAmount 29 and
        ''' ERCExternalref 44.
        ''' </summary>
        ERCMoreInfo = 11
        ERCPriceGroup
        ERCFreeInfo1
        ERCFreeInfo2
        ERCUnit
        ERCAMPM
        ERCTicketPrice
        ERCPaper
        ERCShift
        ERCCardCompany
        ERCCardNumber
        ERCOperationType = 23
        ERCVATRate
        ERCValidityDate
        ERCPaymentMoreInfo
        ERCRecycledDate
        ERCSerialNumber
        ERCAmount
        ERCTicketNumber
        ERCContractCustomerType = 32
        ERCContractType
        ERCContract
        ERCStatGroup
        ERCVoucher
        ERCSaleDeposit
        ERCMoreInfoPerDate
        ERCProductType
        ERCCustomerType
        ERCValidity
        ECRAnomalieCode
        ERCSupervisorCode
        ERCExternalref
    End Enum
    Public Enum EEgalCriteria As Integer
        EEgal = 0
        ENoEgal
    End Enum
    Public Enum ECriteriaType As Integer
        ECTGeneral = 0
        ECTStatistic
    End Enum
    Public Enum EChooseItem As Integer
        ETitle = 0
        EUTitle
        ELAdjust
        ELInitial
    End Enum

    ''' <summary>
    ''' Counts from 0 with no gaps, so EUIADAnomaliesBookGrpCriteria is 85 and
    ''' EUIADCashStateIncident 89. Adding or removing a member shifts every later value, including
    ''' EMessageLib.ELError.
    ''' </summary>
    Public Enum EUIAccountDomain As Integer
        EUIADUIAccount = 0
        EUIADAccount
        EUIADConnect
        EUIADConfig
        EUIADLoading
        EUIADDurationLabel
        EUIADDateLoading
        EUIADSaleBook
        EUIADSaleBookGrpCriteria
        EUIADListPayment
        EUIADListPaymentGrpCriteria
        EUIADGMGUIAccount
        EUIADGUIREport
        EUIADSaleBookList
        EUIADNewModel
        EUIADReportCriteria
        EUIADChooseItem
        EUIADTermBookList
        EUIADListPaymentList
        EUIADTermBook
        EUIADTermBookGrpCriteria
        EUIADEgalCriteria
        EUIADtermPayment
        EUIADTermPaymentList
        EUIADCancelBook
        EUIADCancelBookList
        EUIADfrmCriteria
        EUIADFreeBook
        EUIADFreeBookList
        EUIADMoreInfoBook
        EUIADMoreInfoBookGrpCriteria
        EUIADMoreInfoBookList
        EUIADRefUnitBook
        EUIADRefUnitBookGrpCriteria
        EUIADRefUnitBookList
        EUIADRefUnit
        EUIADFreeBookGrpCriteria
        EUIADCancelBookGrpCriteria
        EUIADSkiBook
        EUIADSkiBookGrpCriteria
        EUIADSkiBookList
        EUIADSki
        EUIADTermPaymentGrpCriteria
        EUIADStockStateBook
        EUIADStockControlBook
        EUIADStockControlBookGrpCriteria
        EUIADValueTitle
        EUIADStockControlBookList
        EUIADTempoBook
        EUIADTempoBookGrpCriteria
        EUIADTempoBookList
        EUIADCardBook
        EUIADCardBookGrpCriteria
        EUIADCardBookList
        EUIADStartBook
        EUIADStartCashList
        EUIADUpdateMoreInfo
        EUIADCheckTicketNumber
        EUIADCheckTicketNumberGrpCriteria
        EUIADMIPaymentBook
        EUIADMIPaymentBookGrpCriteria
        EUIADMIPaymentBookList
        EUIADModelStockStateBook
        EUIADDeskStockStateBook
        EUIADSendOnDeskBook
        EUIADPrintedOnDeskBook
        EUIADVATBook
        EUIADVATBookGrpCriteria
        EUIADVATBookList
        EUIADfrmPeriod
        EUIADSaleCancelList
        EUIADSaleCancel
        EUIADfrmGraphic
        EUIADGraph
        EUIADCrowdsBookGrpCriteria
        EUIADCrowdsBook
        EUIADCrowdsBookList
        EUIADCrowdsBookEchantillon
        EUIADEditing
        EUIADEditingGrpCriteria
        EUIAdRecycledKeycardBook
        EUIADRecycledKeycardCriteria
        EUIADRecycledKeycardBookList
        EUIADAnomaliesBookList
        EUIADAnomaliesBook
        EUIADAnomaliesBookGrpCriteria
        EUIADGGlobal
        EUIADDTAOrder
        EUIADCertificationList
        EUIADCashStateIncident
    End Enum

    ''' <summary>The months as the calendar control numbers them, from 1.</summary>
    Public Enum EMonth As Integer
        ''' <summary>
        ''' Starts at 1, so each value is one more than the matching EDurationLabel month. For
        ''' example EMMay is 5 while EDLMay is 4.
        ''' </summary>
        EMJanuary = 1
        EMFebruary
        EMMars
        EMApril
        EMMay
        EMJune
        EMJuly
        EMAugust
        EMSeptember
        EMOctober
        EMNovember
        EMDecember
    End Enum
    ' The names below are the ones single windows give to a text, a message group or a value;
    ' each takes the value it stands for.
    Public Enum EReportsNumMessage As Integer
        EReportRefUnit = 0
    End Enum

    ''' <summary>
    ''' The two-character carriage-return and line-feed pair.
    ''' </summary>
    Public Const EOL As String = vbCrLf

    Public Enum EMessageLib As Integer
        ''' <summary>
        ''' Takes 85 from its position in EUIAccountDomain, so it moves whenever that enum is
        ''' reordered.
        ''' </summary>
        ELError = EUIAccountDomain.EUIADAnomaliesBookGrpCriteria
        ' The contract types: GData's message group 60 (GGlobal.GetContractTypeLabels).
        EIContractType = 60
    End Enum

    Public Enum EMessageCode As Integer
        EEntry = 1
        EExit = 2
    End Enum

    ''' <summary>Criterion codes as frmCriteria tests them: the EReportCriteria values.</summary>
    Public Enum ECriteria As Integer
        ''' <summary>
        ''' These are aliases: EAmount is 29, ETicketPrice 17, EInvoiceEntries 37 and
        ''' EPrestationInvoice 23.
        ''' </summary>
        EAmount = EReportCriteria.ERCAmount
        ETicketPrice = EReportCriteria.ERCTicketPrice
        ''' <summary>
        ''' Maps to ERCValidityDate (25), not ERCValidity (41).
        ''' </summary>
        EValidity = EReportCriteria.ERCValidityDate
        EInvoiceEntries = EReportCriteria.ERCSaleDeposit
        EPrestationInvoice = EReportCriteria.ERCOperationType
    End Enum

    Public Enum EDefaultRefUnit As Integer
        ''' <summary>
        ''' The value is copied from GData's ERefUnit.day when this project compiles, so a change
        ''' there only shows up after a rebuild.
        ''' </summary>
        EDRUIndividual = GData.GDeclaration.ERefUnit.day
    End Enum

    Public Enum EDefaultRefBookGRP As Integer
        EDBGCustomer = 0
    End Enum

    ''' <summary>Calendar.Type of the report calendars (3, as mdiSaleBook writes it).</summary>
    Public Enum ECalendarType As Integer
        ''' <summary>
        ''' All six names share 3, so these names cannot separate calendar kinds, and a value of 3
        ''' matches whichever name is tested.
        ''' </summary>
        ECTPeriod = 3
        ECTFiscalModel = 3
        ECTRef = 3
        ECTFinancial = 3
        ECTDaySaturneHoliday = 3
        ETCMoreInfo = 3
    End Enum

    ''' <summary>
    ''' Holds only a nested enum, so GCSCalendar.ECalendarType.ECTFinancial can be written as a
    ''' qualified name and resolves to 3.
    ''' </summary>
    Public Class GCSCalendar
        Public Enum ECalendarType As Integer
            ''' <summary>
            ''' The GDeclaration qualifier is needed because, inside this class, the bare name
            ''' ECalendarType means the nested enum being declared.
            ''' </summary>
            ECTFinancial = GDeclaration.ECalendarType.ECTFinancial
        End Enum
    End Class

    ''' <summary>
    ''' Forwards a single name of the shared calendar code, which is 3.
    ''' </summary>
    Public Enum ETypeCalendar As Integer
        ETCMoreInfo = ECalendarType.ETCMoreInfo
    End Enum

    ''' <summary>
    ''' Like ETypeCalendar, this re-exposes one name of the value 3 under a different enum name.
    ''' </summary>
    Public Enum CalendarType As Integer
        ECTDaySaturneHoliday = ECalendarType.ECTDaySaturneHoliday
    End Enum

    ''' <summary>Columns of the model lists: code and label.</summary>
    Public Enum eCol As Integer
        ELast = 2
    End Enum
End Module
