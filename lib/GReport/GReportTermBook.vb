''' <summary>
''' The term book: the sales and cancels of the period made to contract customers (sold on their
''' account), grouped by customer.
''' </summary>
Public Class GReportTermBook
    Inherits GReportBook

    ''' <summary>
    ''' Overrides the base report's kind with the term-book value of EReportType.
    ''' </summary>
    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            Return EReportType.ERTTermBook
        End Get
    End Property

    ''' <summary>
    ''' Loads the period's sales to contract customers, applies the sixteen criteria and groups the
    ''' rows per contract customer. Company is a GCompany here, so its Code is what gets passed.
    ''' </summary>
    Public Function Make(ByVal Company As GData.GCompany, ByVal Stats As GCollectionGCriteria, ByVal Shifts As GCollectionGCriteria, ByVal Users As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria,
                         ByVal CDs As GCollectionGCriteria, ByVal Tickets As GCollectionGCriteria, ByVal Units As GCollectionGCriteria, ByVal ProductTypes As GCollectionGCriteria, ByVal CustomerTypes As GCollectionGCriteria,
                         ByVal Validities As GCollectionGCriteria, ByVal Types As GCollectionGCriteria, ByVal Accs As GCollectionGCriteria, ByVal CCS As GCollectionGCriteria, ByVal TCCS As GCollectionGCriteria,
                         ByVal TCS As GCollectionGCriteria, ByVal CS As GCollectionGCriteria, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal Detail As Boolean, ByVal CalendarCode As GBString,
                         ByVal StatusBar As GUI.GStatusBar) As Boolean
        ' COALESCE treats a null code like an empty one, so only operations with a contract
        ' customer code are read, under the same SaleWhere as the sale book.
        If Not Load("SaleOperation", Company.Code.Value, StartDate, EndDate, StatusBar, GReportSaleBook.SaleWhere & " AND COALESCE(O.ContractCustomerCode, '') <> ''") Then Return False
        ' Each criterion is passed by name, so the order here need not follow the parameters.
        KeepAll(Stats:=Stats, Shifts:=Shifts, Users:=Users, PVs:=PVs, CDs:=CDs, Tickets:=Tickets, Units:=Units, ProductTypes:=ProductTypes, CustomerTypes:=CustomerTypes,
                Validities:=Validities, Types:=Types, Accs:=Accs, CCS:=CCS, TCCS:=TCCS, TCS:=TCS, CS:=CS)
        ' There is one level, the contract customer. Detail lines show day, shift, ticket and
        ' voucher, with Quantity and SAmount as the numeric columns.
        Return Build({ESaleBookGrpCriteria.ESBGContractCustomer}, Detail, False, {"Day", "Shift", "TicketCode", "TicketLabel", "Voucher"}, {"Quantity", "SAmount"})
    End Function

    ''' <summary>
    ''' Writes the header: company and period with the calendar, then the sixteen criteria in the
    ''' order they are called.
    ''' </summary>
    Public Function Header(ByVal Company As GData.GCompany, ByVal SCompanys As String, ByVal Stats As GCollectionGCriteria, ByVal Shifts As GCollectionGCriteria, ByVal Users As GCollectionGCriteria,
                           ByVal PVs As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, ByVal Tickets As GCollectionGCriteria, ByVal Units As GCollectionGCriteria, ByVal ProductTypes As GCollectionGCriteria,
                           ByVal CustomerTypes As GCollectionGCriteria, ByVal Validities As GCollectionGCriteria, ByVal Types As GCollectionGCriteria, ByVal Accs As GCollectionGCriteria, ByVal CCS As GCollectionGCriteria,
                           ByVal TCCS As GCollectionGCriteria, ByVal TCS As GCollectionGCriteria, ByVal CS As GCollectionGCriteria, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal CalendarCode As GBString) As Boolean
        ' The calendar code is passed to the header here, which Make does not do.
        HeaderStart(Company, SCompanys, StartDate, EndDate, CalendarCode)
        ' The criteria follow the order of the parameters, with the stat group first and the
        ' contract last.
        HeaderCriteria(EReportCriteria.ERCStatGroup, Stats) : HeaderCriteria(EReportCriteria.ERCShift, Shifts) : HeaderCriteria(EReportCriteria.ERCUser, Users)
        HeaderCriteria(EReportCriteria.ERCCashDeskModel, PVs) : HeaderCriteria(EReportCriteria.ERCCashDesk, CDs) : HeaderCriteria(EReportCriteria.ERCTicket, Tickets)
        HeaderCriteria(EReportCriteria.ERCUnit, Units) : HeaderCriteria(EReportCriteria.ERCProductType, ProductTypes) : HeaderCriteria(EReportCriteria.ERCCustomerType, CustomerTypes)
        HeaderCriteria(EReportCriteria.ERCValidity, Validities) : HeaderCriteria(EReportCriteria.ERCGRPTicketType, Types) : HeaderCriteria(EReportCriteria.ERCGRPTicketAcc, Accs)
        HeaderCriteria(EReportCriteria.ERCContractCustomer, CCS) : HeaderCriteria(EReportCriteria.ERCContractCustomerType, TCCS) : HeaderCriteria(EReportCriteria.ERCContractType, TCS)
        HeaderCriteria(EReportCriteria.ERCContract, CS)
        Return True
    End Function

    Public Function Edit(ByVal Company As GData.GCompany, ByVal Destination As Integer, ByVal Detail As Boolean, ByVal DetailGroup As Boolean, ByVal Title As GBString, ByVal CalendarCode As GBString,
                         ByVal GType As EGraphicType) As Boolean
        Return Show(Title, GType)
    End Function
End Class
