''' <summary>
''' What a super administrator notes on a shift whose certification fails (table
''' CashStateIncident): one text a shift.
''' </summary>
Public Class GCashStateIncident
    Friend Shared ReadOnly Fields As String() = {"CompanyCode", "SCashState_InternalRef", "CreationDate", "Label"}
    Private Shared ReadOnly Keys As String() = {"CompanyCode", "SCashState_InternalRef"}

    Public Property CompanyCode As New GBString
    Public Property SCashState_InternalRef As New GBString
    Public Property CreationDate As New GBDate
    Public Property Label As New GBString

    ''' <summary>Writes the incident, created now.</summary>
    Public Function AddNew(Optional ByVal GCommit As Boolean = True) As Boolean
        CreationDate.Value = Now
        Return Done(GAGlobal.GA.Write(GCommit, Function(DB) GRecord.Insert(DB, "CashStateIncident", Me, Fields)))
    End Function

    Public Function Update(Optional ByVal GCommit As Boolean = True) As Boolean
        Return Done(GAGlobal.GA.Write(GCommit, Function(DB) GRecord.Update(DB, "CashStateIncident", Me, {"Label"}, Keys)))
    End Function

    Public Function Delete(Optional ByVal GCommit As Boolean = True) As Boolean
        Return Done(GAGlobal.GA.Write(GCommit, Function(DB) DB.ExecuteQuery("DELETE FROM CashStateIncident WHERE CompanyCode=? AND SCashState_InternalRef=?", GRecord.Values(Me, Keys))))
    End Function

    ''' <summary>A failure is also told in GD.Error, which the incident dialog shows.</summary>
    Private Shared Function Done(ByVal OK As Boolean) As Boolean
        If Not OK Then GD.Error.InitWithString(GBGlobal.GB.Error.message.Message, GBasic.GDeclaration.EErrorLevel.ELError, "GCashStateIncident")
        Return OK
    End Function
End Class
