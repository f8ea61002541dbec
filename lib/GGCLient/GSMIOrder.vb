''' <summary>
''' A more-info of an order part (table SMIOrder, under its part's InternalRef).
''' </summary>
Public Class GSMIOrder
    Public Companycode As New GBString
    Public MoreInfoCompanyCode As New GBString
    Public MoreInfoCode As New GBString
    Public Info As New GBString
    Public NumOrder As Integer

    Friend Sub Read(ByVal Row As DataRow)
        Companycode.SQLToVB(Row("CompanyCode"))
        MoreInfoCompanyCode.SQLToVB(Row("MoreInfoCompanyCode"))
        MoreInfoCode.SQLToVB(Row("MoreInfoCode"))
        Info.SQLToVB(Row("Info"))
        NumOrder = CInt(Row("NumOrder"))
    End Sub
End Class
