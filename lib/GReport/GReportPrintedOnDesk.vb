''' <summary>The stock printed on the desks up to the end date, per desk and paper.</summary>
Public Class GReportPrintedOnDesk
    Inherits GReportStock

    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            Return EReportType.ERTPrintedOnDesk
        End Get
    End Property

    Public Function Make(ByVal Company As GBString, ByVal EndDate As GBDate, ByVal StatusBar As GUI.GStatusBar) As Boolean
        If Not LoadStock(Company, Beginning, EndDate, False, StatusBar) Then Return False
        Return Build({ESaleBookGrpCriteria.ESBGCashDesk, ESaleBookGrpCriteria.ESBGPaper}, False, True, {}, {"Printed"})
    End Function
End Class
