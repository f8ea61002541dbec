''' <summary>
''' Domains of the message database that hold the labels of the user's lists.
''' </summary>
Public Enum EDBUSERLabel
    ''' <summary>The list of translations of the export program (its domain of that list's texts).</summary>
    EUTranslation = 19
End Enum
