''' <summary>
''' The device library's enums: printer types, paper sources, requests, field layout values, media
''' kinds. Where the callers name one value in several ways, the names share it.
''' </summary>
Public Module GDeclaration

    ''' <summary>
    ''' Printer types, numbered as the automat's own printer types; the other names are those of
    ''' the printing formats and of older drivers. The contractor's print masks name CO printers
    ''' by model (COX70, CO460): taken as the one-stack and three-stack CO printers the automat is
    ''' set up with, so that the formats the importer makes for them serve those printers.
    ''' </summary>
    Public Enum EPrinterType
        MC_none = 0
        Undefined = 0
        eUndefined = 0
        ePrintPCIQuickLabel = 1
        EPTSD370_TX_3 = 10
        EPTEvolisSB = 13
        USBPrinter = 13
        EPTEvolisSBT = 14
        EPTWinPrinter = 16
        Duo = 17
        EPTKeyDuo = 17
        EPTINTERMECPF4_USB = 20
        EPTCoUnlimited1S = 21
        GIadaquaCOX70 = 21
        EPTCoUnlimited3S = 22
        GIadaquaCO460 = 22
        RTP01 = 22
        EPTCoUnlimitedLeporello = 24
        Ptr_Continuous = 24
        EPTVirtualPrinter = 26
        EPTKeyDetectorGate = 27
    End Enum

    ''' <summary>
    ''' Where a printer takes its medium from; the automat's paper sources have the same values.
    ''' </summary>
    Public Enum EPaperSource
        None = 0
        EPaperSourceNone = 0
        Paper = 1
        Upper = 1
        Lower = 2
        Sheetfeeder = 3
        Manual = 4
        Automatic = 7
        OnitContactLess = 8
        Tractor = 8
        KeyCardStack1 = 9
        KeyCardStack2 = 10
        PaperBack = 11
        PaperStack1 = 12
        PaperStack2 = 13
        KeyCardStack = 14
        PaperStack1And2 = 15
        Both = 15
        KeyCardStack1And2 = 20
        EPaperPath1 = 21
        EPaperPath2 = 22
        EPaperPath1_2 = 23
        EPaperPathCut1 = 24
        EPaperPathCut2 = 25
        EPaperPathCut1_2 = 26
        EPaperPath1_2_Automatic = 27
        EPaperPathCut1_2_Automatic = 28
        Custom1 = 257
    End Enum

    Public Enum ERequestType
        ERequestTicket = 0
    End Enum

    ''' <summary>
    ''' The life of a print or encoding request: queued, sent to the device, done, or an error
    ''' the device reports.
    ''' </summary>
    Public Enum ERequestStatus
        EReqStatusInit = 0
        EReqStatusWaiting = 1
        EReqStatusSent = 2
        EReqStatusChange = 3
        EReqStatusExecInProgress = 4
        EReqStatusExecDone = 5
        EReqStatusPaperOk = 6
        EReqStatusPaperOut = 7
        EReqStatusSDBadFormated = 10
        EReqStatusSDExist = 11
        EReqStatusALPNotFree = 12
        EReqStatusSDKCFull = 13
        EReqStatusAutorisationNotOK = 14
        EReqStatusCannotRead = 15
        EReqStatusCardDamaged = 16
        EReqStatusSDTooFar = 17
        EReqStatusError = 99
    End Enum

    ''' <summary>
    ''' The kinds of print supports: All (and SupportTypeNone, no filter) for every one.
    ''' </summary>
    Public Enum SupportTypeEnum
        SupportTypeNone = 0
        All = 0
        Print = 1
        GetExtTicket = 2
        SupportCashOnTerminal = 3
    End Enum

    ''' <summary>
    ''' How a field's text runs on the ticket.
    ''' </summary>
    Public Enum EFieldWritingDirection
        MC_none = 0
        TopToDown = 0
        Vertical = 1
        Reverse = 2
        DownToTop = 3
    End Enum

    Public Enum EBarCodeFormat
        MC_none = 0
        QRCode = 1
    End Enum

    Public Enum EBarCodeStyle
        MC_none = 0
        Reduced = 1
    End Enum

    ''' <summary>
    ''' The kind of a ticket medium; Tracks is a magnetic/barcode paper ticket, ICC a chip, a
    ''' key card or a swatch glove a contactless medium.
    ''' </summary>
    Public Enum MediaKindEnum
        Paper = 0
        Tracks = 1
        Barcode = 1
        Keycard = 2
        Contactless = 2
        ICC = 3
        SwatchGlove = 4
    End Enum

End Module
