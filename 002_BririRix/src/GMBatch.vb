' Manages batch records and runs them. It stores, finds and links batches in the Batch and
' BatchExport tables through GGlobal.MDB by building SQL text. Run drives one execution. It
' creates a time-stamped archive folder, opens the trace, batch and summary files there, and runs
' each linked export in order. It then saves the number counters, runs an optional shell command,
' copies Batch.txt to its destination, sends result and alert mails, and writes the summary. The
' public fields hold the state of the running batch, which exports and helpers read during Run;
' Run clears them once it finishes. Date helpers compute the default start and end dates that
' RunNotAutomatic offers before a manual run.
Imports GBasic
Imports GUI
Imports Microsoft.VisualBasic.Compatibility

Friend Class GMBatch
	''' <summary>
	''' Batch being executed. Run sets it at the start and resets it to Nothing before returning
	''' normally.
	''' </summary>
	Public RunningBatch As GBatch
	''' <summary>
	''' Run resets this to 1 at the start of each run.
	''' </summary>
	Public BatchLineNumber As Integer
       ''' <summary>
       ''' Start and end of the period being exported. RunNotAutomatic creates them and
       ''' SetDefaultRunningDates fills them. Run clears both at its end, and WriteSummary prints
       ''' only those that are not Nothing.
       ''' </summary>
       Public StartDate As GBDate
       Public EndDate As GBDate
       ''' <summary>
       ''' Moment the current run started, the same object as Run's local startRun.
       ''' </summary>
       Public StartRunDate As GBDate
	''' <summary>
	''' Counters gathered while the exports run. SaveNumCounters writes them all in one transaction
	''' after the export loop. Run creates a fresh collection per run and drops it at the end.
	''' </summary>
	Public NumCounterList As GCollectionGNumCounter
	
	''' <summary>
	''' Cursors kept open between FindFirst… and FindNext… calls. Each search has its own field, so
	''' an iteration over batches using a line and one over batches using an export do not disturb
	''' each other.
	''' </summary>
	Private result As GMDBResultSet
	Private ResultUsingLine As GMDBResultSet
	Private ResultUsingExport As GMDBResultSet
	
	''' <summary>
	''' Message codes in the BatchTreeList domain. ETitle (0) also serves as the first formula slot
	''' in PrintBatchTree.
	''' </summary>
	Private Enum EBatchTreeList
		ETitle = 0
		EFRHNow
		EFHWorkingDate
		EFHTypeExp
		EFHOffset
		EFHGroupTableExp
       End Enum

       ''' <summary>
       ''' Codes for the GMBatch message domain, implicitly numbered from 0. They are used both as
       ''' error codes and as message texts such as mail subjects.
       ''' </summary>
       Private Enum EGMBatch
           EBatchNotFound
           ERRNoSender
           ESubject
           ERRNoServer
           ERRNoReceiver
           ESubjectForResult
       End Enum

	''' <summary>
	''' Every query that feeds InitWithResult must select these columns, because InitWithResult
	''' reads each one by name through the B alias.
	''' </summary>
	Private Function GetFieldList() As String
           GetFieldList = "B.CompanyCode,B.Code,B.Label,B.BatchPath,B.BatchPathLine,B.AppendFile,B.AllowAutomatic,B.TraceLevel,B.ArchivePath,B.LastEndDate,B.DefaultStartDate,B.DefaultStartDateOffset,B.DefaultEndDate, B.DefaultEndDateOffset, B.ShellCmd,B.CultureName,B.EncodingMode,B.MailAlert"
	End Function
	
	''' <summary>
	''' Inserts one Batch row. With GCommit True the insert runs in its own transaction; with False
	''' it relies on a transaction the caller already holds. The 18 column names and the 18 values
	''' must stay in the same order.
	''' </summary>
	Function AddNew(ByVal Batch As GBatch, ByVal GCommit As Boolean) As Boolean
		
		Dim SQL As String
		
		AddNew = True
		' A failed BeginTransaction makes the result False, so the insert is skipped and
		' EndTransaction receives False.
		If GCommit = True Then AddNew = GGlobal.MDB.BeginTransaction
		If AddNew = True Then
			SQL = "INSERT INTO Batch (CompanyCode,Code,Label,BatchPath,BatchPathLine,AppendFile"
               SQL = SQL & ",AllowAutomatic,TraceLevel,ArchivePath,LastEndDate,DefaultStartDate,DefaultEndDate,"
               SQL = SQL & "DefaultStartDateOffset,DefaultEndDateOffset,ShellCmd,CultureName,EncodingMode,MailAlert)"
			SQL = SQL & " VALUES(" & Batch.CompanyCode.VBtoSQL
			SQL = SQL & "," & Batch.Code.VBtoSQL
			SQL = SQL & "," & Batch.Label.VBtoSQL
			SQL = SQL & "," & Batch.BatchPath.VBtoSQL
			SQL = SQL & "," & Batch.BatchPathLine.VBtoSQL
			' Boolean and date fields take the database type, so their literal matches the backing
			' database. Numeric and enum fields are appended as raw numbers without quoting.
			SQL = SQL & "," & Batch.AppendFile.VBtoSQL(GGlobal.MDB.BaseType)
			SQL = SQL & "," & Batch.AllowAutomatic.VBtoSQL(GGlobal.MDB.BaseType)
			SQL = SQL & "," & Batch.TraceLevel
			SQL = SQL & "," & Batch.ArchivePath.VBtoSQL
               SQL = SQL & "," & Batch.LastEndDate.DateVBtoSQL(GGlobal.MDB.BaseType)
			SQL = SQL & "," & Batch.DefaultStartDate
			SQL = SQL & "," & Batch.DefaultEndDate
			SQL = SQL & "," & Batch.DefaultStartDateOffset
			SQL = SQL & "," & Batch.DefaultEndDateOffset
			SQL = SQL & "," & Batch.ShellCmd.VBtoSQL
			SQL = SQL & "," & Batch.CultureName.VBtoSQL
			SQL = SQL & "," & Batch.EncodingMode
			SQL = SQL & "," & Batch.MailAlert.VBtoSQL(GGlobal.MDB.BaseType)
			SQL = SQL & ")"
			AddNew = GGlobal.MDB.ExecuteQuery(SQL)
		End If
		' EndTransaction receives the outcome of the whole operation, so a failed insert is not
		' settled as a success.
		If GCommit = True Then Call GGlobal.MDB.EndTransaction(AddNew)
	End Function
	
	''' <summary>
	''' Removes a batch and its links. The export links and mail settings are deleted first, then
	''' the Batch row. Passing False makes both steps share Delete's own transaction when GCommit is
	''' True.
	''' </summary>
	Function Delete(ByVal Batch As GBatch, ByVal GCommit As Boolean) As Boolean
		
		Dim SQL As String
		
		Delete = True
		If GCommit = True Then Delete = GGlobal.MDB.BeginTransaction
		If Delete = True Then Delete = UnlinkAllExportFromBatch(Batch, False)

		If Delete = True Then
			SQL = "DELETE FROM Batch WHERE Code" & Batch.Code.VBtoSQLEgal
			SQL = SQL & " AND CompanyCode" & Batch.CompanyCode.VBtoSQLEgal
			Delete = GGlobal.MDB.ExecuteQuery(SQL)
		End If
		If GCommit = True Then Call GGlobal.MDB.EndTransaction(Delete)
	End Function

	''' <summary>
	''' Adds one BatchExport row linking an export to the batch. NumOrder is stored as given, and
	''' this method does not check it against existing links.
	''' </summary>
	Function LinkExportToBatch(ByVal Batch As GBatch, ByVal Export_Code As GBString, ByVal NumOrder As Short, ByVal GCommit As Boolean) As Boolean
		
		Dim SQL As String
		
		LinkExportToBatch = True
		If GCommit = True Then LinkExportToBatch = GGlobal.MDB.BeginTransaction
		If LinkExportToBatch = True Then
			SQL = "INSERT INTO BatchExport (CompanyCode,Batch_Code,Export_Code,NumOrder)"
			SQL = SQL & "VALUES (" & Batch.CompanyCode.VBtoSQL
			SQL = SQL & "," & Batch.Code.VBtoSQL
			SQL = SQL & "," & Export_Code.VBtoSQL
			SQL = SQL & "," & NumOrder
			SQL = SQL & ")"
			LinkExportToBatch = GGlobal.MDB.ExecuteQuery(SQL)
		End If
		If GCommit = True Then Call GGlobal.MDB.EndTransaction(LinkExportToBatch)
	End Function

	''' <summary>
	''' Clears the destination line from every batch of the line's company that points at it. Those
	''' batches then fall back to their own BatchPath in GetBatchPath.
	''' </summary>
	Function UnlinkAllBatchFromLine(ByVal Line As GLine, ByVal GCommit As Boolean) As Boolean
		
		Dim SQL As String
		
		UnlinkAllBatchFromLine = True
		If GCommit = True Then UnlinkAllBatchFromLine = GGlobal.MDB.BeginTransaction
		If UnlinkAllBatchFromLine = True Then
			SQL = "UPDATE Batch SET BatchPathLine=NULL"
			SQL = SQL & " WHERE CompanyCode" & Line.CompanyCode.VBtoSQLEgal
			SQL = SQL & " AND BatchPathLine" & Line.Code.VBtoSQLEgal
			UnlinkAllBatchFromLine = GGlobal.MDB.ExecuteQuery(SQL)
		End If
		If GCommit = True Then Call GGlobal.MDB.EndTransaction(UnlinkAllBatchFromLine)
	End Function

	''' <summary>
	''' Deletes the MailConfig rows whose ExportCode equals the batch code, then every BatchExport
	''' row of the batch. The second delete runs only when the first succeeded.
	''' </summary>
	Function UnlinkAllExportFromBatch(ByVal Batch As GBatch, ByVal GCommit As Boolean) As Boolean

		Dim SQL As String
		
		UnlinkAllExportFromBatch = True
		If GCommit = True Then UnlinkAllExportFromBatch = GGlobal.MDB.BeginTransaction
           If UnlinkAllExportFromBatch = True Then
               SQL = "DELETE FROM MailConfig WHERE CompanyCode" & Batch.CompanyCode.VBtoSQLEgal
               SQL = SQL & " AND ExportCode" & Batch.Code.VBtoSQLEgal
               UnlinkAllExportFromBatch = GGlobal.MDB.ExecuteQuery(SQL)
           End If
           If UnlinkAllExportFromBatch = True Then
               SQL = "DELETE FROM BatchExport WHERE CompanyCode" & Batch.CompanyCode.VBtoSQLEgal
               SQL = SQL & " AND Batch_Code" & Batch.Code.VBtoSQLEgal
               UnlinkAllExportFromBatch = GGlobal.MDB.ExecuteQuery(SQL)
		End If
		If GCommit = True Then Call GGlobal.MDB.EndTransaction(UnlinkAllExportFromBatch)
	End Function

	''' <summary>
	''' Loads a batch by company and code. It succeeds only when exactly one row comes back. Zero
	''' rows, several rows or a failed query all record EBatchNotFound with the searched code, and
	''' the result set is closed in every case.
	''' </summary>
	Function Find(ByVal CompanyCode As GBString, ByVal Code As GBString, ByRef Batch As GBatch) As Boolean
           Dim ResultNumber As Integer
           Dim SQL As String
           Dim rs As GMDBResultSet = Nothing

           SQL = "SELECT " & GetFieldList()
           SQL = SQL & " FROM Batch as B"
           SQL = SQL & " WHERE B.Code" & Code.VBtoSQLEgal
           SQL = SQL & " AND B.CompanyCode" & CompanyCode.VBtoSQLEgal

           Find = GGlobal.MDB.ExecuteQueryWithResult(SQL, rs, ResultNumber)
           Find = Find And ResultNumber = 1
           If Find = True Then
               Call InitWithResult(rs, Batch)
           Else
               GGlobal.GGEXPI.Error.Init(GGlobal.MMessage, GDeclaration.EGGEXPDomain.EGGEXPDGMBatch, EGMBatch.EBatchNotFound, GBasic.GDeclaration.EErrorLevel.ELNone, "GMBatch", "Find", Code.Value, "", 0, "")
           End If
           If Not rs Is Nothing Then Call rs.Close()
       End Function

       ''' <summary>
       ''' Starts an iteration over the batches, ordered by code, whose destination line is the
       ''' given line. When rows exist, the cursor stays open in ResultUsingLine for
       ''' FindNextBatchUsingLine. With no rows it is closed at once and False is returned.
       ''' </summary>
       Function FindFirstBatchUsingLine(ByVal Line As GLine, ByRef Batch As GBatch) As Boolean

           Dim ResultNumber As Integer

           Dim SQL As String

           FindFirstBatchUsingLine = True
           SQL = "SELECT " & GetFieldList()
           SQL = SQL & " FROM Batch as B"
           SQL = SQL & " WHERE B.CompanyCode" & Line.CompanyCode.VBtoSQLEgal
           SQL = SQL & " AND B.BatchPathLine" & Line.Code.VBtoSQLEgal
           SQL = SQL & " ORDER BY B.Code"

           FindFirstBatchUsingLine = GGlobal.MDB.ExecuteQueryWithResult(SQL, ResultUsingLine, ResultNumber)

           If FindFirstBatchUsingLine = True Then
               If ResultNumber <> 0 Then
                   Call InitWithResult(ResultUsingLine, Batch)
               Else
                   ResultUsingLine.Close()
                   FindFirstBatchUsingLine = False
               End If
           End If
       End Function

       ''' <summary>
       ''' Advances the line cursor. It must follow a FindFirstBatchUsingLine call that returned
       ''' True, because the cursor is closed otherwise.
       ''' </summary>
       Function FindNextBatchUsingLine(ByRef Batch As GBatch) As Boolean
           FindNextBatchUsingLine = FindNextBatchInResult(ResultUsingLine, Batch)
       End Function

       ''' <summary>
       ''' Starts an iteration over the batches linked to an export through BatchExport, joined on
       ''' code and company and ordered by batch code. The cursor logic matches
       ''' FindFirstBatchUsingLine.
       ''' </summary>
       Function FindFirstBatchUsingExport(ByVal Export As GExport, ByRef Batch As GBatch) As Boolean
           Dim ResultNumber As Integer
           Dim SQL As String
           FindFirstBatchUsingExport = True
           SQL = "SELECT " & GetFieldList()
           SQL = SQL & " FROM Batch as B, BatchExport as BE"
           SQL = SQL & " WHERE BE.CompanyCode" & Export.CompanyCode.VBtoSQLEgal
           SQL = SQL & " AND BE.Export_Code" & Export.Code.VBtoSQLEgal
           SQL = SQL & " AND BE.Batch_Code=B.Code"
           SQL = SQL & " AND BE.CompanyCode=B.CompanyCode"
           SQL = SQL & " ORDER BY B.Code"
           FindFirstBatchUsingExport = GGlobal.MDB.ExecuteQueryWithResult(SQL, ResultUsingExport, ResultNumber)
           If FindFirstBatchUsingExport = True Then
               If ResultNumber <> 0 Then
                   Call InitWithResult(ResultUsingExport, Batch)
               Else
                   Call ResultUsingExport.Close()
                   FindFirstBatchUsingExport = False
               End If
           End If
       End Function


       Function FindNextBatchUsingExport(ByRef Batch As GBatch) As Boolean
           FindNextBatchUsingExport = FindNextBatchInResult(ResultUsingExport, Batch)
       End Function

       ''' <summary>
       ''' Shared step for both iterations. It moves to the next row and closes the cursor as soon
       ''' as EOF is reached, so a caller that reads to the end needs no extra cleanup. A caller
       ''' that stops early should use CloseAllResults.
       ''' </summary>
       Private Function FindNextBatchInResult(ByRef result As GMDBResultSet, ByRef Batch As GBatch) As Boolean
           FindNextBatchInResult = True

           Call result.MoveNext()
           If result.EOF = True Then
               Call result.Close()
               FindNextBatchInResult = False
           End If
           If FindNextBatchInResult = True Then Call InitWithResult(result, Batch)
       End Function

	''' <summary>
	''' Rewrites every column except the key (Code, CompanyCode) from the object. Callers must
	''' therefore pass a fully loaded batch, or stored values are overwritten with whatever the
	''' object holds.
	''' </summary>
	Function Update(ByVal Batch As GBatch, ByVal GCommit As Boolean) As Boolean
		
		Dim SQL As String
		
		Update = True
		If GCommit = True Then Update = GGlobal.MDB.BeginTransaction
		If Update = True Then
			SQL = "UPDATE Batch SET Label=" & Batch.Label.VBtoSQL
               SQL = SQL & ",AppendFile=" & Batch.AppendFile.VBtoSQL(GGlobal.MDB.BaseType)
			SQL = SQL & ",BatchPath=" & Batch.BatchPath.VBtoSQL
			SQL = SQL & ",BatchPathLine=" & Batch.BatchPathLine.VBtoSQL
               SQL = SQL & ",AllowAutomatic=" & Batch.AllowAutomatic.VBtoSQL(GGlobal.MDB.BaseType)
			SQL = SQL & ",TraceLevel=" & Batch.TraceLevel
			SQL = SQL & ",ArchivePath=" & Batch.ArchivePath.VBtoSQL
               SQL = SQL & ",LastEndDate=" & Batch.LastEndDate.DateVBtoSQL(GGlobal.MDB.BaseType)
			SQL = SQL & ",DefaultStartDate=" & Batch.DefaultStartDate
			SQL = SQL & ",DefaultEndDate=" & Batch.DefaultEndDate
			SQL = SQL & ",DefaultStartDateOffset=" & Batch.DefaultStartDateOffset
			SQL = SQL & ",DefaultEndDateOffset=" & Batch.DefaultEndDateOffset
               SQL = SQL & ",ShellCmd=" & Batch.ShellCmd.VBtoSQL
			SQL = SQL & ",CultureName=" & Batch.CultureName.VBtoSQL
			SQL = SQL & ",EncodingMode=" & Batch.EncodingMode
			SQL = SQL & ",MailAlert=" & Batch.MailAlert.VBtoSQL(GGlobal.MDB.BaseType)
			SQL = SQL & " WHERE Code" & Batch.Code.VBtoSQLEgal
			SQL = SQL & " AND CompanyCode" & Batch.CompanyCode.VBtoSQLEgal
			Update = GGlobal.MDB.ExecuteQuery(SQL)
		End If
		If GCommit = True Then Call GGlobal.MDB.EndTransaction(Update)
	End Function
	
	''' <summary>
	''' On Error Resume Next lets each Close run even when a cursor was never opened or is already
	''' closed.
	''' </summary>
	Sub CloseAllResults()
		
		On Error Resume Next
		Call result.Close()
		Call ResultUsingLine.Close()
		Call ResultUsingExport.Close()
	End Sub

       ''' <summary>
       ''' Copies one row into the batch object. Wrapping each value in extra parentheses passes it
       ''' ByVal. String-like fields go through SQLToVB, while the flags, numbers and enums are
       ''' assigned directly.
       ''' </summary>
       Private Sub InitWithResult(ByRef result As GMDBResultSet, ByRef Batch As GBatch)
         
		Call Batch.CompanyCode.SQLToVB((result.rdoColumns("CompanyCode").Value))
		Call Batch.Code.SQLToVB((result.rdoColumns("Code").Value))
		Call Batch.Label.SQLToVB((result.rdoColumns("Label").Value))
		Call Batch.BatchPathLine.SQLToVB((result.rdoColumns("BatchPathLine").Value))
		Call Batch.BatchPath.SQLToVB((result.rdoColumns("BatchPath").Value))
		Batch.AppendFile.Value = (result.rdoColumns("AppendFile").Value)
           Batch.AllowAutomatic.Value = result.rdoColumns("AllowAutomatic").Value
		Call Batch.ArchivePath.SQLToVB((result.rdoColumns("ArchivePath").Value))
		Batch.TraceLevel = (result.rdoColumns("TraceLevel").Value)
		Call Batch.LastEndDate.SQLToVB((result.rdoColumns("LastEndDate").Value))
		Batch.DefaultStartDate = (result.rdoColumns("DefaultStartDate").Value)
		Batch.DefaultEndDate = (result.rdoColumns("DefaultEndDate").Value)
		Batch.DefaultStartDateOffset = (result.rdoColumns("DefaultStartDateOffset").Value)
		Batch.DefaultEndDateOffset = (result.rdoColumns("DefaultEndDateOffset").Value)
           Call Batch.ShellCmd.SQLToVB((result.rdoColumns("ShellCmd").Value))
		Call Batch.CultureName.SQLToVB((result.rdoColumns("CultureName").Value))
		Batch.EncodingMode = (result.rdoColumns("EncodingMode").Value)
		Call Batch.MailAlert.SQLToVB((result.rdoColumns("MailAlert").Value))
		
	End Sub
	
	''' <summary>
	''' Rebuilds a readable timestamp from a folder stamp laid out as yyyymmddhhmmss. Characters
	''' 7-8, 5-6 and 1-4 become day/month/year. Then come the separator, characters 9-10 and 11-12
	''' as hour and minute, and the last two characters as seconds. The input must begin with the
	''' 14-digit stamp, such as the part after "Code-" in an archive folder name.
	''' </summary>
	Function DirToDate(ByRef s As String, ByRef Separator As String) As String
		DirToDate = Mid(s, 7, 2) & "/" & Mid(s, 5, 2) & "/" & Left(s, 4) & Separator & Mid(s, 9, 2) & ":" & Mid(s, 11, 2) & ":" & Right(s, 2)
	End Function
	
	''' <summary>
	''' In this format string, the mm after hh is read as minutes, so the result is a 14-digit
	''' stamp. Run uses it to name the archive folder.
	''' </summary>
	Function DateToDir(ByRef s As String) As String
		DateToDir = VB6.Format(s, "yyyymmddhhmmss")
	End Function
	
	''' <summary>
	''' Title of one archive: the batch label, then the folder stamp shown with "-" between date and
	''' time.
	''' </summary>
	Function GetArchiveTitle(ByRef Batch As GBatch, ByRef directory As String) As String
		GetArchiveTitle = Batch.Label.Value & " " & DirToDate(directory, "-")
	End Function
	
	''' <summary>
	''' Appends the run report to Summary.txt. It writes the run mode, and the user only for manual
	''' runs with a known cashier. It writes the period when dates are set, then start, end and
	''' duration with aligned labels, and finally success, or failure followed by
	''' GGlobal.ErrMessage.
	''' </summary>
	Private Sub WriteSummary(ByRef Batch As GBatch, ByRef startRun As GBDate, ByRef endRun As GBDate, ByRef success As Boolean)
		
		Dim StrResult As String
		Dim s1 As String
		Dim s2 As String
		Dim s3 As String
		Dim len1 As Short
		Dim StrRunPeriod As String = ""
		
		GGlobal.SummaryFile.WriteLine_Renamed(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDSummary, GDeclaration.ESummaryMessage.ESMResultTitle))
		GGlobal.SummaryFile.WriteLine_Renamed(" " & GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDSummary, GDeclaration.ESummaryMessage.ESMRunMode) & " " & IIf(GGlobal.Automatic = True, GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDSummary, GDeclaration.ESummaryMessage.ESMAutomatic), GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDSummary, GDeclaration.ESummaryMessage.ESMManual)))
		If (Not GGlobal.Automatic) And (Not GGlobal.GGEXPI.Cashier Is Nothing) Then
			GGlobal.SummaryFile.WriteLine_Renamed(" " & GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDSummary, GDeclaration.ESummaryMessage.ESMUser) & " " & GGlobal.GGEXPI.Cashier.Code.Value)
		End If
		If Not StartDate Is Nothing Then
			StrRunPeriod = " " & GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDSummary, GDeclaration.ESummaryMessage.ESMStartDate) & " " & StartDate.DateFormatString
		End If
		If Not EndDate Is Nothing Then
			StrRunPeriod = StrRunPeriod & " " & GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDSummary, GDeclaration.ESummaryMessage.ESMEndDate) & " " & EndDate.DateFormatString
		End If
		If StrRunPeriod <> "" Then GGlobal.SummaryFile.WriteLine_Renamed(StrRunPeriod)
		
		s1 = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDSummary, GDeclaration.ESummaryMessage.ESMStartRun)
		s2 = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDSummary, GDeclaration.ESummaryMessage.ESMEndRun)
		s3 = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDSummary, GDeclaration.ESummaryMessage.ESMDRunDuration)
		' Labels are padded to the longest of the three. For example, lengths 10, 8 and 12 give
		' len1 = 12, so the " : " columns line up.
		len1 = IIf(Len(s1) > Len(s2), Len(s1), Len(s2))
		len1 = IIf(len1 > Len(s3), len1, Len(s3))
		
		GGlobal.SummaryFile.WriteLine_Renamed(" " & GBasicGBGlobal_definst.GB.Tabul(s1, len1) & " : " & startRun.DateTimeFormatString)
		GGlobal.SummaryFile.WriteLine_Renamed(" " & GBasicGBGlobal_definst.GB.Tabul(s2, len1) & " : " & endRun.DateTimeFormatString)
		' The duration is the difference of the two OLE dates shown as a time of day, so it wraps
		' past 24 hours. A 25-hour run shows as 01:00:00.
		GGlobal.SummaryFile.WriteLine_Renamed(" " & GBasicGBGlobal_definst.GB.Tabul(s3, len1) & " : " & Date.FromOADate(endRun.Value.ToOADate - startRun.Value.ToOADate).ToString("HH:mm:ss"))
		
		StrResult = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDSummary, GDeclaration.ESummaryMessage.ESMResult)
		If success = True Then
			GGlobal.SummaryFile.WriteLine_Renamed(" " & StrResult & " " & GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDSummary, GDeclaration.ESummaryMessage.ESMSuccess))
		Else
			GGlobal.SummaryFile.WriteLine_Renamed(" " & StrResult & " " & GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDSummary, GDeclaration.ESummaryMessage.ESMFail))
			GGlobal.SummaryFile.WriteLine_Renamed(" " & GGlobal.ErrMessage)
		End If
	End Sub

       ''' <summary>
       ''' Executes a batch end to end and returns True only when every step succeeded. Each step
       ''' runs only while AllIsOK is still True, so the first failure skips the rest up to the
       ''' summary, which is always written once the archive folder exists.
       ''' </summary>
       Function Run(ByRef Batch As GBatch) As Boolean
           Dim IsOK As Boolean
           Dim AllIsOK As Boolean
           Dim Export As GExport
           Dim PathArchive As String
           Dim s As String = ""
           Dim startRun As GBDate
           Dim endRun As GBDate
           Dim Directory As String = ""
           Dim BatchFile As New GBasicFile
           Dim Drive As New GDrive
           Dim BatchDirectory As String = ""
           Dim p As MSMailParam

           Export = New GExport

           ' Resets the shared line counter and the per-run state before any export runs, since
           ' exports and counters read these fields during the run.
           GGlobal.MLine.InternalRef = 0
           RunningBatch = Batch
           startRun = New GBDate
           StartRunDate = startRun
           NumCounterList = New GCollectionGNumCounter
           startRun.Value = Now
           BatchLineNumber = 1
           AllIsOK = True
           With frmWorking.DefInstance
               .DisplayStatus(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMArchiveCreating) & "...")
           End With
           ' Each run archives into ArchivePath\Code-yyyymmddhhmmss. ClearHistory later deletes
           ' folders matching this Code- prefix.
           PathArchive = Batch.ArchivePath.Value & "\" & Batch.Code.Value & "-" & DateToDir(startRun.DateTimeFormatString())

           ' Ouverture des fichiers
           Call GGlobal.TraceFile.Init(PathArchive & "\Trace.txt", GDeclaration.EFileType.EFTTrace, Batch.EncodingMode, Batch.TraceLevel)

           ' If the archive folder cannot be created, Run traces the error and returns False at
           ' once. It then skips Batch.txt, the summary, the mails and the clearing of the run
           ' fields below.
           If AllIsOK = True Then AllIsOK = GBasicGBGlobal_definst.GB.MakeDirectory(PathArchive)
           With frmWorking.DefInstance
               .DisplayStatus("")
           End With
           If AllIsOK = False Then
               GBasicGBGlobal_definst.GB.Error.Level = 0
               Batch.Trace(GGlobal.ErrMessage)
               Run = False
               Exit Function
           End If

           Call GGlobal.BatchFile.Init(PathArchive & "\Batch.txt", GDeclaration.EFileType.EFTBatch, Batch.EncodingMode, GDeclaration.ETraceLevel.ETLNone)
           Call GGlobal.SummaryFile.Init(PathArchive & "\Summary.txt", GDeclaration.EFileType.EFTSummary, Batch.EncodingMode, GDeclaration.ETraceLevel.ETLNone)

           ' Copier le fichier Batch de base dans le répertoire d'archivage
           Batch.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMStartWork))
           If AllIsOK = True Then
               ' With AppendFile set, the previous output at BatchPath is copied into the archive,
               ' so this run adds to it. If that file does not exist, or AppendFile is off, an
               ' empty Batch.txt is started instead. An inaccessible directory fails the run.
               If Batch.AppendFile.Value = True Then
                   Batch.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMFindPrevious))
                   GBasicGBGlobal_definst.GB.AnalyzePath(Batch.BatchPath.Value, Directory, BatchDirectory)
                   AllIsOK = GBasicGBGlobal_definst.GB.DirIsAccessible(Directory, True)
                   If AllIsOK = True Then
                       If GBasicGBGlobal_definst.GB.ExistFile(Batch.BatchPath.Value, True) <> "" Then
                           Batch.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMCopyPrevious))
                           AllIsOK = GBasicGBGlobal_definst.GB.CopyFile(Batch.BatchPath.Value, PathArchive & "\Batch.txt", True)
                       Else
                           AllIsOK = GGlobal.BatchFile.CreateEmptyFile
                       End If
                   End If
                   If AllIsOK = False Then GGlobal.GGEXPI.Error.Level = 0
               Else
                   AllIsOK = GGlobal.BatchFile.CreateEmptyFile
               End If
           End If

           ' Export des fichiers pour le batch courant
           If AllIsOK = True Then
               ' NumOrder counts the exports actually run, 1 for the first. The first export that
               ' fails stops the loop and closes the export cursors, because the iteration is
               ' abandoned before reaching its end.
               Export.NumOrder = 0
               IsOK = Batch.FindFirstExport(Export)
               Do While IsOK = True
                   GGlobal.MExport.RunningExport = Export
                   Export.NumOrder = Export.NumOrder + 1
                   AllIsOK = Export.Run()
                   If AllIsOK = False Then
                       GGlobal.MExport.CloseAllResults()
                       Exit Do
                   End If
                   IsOK = Batch.FindNextExport(Export)
               Loop

               If AllIsOK = True Then
                   ' Counters are saved only after every export succeeded.
                   AllIsOK = SaveNumCounters()
               End If
           End If

           ' The shell command runs only when one is configured, after the exports so it can use
           ' the finished Batch.txt through %File.
           If AllIsOK = True And Batch.ShellCmd.Value <> "" Then
               AllIsOK = ExecuteShellCmd(Batch, PathArchive)
           End If

           ' Copie du fichier batch vers la destination spécifiée
           If AllIsOK Then AllIsOK = GetBatchPath(Batch, s)

           If AllIsOK = True Then
               If s <> "" Then
                   Batch.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMCopyFile))
                   BatchFile.Path = s
                   ' The destination folder is created before copying. Its own result is not
                   ' checked, so only the copy decides AllIsOK.
                   GBasicGBGlobal_definst.GB.MakeDirectory(BatchFile.GetDirPath())
                   If AllIsOK = True Then AllIsOK = GBasicGBGlobal_definst.GB.CopyFile(PathArchive & "\Batch.txt", s, True)
                   If AllIsOK = False Then GGlobal.GGEXPI.Error.Level = 0
               End If
           End If

           If AllIsOK Then
               ' Users registered for result mails get the destination file as an attachment. The
               ' mail is skipped when InitMailParamForResult finds no sender, server or recipient.
               Dim usercodes As List(Of GBasic.GBString) = GMail.GetUserCodesForResult(Batch.CompanyCode, Batch.Code)
               Dim userList As String

               If usercodes IsNot Nothing AndAlso usercodes.Count > 0 Then
                   userList = makeToList(UserToCashiers(Batch.CompanyCode, usercodes))
                   Dim resultMail As MSMailParam = InitMailParamForResult(Batch, userList, s)
                   If resultMail IsNot Nothing Then GGUI.SendToEMail(resultMail)
               End If
           End If

           ' LastEndDate advances only on success and only when the run had an end date. This lets
           ' the next EDRDLastEndDatePlusOne default start the day after.
           If AllIsOK = True And Not GGlobal.MBatch.EndDate Is Nothing Then
               Batch.LastEndDate.Value = GGlobal.MBatch.EndDate.Value
               AllIsOK = Batch.Update(True)
           End If

           If AllIsOK = False Then
               Batch.Trace(GGlobal.ErrMessage)
           End If

           ' Mise à jour du fichier Summary
           endRun = New GBDate
           endRun.Value = Now
           Call WriteSummary(Batch, startRun, endRun, AllIsOK)

           ' Vérifie si mail à envoyer

           p = Nothing

           ' Alert mails go out only in automatic runs of batches with MailAlert set. The
           ' recipients depend on success or failure.
           If Batch.MailAlert.Value = True AndAlso GGlobal.Automatic = True Then
               p = InitMailParam(AllIsOK, Batch)
           End If

           Batch.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMEndWork))

           ' The run state is cleared before the alert mail is sent, so nothing the sending step
           ' does can see this batch as running.
           StartDate = Nothing
           EndDate = Nothing
           StartRunDate = Nothing
           RunningBatch = Nothing

           NumCounterList = Nothing
           GGlobal.MExport.RunningExport = Nothing

           'Envoi du mail si nécessaire !
           If p IsNot Nothing Then GGUI.SendToEMail(p)

           Run = AllIsOK
       End Function

       ''' <summary>
       ''' Joins the user code values with ";", with no leading separator.
       ''' </summary>
       Private Function makeUsersList(ByVal users As List(Of GBasic.GBString)) As String
           Dim res As String = String.Empty
           Dim sep As Boolean = True
           For Each item As GBasic.GBString In users
               If sep = False Then res += ";"
               res += item.Value
               sep = False
           Next
           Return res
       End Function

       ''' <summary>
       ''' Builds the mail carrying a successful run's output file to the given users. It traces a
       ''' message and returns Nothing when the company has no sender address or mail server, or
       ''' when the recipient list is empty. The subject is the localized text plus the current date
       ''' and time, and the body repeats it with the batch label.
       ''' </summary>
       Private Function InitMailParamForResult(ByVal Batch As GBatch, ByVal userList As String, ByVal filePath As String) As MSMailParam
           Dim res As New MSMailParam
           res.MSMail_AttachmentName = filePath
           res.MSMail_DeliveryNotification = False
           res.MSMail_From = GGlobal.GGEXPI.Company.Mail.Value
           If String.IsNullOrEmpty(res.MSMail_From) Then
               Batch.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDGMBatch, EGMBatch.ERRNoSender))
               Return Nothing
           End If
           Dim m As String = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDGMBatch, EGMBatch.ESubjectForResult) & " "
           m += Now.ToShortDateString & " " & Now.ToShortTimeString
           res.MSMail_Message = m & vbCrLf & "Export : " & Batch.Label.Value
           res.MSMail_Password = GGlobal.GGEXPI.Company.MailServerPwd.Value
           res.MSMail_Port = GGlobal.GGEXPI.Company.MailServerPort
           res.MSMail_Server = GGlobal.GGEXPI.Company.MailServerName.Value
           If String.IsNullOrEmpty(res.MSMail_Server) Then
               Batch.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDGMBatch, EGMBatch.ERRNoServer))
               Return Nothing
           End If
           res.MSMail_SSL = GGlobal.GGEXPI.Company.MailSSL.Value
           res.MSMail_Subject = m
           res.MSMail_ToList = userList
           If String.IsNullOrEmpty(res.MSMail_ToList) Then
               Batch.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDGMBatch, EGMBatch.ERRNoReceiver))
               Return Nothing
           End If
           res.MSMail_User = GGlobal.GGEXPI.Company.MailServerLogin.Value
           Return res
       End Function

       ''' <summary>
       ''' Same construction as InitMailParamForResult, but it attaches Summary.txt and Trace.txt
       ''' separated by ";". The recipients come from GetMailToList according to the run outcome.
       ''' </summary>
       Private Function InitMailParam(ByVal AllIsOK As Boolean, ByVal Batch As GBatch) As MSMailParam
           Dim res As New MSMailParam
           res.MSMail_AttachmentName = GGlobal.SummaryFile.Path + ";" + GGlobal.TraceFile.Path
           res.MSMail_DeliveryNotification = False
           res.MSMail_From = GGlobal.GGEXPI.Company.Mail.Value
           If String.IsNullOrEmpty(res.MSMail_From) Then
               Batch.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDGMBatch, EGMBatch.ERRNoSender))
               Return Nothing
           End If
           Dim m As String = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDGMBatch, EGMBatch.ESubject) & " "
           m += Now.ToShortDateString & " " & Now.ToShortTimeString
           res.MSMail_Message = m & vbCrLf & "Export : " & Batch.Label.Value
           res.MSMail_Password = GGlobal.GGEXPI.Company.MailServerPwd.Value
           res.MSMail_Port = GGlobal.GGEXPI.Company.MailServerPort
           res.MSMail_Server = GGlobal.GGEXPI.Company.MailServerName.Value
           If String.IsNullOrEmpty(res.MSMail_Server) Then
               Batch.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDGMBatch, EGMBatch.ERRNoServer))
               Return Nothing
           End If
           res.MSMail_SSL = GGlobal.GGEXPI.Company.MailSSL.Value
           res.MSMail_Subject = m
           res.MSMail_ToList = GetMailToList(AllIsOK, Batch)
           If String.IsNullOrEmpty(res.MSMail_ToList) Then
               Batch.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDGMBatch, EGMBatch.ERRNoReceiver))
               Return Nothing
           End If
           res.MSMail_User = GGlobal.GGEXPI.Company.MailServerLogin.Value
           Return res
       End Function

       ''' <summary>
       ''' Recipients are the users configured on this batch for the success or error alert type.
       ''' Only when GMail returns Nothing does it fall back to all company cashiers with that
       ''' export alert. An empty configured list gives no fallback, and InitMailParam then reports
       ''' no receiver.
       ''' </summary>
       Private Function GetMailToList(ByVal AllIsOk As Boolean, ByVal Batch As GBatch) As String
           Dim additionnalAlertType As GData.GCashier.EMailAdvertType
           If AllIsOk Then
               additionnalAlertType = GData.GCashier.EMailAdvertType.TEmail_Export_Success
           Else
               additionnalAlertType = GData.GCashier.EMailAdvertType.TEmail_Export_Error
           End If

           Dim res As List(Of GData.GCashier) = GetCashierListForMail(AllIsOk, Batch)
           If res Is Nothing Then res = GDataGDGlobal_definst.GD.GetCashiersWithExportMailAlert(GGlobal.GGEXPI.Company.Code, additionnalAlertType)
           Return makeToList(res)
       End Function

       ''' <summary>
       ''' Joins the cashiers' mail addresses with ";". For example, three cashiers give "a;b;c",
       ''' and an empty or Nothing list gives "".
       ''' </summary>
       Private Function makeToList(ByVal cashiers As List(Of GData.GCashier)) As String
           Dim res As String = String.Empty
           If cashiers Is Nothing OrElse cashiers.Count = 0 Then
               Return res
           End If

           Dim sep As Boolean = True
           For Each item As GData.GCashier In cashiers
               If sep = False Then res += ";"
               res += item.Mail.Value
               sep = False
           Next
           Return res
       End Function

       Private Function GetCashierListForMail(ByVal AllIsOk As Boolean, ByVal Batch As GBatch) As List(Of GData.GCashier)

           Dim additionnalAlertType As GData.GCashier.EMailAdvertType
           If AllIsOk Then
               additionnalAlertType = GData.GCashier.EMailAdvertType.TEmail_Export_Success
           Else
               additionnalAlertType = GData.GCashier.EMailAdvertType.TEmail_Export_Error
           End If

           Dim users As List(Of GBasic.GBString) = GMail.GetUserCodes(Batch.CompanyCode, Batch.Code, additionnalAlertType)
           If users Is Nothing Then Return Nothing

           Return UserToCashiers(Batch.CompanyCode, users)
       End Function

       ''' <summary>
       ''' Resolves user codes to cashiers of the company. Codes with no matching cashier are
       ''' skipped, so the result may be shorter than the input or empty.
       ''' </summary>
       Private Function UserToCashiers(ByVal companycode As GBasic.GBString, ByVal userCodes As List(Of GBasic.GBString)) As List(Of GData.GCashier)
           If userCodes Is Nothing Then Return Nothing

           Dim res As New List(Of GData.GCashier)
           For Each item As GBasic.GBString In userCodes
               Dim cash As New GData.GCashier
               If GDataGDGlobal_definst.GD.FindCashier(companycode, item, cash) Then
                   res.Add(cash)
               End If
           Next
           Return res
       End Function

       ''' <summary>
       ''' Manual entry point. When the batch needs dates, the shared GGlobal.MBatch gets new start
       ''' and end dates filled with the defaults, and frmDates lets the user edit them. The shared
       ''' canceled object is how the dialog reports a cancel. If not canceled, frmWorking runs the
       ''' batch modally. The return value is True unless the user canceled.
       ''' </summary>
       Function RunNotAutomatic(ByRef Batch As GBatch) As Boolean
           Dim canceled As GBBoolean
           Dim iFrm As frmDates

           canceled = New GBBoolean
           iFrm = New frmDates

           canceled.Value = False
           If Batch.NeedDates() = True Then
               GGlobal.MBatch.StartDate = New GBDate
               GGlobal.MBatch.EndDate = New GBDate

               Call GGlobal.MBatch.SetDefaultRunningDates(Batch)
               iFrm.canceled = canceled
               iFrm.ShowDialog()
               System.Windows.Forms.Application.DoEvents()
           End If

           If canceled.Value = False Then
               frmWorking.DefInstance.Batch = Batch
               frmWorking.DefInstance.ShowDialog()
           End If
           RunNotAutomatic = Not canceled.Value
       End Function

       ''' <summary>
       ''' Runs the configured command without waiting for it to finish, so True means only that it
       ''' was launched. Any error jumps to L0, which returns False and records the error with the
       ''' expanded command in brackets.
       ''' </summary>
       Private Function ExecuteShellCmd(ByRef Batch As GBatch, ByRef PathArchive As String) As Boolean
           Dim ReplaceFile As GBString
           
		On Error GoTo L0
		ReplaceFile = New GBString
		
		ReplaceFile.Value = Batch.ShellCmd.Value
		' Every %File, in any letter case, is replaced with the full path of the archived
		' Batch.txt, written as this machine writes paths.
		ReplaceFile.Replace("%File", GBasicCS.GG7.LocalPath(PathArchive & "\Batch.txt"), CompareMethod.Text)
		
		Call Shell(ReplaceFile.Value, AppWinStyle.NormalFocus)
		ExecuteShellCmd = True
		Exit Function
L0: 
		ExecuteShellCmd = False
           GGlobal.GGEXPI.Error.InitWithString(Err.Description, GBasic.GDeclaration.EErrorLevel.ELNone, "GMBatch", "ExecuteShellCmd", "[" & ReplaceFile.Value & "]", Err.Description, Err.Number, "")
	End Function
	
	''' <summary>
	''' EndDate is computed first because the EDRDEndDateMinusOffset start counts back from it. For
	''' example, offset 7 makes the start 7 days before the end. Both StartDate and EndDate must
	''' already exist, as RunNotAutomatic ensures.
	''' </summary>
	Sub SetDefaultRunningDates(ByVal Batch As GBatch)
		EndDate.Value = GetDefaultRunningDate(Batch.DefaultEndDate, Batch.DefaultEndDateOffset, Batch.LastEndDate)
		If Batch.DefaultStartDate = GDeclaration.EDefaultRunningDate.EDRDEndDateMinusOffset Then
			StartDate.Value = EndDate.Value.AddDays(-Batch.DefaultStartDateOffset)
		Else
			StartDate.Value = GetDefaultRunningDate(Batch.DefaultStartDate, Batch.DefaultStartDateOffset, Batch.LastEndDate)
		End If
	End Sub

       ''' <summary>
       ''' Maps a default-date rule to a date. Offset is used only by the Today plus and minus
       ''' rules. Rules based on Now keep the current time of day, while the month rules return
       ''' midnight. An unknown rule yields Now.
       ''' </summary>
       Private Function GetDefaultRunningDate(ByVal DefaultRunningDate As GDeclaration.EDefaultRunningDate, ByVal Offset As Integer, ByVal BatchLastEndDate As GBDate) As Date
           Select Case DefaultRunningDate
               Case GDeclaration.EDefaultRunningDate.EDRDStartSeason : GetDefaultRunningDate = GDataGDGlobal_definst.GD.GDConfig.StartDate.Value
               Case GDeclaration.EDefaultRunningDate.EDRDEndSeason : GetDefaultRunningDate = GDataGDGlobal_definst.GD.GDConfig.EndDate.Value
               Case GDeclaration.EDefaultRunningDate.EDRDStartLastMonth : GetDefaultRunningDate = FirstDayOfLastMonth(Now)
               Case GDeclaration.EDefaultRunningDate.EDRDEndLastMonth : GetDefaultRunningDate = DateAdd(DateInterval.Day, -1, FirstDayOfMonth(Now))
               Case GDeclaration.EDefaultRunningDate.EDRDStartMonth : GetDefaultRunningDate = FirstDayOfMonth(Now)
               Case GDeclaration.EDefaultRunningDate.EDRDEndMonth : GetDefaultRunningDate = LastDayOfMonth(Now)
               Case GDeclaration.EDefaultRunningDate.EDRDLastEndDatePlusOne
                   ' A batch that never ran has a null LastEndDate and starts today. Otherwise it
                   ' starts the day after, for example day 10 becomes day 11.
                   If BatchLastEndDate.DateIsNull = True Then
                       GetDefaultRunningDate = Now
                   Else
                       GetDefaultRunningDate = DateAdd(DateInterval.Day, 1, BatchLastEndDate.Value)
                   End If
               Case GDeclaration.EDefaultRunningDate.EDRDPreviousMonday : GetDefaultRunningDate = GetPreviousDate(DayOfWeek.Monday)
               Case GDeclaration.EDefaultRunningDate.EDRDPreviousTuesday : GetDefaultRunningDate = GetPreviousDate(DayOfWeek.Tuesday)
               Case GDeclaration.EDefaultRunningDate.EDRDPreviousWednesday : GetDefaultRunningDate = GetPreviousDate(DayOfWeek.Wednesday)
               Case GDeclaration.EDefaultRunningDate.EDRDPreviousThursday : GetDefaultRunningDate = GetPreviousDate(DayOfWeek.Thursday)
               Case GDeclaration.EDefaultRunningDate.EDRDPreviousFriday : GetDefaultRunningDate = GetPreviousDate(DayOfWeek.Friday)
               Case GDeclaration.EDefaultRunningDate.EDRDPreviousSaturday : GetDefaultRunningDate = GetPreviousDate(DayOfWeek.Saturday)
               Case GDeclaration.EDefaultRunningDate.EDRDPreviousSunday : GetDefaultRunningDate = GetPreviousDate(DayOfWeek.Sunday)
               Case GDeclaration.EDefaultRunningDate.EDRDNextMonday : GetDefaultRunningDate = GetNextDate(DayOfWeek.Monday)
               Case GDeclaration.EDefaultRunningDate.EDRDNextTuesday : GetDefaultRunningDate = GetNextDate(DayOfWeek.Tuesday)
               Case GDeclaration.EDefaultRunningDate.EDRDNextWednesday : GetDefaultRunningDate = GetNextDate(DayOfWeek.Wednesday)
               Case GDeclaration.EDefaultRunningDate.EDRDNextThursday : GetDefaultRunningDate = GetNextDate(DayOfWeek.Thursday)
               Case GDeclaration.EDefaultRunningDate.EDRDNextFriday : GetDefaultRunningDate = GetNextDate(DayOfWeek.Friday)
               Case GDeclaration.EDefaultRunningDate.EDRDNextSaturday : GetDefaultRunningDate = GetNextDate(DayOfWeek.Saturday)
               Case GDeclaration.EDefaultRunningDate.EDRDNextSunday : GetDefaultRunningDate = GetNextDate(DayOfWeek.Sunday)
               Case GDeclaration.EDefaultRunningDate.EDRDTodayMinusOffset : GetDefaultRunningDate = Now.AddDays(-Offset)
               Case GDeclaration.EDefaultRunningDate.EDRDTodayPlusOffset : GetDefaultRunningDate = Now.AddDays(Offset)
               Case GDeclaration.EDefaultRunningDate.EDRDToday : GetDefaultRunningDate = Now
               Case Else : GetDefaultRunningDate = Now
           End Select
       End Function

       ''' <summary>
       ''' Goes back 1 to 7 days, never 0. For example, on a Wednesday (3) asking for Monday (1):
       ''' (3+6-1) Mod 7 = 1, plus 1, gives 2 days back. On a Monday asking for Monday: 6 Mod 7 + 1
       ''' = 7, a full week back. Adding 6 keeps the Mod operand non-negative.
       ''' </summary>
       Private Function GetPreviousDate(ByVal PreviousDayOfWeek As DayOfWeek) As Date
           Dim res As Date = Now
           Return res.AddDays(-(((Now.DayOfWeek + 6 - PreviousDayOfWeek) Mod 7) + 1))
       End Function


       ''' <summary>
       ''' Goes forward 1 to 7 days. For example, on a Wednesday (3) asking for Friday (5): (6+5-3)
       ''' Mod 7 = 1, plus 1, gives 2 days ahead. On the same weekday it goes 7 days ahead.
       ''' </summary>
       Private Function GetNextDate(ByVal NextDayOfWeek As DayOfWeek) As Date
           Dim res As Date = Now
           Return res.AddDays(((6 + NextDayOfWeek - Now.DayOfWeek) Mod 7) + 1)
       End Function

       ''' <summary>
       ''' Steps back from the first of the month, so in January it lands on December 1 of the
       ''' previous year.
       ''' </summary>
       Private Function FirstDayOfLastMonth(ByRef d As Date) As Date
           Return FirstDayOfMonth(d).AddMonths(-1)
       End Function

       Private Function FirstDayOfMonth(ByVal d As Date) As Date
           Return New Date(d.Year, d.Month, 1)
       End Function

       Private Function LastDayOfMonth(ByVal d As Date) As Date
           Return New Date(d.Year, d.Month, Date.DaysInMonth(d.Year, d.Month))
       End Function

       ''' <summary>
       ''' Returns the given weekday within the current Sunday-based week, which may be before or
       ''' after today.
       ''' </summary>
       Private Function GetDayInWeek(ByVal dow As DayOfWeek) As Date
           Dim res As Date = Now
           Return res.AddDays(dow - Now.DayOfWeek)
       End Function

       ''' <summary>
       ''' When the batch names a destination line, the path is produced by running that line for
       ''' the current company, which needs the line and all its column expressions to load. Without
       ''' a line, BatchPath is used as it is and the method always succeeds.
       ''' </summary>
       Private Function GetBatchPath(ByRef Batch As GBatch, ByRef Path As String) As Boolean
           Dim Line As GLine

           Line = New GLine

           If Batch.BatchPathLine.Value <> "" Then
               GetBatchPath = Line.Find(GGlobal.GGEXPI.Company.Code, Batch.BatchPathLine)
               If GetBatchPath = True Then GetBatchPath = Line.GetAllColExp()
               If GetBatchPath = True Then
                   GetBatchPath = GGlobal.MLine.RunToFilePath(Line, Path)
               End If
           Else
               GetBatchPath = True
               Path = Batch.BatchPath.Value
           End If
       End Function
	
	''' <summary>
	''' Writes every collected counter in one transaction, with Update(False) joining it. The first
	''' failure stops the loop and the whole transaction ends with False. An empty collection
	''' succeeds as long as the transaction opened.
	''' </summary>
	Private Function SaveNumCounters() As Boolean
		
		Dim NumCounter As GNumCounter
		
		NumCounter = New GNumCounter
		SaveNumCounters = GGlobal.MDB.BeginTransaction
		If SaveNumCounters = True Then
               For Each NumCounter In NumCounterList
                   SaveNumCounters = NumCounter.Update(False)
                   If SaveNumCounters = False Then Exit For
               Next
		End If
		Call GGlobal.MDB.EndTransaction(SaveNumCounters)
	End Function
	
	''' <summary>
	''' Deletes every archive subfolder whose name starts with the batch code and "-", the naming
	''' Run uses. Only the folder name is upper-cased before comparison. A failed delete does not
	''' stop the scan, because IsOK is overwritten by the next search.
	''' </summary>
	Sub ClearHistory(ByRef Batch As GBatch)
		
		Dim IsOK As Boolean
		Dim DirArchive As GDirectory
		Dim DirName As String
		
		DirName = ""
		DirArchive = New GDirectory
		DirArchive.Root = Batch.ArchivePath.Value
		
		IsOK = DirArchive.FindFirstSubDirectoryWithoutPath(DirName)
		Do While IsOK = True
               If UCase(Mid(DirName, 1, Len(Batch.Code.Value) + 1)) = Batch.Code.Value & "-" Then
                   IsOK = GBasicGBGlobal_definst.GB.DeleteAllDirectory(Batch.ArchivePath.Value & "\" & DirName)
               End If
               IsOK = DirArchive.FindNextSubDirectoryWithoutPath(DirName)
		Loop 
	End Sub

       Private Sub Class_Terminate_Renamed()
           StartDate = Nothing
           EndDate = Nothing
       End Sub

       ''' <summary>
       ''' Builds and launches the batch tree report for the codes in List. Formula slots 0 to 12
       ''' hold fixed headings and yes/no texts, and each working-date and export-type message then
       ''' gets the next free slot.
       ''' </summary>
       Sub PrintBatchTree(ByVal List As String)
           Dim IsOk As Boolean
           Dim IsThereSomething As Boolean
           Dim FormulaNum As Short
           Dim Message As GMessage
           Dim Ifile As String = ""
           Dim company As GData.GCompany
           Dim gbs As GReportDoc

           Message = New GMessage
           company = New GData.GCompany
           gbs = New GReportDoc

           gbs.Reset()
           GDataGDGlobal_definst.GD.FindCompany(GGlobal.GGEXPI.Company.Code, company)

           gbs.set_FFormulas(EBatchTreeList.ETitle, "FRHNow='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDBatchTreeList, EBatchTreeList.EFRHNow)) & " " & Now & " - " & GBasicGBGlobal_definst.GB.ActiveSeasonLabel & "'")
           gbs.set_FFormulas(1, ("FRHEditComp='" & company.Name.VBtoCR & " (" & company.Code.VBtoCR & ")" & "'"))
           gbs.ReportTitle = GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDBatchTreeList, EBatchTreeList.ETitle))
           gbs.WindowTitle = gbs.ReportTitle
           gbs.WindowState = System.Windows.Forms.FormWindowState.Maximized
           gbs.Destination = 0
           ' The BatchCode parameter receives List as given.
           gbs.set_ParameterFields(0, "BatchCode;" & List & ";TRUE")
           gbs.set_FFormulas(2, "FHBatch='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDObjectNames, GDeclaration.EObjectName.EONBatch)) & ":" & "'")
           gbs.set_FFormulas(3, "FHExport='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDObjectNames, GDeclaration.EObjectName.EONExport)) & ":" & "'")
           gbs.set_FFormulas(4, "FHTableExp='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDObjectNames, GDeclaration.EObjectName.EONTableExp)) & ":" & "'")
           gbs.set_FFormulas(5, "FHLine='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDObjectNames, GDeclaration.EObjectName.EONLine)) & ":" & "'")
           gbs.set_FFormulas(6, "FHLimit='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDObjectNames, GDeclaration.EObjectName.EONLimit)) & ":" & "'")
           gbs.set_FFormulas(7, "FHWorkingDate='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDBatchTreeList, EBatchTreeList.EFHWorkingDate)) & ":" & "'")
           gbs.set_FFormulas(8, "FHTypeExp='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDBatchTreeList, EBatchTreeList.EFHTypeExp)) & ":" & "'")
           gbs.set_FFormulas(9, "FHOffset='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDBatchTreeList, EBatchTreeList.EFHOffset)) & ":" & "'")
           gbs.set_FFormulas(10, "FHGroupTableExp='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDBatchTreeList, EBatchTreeList.EFHGroupTableExp)) & ":" & "'")
           gbs.set_FFormulas(11, "FYes='" & GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDBooleanValue, GDeclaration.EBooleanValue.EBVYes) & "'")
           gbs.set_FFormulas(12, "FNo='" & GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDBooleanValue, GDeclaration.EBooleanValue.EBVNo) & "'")

           'Paramétrage des noms de rapports
           FormulaNum = 13
           ' Slots from 13 onward are numbered in the order the messages are found, so the report
           ' must refer to these formulas by name (FWD or FTE plus the message code), not by
           ' position.
           IsThereSomething = GGlobal.MMessage.FindFirstMessage(GDeclaration.EGGEXPDomain.EGGEXPDWorkingDate, Message)
           Do While IsThereSomething = True
               gbs.set_FFormulas(FormulaNum, "FWD" & Message.Code & "='" & GBasicGBGlobal_definst.GB.VBtoCR(Message.Message) & "'")
               FormulaNum = FormulaNum + 1
               IsThereSomething = GGlobal.MMessage.FindNextMessage(Message)
           Loop

           IsThereSomething = GGlobal.MMessage.FindFirstMessage(GDeclaration.EGGEXPDomain.EGGEXPDTypeExp, Message)
           Do While IsThereSomething = True
               gbs.set_FFormulas(FormulaNum, "FTE" & Message.Code & "='" & GBasicGBGlobal_definst.GB.VBtoCR(Message.Message) & "'")
               FormulaNum = FormulaNum + 1
               IsThereSomething = GGlobal.MMessage.FindNextMessage(Message)
           Loop
           ' The report file path comes from the configuration, with DesignReport\EXPBatchTree.rpt
           ' as the default, relative to G7Path.
           IsOk = GGlobal.Config.ReadString("Report", "BatchTree", "DesignReport\EXPBatchTree.rpt", Ifile, False)
           gbs.ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" & Ifile
           gbs.Connect = "DSN=" & GGlobal.GGEXPI.DSN & ";UID=" & GBasicGBGlobal_definst.GB.UserName & ";PWD=" & GBasicGBGlobal_definst.GB.Password & ";"
           ' Everything above must be set before Action is assigned, since this assignment is the
           ' last step.
           gbs.Action = 1

       End Sub
End Class
