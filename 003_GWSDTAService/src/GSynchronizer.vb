''' <summary>
''' What must stay unique across the requests the service runs at the same time: the locks on
''' transactions, reservation numbers and contact numbers.
''' </summary>
Public Class GSynchronizer

  Private Shared ReadOnly _locks As New HashSet(Of String)
  Private Shared _lastReservationNumber As Long

  ''' <summary>
  ''' False when the id is locked already.
  ''' </summary>
  Public Shared Function Lock(ByVal id As String) As Boolean
    SyncLock _locks
      Return _locks.Add(id)
    End SyncLock
  End Function

  Public Shared Sub Unlock(ByVal id As String)
    SyncLock _locks
      _locks.Remove(id)
    End SyncLock
  End Sub

  ''' <summary>
  ''' The time it is drawn (yyMMddHHmmssfff), or one more than the last number when that is not
  ''' lower.
  ''' </summary>
  Public Shared Function GetNewReservationNumber() As String
    SyncLock _locks
      _lastReservationNumber = Math.Max(CLng(Now.ToString("yyMMddHHmmssfff")), _lastReservationNumber + 1)
      Return _lastReservationNumber.ToString
    End SyncLock
  End Function

  ''' <summary>
  ''' A new contact number of the company, drawn by the partner's cash desk: "&lt;cash desk&gt;-&lt;n&gt;".
  ''' </summary>
  Public Shared Function GetNewContactId(ByVal companyCode As GBString, ByVal cashDeskCode As GBString, ByVal mdb As GMDB) As String
    Dim table As DataTable = mdb.Query("SELECT nextval('ContactNumber')", Nothing)
    Return cashDeskCode.Value & "-" & table.Rows(0)(0).ToString
  End Function

End Class
