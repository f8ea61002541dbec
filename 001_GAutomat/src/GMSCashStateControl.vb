' Stores and reads cash state control records in SCashStateControl, one per company and internal
' reference, holding user, desk, model, position, dates, first and last ticket numbers, status and
' turnover. AddNew and Update first copy every field but the turnover from the current cash state
' in UpgradeSupport.GSL.SCashState, so that state must be loaded before either call, and the
' caller contributes only the turnover. Both build one SQL statement, optionally open and close
' their own transaction, and record failures in UpgradeSupport.GD.Error. FindNumFirstTicket
' derives a first ticket number from the highest last ticket already recorded.
Imports GBasic
Imports GSale

Friend Class GMSCashStateControl

    ''' <summary>
    ''' The caller's field values are not inserted as they stand. Every field but the turnover is
    ''' first overwritten from the current cash state.
    ''' </summary>
    Public Function AddNewSCashStateControl(ByVal SCashStateControl As GSCashStateControl, ByVal GCommit As Boolean) As Boolean

        Dim SQLInstruction As String
        Dim Result As Boolean

        Result = True
        ' The copy writes into the caller's object, so after the call it reflects the cash state
        ' even if the insert fails.
        CopySCashStateToSCashStateControl(SCashStateControl)

        SQLInstruction = "Insert Into SCashStateControl (CompanyCode,InternalRef,UserCode,CashDeskCode,"
        SQLInstruction = SQLInstruction & "CashDeskModelCode,CreationDate,PositionNumber,AccountingDate,NumFirstTicket,"
        SQLInstruction = SQLInstruction & "NumLastTicket,Status,TurnOver)"
        SQLInstruction = SQLInstruction & " Values (" & SCashStateControl.CompanyCode.VBtoSQL
        SQLInstruction = SQLInstruction & "," & SCashStateControl.InternalRef.VBtoSQL
        SQLInstruction = SQLInstruction & "," & SCashStateControl.UserCode.VBtoSQL
        SQLInstruction = SQLInstruction & "," & SCashStateControl.CashDeskCode.VBtoSQL
        SQLInstruction = SQLInstruction & "," & SCashStateControl.CashDeskModelCode.VBtoSQL
        ' Dates are rendered for the database's BaseType, unlike the numeric fields, which are
        ' appended as they are.
        SQLInstruction = SQLInstruction & "," & SCashStateControl.CreationDate.DateTimeVBtoSQL(GGlobal.MDB.BaseType)
        SQLInstruction = SQLInstruction & "," & SCashStateControl.PositionNumber
        SQLInstruction = SQLInstruction & "," & SCashStateControl.AccountingDate.DateVBtoSQL(GGlobal.MDB.BaseType)
        SQLInstruction = SQLInstruction & "," & SCashStateControl.NumFirstTicket
        SQLInstruction = SQLInstruction & "," & SCashStateControl.NumLastTicket
        SQLInstruction = SQLInstruction & "," & SCashStateControl.Status
        SQLInstruction = SQLInstruction & "," & SCashStateControl.TurnOver.VBtoSQL
        SQLInstruction = SQLInstruction & ")"

        ' With GCommit False the statement runs inside the caller's transaction; with GCommit True
        ' a failed BeginTransaction skips the query and the method returns False.
        If GCommit Then Result = GGlobal.MDB.BeginTransaction()
        If Result Then Result = GGlobal.MDB.ExecuteQuery(SQLInstruction)
        If GCommit Then Call GGlobal.MDB.EndTransaction(Result)

        ' Only the internal reference and company code go into the error info, enough to identify
        ' the record the insert was for.
        If Not (Result) Then
            UpgradeSupport.GD.Error.Class = "GSCashStateControl"
            UpgradeSupport.GD.Error.Method = "AddNewSCashStateControl"
            UpgradeSupport.GD.Error.Info = SCashStateControl.InternalRef.Value & " " & SCashStateControl.CompanyCode.Value
        End If
        AddNewSCashStateControl = Result

    End Function

    ''' <summary>
    ''' Overwrites the keys as well as the data fields, so the row an update targets is the one
    ''' named by the current cash state, not by any key the caller set. TurnOver is the only field
    ''' left to the caller.
    ''' </summary>
    Private Sub CopySCashStateToSCashStateControl(ByRef SCashStateControl As GSCashStateControl)

        SCashStateControl.CompanyCode.Value = UpgradeSupport.GSL.SCashState.CompanyCode.Value
        SCashStateControl.InternalRef.Value = UpgradeSupport.GSL.SCashState.InternalRef.Value
        SCashStateControl.UserCode.Value = UpgradeSupport.GSL.SCashState.UserCode.Value
        SCashStateControl.CashDeskCode.Value = UpgradeSupport.GSL.SCashState.CashDeskCode.Value
        SCashStateControl.CashDeskModelCode.Value = UpgradeSupport.GSL.SCashState.CashDeskModelCode.Value
        SCashStateControl.PositionNumber = UpgradeSupport.GSL.SCashState.PositionNumber
        SCashStateControl.AccountingDate.Value = UpgradeSupport.GSL.SCashState.AccountingDate.Value
        SCashStateControl.CreationDate.Value = UpgradeSupport.GSL.SCashState.CreationDate.Value
        SCashStateControl.NumFirstTicket = UpgradeSupport.GSL.SCashState.NumFirstTicket
        SCashStateControl.NumLastTicket = UpgradeSupport.GSL.SCashState.NumLastTicket
        SCashStateControl.Status = UpgradeSupport.GSL.SCashState.Status

    End Sub

    ''' <summary>
    ''' Loads a full record by company code and internal reference through InitSCashStateControl;
    ''' the recordset is closed whether or not the row count matched.
    ''' </summary>
    Public Function FindSCashStateControlFromInternalRef(ByVal CompanyCode As GBasic.GBString, ByVal InternalRef As GBasic.GBString, ByRef SCashStateControl As GSCashStateControl) As Boolean

        Dim SQLInstruction As String
        Dim MyResult As DAO.Recordset = Nothing
        Dim MyNbrLinkResult As Integer
        Dim Result As Boolean

        Result = True

        SQLInstruction = "SELECT CompanyCode,InternalRef,UserCode,CashDeskCode,CashDeskModelCode,"
        SQLInstruction = SQLInstruction & "PositionNumber,CreationDate,AccountingDate,NumFirstTicket,NumLastTicket,Status,TurnOver"
        SQLInstruction = SQLInstruction & " FROM SCashStateControl "
        SQLInstruction = SQLInstruction & " WHERE CompanyCode" & CompanyCode.VBtoSQLEgal
        SQLInstruction = SQLInstruction & " AND InternalRef" & InternalRef.VBtoSQLEgal
        Result = GGlobal.MDB.ExecuteQueryWithResult(SQLInstruction, MyResult, MyNbrLinkResult)
        If Result Then
            ' Exactly one matching row is required; otherwise the method returns False and the
            ' caller's object is left untouched.
            If MyNbrLinkResult <> 1 Then
                Result = False
            Else
                Call InitSCashStateControl(MyResult, SCashStateControl)
            End If
            MyResult.Close()
        End If
        FindSCashStateControlFromInternalRef = Result

    End Function

    Public Function FindNumFirstTicket(ByVal CompanyCode As GBasic.GBString, ByVal UserCode As GBasic.GBString, ByVal CashDeskModelCode As GBasic.GBString, ByVal CashDeskCode As GBasic.GBString, ByRef NumFirstTicket As Integer) As Boolean

        Dim SQLInstruction As String
        Dim MyResult As DAO.Recordset = Nothing
        Dim MyNbrLinkResult As Integer
        Dim Result As Boolean

        Result = True

        ' Only rows of the same company, user, desk and model are considered; for example, a
        ' highest NumLastTicket of 41 gives a first ticket number of 42.
        SQLInstruction = "SELECT MAX(NumLastTicket) AS MaxNumLastTicket"
        SQLInstruction = SQLInstruction & " FROM SCashStateControl "
        SQLInstruction = SQLInstruction & " WHERE CompanyCode" & CompanyCode.VBtoSQLEgal
        SQLInstruction = SQLInstruction & " AND UserCode" & UserCode.VBtoSQLEgal
        SQLInstruction = SQLInstruction & " AND CashDeskCode" & CashDeskCode.VBtoSQLEgal
        SQLInstruction = SQLInstruction & " AND CashDeskModelCode" & CashDeskModelCode.VBtoSQLEgal

        Result = GGlobal.MDB.ExecuteQueryWithResult(SQLInstruction, MyResult, MyNbrLinkResult)
        If Result Then
            ' With no matching row MAX yields NULL: NumFirstTicket is still set to 1 but the
            ' method returns False, so a False result does not by itself mean the query failed.
            If IsDBNull(MyResult.Fields("MaxNumLastTicket").Value) Then
                NumFirstTicket = 1
                Result = False
            Else
                NumFirstTicket = CInt(MyResult.Fields("MaxNumLastTicket").Value) + 1
            End If
            MyResult.Close()
        End If
        FindNumFirstTicket = Result

    End Function

    ''' <summary>
    ''' Column names must match the SELECT list of FindSCashStateControlFromInternalRef; a column
    ''' absent there cannot be read from the recordset here.
    ''' </summary>
    Private Sub InitSCashStateControl(ByVal MyResult As DAO.Recordset, ByRef SCashStateControl As GSCashStateControl)

        SCashStateControl.CompanyCode.SQLToVB(MyResult.Fields("CompanyCode").Value)
        SCashStateControl.InternalRef.SQLToVB(MyResult.Fields("InternalRef").Value)
        SCashStateControl.UserCode.SQLToVB(MyResult.Fields("UserCode").Value)
        SCashStateControl.CashDeskCode.SQLToVB(MyResult.Fields("CashDeskCode").Value)
        SCashStateControl.CashDeskModelCode.SQLToVB(MyResult.Fields("CashDeskModelCode").Value)
        ' The accounting date of an open shift is not set yet (NULL) and reads as a null date; the
        ' other columns are expected to be filled.
        SCashStateControl.PositionNumber = MyResult.Fields("PositionNumber").Value
        SCashStateControl.AccountingDate.SQLToVB(MyResult.Fields("AccountingDate").Value)
        ' CreationDate is assigned directly, without the SQLToVB conversion used for the other
        ' typed columns.
        SCashStateControl.CreationDate.Value = MyResult.Fields("CreationDate").Value
        SCashStateControl.NumFirstTicket = MyResult.Fields("NumFirstTicket").Value
        SCashStateControl.NumLastTicket = MyResult.Fields("NumLastTicket").Value
        SCashStateControl.TurnOver.Value = MyResult.Fields("TurnOver").Value
        SCashStateControl.Status = MyResult.Fields("Status").Value

    End Sub

    Public Function UpdateSCashStateControl(ByVal SCashStateControl As GSCashStateControl, ByVal GCommit As Boolean) As Boolean

        Dim SQLInstruction As String
        Dim Result As Boolean

        Result = True

        ' As in the insert, the current cash state overwrites the caller's fields, including the
        ' CompanyCode and InternalRef used in the WHERE clause below.
        CopySCashStateToSCashStateControl(SCashStateControl)

        ' CreationDate is not in the SET list, so the creation time stored at insert is kept.
        SQLInstruction = "UPDATE SCashStateControl SET UserCode=" & SCashStateControl.UserCode.VBtoSQL
        SQLInstruction = SQLInstruction & ", CashDeskCode=" & SCashStateControl.CashDeskCode.VBtoSQL
        SQLInstruction = SQLInstruction & ", CashDeskModelCode=" & SCashStateControl.CashDeskModelCode.VBtoSQL
        SQLInstruction = SQLInstruction & ", PositionNumber=" & SCashStateControl.PositionNumber
        SQLInstruction = SQLInstruction & ", AccountingDate=" & SCashStateControl.AccountingDate.DateVBtoSQL(GGlobal.MDB.BaseType)
        SQLInstruction = SQLInstruction & ", NumFirstTicket=" & SCashStateControl.NumFirstTicket
        SQLInstruction = SQLInstruction & ", NumLastTicket=" & SCashStateControl.NumLastTicket
        SQLInstruction = SQLInstruction & ", Status=" & SCashStateControl.Status
        SQLInstruction = SQLInstruction & ", TurnOver=" & SCashStateControl.TurnOver.VBtoSQL
        ' Keys are matched, not set: company code and internal reference identify the row and are
        ' never rewritten by an update.
        SQLInstruction = SQLInstruction & " WHERE CompanyCode" & SCashStateControl.CompanyCode.VBtoSQLEgal
        SQLInstruction = SQLInstruction & " AND InternalRef" & SCashStateControl.InternalRef.VBtoSQLEgal
        If GCommit Then Result = GGlobal.MDB.BeginTransaction()
        If Result Then Result = GGlobal.MDB.ExecuteQuery(SQLInstruction)
        If GCommit Then Call GGlobal.MDB.EndTransaction(Result)

        If Not (Result) Then
            UpgradeSupport.GD.Error.Class = "GMSOperation"
            UpgradeSupport.GD.Error.Method = "UpdateSCashStateControl"
            UpgradeSupport.GD.Error.Info = SCashStateControl.InternalRef.Value
        End If
        UpdateSCashStateControl = Result

    End Function
End Class
