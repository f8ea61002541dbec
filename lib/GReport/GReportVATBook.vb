''' <summary>
''' The VAT book: the sales and cancels of the period with their amounts without tax, their tax
''' and their amounts with tax, grouped by up to three levels (the VAT rate among them).
''' </summary>
Public Class GReportVATBook
    Inherits GReportBook

    ''' <summary>
    ''' Overrides the base report's kind with the VAT-book value of EReportType.
    ''' </summary>
    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            Return EReportType.ERTVATBook
        End Get
    End Property

    ''' <summary>
    ''' Loads the period's sales and cancels, applies the criteria, sets each row's tax sign and net
    ''' amount, then groups the rows by up to three levels.
    ''' </summary>
    Public Function Make(ByVal Companys As GBString, ByVal Stats As GCollectionGCriteria, ByVal Shifts As GCollectionGCriteria, ByVal Users As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria,
                         ByVal CDs As GCollectionGCriteria, ByVal Tickets As GCollectionGCriteria, ByVal Units As GCollectionGCriteria, ByVal ProductTypes As GCollectionGCriteria, ByVal CustomerTypes As GCollectionGCriteria,
                         ByVal Validities As GCollectionGCriteria, ByVal Types As GCollectionGCriteria, ByVal Accs As GCollectionGCriteria, ByVal PGs As GCollectionGCriteria, ByVal CCS As GCollectionGCriteria,
                         ByVal TCCS As GCollectionGCriteria, ByVal TCS As GCollectionGCriteria, ByVal CS As GCollectionGCriteria, ByVal VATs As GCollectionGCriteria, ByVal OperationTypes As GCollectionGCriteria,
                         ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal CalendarCode As GBString, ByVal Grp1 As ESaleBookGrpCriteria, ByVal Grp2 As ESaleBookGrpCriteria, ByVal Grp3 As ESaleBookGrpCriteria,
                         ByVal Detail As Boolean, ByVal DetailGroup As Boolean, ByVal StatusBar As GUI.GStatusBar) As Boolean
        ' Uses the sale book's SaleWhere, so the VAT book reads the same operations.
        If Not Load("SaleOperation", Companys.Value, StartDate, EndDate, StatusBar, GReportSaleBook.SaleWhere) Then Return False
        ' Filtering first means the loop below only reworks the rows that are kept.
        KeepAll(Stats:=Stats, Shifts:=Shifts, Users:=Users, PVs:=PVs, CDs:=CDs, Tickets:=Tickets, Units:=Units, ProductTypes:=ProductTypes, CustomerTypes:=CustomerTypes,
                Validities:=Validities, Types:=Types, Accs:=Accs, PGs:=PGs, CCS:=CCS, TCCS:=TCCS, TCS:=TCS, CS:=CS, VATs:=VATs, OperationTypes:=OperationTypes)
        ' NetAmount is a computed column; the loop below fills it for every row.
        mRows.Columns.Add("NetAmount", GetType(Double))
        For Each Row As DataRow In mRows.Rows
            ' Kind "0" (a cancel) takes a minus sign; every other kind takes a plus.
            Dim Sign As Double = If(Text(Row("OperationKind")) = "0", -1, 1)
            ' The stored sign is discarded: a cancel's tax of 2.00 or -2.00 becomes -2.00, and a
            ' sale's becomes 2.00.
            Row("TaxAmount") = Sign * Math.Abs(CDbl(Row("TaxAmount")))
            ' Net is the amount with tax less the tax. A 12.00 sale with 2.00 tax nets 10.00, and
            ' a -12.00 cancel nets -10.00 once its tax is -2.00.
            Row("NetAmount") = CDbl(Row("SAmount")) - CDbl(Row("TaxAmount"))
        Next
        ' Detail lines show the tax rate. The numeric columns run from Quantity through net and
        ' tax to the amount with tax.
        Return Build({Grp1, Grp2, Grp3}, Detail, DetailGroup, {"Day", "Shift", "TicketCode", "TicketLabel", "RateTax"}, {"Quantity", "NetAmount", "TaxAmount", "SAmount"})
    End Function

    ''' <summary>
    ''' Writes the header: company, period and calendar, then the nineteen criteria in parameter
    ''' order.
    ''' </summary>
    Public Function Header(ByVal Company As GData.GCompany, ByVal SCompanys As String, ByVal Stats As GCollectionGCriteria, ByVal Shifts As GCollectionGCriteria, ByVal Users As GCollectionGCriteria,
                           ByVal PVs As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, ByVal Tickets As GCollectionGCriteria, ByVal Units As GCollectionGCriteria, ByVal ProductTypes As GCollectionGCriteria,
                           ByVal CustomerTypes As GCollectionGCriteria, ByVal Validities As GCollectionGCriteria, ByVal Types As GCollectionGCriteria, ByVal Accs As GCollectionGCriteria, ByVal PGs As GCollectionGCriteria,
                           ByVal CCS As GCollectionGCriteria, ByVal TCCS As GCollectionGCriteria, ByVal TCS As GCollectionGCriteria, ByVal CS As GCollectionGCriteria, ByVal VATs As GCollectionGCriteria,
                           ByVal OperationTypes As GCollectionGCriteria, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal CalendarCode As GBString) As Boolean
        ' Only the header receives CalendarCode; Make does not.
        HeaderStart(Company, SCompanys, StartDate, EndDate, CalendarCode)
        HeaderCriteria(EReportCriteria.ERCStatGroup, Stats) : HeaderCriteria(EReportCriteria.ERCShift, Shifts) : HeaderCriteria(EReportCriteria.ERCUser, Users)
        HeaderCriteria(EReportCriteria.ERCCashDeskModel, PVs) : HeaderCriteria(EReportCriteria.ERCCashDesk, CDs) : HeaderCriteria(EReportCriteria.ERCTicket, Tickets)
        HeaderCriteria(EReportCriteria.ERCUnit, Units) : HeaderCriteria(EReportCriteria.ERCProductType, ProductTypes) : HeaderCriteria(EReportCriteria.ERCCustomerType, CustomerTypes)
        HeaderCriteria(EReportCriteria.ERCValidity, Validities) : HeaderCriteria(EReportCriteria.ERCGRPTicketType, Types) : HeaderCriteria(EReportCriteria.ERCGRPTicketAcc, Accs)
        HeaderCriteria(EReportCriteria.ERCPriceGroup, PGs) : HeaderCriteria(EReportCriteria.ERCContractCustomer, CCS) : HeaderCriteria(EReportCriteria.ERCContractCustomerType, TCCS)
        HeaderCriteria(EReportCriteria.ERCContractType, TCS) : HeaderCriteria(EReportCriteria.ERCContract, CS) : HeaderCriteria(EReportCriteria.ERCVATRate, VATs)
        HeaderCriteria(EReportCriteria.ERCOperationType, OperationTypes)
        Return True
    End Function

    ''' <summary>
    ''' Title and GType are what is passed to Show.
    ''' </summary>
    Public Function Edit(ByVal Destination As Integer, ByVal Grp1 As ESaleBookGrpCriteria, ByVal Grp2 As ESaleBookGrpCriteria, ByVal Grp3 As ESaleBookGrpCriteria, ByVal Detail As Boolean, ByVal DetailGroup As Boolean,
                         ByVal Title As GBString, ByVal CalendarCode As GBString, ByVal GType As EGraphicType) As Boolean
        Return Show(Title, GType)
    End Function
End Class
