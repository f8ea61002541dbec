''' <summary>
''' The cancel book: the cancels of the period (negative quantities and amounts), grouped by up
''' to three levels, each cancel shown with the detail by day.
''' </summary>
Public Class GReportCancelBook
    Inherits GReportBook

    ''' <summary>
    ''' Fixed report type for the cancel book. Unlike the card book, it does not depend on any state
    ''' set by Make or Edit.
    ''' </summary>
    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            Return EReportType.ERTCancelBook
        End Get
    End Property

    Public Function Make(ByVal Company As GBString, ByVal Stats As GCollectionGCriteria, ByVal Shifts As GCollectionGCriteria, ByVal Users As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria,
                         ByVal CDs As GCollectionGCriteria, ByVal Tickets As GCollectionGCriteria, ByVal Units As GCollectionGCriteria, ByVal ProductTypes As GCollectionGCriteria, ByVal CustomerTypes As GCollectionGCriteria,
                         ByVal Validities As GCollectionGCriteria, ByVal Types As GCollectionGCriteria, ByVal Accs As GCollectionGCriteria, ByVal PGs As GCollectionGCriteria, ByVal CCS As GCollectionGCriteria,
                         ByVal TCCS As GCollectionGCriteria, ByVal TCS As GCollectionGCriteria, ByVal CS As GCollectionGCriteria, ByVal Amounts As GCollectionGCriteria, ByVal Supers As GCollectionGCriteria,
                         ByVal OperationTypes As GCollectionGCriteria, ByVal ExternalRefs As GCollectionGCriteria, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal CalendarCode As GBString,
                         ByVal Grp1 As ESaleBookGrpCriteria, ByVal Grp2 As ESaleBookGrpCriteria, ByVal Grp3 As ESaleBookGrpCriteria, ByVal DetailByDay As Boolean, ByVal Check As Boolean, ByVal StatusBar As GUI.GStatusBar) As Boolean
        ' The extra condition is appended to the sale-operation load with one parameter for its
        ' placeholder, the sale-cancel operation type, so only cancel operations are loaded. If
        ' the load fails, Make returns False before any filtering or building.
        If Not Load("SaleOperation", Company.Value, StartDate, EndDate, StatusBar, " AND O.OperationType = ?", {CInt(GsaleNS.EOperationType.EOPSaleCancel)}) Then Return False
        ' Criteria are passed by name, so their order here does not have to follow the parameter
        ' list. Filtering runs after the load and before Build, so the groups and totals see only
        ' the rows that pass every criterion.
        KeepAll(Stats:=Stats, Shifts:=Shifts, Users:=Users, PVs:=PVs, CDs:=CDs, Tickets:=Tickets, Units:=Units, ProductTypes:=ProductTypes, CustomerTypes:=CustomerTypes,
                Validities:=Validities, Types:=Types, Accs:=Accs, PGs:=PGs, CCS:=CCS, TCCS:=TCCS, TCS:=TCS, CS:=CS, Amounts:=Amounts, Supers:=Supers, OperationTypes:=OperationTypes, ExternalRefs:=ExternalRefs)
        ' The three group levels go to Build in order, first to third. DetailByDay is Build's
        ' detail flag and Check is passed through. The detail columns include the external
        ' reference. Quantity and SAmount are the summed columns, and for cancels both are
        ' negative.
        Return Build({Grp1, Grp2, Grp3}, DetailByDay, Check, {"Day", "Shift", "TicketCode", "TicketLabel", "ExternalRef"}, {"Quantity", "SAmount"})
    End Function

    Public Function Header(ByVal Company As GData.GCompany, ByVal SCompany As String, ByVal Stats As GCollectionGCriteria, ByVal Shifts As GCollectionGCriteria, ByVal Users As GCollectionGCriteria,
                           ByVal PVs As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, ByVal Tickets As GCollectionGCriteria, ByVal Units As GCollectionGCriteria, ByVal ProductTypes As GCollectionGCriteria,
                           ByVal CustomerTypes As GCollectionGCriteria, ByVal Validities As GCollectionGCriteria, ByVal Types As GCollectionGCriteria, ByVal Accs As GCollectionGCriteria, ByVal PGs As GCollectionGCriteria,
                           ByVal CCS As GCollectionGCriteria, ByVal TCCS As GCollectionGCriteria, ByVal TCS As GCollectionGCriteria, ByVal CS As GCollectionGCriteria, ByVal Amounts As GCollectionGCriteria,
                           ByVal Supers As GCollectionGCriteria, ByVal OperationTypes As GCollectionGCriteria, ByVal ExternalRefs As GCollectionGCriteria, ByVal StartDate As GBDate, ByVal EndDate As GBDate,
                           ByVal CalendarCode As GBString) As Boolean
        ' HeaderStart is called before any criterion and is the only call here that takes the
        ' calendar code. The criteria follow in the order of Make's parameters, each tagged with
        ' its report-criteria kind.
        HeaderStart(Company, SCompany, StartDate, EndDate, CalendarCode)
        HeaderCriteria(EReportCriteria.ERCStatGroup, Stats) : HeaderCriteria(EReportCriteria.ERCShift, Shifts) : HeaderCriteria(EReportCriteria.ERCUser, Users)
        HeaderCriteria(EReportCriteria.ERCCashDeskModel, PVs) : HeaderCriteria(EReportCriteria.ERCCashDesk, CDs) : HeaderCriteria(EReportCriteria.ERCTicket, Tickets)
        HeaderCriteria(EReportCriteria.ERCUnit, Units) : HeaderCriteria(EReportCriteria.ERCProductType, ProductTypes) : HeaderCriteria(EReportCriteria.ERCCustomerType, CustomerTypes)
        HeaderCriteria(EReportCriteria.ERCValidity, Validities) : HeaderCriteria(EReportCriteria.ERCGRPTicketType, Types) : HeaderCriteria(EReportCriteria.ERCGRPTicketAcc, Accs)
        HeaderCriteria(EReportCriteria.ERCPriceGroup, PGs) : HeaderCriteria(EReportCriteria.ERCContractCustomer, CCS) : HeaderCriteria(EReportCriteria.ERCContractCustomerType, TCCS)
        HeaderCriteria(EReportCriteria.ERCContractType, TCS) : HeaderCriteria(EReportCriteria.ERCContract, CS) : HeaderCriteria(EReportCriteria.ERCAmount, Amounts)
        HeaderCriteria(EReportCriteria.ERCSupervisorCode, Supers) : HeaderCriteria(EReportCriteria.ERCOperationType, OperationTypes) : HeaderCriteria(EReportCriteria.ERCExternalref, ExternalRefs)
        Return True
    End Function

    Public Function Edit(ByVal Destination As Integer, ByVal Grp1 As ESaleBookGrpCriteria, ByVal Grp2 As ESaleBookGrpCriteria, ByVal Grp3 As ESaleBookGrpCriteria, ByVal DetailByDay As Boolean, ByVal Check As Boolean,
                         ByVal Title As GBString, ByVal CalendarCode As GBString, ByVal GType As EGraphicType) As Boolean
        ' Only Title and GType reach Show. The rows shown are whatever an earlier Make built on
        ' this instance, so Make must run first.
        Return Show(Title, GType)
    End Function

    ''' <summary>
    ''' Lets the base class build a one-level cancel book without the caller's criteria.
    ''' </summary>
    Protected Overrides Function MakeGrouped(ByVal CompanyCode As GBString, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal Grp As Integer, ByVal StatusBar As GUI.GStatusBar) As Boolean
        ' Every criterion collection and the calendar code are Nothing, and Grp is the first
        ' level. Levels two and three are 0, and the per-day detail and Check are both False. For
        ' example, MakeGrouped(code, start, end, g, bar) gives the cancels of the period grouped
        ' by g alone.
        Return Make(CompanyCode, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                    Nothing, Nothing, Nothing, Nothing, StartDate, EndDate, Nothing, Grp, 0, 0, False, False, StatusBar)
    End Function
End Class
