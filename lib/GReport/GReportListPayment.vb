''' <summary>
''' The payment list: the payments of the period (a cancelled payment counts negative), their
''' number and amount, grouped by up to three levels (the payment type among them).
''' </summary>
Public Class GReportListPayment
    Inherits GReportBook

    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            Return EReportType.ERTListPayment
        End Get
    End Property

    ''' <summary>
    ''' Make loads the payment operations of the company between the two dates, narrows them by the
    ''' criteria and builds the grouped totals; when Load returns False, Make returns False before
    ''' any filter or build runs.
    ''' </summary>
    Public Function Make(ByVal Company As GBString, ByVal Pays As GCollectionGCriteria, ByVal Shifts As GCollectionGCriteria, ByVal Users As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria,
                         ByVal CDs As GCollectionGCriteria, ByVal CCS As GCollectionGCriteria, ByVal OperationTypes As GCollectionGCriteria, ByVal ExternalRefs As GCollectionGCriteria,
                         ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal CalendarCode As GBString, ByVal Grp1 As ESaleBookGrpCriteria, ByVal Grp2 As ESaleBookGrpCriteria, ByVal Grp3 As ESaleBookGrpCriteria,
                         ByVal Detail As Boolean, ByVal DetailGroup As Boolean, ByVal StatusBar As GUI.GStatusBar) As Boolean
        If Not Load("PaymentOperation", Company.Value, StartDate, EndDate, StatusBar) Then Return False
        ' Each criterion is passed by name, so it lands on KeepAll's parameter of that name;
        ' MakeGrouped reaches this line with every collection Nothing.
        KeepAll(Pays:=Pays, Shifts:=Shifts, Users:=Users, PVs:=PVs, CDs:=CDs, CCS:=CCS, OperationTypes:=OperationTypes, ExternalRefs:=ExternalRefs)
        ' Build gets the three levels as given, including the zeros MakeGrouped passes for the
        ' second and third, with Quantity and SAmount as the measures.
        Return Build({Grp1, Grp2, Grp3}, Detail, DetailGroup, {"Day", "Shift", "PaymentTypeCode", "ContractCustomerCode", "ExternalRef"}, {"Quantity", "SAmount"})
    End Function

    ''' <summary>
    ''' Header returns True in every case; HeaderStart gets Nothing where the sale book passes a
    ''' companies text.
    ''' </summary>
    Public Function Header(ByVal Company As GData.GCompany, ByVal Shifts As GCollectionGCriteria, ByVal Users As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria,
                           ByVal Pays As GCollectionGCriteria, ByVal CCS As GCollectionGCriteria, ByVal OperationTypes As GCollectionGCriteria, ByVal ExternalRefs As GCollectionGCriteria,
                           ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal CalendarCode As GBString) As Boolean
        HeaderStart(Company, Nothing, StartDate, EndDate, CalendarCode)
        HeaderCriteria(EReportCriteria.ERCShift, Shifts) : HeaderCriteria(EReportCriteria.ERCUser, Users) : HeaderCriteria(EReportCriteria.ERCCashDeskModel, PVs)
        HeaderCriteria(EReportCriteria.ERCCashDesk, CDs) : HeaderCriteria(EReportCriteria.ERCPaymentType, Pays) : HeaderCriteria(EReportCriteria.ERCContractCustomer, CCS)
        HeaderCriteria(EReportCriteria.ERCOperationType, OperationTypes) : HeaderCriteria(EReportCriteria.ERCExternalref, ExternalRefs)
        Return True
    End Function

    ''' <summary>
    ''' Only Title and GType reach Show; the other arguments change nothing in this book.
    ''' </summary>
    Public Function Edit(ByVal Destination As Integer, ByVal Grp1 As ESaleBookGrpCriteria, ByVal Grp2 As ESaleBookGrpCriteria, ByVal Grp3 As ESaleBookGrpCriteria, ByVal Detail As Boolean, ByVal DetailGroup As Boolean,
                         ByVal Title As GBString, ByVal CalendarCode As GBString, ByVal GType As EGraphicType) As Boolean
        Return Show(Title, GType)
    End Function

    Protected Overrides Function MakeGrouped(ByVal CompanyCode As GBString, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal Grp As Integer, ByVal StatusBar As GUI.GStatusBar) As Boolean
        ' The call is positional: the eight Nothing values line up with Make's eight criterion
        ' parameters, Pays to ExternalRefs, so a criterion added to Make needs one more here; e.g.
        ' Grp = ESBGPaymentType gives the levels {ESBGPaymentType, 0, 0}.
        Return Make(CompanyCode, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, StartDate, EndDate, Nothing, Grp, 0, 0, False, False, StatusBar)
    End Function
End Class
