''' <summary>
''' The DTA integration check: the sales of the period that came from orders (their order code),
''' per order, with what each gave in quantity and amount.
''' </summary>
Public Class GReportDTAOrder
    Inherits GReportBook

    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            Return EReportType.ERTDTAOrderCheck
        End Get
    End Property

    Public Function Make(ByVal Company As GBString, ByVal StartDate As GBDate, ByVal EndDate As GBDate) As Boolean
        If Not Load("SaleOperation", Company.Value, StartDate, EndDate, Nothing, GReportSaleBook.SaleWhere & " AND COALESCE(O.OrderCode, '') <> ''") Then Return False
        Return Build({ESaleBookGrpCriteria.ESBGOrder}, True, False, {"Day", "Shift", "TicketCode", "TicketLabel", "ExternalRef"}, {"Quantity", "SAmount"})
    End Function

    Public Function Header(ByVal Company As GData.GCompany, ByVal StartDate As GBDate, ByVal EndDate As GBDate) As Boolean
        HeaderStart(Company, Nothing, StartDate, EndDate)
        Return True
    End Function

    Public Function Edit(ByVal Destination As GUI.GReportViewer.DestinationEnum) As Boolean
        Return Show(Nothing)
    End Function
End Class
