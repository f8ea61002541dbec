' Declares the shared enumerations of the export engine: message domains, trace and summary texts,
' sort, date, data type, comparison and export type codes, and the reference-information codes
' that column definitions choose from. Most members are numbered by their position, so their
' numbers depend on declaration order. EComparison and EExportType use distinct powers of two
' instead. The trailing message and data-type enumerations reuse numbers from EGGEXPDomain and
' EDataType under other names. In this document, GExport traces at ETLExport under the ObjectNames
' domain, and GFileExp uses EFileType, EEncodingMode and ETraceLevel.
#Region "BririRix"
Public Class GDeclaration
    '-- Definitions for Export

    Public Enum EGGEXPDomain
        ''' <summary>
        ''' RefInfo to RefCriteria take 0 to 3 by position; inserting a member before the explicit
        ''' values below can make two members share a number.
        ''' </summary>
        EGGEXPDRefInfo
        EGGEXPDGMLine
        EGGEXPDGMColExp
        EGGEXPDRefCriteria
        ''' <summary>
        ''' The explicit values here swap two neighbours, with frmTranslation at 5 and Comparison at
        ''' 4; Operation then takes 6, so the implicit count resumes from 6.
        ''' </summary>
        EGGEXPDfrmTranslation = 5
        EGGEXPDComparison = 4
        EGGEXPDOperation = 6
        ''' <summary>
        ''' Counting on from Operation gives GMLimit 7, GMBatch 8, GMTableExp 9 and so on, up to
        ''' TraceLevel at 57.
        ''' </summary>
        EGGEXPDGMLimit
        EGGEXPDGMBatch
        EGGEXPDGMTableExp
        EGGEXPDfrmLine
        ''' <summary>
        ''' Value 11; GFileExp records its write errors under this domain.
        ''' </summary>
        EGGEXPDGFileExp
        EGGEXPDfrmBatchList
        EGGEXPDGMExport
        EGGEXPDTypeExp
        EGGEXPDfrmBatch
        EGGEXPDfrmExportList
        EGGEXPDfrmTableExpList
        EGGEXPDfrmLineList
        EGGEXPDfrmTranslationList
        EGGEXPDfrmLimitList
        EGGEXPDfrmExport
        EGGEXPDfrmTableExp
        EGGEXPDfrmColExp
        EGGEXPDfrmLimit
        EGGEXPDfrmValue
        EGGEXPDfrmWorking
        EGGEXPDFileType
        EGGEXPDfrmDates
        EGGEXPDfrmFileExp
        EGGEXPDSort
        EGGEXPDSaleOperationType
        ''' <summary>
        ''' Value 32; GExport.Trace looks up the word for an export here, using
        ''' EObjectName.EONExport as the message number.
        ''' </summary>
        EGGEXPDObjectNames
        EGGEXPDTrace
        EGGEXPDSummary
        EGGEXPDGMLimitCriteria
        EGGEXPDGMTranslation
        EGGEXPDSpecialTranslation
        EGGEXPDDataType
        EGGEXPDfrmRefInfoList
        EGGEXPDReportTranslation
        EGGEXPDReportLine
        EGGEXPDfrmLimitCriteria
        EGGEXPDBooleanValue
        EGGEXPDGMNumCounter
        EGGEXPDWorkingDate
        EGGEXPDfrmNumCounterList
        EGGEXPDfrmNumCounter
        EGGEXPDRefInfoComment
        EGGEXPDLateFunction
        EGGEXPDEarlyFunction
        EGGEXPDBatchTreeList
        EGGEXPDDefaultRunningDates
        EGGEXPDSystemLimit
        EGGEXPDRunGlobalErrMsg
        EGGEXPDHeadLineType
        EGGEXPDGlobalMessage
        EGGEXPDTraceLevel
    End Enum

    ''' <summary>
    ''' ESUnsorted is an alias of ESNone, so both are 0 and no test can tell them apart.
    ''' </summary>
    Public Enum ESort
        ESNone
        ESAsc
        ESDesc
        ESUnsorted = ESNone
    End Enum

    ''' <summary>
    ''' Numbered 0 to 9 by position; EWDNone is 0, which is also the value of an unset field of this
    ''' type.
    ''' </summary>
    Public Enum EWorkingDate
        EWDNone
        EWDAccountingDate
        EWDInvoiceValidationDate
        EWDInvoicePaymentDate
        EWDOperationDate
        EWDInsertDate
        EWDUpdateDate
        EWDInvoiceDate
        EWDEncashDate
        EWDStartValidityDate
    End Enum

    ''' <summary>
    ''' Starts at 1, so 0 belongs to no member.
    ''' </summary>
    Public Enum ESystemLimit
        ESLStartRunningDate = 1
        ESLEndRunningDate = 2
    End Enum

    ''' <summary>
    ''' Explicit codes run from 1, with 3 and 4 left out, so the values are not contiguous.
    ''' </summary>
    Public Enum EDefaultRunningDate
        EDRDLastEndDatePlusOne = 1
        EDRDToday = 2
        EDRDStartMonth = 5
        EDRDEndMonth = 6
        EDRDStartLastMonth = 7
        EDRDEndLastMonth = 8
        EDRDStartSeason = 9
        EDRDEndSeason = 10
        ''' <summary>
        ''' The weekday entries run from Monday to Sunday, Previous at 11 to 17 and Next at 18 to
        ''' 24; for example, EDRDNextFriday is 22 = 18 + 4.
        ''' </summary>
        EDRDPreviousMonday = 11
        EDRDPreviousTuesday = 12
        EDRDPreviousWednesday = 13
        EDRDPreviousThursday = 14
        EDRDPreviousFriday = 15
        EDRDPreviousSaturday = 16
        EDRDPreviousSunday = 17
        EDRDNextMonday = 18
        EDRDNextTuesday = 19
        EDRDNextWednesday = 20
        EDRDNextThursday = 21
        EDRDNextFriday = 22
        EDRDNextSaturday = 23
        EDRDNextSunday = 24
        ''' <summary>
        ''' The three Offset entries take 25 to 27, after the weekday groups.
        ''' </summary>
        EDRDEndDateMinusOffset = 25
        EDRDTodayPlusOffset = 26
        EDRDTodayMinusOffset = 27
        ''' <summary>The names a new batch's defaults are given under (GBatch).</summary>
        EDRDLastEndDate = EDRDLastEndDatePlusOne
        EDRDCurrentDate = EDRDToday
    End Enum

    Public Enum EEarlyFunction
        EEFNone
        EEFMinus
    End Enum

    ''' <summary>
    ''' Numbered by position from 0 (ETMArchiveCreating) to 17 (ETMBalancingTableExp); appending
    ''' keeps the existing numbers, while inserting shifts every later one.
    ''' </summary>
    Public Enum ETraceMessage
        ETMArchiveCreating
        ETMStartWork
        ETMFindPrevious
        ETMCopyPrevious
        ETMCopyFile
        ETMEndWork
        ETMConsultingDB
        ETMCreatingWorkTable
        ETMInsertingData
        ETMInsertions
        ETMError
        ETMWarning
        ETMClass
        ETMMethod
        ETMDescription
        ETMCode
        ETMSortingTableExp
        ETMBalancingTableExp
    End Enum

    ''' <summary>
    ''' Numbered by position from 0 (ESMResultTitle) to 12 (ESMDRunDuration).
    ''' </summary>
    Public Enum ESummaryMessage
        ESMResultTitle
        ESMRunMode
        ESMAutomatic
        ESMManual
        ESMUser
        ESMStartDate
        ESMEndDate
        ESMStartRun
        ESMEndRun
        ESMResult
        ESMSuccess
        ESMFail
        ESMDRunDuration
    End Enum

    ''' <summary>
    ''' GFileExp.Init stores a trace level limit only when given EFTTrace; batch and summary files
    ''' keep the limit they already had.
    ''' </summary>
    Public Enum EFileType
        EFTBatch
        EFTTrace
        EFTSummary
    End Enum

    Public Enum ERunGlobalErrMsg
        ERGEMFieldNotValid
        ERGEMLimitNotUsed
        ERGEMSDCustomerTypeNotFound
        ERGEMSDValidityNotFound
    End Enum

    ''' <summary>
    ''' The order matters: GFileExp.TraceLine drops a line whose level is above the file's maximum.
    ''' A maximum of ETLTableExp (3) keeps Batch, Export and TableExp lines (1 to 3) and drops
    ''' ETLLine (4). ETLNone lines (0) pass under any maximum.
    ''' </summary>
    Public Enum ETraceLevel
        ETLNone
        ETLBatch
        ETLExport
        ETLTableExp
        ETLLine
    End Enum

    ''' <summary>
    ''' EmptyType below is an alias of EHLTNone, so both are 0.
    ''' </summary>
    Public Enum EHeadLineType
        EHLTNone
        EHLTRefInfoLabel
        EHLTColExpComment
        EmptyType = EHLTNone
    End Enum

    Public Enum ELateFunction
        ELFNone
        ELFSign
        ELFAbs
        ELFMinus
    End Enum

    Public Enum EGlobalMessage
        EGMComment
    End Enum

    ''' <summary>
    ''' Text 0, number 1, date 2, sign 3, amount 4 and boolean 5; the aliases add no new values, and
    ''' the data-type enumerations at the end of the class map onto these same numbers.
    ''' </summary>
    Public Enum EDataType
        EDTText
        EDTNum
        EDTDate
        EDTSign
        EDTAmount
        EDTBoolean
        ''' <summary>The names GRefInfo.IsNumeric tests, for a number and an amount (a date is no number).</summary>
        ITDate = EDTAmount
        ITInteger = EDTNum
    End Enum

    ''' <summary>
    ''' Each operator is a separate bit (1, 2, 4, 8, 16, 32), so values can be tested with And and
    ''' combined with Or; for example, ECDiff Or ECEgal gives 3.
    ''' </summary>
    Public Enum EComparison
        ECDiff = 1
        ECEgal = 2
        ECGreater = 4
        ECLower = 8
        ECGreaterEgal = 16
        ECLowerEgal = 32
        ''' <summary>
        ''' EC_Equal is the same bit as ECEgal (2).
        ''' </summary>
        EC_Equal = ECEgal
    End Enum

    ''' <summary>
    ''' EBVNo is 0 and EBVYes is 1.
    ''' </summary>
    Public Enum EBooleanValue
        EBVNo
        EBVYes
    End Enum

    ''' <summary>
    ''' Message numbers for object names within the ObjectNames domain (32), from batch at 0 to num
    ''' counter at 7; EMessageCommon.ESLine reuses EONLine (3).
    ''' </summary>
    Public Enum EObjectName
        EONBatch
        EONExport
        EONTableExp
        EONLine
        EONColExp
        EONLimit
        EONTranslation
        EONNumCounter
    End Enum

    ''' <summary>
    ''' EONone is 0; group, sum, count, min and max take 1 to 5.
    ''' </summary>
    Public Enum EOperation
        EONone
        EOGroup
        EOSum
        EOCount
        EOMin
        EOMax
    End Enum

    ''' <summary>
    ''' Every type after EETNone is a distinct power of two from 1 to 16384, so a set of types fits
    ''' in one integer and a single type is tested with And. For example, EETSale Or EETInvoice = 5,
    ''' and 5 And EETPayment = 0.
    ''' </summary>
    Public Enum EExportType
        EETNone = 0
        EETSale = 1
        EETPayment = 2
        EETInvoice = 4
        EETContractCustomer = 8
        EETInvoicePayment = 16
        EETFilePath = 32
        EEVoucher = 64
        EEClient = 128
        EEClientSale = 256
        EEClientPayment = 512
        EEClientBadgeHisto = 1024
        EEFreeTimeTickets = 2048
        EETPaymentOrder = 4096
        EETSaleCTNum = 8192
        EETMileHisto = 16384
        ''' <summary>
        ''' The names frmTableExp offers working dates under: each stands for the types whose query
        ''' filters on the same dates.
        ''' </summary>
        EExportSalary = EETSale
        ''' <summary>
        ''' Each alias takes the bit of an earlier member and adds no new number, so a comparison
        ''' against an alias equals a comparison against that member.
        ''' </summary>
        EExportDisplacement = EEVoucher
        EExportHealthCard = EEClientSale
        EExportHealthCard_DREAL_INVOICE = EETPayment
        EExportHealthCard_CMU = EEClientPayment
        EExportHealthCard_PREVALIDATION = EETSaleCTNum
        EExportFasifacFactures = EETInvoice
        EExportFasifacPaiements = EETContractCustomer
        EExportQualac = EEClient
        EExportFasifacAvoir = EEClientBadgeHisto
        EExportFasifacPaiementsFactures = EETInvoicePayment
        EExportSalaryJournal = EETPaymentOrder
        EExportDisplacementJournal = EETMileHisto
    End Enum

    ''' <summary>
    ''' ANSI is 0 and is the value GFileExp starts with; GetEncoding there maps ANSI, and any
    ''' unlisted value, to Encoding.Default.
    ''' </summary>
    Public Enum EEncodingMode
        ANSI '//Fichier Ansi
        UTF8       '/Fichier UTF8
        Unicode    '/Fichier Unicode
    End Enum


    ''' <summary>
    ''' Codes are numbered by position from ERINone (0). The file-type headings group the entries
    ''' but do not restart the count, so each member's number is its place in the whole list, and
    ''' inserting one shifts every later code.
    ''' </summary>
    Public Enum ERefInfoCode
        '-- File Type Batch
        ERINone
        ERIFixedDate
        ERIFixedNumber
        ERIFixedText
        ERISeparator
        ERI_PaymentType_Code
        ERIAccountingDate
        ERIAmount
        ERI_Client_PaymentID
        ERI_CC_TaxID
        ERI_CC_Code
        ERI_CC_Name
        ERI_Ticket_UsageCode
        ERI_Ticket_Label
        ERIAccountingDayNumber
        ERI_I_Code
        '-- File Type Trace
        ERITaxAmount = 16
        ERI_CC_Type
        ERI_PaymentType_Label
        ERI_BH_CardSystemCode
        ERICashDeskModel_Code
        ERICashDesk_Code
        ERI_CC_Address1
        ERI_CC_Address2
        ERI_CC_Address3
        ERI_CC_PostCode
        ERI_CC_Country
        ERITicketAccGroup_Code
        ERI_I_InvoiceDate
        ERI_I_PaymentDate
        ERI_I_AmountHT
        ERITaxRate
        ERIUserCode
        ERIPositionNumber
        ERI_PO_Difference
        ERI_Ticket_FullCode
        ERI_BH_ContractType
        ERI_CC_Town
        ERI_CC_TelephonNumber
        ERI_CC_FaxNumber
        ERI_CC_Mail
        ERI_CC_Comment
        ERI_CC_Contract_Code
        ERI_CC_Nationality
        ERI_CC_DateOfPayment
        ERI_I_InvoiceAmount
        ERI_BH_ContractCode
        ERI_Client_Address4
        ERI_I_TermPayDetailAmount
        ERI_I_SalePayDetailAmount
        ERI_I_PartialPayment
        ERI_I_ExtraDiscount
        ERI_I_DetailAmount
        '-- File Type Invoicing
        ERI_ID_TaxAmount
        ERI_ID_AmountHT
        ERI_ID_Amount
        ERI_ID_TaxRate
        ERI_PO_CurrencyCode
        ERI_CC_BillingPeriod
        ERI_SPD_Amount
        ERI_SPD_OperationDate
        ERI_ID_OperationDate
        ERI_Currency_Code
        ERI_Currency_CodeAlpha
        ERI_Currency_Label
        ERI_BH_DeliveryDate
        ERI_BH_Valid
        ERI_BH_CauseDate
        ERI_BH_CauseListCode
        ERI_BH_EndValidityDate
        '-- File Type Trace
        ERI_I_TaxAmount
        ERI_BH_NumBadge
        ERI_Ticket_MaxUnit
        '-- File Type Invoicing
        ERI_ID_AccountingDate
        ERI_SPD_AccountingDate
        '-- File Type Trace
        ERI_Contract_Code
        ERI_Contract_Label
        ERI_CC_UpdateDate
        ERI_CC_DefaultPayment
        ERI_IP_PaymentDate
        ERI_IP_Code
        ERI_IP_Comment
        '-- FileType Invoicing
        ERI_IP_ExternalRef
        ERI_CC_DateOfPaymentType
        '-- All FileType
        ERICompanyCode
        '-- File Type Trace
        ERI_PO_AmountWithDiff
        ERI_Ticket_SD_CustomerType
        ERI_Ticket_SD_Validity
        '-- New Invoicing
        ERIAmountHT
        '-- New Trace
        ERINumControlTicket
        '-- New Trace
        ERI_IP_Lettering
        '-- Add INVOICING
        ERIStartDate
        ERIEndDate
        ERIQuantity
        ERISecondAmount
        ERI_PORD_Comment
        '-- Add INVOICING
        ERI_CC_IBAN_Num
        ERI_CC_IBAN_Label
        ERI_PO_CurrencyAmount
        '-- ADD DeclarationSheet
        ERIProductType
        ERICustomerType
        ERIUnit
        ERIDuration '-- par le nombre de jour de validité
        '-- New Summary
        ERIStartRunDate
        '-- New Trace
        ERIPriceGroupCode
        ERI_Season_Code
        ERI_Season_Label
        ERI_Season_StartDate
        ERI_Season_EndDate
        ERIVoucher
        ERI_Ticket_Price
        ERI_Ticket_StartValidityDate
        ERI_Ticket_EndValidityDate
        ERI_RunningBatch_Code
        ERI_RunningBatch_Label
        ERI_RunningBatch_UserCode
        '-- add 1.2.4.15
        ERIOperationDate
        '-- add 1.2.4.16
        ERINumCounter
        '-- add 1.2.5.14
        ERITicketTypeGroup_Code
        ERIInvoicingGroup_Code
        '-- add 1.2.5.24 
        ERIOperationDateDay
        '-- add 1.2.5.29
        ERI_Client_Code
        ERI_Client_Name
        ERI_Client_Surname
        ERI_Client_Sex
        ERI_Client_BirthDate
        ERI_Client_Address1
        ERI_Client_Address2
        ERI_Client_Address3
        ERI_Client_PostCode
        ERI_Client_Town
        ERI_Client_TelephonNumber
        ERI_Client_FaxNumber
        ERI_Client_Mail
        ERI_Client_Comment
        ERI_Client_InsertDate
        '-- add 1.2.5.31
        ERI_CC_BAddress1
        ERI_CC_BAddress2
        ERI_CC_BAddress3
        ERI_CC_BPostCode
        ERI_CC_BTown
        ERI_CC_BCountry
        '-- add 1.3.0.5
        ERI_ID_Quantity
        '-- add 1.3.0.8
        ERI_ID_UnitPrice
        ERI_ID_Voucher
        ERI_SPD_Voucher
        '-- add 1.3.0.19
        ERI_ID_Label
        ERI_SPD_Label
        '-- add 1.3.0.22
        ERI_CC_ContactName
        ERI_CC_ContactSurname
        '-- add 1.3.0.24
        ERI_Client_Ref
        '-- add 1.3.0.26
        ERI_PORD_Code
        '-- add 1.3.1.5
        ERI_Client_Type
        ERI_RunningExport_Code
        ERI_RunningExport_Label
        ERI_RunningTableExp_Code
        ERI_RunningTableExp_Label
        ERI_RunningTableExp_LineNum
        ERI_RunningExport_LineNum
        ERI_InternalRef
        ERI_CashState_InternalRef
        ERI_OperationType
        ERI_MainInternalRef
        ERI_Ticket_ShortCode
        ERI_Ticket_MinUnit
        ERI_Ticket_DiscountRate
        ERI_Order_Code
        ERI_Ticket_NumFirstTicket
        ERI_MoreInfo_Code
        ERI_MoreInfo_Info
        ERI_MainCurrency_Code
        ERI_MainCurrency_CodeAlpha
        ERI_MainCurrency_Label
        ERI_Ticket_Usage
        ERI_MoreInfo_NumOrder
        ERI_MoreInfo_Quantity
        ERI_I_Lettering
        ERISign
        ERI_RunningBatch_LineNum
        ERI_VersionG7
        ERI_I_CreationDate
        ERI_CC_InsertDate
        ERI_IP_InsertDate
        ERI_RunningExportNumOrder
        ERI_RunningTableExpNumOrder
        ERITransactionCode
        ERI_Client_SaleID
        ERI_NbRefUnit
        ERI_Client_Country
        ERI_Client_Mobile
        ERI_Client_Family_Ref
        ERI_Client_Family_Code
        ERI_Client_Family_Chef
        ERI_Client_Mailing
        ERI_PORD_ExternalRef
        ERI_PORD_Amount
        ERI_PORD_EncashDate
        ERI_PORD_InsertDate
        ERI_CC_ExternRef
        ERI_CC_ContactJob
        ERI_CC_BContactName
        ERI_CC_BTelephonNumber
        ERI_CC_BFaxNumber
        ERI_CC_BMail
        ERI_CC_IBAN_BankName
        ERI_CC_IBAN_BankBIC
        ERI_CC_IBAN_BankAddress1
        ERI_CC_IBAN_BankAddress2
        ERI_CC_IBAN_BankPostCode
        ERI_CC_IBAN_BankTown
        ERI_CC_IBAN_BankCountry
        ERI_CC_ActivityCode
        ERI_CC_LegalStatus
        ERI_CC_Contract_Type
        ERI_ID_Reference
        ERI_Ticket_NumControl
        ERI_Ticket_CTNUM
        ERI_NbTicketRefUnit
        ERI_Ticket_UPID
        ERI_Ticket_CTNUM_LuhnKey
        ERI_BH_NumBadge_LuhnKey
        ERI_I_StartDate
        ERI_I_EndDate
        ERI_MH_Quantity
        ERI_MH_LinkedCard
        ERI_I_DetailLine
        ERI_Client_CommercialMailing
        ERI_Client_ThirdPartMailing
        ERI_Sale_ExternalRef
        ERI_Payment_ExternalRef
        ''' <summary>Tested by GColExp.Translate; no catalogue entry carries it.</summary>
        ERICTrgFunctionalCode
    End Enum

    ''' <summary>
    ''' ERCNone is -1, which leaves 0 for ERCPaymentType; every value is explicit, so the order of
    ''' the list does not affect the numbers.
    ''' </summary>
    Public Enum ERefCriteria
        ERCNone = -1
        ERCPaymentType = 0
        ERCCashDesk = 1
        ERCCashDeskModel = 2
        ERCUser = 3
        ERCContractCustomerCode = 4
        ERCContractCustomerType = 5
        ERCTicket = 6
        ERCTicketAcc = 7
        ERCContractType = 8
        ERCSaleOperationType = 9
        ERCCCOrderEntry = 10
        ERCTicketType = 11
        ERCInvoicingGroup = 12
        ERCClientType = 13
        ERCPriceGroup = 14
        ERCIPPType = 15
        ERCTicketPrice = 16
        ERCEndValidityDate = 17
        ERCIPCode = 18
        ERCMoreInfoCode = 19
        ERCMoreInfoValue = 20
        ERCClientCardType = 21
        ERCBadgeHistoValid = 22
        ERCILettering = 23
        ERCSaleDeposit = 24
        ERCClientExternalRef = 25
        ERCClientCard = 26
        ERCFamilyCode = 27
        ERCStartValidityDate = 28
        ERCLoyaltyContract = 29
        ERCVoucher = 30
        ERCIDVoucher = 31
        ERCIPVoucher = 32
    End Enum

    ''' <summary>
    ''' Numbered 0 to 5 by position.
    ''' </summary>
    Public Enum EAccSystem
        ESTComm
        ESTBed
        ESTSignP
        ESTSignN
        ESTSepVal
        ESTDefaultValue
    End Enum

    '-- Message domains and column data types as the classes name them, in the numbers above.

    Public Enum EMessage
        ''' <summary>
        ''' Each member takes its number from EGGEXPDomain (3, 4 and 32), so passing it where a
        ''' domain is expected selects the same message group.
        ''' </summary>
        ERefCriteriaMsg = EGGEXPDomain.EGGEXPDRefCriteria
        EComparisonMsg = EGGEXPDomain.EGGEXPDComparison
        EObjectMsg = EGGEXPDomain.EGGEXPDObjectNames
        ''' <summary>The "new" text of the definition forms (frmExport's ENew).</summary>
        EMCode = 11
    End Enum

    ''' <summary>
    ''' Value 14, the TypeExp domain.
    ''' </summary>
    Public Enum EMessages
        EMExportType = EGGEXPDomain.EGGEXPDTypeExp
    End Enum

    ''' <summary>
    ''' Also 14, the TypeExp domain.
    ''' </summary>
    Public Enum EDomain
        EDTableExp = EGGEXPDomain.EGGEXPDTypeExp
    End Enum

    Public Enum EMessageType
        ''' <summary>
        ''' Value 0, the RefInfo domain.
        ''' </summary>
        EMTTable = EGGEXPDomain.EGGEXPDRefInfo
    End Enum

    Public Enum EEMsg
        ''' <summary>
        ''' Value 0, the RefInfo domain.
        ''' </summary>
        EEMRefInfo_unknown = EGGEXPDomain.EGGEXPDRefInfo
    End Enum

    ''' <summary>
    ''' The values are 0, 1, 6, 30, 32, 41, 49 and 50, copied from the matching domains;
    ''' EMCOperation is 6 because Operation is set explicitly there.
    ''' </summary>
    Public Enum EMessageCategory
        EMCRefInfo = EGGEXPDomain.EGGEXPDRefInfo
        EMCGGError = EGGEXPDomain.EGGEXPDGMLine
        EMCOperation = EGGEXPDomain.EGGEXPDOperation
        EMCESort = EGGEXPDomain.EGGEXPDSort
        EMCCommon = EGGEXPDomain.EGGEXPDObjectNames
        EMCReports = EGGEXPDomain.EGGEXPDReportLine
        EMCLateFunction = EGGEXPDomain.EGGEXPDLateFunction
        EMCEarlyFunction = EGGEXPDomain.EGGEXPDEarlyFunction
    End Enum

    Public Enum EMessageCommon
        ''' <summary>
        ''' Value 3, the number of EONLine.
        ''' </summary>
        ESLine = EObjectName.EONLine
    End Enum

    ''' <summary>Texts of the start-up failures, shown before the message database is open.</summary>
    Public Enum EInitMessages
        ''' <summary>
        ''' EIM_Message is 0 and EIM_DB is 1.
        ''' </summary>
        EIM_Message
        EIM_DB
    End Enum

    ''' <summary>Translation lists of frmTranslation: sign (+/-) and yes/no values.</summary>
    Public Enum ERefCType
        ''' <summary>
        ''' The two members take 3 and 5 from EDataType.
        ''' </summary>
        ETypeBoolean = EDataType.EDTSign
        ETypeDeclaration = EDataType.EDTBoolean
    End Enum

    ''' <summary>
    ''' Same numbers as EDataType: text 0, number 1, date 2, amount 4 and boolean 5; sign (3) has no
    ''' entry here.
    ''' </summary>
    Public Enum ERefInfoDataType
        EString = EDataType.EDTText
        EInteger = EDataType.EDTNum
        EDate = EDataType.EDTDate
        EDouble = EDataType.EDTAmount
        EBool = EDataType.EDTBoolean
    End Enum

    ''' <summary>
    ''' Same five numbers again, so converting between these enumerations and EDataType keeps the
    ''' value.
    ''' </summary>
    Public Enum ERIDataType
        ERIString = EDataType.EDTText
        ERINumber = EDataType.EDTNum
        ERIDate = EDataType.EDTDate
        ERIMoney = EDataType.EDTAmount
        ERIBoolean = EDataType.EDTBoolean
    End Enum

    ''' <summary>
    ''' Only four entries; boolean (5) and sign (3) have none.
    ''' </summary>
    Public Enum ERefInfoType
        ERIT_TEXT = EDataType.EDTText
        ERIT_LONG = EDataType.EDTNum
        ERIT_DATE = EDataType.EDTDate
        ERIT_DOUBLE = EDataType.EDTAmount
    End Enum

End Class
#End Region
