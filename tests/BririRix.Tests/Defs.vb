''' <summary>
''' Definitions made as the library's forms save them: the object through its own AddNew, then
''' its rows (columns, criteria, items, links) through the managers, in one transaction.
''' </summary>
Friend Module Defs
    Private ReadOnly Company As New GBString(Library.Company)

    Function NewLine(ByVal TypeExp As EExportType, ByVal ParamArray Cols() As Object) As GLine
        Dim Line As New GLine
        Line.CompanyCode.Value = Company.Value
        Line.Code = Library.Code("L")
        Line.Label.Value = "Line " & Line.Code.Value
        Line.TypeExp = TypeExp
        Assert.True(GGlobal.MDB.BeginTransaction())
        Dim OK As Boolean = Line.AddNew(False)
        ' Cols: RefInfo code, operation, value (for a fixed text or separator) by threes; the
        ' first column sorts the lines.
        For i As Integer = 0 To Cols.Length - 1 Step 3
            Dim Col As New GColExp
            Col.CompanyCode.Value = Company.Value
            Col.Line_Code.Value = Line.Code.Value
            Col.NumOrder = CShort(i \ 3 + 1)
            Col.RefInfo_Code = CType(Cols(i), ERefInfoCode)
            Col.Operation = CType(Cols(i + 1), EOperation)
            Col.Val.Value = CStr(Cols(i + 2))
            If i = 0 Then Col.Sort = ESort.ESAsc
            Col.Visible.Value = True
            Col.AllowEmpty.Value = True
            Col.AllowZero.Value = True
            If OK Then OK = GGlobal.MColExp.AddNew(Col, False)
        Next
        GGlobal.MDB.EndTransaction(OK)
        Assert.True(OK, GBGlobal.GB.Error.ToString())
        Return Line
    End Function

    Function NewTableExp(ByVal TypeExp As EExportType, ByVal WorkingDate As EWorkingDate, ByVal Line As GLine, Optional ByVal Limit As GLimit = Nothing) As GTableExp
        Dim T As New GTableExp
        T.CompanyCode.Value = Company.Value
        T.Code = Library.Code("T")
        T.Label.Value = "Table export " & T.Code.Value
        T.TypeExp = TypeExp
        T.WorkingDate = WorkingDate
        T.Line_Code.Value = Line.Code.Value
        If Limit IsNot Nothing Then T.Limit_Code.Value = Limit.Code.Value
        Assert.True(T.AddNew(True), GBGlobal.GB.Error.ToString())
        Return T
    End Function

    Function NewExport(ByVal ParamArray Tables() As GTableExp) As GExport
        Dim E As New GExport
        E.CompanyCode.Value = Company.Value
        E.Code = Library.Code("X")
        E.Label.Value = "Export " & E.Code.Value
        Assert.True(GGlobal.MDB.BeginTransaction())
        Dim OK As Boolean = E.AddNew(False)
        For i As Integer = 0 To Tables.Length - 1
            If OK Then OK = GGlobal.MExport.LinkTableExpToExport(E, Tables(i).Code, CShort(i + 1), False)
        Next
        GGlobal.MDB.EndTransaction(OK)
        Assert.True(OK, GBGlobal.GB.Error.ToString())
        Return E
    End Function

    ''' <summary>
    ''' A batch over the days From to To days ago (both included), archived under the temp folder.
    ''' </summary>
    Function NewBatch(ByVal From As Integer, ByVal [To] As Integer, ByVal ParamArray Exports() As GExport) As GBatch
        Dim B As New GBatch
        B.CompanyCode.Value = Company.Value
        B.Code = Library.Code("B")
        B.Label.Value = "Batch " & B.Code.Value
        B.ArchivePath.Value = IO.Path.Combine(IO.Path.GetTempPath(), "BririRix.Tests", Library.Company)
        B.TraceLevel = ETraceLevel.ETLLine
        B.DefaultStartDate = EDefaultRunningDate.EDRDTodayMinusOffset
        B.DefaultStartDateOffset = From
        B.DefaultEndDate = EDefaultRunningDate.EDRDTodayMinusOffset
        B.DefaultEndDateOffset = [To]
        Assert.True(GGlobal.MDB.BeginTransaction())
        Dim OK As Boolean = B.AddNew(False)
        For i As Integer = 0 To Exports.Length - 1
            If OK Then OK = GGlobal.MBatch.LinkExportToBatch(B, Exports(i).Code, CShort(i + 1), False)
        Next
        GGlobal.MDB.EndTransaction(OK)
        Assert.True(OK, GBGlobal.GB.Error.ToString())
        Return B
    End Function

    ''' <summary>Runs the batch as a host runs it (default dates, then Run); its archive folder.</summary>
    Function Run(ByVal Batch As GBatch, Optional ByVal Expected As Boolean = True) As String
        Library.Exp.SetDefaultRunningDates(Batch)
        Assert.True(Batch.Run() = Expected, GGlobal.ErrMessage())
        Dim Folders() As String = IO.Directory.GetDirectories(Batch.ArchivePath.Value, Batch.Code.Value & "-*")
        Array.Sort(Folders)
        Return Folders(Folders.Length - 1)
    End Function

    ''' <summary>The lines a run wrote to its Batch.txt.</summary>
    Function Lines(ByVal Batch As GBatch) As String()
        Return IO.File.ReadAllLines(IO.Path.Combine(Run(Batch), "Batch.txt"))
    End Function
End Module
