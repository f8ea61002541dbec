''' <summary>
''' The reference-unit book (time consumed): the sales of the period whose unit counts in the
''' chosen reference unit, with the reference units they give, grouped by up to three levels.
''' </summary>
Public Class GReportRefUnitBook
    Inherits GReportBook

    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            Return EReportType.ERTRefUnitBook
        End Get
    End Property

    ''' <summary>
    ''' Make loads the sale operations, filters them by the sale book's criteria except supervisors
    ''' and external references, adds the reference units for the chosen RefUnit and builds the
    ''' totals; a False from Load returns False before any filter runs.
    ''' </summary>
    Public Function Make(ByVal Company As GBString, ByVal RefUnit As Short, ByVal Stats As GCollectionGCriteria, ByVal Vouchs As GCollectionGCriteria, ByVal Shifts As GCollectionGCriteria,
                         ByVal Users As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, ByVal Tickets As GCollectionGCriteria, ByVal Units As GCollectionGCriteria,
                         ByVal ProductTypes As GCollectionGCriteria, ByVal CustomerTypes As GCollectionGCriteria, ByVal Validities As GCollectionGCriteria, ByVal Types As GCollectionGCriteria,
                         ByVal Accs As GCollectionGCriteria, ByVal PGs As GCollectionGCriteria, ByVal CCS As GCollectionGCriteria, ByVal TCCS As GCollectionGCriteria, ByVal TCS As GCollectionGCriteria,
                         ByVal CS As GCollectionGCriteria, ByVal VDs As GCollectionGCriteria, ByVal Amounts As GCollectionGCriteria, ByVal OperationTypes As GCollectionGCriteria, ByVal Deposits As GCollectionGCriteria,
                         ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal CalendarCode As GBString, ByVal Grp1 As ESaleBookGrpCriteria, ByVal Grp2 As ESaleBookGrpCriteria, ByVal Grp3 As ESaleBookGrpCriteria,
                         ByVal Detail As Boolean, ByVal DetailGroup As Boolean, ByVal StatusBar As GUI.GStatusBar) As Boolean
        ' SaleWhere gives this book the same operations as the sale book before any filter.
        If Not Load("SaleOperation", Company.Value, StartDate, EndDate, StatusBar, GReportSaleBook.SaleWhere) Then Return False
        ' Each criterion is passed by name, so it lands on KeepAll's parameter of that name
        ' whatever its place in Make's parameter list.
        KeepAll(Stats:=Stats, Vouchs:=Vouchs, Shifts:=Shifts, Users:=Users, PVs:=PVs, CDs:=CDs, Tickets:=Tickets, Units:=Units, ProductTypes:=ProductTypes, CustomerTypes:=CustomerTypes,
                Validities:=Validities, Types:=Types, Accs:=Accs, PGs:=PGs, CCS:=CCS, TCCS:=TCCS, TCS:=TCS, CS:=CS, VDs:=VDs, Amounts:=Amounts, OperationTypes:=OperationTypes, Deposits:=Deposits)
        ' AddRefUnits runs after the filters and before Build, whose measure list names RefUnits;
        ' RefUnit is passed on as given.
        AddRefUnits(RefUnit)
        ' The detail columns are the sale book's shared Details array; RefUnits sits between
        ' Quantity and SAmount, whereas the more-info book puts it last.
        Return Build({Grp1, Grp2, Grp3}, Detail, DetailGroup, GReportSaleBook.Details, {"Quantity", "RefUnits", "SAmount"})
    End Function

    Public Function Header(ByVal Company As GData.GCompany, ByVal SCompany As String, ByVal SRefUnit As String, ByVal Stats As GCollectionGCriteria, ByVal Shifts As GCollectionGCriteria,
                           ByVal Users As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, ByVal Tickets As GCollectionGCriteria, ByVal Units As GCollectionGCriteria,
                           ByVal ProductTypes As GCollectionGCriteria, ByVal CustomerTypes As GCollectionGCriteria, ByVal Validities As GCollectionGCriteria, ByVal Types As GCollectionGCriteria,
                           ByVal Accs As GCollectionGCriteria, ByVal PGs As GCollectionGCriteria, ByVal CCS As GCollectionGCriteria, ByVal Vouchs As GCollectionGCriteria, ByVal TCCS As GCollectionGCriteria,
                           ByVal TCS As GCollectionGCriteria, ByVal CS As GCollectionGCriteria, ByVal VDs As GCollectionGCriteria, ByVal Amounts As GCollectionGCriteria, ByVal OperationTypes As GCollectionGCriteria,
                           ByVal Deposits As GCollectionGCriteria, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal CalendarCode As GBString) As Boolean
        ' Header returns True in every case; SRefUnit is the text shown for the chosen reference
        ' unit.
        HeaderStart(Company, SCompany, StartDate, EndDate, CalendarCode)
        ' The reference-unit line is added only when SRefUnit has text, right after HeaderStart,
        ' built as the RefUnits caption, " : ", then SRefUnit, e.g. "Hour" gives the caption
        ' followed by " : Hour".
        If Not String.IsNullOrEmpty(SRefUnit) Then mHeader.Add(Caption("RefUnits") & " : " & SRefUnit)
        HeaderCriteria(EReportCriteria.ERCStatGroup, Stats) : HeaderCriteria(EReportCriteria.ERCShift, Shifts) : HeaderCriteria(EReportCriteria.ERCUser, Users)
        HeaderCriteria(EReportCriteria.ERCCashDeskModel, PVs) : HeaderCriteria(EReportCriteria.ERCCashDesk, CDs) : HeaderCriteria(EReportCriteria.ERCTicket, Tickets)
        HeaderCriteria(EReportCriteria.ERCUnit, Units) : HeaderCriteria(EReportCriteria.ERCProductType, ProductTypes) : HeaderCriteria(EReportCriteria.ERCCustomerType, CustomerTypes)
        HeaderCriteria(EReportCriteria.ERCValidity, Validities) : HeaderCriteria(EReportCriteria.ERCGRPTicketType, Types) : HeaderCriteria(EReportCriteria.ERCGRPTicketAcc, Accs)
        HeaderCriteria(EReportCriteria.ERCPriceGroup, PGs) : HeaderCriteria(EReportCriteria.ERCContractCustomer, CCS) : HeaderCriteria(EReportCriteria.ERCVoucher, Vouchs)
        HeaderCriteria(EReportCriteria.ERCContractCustomerType, TCCS) : HeaderCriteria(EReportCriteria.ERCContractType, TCS) : HeaderCriteria(EReportCriteria.ERCContract, CS)
        HeaderCriteria(EReportCriteria.ERCValidityDate, VDs) : HeaderCriteria(EReportCriteria.ERCAmount, Amounts) : HeaderCriteria(EReportCriteria.ERCOperationType, OperationTypes)
        HeaderCriteria(EReportCriteria.ERCSaleDeposit, Deposits)
        Return True
    End Function

    Public Function Edit(ByVal Destination As Integer, ByVal Grp1 As ESaleBookGrpCriteria, ByVal Grp2 As ESaleBookGrpCriteria, ByVal Grp3 As ESaleBookGrpCriteria, ByVal Detail As Boolean,
                         ByVal DetailGroup As Boolean, ByVal Title As GBString, ByVal CalendarCode As GBString) As Boolean
        ' Only Title reaches Show; the other arguments change nothing in this book.
        Return Show(Title)
    End Function
End Class
