''' <summary>
''' The free book: the sales of the period given free (a reason of the company's free list among
''' their more-infos, or no amount), with the value of the tickets given, the reason and the
''' company's two free-book more-infos (FreeBookInfo1/2), grouped by up to three levels.
''' </summary>
Public Class GReportFreeBook
    Inherits GReportBook

    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            Return EReportType.ERTFreeBook
        End Get
    End Property

    Public Function Make(ByVal Company As GData.GCompany, ByVal Stats As GCollectionGCriteria, ByVal Shifts As GCollectionGCriteria, ByVal Users As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria,
                         ByVal PGs As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, ByVal Tickets As GCollectionGCriteria, ByVal Units As GCollectionGCriteria, ByVal ProductTypes As GCollectionGCriteria,
                         ByVal CustomerTypes As GCollectionGCriteria, ByVal Validities As GCollectionGCriteria, ByVal Types As GCollectionGCriteria, ByVal Accs As GCollectionGCriteria, ByVal Frees As GCollectionGCriteria,
                         ByVal Info1s As GCollectionGCriteria, ByVal Info2s As GCollectionGCriteria, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal CalendarCode As GBString,
                         ByVal Grp1 As ESaleBookGrpCriteria, ByVal Grp2 As ESaleBookGrpCriteria, ByVal Grp3 As ESaleBookGrpCriteria, ByVal Detail As Boolean, ByVal DetailGroup As Boolean, ByVal StatusBar As GUI.GStatusBar) As Boolean
        ' All sales of the period are loaded first, and the free ones are picked out below.
        If Not Load("SaleOperation", Company.Code.Value, StartDate, EndDate, StatusBar, GReportSaleBook.SaleWhere) Then Return False
        ' Codes of the company's more-infos whose info list is of the free type. These codes make
        ' up the Free column.
        Dim FreeInfos As DataTable = GR.QueryReference("SELECT M.Code FROM MoreInfo M JOIN InfoList L ON L.CompanyCode=M.CompanyCode AND L.Code=M.InfoListCode WHERE M.CompanyCode=? AND L.Type=?",
                                                       Company.Code.Value, CInt(GData.GDeclaration.EInfoListType.EFree))
        ' A failed query stops Make with False before any column is added.
        If FreeInfos Is Nothing Then Return False
        ' All three more-info columns are added before the loop below, which reads Free. Info1 and
        ' Info2 each take the single code the company sets for them.
        If Not AddMoreInfo("Free", FreeInfos.Rows.Cast(Of DataRow)().Select(Function(R) Text(R(0))), "SaleMoreInfo", StartDate, EndDate) Then Return False
        If Not AddMoreInfo("Info1", {Company.FreeBookInfo1_Code.Value}, "SaleMoreInfo", StartDate, EndDate) Then Return False
        If Not AddMoreInfo("Info2", {Company.FreeBookInfo2_Code.Value}, "SaleMoreInfo", StartDate, EndDate) Then Return False
        ' Filled only for the rows the loop keeps.
        mRows.Columns.Add("Value", GetType(Double))
        ' Runs backwards because rows are removed by index. A forward loop would skip the row that
        ' follows each removal.
        For i As Integer = mRows.Rows.Count - 1 To 0 Step -1
            Dim Row As DataRow = mRows.Rows(i)
            ' A row is dropped only when it has no free reason and a nonzero amount. An amount of
            ' 0 with no reason is kept, an amount of 12 with a reason is kept, and an amount of 12
            ' without a reason is dropped.
            If Text(Row("Free")) = String.Empty AndAlso CDbl(Row("Amount")) <> 0 Then
                mRows.Rows.RemoveAt(i)
            Else
                ' Value is what the tickets were worth, not what was paid: 3 tickets at 8.5 give
                ' 25.5 even when Amount is 0.
                Row("Value") = CDbl(Row("Quantity")) * CDbl(Row("TicketPrice"))
            End If
        Next
        ' The criteria filter only the rows already found free.
        KeepAll(Stats:=Stats, Shifts:=Shifts, Users:=Users, PVs:=PVs, PGs:=PGs, CDs:=CDs, Tickets:=Tickets, Units:=Units, ProductTypes:=ProductTypes, CustomerTypes:=CustomerTypes,
                Validities:=Validities, Types:=Types, Accs:=Accs)
        ' The free reason and the two infos filter on the columns that AddMoreInfo added.
        Keep(Frees, "Free") : Keep(Info1s, "Info1") : Keep(Info2s, "Info2")
        ' Quantity and Value are summed, Amount is not, and the detail shows the reason and both
        ' infos.
        Return Build({Grp1, Grp2, Grp3}, Detail, DetailGroup, {"Day", "Shift", "TicketCode", "TicketLabel", "Free", "Info1", "Info2"}, {"Quantity", "Value"})
    End Function

    Public Function Header(ByVal Company As GData.GCompany, ByVal SCompanys As String, ByVal Stats As GCollectionGCriteria, ByVal Shifts As GCollectionGCriteria, ByVal Users As GCollectionGCriteria,
                           ByVal PVs As GCollectionGCriteria, ByVal PGs As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, ByVal Tickets As GCollectionGCriteria, ByVal Units As GCollectionGCriteria,
                           ByVal ProductTypes As GCollectionGCriteria, ByVal CustomerTypes As GCollectionGCriteria, ByVal Validities As GCollectionGCriteria, ByVal Types As GCollectionGCriteria, ByVal Accs As GCollectionGCriteria,
                           ByVal Frees As GCollectionGCriteria, ByVal Info1s As GCollectionGCriteria, ByVal Info2s As GCollectionGCriteria, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal CalendarCode As GBString) As Boolean
        ' Like the cancel book, the free book passes the calendar code to the header.
        HeaderStart(Company, SCompanys, StartDate, EndDate, CalendarCode)
        HeaderCriteria(EReportCriteria.ERCStatGroup, Stats) : HeaderCriteria(EReportCriteria.ERCShift, Shifts) : HeaderCriteria(EReportCriteria.ERCUser, Users)
        HeaderCriteria(EReportCriteria.ERCCashDeskModel, PVs) : HeaderCriteria(EReportCriteria.ERCPriceGroup, PGs) : HeaderCriteria(EReportCriteria.ERCCashDesk, CDs)
        HeaderCriteria(EReportCriteria.ERCTicket, Tickets) : HeaderCriteria(EReportCriteria.ERCUnit, Units) : HeaderCriteria(EReportCriteria.ERCProductType, ProductTypes)
        HeaderCriteria(EReportCriteria.ERCCustomerType, CustomerTypes) : HeaderCriteria(EReportCriteria.ERCValidity, Validities) : HeaderCriteria(EReportCriteria.ERCGRPTicketType, Types)
        HeaderCriteria(EReportCriteria.ERCGRPTicketAcc, Accs) : HeaderCriteria(EReportCriteria.ERCFree, Frees) : HeaderCriteria(EReportCriteria.ERCFreeInfo1, Info1s)
        HeaderCriteria(EReportCriteria.ERCFreeInfo2, Info2s)
        Return True
    End Function

    Public Function Edit(ByVal Company As GData.GCompany, ByVal Destination As Integer, ByVal Grp1 As ESaleBookGrpCriteria, ByVal Grp2 As ESaleBookGrpCriteria, ByVal Grp3 As ESaleBookGrpCriteria,
                         ByVal Companys As GBString, ByVal Detail As Boolean, ByVal DetailGroup As Boolean, ByVal Title As GBString, ByVal CalendarCode As GBString, ByVal GType As EGraphicType) As Boolean
        ' Only Title and GType reach Show. The rows shown come from the earlier Make on this
        ' instance.
        Return Show(Title, GType)
    End Function
End Class
