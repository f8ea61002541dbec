''' <summary>
''' The configuration of the main database (its one Config row, Id 1): the season (StartDate to
''' EndDate), the French fiscal rule, the cash and term payment types, the currencies, the reserved
''' price group and the default language.
''' </summary>
Public Class GDConfig
    Inherits GDataObject

    Public Id As Integer = 1
    Public StartDate As New GBDate
    Public EndDate As New GBDate
    Public FrenchFiscalRule As Boolean
    Public UseControlTicketNumber As New GBBoolean
    Public CashPayment_Code As New GBString
    Public CashPayment_CompanyCode As New GBString
    Public TermPayment_Code As New GBString
    Public TermPayment_CompanyCode As New GBString
    Public MainCurrency_Code As New GBString
    Public MainCurrency_CompanyCode As New GBString
    Public SecondCurrency_Code As New GBString
    Public ReservedPriceGroup_Code As New GBString
    Public DefaultLanguage As GDeclaration.EListLanguage
    Public LongProductCode As Boolean

    Public Sub New()
        MyBase.New("Config", "Id")
    End Sub
End Class
