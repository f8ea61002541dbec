''' <summary>
''' Enums of the accounting library. A class, not a module, so that a caller importing both
''' GAccount and GSale reads ECashStateStatus unqualified as GSale's.
''' </summary>
Public Class GDeclaration

    ''' <summary>Flags of an accounting cash state's Status, as in GSale.</summary>
    Public Enum ECashStateStatus
        EVSCashValidate = GSale.GDeclaration.ECashStateStatus.EVSCashValidate
    End Enum

    ''' <summary>Kind of a ValidationJournal row.</summary>
    Public Enum ERowType
        RowValidation = 1
    End Enum

    Public Enum EValidationJournalType
        EMonthValidation = 2
        ESeasonValidation = 3
    End Enum

End Class
