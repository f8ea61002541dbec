''' <summary>
''' The recycled keycards book: the keycards given back in the period (the cancels of their
''' deposit), with their serial numbers (their more-infos), grouped by up to three levels.
''' </summary>
Public Class GReportRecycledKeycard
    Inherits GReportBook

    ''' <summary>The codes of its grouping list (ERecycledKeycardGrpCriteria): the level each gives.</summary>
    Private Shared ReadOnly Groupings As New Dictionary(Of Integer, ESaleBookGrpCriteria) From {
        {ESaleBookGrpCriteria.ESBGUser, ESaleBookGrpCriteria.ESBGUser}, {ESaleBookGrpCriteria.ESBGCashDeskModel, ESaleBookGrpCriteria.ESBGCashDeskModel},
        {ESaleBookGrpCriteria.ESBGCashDesk, ESaleBookGrpCriteria.ESBGCashDesk}, {ERecycledKeycardGrpCriteria.ERKGDate, ESaleBookGrpCriteria.ESBGDate},
        {ESaleBookGrpCriteria.ESBGShift, ESaleBookGrpCriteria.ESBGShift}, {ESaleBookGrpCriteria.ESBGSerialNumber, ESaleBookGrpCriteria.ESBGSerialNumber}}

    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            Return EReportType.ERTRecycledKeycardBook
        End Get
    End Property

    ''' <summary>
    ''' Make loads the deposit cancels of the period, adds their serial numbers, filters them by
    ''' user, desk, model, serial number and day, then builds with detail on in every case.
    ''' </summary>
    Public Function Make(ByVal Company As GBString, ByVal Users As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria, ByVal SerialNumbers As GCollectionGCriteria,
                         ByVal RecycledDates As GCollectionGCriteria, ByVal CalendarCode As GBString, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal Grp1 As ESaleBookGrpCriteria,
                         ByVal Grp2 As ESaleBookGrpCriteria, ByVal Grp3 As ESaleBookGrpCriteria, ByVal StatusBar As GUI.GStatusBar) As Boolean
        ' The extra condition keeps only deposit operations whose type is a sale cancel, the type
        ' going in as an integer parameter for the "?" placeholder.
        If Not Load("SaleOperation", Company.Value, StartDate, EndDate, StatusBar, " AND O.Deposit AND O.OperationType = ?", {CInt(GsaleNS.EOperationType.EOPSaleCancel)}) Then Return False
        ' Passing Nothing as the code list reads the sale more-infos of the period into a
        ' "SerialNumber" column.
        If Not AddMoreInfo("SerialNumber", Nothing, "SaleMoreInfo", StartDate, EndDate) Then Return False
        KeepAll(Users:=Users, CDs:=CDs, PVs:=PVs)
        ' Keep filters on the SerialNumber column, which exists only once AddMoreInfo above has
        ' run.
        Keep(SerialNumbers, "SerialNumber")
        ' A row stays when some value of the date criterion is a day equal to the row's Day;
        ' values that are not days never match, e.g. a day D and a text keep only the rows of day
        ' D.
        KeepWhere(RecycledDates, Function(Row, C) C.Values().Any(Function(V) IsDay(V) AndAlso Day(V) = CDate(Row("Day"))))
        ' Groupings maps the chosen codes to levels, ERKGDate to ESBGDate and each other code to
        ' the level of the same value.
        Return Build(ToLevels(Groupings, Grp1, Grp2, Grp3), True, False, {"Day", "Shift", "TicketCode", "SerialNumber"}, {"Quantity", "SAmount"})
    End Function

    Public Function Header(ByVal Company As GData.GCompany, ByVal SCompanies As String, ByVal Users As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria,
                           ByVal SerialNumbers As GCollectionGCriteria, ByVal RecycledDates As GCollectionGCriteria, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal CalendarCode As GBString) As Boolean
        ' Header returns True in every case; HeaderStart gets the companies text SCompanies.
        HeaderStart(Company, SCompanies, StartDate, EndDate, CalendarCode)
        HeaderCriteria(EReportCriteria.ERCUser, Users) : HeaderCriteria(EReportCriteria.ERCCashDeskModel, PVs) : HeaderCriteria(EReportCriteria.ERCCashDesk, CDs)
        HeaderCriteria(EReportCriteria.ERCSerialNumber, SerialNumbers) : HeaderCriteria(EReportCriteria.ERCRecycledDate, RecycledDates)
        Return True
    End Function

    Public Function Edit(ByVal Destination As Integer, ByVal Grp1 As ESaleBookGrpCriteria, ByVal Grp2 As ESaleBookGrpCriteria, ByVal Grp3 As ESaleBookGrpCriteria, ByVal Title As GBString, ByVal CalendarCode As GBString) As Boolean
        ' Only Title reaches Show; the other arguments change nothing in this book.
        Return Show(Title)
    End Function
End Class
