''' <summary>
''' A sale cash state: one shift of a cashier on a cash desk, with its operations. It is kept in a
''' schema of the sale database of its own, named as the shift's file was named (GetFileName).
''' </summary>
Public Class GSCashState

    Friend Shared ReadOnly Fields As String() = {"CompanyCode", "InternalRef", "UserCode", "CashDeskCode", "CashDeskModelCode", "CreationDate", "AccountingDate", "PositionNumber", "NumFirstTicket", "NumLastTicket", "Status", "Signature"}

    Public Property CompanyCode As New GBString
    Public Property InternalRef As New GBString
    Public Property UserCode As New GBString
    Public Property CashDeskCode As New GBString
    Public Property CashDeskModelCode As New GBString
    Public Property CreationDate As New GBDate
    Public Property AccountingDate As New GBDate
    Public Property PositionNumber As Short
    Public Property NumFirstTicket As Integer
    Public Property NumLastTicket As Integer
    Public Property Status As ECashStateStatus
    Public Property Signature As New GBString

    Public Sub New()
        AccountingDate.SetDateNull()
    End Sub

    ''' <summary>
    ''' The name of the shift's schema: "C-U-M-D" (company, user, cash desk model, cash desk) while
    ''' the shift is open, "yyyyMMdd/C-U-M-D-position" once it is closed on its accounting date.
    ''' </summary>
    Friend ReadOnly Property SchemaName() As String
        Get
            If Status = ECashStateStatus.ECSS_PRECLOSE Then Return ShiftName(CompanyCode, UserCode, CashDeskModelCode, CashDeskCode)
            Return ShiftName(CompanyCode, UserCode, CashDeskModelCode, CashDeskCode, AccountingDate, PositionNumber)
        End Get
    End Property

    ''' <summary>The schema of a shift: the open one without AccountingDate, else a closed one.</summary>
    Friend Shared Function ShiftName(ByVal CompanyCode As GBString, ByVal UserCode As GBString, ByVal CashDeskModelCode As GBString, ByVal CashDeskCode As GBString,
                                     Optional ByVal AccountingDate As GBDate = Nothing, Optional ByVal PositionNumber As Short = 0) As String
        Dim Name As String = CompanyCode.Value & "-" & UserCode.Value & "-" & CashDeskModelCode.Value & "-" & CashDeskCode.Value
        If AccountingDate Is Nothing Then Return Name
        Return AccountingDate.DateFormatStringRevDB & "/" & Name & "-" & CStr(PositionNumber)
    End Function

    ''' <summary>
    ''' The shift's file name, as the cash programs name it:
    ''' GPath\DB\Company\[yyyyMMdd\]C-U-M-D[-position].mdb.
    ''' </summary>
    Public Function GetFileName() As String
        Return GBGlobal.GB.GPath & "\DB\" & CompanyCode.Value & "\" & SchemaName.Replace("/", "\") & ".mdb"
    End Function

    ''' <summary>
    ''' Saves the shift's row. It must be the shift GSL is connected to. With GCommit the write is
    ''' a transaction of its own; without, it is part of the caller's.
    ''' </summary>
    Public Function Update(Optional ByVal GCommit As Boolean = True) As Boolean
        Return GSLGlobal.GSL.Write(GCommit, Function(DB) GRecord.Update(DB, "SCashState", Me, Fields, {"InternalRef"}))
    End Function

    ''' <summary>
    ''' The data a shift signs: its sales, sale cancels, inflows and outflows, in the order they
    ''' were written.
    ''' </summary>
    Private Function DataToSign() As String
        Dim Signer As New SignCashState(InternalRef.Value)
        Dim Rows As DataTable = GSLGlobal.GSL.Query("SELECT Quantity, Amount, TaxRate FROM SOperation WHERE OperationType IN (?,?,?,?) ORDER BY InternalRef",
            GsaleNS.EOperationType.EOPSale, GsaleNS.EOperationType.EOPSaleCancel, GsaleNS.EOperationType.EOPInflow, GsaleNS.EOperationType.EOPOutFlow)
        If Rows Is Nothing Then Return Nothing
        For Each Row As DataRow In Rows.Rows
            Signer.AddOperation(CInt(Row("Quantity")), CDbl(Row("Amount")), CDbl(Row("TaxRate")))
        Next
        Return Signer.GetDataToSign()
    End Function

    ''' <summary>Signs the shift's operations as they stand (saved by the next Update).</summary>
    Public Function UpdateSignature() As Boolean
        Dim Data As String = DataToSign()
        If Data Is Nothing Then Return False
        Signature.Value = HashSign.Sign(Data)
        Return True
    End Function

    ''' <summary>True when the stored signature is the one of the shift's operations.</summary>
    Public Function VerifySignature() As Boolean
        Dim Data As String = DataToSign()
        Return Data IsNot Nothing AndAlso HashSign.Verify(Data, Signature.Value)
    End Function

    ''' <summary>
    ''' The operations of a transaction other than its payments and the transaction itself.
    ''' </summary>
    Public Function FindAllSOperationsFromTransactionEx(ByVal TransactionCode As Integer, ByVal Mode As FindFirstSOperationFromTransactionModeEnum, ByRef List As List(Of GSOperation)) As Boolean
        Return GSLGlobal.GSL.FindSOperations("TransactionCode=? AND OperationType NOT IN (?,?)", List, TransactionCode, EOperation.PAYMENT, EOperation.TRANSACTION)
    End Function

    Public Function FindAllPaymentOperationsFromTransaction(ByVal TransactionCode As Integer, ByRef List As List(Of GSOperation)) As Boolean
        Return GSLGlobal.GSL.FindSOperations("TransactionCode=? AND OperationType=?", List, TransactionCode, EOperation.PAYMENT)
    End Function

End Class
