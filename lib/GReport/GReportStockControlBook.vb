''' <summary>
''' The stock control book: the tickets printed in the period on each paper (their ticket numbers
''' when the range is asked), grouped by up to two levels.
''' </summary>
Public Class GReportStockControlBook
    Inherits GReportStock

    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            Return EReportType.ERTStockControlBook
        End Get
    End Property

    ''' <summary>
    ''' Reads printed tickets only, filters them, then groups them by the two chosen levels.
    ''' </summary>
    Public Function Make(ByVal Title As GBString, ByVal Company As GBString, ByVal Users As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria,
                         ByVal Papers As GCollectionGCriteria, ByVal Shifts As GCollectionGCriteria, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal Grp1 As ESaleBookGrpCriteria,
                         ByVal Grp2 As ESaleBookGrpCriteria, ByVal Detail As Boolean, ByVal Range As Boolean, ByVal StatusBar As GUI.GStatusBar) As Boolean
        ' With Movements False, no stock movement rows are appended. Received and Sent stay empty,
        ' so every row is a print.
        If Not LoadStock(Company, StartDate, EndDate, False, StatusBar) Then Return False
        KeepAll(Users:=Users, CDs:=CDs, PVs:=PVs, Shifts:=Shifts)
        ' Paper is a column that LoadStock adds, so its criteria go through Keep by column name.
        Keep(Papers, "Paper")
        ' With Range, each line shows its first and last ticket numbers. The last is first plus
        ' quantity minus one (101 with 20 tickets gives 120), and it stays empty when there is no
        ' first number.
        Return Build({Grp1, Grp2}, Detail, True, If(Range, {"Day", "Shift", "TicketCode", "NumFirstTicket", "LastNumber"}, {"Day", "Shift", "TicketCode"}), {"Printed"})
    End Function

    ''' <summary>
    ''' Overloads the stock Header that takes only an end date; this one also shows the start date
    ''' and five criteria.
    ''' </summary>
    Public Overloads Function Header(ByVal Company As GData.GCompany, ByVal SCompany As String, ByVal Papers As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria,
                           ByVal Users As GCollectionGCriteria, ByVal Shifts As GCollectionGCriteria, ByVal StartDate As GBDate, ByVal EndDate As GBDate) As Boolean
        HeaderStart(Company, SCompany, StartDate, EndDate)
        HeaderCriteria(EReportCriteria.ERCPaper, Papers) : HeaderCriteria(EReportCriteria.ERCCashDesk, CDs) : HeaderCriteria(EReportCriteria.ERCCashDeskModel, PVs)
        HeaderCriteria(EReportCriteria.ERCUser, Users) : HeaderCriteria(EReportCriteria.ERCShift, Shifts)
        Return True
    End Function

    Public Overloads Function Edit(ByVal Destination As Integer, ByVal Grp1 As ESaleBookGrpCriteria, ByVal Grp2 As ESaleBookGrpCriteria, ByVal Detail As Boolean, ByVal Range As Boolean, ByVal Title As GBString) As Boolean
        Return Show(Title)
    End Function
End Class
