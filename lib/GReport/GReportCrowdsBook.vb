''' <summary>
''' The crowds book: the tickets sold per sample of time (every Frequency minutes, hours or days
''' from the start of the period), grouped by up to three levels, the samples last.
''' </summary>
Public Class GReportCrowdsBook
    Inherits GReportBook

    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            Return EReportType.ERTCrowdsBook
        End Get
    End Property

    Public Function Make(ByVal Company As GBString, ByVal Users As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, ByVal StartDate As GBDate, ByVal EndDate As GBDate,
                         ByVal PeriodLabel As GBString, ByVal Grp1 As ESaleBookGrpCriteria, ByVal Grp2 As ESaleBookGrpCriteria, ByVal Grp3 As ESaleBookGrpCriteria, ByVal Detail As Boolean,
                         ByVal DetailGroup As Boolean, ByVal StatusBar As GUI.GStatusBar, ByVal Frequency As String, ByVal Unit As String, ByVal StartText As String) As Boolean
        If Not Load("SaleOperation", Company.Value, StartDate, EndDate, StatusBar, GReportSaleBook.SaleWhere) Then Return False
        KeepAll(Users:=Users, PVs:=PVs, CDs:=CDs)
        ' Val reads a leading number and gives 0 for text that has none, so "15" gives 15 while
        ' "0" or "abc" give 1. The sample length can never be zero or negative.
        Dim Every As Double = Math.Max(1, Val(Frequency))
        Dim Length As TimeSpan
        ' Minutes and hours are recognised, and any other unit code, including an unparsable one,
        ' means days.
        Select Case CInt(Val(Unit))
            Case ECalendarUnite.ECATMinutes : Length = TimeSpan.FromMinutes(Every)
            Case ECalendarUnite.ECATHours : Length = TimeSpan.FromHours(Every)
            Case Else : Length = TimeSpan.FromDays(Every)
        End Select
        ' A StartText that parses as a date sets the origin of the samples. Otherwise the samples
        ' start at the period start.
        Dim Origin As Date = If(IsDate(StartText), CDate(StartText), StartDate.Value)
        mRows.Columns.Add("Sample", GetType(String))
        For Each Row As DataRow In mRows.Rows
            ' The operation date is used when present, and the accounting date when it is null.
            Dim At As Date = If(IsDBNull(Row("OperationDate")), CDate(Row("AccountingDate")), CDate(Row("OperationDate")))
            ' Each row falls into the sample where it starts: floor(elapsed / length) whole
            ' lengths from the origin. With origin 08:00 and 15 minutes, 08:37 gives
            ' floor(2.47)=2, so 08:30. A time before the origin, such as 07:50, gives
            ' floor(-0.67)=-1, so 07:45.
            Dim Sample As Date = Origin.AddTicks(CLng(Math.Floor((At - Origin).Ticks / CDbl(Length.Ticks))) * Length.Ticks)
            ' Written as text to the minute. This year-first form sorts in time order as a string.
            Row("Sample") = Sample.ToString("yyyy-MM-dd HH:mm")
        Next
        Dim Grp As New List(Of Integer) From {Grp1, Grp2, Grp3}
        ' The sample is always appended after the three chosen levels, so it is the innermost
        ' group.
        Grp.Add(ESaleBookGrpCriteria.ESBGSample)
        ' Only Quantity is summed, and the detail shows the operation date rather than the day.
        Return Build(Grp.ToArray(), Detail, DetailGroup, {"OperationDate", "Shift", "TicketCode", "TicketLabel"}, {"Quantity"})
    End Function

    Public Function Header(ByVal Company As GData.GCompany, ByVal Users As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, ByVal StartDate As GBDate,
                           ByVal EndDate As GBDate, ByVal PeriodLabel As GBString) As Boolean
        HeaderStart(Company, Nothing, StartDate, EndDate)
        ' The period label is added to the header only when it is set and not empty.
        If PeriodLabel IsNot Nothing AndAlso PeriodLabel.Value <> String.Empty Then mHeader.Add(PeriodLabel.Value)
        HeaderCriteria(EReportCriteria.ERCUser, Users) : HeaderCriteria(EReportCriteria.ERCCashDeskModel, PVs) : HeaderCriteria(EReportCriteria.ERCCashDesk, CDs)
        Return True
    End Function

    Public Function Edit(ByVal Destination As Integer, ByVal Grp1 As ESaleBookGrpCriteria, ByVal Grp2 As ESaleBookGrpCriteria, ByVal Grp3 As ESaleBookGrpCriteria, ByVal Detail As Boolean,
                         ByVal DetailGroup As Boolean, ByVal Title As GBString, ByVal PeriodLabel As GBString, ByVal GType As EGraphicType, ByVal Frequency As String, ByVal Unit As String) As Boolean
        ' The unit word is text 20 plus the unit code, with min, h or d passed alongside. It is
        ' chosen by the same unit tests as Make. For example, Frequency "15" in minutes gives the
        ' sample label, then "15", then the minutes word. This line is added on each call to Edit.
        mHeader.Add(GR.Text(GGReport.EText.ESample) & " : " & Frequency & " " & GR.Text(GGReport.EMessageDomain.EText, 20 + CInt(Val(Unit)), If(Val(Unit) = ECalendarUnite.ECATMinutes, "min", If(Val(Unit) = ECalendarUnite.ECATHours, "h", "d"))))
        Return Show(Title, GType)
    End Function
End Class
