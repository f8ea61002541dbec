''' <summary>
''' A customer type (consumer category: adult, child, ...), with its age range.
''' </summary>
Public Class GCustomerType
    Inherits GDataObject

    Public Code As New GBString
    Public CompanyCode As New GBString
    Public Label As New GBString
    Public ExternalRef As New GBString
    Public SortOrder As Integer
    Public AgeMin As Short
    Public AgeMax As Short

    Public Sub New()
        MyBase.New("CustomerType", "CompanyCode,Code")
    End Sub

    Public Shared Function FindByExternalRef(ByVal Ref As GBString) As GGenericCollection(Of GCustomerType)
        Return ByExternalRef(Of GCustomerType)(Ref)
    End Function

    Public Shared Function MakeItemListWithoutCode(ByVal Company As GCompany, ByVal WithEmpty As Boolean) As GItemList
        Return ItemList(Of GCustomerType)(WithEmpty, "Label", "CompanyCode=?", Company.Code.Value)
    End Function

    ''' <summary>The label in a language (else the own label) of the company's item Code; False when there is no such item.</summary>
    Public Shared Function FindBestLabel(ByVal Company As GBString, ByVal Code As GBString, ByVal Language As GDeclaration.EListLanguage, ByRef Label As GLabelView) As Boolean
        Return LabelOf(Of GCustomerType)(Language, Label, Company.Value, Code.Value)
    End Function

    Public Function Find(ByVal Company As GBString, ByVal Code As GBString) As Boolean
        Return LoadKey(Company.Value, Code.Value)
    End Function
End Class
