''' <summary>
''' A validity: a unit (same Code) for one usage (number of units), with its own label.
''' </summary>
Public Class GValidity
    Inherits GDataObject

    Public Code As New GBString
    Public CompanyCode As New GBString
    Public Usage As Short
    Public Label As New GBString
    Public ExternalRef As New GBString
    Public SortOrder As Integer

    Public Sub New()
        MyBase.New("Validity", "CompanyCode,Code,Usage")
    End Sub

    Public Shared Function FindByExternalRef(ByVal Ref As GBString) As GGenericCollection(Of GValidity)
        Return ByExternalRef(Of GValidity)(Ref)
    End Function

    ''' <summary>The label in a language (else the own label) of validity Code for Usage; False when there is none.</summary>
    Public Shared Function FindBestLabel(ByVal Company As GBString, ByVal Code As GBString, ByVal Usage As Short, ByVal Language As GDeclaration.EListLanguage, ByRef Label As GLabelView) As Boolean
        Return LabelOf(Of GValidity)(Language, Label, Company.Value, Code.Value, Usage)
    End Function
End Class
