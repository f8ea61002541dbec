''' <summary>The stock sent to the desks up to the end date: each sending (its day and ticket numbers) per desk
''' and paper.</summary>
Public Class GReportSendOnDesk
    Inherits GReportStock

    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            Return EReportType.ERTSendOnDesk
        End Get
    End Property

    Public Function Make(ByVal Company As GBString, ByVal EndDate As GBDate, ByVal StatusBar As GUI.GStatusBar) As Boolean
        If Not LoadStock(Company, Beginning, EndDate, True, StatusBar) Then Return False
        Drop("Received") : Drop("Printed")
        Return Build({ESaleBookGrpCriteria.ESBGCashDesk, ESaleBookGrpCriteria.ESBGPaper}, True, True, {"Day", "NumFirstTicket", "LastNumber"}, {"Sent"})
    End Function
End Class
