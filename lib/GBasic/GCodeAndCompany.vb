''' <summary>
''' The key of an item that belongs to a company: its code and the company's code.
''' </summary>
Public Class GCodeAndCompany
    Public Property Code() As String
    Public Property CompanyCode() As String

    Public Sub New(ByVal Code As String, ByVal CompanyCode As String)
        Me.Code = Code
        Me.CompanyCode = CompanyCode
    End Sub
End Class
