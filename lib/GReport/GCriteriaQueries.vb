''' <summary>The queries behind the report criteria: the calendar types (Calendar.Type) they read.</summary>
Public Class GCriteriaQueries

    ''' <summary>Calendar types of the books (ECART: the crowds book's sampling calendars).</summary>
    Public Enum ECalendarType As Integer
        ECART = 5
    End Enum

End Class
