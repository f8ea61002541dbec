''' <summary>Values of the main database that the accounting reports name.</summary>
Public Class GAccount

    ''' <summary>Calendar.Type of the calendars that group report periods.</summary>
    Public Enum GACalendarType
        EReportingCalendar = 3
    End Enum

End Class
