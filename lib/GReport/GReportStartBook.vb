''' <summary>
''' The start cash book: the cash put in the desks at the start of their shifts (the cash inflow
''' operations) in the period, per shift.
''' </summary>
Public Class GReportStartBook
    Inherits GReportBook

    ''' <summary>
    ''' Overrides the base report's kind with the start-book value of EReportType.
    ''' </summary>
    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            Return EReportType.ERTStartBook
        End Get
    End Property

    ''' <summary>
    ''' Loads the period's inflows, applies the user, model and desk criteria, then groups them by
    ''' shift.
    ''' </summary>
    Public Function Make(ByVal Company As GBString, ByVal Users As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, ByVal StartDate As GBDate, ByVal EndDate As GBDate,
                         ByVal Detail As Boolean, ByVal StatusBar As GUI.GStatusBar) As Boolean
        ' This uses no SaleWhere. Only cash inflow operations are read, with their type bound to
        ' the query's single parameter.
        If Not Load("SaleOperation", Company.Value, StartDate, EndDate, StatusBar, " AND O.OperationType = ?", {CInt(GsaleNS.EOperationType.EOPInflow)}) Then Return False
        KeepAll(Users:=Users, PVs:=PVs, CDs:=CDs)
        ' There is one level, the shift. Detail adds each inflow's date and label, and SAmount is
        ' the only numeric column.
        Return Build({ESaleBookGrpCriteria.ESBGShift}, Detail, False, {"OperationDate", "Label"}, {"SAmount"})
    End Function

    Public Function Header(ByVal Company As GData.GCompany, ByVal SCompanys As String, ByVal Users As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria,
                           ByVal StartDate As GBDate, ByVal EndDate As GBDate) As Boolean
        HeaderStart(Company, SCompanys, StartDate, EndDate)
        HeaderCriteria(EReportCriteria.ERCUser, Users) : HeaderCriteria(EReportCriteria.ERCCashDeskModel, PVs) : HeaderCriteria(EReportCriteria.ERCCashDesk, CDs)
        Return True
    End Function

    Public Function Edit(ByVal Destination As Integer, ByVal Detail As Boolean, ByVal Title As GBString) As Boolean
        Return Show(Title)
    End Function
End Class
