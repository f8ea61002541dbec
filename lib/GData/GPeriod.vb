''' <summary>
''' A period of a calendar: from StartDate to EndDate (both included) the calendar is in period type
''' PeriodType_Code. A date outside every period of a calendar is in none of its period types.
''' </summary>
Public Class GPeriod
    Inherits GDataObject

    Public CompanyCode As New GBString
    Public Calendar_Code As New GBString
    Public Calendar_Type As GDeclaration.ECalendarType
    Public PeriodType_Code As New GBString
    Public StartDate As New GBDate
    Public EndDate As New GBDate

    Public Sub New()
        MyBase.New("Period", "CompanyCode,Calendar_Code,Calendar_Type,StartDate")
    End Sub

    ''' <summary>The period type of a calendar that a date falls in (its period holding the date); its key only when the type has no row of its own.</summary>
    Friend Shared Function FindPeriodType(ByVal CompanyCode As String, ByVal CalendarCode As String, ByVal CalendarType As Integer, ByVal AtDate As Date, ByRef PeriodType As GPeriodType) As Boolean
        Dim Code As Object = GDB.Scalar("SELECT PeriodType_Code FROM Period WHERE CompanyCode=? AND Calendar_Code=? AND Calendar_Type=? AND StartDate<=? AND EndDate>=? ORDER BY StartDate DESC",
                                        CompanyCode, CalendarCode, CalendarType, AtDate, AtDate)
        If Code Is Nothing Then
            GD.SetError("GPeriod", "FindPeriodType", "No period of calendar " & CalendarCode & " holds " & AtDate.ToString())
            Return False
        End If
        If PeriodType Is Nothing Then PeriodType = New GPeriodType
        If Not PeriodType.LoadKey(CompanyCode, CalendarCode, CalendarType, CStr(Code)) Then
            PeriodType.CompanyCode.Value = CompanyCode
            PeriodType.Calendar_Code.Value = CalendarCode
            PeriodType.Calendar_Type = CType(CalendarType, GDeclaration.ECalendarType)
            PeriodType.Code.Value = CStr(Code)
        End If
        Return True
    End Function
End Class
