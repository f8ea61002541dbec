' Reads, inserts and updates the per-desk counter row in SCashDesk, keyed by company code and cash
' desk code and holding the next ticket and invoice numbers. Add and update each build one SQL
' statement and run it through GGlobal.MDB. When GCommit is set they wrap it in a transaction of
' their own; otherwise they run inside whatever transaction the caller holds. On failure they fill
' the shared error record UpgradeSupport.GD.Error and return False. FindSCashDesk fills the
' caller's object through InitSCashDesk only when exactly one row matches.
Imports GBasic
Imports GData
Imports GSale
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Windows.Forms

Friend Class GMSCashDesk
    Public Function AddNewSCashDesk(ByVal SCashDesk As GSCashdesk, ByVal GCommit As Boolean) As Boolean

        Dim SQLInstruction As String
        Dim Result As Boolean

        Result = True
        ' The counter always starts at 1 for a new desk, whatever the caller set, and the caller's
        ' object keeps this value even if the insert fails.
        SCashDesk.NumTicket = 1

        SQLInstruction = "INSERT INTO SCashDesk (CompanyCode,CashDeskCode,NumTicket,NumInvoice)"
        SQLInstruction = SQLInstruction & " VALUES (" & SCashDesk.CompanyCode.VBtoSQL
        SQLInstruction = SQLInstruction & "," & SCashDesk.CashDeskCode.VBtoSQL
        SQLInstruction = SQLInstruction & "," & SCashDesk.NumTicket
        SQLInstruction = SQLInstruction & "," & SCashDesk.NumInvoice
        SQLInstruction = SQLInstruction & ")"
        ' If the transaction cannot be opened the query is skipped and Result stays False;
        ' EndTransaction receives the outcome either way.
        If GCommit Then Result = GGlobal.MDB.BeginTransaction()
        If Result Then Result = GGlobal.MDB.ExecuteQuery(SQLInstruction)
        If GCommit Then Call GGlobal.MDB.EndTransaction(Result)

        If Not (Result) Then
            UpgradeSupport.GD.Error.Class = "GSCashDesk"
            UpgradeSupport.GD.Error.Method = "AddNewSCashDesk"
            UpgradeSupport.GD.Error.Info = SCashDesk.CompanyCode.Value & " " & SCashDesk.CashDeskCode.Value
        End If
        AddNewSCashDesk = Result

    End Function

    Public Function UpdateSCashDesk(ByVal SCashDesk As GSCashdesk, ByVal GCommit As Boolean) As Boolean

        Dim SQLInstruction As String
        Dim Result As Boolean

        Result = True

        SQLInstruction = "UPDATE SCashDesk SET"
        SQLInstruction = SQLInstruction & " NumTicket=" & SCashDesk.NumTicket
        SQLInstruction = SQLInstruction & ", NumInvoice=" & SCashDesk.NumInvoice
        ' VBtoSQLEgal supplies the comparison together with the value, so the column name is
        ' followed directly by it.
        SQLInstruction = SQLInstruction & " WHERE CompanyCode" & SCashDesk.CompanyCode.VBtoSQLEgal
        SQLInstruction = SQLInstruction & " AND CashDeskCode" & SCashDesk.CashDeskCode.VBtoSQLEgal
        If GCommit Then Result = GGlobal.MDB.BeginTransaction()
        If Result Then Result = GGlobal.MDB.ExecuteQuery(SQLInstruction)
        If GCommit Then Call GGlobal.MDB.EndTransaction(Result)

        If Not (Result) Then
            UpgradeSupport.GD.Error.Class = "GMSCashDesk"
            UpgradeSupport.GD.Error.Method = "UpdateSCashDesk"
            UpgradeSupport.GD.Error.Info = SCashDesk.CompanyCode.Value & " " & SCashDesk.CashDeskCode.Value
        End If
        UpdateSCashDesk = Result

    End Function

    Public Function FindSCashDesk(ByVal CompanyCode As GBasic.GBString, ByVal CashDeskCode As GBasic.GBString, ByRef SCashDesk As GSCashdesk) As Boolean

        Dim SQLInstruction As String
        Dim MyResult As DAO.Recordset = Nothing
        Dim MyNbrLinkResult As Integer
        Dim Result As Boolean

        Result = True

        SQLInstruction = "SELECT CompanyCode,CashDeskCode,NumTicket,NumInvoice"
        SQLInstruction = SQLInstruction & " FROM SCashDesk"
        SQLInstruction = SQLInstruction & " WHERE CompanyCode" & CompanyCode.VBtoSQLEgal
        SQLInstruction = SQLInstruction & " AND CashDeskCode" & CashDeskCode.VBtoSQLEgal
        Result = GGlobal.MDB.ExecuteQueryWithResult(SQLInstruction, MyResult, MyNbrLinkResult)
        If Result Then
            ' Zero rows, or more than one, count as not found and leave SCashDesk unchanged; the
            ' recordset is closed in both branches.
            If MyNbrLinkResult <> 1 Then
                Result = False
            Else
                Call InitSCashDesk(MyResult, SCashDesk)
            End If
            MyResult.Close()
        End If
        FindSCashDesk = Result

    End Function

    Private Sub InitSCashDesk(ByVal MyResult As DAO.Recordset, ByRef SCashDesk As GSCashdesk)

        SCashDesk.CompanyCode.SQLToVB(MyResult.Fields("CompanyCode").Value)
        SCashDesk.CashDeskCode.SQLToVB(MyResult.Fields("CashDeskCode").Value)
        SCashDesk.NumTicket = MyResult.Fields("NumTicket").Value
        ' A NULL invoice number leaves the object's current NumInvoice as it was rather than
        ' resetting it.
        If Not IsDBNull(MyResult.Fields("NumInvoice").Value) Then SCashDesk.NumInvoice = MyResult.Fields("NumInvoice").Value

    End Sub
End Class
