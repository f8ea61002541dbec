''' <summary>
''' A period type of a calendar (high season, week-end, opening hours, ...): the CalendarDay rows
''' that name it give its days and hours.
''' </summary>
Public Class GPeriodType
    Inherits GDataObject

    Public Code As New GBString
    Public CompanyCode As New GBString
    Public Calendar_Code As New GBString
    Public Calendar_Type As GDeclaration.ECalendarType
    Public Label As New GBString
    Public ExternalRef As New GBString

    Public Sub New()
        MyBase.New("PeriodType", "CompanyCode,Calendar_Code,Calendar_Type,Code")
    End Sub

    Public Shared Function FindByExternalRef(ByVal Ref As GBString) As GGenericCollection(Of GPeriodType)
        Return ByExternalRef(Of GPeriodType)(Ref)
    End Function
End Class
