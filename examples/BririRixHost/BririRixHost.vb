''' <summary>
''' Example host of the export library, doing a host program's part and no more:
'''   BririRixHost company user [batches|exports|tableexps|lines|limits|translations|counters]
'''   BririRixHost company user run batch     (an automatic run of the batch over its default dates)
''' The user is the company's cashier the library works for. The exit code is 0 when all went well.
''' </summary>
Module BririRixHost
    Function Main(ByVal Args() As String) As Integer
        Dim What As String = If(Args.Length > 2, Args(2).ToLower(), "batches")
        Dim Exp As BririRix.GBririRix = New BririRix.BririRixGlobal().GGEXP
        If Args.Length < 2 OrElse (What = "run" And Args.Length < 4) Then
            MsgBox("BririRixHost company user [batches|exports|tableexps|lines|limits|translations|counters|run batch]")
            Return 2
        End If

        If Not Exp.Init(What = "run") Then Return 1
        If Not GData.GDGlobal.GD.FindCompany(New GBString(Args(0)), Exp.Company) Then Return 1
        If Not GData.GDGlobal.GD.FindCashier(Exp.Company.Code, New GBString(Args(1)), Exp.Cashier) Then Return 1
        If Not Exp.ConnectDBUnderCompany() Then Return 1

        Select Case What
            Case "run"
                Dim Batch As New BririRix.GBatch
                If Not Batch.Find(Exp.Company.Code, New GBString(Args(3))) Then Return 1
                Exp.SetDefaultRunningDates(Batch)
                Return If(Batch.Run(), 0, 1)
            Case "exports" : Exp.ShowExportList()
            Case "tableexps" : Exp.ShowTableExpList()
            Case "lines" : Exp.ShowLineList()
            Case "limits" : Exp.ShowLimitList()
            Case "translations" : Exp.ShowTranslationList()
            Case "counters" : Exp.ShowNumCounterList()
            Case Else : Exp.ShowBatchList()
        End Select
        Return 0
    End Function
End Module
