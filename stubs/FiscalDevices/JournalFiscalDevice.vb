' Stand-in for a fiscal printer, which can't be had here: it keeps its receipt journal in a text
' file, one line per shift event, receipt, item and payment.

''' <summary>
''' A fiscal device whose journal is a text file. A receipt is refused when it is not opened
''' first, and its lines are written only when it is closed with items that add up (a receipt
''' is one whole in a fiscal journal).
''' </summary>
Public Class JournalFiscalDevice
    Implements IFiscalDevice, IShift

    Private ReadOnly mJournal As String
    Private mReceipt As List(Of String)
    Private mItemsTotal As Decimal
    Private mPaymentsTotal As Decimal

    Public Sub New(ByVal journal As String)
        mJournal = journal
    End Sub

    Private Shared Function Amount(ByVal d As Decimal) As String
        Return d.ToString("0.00", CultureInfo.InvariantCulture)
    End Function

    Private Function Write(ByVal ParamArray lines As String()) As MethodResult
        Try
            Dim folder As String = Path.GetDirectoryName(mJournal)
            If folder <> "" Then Directory.CreateDirectory(folder)
            File.AppendAllLines(mJournal, lines)
            Return New MethodResult(True, "")
        Catch ex As Exception
            Return New MethodResult(False, ex.Message)
        End Try
    End Function

    Public Function OpenShift(ByVal cashier As Cashier) As MethodResult Implements IShift.OpenShift
        Return Write(String.Format("{0:yyyy-MM-dd HH:mm:ss} SHIFT OPEN cashier={1} ({2}) shift={3}", Now, cashier.Code, cashier.Name, cashier.ShiftId))
    End Function

    Public Function CloseShift() As MethodResult Implements IShift.CloseShift
        Return Write(String.Format("{0:yyyy-MM-dd HH:mm:ss} SHIFT CLOSE", Now))
    End Function

    Public Function EndOfDay() As MethodResult Implements IFiscalDevice.EndOfDay
        Return Write(String.Format("{0:yyyy-MM-dd HH:mm:ss} END OF DAY", Now))
    End Function

    Public Function OpenTransaction(ByVal data As TransactionData) As MethodResult Implements IFiscalDevice.OpenTransaction
        If mReceipt IsNot Nothing Then Return New MethodResult(False, "A receipt is already open")
        mReceipt = New List(Of String)
        mItemsTotal = 0
        mPaymentsTotal = 0
        mReceipt.Add(String.Format("{0:yyyy-MM-dd HH:mm:ss} RECEIPT {1} date={2:yyyy-MM-dd HH:mm:ss} voucher={3} duplicate={4} contact={5}",
            Now, data.TransactionId, data.TransactionDate, data.Voucher, data.IsDuplicate, If(data.Contact Is Nothing, "", data.Contact.Name)))
        Return New MethodResult(True, "")
    End Function

    Public Function AddItem(ByVal item As SkiItem) As MethodResult Implements IFiscalDevice.AddItem
        If mReceipt Is Nothing Then Return New MethodResult(False, "No receipt open")
        mItemsTotal += item.Amount
        mReceipt.Add(String.Format("  ITEM {0} '{1}' qty={2} unit={3} amount={4} tax={5} serials={6}",
            item.Code, item.Description, item.SerialNumbers.Length, Amount(item.UnitPrice), Amount(item.Amount), item.TaxId, String.Join(",", item.SerialNumbers)))
        Return New MethodResult(True, "")
    End Function

    Public Function AddPayment(ByVal payment As Payment) As MethodResult Implements IFiscalDevice.AddPayment
        If mReceipt Is Nothing Then Return New MethodResult(False, "No receipt open")
        mPaymentsTotal += payment.Amount
        mReceipt.Add(String.Format("  PAYMENT {0} {1} '{2}' amount={3}{4}", payment.Type, payment.Code, payment.Description, Amount(payment.Amount),
            If(payment.ForeignCurrencyAmount Is Nothing, "", " " & Amount(payment.ForeignCurrencyAmount.Amount) & " " & payment.ForeignCurrencyAmount.CurrencyIso)))
        Return New MethodResult(True, "")
    End Function

    Public Function CloseTransaction() As MethodResult Implements IFiscalDevice.CloseTransaction
        If mReceipt Is Nothing Then Return New MethodResult(False, "No receipt open")
        Dim lines As List(Of String) = mReceipt
        mReceipt = Nothing
        If mPaymentsTotal <> mItemsTotal Then Return New MethodResult(False, "Payments " & Amount(mPaymentsTotal) & " do not match the items " & Amount(mItemsTotal))
        lines.Add("  TOTAL " & Amount(mItemsTotal))
        Return Write(lines.ToArray())
    End Function
End Class
