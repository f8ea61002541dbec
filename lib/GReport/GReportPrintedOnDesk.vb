''' <summary>The paper stock report at an end date (see Make).</summary>
Public Class GReportPrintedOnDesk
    Inherits GReportBook

    Protected Overrides ReadOnly Property ReportType() As Integer
        Get
            Return EReportType.ERTPrintedOnDesk
        End Get
    End Property

    Public Function Make(ByVal Company As GBString, ByVal EndDate As GBDate, ByVal StatusBar As GUI.GStatusBar) As Boolean
        Return GR.Fail("Make", Me.GetType().Name)
    End Function

    Public Function Header(ByVal Company As GData.GCompany, ByVal SCompany As String, ByVal EndDate As GBDate) As Boolean
        HeaderStart(Company, SCompany, Nothing, EndDate)
        Return True
    End Function

    Public Function Edit(Optional ByVal Destination As Integer = 0) As Boolean
        Return Show(Nothing)
    End Function
End Class
