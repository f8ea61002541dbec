''' <summary>
''' The tempo book: the sales of the period made on a customer's card (pay-later cards), per card,
''' grouped by up to three levels; a sale made on a card of a card book (GReportCardBook) is not one.
''' </summary>
Public Class GReportTempoBook
    Inherits GReportBook

    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            Return EReportType.ERTTempoBook
        End Get
    End Property

    Public Function Make(ByVal Company As GBString, ByVal Users As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, ByVal CardCompanys As GCollectionGCriteria,
                         ByVal CardNumbers As GCollectionGCriteria, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal Grp1 As ESaleBookGrpCriteria, ByVal Grp2 As ESaleBookGrpCriteria,
                         ByVal Grp3 As ESaleBookGrpCriteria, ByVal Detail As Boolean) As Boolean
        If Not Load("SaleOperation", Company.Value, StartDate, EndDate, Nothing, GReportSaleBook.SaleWhere & " AND COALESCE(O.ClientCode, '') <> ''") OrElse Not AddCards(StartDate, EndDate) Then Return False
        ' A sale made on a card of a card book is that book's.
        KeepRows(Function(Row) Text(Row("CardType")) = String.Empty)
        KeepAll(Users:=Users, PVs:=PVs, CDs:=CDs, CardCompanys:=CardCompanys, CardNumbers:=CardNumbers)
        Return Build({Grp1, Grp2, Grp3}, Detail, False, {"Day", "Shift", "CardNumber", "TicketCode", "TicketLabel"}, {"Quantity", "SAmount"})
    End Function

    Public Function Header(ByVal Company As GData.GCompany, ByVal SCompanys As String, ByVal Users As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria,
                           ByVal CardCompanys As GCollectionGCriteria, ByVal CardNumbers As GCollectionGCriteria, ByVal StartDate As GBDate, ByVal EndDate As GBDate) As Boolean
        HeaderStart(Company, SCompanys, StartDate, EndDate)
        HeaderCriteria(EReportCriteria.ERCUser, Users) : HeaderCriteria(EReportCriteria.ERCCashDesk, CDs) : HeaderCriteria(EReportCriteria.ERCCashDeskModel, PVs)
        HeaderCriteria(EReportCriteria.ERCCardCompany, CardCompanys) : HeaderCriteria(EReportCriteria.ERCCardNumber, CardNumbers)
        Return True
    End Function

    Public Function Edit(ByVal Destination As Integer, ByVal Grp1 As ESaleBookGrpCriteria, ByVal Grp2 As ESaleBookGrpCriteria, ByVal Grp3 As ESaleBookGrpCriteria, ByVal Detail As Boolean, ByVal Title As GBString) As Boolean
        Return Show(Title)
    End Function
End Class
