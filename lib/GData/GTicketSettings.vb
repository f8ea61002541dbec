''' <summary>
''' The sale settings of a ticket, kept both on the ticket (Ticket) and for each price group it is
''' sold in (ParamTicket, whose settings override the ticket's there).
''' </summary>
Public MustInherit Class GTicketSettings
    Inherits GDataObject

    Public Label As New GBString
    Public ExternalRef As New GBString
    Public CustomerType_Code As New GBString
    Public CustomerType_CompanyCode As New GBString
    Public ProductType_Code As New GBString
    Public ProductType_CompanyCode As New GBString
    Public Unit_Code As New GBString
    Public Unit_CompanyCode As New GBString
    Public Support_Code As New GBString
    Public Support_CompanyCode As New GBString
    Public TaxCode As New GBString
    Public Tax_CompanyCode As New GBString
    Public Calendar_Code As New GBString
    Public Calendar_CompanyCode As New GBString
    Public Calendar_Type As New GBLong
    Public DefaultPrice As New GBBoolean
    Public Duplicate As New GBBoolean
    Public CDuplicate As New GBBoolean
    Public CRetraining As New GBBoolean
    Public CRetrainingType As GDeclaration.ERetrainingType
    Public CSupport_Code As New GBString
    Public CSupport_CompanyCode As New GBString
    Public CVariableSupport As New GBBoolean
    Public VariableSupport As New GBBoolean
    Public DepositAllowed As New GBBoolean
    Public Discount As New GBBoolean
    Public DuplicatePrintingFormat_Code As New GBString
    Public DuplicatePrintingFormat_CompanyCode As New GBString
    Public Duration As New GBLong
    Public DurationUnit As GDeclaration.ERefUnit
    Public EndSeason As New GBBoolean
    Public LinkedCancelable As New GBBoolean
    Public OnePrinting As New GBBoolean
    Public PaylaterContractOver_Code As New GBString
    Public PaylaterContractOver_CompanyCode As New GBString
    Public PaylaterContractOver_Type As GDeclaration.ETicketPaylaterContractType
    Public PaylaterContractRefund_Code As New GBString
    Public PaylaterContractRefund_CompanyCode As New GBString
    Public PaylaterContractRefund_Type As GDeclaration.ETicketPaylaterContractType
    Public PermissionNumberOfUnits As New GBLong
    Public PermissionType As Integer
    Public PriceMode As GDeclaration.ETicketPriceMode
    Public Printable As New GBBoolean
    Public ProrataPrice As New GBBoolean
    Public RefundTicket_Code As New GBString
    Public RefundTicket_CompanyCode As New GBString
    Public RefundTicket_MinUnit As New GBLong
    Public ReloadGroupTicket_Code As New GBString
    Public ReloadGroupTicket_CompanyCode As New GBString
    Public SaleValidityRule As GDeclaration.ESaleValidityRule
    Public Status As Integer
    Public TomorrowSaleAllowed As New GBBoolean
    Public B2CRequired As New GBBoolean
    Public Valid As New GBBoolean
    Public ValidityDate As New GBDate
    Public ValidityDateType As GDeclaration.EValidityDateMode
    Public WithoutUsage As New GBBoolean

    Protected Sub New(ByVal Table As String, ByVal Keys As String)
        MyBase.New(Table, Keys)
    End Sub
End Class
