''' <summary>
''' The more-info payment book: the payments of the period with their more-infos (those the
''' criteria name, else all), grouped by the more-info values and up to two levels.
''' </summary>
Public Class GReportMIPaymentBook
    Inherits GReportBook

    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            Return EReportType.ERTMIPaymentBook
        End Get
    End Property

    ''' <summary>
    ''' Make loads the payment operations of the period, adds their more-infos, keeps the rows the
    ''' criteria allow and builds the totals; a False from Load or AddMoreInfo ends it with False
    ''' before any later step.
    ''' </summary>
    Public Function Make(ByVal Company As GBString, ByVal Infos As GCollectionGCriteria, ByVal NbInfo As Short, ByVal Shifts As GCollectionGCriteria, ByVal Users As GCollectionGCriteria,
                         ByVal CDs As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria, ByVal CCS As GCollectionGCriteria, ByVal TCCS As GCollectionGCriteria, ByVal TCS As GCollectionGCriteria,
                         ByVal CS As GCollectionGCriteria, ByVal PTypes As GCollectionGCriteria, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal Grp1 As ESaleBookGrpCriteria,
                         ByVal Grp2 As ESaleBookGrpCriteria, ByVal Detail As Boolean, ByVal CalendarCode As GBString, ByVal StatusBar As GUI.GStatusBar) As Boolean
        If Not Load("PaymentOperation", Company.Value, StartDate, EndDate, StatusBar) Then Return False
        ' Codes stays Nothing when Infos is Nothing or empty; otherwise it holds the
        ' Criteria.Value of each criterion in order, copied once into a list.
        Dim Codes As IEnumerable(Of String) = If(Infos Is Nothing OrElse Infos.Count = 0, Nothing, Infos.Select(Function(C) C.Criteria.Value).ToList())
        ' The more-info values go into an "Info" column read from PaymentMoreInfo over the same
        ' dates as Load, and "Info" is also the last detail column Build gets.
        If Not AddMoreInfo("Info", Codes, "PaymentMoreInfo", StartDate, EndDate) Then Return False
        ' KeepInfos runs once the Info column exists and before the other filters.
        KeepInfos(Infos)
        ' The payment types arrive as PTypes but fill KeepAll's Pays parameter.
        KeepAll(Shifts:=Shifts, Users:=Users, CDs:=CDs, PVs:=PVs, CCS:=CCS, TCCS:=TCCS, TCS:=TCS, CS:=CS, Pays:=PTypes)
        ' Its grouping list (message group EDCumul) holds criterion codes, as the more-info book's.
        Return Build(ToLevels(GReportMoreInfoBook.CriterionLevels, EReportCriteria.ERCMoreInfo, Grp1, Grp2), Detail, False, {"Day", "Shift", "PaymentTypeCode", "ContractCustomerCode", "Info"}, {"Quantity", "SAmount"})
    End Function

    ''' <summary>
    ''' Header returns True in every case; the more-info criteria take their lines through
    ''' HeaderInfos, not HeaderCriteria.
    ''' </summary>
    Public Function Header(ByVal Company As GData.GCompany, ByVal Infos As GCollectionGCriteria, ByVal Shifts As GCollectionGCriteria, ByVal Users As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria,
                           ByVal PVs As GCollectionGCriteria, ByVal CCS As GCollectionGCriteria, ByVal TCCS As GCollectionGCriteria, ByVal TCS As GCollectionGCriteria, ByVal CS As GCollectionGCriteria,
                           ByVal PTypes As GCollectionGCriteria, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal CalendarCode As GBString) As Boolean
        HeaderStart(Company, Nothing, StartDate, EndDate, CalendarCode)
        HeaderInfos(Infos)
        HeaderCriteria(EReportCriteria.ERCShift, Shifts) : HeaderCriteria(EReportCriteria.ERCUser, Users) : HeaderCriteria(EReportCriteria.ERCCashDesk, CDs)
        HeaderCriteria(EReportCriteria.ERCCashDeskModel, PVs) : HeaderCriteria(EReportCriteria.ERCContractCustomer, CCS) : HeaderCriteria(EReportCriteria.ERCContractCustomerType, TCCS)
        HeaderCriteria(EReportCriteria.ERCContractType, TCS) : HeaderCriteria(EReportCriteria.ERCContract, CS) : HeaderCriteria(EReportCriteria.ERCPaymentType, PTypes)
        Return True
    End Function

    ''' <summary>
    ''' Only Title reaches Show, with no graphic type, so the other arguments change nothing here.
    ''' </summary>
    Public Function Edit(ByVal Destination As Integer, ByVal Grp1 As ESaleBookGrpCriteria, ByVal Grp2 As ESaleBookGrpCriteria, ByVal Detail As Boolean, ByVal Title As GBString, ByVal CalendarCode As GBString) As Boolean
        Return Show(Title)
    End Function
End Class
