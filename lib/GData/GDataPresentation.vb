''' <summary>
''' How a company's items of one data kind are ordered when they are shown (by sort key or in the
''' order defined on each item).
''' </summary>
Public Class GDataPresentation
    Inherits GDataObject

    Public CompanyCode As New GBString
    Public DataType As GDeclaration.EDataType
    Public SortOrder As GDeclaration.ESortOrder

    Public Sub New()
        MyBase.New("DataPresentation", "CompanyCode,DataType")
    End Sub

    Public Function Find(ByVal Company As String, ByVal DataType As GDeclaration.EDataType) As Boolean
        Return LoadKey(Company, CInt(DataType))
    End Function
End Class
