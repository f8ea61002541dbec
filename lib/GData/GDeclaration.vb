''' <summary>
''' The enums of the main database's data. Where the callers spell one member under several names,
''' each name is here, synonyms sharing one value. The numbers are the ones stored in the tables.
''' </summary>
Public Module GDeclaration

    ''' <summary>Calendar.Type. 3 is the reporting calendar the sale books list.</summary>
    Public Enum ECalendarType
        PERIOD = 0
        ctValidity = 1
        Price_Category_Calendar = 2
        ETCombined = 3
        ETermPayment = 4
    End Enum

    ''' <summary>The data kinds whose presentation (GDataPresentation) and messages are kept per company.</summary>
    Public Enum EDataType
        Ticket = 1
        Price_Category = 2
        Product_Category = 3
        Consumer_Category = 4
        Period = 5
    End Enum

    ''' <summary>Message numbers of the data kinds' domains.</summary>
    Public Enum EMId
        AddNewOK = 1
        UpdateOK = 2
    End Enum

    ''' <summary>TGroup.GroupType_Code, through GD.GetGroupTypeCode.</summary>
    Public Enum EGroupTypeCode
        EAccount = 0
        EGTTicketAcc = 0
        EGroupAccountCode = 0
        EGroupStatCode = 1
        EFamily = 2
        EGTTicketType = 3
        EGroupTicketType = 3
        EProduct = 4
        PRODUCT = 4
        Price_Group = 5
        ENTRYCARD = 7
    End Enum

    ''' <summary>InfoList.Type of the system lists (GD.GetSystemInfoList).</summary>
    Public Enum EInfoListType
        eUndefined = 0
        EFree = 1
        EProductFamily = 2
        ECustomerContract = 3
        EBankVerification = 4
    End Enum

    ''' <summary>MoreInfo.Type: the kind of value a more-info holds. 3 (binary) is never edited as text.</summary>
    Public Enum EMoreInfoType
        eMIUndefined = -1
        eMIString = 0
        EMIChain = 0
        EMoreInfoTypeMoreInfo = 0
        eMIList = 1
        EMICalendar = 2
        eMIBinary = 3
        Photo = 3
        eMIDate = 4
        eMIDateTime = 5
        eMIInteger = 6
        eMILong = 7
        eMINumeric = 8
        eMIBoolean = 9
        Contact = 10
        Hide = 11
    End Enum

    Public Enum EMoreInfoProcess
        eProcessNone = 0
        Disabled = 1
    End Enum

    Public Enum ELinkTicketType
        Normal = 0
        ELinkTicketTypeChoice = 1
        ELinkTicketTypeOptional = 2
        Automatic = 3
        Induced = 4
    End Enum

    Public Enum EPFType
        G7PF_Ticket = 0
        EPrintingFormatTicket = 0
        G7PF_LinkedTicket = 1
    End Enum

    Public Enum EPriceGroupType
        [Default] = 0
        Time = 1
    End Enum

    ''' <summary>Unit.RefUnit: the reference unit a unit counts in.</summary>
    Public Enum ERefUnit
        None = 0
        hour = 1
        day = 2
        week = 3
        month = 4
        year = 5
        exactUnit = 6
        unknown = 7
    End Enum

    Public Enum ERetrainingType
        Open = 0
        Close = 1
    End Enum

    Public Enum ESaleValidityRule
        ESaleValidityRuleSaleStartValidityDateTime = 0
        ESaleValidityRuleSaleEndValidityDateTime = 1
        Calendar = 2
    End Enum

    ''' <summary>DataPresentation.SortOrder: how the items of a data kind are ordered.</summary>
    Public Enum ESortOrder
        SortKey = 0
        Defined = 1
    End Enum

    Public Enum ETicketPaylaterContractType
        ETicketPaylaterContractNone = 0
    End Enum

    ''' <summary>The price of a ticket: its price group's (automatic, Group as the import names it) or typed at the sale.</summary>
    Public Enum ETicketPriceMode
        ETicketPriceModeAutomatic = 0
        Group = 0
        Variable = 2
    End Enum

    Public Enum ETicketSupportType
        Ticket = 0
        Alone = 1
        Coupon = 2
    End Enum

    Public Enum ETicketType
        Ticket = 0
    End Enum

    Public Enum EValidityDateMode
        NotDetermined = 0
        Duration = 1
        NotUsed = 2
    End Enum

    Public Enum ETransmissionDirection
        Import = 0
        Export = 1
    End Enum

    Public Enum ECashDeskAutomatType
        TicketMachine = 0
        VendingMachine = 1
    End Enum

    Public Enum EAutomatDisplayMode
        Normal = 0
    End Enum

    ''' <summary>The automat display mode as the automat's configuration hands it out (same numbers).</summary>
    Public Enum EAutDisplayMode
        Normal = 0
    End Enum

    Public Enum ECardType
        ECTIDFreeTimeManagementModel = 0
    End Enum

    Public Enum ECurrencyType
        Normal = 0
        Scripted = 1
    End Enum

    ''' <summary>Text and barcode fields of a printing format.</summary>
    Public Enum EFieldDisplayFormat
        MC_none = 0
        ToBeDefined = 0
        DateText
        DateText2
        DateWithYear
        DateMonthYear
        DayOfWeekLong
        DayOfWeekText
        IsoDateLong
        IsoDateTime
        LongDate
        LongDateText
        LongTime12H
        LongTime24H
        MonthDateText
        MonthLong
        MonthText
        MonthYearText
        Time24H
        YearDisplay
        YearText
    End Enum

    Public Enum EFieldStyle
        MC_Normal = 0
    End Enum

    Public Enum EFieldULCase
        MC_NoNe = 0
        NoChange = 0
    End Enum

    Public Enum EOPOSUsage
        MC_none = 0
        eNotUsed = 0
    End Enum

    Public Enum EPictureFormat
        Bitmap = 0
    End Enum

    Public Enum ETextFieldInfoType
        MC_none = 0
    End Enum

    ''' <summary>Ticket data a text field prints.</summary>
    Public Enum ETicketInfoType
        MC_none = 0
        None = 0
        FixedText
        AddProdCode
        AddProdDescription
        MC_DepositBoxId
        MC_DepositBoxNo
        MC_WldtsCode
    End Enum

    ''' <summary>The information a printing format field prints.</summary>
    Public Enum EInfoCode
        MC_none = 0
        None = 0
        Undefined = 0
        FixedText
        Text
        Picture
        Promotion
        MC_Version
        AgentName
        ArticleCode
        Barcode
        CashierCode
        CatArtCode
        CatArtLabel
        CompanyName
        ContainLabel1
        CopyAddress3
        CopyAddress4
        CurrencyAlphaCode
        CurrencySymbol
        Description
        Email
        EndSaleDate
        GroupOfSellableProduct
        MediumDeduction
        MediumTicket
        Name1
        Optid
        PaymentMode
        PreSoldAmount
        Price1
        Price2
        Price3
        Price4
        Price5
        PriceGroup
        ProductStockUnderGoal
        ProductTake
        ReceiptAddress
        ReceiptCompany
        ReceiptZipCity
        Residual
        SaleDate
        ShortLabel
        StartOfValidity
        SubTitle
        Tax
        Title
        VenueCode
        VenuePlace
        WebSite
        extraText5
        extraText6
        extraText7
        extraText8
    End Enum

    ''' <summary>
    ''' The default running dates of an export batch that take an offset, by the numbers of the
    ''' export run's own rules: end date minus, today plus, today minus the offset.
    ''' </summary>
    Public Enum EDefaultRunningDate
        EDRDLastEndOfMonth = 25
        EDRDTomorow = 26
        EDRDLastDaysN = 27
    End Enum

    ''' <summary>
    ''' Message domains: EMDLanguage in GData's own texts (language names); EMDStartDate and
    ''' EMDTraceLevel in the export program's texts (its default running dates and trace levels).
    ''' </summary>
    Public Enum EMessageDomain
        EMDLanguage = 1
        EMDStartDate = 61
        EMDTraceLevel = 62
    End Enum

    ''' <summary>
    ''' Languages, by the same numbers as the automat's own language list (its converters map by
    ''' number); NoLng is the text used when a language has none.
    ''' </summary>
    Public Enum EListLanguage
        NoLng = -1
        fr
        es
        en
        de
        it
        nl
        pt
        da
        aa = 10
        ab
        ae
        af
        ak
        am
        an
        ar
        [as]
        av
        ay
        az
        ba
        be
        bg
        bh
        bi
        bm
        bn
        bo
        br
        bs
        ca
        ce
        ch
        co
        cr
        cs
        cu
        cv
        cy
        dv
        dz
        ee
        el
        eo
        et
        eu
        fa
        ff
        fi
        fj
        fo
        fy
        ga
        gd
        gl
        gn
        gu
        gv
        ha
        he
        hi
        ho
        hr
        ht
        hu
        hy
        hz
        ia
        id
        ie
        ig
        ii
        ik
        io
        [is]
        iu
        ja
        jv
        ka
        kg
        ki
        kj
        kk
        kl
        km
        kn
        ko
        kr
        ks
        ku
        kv
        kw
        ky
        la
        lb
        lg
        li
        ln
        lo
        lt
        lu
        lv
        mg
        mh
        mi
        mk
        ml
        mn
        mo
        mr
        ms
        mt
        my
        na
        nb
        nd
        ne
        ng
        nn
        no
        nr
        nv
        ny
        oc
        oj
        om
        [or]
        os
        pa
        pi
        pl
        ps
        qu
        rm
        rn
        ro
        ru
        rw
        sa
        sc
        sd
        se
        sg
        sh
        si
        sk
        sl
        sm
        sn
        so
        sq
        sr
        ss
        st
        su
        sv
        sw
        ta
        te
        tg
        th
        ti
        tk
        tl
        tn
        [to]
        tr
        ts
        tt
        tw
        ty
        ug
        uk
        ur
        uz
        ve
        vi
        vo
        wa
        wo
        xh
        yi
        yo
        za
        zh
        zu
    End Enum

End Module
