''' <summary>
''' An operation of the connected shift (table SOperation): a sale, link, caution or voucher line,
''' a payment, or the transaction that groups them (TransactionCode).
''' </summary>
Public Class GSOperation

    ''' <summary>
    ''' Column names that AddNew and Update hand to GRecord for table SOperation.
    ''' RealNumberOfPrinted is not in the list, so these methods never write it to the row.
    ''' </summary>
    Friend Shared ReadOnly Fields As String() = {"CompanyCode", "InternalRef", "OperationType", "TransactionCode", "MainInternalRef", "CautionInternalRef", "OperationDate", "Label", "Amountlabel",
        "TicketCompanyCode", "TicketCode", "TicketLabel", "TicketMinUnit", "Usage", "Quantity", "LinkQuantity", "TicketPrice", "CurrencyTicketPrice", "Amount", "CurrencyAmount", "Difference",
        "DiscountRate", "TaxRate", "Deposit", "MainCurrencyCode", "CurrencyCode", "PaymentTypeCode", "PriceGroupCode", "StartValidityDate", "EndValidityDate", "NumFirstTicket", "NumControlTicket",
        "NumberOfPrinted", "NumberOfDuplicate", "Voucher", "ExternalRef", "ClientCompanyCode", "ClientCode", "ContractCustomerCode", "OrderCompanyCode", "OrderCode"}

    Public Property CompanyCode As New GBString
    Public Property InternalRef As Double
    Public Property OperationType As EOperation
    Public Property TransactionCode As Integer
    ''' <summary>The sale's main operation, for a link or a caution.</summary>
    Public Property MainInternalRef As Double
    ''' <summary>The operation that a caution (deposit) secures.</summary>
    Public Property CautionInternalRef As Double
    Public Property OperationDate As New GBDate
    Public Property Label As New GBString
    Public Property Amountlabel As New GBString
    Public Property TicketCompanyCode As New GBString
    Public Property TicketCode As New GBString
    Public Property TicketLabel As New GBString
    Public Property TicketMinUnit As Short
    Public Property Usage As Short
    Public Property Quantity As Integer
    Public Property LinkQuantity As Short
    Public Property TicketPrice As New GBDouble
    Public Property CurrencyTicketPrice As New GBDouble
    Public Property Amount As New GBDouble
    Public Property CurrencyAmount As New GBDouble
    Public Property Difference As New GBDouble
    Public Property DiscountRate As New GBDouble
    Public Property TaxRate As New GBDouble
    Public Property Deposit As New GBBoolean
    Public Property MainCurrencyCode As New GBString
    Public Property CurrencyCode As New GBString
    Public Property PaymentTypeCode As New GBString
    Public Property PriceGroupCode As New GBString
    Public Property StartValidityDate As New GBDate
    Public Property EndValidityDate As New GBDate
    Public Property NumFirstTicket As Integer
    Public Property NumControlTicket As Integer
    Public Property NumberOfPrinted As Integer
    Public Property NumberOfDuplicate As Integer
    ''' <summary>Tickets really printed while issuing; NumberOfPrinted is what is stored.</summary>
    Public Property RealNumberOfPrinted As Integer
    Public Property Voucher As New GBString
    Public Property ExternalRef As New GBString
    Public Property ClientCompanyCode As New GBString
    Public Property ClientCode As New GBString
    Public Property ContractCustomerCode As New GBString
    Public Property OrderCompanyCode As New GBString
    Public Property OrderCode As New GBString

    ''' <summary>
    ''' Both validity dates start null, so an operation gets no validity period unless the caller
    ''' sets one.
    ''' </summary>
    Public Sub New()
        StartValidityDate.SetDateNull()
        EndValidityDate.SetDateNull()
    End Sub

    ''' <summary>
    ''' Writes the operation into the connected shift, dated now. Without GCommit it is part of the
    ''' caller's transaction (GSL.BeginTransaction).
    ''' </summary>
    Public Function AddNew(Optional ByVal GCommit As Boolean = False) As Boolean
        ' The date is set here on every insert, so any OperationDate the caller set beforehand is
        ' overwritten.
        OperationDate.Value = Now
        ' The insert runs inside the lambda that GSL.Write is given, and its result is returned as
        ' it is. With GCommit False, nothing is committed here; the caller's transaction decides.
        Return GSLGlobal.GSL.Write(GCommit, Function(DB) GRecord.Insert(DB, "SOperation", Me, Fields))
    End Function

    Public Function Update(Optional ByVal GCommit As Boolean = False) As Boolean
        ' The row is found by InternalRef, which must hold the value of the row already written.
        ' Unlike AddNew, OperationDate is not refreshed here.
        Return GSLGlobal.GSL.Write(GCommit, Function(DB) GRecord.Update(DB, "SOperation", Me, Fields, {"InternalRef"}))
    End Function

    Public Function AddNewSSaleMoreInfo(ByVal MoreInfo As GSSaleMoreInfo, Optional ByVal GCommit As Boolean = False) As Boolean
        ' The child row gets column SOperation_InternalRef set to this operation's InternalRef,
        ' which the lambda reads when Write runs it. This operation must therefore carry its final
        ' InternalRef before its more-infos are added.
        Return GSLGlobal.GSL.Write(GCommit, Function(DB) GRecord.Insert(DB, "SSaleMoreInfo", MoreInfo, GSSaleMoreInfo.Fields, {"SOperation_InternalRef"}, {InternalRef}))
    End Function

    Public Function AddNewSPaymentMoreInfo(ByVal MoreInfo As GSPaymentMoreInfo, Optional ByVal GCommit As Boolean = False) As Boolean
        Return GSLGlobal.GSL.Write(GCommit, Function(DB) GRecord.Insert(DB, "SPaymentMoreInfo", MoreInfo, GSPaymentMoreInfo.Fields, {"SOperation_InternalRef"}, {InternalRef}))
    End Function

    Public Function AddNewSSaleSupport(ByVal SaleSupport As GSSaleSupport, Optional ByVal GCommit As Boolean = False) As Boolean
        Return GSLGlobal.GSL.Write(GCommit, Function(DB) GRecord.Insert(DB, "SSaleSupport", SaleSupport, GSSaleSupport.Fields, {"SOperation_InternalRef"}, {InternalRef}))
    End Function

    ''' <summary>
    ''' The operation's sale more-infos, by NumOrder: all of them, or (AllCodes False) those of
    ''' Code; NumOrder above 0 keeps only that one.
    ''' </summary>
    Public Function FindAllSSaleMoreInfos(ByRef List As List(Of GSSaleMoreInfo), ByVal AllCodes As Boolean, ByVal Code As GBString, ByVal NumOrder As Integer) As Boolean
        ' The placeholders are positional, so each clause added below must push its value onto
        ' Parameters in the same order.
        Dim SQL As String = "SELECT * FROM SSaleMoreInfo WHERE SOperation_InternalRef=?"
        Dim Parameters As New List(Of Object) From {InternalRef}
        ' With AllCodes True, Code is never read, so it may be Nothing.
        If Not AllCodes Then
            SQL &= " AND Code=?"
            Parameters.Add(Code.Value)
        End If
        ' A NumOrder of 0 or below adds no filter. For example, AllCodes False, Code "X" and
        ' NumOrder 2 give "... SOperation_InternalRef=? AND Code=? AND NumOrder=? ORDER BY
        ' NumOrder" with the parameters {InternalRef, "X", 2}.
        If NumOrder > 0 Then
            SQL &= " AND NumOrder=?"
            Parameters.Add(NumOrder)
        End If
        Dim Rows As DataTable = GSLGlobal.GSL.Query(SQL & " ORDER BY NumOrder", Parameters.ToArray())
        ' When the query fails, the result is False and List is left as the caller passed it. A
        ' query that finds no rows still returns True.
        If Rows Is Nothing Then Return False
        List = GRecord.ReadAll(Of GSSaleMoreInfo)(Rows, GSSaleMoreInfo.Fields)
        Return True
    End Function

    ''' <summary>
    ''' The label of a transaction: who it was sold to (contract customer, voucher, client, order),
    ''' the parts that are given joined by " - ".
    ''' </summary>
    Public Sub MakeTransactionLabel(ByVal bCancel As Boolean, ByVal bInvoice As Boolean, ByVal ContractCustomer As GData.GContractCustomer, ByVal Voucher As GBString,
                                    ByVal ClientCode As GBString, ByVal ClientLabel As GBString, ByVal OrderCode As GBString, ByVal OrderLabel As GBString)
        Dim Parts As New List(Of String)
        ' The code and name are joined by a space and trimmed, so one of them may be empty without
        ' leaving a stray space.
        If ContractCustomer IsNot Nothing Then Parts.Add(Trim(ContractCustomer.Code.Value & " " & ContractCustomer.Name.Value))
        For Each Part As GBString In {Voucher, ClientCode, ClientLabel, OrderCode, OrderLabel}
            ' Parts that are Nothing or empty are skipped. For example, with no contract customer,
            ' Voucher "V12", ClientCode "C3" and the rest empty, the label is "V12 - C3".
            If Part IsNot Nothing AndAlso Part.Value <> "" Then Parts.Add(Part.Value)
        Next
        ' The label is always replaced, and it becomes empty when no part is given.
        Label.Value = String.Join(" - ", Parts)
    End Sub

End Class
