''' <summary>
''' A grouped export: its table exports' lines go through the Sort work table and are
''' written interleaved in the order of their sorted columns, whatever the columns' types.
''' </summary>
Public Class GroupedExportTests
    ''' <summary>
    ''' A plain string, because it is passed as a query parameter.
    ''' </summary>
    Private Shared ReadOnly Company As String = Library.Company
    ''' <summary>
    ''' These short names keep the column triples given to NewLine readable.
    ''' </summary>
    Private Const G As EOperation = EOperation.EOGroup
    Private Const S As EOperation = EOperation.EOSum
    Private Const Sep As ERefInfoCode = ERefInfoCode.ERISeparator

    <Fact>
    Public Sub Grouped_export_interleaves_the_sales_and_vouchers_by_date_with_quantities_and_amounts()
        ' Each row gives table, days ago, ticket, quantity and amount: a sale 63 days ago, a
        ' voucher (OrderOperation) 64 days ago and a sale 65 days ago.
        For Each Row As Object() In {New Object() {"SaleOperation", 63, "AD", 2, 60.5}, New Object() {"OrderOperation", 64, "CH", 1, 20.25}, New Object() {"SaleOperation", 65, "AD", 3, 90}}
            Dim Ref As String = Library.Code("CS").Value
            Dim Day As Date = Today.AddDays(-CInt(Row(1)))
            ' Each row gets a shift of its own whose AccountingDate is the row's day, the date the
            ' table exports work on.
            Assert.True(Library.Accounting.ExecuteQuery("INSERT INTO CashState (CompanyCode, InternalRef, UserCode, CashDeskCode, CashDeskModelCode, AccountingDate) VALUES (?, ?, 'ADM', 'D1', 'M1', ?)", Company, Ref, Day))
            ' TicketPrice is the amount divided by the quantity, for example 60.5 / 2 = 30.25.
            Assert.True(Library.Accounting.ExecuteQuery("INSERT INTO " & CStr(Row(0)) & " (CompanyCode, CashState_InternalRef, InternalRef, OperationType, OperationDate, TicketCompanyCode, TicketCode, TicketMinUnit, TicketUsage, TicketQuantity, TicketPrice, Amount, CurrencyCode, Voucher) " &
                "VALUES (?, ?, 1, 1, ?, ?, ?, 1, 1, ?, ?, ?, 'EUR', 'V1')", Company, Ref, Day, Company, Row(2), Row(3), CDbl(Row(4)) / CInt(Row(3)), Row(4)), GBGlobal.GB.Error.ToString())
        Next
        ' Both lines have the same columns. Only the fixed text, S or V, shows which table export
        ' wrote a line.
        Dim Sales As GTableExp = NewTableExp(EExportType.EETSale, EWorkingDate.EWDAccountingDate, NewLine(EExportType.EETSale,
            ERefInfoCode.ERIAccountingDate, G, "", Sep, G, ";", ERefInfoCode.ERIFixedText, G, "S", Sep, G, ";", ERefInfoCode.ERIQuantity, S, "", Sep, G, ";", ERefInfoCode.ERIAmount, S, ""))
        Dim Vouchers As GTableExp = NewTableExp(EExportType.EEVoucher, EWorkingDate.EWDAccountingDate, NewLine(EExportType.EEVoucher,
            ERefInfoCode.ERIAccountingDate, G, "", Sep, G, ";", ERefInfoCode.ERIFixedText, G, "V", Sep, G, ";", ERefInfoCode.ERIQuantity, S, "", Sep, G, ";", ERefInfoCode.ERIAmount, S, ""))
        Dim E As GExport = NewExport(Sales, Vouchers)
        ' Grouping is switched on after the export exists and is saved with Update.
        E.GroupTableExp.Value = True
        Assert.True(E.Update(True), GBGlobal.GB.Error.ToString())

        Dim D As Func(Of Integer, String) = Function(Ago) Today.AddDays(-Ago).ToString("dd/MM/yyyy")
        ' The batch covers 65 to 63 days ago. Lines are ordered by the first, ascending, date
        ' column: 65 S, 64 V, 63 S. So vouchers fall between sales, amounts print as 90, 20.25 and
        ' 60.5, and dates are day first.
        Assert.Equal({D(65) & ";S;3;90", D(64) & ";V;1;20.25", D(63) & ";S;2;60.5"}, Lines(NewBatch(65, 63, E)))
    End Sub
End Class
