''' <summary>
''' A calendar: its period types (PeriodType rows) and their days (CalendarDay rows) say which
''' period a date falls in (season, opening hours, price periods, validity periods).
''' </summary>
Public Class GCalendar
    Inherits GDataObject

    Public Code As New GBString
    Public CompanyCode As New GBString
    Public [CType] As GDeclaration.ECalendarType
    Public Label As New GBString
    Public ExternalRef As New GBString

    Public Sub New()
        MyBase.New("Calendar", "CompanyCode,Code,Type", "CType=Type")
    End Sub

    Public Shared Function FindByExternalRef(ByVal Ref As GBString) As GGenericCollection(Of GCalendar)
        Return ByExternalRef(Of GCalendar)(Ref)
    End Function

    ''' <summary>The period type of the calendar that a date falls in.</summary>
    Public Function FindPeriodType(ByVal AtDate As GBDate, ByRef PeriodType As GPeriodType) As Boolean
        Return GPeriod.FindPeriodType(CompanyCode.Value, Code.Value, CInt([CType]), AtDate.Value, PeriodType)
    End Function
End Class
