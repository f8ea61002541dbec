''' <summary>The stock state: per paper, what the central stock received up to the end date, what was printed
''' at the desks, and what remains.</summary>
Public Class GReportStockStateBook
    Inherits GReportStock

    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            Return EReportType.ERTStockStateBook
        End Get
    End Property

    Public Function Make(ByVal Company As GBString, ByVal EndDate As GBDate, ByVal StatusBar As GUI.GStatusBar) As Boolean
        If Not LoadStock(Company, Beginning, EndDate, True, StatusBar) Then Return False
        Drop("Sent")
        Return Build({ESaleBookGrpCriteria.ESBGPaper}, False, False, {}, {"Received", "Printed", "Remaining"})
    End Function
End Class
