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
        SuppressBatch = 0
        YESNO = 0
        EMBYesOrNo = 0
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
        EDGMCancel = 2
        EClose = 3
        EGOpen = 4
        EGList = 5
        EcmdPrint = 6
        EExecute = 7
        EDateApply = 8
        EBegin = 9
        EEnd = 10
        ETrueMess = 11
        EFalseMess = 12
        EGGUILLine = 13
        EEdit = 14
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

''' <summary>
''' Calendar kinds (column Type of table Calendar) that the GUI windows list; the values follow
''' GData.GDeclaration.ECalendarType (0 to 3).
''' </summary>
Public Enum ECalendarType
    ETermPayment = 4
End Enum
