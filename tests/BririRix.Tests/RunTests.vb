''' <summary>
''' Batches run by GBatch.Run, as a host runs them, over rows the tests write into the sale
''' accounting, invoicing, client and main databases: one test a kind of export (the worker and
''' query builder of its type). Each test writes its rows on days of its own, and its batch runs
''' over those days.
''' </summary>
Public Class RunTests
    ''' <summary>
    ''' A plain string, because it is passed as a query parameter.
    ''' </summary>
    Private Shared ReadOnly Company As String = Library.Company
    Private Const G As EOperation = EOperation.EOGroup
    Private Const S As EOperation = EOperation.EOSum
    Private Const Sep As ERefInfoCode = ERefInfoCode.ERISeparator

    ''' <summary>
    ''' Tests use different day counts, so one test's rows do not fall inside another test's batch
    ''' period.
    ''' </summary>
    Private Shared Function Day(ByVal Ago As Integer) As Date
        Return Today.AddDays(-Ago)
    End Function

    ''' <summary>
    ''' If the statement fails, the library's last error text becomes the failure message.
    ''' </summary>
    Private Shared Sub Exec(ByVal DB As GBasic.GMDB, ByVal SQL As String, ByVal ParamArray Values() As Object)
        Assert.True(DB.ExecuteQuery(SQL, Values), GBGlobal.GB.Error.ToString())
    End Sub

    ''' <summary>A shift of the accounting database on a day, under a reference of its own.</summary>
    Private Shared Function Shift(ByVal Ago As Integer) As String
        ' Each shift gets a new CS reference, so two shifts on one day stay distinct.
        Dim Ref As String = Library.Code("CS").Value
        Exec(Library.Accounting, "INSERT INTO CashState (CompanyCode, InternalRef, UserCode, CashDeskCode, CashDeskModelCode, AccountingDate) VALUES (?, ?, 'ADM', 'D1', 'M1', ?)", Company, Ref, Day(Ago))
        Return Ref
    End Function

    ''' <summary>A sale (ticket, quantity, amount) in a shift of the accounting database.</summary>
    Private Shared Sub Sale(ByVal Table As String, ByVal Ref As String, ByVal InternalRef As Integer, ByVal Ago As Integer, ByVal Ticket As String, ByVal Quantity As Integer, ByVal Amount As Double, Optional ByVal Voucher As String = Nothing)
        ' The caller names the table (SaleOperation or OrderOperation). TicketPrice is Amount /
        ' Quantity, for example 60 / 2 = 30. Voucher stays Nothing for plain sales.
        Exec(Library.Accounting, "INSERT INTO " & Table & " (CompanyCode, CashState_InternalRef, InternalRef, OperationType, OperationDate, TicketCompanyCode, TicketCode, TicketMinUnit, TicketUsage, TicketQuantity, TicketPrice, Amount, CurrencyCode, Voucher) " &
             "VALUES (?, ?, ?, 1, ?, ?, ?, 1, 1, ?, ?, ?, 'EUR', ?)", Company, Ref, InternalRef, Day(Ago), Company, Ticket, Quantity, Amount / Quantity, Amount, Voucher)
    End Sub

    ''' <summary>The lines of a batch over the days From to To days ago, of one export of one table export.</summary>
    Private Shared Function Export(ByVal From As Integer, ByVal [To] As Integer, ByVal Type As EExportType, ByVal WorkingDate As EWorkingDate, ByVal ParamArray Cols() As Object) As String()
        ' Builds line, table export, export and batch as a chain of one each, runs the batch and
        ' returns the lines of its Batch.txt.
        Return Lines(NewBatch(From, [To], NewExport(NewTableExp(Type, WorkingDate, NewLine(Type, Cols)))))
    End Function

    <Fact>
    Public Sub Sales_by_ticket_sum_the_quantities_and_amounts_of_the_period()
        ' The shifts 12 and 10 days ago lie in the period 12 to 10; the one 13 days ago does not.
        ' AD sums to 2 + 1 = 3 and 60 + 30 = 90. CH gives 1 and 20. The 210 is left out.
        Dim Ref As String = Shift(12)
        Sale("SaleOperation", Ref, 1, 12, "AD", 2, 60)
        Sale("SaleOperation", Ref, 2, 12, "CH", 1, 20)
        Sale("SaleOperation", Shift(10), 1, 10, "AD", 1, 30)
        Sale("SaleOperation", Shift(13), 1, 13, "AD", 7, 210)

        ' Lines come out sorted on the first column, ascending, so AD comes before CH.
        Assert.Equal({"AD;3;90", "CH;1;20"}, Export(12, 10, EExportType.EETSale, EWorkingDate.EWDAccountingDate,
            ERefInfoCode.ERI_Ticket_ShortCode, G, "", Sep, G, ";", ERefInfoCode.ERIQuantity, S, "", Sep, G, ";", ERefInfoCode.ERIAmount, S, ""))
    End Sub

    <Fact>
    Public Sub Payments_by_payment_type_show_the_type_label()
        ' Payment types live in the main GData database, so the label column is read from there.
        Dim Main As New GBasic.GMDB
        Assert.True(Main.Init("GData"))
        Exec(Main, "INSERT INTO PaymentType (Code, CompanyCode, Label) VALUES ('CASH', ?, 'Cash'), ('CARD', ?, 'Credit card')", Company, Company)
        Dim Ref As String = Shift(15)
        ' Three payments on day 15: CASH 80 + 15 = 95 and CARD 30.
        Exec(Library.Accounting, "INSERT INTO PaymentOperation (CompanyCode, CashState_InternalRef, InternalRef, OperationType, OperationDate, PaymentTypeCode, Amount) VALUES " &
             "(?, ?, 1, 5, ?, 'CASH', 80), (?, ?, 2, 5, ?, 'CARD', 30), (?, ?, 3, 5, ?, 'CASH', 15)", Company, Ref, Day(15), Company, Ref, Day(15), Company, Ref, Day(15))

        ' Sorted ascending on the code, CARD comes before CASH.
        Assert.Equal({"CARD;Credit card;30", "CASH;Cash;95"}, Export(15, 15, EExportType.EETPayment, EWorkingDate.EWDAccountingDate,
            ERefInfoCode.ERI_PaymentType_Code, G, "", Sep, G, ";", ERefInfoCode.ERI_PaymentType_Label, G, "", Sep, G, ";", ERefInfoCode.ERIAmount, S, ""))
    End Sub

    <Fact>
    Public Sub Vouchers_of_a_ticket_limit_show_the_currency_label()
        ' Two vouchers: V1 on ticket AD for 50 and V2 on ticket CH for 20.
        Dim Ref As String = Shift(17)
        Sale("OrderOperation", Ref, 1, 17, "AD", 2, 50, "V1")
        Sale("OrderOperation", Ref, 2, 17, "CH", 1, 20, "V2")
        Dim Limit As New GLimit
        Limit.CompanyCode.Value = Company
        Limit.Code = Library.Code("M")
        Assert.True(Limit.AddNew(True))
        Dim C As New GLimitCriteria
        C.CompanyCode.Value = Company : C.Limit_Code.Value = Limit.Code.Value
        ' The only criterion compares the ticket with "AD1". The expected result shows that only
        ' V1, the AD sale, passes it.
        C.Criteria = ERefCriteria.ERCTicket : C.Comparison = EComparison.ECEgal : C.Val.Value = "AD1"
        Assert.True(GGlobal.MLimitCriteria.AddNew(C, True))
        ' The Euro label comes from the TCurrency row the Library constructor inserts.
        Dim L As GLine = NewLine(EExportType.EEVoucher, ERefInfoCode.ERIVoucher, G, "", Sep, G, ";", ERefInfoCode.ERI_Currency_Label, G, "", Sep, G, ";", ERefInfoCode.ERIAmount, S, "")

        ' The limit is given to NewTableExp, which stores its code in Limit_Code.
        Assert.Equal({"V1;Euro;50"}, Lines(NewBatch(17, 17, NewExport(NewTableExp(EExportType.EEVoucher, EWorkingDate.EWDAccountingDate, L, Limit)))))
    End Sub

    <Fact>
    Public Sub Sales_with_card_numbers_give_a_line_a_card()
        ' Sale 1 has two CTNUM infos and sale 2 has one. The export writes one line per card
        ' number, so AD appears twice.
        Dim Ref As String = Shift(19)
        Sale("SaleOperation", Ref, 1, 19, "AD", 2, 60)
        Sale("SaleOperation", Ref, 2, 19, "CH", 1, 20)
        Exec(Library.Accounting, "INSERT INTO SaleMoreInfo (SaleOperation_CompanyCode, SaleOperation_CashStateRef, SaleOperation_InternalRef, MoreInfoCompanyCode, MoreInfoCode, NumOrder, Info) VALUES " &
             "(?, ?, 1, ?, 'CTNUM', 1, '7001'), (?, ?, 1, ?, 'CTNUM', 2, '7002'), (?, ?, 2, ?, 'CTNUM', 1, '7003')", Company, Ref, Company, Company, Ref, Company, Company, Ref, Company)

        Assert.Equal({"AD;7001", "AD;7002", "CH;7003"}, Export(19, 19, EExportType.EETSaleCTNum, EWorkingDate.EWDAccountingDate,
            ERefInfoCode.ERI_Ticket_ShortCode, G, "", Sep, G, ";", ERefInfoCode.ERI_Ticket_CTNUM, G, ""))
    End Sub
    <Fact>
    Public Sub Invoices_validated_in_the_period_show_their_amounts()
        ' FA001 and FA002 are both validated on day 21 but differ in Status, and only FA001 is
        ' exported. FA003, on day 25, lies outside the period 22 to 21.
        Exec(Library.Invoicing, "INSERT INTO Invoice (CompanyCode, Code, IType, Status, ContractCustomer_Code, ValidationDate, InvoiceAmount) VALUES " &
             "(?, 'FA001', 0, 2, 'CC1', ?, 120.5), (?, 'FA002', 0, 1, 'CC1', ?, 99), (?, 'FA003', 0, 2, 'CC2', ?, 40)", Company, Day(21), Company, Day(21), Company, Day(25))

        ' InvoiceAmount is grouped, not summed, and prints as 120.5.
        Assert.Equal({"FA001;120.5"}, Export(22, 21, EExportType.EETInvoice, EWorkingDate.EWDInvoiceValidationDate,
            ERefInfoCode.ERI_I_Code, G, "", Sep, G, ";", ERefInfoCode.ERI_I_InvoiceAmount, G, ""))
    End Sub

    <Fact>
    Public Sub Invoice_payments_of_the_period_by_payment_type()
        ' The two CHQ payments of two customers add up to 100 + 20 = 120. TRF gives 5.
        Exec(Library.Invoicing, "INSERT INTO Payment (CompanyCode, Code, PType, ContractCustomer_Code, PaymentType_Code, Amount, PaymentDate) VALUES " &
             "(?, 'RG001', 0, 'CC1', 'CHQ', 100, ?), (?, 'RG002', 0, 'CC2', 'CHQ', 20, ?), (?, 'RG003', 0, 'CC2', 'TRF', 5, ?)", Company, Day(27), Company, Day(27), Company, Day(27))

        Assert.Equal({"CHQ;120", "TRF;5"}, Export(27, 27, EExportType.EETInvoicePayment, EWorkingDate.EWDInvoicePaymentDate,
            ERefInfoCode.ERI_PaymentType_Code, G, "", Sep, G, ";", ERefInfoCode.ERIAmount, S, ""))
    End Sub

    <Fact>
    Public Sub Contract_customers_inserted_in_the_period()
        Dim Main As New GBasic.GMDB
        Assert.True(Main.Init("GData"))
        ' CC1 is inserted on day 29, inside the period. CC2 is inserted on day 35, outside it.
        Exec(Main, "INSERT INTO ContractCustomer (Code, CompanyCode, Name, InsertDate) VALUES ('CC1', ?, 'Hotel Alpina', ?), ('CC2', ?, 'Ski club', ?)", Company, Day(29), Company, Day(35))

        Assert.Equal({"CC1;Hotel Alpina"}, Export(29, 29, EExportType.EETContractCustomer, EWorkingDate.EWDInsertDate,
            ERefInfoCode.ERI_CC_Code, G, "", Sep, G, ";", ERefInfoCode.ERI_CC_Name, G, ""))
    End Sub

    <Fact>
    Public Sub Clients_inserted_in_the_period()
        ' K31 is inserted on day 31, inside the period. K32 is inserted on day 36, outside it.
        Exec(Library.Client, "INSERT INTO Client (CompanyCode, Code, Name, Surname, InsertDate) VALUES (?, 'K31', 'Martin', 'Anne', ?), (?, 'K32', 'Durand', 'Paul', ?)", Company, Day(31), Company, Day(36))

        Assert.Equal({"K31;Martin"}, Export(31, 31, EExportType.EEClient, EWorkingDate.EWDInsertDate,
            ERefInfoCode.ERI_Client_Code, G, "", Sep, G, ";", ERefInfoCode.ERI_Client_Name, G, ""))
    End Sub

    <Fact>
    Public Sub Client_sales_by_client_and_ticket()
        Exec(Library.Client, "INSERT INTO Client (CompanyCode, Code, Name) VALUES (?, 'K33', 'Petit')", Company)
        ' One client with two tickets, so the export writes one line per client and ticket.
        Exec(Library.Client, "INSERT INTO ClientSaleOperation (CompanyCode, CashState_InternalRef, InternalRef, OperationType, OperationDate, AccountingDate, TicketCompanyCode, TicketCode, TicketMinUnit, TicketUsage, TicketQuantity, Amount, ClientCompanyCode, ClientCode) VALUES " &
             "(?, 'CS33', 1, 1, ?, ?, ?, 'AD', 1, 1, 1, 30, ?, 'K33'), (?, 'CS33', 2, 1, ?, ?, ?, 'CH', 1, 1, 1, 20, ?, 'K33')", Company, Day(33), Day(33), Company, Company, Company, Day(33), Day(33), Company, Company)

        Assert.Equal({"K33;AD", "K33;CH"}, Export(33, 33, EExportType.EEClientSale, EWorkingDate.EWDAccountingDate,
            ERefInfoCode.ERI_Client_Code, G, "", Sep, G, ";", ERefInfoCode.ERI_Ticket_ShortCode, G, ""))
    End Sub

    <Fact>
    Public Sub Client_sales_give_the_contract_customer_of_the_sale()
        ' The client belongs to CC1, but the sale carries CC2. The export shows CC2, the code held
        ' on the sale.
        Exec(Library.Client, "INSERT INTO Client (CompanyCode, Code, Name, ContractCustomer_Code) VALUES (?, 'K47', 'Noir', 'CC1')", Company)
        Exec(Library.Client, "INSERT INTO ClientSaleOperation (CompanyCode, CashState_InternalRef, InternalRef, OperationType, OperationDate, AccountingDate, TicketCompanyCode, TicketCode, TicketMinUnit, TicketUsage, TicketQuantity, Amount, ClientCompanyCode, ClientCode, ContractCustomerCode) VALUES " &
             "(?, 'CS47', 1, 1, ?, ?, ?, 'AD', 1, 1, 1, 30, ?, 'K47', 'CC2')", Company, Day(47), Day(47), Company, Company)

        Assert.Equal({"K47;CC2"}, Export(47, 47, EExportType.EEClientSale, EWorkingDate.EWDAccountingDate,
            ERefInfoCode.ERI_Client_Code, G, "", Sep, G, ";", ERefInfoCode.ERI_CC_Code, G, ""))
    End Sub

    <Fact>
    Public Sub Client_payments_by_client()
        Exec(Library.Client, "INSERT INTO Client (CompanyCode, Code, Name) VALUES (?, 'K34', 'Grand')", Company)
        ' Two cash payments of the same client: 12 + 8 = 20.
        Exec(Library.Client, "INSERT INTO ClientPaymentOperation (CompanyCode, CashState_InternalRef, InternalRef, OperationType, OperationDate, AccountingDate, PaymentTypeCode, Amount, ClientCompanyCode, ClientCode) VALUES " &
             "(?, 'CS34', 1, 5, ?, ?, 'CASH', 12, ?, 'K34'), (?, 'CS34', 2, 5, ?, ?, 'CASH', 8, ?, 'K34')", Company, Day(34), Day(34), Company, Company, Day(34), Day(34), Company)

        Assert.Equal({"K34;CASH;20"}, Export(34, 34, EExportType.EEClientPayment, EWorkingDate.EWDAccountingDate,
            ERefInfoCode.ERI_Client_Code, G, "", Sep, G, ";", ERefInfoCode.ERI_PaymentType_Code, G, "", Sep, G, ";", ERefInfoCode.ERIAmount, S, ""))
    End Sub

    <Fact>
    Public Sub Badges_given_in_the_period()
        Exec(Library.Client, "INSERT INTO Client (CompanyCode, Code, Name, InsertDate) VALUES (?, 'K37', 'Blanc', ?)", Company, Day(37))
        ' Badge 0042 is created on day 37, inside the period, and 0043 on day 45, outside it. The
        ' badge number keeps its leading zeros.
        Exec(Library.Client, "INSERT INTO BadgeHisto (CompanyCode, Client_Code, NumBadge, CreationDate) VALUES (?, 'K37', '0042', ?), (?, 'K37', '0043', ?)", Company, Day(37), Company, Day(45))

        Assert.Equal({"0042;K37"}, Export(37, 37, EExportType.EEClientBadgeHisto, EWorkingDate.EWDInsertDate,
            ERefInfoCode.ERI_BH_NumBadge, G, "", Sep, G, ";", ERefInfoCode.ERI_Client_Code, G, ""))
    End Sub

    <Fact>
    Public Sub Payment_orders_encashed_in_the_period()
        ' PO1 is encashed on day 39, inside the period. PO2 is encashed on day 44, outside it.
        Exec(Library.Client, "INSERT INTO PaymentOrder (CompanyCode, Code, ContractCustomer_Code, PaymentTypeCode, Amount, EncashDate) VALUES (?, 'PO1', 'CC1', 'SEPA', 75, ?), (?, 'PO2', 'CC1', 'SEPA', 25, ?)", Company, Day(39), Company, Day(44))

        Assert.Equal({"PO1;75"}, Export(39, 39, EExportType.EETPaymentOrder, EWorkingDate.EWDEncashDate,
            ERefInfoCode.ERI_PORD_Code, G, "", Sep, G, ";", ERefInfoCode.ERI_PORD_Amount, G, ""))
    End Sub

    <Fact>
    Public Sub Miles_of_the_period_by_client()
        Exec(Library.Client, "INSERT INTO Client (CompanyCode, Code, Name) VALUES (?, 'K41', 'Roux')", Company)
        ' 120 + 30 on day 41 make 150. The 500 on day 46 is outside the period.
        Exec(Library.Client, "INSERT INTO MileHisto (CompanyCode, ClientCode, OperationDate, Quantity) VALUES (?, 'K41', ?, 120), (?, 'K41', ?, 30), (?, 'K41', ?, 500)", Company, Day(41), Company, Day(41), Company, Day(46))

        Assert.Equal({"K41;150"}, Export(41, 41, EExportType.EETMileHisto, EWorkingDate.EWDOperationDate,
            ERefInfoCode.ERI_Client_Code, G, "", Sep, G, ";", ERefInfoCode.ERI_MH_Quantity, S, ""))
    End Sub

    <Fact>
    Public Sub Miles_of_the_period_by_birth_date_of_the_client()
        ' The birth date is grouped and printed day first as 17/05/1990.
        Exec(Library.Client, "INSERT INTO Client (CompanyCode, Code, Name, BirthDate) VALUES (?, 'K48', 'Vert', ?)", Company, New Date(1990, 5, 17))
        Exec(Library.Client, "INSERT INTO MileHisto (CompanyCode, ClientCode, OperationDate, Quantity) VALUES (?, 'K48', ?, 70)", Company, Day(48))

        Assert.Equal({"17/05/1990;70"}, Export(48, 48, EExportType.EETMileHisto, EWorkingDate.EWDOperationDate,
            ERefInfoCode.ERI_Client_BirthDate, G, "", Sep, G, ";", ERefInfoCode.ERI_MH_Quantity, S, ""))
    End Sub

    <Fact>
    Public Sub Free_time_tickets_list_each_usage_of_the_models_price_groups()
        Dim Main As New GBasic.GMDB
        Assert.True(Main.Init("GData"))
        ' Price group PGF holds ticket FT, whose units run from 1 to 3, and model MM1 holds PGF.
        ' The export lists FT once for each usage 1, 2 and 3 under MM1.
        Exec(Main, "INSERT INTO PriceGroup (Code, CompanyCode, Label) VALUES ('PGF', ?, 'Free time')", Company)
        Exec(Main, "INSERT INTO Ticket (Code, CompanyCode, MinUnit, MaxUnit, Label) VALUES ('FT', ?, 1, 3, 'Free time day')", Company)
        Exec(Main, "INSERT INTO ParamTicket (PriceGroup_Code, PriceGroup_CompanyCode, Ticket_Code, Ticket_CompanyCode, Ticket_MinUnit) VALUES ('PGF', ?, 'FT', ?, 1)", Company, Company)
        Exec(Library.Client, "INSERT INTO ManagementModel (CompanyCode, Code, Label) VALUES (?, 'MM1', 'Season card')", Company)
        Exec(Library.Client, "INSERT INTO ContractPriceGroup (CompanyCode, ManagementModel_Code, PriceGroup_Code) VALUES (?, 'MM1', 'PGF')", Company)

        ' These rows carry no date of their own. The export runs with EWDNone over a period of 0
        ' to 0 days.
        Assert.Equal({"MM1;FT;1", "MM1;FT;2", "MM1;FT;3"}, Export(0, 0, EExportType.EEFreeTimeTickets, EWorkingDate.EWDNone,
            ERefInfoCode.ERI_Contract_Code, G, "", Sep, G, ";", ERefInfoCode.ERI_Ticket_ShortCode, G, "", Sep, G, ";", ERefInfoCode.ERI_Ticket_Usage, G, ""))
    End Sub

    ''' <summary>
    ''' Run once with a sale type and once with the free time type, each with a head line over a
    ''' deleted line.
    ''' </summary>
    <Fact>
    Public Sub Table_export_with_a_head_line_whose_line_was_deleted_fails()
        For Each Type As EExportType In {EExportType.EETSale, EExportType.EEFreeTimeTickets}
            Dim L As GLine = NewLine(Type, ERefInfoCode.ERI_Ticket_ShortCode, G, "")
            Dim T As GTableExp = NewTableExp(Type, EWorkingDate.EWDNone, L)
            ' The head line type is saved before the line is deleted. Deleting the line then
            ' empties the table export's Line_Code.
            T.HeadLineType = EHeadLineType.EHLTRefInfoLabel
            Assert.True(T.Update(True))
            Assert.True(L.Delete(True))

            ' Run with Expected False asserts that Run returns False. It still returns the newest
            ' archive folder of the batch.
            Dim Archive As String = Run(NewBatch(0, 0, NewExport(T)), False)
            ' Batch.txt exists but holds no lines, and Summary.txt gives the reason.
            Assert.Empty(IO.File.ReadAllLines(IO.Path.Combine(Archive, "Batch.txt")))
            Assert.Contains("Line not found", IO.File.ReadAllText(IO.Path.Combine(Archive, "Summary.txt")))
        Next
    End Sub
End Class
