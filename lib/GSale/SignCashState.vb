''' <summary>
''' The data that certifies a shift under the French fiscal rule: its internal reference, then,
''' for each signed operation in the order written, quantity, amount and tax rate. The sale side
''' signs it when it writes a transaction; the accounting rebuilds it from the loaded operations
''' and verifies the signature (HashSign).
''' </summary>
Public Class SignCashState
    Private ReadOnly mData As New System.Text.StringBuilder

    Public Sub New(ByVal InternalRef As String)
        mData.Append(Trim(InternalRef))
    End Sub

    Public Sub AddOperation(ByVal Quantity As Integer, ByVal Amount As Double, ByVal RateTax As Double)
        mData.Append("|").Append(Quantity.ToString(CultureInfo.InvariantCulture))
        mData.Append(";").Append(Amount.ToString("0.00", CultureInfo.InvariantCulture))
        mData.Append(";").Append(RateTax.ToString("0.00", CultureInfo.InvariantCulture))
    End Sub

    Public Function GetDataToSign() As String
        Return mData.ToString()
    End Function
End Class
