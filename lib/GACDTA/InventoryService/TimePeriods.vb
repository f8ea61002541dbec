Namespace InventoryService

    ''' <summary>
    ''' A time period of a catalogue: a range, a series, or a node combining other periods by id.
    ''' </summary>
    <XmlInclude(GetType(TimeRange)), XmlInclude(GetType(AndTimePeriodNode)), XmlInclude(GetType(OrTimePeriodNode)),
     XmlInclude(GetType(NotTimePeriodNode)), XmlInclude(GetType(TimePeriodSeriesBase)), XmlInclude(GetType(DailyTimePeriodSeries)),
     XmlInclude(GetType(WeekdayTimePeriodSeries)), XmlInclude(GetType(MonthlyTimePeriodSeries)), XmlInclude(GetType(YearlyTimePeriodSeries))>
    Public Class TimePeriod
        ''' <summary>
        ''' The XmlInclude list above lets an element typed as TimePeriod hold any range, node or
        ''' series subtype, told apart by xsi:type.
        ''' </summary>
        Public Property Id As String
        Public Property Name As LocalizedText()
    End Class

    Public Class TimeRange
        Inherits TimePeriod
        Public Property Start As Date
        ''' <summary>
        ''' End is a Visual Basic keyword, hence the brackets. The XML element is still named End.
        ''' </summary>
        Public Property [End] As Date
    End Class

    Public Class AndTimePeriodNode
        Inherits TimePeriod
        ''' <summary>
        ''' A node holds its two operands by Id, not as nested objects. Evaluating it requires
        ''' looking up those periods among the catalogue's other time periods.
        ''' </summary>
        Public Property TimePeriod1Id As String
        Public Property TimePeriod2Id As String
    End Class

    Public Class OrTimePeriodNode
        Inherits TimePeriod
        Public Property TimePeriod1Id As String
        Public Property TimePeriod2Id As String
    End Class

    Public Class NotTimePeriodNode
        Inherits TimePeriod
        ''' <summary>
        ''' The single operand is likewise referenced by Id only.
        ''' </summary>
        Public Property TimePeriodId As String
    End Class

    ''' <summary>
    ''' Every day from ValidFrom to ValidTo, StartTime to EndTime.
    ''' </summary>
    <XmlInclude(GetType(DailyTimePeriodSeries)), XmlInclude(GetType(WeekdayTimePeriodSeries)),
     XmlInclude(GetType(MonthlyTimePeriodSeries)), XmlInclude(GetType(YearlyTimePeriodSeries))>
    Public Class TimePeriodSeriesBase
        Inherits TimePeriod
        Public Property ValidFrom As Date
        Public Property ValidTo As Date
        ''' <summary>
        ''' StartTime and EndTime are full Date values, like ValidFrom and ValidTo.
        ''' </summary>
        Public Property StartTime As Date
        Public Property EndTime As Date
    End Class

    ''' <summary>
    ''' This subtype and the monthly and yearly ones add no members. Only the subtype, carried as
    ''' xsi:type, tells the recurrence apart.
    ''' </summary>
    Public Class DailyTimePeriodSeries
        Inherits TimePeriodSeriesBase
    End Class

    Public Class WeekdayTimePeriodSeries
        Inherits TimePeriodSeriesBase
        ''' <summary>
        ''' Weekdays is an array of DayOfWeekEnum values, serialized as one element per day.
        ''' </summary>
        Public Property Weekdays As DayOfWeekEnum()
    End Class

    Public Class MonthlyTimePeriodSeries
        Inherits TimePeriodSeriesBase
    End Class

    Public Class YearlyTimePeriodSeries
        Inherits TimePeriodSeriesBase
    End Class

End Namespace
