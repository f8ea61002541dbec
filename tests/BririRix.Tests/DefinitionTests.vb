''' <summary>
''' Each kind of definition created, found again, changed and deleted through the library's own
''' objects and managers, as its forms do, on the export configuration database.
''' </summary>
Public Class DefinitionTests
    Private Shared ReadOnly Company As New GBString(Library.Company)

    ''' <summary>
    ''' The batch is given E2 before E1, so the links get NumOrder 1 for E2 and 2 for E1.
    ''' FindFirstExport and FindNextExport must return them in that link order, not in the order
    ''' they were made. The mail row must stay readable until the batch is deleted.
    ''' </summary>
    <Fact>
    Public Sub Batch_keeps_its_exports_in_order_and_its_mail_settings_until_deleted()
        ' NewLine takes columns by threes (RefInfo code, operation, value), so this line has one
        ' column: the amount, summed.
        Dim L As GLine = NewLine(EExportType.EETSale, ERefInfoCode.ERIAmount, EOperation.EOSum, "")
        Dim E1 As GExport = NewExport(NewTableExp(EExportType.EETSale, EWorkingDate.EWDAccountingDate, L))
        ' E2 has no table export at all, and it can still be linked to a batch.
        Dim E2 As GExport = NewExport()
        ' From and To of 0 put both default dates at today minus 0 days. E2 and E1 are linked as
        ' NumOrder 1 and 2.
        Dim B As GBatch = NewBatch(0, 0, E2, E1)
        Dim Mail As New GMail
        ' The mail settings are keyed by company, by the batch code held in ExportCode, and by the
        ' cashier "ADM" that the Library constructor inserts.
        Mail.CompanyCode.Value = Company.Value : Mail.ExportCode.Value = B.Code.Value : Mail.UserCode.Value = "ADM"
        Mail.MailUsage = GData.GCashier.EMailAdvertType.EBoth : Mail.MailResult = GData.GCashier.EMailAdvertType.EBoth
        Assert.True(Mail.Save(True))

        Dim Found As New GBatch
        Assert.True(Found.Find(Company, B.Code))
        Assert.Equal(B.Label.Value, Found.Label.Value)
        ' NewBatch stored EDRDTodayMinusOffset as the start date kind. LastEndDate is null because
        ' this batch has never been run.
        Assert.Equal(EDefaultRunningDate.EDRDTodayMinusOffset, Found.DefaultStartDate)
        Assert.True(Found.LastEndDate.DateIsNull)
        Dim X As New GExport
        ' X is one cursor object: FindFirstExport fills it and each FindNextExport moves on from
        ' it.
        Assert.True(Found.FindFirstExport(X))
        Assert.Equal(E2.Code.Value, X.Code.Value)
        Assert.True(Found.FindNextExport(X))
        Assert.Equal(E1.Code.Value, X.Code.Value)
        ' Only two exports are linked, so a third step returns False.
        Assert.False(Found.FindNextExport(X))
        ' The Select turns the GBString codes into strings, so the assertion checks that exactly
        ' one user, ADM, takes this batch's result mails.
        Assert.Equal({"ADM"}, GMail.GetUserCodesForResult(Company, B.Code).Select(Function(u) u.Value))

        ' Found and B are two objects on one row, so the label saved through Found must show when
        ' B reads the row again.
        Found.Label.Value = "Changed"
        Assert.True(Found.Update(True))
        Assert.True(B.Find(Company, B.Code))
        Assert.Equal("Changed", B.Label.Value)

        ' After the delete the batch is not found any more. GetUserCodes then returns Nothing
        ' rather than an empty list, here asked with the success mail kind.
        Assert.True(B.Delete(True))
        Assert.False(Found.Find(Company, B.Code))
        Assert.Null(GMail.GetUserCodes(Company, B.Code, GData.GCashier.EMailAdvertType.TEmail_Export_Success))
    End Sub

    ''' <summary>
    ''' T2 is linked before T1, so the export must list T2 first. Deleting T2 must remove its link,
    ''' leaving T1 alone.
    ''' </summary>
    <Fact>
    Public Sub Export_lists_its_table_exports_in_order_and_deleting_a_table_export_unlinks_it()
        Dim L As GLine = NewLine(EExportType.EETPayment, ERefInfoCode.ERIAmount, EOperation.EOSum, "")
        Dim T1 As GTableExp = NewTableExp(EExportType.EETPayment, EWorkingDate.EWDAccountingDate, L)
        ' T1 and T2 share the one line L and differ in working date, so a table export read back
        ' shows which record was found.
        Dim T2 As GTableExp = NewTableExp(EExportType.EETPayment, EWorkingDate.EWDOperationDate, L)
        ' NewExport(T2, T1) links T2 as NumOrder 1 and T1 as NumOrder 2.
        Dim E As GExport = NewExport(T2, T1)

        Dim Found As New GExport
        Assert.True(Found.Find(Company, E.Code))
        Dim T As New GTableExp
        Assert.True(Found.FindFirstTableExp(T))
        Assert.Equal(T2.Code.Value, T.Code.Value)
        ' The working date is checked as well as the code, so the cursor holds T2's whole record.
        Assert.Equal(EWorkingDate.EWDOperationDate, T.WorkingDate)
        Assert.True(Found.FindNextTableExp(T))
        Assert.Equal(T1.Code.Value, T.Code.Value)

        ' The change is made through T2, the object that created the row. It is read back into T,
        ' the cursor reused from the list walk.
        T2.WorkingDate = EWorkingDate.EWDNone
        T2.Offset = 2
        Assert.True(T2.Update(True))
        Assert.True(T.Find(Company, T2.Code))
        Assert.Equal(EWorkingDate.EWDNone, T.WorkingDate)
        ' CInt turns the stored Offset into an Integer so it can be compared with the literal 2.
        Assert.Equal(2, CInt(T.Offset))

        ' Once T2 is deleted, the export's first table export is T1 and nothing follows it, so the
        ' link row went with T2.
        Assert.True(T2.Delete(True))
        Assert.True(Found.FindFirstTableExp(T))
        Assert.Equal(T1.Code.Value, T.Code.Value)
        Assert.False(Found.FindNextTableExp(T))

        Assert.True(Found.Delete(True))
        Assert.False(Found.Find(Company, E.Code))
    End Sub

    ''' <summary>
    ''' Deleting the line removes the line itself but keeps the table export that used it, with its
    ''' Line_Code emptied.
    ''' </summary>
    <Fact>
    Public Sub Line_keeps_its_columns_in_order_and_deleting_it_unlinks_its_table_exports()
        ' Nine arguments make three columns: the ticket short code, grouped and sorted ascending
        ' as the first column; a grouped ";" separator; and the summed amount.
        Dim L As GLine = NewLine(EExportType.EETSale, ERefInfoCode.ERI_Ticket_ShortCode, EOperation.EOGroup, "",
                                 ERefInfoCode.ERISeparator, EOperation.EOGroup, ";", ERefInfoCode.ERIAmount, EOperation.EOSum, "")
        Dim T As GTableExp = NewTableExp(EExportType.EETSale, EWorkingDate.EWDAccountingDate, L)

        Dim Found As New GLine
        Assert.True(Found.Find(Company, L.Code))
        ' ColExpList is indexed from 1 here. Item(2) is the separator and Item(3) is the amount,
        ' matching their NumOrder.
        Assert.True(Found.GetAllColExp())
        Assert.Equal(3, Found.ColExpList.Count)
        Assert.Equal(ERefInfoCode.ERISeparator, Found.ColExpList.Item(2).RefInfo_Code)
        Assert.Equal(";", Found.ColExpList.Item(2).Val.Value)
        Assert.Equal(EOperation.EOSum, Found.ColExpList.Item(3).Operation)

        Assert.True(L.Delete(True))
        Assert.False(Found.Find(Company, L.Code))
        ' T reads its own row again. An empty Line_Code shows the table export survived the line's
        ' deletion without a line.
        Assert.True(T.Find(Company, T.Code))
        Assert.Equal("", T.Line_Code.Value)
    End Sub

    <Fact>
    Public Sub Line_print_fills_the_report_table_with_its_columns_and_reaches_the_renderer()
        Dim L As GLine = NewLine(EExportType.EETSale, ERefInfoCode.ERI_Ticket_ShortCode, EOperation.EOGroup, "", ERefInfoCode.ERIAmount, EOperation.EOSum, "")
        ' The columns are loaded first, so L carries them into PrintReport.
        Assert.True(L.GetAllColExp())

        ' If PrintReport returns False, the library's error message becomes the failure text.
        Assert.True(GGlobal.MLine.PrintReport(L), GGlobal.ErrMessage())

        ' PrintReport fills the ReportLine work table in WMDB. Read ordered by NumOrder, it gives
        ' one row per column in column order.
        Dim Rows As DataTable = GGlobal.WMDB.Query("SELECT RefInfo_Code, Operation_Label FROM ReportLine ORDER BY NumOrder", New Object() {})
        ' RefInfo_Code is stored as a number, so both sides are compared as Integer.
        Assert.Equal({CInt(ERefInfoCode.ERI_Ticket_ShortCode), CInt(ERefInfoCode.ERIAmount)}, Rows.Rows.Cast(Of DataRow)().Select(Function(R) CInt(R(0))))
        ' Rows(1) is the second row (DataTable rows count from 0), the summed amount. Its label
        ' must be the operation message for EOSum. Trim removes any padding around the stored
        ' text.
        Assert.Equal(GGlobal.MMessage.FindMessage(EMessageCategory.EMCOperation, EOperation.EOSum), CStr(Rows.Rows(1)(1)).Trim())
        ' The report window is found by its title, which ends with "code - label" of the line.
        Assert.Contains(Application.OpenForms.Cast(Of Form)(), Function(F) F.Text.EndsWith(L.Code.Value & " - " & L.Label.Value))
    End Sub

    ''' <summary>
    ''' The limit is saved alone. Its criteria are then saved twice, the second time with one value
    ''' fewer, to show that a save replaces the criteria rather than adding to them.
    ''' </summary>
    <Fact>
    Public Sub Limit_criteria_are_replaced_on_save_and_give_the_query_its_conditions()
        Dim Limit As New GLimit
        Limit.CompanyCode.Value = Company.Value
        Limit.Code = Library.Code("M")
        Limit.Label.Value = "Cash only"
        Assert.True(Limit.AddNew(True))
        ' First round: CASH and CARD. Second round: CASH only. Each round deletes every criterion
        ' of the limit, then adds its own, so only one criterion remains.
        For Each Pair As String() In {New String() {"CASH", "CARD"}, New String() {"CASH"}}
            ' The delete and the adds get False and run between BeginTransaction and
            ' EndTransaction(OK), as Defs saves rows together.
            Assert.True(GGlobal.MDB.BeginTransaction())
            Dim OK As Boolean = GGlobal.MLimitCriteria.DeleteAllCriteriaFromLimit(Limit, False)
            For Each Value As String In Pair
                Dim C As New GLimitCriteria
                C.CompanyCode.Value = Company.Value
                C.Limit_Code.Value = Limit.Code.Value
                C.Criteria = ERefCriteria.ERCPaymentType
                C.Comparison = EComparison.ECEgal
                C.Val.Value = Value
                ' OK is chained: after the first failure the later AddNew calls are skipped, and
                ' EndTransaction receives False.
                If OK Then OK = GGlobal.MLimitCriteria.AddNew(C, False)
            Next
            GGlobal.MDB.EndTransaction(OK)
            ' The assertion comes after EndTransaction, so the transaction is closed even when a
            ' step failed.
            Assert.True(OK, GBGlobal.GB.Error.ToString())
        Next

        Dim Found As New GLimit
        Assert.True(Found.Find(Company, Limit.Code))
        Assert.True(Found.GetAllCriteria())
        ' One criterion, because the second round replaced the two from the first.
        Assert.Equal(1, Found.CriteriaList.Count)
        Assert.True(Found.UseCriteria(ERefCriteria.ERCPaymentType))
        ' MakeQueryLimit builds a condition on the column name it is given. The criterion's value
        ' appears in it quoted as 'CASH'.
        Assert.Contains("'CASH'", Found.MakeQueryLimit(ERefCriteria.ERCPaymentType, "PO.PaymentTypeCode"))
        ' For a criterion kind the limit does not use, the result is an empty string, so nothing
        ' is added to the query.
        Assert.Equal("", Found.MakeQueryLimit(ERefCriteria.ERCUser, "CS.UserCode"))

        Assert.True(Found.Delete(True))
        Assert.False(Limit.Find(Company, Limit.Code))
    End Sub

    ''' <summary>
    ''' A value with its own item gets that item's translation. Any other value gets the item stored
    ''' under GGlobal.DEFAULT_VALUE.
    ''' </summary>
    <Fact>
    Public Sub Translation_gives_the_value_of_its_items_or_its_default()
        Dim Tr As New GTranslation
        Tr.CompanyCode.Value = Company.Value
        Tr.Code = Library.Code("R")
        Tr.Label.Value = "Payment accounts"
        Tr.RefInfo_Code = ERefInfoCode.ERI_PaymentType_Code
        Assert.True(GGlobal.MDB.BeginTransaction())
        Dim OK As Boolean = Tr.AddNew(False)
        ' Two items: CASH becomes 530, and the default item gives 512.
        For Each Item As String() In {New String() {"CASH", "530"}, New String() {GGlobal.DEFAULT_VALUE, "512"}}
            Dim I As New GTranslationItem
            I.CompanyCode.Value = Company.Value
            I.Translation_Code.Value = Tr.Code.Value
            I.Val.Value = Item(0)
            I.ValTrans.Value = Item(1)
            If OK Then OK = GGlobal.MTranslationItem.AddNew(I, False)
        Next
        GGlobal.MDB.EndTransaction(OK)
        Assert.True(OK, GBGlobal.GB.Error.ToString())

        Dim Found As New GTranslation
        Assert.True(Found.Find(Company, Tr.Code))
        Dim Value As String = ""
        ' Value is filled by reference. CASH has its own item, so the result is 530.
        Assert.True(GGlobal.MTranslation.Translate(Found, "CASH", Value, True))
        Assert.Equal("530", Value)
        ' CARD has no item, so Translate falls back to the default item and gives 512.
        Assert.True(GGlobal.MTranslation.Translate(Found, "CARD", Value, True))
        Assert.Equal("512", Value)

        Assert.True(Found.Delete(True))
        Assert.False(Tr.Find(Company, Tr.Code))
    End Sub

    ''' <summary>
    ''' The counter starts at 9 with an end of 10 and a step of 1. Two steps take it to 11, past its
    ''' end.
    ''' </summary>
    <Fact>
    Public Sub Number_counter_steps_on_and_refuses_past_its_end()
        Dim N As New GNumCounter
        N.CompanyCode.Value = Company.Value
        N.Code = Library.Code("N")
        N.Label.Value = "Invoices"
        N.CurrentValue.Value = 9
        N.EndValue.Value = 10
        N.StepValue.Value = 1
        Assert.True(N.AddNew(True))

        Dim Found As New GNumCounter
        Assert.True(Found.Find(Company, N.Code))
        Dim Value As String = ""
        ' The current value comes back as text, "9".
        Assert.True(GGlobal.MNumCounter.GetCurrentValue(Found, Value))
        Assert.Equal("9", Value)
        ' The first step gives 10 and the second gives 11. SetNextValue still returns True for the
        ' step past the end.
        Assert.True(GGlobal.MNumCounter.SetNextValue(Found))
        Assert.True(GGlobal.MNumCounter.SetNextValue(Found))
        ' Now that the value (11) is above EndValue (10), GetCurrentValue returns False.
        Assert.False(GGlobal.MNumCounter.GetCurrentValue(Found, Value))
        ' Update writes the stepped value, and N reading the row again sees 11.
        Assert.True(Found.Update(True))
        Assert.True(N.Find(Company, N.Code))
        ' CurrentValue is compared as a Double, hence 11.0.
        Assert.Equal(11.0, N.CurrentValue.Value)

        Assert.True(N.Delete(True))
        Assert.False(Found.Find(Company, N.Code))
    End Sub
End Class
