''' <summary>
''' The more-info book: the sales of the period with their more-infos (those the criteria name,
''' else all), grouped by the more-info values (before or after the chosen levels), with their
''' quantities, amounts and, when asked, the reference units they give.
''' </summary>
Public Class GReportMoreInfoBook
    Inherits GReportBook

    ''' <summary>Its grouping list holds criterion codes (the list shares its message group with the criterion names): the level each gives.</summary>
    Friend Shared ReadOnly CriterionLevels As New Dictionary(Of Integer, ESaleBookGrpCriteria) From {
        {EReportCriteria.ERCUser, ESaleBookGrpCriteria.ESBGUser}, {EReportCriteria.ERCPaymentType, ESaleBookGrpCriteria.ESBGPaymentType}, {EReportCriteria.ERCCashDeskModel, ESaleBookGrpCriteria.ESBGCashDeskModel}, {EReportCriteria.ERCCashDesk, ESaleBookGrpCriteria.ESBGCashDesk},
        {EReportCriteria.ERCTicket, ESaleBookGrpCriteria.ESBGTicket}, {EReportCriteria.ERCGRPTicketType, ESaleBookGrpCriteria.ESBGTicketType}, {EReportCriteria.ERCGRPTicketAcc, ESaleBookGrpCriteria.ESBGTicketAcc},
        {EReportCriteria.ERCContractCustomer, ESaleBookGrpCriteria.ESBGContractCustomer}, {EReportCriteria.ERCMoreInfo, ESaleBookGrpCriteria.ESBGMoreInfo}, {EReportCriteria.ERCPriceGroup, ESaleBookGrpCriteria.ESBGPriceGroup},
        {EReportCriteria.ERCUnit, ESaleBookGrpCriteria.ESBGUnit}, {EReportCriteria.ERCShift, ESaleBookGrpCriteria.ESBGShift}, {EReportCriteria.ERCStatGroup, ESaleBookGrpCriteria.ESBGStatGroup},
        {EReportCriteria.ERCProductType, ESaleBookGrpCriteria.ESBGProductType}, {EReportCriteria.ERCCustomerType, ESaleBookGrpCriteria.ESBGCustomerType}, {EReportCriteria.ERCValidity, ESaleBookGrpCriteria.ESBGValidity}}

    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            Return EReportType.ERTMoreInfoBook
        End Get
    End Property

    ''' <summary>
    ''' Make loads the sale operations, adds their more-infos, filters them, adds reference units
    ''' when RefUnit is set, puts the more-info level into the grouping when missing, then builds; a
    ''' False from Load or AddMoreInfo returns False at once.
    ''' </summary>
    Public Function Make(ByVal Company As GBString, ByVal Infos As GCollectionGCriteria, ByVal NbInfo As Short, ByVal Stats As GCollectionGCriteria, ByVal Shifts As GCollectionGCriteria,
                         ByVal Users As GCollectionGCriteria, ByVal Tickets As GCollectionGCriteria, ByVal Units As GCollectionGCriteria, ByVal ProductTypes As GCollectionGCriteria,
                         ByVal CustomerTypes As GCollectionGCriteria, ByVal Validities As GCollectionGCriteria, ByVal Accs As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria,
                         ByVal Types As GCollectionGCriteria, ByVal CCS As GCollectionGCriteria, ByVal TCCS As GCollectionGCriteria, ByVal TCS As GCollectionGCriteria, ByVal CS As GCollectionGCriteria,
                         ByVal PGs As GCollectionGCriteria, ByVal TicketPrices As GCollectionGCriteria, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal Grp1 As ESaleBookGrpCriteria,
                         ByVal Grp2 As ESaleBookGrpCriteria, ByVal Grp3 As ESaleBookGrpCriteria, ByVal Detail As Boolean, ByVal RefInfoBefore As Boolean, ByVal RefUnit As Boolean,
                         ByVal CalendarCode As GBString, ByVal StatusBar As GUI.GStatusBar) As Boolean
        ' GReportSaleBook.SaleWhere limits Load to the same operations as the sale book, so the
        ' two books count the same sales.
        If Not Load("SaleOperation", Company.Value, StartDate, EndDate, StatusBar, GReportSaleBook.SaleWhere) Then Return False
        ' Codes stays Nothing when Infos is Nothing or empty; otherwise it holds the
        ' Criteria.Value of each criterion in order, copied once into a list.
        Dim Codes As IEnumerable(Of String) = If(Infos Is Nothing OrElse Infos.Count = 0, Nothing, Infos.Select(Function(C) C.Criteria.Value).ToList())
        ' Sale more-infos go into an "Info" column over the same dates as Load; "Info" is also the
        ' last detail column Build gets.
        If Not AddMoreInfo("Info", Codes, "SaleMoreInfo", StartDate, EndDate) Then Return False
        ' KeepInfos runs once the Info column exists and before the other filters.
        KeepInfos(Infos)
        KeepAll(Stats:=Stats, Shifts:=Shifts, Users:=Users, Tickets:=Tickets, Units:=Units, ProductTypes:=ProductTypes, CustomerTypes:=CustomerTypes, Validities:=Validities,
                Accs:=Accs, CDs:=CDs, PVs:=PVs, Types:=Types, CCS:=CCS, TCCS:=TCCS, TCS:=TCS, CS:=CS, PGs:=PGs, TicketPrices:=TicketPrices)
        ' Quantity and SAmount are always measured; RefUnits joins as a third measure only when
        ' RefUnit is True.
        Dim Measures As New List(Of String) From {"Quantity", "SAmount"}
        If RefUnit Then
            ' AddRefUnits has to run before Build, because the measure list below then names
            ' RefUnits.
            AddRefUnits(-1)
            Measures.Add("RefUnits")
        End If
        ' ToLevels turns the three chosen criterion codes into grouping levels through
        ' CriterionLevels; the result goes into a List so that a level can be inserted.
        Dim Grp As List(Of Integer) = ToLevels(CriterionLevels, Grp1, Grp2, Grp3).ToList()
        ' The more-info level is added only when no chosen level already is it (a chosen
        ' ERCMoreInfo maps to ESBGMoreInfo), so it never appears twice; it goes first when
        ' RefInfoBefore is True, else at index 3, e.g. levels A, B, C give MoreInfo, A, B, C or A,
        ' B, C, MoreInfo.
        If Not Grp.Contains(ESaleBookGrpCriteria.ESBGMoreInfo) Then Grp.Insert(If(RefInfoBefore, 0, 3), ESaleBookGrpCriteria.ESBGMoreInfo)
        ' DetailGroup is False in every case here, and Measures holds two or three names depending
        ' on RefUnit.
        Return Build(Grp.ToArray(), Detail, False, {"Day", "Shift", "TicketCode", "TicketLabel", "Info"}, Measures.ToArray())
    End Function

    ''' <summary>
    ''' Header returns True in every case; HeaderStart gets SCompany, and the more-info criteria
    ''' take their lines through HeaderInfos.
    ''' </summary>
    Public Function Header(ByVal Company As GData.GCompany, ByVal SCompany As String, ByVal Accs As GCollectionGCriteria, ByVal Stats As GCollectionGCriteria, ByVal Shifts As GCollectionGCriteria,
                           ByVal Users As GCollectionGCriteria, ByVal Infos As GCollectionGCriteria, ByVal Tickets As GCollectionGCriteria, ByVal Units As GCollectionGCriteria, ByVal ProductTypes As GCollectionGCriteria,
                           ByVal CustomerTypes As GCollectionGCriteria, ByVal Validities As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria, ByVal Types As GCollectionGCriteria,
                           ByVal CCS As GCollectionGCriteria, ByVal TCCS As GCollectionGCriteria, ByVal TCS As GCollectionGCriteria, ByVal CS As GCollectionGCriteria, ByVal PGs As GCollectionGCriteria,
                           ByVal TicketPrices As GCollectionGCriteria, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal CalendarCode As GBString) As Boolean
        HeaderStart(Company, SCompany, StartDate, EndDate, CalendarCode)
        HeaderInfos(Infos)
        HeaderCriteria(EReportCriteria.ERCGRPTicketAcc, Accs) : HeaderCriteria(EReportCriteria.ERCStatGroup, Stats) : HeaderCriteria(EReportCriteria.ERCShift, Shifts)
        HeaderCriteria(EReportCriteria.ERCUser, Users) : HeaderCriteria(EReportCriteria.ERCTicket, Tickets) : HeaderCriteria(EReportCriteria.ERCUnit, Units)
        HeaderCriteria(EReportCriteria.ERCProductType, ProductTypes) : HeaderCriteria(EReportCriteria.ERCCustomerType, CustomerTypes) : HeaderCriteria(EReportCriteria.ERCValidity, Validities)
        HeaderCriteria(EReportCriteria.ERCCashDesk, CDs) : HeaderCriteria(EReportCriteria.ERCCashDeskModel, PVs) : HeaderCriteria(EReportCriteria.ERCGRPTicketType, Types)
        HeaderCriteria(EReportCriteria.ERCContractCustomer, CCS) : HeaderCriteria(EReportCriteria.ERCContractCustomerType, TCCS) : HeaderCriteria(EReportCriteria.ERCContractType, TCS)
        HeaderCriteria(EReportCriteria.ERCContract, CS) : HeaderCriteria(EReportCriteria.ERCPriceGroup, PGs) : HeaderCriteria(EReportCriteria.ERCTicketPrice, TicketPrices)
        Return True
    End Function

    ''' <summary>
    ''' Only Title reaches Show; the other arguments change nothing in this book.
    ''' </summary>
    Public Function Edit(ByVal Destination As Integer, ByVal Grp1 As ESaleBookGrpCriteria, ByVal Grp2 As ESaleBookGrpCriteria, ByVal Grp3 As ESaleBookGrpCriteria, ByVal Detail As Boolean, ByVal RefUnit As Boolean,
                         ByVal Title As GBString, ByVal CalendarCode As GBString) As Boolean
        Return Show(Title)
    End Function
End Class
