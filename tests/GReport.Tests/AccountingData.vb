''' <summary>
''' The accounting of two days of a company of its own, as loading writes it (db/gaccount.sql),
''' with the reference data its tickets and customer need (db/gdata.sql):
''' 05/01/2024, shift D1-M1-U1-1: 2 AD (30 each, ticket numbers 100-101), 1 CH (20, number 103:
''' 102 skipped), the cancel of one AD of the first sale, 1 AD given free (reason FR, more-info
''' ADULT = yes), 1 AD on contract customer CC1 with card C7 (number 104), cash paid 80.
''' 06/01/2024, shift D2-M1-U2-1: 3 AD (90, numbers 200-202, order O1, card C7), the start cash of
''' 100, the refund of a keycard deposit (5, serial KC1), 2 CH on card C8 (numbers 203, 204), card
''' payment 85 (customer CC1, MI payment info RES = R1), cash paid 40.
''' AD: unit D1 (1 day), product type PT, customer type ADU, stat groups S1 and S3, ticket type TT.
''' CH: unit D6 (6 days of reference unit 2, day), customer type CHI, stat group S2, ticket type TT.
''' </summary>
Public Class AccountingData
    Public Shared ReadOnly Company As New GBString("R" & Now.ToString("HHmmssfff"))
    Public Shared ReadOnly Day1 As New Date(2024, 1, 5)
    Public Shared ReadOnly Day2 As New Date(2024, 1, 6)
    Private Shared Done As Boolean
    Private Shared ReadOnly Lock As New Object

    Public Shared Sub Ensure()
        SyncLock Lock
            If Not Done Then Insert()
        End SyncLock
    End Sub

    Private Shared Sub Insert()
        Dim Main As New GMDB, Acc As New GMDB
        Assert.True(Main.Init("GData"), GBGlobal.GB.Error.ToString())
        Assert.True(Acc.Init("GAccount"), GBGlobal.GB.Error.ToString())
        Dim C As String = Company.Value
        ' The companies of earlier runs go (the accounting program's log-in lists every company).
        Assert.True(Main.ExecuteQuery("DELETE FROM Company WHERE Name = 'Report test' AND Code <> ?", C), GBGlobal.GB.Error.ToString())
        Dim Ref As String() = {
            "INSERT INTO Company (Code, Name, FreeBookInfo1_Code) VALUES (?, 'Report test', 'ADULT')",
            "INSERT INTO Ticket (CompanyCode, Code, MinUnit, Label, Unit_Code, ProductType_Code, CustomerType_Code) VALUES (?, 'AD', 1, 'Adult day', 'D1', 'PT', 'ADU')",
            "INSERT INTO Ticket (CompanyCode, Code, MinUnit, Label, Unit_Code, ProductType_Code, CustomerType_Code) VALUES (?, 'CH', 1, 'Child week', 'D6', 'PT', 'CHI')",
            "INSERT INTO Unit (CompanyCode, Code, Label, RefUnit, NumberOfRefUnit) VALUES (?, 'D1', 'Day', 2, 1)",
            "INSERT INTO Unit (CompanyCode, Code, Label, RefUnit, NumberOfRefUnit) VALUES (?, 'D6', 'Six days', 2, 6)",
            "INSERT INTO GroupTicket (CompanyCode, Group_Type, Group_Code, Ticket_Code, Ticket_MinUnit) VALUES (?, '1', 'S1', 'AD', 1)",
            "INSERT INTO GroupTicket (CompanyCode, Group_Type, Group_Code, Ticket_Code, Ticket_MinUnit) VALUES (?, '1', 'S2', 'CH', 1)",
            "INSERT INTO GroupTicket (CompanyCode, Group_Type, Group_Code, Ticket_Code, Ticket_MinUnit) VALUES (?, '1', 'S3', 'AD', 1)",
            "INSERT INTO GroupTicket (CompanyCode, Group_Type, Group_Code, Ticket_Code, Ticket_MinUnit) VALUES (?, '3', 'TT', 'AD', 1)",
            "INSERT INTO GroupTicket (CompanyCode, Group_Type, Group_Code, Ticket_Code, Ticket_MinUnit) VALUES (?, '3', 'TT', 'CH', 1)",
            "INSERT INTO ContractCustomer (CompanyCode, Code, Name, CustomerType, ContractType, Contract_Code) VALUES (?, 'CC1', 'Hotel', 'ENT', 2, 'K1')",
            "INSERT INTO InfoList (CompanyCode, Code, Label, Type) VALUES (?, 'FREE', 'Free', 1)",
            "INSERT INTO MoreInfo (CompanyCode, Code, Label, InfoListCode) VALUES (?, 'FREASON', 'Free reason', 'FREE')"}
        For Each SQL As String In Ref
            Assert.True(Main.ExecuteQuery(SQL, C), GBGlobal.GB.Error.ToString())
        Next
        Shift(Acc, "S1", Day1, "U1", "D1")
        Shift(Acc, "S2", Day2, "U2", "D2")
        ' Sales: shift, ref, type, main ref, ticket, quantity, price, amount, first number, customer, card, order, deposit
        Sale(Acc, "S1", 1, 1, 0, "AD", 2, 30, 60, 100, "", "", "", False)
        Sale(Acc, "S1", 2, 1, 0, "CH", 1, 20, 20, 103, "", "", "", False)
        Sale(Acc, "S1", 3, 2, 1, "AD", 1, 30, 30, 0, "", "", "", False)
        Sale(Acc, "S1", 4, 1, 0, "AD", 1, 30, 0, 0, "", "", "", False)
        Sale(Acc, "S1", 5, 1, 0, "AD", 1, 30, 30, 104, "CC1", "C7", "", False)
        Sale(Acc, "S2", 1, 1, 0, "AD", 3, 30, 90, 200, "", "C7", "O1", False)
        Sale(Acc, "S2", 2, 6, 0, "", 0, 0, 100, 0, "", "", "", False)
        Sale(Acc, "S2", 3, 2, 0, "KC", 1, 5, 5, 0, "", "", "", True)
        Sale(Acc, "S2", 4, 1, 0, "CH", 1, 20, 20, 203, "", "C8", "", False)
        Sale(Acc, "S2", 5, 1, 0, "CH", 1, 20, 20, 204, "", "C8", "", False)
        MoreInfo(Acc, "SaleMoreInfo", "S1", 4, "FREASON", "FR")
        MoreInfo(Acc, "SaleMoreInfo", "S1", 4, "ADULT", "yes")
        MoreInfo(Acc, "SaleMoreInfo", "S2", 3, "SERIAL", "KC1")
        Payment(Acc, "S1", 10, "CASH", 80, "")
        Payment(Acc, "S2", 10, "CARD", 85, "CC1")
        Payment(Acc, "S2", 11, "CASH", 40, "")
        MoreInfo(Acc, "PaymentMoreInfo", "S2", 10, "RES", "R1")
        Assert.True(GRGlobal.GR.InitAccount(Company), GBGlobal.GB.Error.ToString())
        Done = True
    End Sub

    Friend Shared Sub Shift(ByVal Acc As GMDB, ByVal Ref As String, ByVal Day As Date, ByVal User As String, ByVal Desk As String)
        Assert.True(Acc.ExecuteQuery("INSERT INTO CashState (CompanyCode, InternalRef, UserCode, CashDeskCode, CashDeskModelCode, AccountingDate, PositionNumber) VALUES (?, ?, ?, ?, 'M1', ?, 1)",
                                     Company.Value, Company.Value & Ref, User, Desk, Day), GBGlobal.GB.Error.ToString())
    End Sub

    Friend Shared Sub Sale(ByVal Acc As GMDB, ByVal Shift As String, ByVal Ref As Integer, ByVal Type As Integer, ByVal Main As Integer, ByVal Ticket As String, ByVal Quantity As Integer,
                            ByVal Price As Double, ByVal Amount As Double, ByVal FirstNumber As Integer, ByVal Customer As String, ByVal Card As String, ByVal Order As String, ByVal Deposit As Boolean)
        Assert.True(Acc.ExecuteQuery("INSERT INTO SaleOperation (CompanyCode, CashState_InternalRef, InternalRef, MSaleOperation_InternalRef, OperationType, OperationDate, TicketCode, TicketLabel, TicketMinUnit, TicketUsage, " &
                                     "TicketQuantity, TicketPrice, Amount, RateTax, TaxAmount, NumFirstTicket, ContractCustomerCode, ClientCompanyCode, ClientCode, OrderCode, Deposit) VALUES (?, ?, ?, ?, ?, ?, ?, ?, 1, 1, ?, ?, ?, 20, ?, ?, ?, ?, ?, ?, ?)",
                                     Company.Value, Company.Value & Shift, Ref, Main, Type, If(Shift = "S1", Day1, Day2).AddHours(9 + Ref), Ticket, Ticket & " label", Quantity, Price, Amount,
                                     Math.Round(Amount - Amount / 1.2, 2), FirstNumber, Customer, If(Card = "", "", "CARDCO"), Card, Order, Deposit), GBGlobal.GB.Error.ToString())
    End Sub

    Private Shared Sub Payment(ByVal Acc As GMDB, ByVal Shift As String, ByVal Ref As Integer, ByVal Type As String, ByVal Amount As Double, ByVal Customer As String)
        Assert.True(Acc.ExecuteQuery("INSERT INTO PaymentOperation (CompanyCode, CashState_InternalRef, InternalRef, OperationType, OperationDate, PaymentTypeCode, Amount, ContractCustomerCode) VALUES (?, ?, ?, 20, ?, ?, ?, ?)",
                                     Company.Value, Company.Value & Shift, Ref, If(Shift = "S1", Day1, Day2).AddHours(18), Type, Amount, Customer), GBGlobal.GB.Error.ToString())
    End Sub

    Friend Shared Sub MoreInfo(ByVal Acc As GMDB, ByVal Table As String, ByVal Shift As String, ByVal Ref As Integer, ByVal Code As String, ByVal Info As String)
        Dim Prefix As String = If(Table = "SaleMoreInfo", "SaleOperation", "PaymentOperation")
        Assert.True(Acc.ExecuteQuery("INSERT INTO " & Table & " (" & Prefix & "_CompanyCode, " & Prefix & "_CashStateRef, " & Prefix & "_InternalRef, MoreInfoCompanyCode, MoreInfoCode, Info) VALUES (?, ?, ?, ?, ?, ?)",
                                     Company.Value, Company.Value & Shift, Ref, Company.Value, Code, Info), GBGlobal.GB.Error.ToString())
    End Sub

    ''' <summary>A criterion collection of one criterion: Values comma-separated, Include False to leave them out.</summary>
    Public Shared Function Criteria(ByVal Values As String, Optional ByVal Include As Boolean = True, Optional ByVal Code As String = "") As GCollectionGCriteria
        Dim Result As New GCollectionGCriteria
        Dim C As New GCriteria
        C.Value.Value = Values
        C.Egality.Value = Include
        C.Criteria.Value = Code
        Result.Add(C)
        Return Result
    End Function

    Public Shared Function Total(ByVal Table As DataTable, ByVal Column As String) As Double
        Return CDbl(Table.Select("RowType='T'")(0)(Column))
    End Function

    Public Shared Function Rows(ByVal Table As DataTable, ByVal RowType As String) As DataRow()
        Return Table.Select("RowType='" & RowType & "'")
    End Function

    ''' <summary>The rows of a type as column value -> measure.</summary>
    Public Shared Function Groups(ByVal Table As DataTable, ByVal RowType As String, ByVal Column As String, ByVal Measure As String) As Dictionary(Of String, Double)
        Return Rows(Table, RowType).ToDictionary(Function(R) CStr(R(Column)), Function(R) CDbl(R(Measure)))
    End Function
End Class
