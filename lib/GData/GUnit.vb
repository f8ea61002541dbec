''' <summary>
''' A unit tickets are counted in (a day, 3 hours, a season, ...): NumberOfRefUnit reference units.
''' </summary>
Public Class GUnit
    Inherits GDataObject

    Public Code As New GBString
    Public CompanyCode As New GBString
    Public Label As New GBString
    Public ExternalRef As New GBString
    Public RefUnit As GDeclaration.ERefUnit
    Public NumberOfRefUnit As New GBLong

    Public Sub New()
        ' Unit rows are keyed by CompanyCode then Code, so the same Code may exist once per
        ' company.
        MyBase.New("Unit", "CompanyCode,Code")
    End Sub

    Public Shared Function FindByExternalRef(ByVal Ref As GBString) As GGenericCollection(Of GUnit)
        Return ByExternalRef(Of GUnit)(Ref)
    End Function

    Public Shared Function MakeItemListWithoutCode(ByVal Company As GCompany, ByVal WithEmpty As Boolean) As GItemList
        ' Only units of the given company are listed, shown by Label and ordered by it, filtered
        ' on Company.Code.
        Return ItemList(Of GUnit)(WithEmpty, "Label", "CompanyCode=?", Company.Code.Value)
    End Function

    Public Shared Function FindBestLabel(ByVal Company As GBString, ByVal Code As GBString, ByVal Language As GDeclaration.EListLanguage, ByRef Label As GLabelView) As Boolean
        ' The key values go in the same order as the base keys, company then code.
        Return LabelOf(Of GUnit)(Language, Label, Company.Value, Code.Value)
    End Function
End Class
