''' <summary>The stock state per desk: for the papers stocked at the desks (Paper.CashDeskStock), what each desk
''' was sent up to the end date, printed, and keeps.</summary>
Public Class GReportDeskStockStateBook
    Inherits GReportStock

    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            Return EReportType.ERTDeskStockStateBook
        End Get
    End Property

    Public Function Make(ByVal Company As GBString, ByVal EndDate As GBDate, ByVal StatusBar As GUI.GStatusBar) As Boolean
        If Not LoadStock(Company, Beginning, EndDate, True, StatusBar) Then Return False
        Drop("Received")
        Dim Stocked As DataTable = GR.QueryReference("SELECT Code FROM Paper WHERE CompanyCode=? AND CashDeskStock", GR.CompanyCode.Value)
        If Stocked Is Nothing Then Return False
        Keep(PaperCriteria(Stocked), "Paper")
        Return Build({ESaleBookGrpCriteria.ESBGCashDesk, ESaleBookGrpCriteria.ESBGPaper}, False, True, {}, {"Sent", "Printed", "Remaining"})
    End Function
End Class
