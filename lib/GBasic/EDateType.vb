''' <summary>
''' Type of a calendar (Calendar.Type).
''' </summary>
Public Enum EDateType
    ''' <summary>The days the resort is run; the books list these calendars (Type=3).</summary>
    EDTLExploitationDate = 3
End Enum
