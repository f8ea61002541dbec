''' <summary>
''' What a contractor company's partners are served with (table Config).
''' </summary>
Public Class GConfig
    Public CompanyCode As New GBString
    Public ACType As GDeclaration.EControlType

    Friend Sub New(ByVal row As DataRow)
        CompanyCode.Value = GetString(row, "CompanyCode")
        ACType = CType(GetInteger(row, "ACType"), GDeclaration.EControlType)
    End Sub
End Class
