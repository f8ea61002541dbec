''' <summary>
''' A shift loaded into accounting (table CashState), under the internal reference of its sale
''' cash state.
''' </summary>
Public Class GCashState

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
    ''' <summary>The sale cash state's status; EVSCashValidate once its day is validated.</summary>
    Public Property Status As Integer
    Public Property Signature As New GBString

    ''' <summary>Saves the row, in the caller's transaction if one is open (GA.BeginTransaction).</summary>
    Public Function Update() As Boolean
        Return GRecord.Update(GAGlobal.GA.DB, "CashState", Me, GSCashState.Fields, {"CompanyCode", "InternalRef"})
    End Function

End Class
