''' <summary>
''' A user (cashier) of a company: password, administrator flags, rights (CashierRight rows) and the
''' mail alerts they asked for.
''' </summary>
Public Class GCashier
    Inherits GDataObject

    Public Code As New GBString
    Public CompanyCode As New GBString
    Public Name As New GBString
    Public Surname As New GBString
    Public Password As New GBString
    Public Mail As New GBString
    Public Admin As New GBBoolean
    Public SuperAdmin As New GBBoolean
    Public ExportMailAlert As GCashier.EMailAdvertType
    Public ComptaMailAlert As GCashier.EMailAdvertType

    Public Sub New()
        MyBase.New("Cashier", "CompanyCode,Code")
    End Sub

    ''' <summary>
    ''' Mail alerts a cashier asks for (ExportMailAlert, ComptaMailAlert): on success, on error or
    ''' both; a cashier with EBoth is mailed on either.
    ''' </summary>
    Public Enum EMailAdvertType
        ENone = 0
        TEmail_Export_Success = 1
        OnEveryVerification = 1
        TEmail_Export_Error = 2
        OnError = 2
        EBoth = 3
    End Enum

    ''' <summary>True when the cashier holds the right (a row of CashierRight, compared without case).</summary>
    Public Function Allow(ByVal RightCode As String) As Boolean
        Return GDB.Scalar("SELECT COUNT(*) FROM CashierRight WHERE CompanyCode=? AND Cashier_Code=? AND lower(RightCode)=lower(?)", CompanyCode.Value, Code.Value, RightCode) > 0
    End Function

    Public Function IsAdmin() As Boolean
        Return Admin.Value OrElse SuperAdmin.Value
    End Function

    Public Function IsSuperAdmin() As Boolean
        Return SuperAdmin.Value
    End Function

    ''' <summary>Ends the cashier's session opened by GD.Connect.</summary>
    Public Sub Disconnect()
        If GD.Cashier Is Me Then GD.Cashier = Nothing
    End Sub

    ''' <summary>Items (code, label) of the company's cashiers.</summary>
    Public Shared Function MakeItemListWithoutCode(ByVal CompanyCode As GBString, ByVal WithEmpty As Boolean) As GItemList
        Return ItemList(Of GCashier)(WithEmpty, "Name", "CompanyCode=?", CompanyCode.Value)
    End Function
End Class
