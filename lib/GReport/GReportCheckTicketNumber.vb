''' <summary>
''' The ticket-number check: the gaps and the numbers used twice in the ticket numbers of the
''' sales of the period, over the whole numbering or per user, cash desk or day.
''' </summary>
Public Class GReportCheckTicketNumber
    Inherits GReportBook

    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            Return EReportType.ERTCheckTicketNumber
        End Get
    End Property

    Public Function Make(ByVal Company As GBString, ByVal Users As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, ByVal StartDate As GBDate,
                         ByVal EndDate As GBDate, ByVal Grp As ECheckTicketNumberGrpCriteria, ByVal StatusBar As GUI.GStatusBar) As Boolean
        If Not Load("SaleOperation", Company.Value, StartDate, EndDate, StatusBar, GReportSaleBook.SaleWhere) Then Return False
        KeepAll(Users:=Users, PVs:=PVs, CDs:=CDs)
        ' No key column when checking the whole numbering. Otherwise the column is the first one
        ' of the chosen level, such as the user, cash desk or day.
        Dim Column As String = If(Grp = ECheckTicketNumberGrpCriteria.ECTNCheckTicketNumber, Nothing, Levels(Grp)(0))
        ' The loaded rows are replaced by the anomaly rows. With no column, every row gets the
        ' same empty key and falls under one numbering. Otherwise each row's text in that column
        ' is its key.
        mRows = TicketNumberAnomalies(Function(R) If(Column Is Nothing, String.Empty, Text(R(Column))))
        ' A single group level, the detail always on, and Missing as the only summed column.
        Return Build({Grp}, True, False, {"Day", "Shift", "TicketCode", "NumFirstTicket", "Anomaly"}, {"Missing"})
    End Function

    Public Function Header(ByVal Company As GData.GCompany, ByVal SCompanys As String, ByVal Users As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria,
                           ByVal StartDate As GBDate, ByVal EndDate As GBDate) As Boolean
        HeaderStart(Company, SCompanys, StartDate, EndDate)
        HeaderCriteria(EReportCriteria.ERCUser, Users) : HeaderCriteria(EReportCriteria.ERCCashDeskModel, PVs) : HeaderCriteria(EReportCriteria.ERCCashDesk, CDs)
        Return True
    End Function

    Public Function Edit(ByVal Destination As Integer, ByVal Grp As ECheckTicketNumberGrpCriteria, ByVal Title As GBString) As Boolean
        Return Show(Title)
    End Function
End Class
