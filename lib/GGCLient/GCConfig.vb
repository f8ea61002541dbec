''' <summary>
''' The CRM settings of a company (table CConfig): InfoListCountry is the code of the info list
''' that holds the clients' countries; OrderCreditPaymentType (of OCreditPayment_CompanyCode) the
''' payment type of orders paid on the web; OSourceForQueue the order source whose orders queue.
''' </summary>
Public Class GCConfig
    Public CompanyCode As New GBString
    Public InfoListCountry As New GBString
    Public OrderCreditPaymentType As New GBString
    Public OCreditPayment_CompanyCode As New GBString
    Public OSourceForQueue As New GBString

    Friend DB As GMDB

    ''' <summary>Reads the settings of a company; False when it has none.</summary>
    Public Function Find(ByVal CompanyCode As GBString) As Boolean
        Dim Rows As DataTable = DB.Query("SELECT * FROM CConfig WHERE CompanyCode=?", {CompanyCode.Value})
        If Rows Is Nothing OrElse Rows.Rows.Count = 0 Then Return False
        Dim Row As DataRow = Rows.Rows(0)
        Me.CompanyCode.Value = CompanyCode.Value
        InfoListCountry.SQLToVB(Row("InfoListCountry"))
        OrderCreditPaymentType.SQLToVB(Row("OrderCreditPaymentType"))
        OCreditPayment_CompanyCode.SQLToVB(Row("OCreditPayment_CompanyCode"))
        OSourceForQueue.SQLToVB(Row("OSourceForQueue"))
        Return True
    End Function
End Class
