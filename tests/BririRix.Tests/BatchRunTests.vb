''' <summary>
''' What a batch run does around its exports (GMBatch.Run): the archive folder and its files, the
''' copy to the batch's path, the number counters, the shell command, the result and alert mails,
''' the last end date; and a run over days without data, and a failed run.
''' </summary>
Public Class BatchRunTests
    ''' <summary>
    ''' Each test works under the company the shared library sets up, so rows and records it writes
    ''' go to that company.
    ''' </summary>
    Private Shared ReadOnly Company As String = Library.Company
    ''' <summary>
    ''' G, S and Sep shorten the operations and the separator code in the long argument lists passed
    ''' to NewLine.
    ''' </summary>
    Private Const G As EOperation = EOperation.EOGroup
    Private Const S As EOperation = EOperation.EOSum
    Private Const Sep As ERefInfoCode = ERefInfoCode.ERISeparator

    ''' <summary>
    ''' Fails the test on a false result, with the global error text as the message, so a bad insert
    ''' stops the test where it happens.
    ''' </summary>
    Private Shared Sub Exec(ByVal DB As GBasic.GMDB, ByVal SQL As String, ByVal ParamArray Values() As Object)
        Assert.True(DB.ExecuteQuery(SQL, Values), GBGlobal.GB.Error.ToString())
    End Sub

    ''' <summary>
    ''' The counter's current value is the next number it gives: starting at 100, two numbered lines
    ''' get 100 and 101 and leave 102.
    ''' </summary>
    Private Shared Function NewCounter(ByVal Value As Double) As GNumCounter
        Dim N As New GNumCounter
        N.CompanyCode.Value = Company
        N.Code = Library.Code("N")
        N.CurrentValue.Value = Value
        N.EndValue.Value = 9999
        N.StepValue.Value = 1
        Assert.True(N.AddNew(True))
        Return N
    End Function

    ''' <summary>Sales and payments of two shifts, From and From - 1 days ago.</summary>
    Private Shared Sub WriteFigures(ByVal From As Integer)
        ' Writes two days, From and From - 1 days ago, with a new cash state each day. Each test
        ' uses its own days (51/50, 58/57, 60, 55/54), so figures from another test never fall in
        ' its period.
        For Ago As Integer = From To From - 1 Step -1
            Dim Ref As String = Library.Code("CS").Value
            Exec(Library.Accounting, "INSERT INTO CashState (CompanyCode, InternalRef, UserCode, CashDeskCode, CashDeskModelCode, AccountingDate) VALUES (?, ?, 'ADM', 'D1', 'M1', ?)", Company, Ref, Today.AddDays(-Ago))
            ' Each tuple has four placeholders: company, cash state, date and ticket company. AD
            ' is 2 at 30 for 60, and CH is 1 at 20 for 20.
            Exec(Library.Accounting, "INSERT INTO SaleOperation (CompanyCode, CashState_InternalRef, InternalRef, OperationType, OperationDate, TicketCompanyCode, TicketCode, TicketMinUnit, TicketUsage, TicketQuantity, TicketPrice, Amount) VALUES " &
                 "(?, ?, 1, 1, ?, ?, 'AD', 1, 1, 2, 30, 60), (?, ?, 2, 1, ?, ?, 'CH', 1, 1, 1, 20, 20)", Company, Ref, Today.AddDays(-Ago), Company, Company, Ref, Today.AddDays(-Ago), Company)
            ' CASH 50 and CARD 30 a day, so two days give CASH 100 and CARD 60.
            Exec(Library.Accounting, "INSERT INTO PaymentOperation (CompanyCode, CashState_InternalRef, InternalRef, OperationType, OperationDate, PaymentTypeCode, Amount) VALUES " &
                 "(?, ?, 3, 5, ?, 'CASH', 50), (?, ?, 4, 5, ?, 'CARD', 30)", Company, Ref, Today.AddDays(-Ago), Company, Ref, Today.AddDays(-Ago))
        Next
    End Sub

    ''' <summary>A batch of two exports: sales by ticket (numbered by Counter), payments by type.</summary>
    Private Shared Function TwoExports(ByVal From As Integer, ByVal [To] As Integer, ByVal Counter As GNumCounter) As GBatch
        Dim Sales As GLine = NewLine(EExportType.EETSale, ERefInfoCode.ERINumCounter, G, "", Sep, G, ";", ERefInfoCode.ERI_Ticket_ShortCode, G, "", Sep, G, ";", ERefInfoCode.ERIQuantity, S, "", Sep, G, ";", ERefInfoCode.ERIAmount, S, "")
        Dim Col As GColExp = Nothing
        Assert.True(Sales.GetAllColExp())
        ' The counter and sort changes are made on the loaded list. They reach the database only
        ' through the delete-and-re-add that follows.
        Col = Sales.ColExpList.Item(1)
        Col.NumCounter_Code.Value = Counter.Code.Value
        Col.Sort = ESort.ESNone
        ' The counter column stays unsorted and Item(3) sorts ascending, so in the expected lines
        ' AD comes before CH and gets the first number.
        Sales.ColExpList.Item(3).Sort = ESort.ESAsc
        Assert.True(GGlobal.MDB.BeginTransaction())
        Dim OK As Boolean = GGlobal.MColExp.DeleteAllColExpFromLine(Sales, False)
        For Each C As GColExp In Sales.ColExpList
            ' Once an add fails, OK stops any further adds, and EndTransaction is then given
            ' False.
            If OK Then OK = GGlobal.MColExp.AddNew(C, False)
        Next
        GGlobal.MDB.EndTransaction(OK)
        Assert.True(OK)
        Dim Payments As GLine = NewLine(EExportType.EETPayment, ERefInfoCode.ERI_PaymentType_Code, G, "", Sep, G, ";", ERefInfoCode.ERIAmount, S, "")
        Return NewBatch(From, [To], NewExport(NewTableExp(EExportType.EETSale, EWorkingDate.EWDAccountingDate, Sales)),
                        NewExport(NewTableExp(EExportType.EETPayment, EWorkingDate.EWDAccountingDate, Payments)))
    End Function

    <Fact>
    Public Sub Batch_of_two_exports_archives_copies_runs_its_command_numbers_its_lines_and_mails_its_result()
        WriteFigures(51)
        Dim Counter As GNumCounter = NewCounter(100)
        Dim B As GBatch = TwoExports(51, 50, Counter)
        Dim Out As String = IO.Path.Combine(B.ArchivePath.Value, B.Code.Value & "_out")
        B.BatchPath.Value = IO.Path.Combine(Out, "figures.txt")
        ' The command runs unawaited before the run copies its file to Out (and makes Out).
        IO.Directory.CreateDirectory(Out)
        B.ShellCmd.Value = "cp %File " & IO.Path.Combine(Out, "shell.txt")
        B.MailAlert.Value = True
        Assert.True(B.Update(True))
        Dim Mail As New GMail
        Mail.CompanyCode.Value = Company : Mail.ExportCode.Value = B.Code.Value : Mail.UserCode.Value = "ADM"
        Mail.MailUsage = GData.GCashier.EMailAdvertType.EBoth : Mail.MailResult = GData.GCashier.EMailAdvertType.EBoth
        Assert.True(Mail.Save(True))
        ' The sink keeps mails from earlier tests, so only mails after this count are checked.
        Dim Mails As Integer = Library.Sink.Mails.Count

        Dim Archive As String = Run(B)

        ' Two days summed: AD 2+2=4 and 60+60=120, CH 1+1=2 and 20+20=40, CARD 30+30=60, CASH
        ' 50+50=100. The sales lines are numbered 100 and 101.
        Dim Expected As String() = {"100;AD;4;120", "101;CH;2;40", "CARD;60", "CASH;100"}
        Assert.Equal(Expected, IO.File.ReadAllLines(IO.Path.Combine(Archive, "Batch.txt")))
        Assert.Equal(Expected, IO.File.ReadAllLines(B.BatchPath.Value))
        Assert.Contains("success", IO.File.ReadAllText(IO.Path.Combine(Archive, "Summary.txt")))
        Assert.Contains(B.Code.Value, IO.File.ReadAllText(IO.Path.Combine(Archive, "Trace.txt")))
        Assert.True(Counter.Find(New GBString(Company), Counter.Code))
        Assert.Equal(102.0, Counter.CurrentValue.Value)
        Assert.True(B.Find(New GBString(Company), B.Code))
        ' The last end date becomes the period's end, 50 days ago.
        Assert.Equal(Today.AddDays(-50), B.LastEndDate.Value.Date)
        ' The shell command and the mails finish after Run returns, so this polls for up to 300 ×
        ' 100 ms, about 30 seconds, for the copied file and at least two new mails.
        For i As Integer = 1 To 300
            If IO.File.Exists(IO.Path.Combine(Out, "shell.txt")) AndAlso Library.Sink.Mails.Count >= Mails + 2 Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal(Expected, IO.File.ReadAllLines(IO.Path.Combine(Out, "shell.txt")))
        Dim Sent As String = String.Join(vbLf, Library.Sink.Mails.Skip(Mails))
        ' Attachments are named after the batch path's file and the archive summary. adm@test
        ' belongs to the ADM user of the mail setting.
        Assert.Contains("filename=figures.txt", Sent)
        Assert.Contains("filename=Summary.txt", Sent)
        Assert.Contains("adm@test", Sent)
    End Sub

    <Fact>
    Public Sub Batch_file_named_by_a_file_path_line_takes_the_running_batch_code()
        WriteFigures(58)
        Dim B As GBatch = TwoExports(58, 57, NewCounter(1))
        ' Out ends with a separator, so the fixed text "out_" becomes the start of a file name
        ' inside Out rather than part of a folder name.
        Dim Out As String = IO.Path.Combine(B.ArchivePath.Value, B.Code.Value & "_named") & IO.Path.DirectorySeparatorChar
        Dim PathLine As GLine = NewLine(EExportType.EETFilePath, ERefInfoCode.ERIFixedText, EOperation.EONone, Out & "out_",
                                        ERefInfoCode.ERI_RunningBatch_Code, EOperation.EONone, "", ERefInfoCode.ERIFixedText, EOperation.EONone, ".txt")
        B.BatchPathLine.Value = PathLine.Code.Value
        Assert.True(B.Update(True))

        Run(B)

        ' With the counter starting at 1, the lines are numbered 1 and 2. The file name is Out,
        ' then "out_", then the batch code, then ".txt".
        Assert.Equal({"1;AD;4;120", "2;CH;2;40", "CARD;60", "CASH;100"}, IO.File.ReadAllLines(Out & "out_" & B.Code.Value & ".txt"))
    End Sub

    <Fact>
    Public Sub Batch_over_days_without_data_writes_an_empty_file_and_says_its_period()
        ' No figures are written for 60 days ago, so both exports find no rows.
        Dim B As GBatch = TwoExports(60, 60, NewCounter(1))
        Dim Archive As String = Run(B)

        Assert.Empty(IO.File.ReadAllLines(IO.Path.Combine(Archive, "Batch.txt")))
        Dim Summary As String = IO.File.ReadAllText(IO.Path.Combine(Archive, "Summary.txt"))
        ' The summary gives the period in dd/MM/yyyy form even when it is a single day.
        Assert.Contains("From " & Today.AddDays(-60).ToString("dd/MM/yyyy") & " to " & Today.AddDays(-60).ToString("dd/MM/yyyy"), Summary)
        Assert.Contains("success", Summary)
        Assert.Contains(": 0 lines", IO.File.ReadAllText(IO.Path.Combine(Archive, "Trace.txt")))
    End Sub

    <Fact>
    Public Sub Failed_export_stops_the_batch_keeps_its_counters_and_says_why()
        WriteFigures(55)
        Dim Counter As GNumCounter = NewCounter(500)
        Dim B As GBatch = TwoExports(55, 54, Counter)
        ' A client field: a payment export can't give it.
        Dim Bad As GLine = NewLine(EExportType.EETPayment, ERefInfoCode.ERI_Client_Name, G, "")
        Dim E As GExport = NewExport(NewTableExp(EExportType.EETPayment, EWorkingDate.EWDAccountingDate, Bad))
        Assert.True(GGlobal.MBatch.LinkExportToBatch(B, E.Code, 1, True))

        Dim Archive As String = Run(B, False)

        Assert.Contains("failure", IO.File.ReadAllText(IO.Path.Combine(Archive, "Summary.txt")))
        Assert.True(Counter.Find(New GBString(Company), Counter.Code))
        ' The counter keeps 500 after the failed run, even though the sales export ran first.
        Assert.Equal(500.0, Counter.CurrentValue.Value)
        Assert.True(B.Find(New GBString(Company), B.Code))
        ' The last end date stays empty after a failed run.
        Assert.True(B.LastEndDate.DateIsNull)
    End Sub
End Class
