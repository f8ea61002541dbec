''' <summary>
''' The values of the ticket being issued that its printing format prints (GPrintingFormat
''' fields): the sale program sets them for each ticket before it prepares the print.
''' </summary>
Partial Public Class GGData
    Public TicketToEdit As GTicket
    Public MainTicketToEdit As New GTicket
    Public LinkTicketCodesToEdit As New List(Of LinkTicketInfo)
    Public NumLinkTicketCodeToEdit As Short
    Public NumLinkTicketLabelToEdit As Short
    Public CompanyToEdit As New GBString
    Public UserToEdit As New GBString
    Public CashDeskToEdit As New GBString
    Public CashDeskModelToEdit As New GBString
    Public ContractCustomerToEdit As New GBString
    Public PriceGroupToEdit As New GBString
    Public VoucherToEdit As New GBString
    Public AccountingDateToEdit As New GBDate
    Public StartValidityDateToEdit As New GBDate
    Public StopValidityDateToEdit As New GBDate
    Public OperationDateToEdit As Date
    Public OrderNumberToEdit As String = ""
    Public UseTicketToEdit As Short
    Public QuantitySaleToEdit As Short
    Public NumTicketToEdit As Integer
    Public NumControlTicketToEdit As Integer
    Public NumMainControlTicketToEdit As Integer
    Public PriceToEdit As Double
    Public PriceEUROToEdit As String = ""
    Public UnitPrice As Double
    Public TaxRate As Double
    Public DiscountRateToEdit As Double
    ''' <summary>The sale's client (customer) values printed by name; the client's library fills them.</summary>
    Public ClientValuesToEdit As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>Forgets the previous sale's client values before the next ticket is prepared.</summary>
    Public Sub ResetAllClientValues()
        ClientValuesToEdit.Clear()
    End Sub
End Class
