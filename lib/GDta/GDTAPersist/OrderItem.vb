Namespace GDTAPersist

    ''' <summary>
    ''' A booked item that is no ticket (a service); it can be cancelled in part.
    ''' </summary>
    Public Class OrderItem
        Inherits AbstractOrderItem

        ''' <summary>
        ''' Units cancelled so far, out of Quantity. UpdateCancelationData raises it in the
        ''' database, not in this object.
        ''' </summary>
        Public CanceledQuantity As Integer
        Public ReservationNumber As String
        Public ErrorCode As Integer
        Public ErrorMessage As String
        Public IsCanceled As Boolean

        ''' <summary>
        ''' True when ErrorCode is 0, which includes an item whose error code was never set.
        ''' </summary>
        Public ReadOnly Property SuccessfulFlag() As Boolean
            Get
                Return ErrorCode = 0
            End Get
        End Property

        ''' <summary>
        ''' Stored in column ItemType. AbstractOrderItem.FromRow builds an OrderItem for any
        ''' ItemType other than "T".
        ''' </summary>
        Protected Overrides ReadOnly Property ItemType() As String
            Get
                Return "O"
            End Get
        End Property

        Protected Overrides Sub GetColumns(ByVal values As Dictionary(Of String, Object))
            MyBase.GetColumns(values)
            values("CanceledQuantity") = CanceledQuantity
            values("ReservationNumber") = ReservationNumber
            values("ErrorCode") = ErrorCode
            values("ErrorMessage") = ErrorMessage
            values("IsCanceled") = IsCanceled
        End Sub

        Protected Overrides Sub SetColumns(ByVal row As DataRow)
            MyBase.SetColumns(row)
            CanceledQuantity = GetInteger(row, "CanceledQuantity")
            ReservationNumber = GetString(row, "ReservationNumber")
            ErrorCode = GetInteger(row, "ErrorCode")
            ErrorMessage = GetString(row, "ErrorMessage")
            IsCanceled = GetBoolean(row, "IsCanceled")
        End Sub

        ''' <summary>
        ''' Adds quantity to the stored item's cancelled quantity; once all of it is cancelled the
        ''' item is cancelled.
        ''' </summary>
        Public Shared Function UpdateCancelationData(ByVal partner As GPartner, ByVal id As String, ByVal quantity As Integer, ByVal mdb As GMDB, ByVal ownTransaction As Boolean) As Boolean
            ' A single statement adds to the count and sets the flag. Both marks take the same
            ' quantity. With Quantity 5 and 3 already cancelled, cancelling 2 gives
            ' CanceledQuantity 5 and IsCanceled true. It matches the item by partner and id only.
            Return mdb.ExecuteQuery("UPDATE DTAOrderItem SET CanceledQuantity = CanceledQuantity + ?, IsCanceled = (CanceledQuantity + ? >= Quantity) WHERE Partner_CompanyCode = ? AND Partner_Code = ? AND Id = ?", _
                                    New Object() {quantity, quantity, partner.CompanyCode.Value, partner.Code.Value, id})
        End Function
    End Class

End Namespace
