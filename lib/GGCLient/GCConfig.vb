''' <summary>
''' The CRM settings of a company (table CConfig): InfoListCountry is the code of the info list
''' that holds the clients' countries.
''' </summary>
Public Class GCConfig
    Public CompanyCode As New GBString
    Public InfoListCountry As New GBString

    Friend DB As GMDB

    ''' <summary>Reads the settings of a company; False when it has none.</summary>
    Public Function Find(ByVal CompanyCode As GBString) As Boolean
        Dim Rows As DataTable = DB.Query("SELECT CompanyCode, InfoListCountry FROM CConfig WHERE CompanyCode=?", {CompanyCode.Value})
        If Rows Is Nothing OrElse Rows.Rows.Count = 0 Then Return False
        Me.CompanyCode.Value = CompanyCode.Value
        InfoListCountry.Value = If(IsDBNull(Rows.Rows(0)("InfoListCountry")), "", CStr(Rows.Rows(0)("InfoListCountry")).Trim())
        Return True
    End Function
End Class
