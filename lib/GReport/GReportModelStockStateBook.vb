''' <summary>The stock state per cash desk model: the papers printed at the desks of each model up to the end date.</summary>
Public Class GReportModelStockStateBook
    Inherits GReportStock

    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            Return EReportType.ERTModelStockStateBook
        End Get
    End Property

    Public Function Make(ByVal Company As GBString, ByVal EndDate As GBDate, ByVal StatusBar As GUI.GStatusBar) As Boolean
        If Not LoadStock(Company, Beginning, EndDate, False, StatusBar) Then Return False
        Return Build({ESaleBookGrpCriteria.ESBGCashDeskModel, ESaleBookGrpCriteria.ESBGPaper}, False, True, {}, {"Printed"})
    End Function
End Class
