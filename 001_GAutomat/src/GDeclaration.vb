Partial Public Class GDeclaration

    Public Enum EStateSuper
        SST_START = 0   ' Après redémarrage du controleur
        SST_OK = 1   ' On peut vendre
        SST_PAUSE = 2   ' après la demande de l'utilisateur, le superviseur met le superviseur en pause.
        SST_OUT_OF_ORDER = 3   ' on ne peut pas lancer une vente
        SST_STOP = 4   ' en attente d'autorisation
        SST_PAUSE_FORCED = 5   ' en attente d'autorisation
    End Enum


    Public Enum EAutDisplayMode
        EDM_SingleScreen = 0
        EDM_ThreeScreen = 1
        EDM_FourScreen = 2
    End Enum

    ''' <summary>
    ''' Values are sparse. A member added without a value takes the previous value plus 1, so after
    ''' EPSKeyCardStack1_2 = 20 it would be 21. Give each new member an explicit value.
    ''' </summary>
    Public Enum EAutPaperSource
        EPSNone = 0
        EPSPaper = 1
        EPSOnitContactLess = 8
        EPSKeyCardStack1 = 9
        EPSKeyCardStack2 = 10
        EPSPaperStack1 = 12
        EPSPaperStack2 = 13
        EPSPaperStack1_2 = 15
        EPSKeyCardStack1_2 = 20
    End Enum


    ''' <summary>
    ''' Each value equals the number in its trailing comment. From EPTVirtualDTA on there is no
    ''' comment, so keep the explicit values when adding printers.
    ''' </summary>
    Public Enum EAutPrinterType
        EPTNone = 0   ' EAStationPrinterNone,             // 0
        EPTIER512 = 1   ' EAStationPrinterIER512,            // 1
        EPTUBI401 = 2   ' EAStationPrinterUbi401,            // 2
        EPTELTRON = 3   ' EAStationPrinterELTRON,            // 3
        EPTINTERMEC4100 = 4   ' EAStationPrinterINTERMEC4100,        // 4
        EPTSD360 = 5   ' EAStationPrinter360Smart,           // 5
        EPTIER411 = 6   ' EAStationPrinterIER411,            // 6
        EPTINTERMEC3400 = 7   ' EAStationPrinterINTERMEC3400,        // 7
        EPTSD550 = 8   ' EAStationPrinter550Smart,           // 8
        EPTSD360_3 = 9   ' EAStationPrinter360Smart3,          // 9
        EPTSD370_TX_3 = 10   ' EAStationPrinter370SmartTX3,        // 10
        EPTSDDTL = 11   ' EAStationPrinterSDDTL,              // 11
        EPTINTERMECF4 = 12   ' EAStationPrinterINTERMECF4,         // 12
        EPTEvolisSB = 13   ' EAStationPrinterEvolisSB,           // 13 
        EPTEvolisSBT = 14   ' EAStationPrinterEvolisSBT,          // 14
        EPTEpsonTM88 = 15   ' EAStationPrinterEpsonTM88,          // 15
        EPTWinPrinter = 16   ' EAStationPrinterWinPrinter,         // 16
        EPTKeyDuo = 17   ' EAStationPrinterKeyDuo,             // 17 
        EPTBCScanner = 18   ' EAStationPrinterBCScanner,           // 18
        EPTBGenericXML = 19   ' EAStationPrinterGenericXML,         // 19
        EPTINTERMECPF4_USB = 20   ' EAStationPrinterINTERMECF4_USB,      // 20
        EPTCoUnlimited1S = 21   ' EAStationPrinterCOUNlimited1S,       // 21
        EPTCoUnlimited3S = 22   ' EAStationPrinterCOUNlimited3S,       // 22
        EPTVirtualDTA = 23
        EPTCoUnlimitedLeporello = 24
        EPTCOUnlimitedBasicOPOS = 25
        EPTVirtualPrinter = 26
        EPTKeyDetectorGate = 27
    End Enum

    ''' <summary>
    ''' The hex values equal the decimals in the comments, for example &amp;H19 is 25 and &amp;H53
    ''' is 83. ERSReservedOrderLocked is 1000, above every printer code, and UnknownError is -1.
    ''' </summary>
    Public Enum EPrintError As Integer
        UnknownError = -1
        ERSSuccess = &H4   ' EAPrinterSuccess                   //4
        ERSSDExist = &H19   '   EAPrinterKeycardExists               //25
        ERSSDKCFull = &H1C   ' EAPrinterKeycardFull                 //28
        ERSDamagedKeycard = &H1F   ' EAPrinterDamagedMedia                //31
        ERSNotEnoughAutorisation = &H22   ' EAPrinterNotEnoughAuthorization       //34
        ERSBadOrMissingKeycard = &H34   '  EAPrinterBadOrMissingKeycard          //52
        ERSSingleUse = &H3B   ' EAPrinterSingleUse                  //59
        ERSDataCarrierNotAllowed = &H52   ' EAPrinterDataCarrierNotAllowed                 // 82  pas le bon support 
        ERSCodingFailedKeycardTooFarFromAntenna = &H53   ' EAPrinterCodingFailed
        ERSReservedOrderLocked = 1000

    End Enum


    ' quel autoriser ou credit
    Public Enum EWriteTransactionMode
        ''' <summary>
        ''' The implicit values are 0 for EWTM_CreditCard and 1 for EWTM_Cash.
        ''' </summary>
        EWTM_CreditCard
        EWTM_Cash
    End Enum

    Public Enum ETransmissionAutomat
        ''' <summary>
        ''' The implicit values 0, 1 and 2 match the numbers in the comments.
        ''' </summary>
        ECTNone   ' EATransmissionNone,         //0
        ECTModem   ' EATransmissionModem,       //1
        ECTNetwork   ' EATransmissionNetwork,    //2
    End Enum

    ' force a layout
    Enum EContext
        EContextCB   ' only CB attributes needed
        EContextMagn
        EContextReload
        EContextExtension
        EContextPayLater
        ''' <summary>
        ''' GCRMOrder builds reservation price categories with EContextReservation.
        ''' </summary>
        EContextReservation
    End Enum

    Public Enum EGender
        Unknown = 0
        Male = 1
        Female = 2
    End Enum

    ' language supported 
    ' language the customer can choose
    Public Enum ELanguageAutomat
        ''' <summary>
        ''' Members without a value count up from the one before, so fr is 0 through da at 7. Then
        ''' aa restarts at 10, ab is 11 and so on. Inserting a member shifts every later value.
        ''' </summary>
        fr   ' French
        es   ' Spanish
        en   ' English
        de   ' German
        it   ' Italian
        nl   ' Dutch
        pt   ' Portuguese
        da   ' Danish

        aa = 10   ' Afar
        ab   ' Abkhazian
        ae   ' Avestan
        af   ' Afrikaans
        ak   ' Akan
        am   ' Amharic
        an   ' Aragonese
        ar   ' Arabic
        ''' <summary>
        ''' Brackets let keywords such as As, Is, Or and To serve as member names, and the value is
        ''' unchanged.
        ''' </summary>
        [as]    ' Assamese  << ajout GUI 1.3 >>  [as] ajoute () pour permettre l'utilisation d'un mot cle
        av   ' Avaric
        ay   ' Aymara
        az   ' Azerbaijani

        ba   ' Bashkir
        be   ' Belarusian
        bg   ' Bulgarian
        bh   ' Bihari
        bi   ' Bislama
        bm   ' Bambara
        bn   ' Bengali
        bo   ' Tibetan
        br   ' Breton
        bs   ' Bosnian

        ca   ' Catalan
        ce   ' Chechen
        ch   ' Chamorro
        co   ' Corsican
        cr   ' Cree
        cs   ' Czech
        cu   ' Slavonic
        cv   ' Chuvash
        cy   ' Welsh

        dv   ' Divehi
        dz   ' Dzongkha

        ee   ' Ewe

        el   ' Greek
        eo   ' Esperanto
        et   ' Estonian
        eu   ' Basque

        fa   ' Persian
        ff   ' Pulle
        fi   ' Finnish
        fj   ' Fijian
        fo   ' Faroese
        fy   ' Western Frisian

        ga   ' Irish
        gd   ' Scottish
        gl   ' Galician
        gn   ' Guarani
        gu   ' Gujarati
        gv   ' Manx

        ha   ' Hausa
        he   ' Hebrew
        hi   ' Hindi
        ho   ' Hiri Motu
        hr   ' Croatian
        ht   ' Haitian
        hu   ' Hungarian
        hy   ' Armenian
        hz   ' Herero

        ia   ' Interlingua
        id   ' Indonesian
        ie   ' Interlingue
        ig   ' Igbo
        ii   ' Nuosu
        ik   ' Inupiaq
        io   ' Ido
        [is]    ' Icelandic << ajout GUI 1.3 >>
        iu   ' Inuktitut

        ja   ' Japanese
        jv   ' Javanese

        ka   ' Georgian
        kg   ' Kongo
        ki   ' Kikuyu
        kj   ' Kuanyama
        kk   ' Kazakh
        kl   ' Kalaallisut
        km   ' Central Khmer
        kn   ' Kannada
        ko   ' Korean
        kr   ' Kanuri
        ks   ' Kashmiri
        ku   ' Kurdish
        kv   ' Komi
        kw   ' Cornish
        ky   ' Kirghiz

        la   ' Latin
        lb   ' Luxembourgish
        lg   ' Ganda
        li   ' Limburgish
        ln   ' Lingala
        lo   ' Lao
        lt   ' Lithuanian
        lu   ' Luba-Katanga
        lv   ' Latvian

        mg   ' Malagasy
        mh   ' Marshallese
        mi   ' Maori
        mk   ' Macedonian
        ml   ' Malayalam
        mn   ' Mongolian
        mo   ' Moldavian
        mr   ' Marathi
        ms   ' Malay
        mt   ' Maltese
        my   ' Burmese

        na   ' Nauru
        nb   ' Norwegian Bokmål
        nd   ' North Ndebele
        ne   ' Nepali
        ng   ' Ndonga
        nn   ' Norwegian Nynorsk
        no   ' Norwegian
        nr   ' South Ndebele
        nv   ' Navajo
        ny   ' Nyanja

        oc   ' Occitan
        oj   ' Ojibwa
        om   ' Oromo
        [or]   ' Oriya
        os   ' Ossetian

        pa   ' Punjabi
        pi   ' Pali
        pl   ' Polish
        ps   ' Pushto

        qu   ' Quechua

        rm   ' Romansh
        rn   ' Rundi
        ro   ' Romanian
        ru   ' Russian
        rw   ' Kinyarwanda

        sa   ' Sanskrit
        sc   ' Sardinian
        sd   ' Sindhi
        se   ' Northern Sami
        sg   ' Sango
        sh   ' Serbo-Croatian
        si   ' Sinhala
        sk   ' Slovak
        sl   ' Slovenian
        sm   ' Samoan
        sn   ' Shona
        so   ' Somali
        sq   ' Albanian
        sr   ' Serbian
        ss   ' Swati
        st   ' Sotho
        su   ' Sundanese
        sv   ' Swedish
        sw   ' Swahili

        ta   ' Tamil
        te   ' Telugu
        tg   ' Tajik
        th   ' Thai
        ti   ' Tigrinya
        tk   ' Turkmen
        tl   ' Tagalog
        tn   ' Tswana
        [to]   ' Tonga
        tr   ' Turkish
        ts   ' Tsonga
        tt   ' Tatar
        tw   ' Twi
        ty   ' Tahitian

        ug   ' Uighur
        uk   ' Ukrainian
        ur   ' Urdu
        uz   ' Uzbek

        ve   ' Venda
        vi   ' Vietnamese
        vo   ' Volapük

        wa   ' Walloon
        wo   ' Wolof

        xh   ' Xhosa
        yi   ' Yiddish
        yo   ' Yoruba
        za   ' Zhuang
        zh   ' Chinese
        zu   ' Zulu
    End Enum

    ' resultat de la recherche de mag card
    Public Enum ECheckMagCard
        ''' <summary>
        ''' EMC_OK is 0, and the errors follow as 1 to 6 in declaration order.
        ''' </summary>
        EMC_OK = 0
        EMC_ERROR_TEXT
        EMC_INIT_NOT_DONE
        EMC_INVALID_CARD_TYPE
        EMC_NO_VALID_TICKETS
        EMC_ERR_CONTRACT_CUSTOMER
        EMC_ERR_PRICEGROUP
    End Enum

    Public Enum DTAValidateDataCarrierStatus
        OK = 0
        ChipID_not_supported_by_Contractor = 1
        ChipId_not_supported_by_Product = 2
        Valid_Permission_on_same_Pool = 3
        ExceptionHasOccured = 4
    End Enum


    ' used to check the state of the peripherals
    Public Enum EFeederState
        ''' <summary>
        ''' EFS_UNKNOWN is -1, so it never collides with a reported state from 0 to 2.
        ''' </summary>
        EFS_UNKNOWN = -1
        EFS_OK = 0              '  une seule carte en stock
        EFS_EMPTY = 1           '  plus aucune carte disponible
        EFS_NEAR_EMPTY = 2      '  il ne reste que quelques cartes
    End Enum

    Public Enum EReceiptState
        ''' <summary>
        ''' The values 0, 1 and 2 keep the same OK, empty and near-empty meaning as in EFeederState.
        ''' </summary>
        ERS_OK = 0              '  print roll fine
        ERS_EMPTY = 1           '  no more print roll
        ERS_NEAR_EMPTY = 2      '  near empty print roll
    End Enum

    Public Enum EStatePrintTicket
        EprintingNone = 0
        EPrintingInProgress = 1
        EPrintingOK = 2
        EPrintingError = 3             '?? pour le moment je renvoie l'erreur uniquement lorsque c'est la deuxieme carte qui est ko
    End Enum

    Public Enum EReservationNumberType
        ''' <summary>
        ''' Numbering starts at 1, so a variable left at its default 0 holds no named type.
        ''' </summary>
        DTAReservationNumber = 1
        WebShopReservationNumber = 2
    End Enum

    Public Enum EAutCardType
        ''' <summary>
        ''' ECMQ takes 0 implicitly and ECLUB is 3, so 1 and 2 have no name.
        ''' </summary>
        ECMQ
        ECLUB = 3
    End Enum

End Class
