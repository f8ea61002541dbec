''' <summary>
''' The card books (counter-mark, club, shareholder, multi-leisure cards): the sales of the period
''' made on a card of the book's type (the card the sale point recorded on the sale, see AddCards),
''' grouped by up to three levels, the operations shown when asked.
''' </summary>
Public Class GReportCardBook
    Inherits GReportBook

    ''' <summary>
    ''' Card type of the book being made or shown. Both Make and Edit set it, and ReportType reads
    ''' it, so each card type gives its own report type.
    ''' </summary>
    Private mCardType As Short

    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            ' Report type is the card-book base plus the card type: card type 2 gives ERTCardBook
            ' + 2. The result reflects whichever of Make or Edit last set the field.
            Return EReportType.ERTCardBook + mCardType
        End Get
    End Property

    ''' <summary>
    ''' The signature takes Grp1, Grp3, Grp2 in that order, but Build receives {Grp1, Grp2, Grp3}. A
    ''' positional caller must therefore pass the third level before the second.
    ''' </summary>
    Public Function Make(ByVal Company As GBString, ByVal Users As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, ByVal Tickets As GCollectionGCriteria,
                         ByVal Units As GCollectionGCriteria, ByVal ProductTypes As GCollectionGCriteria, ByVal CustomerTypes As GCollectionGCriteria, ByVal Validities As GCollectionGCriteria,
                         ByVal Types As GCollectionGCriteria, ByVal Accs As GCollectionGCriteria, ByVal PGs As GCollectionGCriteria, ByVal CCS As GCollectionGCriteria, ByVal CardCompanys As GCollectionGCriteria,
                         ByVal CardNumbers As GCollectionGCriteria, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal CardType As Short, ByVal Grp1 As ESaleBookGrpCriteria, ByVal Grp3 As ESaleBookGrpCriteria,
                         ByVal Grp2 As ESaleBookGrpCriteria, ByVal Detail As Boolean, ByVal StatusBar As GUI.GStatusBar) As Boolean
        ' Stored first, so ReportType already matches this card type for the rest of the call.
        mCardType = CardType
        ' OrElse short-circuits, so AddCards runs only after a successful load, over the same
        ' period. A failure of either returns False.
        If Not Load("SaleOperation", Company.Value, StartDate, EndDate, StatusBar, GReportSaleBook.SaleWhere) OrElse Not AddCards(StartDate, EndDate) Then Return False
        ' The comparison is on text: card type 3 keeps only rows whose CardType reads "3". This
        ' runs before KeepAll, so the criteria see only this book's cards.
        KeepRows(Function(Row) Text(Row("CardType")) = CStr(CardType))
        KeepAll(Users:=Users, PVs:=PVs, CDs:=CDs, Tickets:=Tickets, Units:=Units, ProductTypes:=ProductTypes, CustomerTypes:=CustomerTypes, Validities:=Validities, Types:=Types,
                Accs:=Accs, PGs:=PGs, CCS:=CCS, CardCompanys:=CardCompanys, CardNumbers:=CardNumbers)
        ' Check is always False here. The detail columns include the card number, and Detail is
        ' the detail flag.
        Return Build({Grp1, Grp2, Grp3}, Detail, False, {"Day", "Shift", "CardNumber", "TicketCode", "TicketLabel"}, {"Quantity", "SAmount"})
    End Function

    Public Function Header(ByVal Detail As Boolean, ByVal Company As GData.GCompany, ByVal SCompanys As String, ByVal Users As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria,
                           ByVal CDs As GCollectionGCriteria, ByVal Tickets As GCollectionGCriteria, ByVal Units As GCollectionGCriteria, ByVal ProductTypes As GCollectionGCriteria,
                           ByVal CustomerTypes As GCollectionGCriteria, ByVal Validities As GCollectionGCriteria, ByVal Types As GCollectionGCriteria, ByVal Accs As GCollectionGCriteria,
                           ByVal PGs As GCollectionGCriteria, ByVal CCS As GCollectionGCriteria, ByVal CardCompanys As GCollectionGCriteria, ByVal CardNumbers As GCollectionGCriteria,
                           ByVal StartDate As GBDate, ByVal EndDate As GBDate) As Boolean
        ' No calendar code is passed, unlike the cancel and free books.
        HeaderStart(Company, SCompanys, StartDate, EndDate)
        HeaderCriteria(EReportCriteria.ERCUser, Users) : HeaderCriteria(EReportCriteria.ERCCashDeskModel, PVs) : HeaderCriteria(EReportCriteria.ERCCashDesk, CDs)
        HeaderCriteria(EReportCriteria.ERCTicket, Tickets) : HeaderCriteria(EReportCriteria.ERCUnit, Units) : HeaderCriteria(EReportCriteria.ERCProductType, ProductTypes)
        HeaderCriteria(EReportCriteria.ERCCustomerType, CustomerTypes) : HeaderCriteria(EReportCriteria.ERCValidity, Validities) : HeaderCriteria(EReportCriteria.ERCGRPTicketType, Types)
        HeaderCriteria(EReportCriteria.ERCGRPTicketAcc, Accs) : HeaderCriteria(EReportCriteria.ERCPriceGroup, PGs) : HeaderCriteria(EReportCriteria.ERCContractCustomer, CCS)
        HeaderCriteria(EReportCriteria.ERCCardCompany, CardCompanys) : HeaderCriteria(EReportCriteria.ERCCardNumber, CardNumbers)
        Return True
    End Function

    Public Function Edit(ByVal Destination As Integer, ByVal Grp1 As ESaleBookGrpCriteria, ByVal Grp3 As ESaleBookGrpCriteria, ByVal Grp2 As ESaleBookGrpCriteria, ByVal CardType As Short,
                         ByVal Detail As Boolean, ByVal Title As GBString) As Boolean
        ' Set again so ReportType matches the book being shown, even if the last Make on this
        ' instance was for another card type.
        mCardType = CardType
        Return Show(Title)
    End Function
End Class
