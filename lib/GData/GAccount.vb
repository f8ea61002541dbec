''' <summary>
''' A bank account (IBAN Num) of a contract customer, with its bank.
''' </summary>
Public Class GAccount
    Inherits GDataObject

    Public Code As New GBString
    Public CompanyCode As New GBString
    Public Label As New GBString
    Public Num As New GBString
    Public BankName As New GBString
    Public BankBIC As New GBString
    Public BankAddress1 As New GBString
    Public BankAddress2 As New GBString
    Public BankPostCode As New GBString
    Public BankTown As New GBString
    Public BankCountry As New GBString

    Public Sub New()
        MyBase.New("Account", "CompanyCode,Code")
    End Sub
End Class
