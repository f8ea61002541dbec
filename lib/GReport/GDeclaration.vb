''' <summary>
''' The report library's enums. EReportCriteria, EEgalCriteria, ECriteriaType and EReportType take
''' the values of the accounting program's own GDeclaration, as both are stored in the report
''' models (Report.RType, ReportCriteria.Criteria).
''' </summary>
Public Module GDeclaration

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

    ''' <summary>Report types of the models; ERTCardBook + a card type gives the card books'.</summary>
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
        ERTCardBook = 12
        ERTStartBook = 26
        ERTMIPaymentBook = 28
        ERTVATBook = 29
        ERTSaleCancel = 30
        ERTCrowdsBook = 32
        ERTRecycledKeycardBook = 33
        ERTAnomaliesBook = 34
        ERTCheckTicketNumber = 27
        ERTDTAOrderCheck = 35
        ERTStockStateBook = 40
        ERTModelStockStateBook = 41
        ERTDeskStockStateBook = 42
        ERTSendOnDesk = 43
        ERTPrintedOnDesk = 44
    End Enum

    ''' <summary>The chart a report is drawn as; none for a plain table.</summary>
    Public Enum EGraphicType As Integer
        EGTNone = 0
        EGTBar = 1
        EGTLine = 2
        EGTPie = 3
    End Enum

    ''' <summary>
    ''' What the books group their operations by (Grp1-3): the codes of the grouping lists of the
    ''' accounting program's message domains. The other grouping enums take the same codes.
    ''' </summary>
    Public Enum ESaleBookGrpCriteria As Integer
        ESBGNone = 0
        ESBGUser = 1
        ESBGCashDeskModel = 2
        ESBGCashDesk = 3
        ESBGTicket = 4
        ESBGUnit = 5
        ESBGProductType = 6
        ESBGCustomerType = 7
        ESBGDate = 8
        ESBGValidity = 9
        ESBGPriceGroup = 10
        ESBGStatGroup = 11
        ESBGTicketType = 12
        ESBGTicketAcc = 13
        ESBGContractCustomer = 14
        ESBGShift = 15
        ESBGMonth = 16
        ESBGOperationType = 17
        ESBGVATRate = 18
        ESBGPaymentType = 19
        ESBGHour = 20
        ESBGPaper = 21
        ESBGCardNumber = 22
        ESBGAnomaly = 23
        ESBGSerialNumber = 24
        ESBGFree = 25
        ESBGMoreInfo = 26
        ESBGSample = 27
        ESBGOrder = 28
    End Enum

    ''' <summary>Groupings of the ski book (codes of ESaleBookGrpCriteria).</summary>
    Public Enum ESkiBookGrpCriteria As Integer
        ESKGCustomerType = 7
    End Enum

    ''' <summary>
    ''' Groupings of the anomalies book: its list (message group 85) holds the codes of
    ''' ESaleBookGrpCriteria, but 11, which its window starts on, for the anomaly.
    ''' </summary>
    Public Enum EAnomaliesBookGrpCriteria As Integer
        EABGAnomaly = 11
    End Enum

    ''' <summary>
    ''' Groupings of the recycled keycards book: its list (message group 81) holds the codes of
    ''' ESaleBookGrpCriteria, but 9, which its window starts on, for the day.
    ''' </summary>
    Public Enum ERecycledKeycardGrpCriteria As Integer
        ERKGDate = 9
    End Enum

    ''' <summary>Grouping of the term payments (codes of ESaleBookGrpCriteria).</summary>
    Public Enum EListPayGrpCriteria As Integer
        ELPGContractCustomer = 14
    End Enum

    ''' <summary>How the ticket-number check runs: over the whole numbering, or per cash desk, user or day.</summary>
    Public Enum ECheckTicketNumberGrpCriteria As Integer
        ECTNCheckTicketNumber = 0
        ECTNCashDesk = 3
    End Enum

    ''' <summary>Criteria of the term payments (EReportCriteria codes).</summary>
    Public Enum Critere As Integer
        ECUserCode = EReportCriteria.ERCUser
        ECCashDeskModel = EReportCriteria.ERCCashDeskModel
        ECCashDeskCode = EReportCriteria.ERCCashDesk
        ECTermCode = EReportCriteria.ERCShift
        ECContractCustomer = EReportCriteria.ERCContractCustomer
    End Enum

    ''' <summary>Unit of the crowds book's sample frequency (codes of its list, message domain EUIADCrowdsBookEchantillon).</summary>
    Public Enum ECalendarUnite As Integer
        ECATMinutes = 16
        ECATHours = 17
    End Enum

    ''' <summary>Anomalies that the anomalies book finds in the accounting data (GR.MakeErrorItemList).</summary>
    Public Enum EAnomaly As Integer
        EANTicketNumberGap = 1
        EANTicketNumberTwice = 2
        EANCancelWithoutSale = 3
        EANAmountNotPrice = 4
        EANShiftNotBalanced = 5
    End Enum

End Module
