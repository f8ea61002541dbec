' Stand-in for the fiscal-device interfaces (a fiscal printer and its shift), which can't be had
' here: the types the sale automat hands a fiscal device, as it calls them.

''' <summary>
''' A fiscal device: one receipt is OpenTransaction, AddItem per line, AddPayment per payment,
''' CloseTransaction.
''' </summary>
Public Interface IFiscalDevice
    Function OpenTransaction(ByVal data As TransactionData) As MethodResult
    Function AddItem(ByVal item As SkiItem) As MethodResult
    Function AddPayment(ByVal payment As Payment) As MethodResult
    Function CloseTransaction() As MethodResult
    Function EndOfDay() As MethodResult
End Interface

''' <summary>
''' A fiscal device that keeps shifts.
''' </summary>
Public Interface IShift
    Function OpenShift(ByVal cashier As Cashier) As MethodResult
    Function CloseShift() As MethodResult
End Interface

Public Class MethodResult
    Public ReadOnly Property MethodSuccessful As Boolean
    Public ReadOnly Property ErrorMessage As String

    Public Sub New(ByVal successful As Boolean, ByVal errorMessage As String)
        MethodSuccessful = successful
        Me.ErrorMessage = errorMessage
    End Sub
End Class

Public Enum ItemType
    Ticket
    Article
End Enum

Public Enum PaymentType
    Cash
    CreditOrDebitCart
    CustomerCredit
    Other
End Enum

Public Class Cashier
    Public ReadOnly Property Name As String
    Public ReadOnly Property Code As String
    Public ReadOnly Property ShiftId As String

    Public Sub New(ByVal name As String, ByVal code As String, ByVal shiftId As String)
        Me.Name = name
        Me.Code = code
        Me.ShiftId = shiftId
    End Sub
End Class

Public Class Contact
    Public ReadOnly Property Name As String
    Public ReadOnly Property Address1 As String
    Public ReadOnly Property Address2 As String
    Public ReadOnly Property Town As String
    Public ReadOnly Property PostCode As String
    Public ReadOnly Property Country As String
    Public ReadOnly Property TaxNumber As String

    Public Sub New(ByVal name As String, ByVal address1 As String, ByVal address2 As String, ByVal town As String, ByVal postCode As String, ByVal country As String, ByVal taxNumber As String)
        Me.Name = name
        Me.Address1 = address1
        Me.Address2 = address2
        Me.Town = town
        Me.PostCode = postCode
        Me.Country = country
        Me.TaxNumber = taxNumber
    End Sub
End Class

Public Class TransactionData
    Public ReadOnly Property TransactionDate As Date
    Public ReadOnly Property Voucher As String
    Public ReadOnly Property Contact As Contact
    Public ReadOnly Property IsDuplicate As Boolean
    Public ReadOnly Property TransactionId As String

    Public Sub New(ByVal transactionDate As Date, ByVal voucher As String, ByVal contact As Contact, ByVal isDuplicate As Boolean, ByVal transactionId As String)
        Me.TransactionDate = transactionDate
        Me.Voucher = voucher
        Me.Contact = contact
        Me.IsDuplicate = isDuplicate
        Me.TransactionId = transactionId
    End Sub
End Class

Public Class Discount
    Public ReadOnly Property Amount As Decimal
    Public ReadOnly Property Description As String

    Public Sub New(ByVal amount As Decimal, ByVal description As String)
        Me.Amount = amount
        Me.Description = description
    End Sub
End Class

''' <summary>
''' One receipt line; its quantity is the number of serial numbers (one per unit).
''' </summary>
Public Class SkiItem
    Public ReadOnly Property Id As String
    Public ReadOnly Property Code As String
    Public ReadOnly Property Description As String
    Public ReadOnly Property Comment As String
    Public ReadOnly Property UnitPrice As Decimal
    Public ReadOnly Property Amount As Decimal
    Public ReadOnly Property TaxId As String
    Public ReadOnly Property Type As ItemType
    Public ReadOnly Property Discount As Discount
    Public ReadOnly Property SerialNumbers As String()

    Public Sub New(ByVal id As String, ByVal code As String, ByVal description As String, ByVal comment As String, ByVal unitPrice As Decimal, ByVal amount As Decimal, ByVal taxId As String, ByVal type As ItemType, ByVal discount As Discount, ByVal serialNumbers As String())
        Me.Id = id
        Me.Code = code
        Me.Description = description
        Me.Comment = comment
        Me.UnitPrice = unitPrice
        Me.Amount = amount
        Me.TaxId = taxId
        Me.Type = type
        Me.Discount = discount
        Me.SerialNumbers = serialNumbers
    End Sub
End Class

Public Class ForeignCurrencyAmount
    Public ReadOnly Property Amount As Decimal
    Public ReadOnly Property CurrencyIso As String

    Public Sub New(ByVal amount As Decimal, ByVal currencyIso As String)
        Me.Amount = amount
        Me.CurrencyIso = currencyIso
    End Sub
End Class

Public Class Payment
    Public ReadOnly Property Amount As Decimal
    Public ReadOnly Property Type As PaymentType
    Public ReadOnly Property Code As String
    Public ReadOnly Property Description As String
    Public ReadOnly Property ForeignCurrencyAmount As ForeignCurrencyAmount
    Public ReadOnly Property Change As Decimal

    Public Sub New(ByVal amount As Decimal, ByVal type As PaymentType, ByVal code As String, ByVal description As String, ByVal foreignCurrencyAmount As ForeignCurrencyAmount, ByVal change As Decimal)
        Me.Amount = amount
        Me.Type = type
        Me.Code = code
        Me.Description = description
        Me.ForeignCurrencyAmount = foreignCurrencyAmount
        Me.Change = change
    End Sub
End Class
