''' <summary>
''' The enumerations of the GUI library. Where the callers spell one value under several names,
''' each name stands here and the synonyms share one value.
''' </summary>
Public Class GDeclaration

    ''' <summary>
    ''' The questions GMessageBox.Display asks, each answered Yes or No. The value is the code of
    ''' the question's text in the GUI message domain (EGUIDomain.EDQuestions).
    ''' </summary>
    Public Enum ETypeMessageBox
        ' Deleting the selected item or row.
        EDelete = 0
        EConfirmDelete = 0
        EDeleteMessageBox = 0
        EDeleteRecord = 0
        EDelLine = 0
        EEmpty = 0
        EMBConfirmation = 0
        EMBDelete = 0
        EMessageDelete = 0
        EQuestion = 0
        ETBDelete = 0
        ETMBClassicQuestion = 0
        ETMBConfirmDeletion = 0
        ETMBDelete = 0
        ETMBQuestion = 0
        EBoolQuestion = 0
        ETMBYesNo = 0
        False_m = 0
        MQuest = 0
        Question = 0
        SuppressBatch = 0
        YESNO = 0
        EMBYesOrNo = 0
        EContinue = 0
        EDeleteWarning = 0
        ' Closing a window whose changes were not saved.
        EAllowCancel = 1
        ETValidation = 1
        EuserCancel = 1
        MbYesNo = 1
        Quest = 1
        MsgModification = 1
        eYesNo = 1
        QUESTION_NO = 1
        EConfirmation = 1
        ' Leaving: are you sure?
        EQuestionYesNo = 2
    End Enum

    ''' <summary>
    ''' The common captions of the GUI message domain (EGUIDomain.EDGlobal): the value is the
    ''' message code.
    ''' </summary>
    Public Enum EGGUIDglobalMessages
        EDGMOK = 1
        EAC = 1
        EDGMCancel = 2
        EAN = 2
        EClose = 3
        EGClose = 3
        EGOpen = 4
        EGList = 5
        EcmdPrint = 6
        EGPrint = 6
        EExecute = 7
        EDateApply = 8
        EBegin = 9
        EGPeriodFromBeginDate = 9
        EEnd = 10
        EGPeriodFromEndDate = 10
        ETrueMess = 11
        EFalseMess = 12
        EGGUILLine = 13
        EEdit = 14
        CMD_EDIT = 14
        CNEditData = 14
        EEditCommand = 14
        EGGmdiMDIForm_mnuEdit = 14
        EGGMEdit = 14
        EGGUIDgmModi = 14
        EGMBtEdit = 14
        EGMEdit = 14
        EGUIEdit = 14
        EMGBCmdCriteria = 14
        EAFormatDescription = 14
        EcmdEdit = 14
        EGuideDictModify = 14
        Modify = 14
        EGUICmdEdit = 14
        ' Captions of the library's own dialogs.
        EPeriod = 15
        EToday = 16
        EYesterday = 17
        EThisWeek = 18
        ELastWeek = 19
        EThisMonth = 20
        ELastMonth = 21
        EDelete = 22
        EUsedBy = 23
        EReady = 24
        EVersion = 26
        EChooseItems = 27
    End Enum

    ''' <summary>The status bar's ready state, as GStatusBar.State takes it.</summary>
    Public Enum SBStateErrors
        SBSEReady = 1
    End Enum

    ''' <summary>The message domains of the GUI library in the message database.</summary>
    Public Enum EGUIDomain
        EDGlobal = 1000
        EDQuestions = 1001
        EDMonths = 1002
        EDShortMonths = 1003
        EDDays = 1004
    End Enum
End Class

''' <summary>The months, as GTranslator.GetMonthLabel and GetMonthShortLabel take them.</summary>
Public Enum EGUIMonthLabel
    EMLJanuary = 1
    EMLFebruary
    EMLMars
    EMLApril
    EMLMay
    EMLJune
    EMLJuly
    EMLAugust
    EMLSeptember
    EMLOctober
    EMLNovember
    EMLDecember
End Enum

''' <summary>The days of the week, as GTranslator.GetDayLabel takes them.</summary>
Public Enum EGUIDaylabel
    EDLMonday = 1
    EDLTuesday
    EDLWednesday
    EDLThursday
    EDLFriday
    EDLSaturday
    EDLSunday
End Enum

''' <summary>The status bar's states, as GStatusBar.State takes them.</summary>
Public Class Statusbar
    Public Enum EStateConstant
        EState_Ready = 1
    End Enum
End Class

''' <summary>
''' Calendar kinds (column Type of table Calendar) that the GUI windows list; the values follow
''' GData.GDeclaration.ECalendarType (0 to 3).
''' </summary>
Public Enum ECalendarType
    ETermPayment = 4
End Enum
