''' <summary>
''' The term payments: the payments of the period made on a contract customer's account (the
''' term payment type of the configuration, or a contract customer on the payment), grouped by one
''' level.
''' </summary>
Public Class GReportTermPayment
    Inherits GReportBook

    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            Return EReportType.ERTTermPayment
        End Get
    End Property

    ''' <summary>
    ''' Loads the period's term payments, applies five criteria and groups the rows by one chosen
    ''' level.
    ''' </summary>
    Public Function Make(ByVal Company As GBString, ByVal CCS As GCollectionGCriteria, ByVal Shifts As GCollectionGCriteria, ByVal Users As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria,
                         ByVal CDs As GCollectionGCriteria, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal CalendarCode As GBString, ByVal Grp As EListPayGrpCriteria, ByVal Detail As Boolean,
                         ByVal DetailGroup As Boolean, ByVal StatusBar As GUI.GStatusBar) As Boolean
        ' The term payment type is read from the configuration at each call, so a change there
        ' applies to the next report.
        Dim TermCode As String = New GData.GDGlobal().GD.GDConfig.TermPayment_Code.Value
        ' Either test keeps a row: a payment with a contract customer, whatever its type, or a
        ' payment of the term type without one. The type code is the bound parameter.
        If Not Load("PaymentOperation", Company.Value, StartDate, EndDate, StatusBar, " AND (COALESCE(O.ContractCustomerCode, '') <> '' OR O.PaymentTypeCode = ?)", {TermCode}) Then Return False
        KeepAll(CCS:=CCS, Shifts:=Shifts, Users:=Users, PVs:=PVs, CDs:=CDs)
        ' Grp is a payment grouping, not a sale-book one. DetailGroup is passed on, and Detail
        ' lines show each payment's type and customer.
        Return Build({Grp}, Detail, DetailGroup, {"Day", "Shift", "PaymentTypeCode", "ContractCustomerCode", "Voucher"}, {"Quantity", "SAmount"})
    End Function

    Public Function Header(ByVal Company As GData.GCompany, ByVal SCompanys As String, ByVal Shifts As GCollectionGCriteria, ByVal Users As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria,
                           ByVal CDs As GCollectionGCriteria, ByVal CCS As GCollectionGCriteria, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal CalendarCode As GBString) As Boolean
        ' Here the calendar code reaches the header.
        HeaderStart(Company, SCompanys, StartDate, EndDate, CalendarCode)
        HeaderCriteria(EReportCriteria.ERCShift, Shifts) : HeaderCriteria(EReportCriteria.ERCUser, Users) : HeaderCriteria(EReportCriteria.ERCCashDeskModel, PVs)
        HeaderCriteria(EReportCriteria.ERCCashDesk, CDs) : HeaderCriteria(EReportCriteria.ERCContractCustomer, CCS)
        Return True
    End Function

    Public Function Edit(ByVal Destination As Integer, ByVal Grp As EListPayGrpCriteria, ByVal Detail As Boolean, ByVal DetailGroup As Boolean, ByVal Title As GBString, ByVal CalendarCode As GBString,
                         ByVal GType As EGraphicType) As Boolean
        Return Show(Title, GType)
    End Function
End Class
