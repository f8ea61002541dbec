''' <summary>
''' Stores report definitions and their criteria rows by building SQL text from a GUIReport's values
''' and running it through MDB. Every write method takes GCommit: when True it opens and ends its
''' own transaction, and when False it runs inside whatever transaction the caller holds. On failure
''' the writes fill GD.Error's class, method and info, and FindReport records a full error; every
''' method reports through its Boolean result rather than raising. Criteria rows are keyed by the
''' report's company code, type and code. They come in general and statistic kinds, which
''' LoadCriteria and LoadStatCode read separately.
''' </summary>
Friend Class GMGUIAccount

    ''' <summary>
    ''' Error number passed to GD.Error.Init when FindReport does not get exactly one row.
    ''' </summary>
    Private Enum Error_Renamed
        EFindReport
    End Enum

    Public Function AddNewReport(ByVal Report As GUIReport, ByVal GCommit As Boolean) As Boolean
        Dim OK As Boolean
        Dim SQLQuery As String

        OK = True
        ' The column order here must match the order of the values appended below; each GBString
        ' turns itself into a SQL literal through VBtoSQL.
        SQLQuery = "INSERT INTO Report (CompanyCode,RType,Code,Label,Detail,"
        SQLQuery = SQLQuery & "Check,Check2,CumulType,CumulType2,CumulType3,CalendarCode)"
        SQLQuery = SQLQuery & " VALUES (" & Report.CompanyCode.VBtoSQL
        ' RType is an enum and is concatenated as its underlying number; the three byte cumulation
        ' types below are written the same way.
        SQLQuery = SQLQuery & "," & Report.RType
        SQLQuery = SQLQuery & "," & Report.Code.VBtoSQL
        SQLQuery = SQLQuery & "," & Report.Label.VBtoSQL
        ' The flags are converted using the driver type, so the boolean literal written depends on
        ' the database in use.
        SQLQuery = SQLQuery & "," & Report.detail.VBtoSQL(MDB.BaseType)
        SQLQuery = SQLQuery & "," & Report.Check.VBtoSQL(MDB.BaseType)
        SQLQuery = SQLQuery & "," & Report.Check2.VBtoSQL(GGlobal.MDB.BaseType)
        SQLQuery = SQLQuery & "," & Report.CumulType
        SQLQuery = SQLQuery & "," & Report.CumulType2
        SQLQuery = SQLQuery & "," & Report.CumulType3
        SQLQuery = SQLQuery & "," & Report.CalendarCode.VBtoSQL
        SQLQuery = SQLQuery & ")"

        ' If BeginTransaction fails, the insert is skipped, but EndTransaction is still called
        ' with False, so the outcome decides how the transaction ends.
        If GCommit Then OK = MDB.BeginTransaction
        If OK Then OK = MDB.ExecuteQuery(SQLQuery)
        If GCommit Then MDB.EndTransaction(OK)

        If Not OK Then
            UpgradeSupport.GDataGDGlobal_definst.GD.Error.Class = "GMGUIAccount"
            UpgradeSupport.GDataGDGlobal_definst.GD.Error.Method = "AddNewReport"
            UpgradeSupport.GDataGDGlobal_definst.GD.Error.Info = Report.CompanyCode.Value & " " & Report.Code.Value
        End If

        AddNewReport = OK

    End Function

    Friend Function AddLinkCriteria(ByVal Report As GUIReport, ByVal CType_Renamed As GDeclaration.EReportCriteria, ByVal CVALUE As GReport.GCriteria, ByVal CriteriaType As GDeclaration.ECriteriaType, ByVal GCommit As Boolean) As Boolean
        Dim SQLQuery As String
        Dim OK As Boolean
        Dim ICriteriaRef As Double
        ' A value is taken from GB.InternalRef for each inserted row and written to the
        ' InternalRef column through CStr.
        ICriteriaRef = UpgradeSupport.GBasicGBGlobal_definst.GB.InternalRef()
        OK = True

        SQLQuery = "INSERT INTO ReportCriteria (Report_CompanyCode,Report_Type,Report_Code,"
        SQLQuery = SQLQuery & "InternalRef,Criteria,Egality,CValue,CriteriaType,StatCode,Label)"
        SQLQuery = SQLQuery & " VALUES (" & Report.CompanyCode.VBtoSQL
        SQLQuery = SQLQuery & "," & Report.RType
        SQLQuery = SQLQuery & "," & Report.Code.VBtoSQL
        SQLQuery = SQLQuery & "," & CStr(ICriteriaRef)
        ' The criteria kind and CriteriaType are enums written as numbers; LoadCriteria and
        ' LoadStatCode filter on these same two columns.
        SQLQuery = SQLQuery & "," & CType_Renamed
        SQLQuery = SQLQuery & "," & CVALUE.Egality.VBtoSQL(MDB.BaseType)
        SQLQuery = SQLQuery & "," & CVALUE.Value.VBtoSQL
        SQLQuery = SQLQuery & "," & CriteriaType
        ' CVALUE.Criteria goes into StatCode and CVALUE.Name into Label; LoadStatCode reads
        ' StatCode back into Criteria, so the pair round-trips.
        SQLQuery = SQLQuery & "," & CVALUE.Criteria.VBtoSQL
        SQLQuery = SQLQuery & "," & CVALUE.Name.VBtoSQL
        SQLQuery = SQLQuery & ")"

        If GCommit Then OK = MDB.BeginTransaction
        If OK Then OK = MDB.ExecuteQuery(SQLQuery)
        If GCommit Then MDB.EndTransaction(OK)

        If Not OK Then
            UpgradeSupport.GDataGDGlobal_definst.GD.Error.Class = "GMGUIAccount"
            UpgradeSupport.GDataGDGlobal_definst.GD.Error.Method = "AddLinkCriteria"
            UpgradeSupport.GDataGDGlobal_definst.GD.Error.Info = Report.CompanyCode.Value & " " & Report.Code.Value
        End If

        AddLinkCriteria = OK
    End Function

    Public Function UpdateReport(ByVal Report As GUIReport, ByVal GCommit As Boolean) As Boolean
        Dim SQLQuery As String
        Dim OK As Boolean

        OK = True
        ' Company code, type and code only locate the row, so this method cannot change a report's
        ' key.
        SQLQuery = "UPDATE Report SET Label = " & Report.Label.VBtoSQL
        SQLQuery = SQLQuery & ", Detail = " & Report.detail.VBtoSQL(MDB.BaseType)
        SQLQuery = SQLQuery & ", Check = " & Report.Check.VBtoSQL(MDB.BaseType)
        SQLQuery = SQLQuery & ", Check2 = " & Report.Check2.VBtoSQL(MDB.BaseType)
        SQLQuery = SQLQuery & ", CumulType = " & Report.CumulType
        SQLQuery = SQLQuery & ", CumulType2 = " & Report.CumulType2
        SQLQuery = SQLQuery & ", CumulType3 = " & Report.CumulType3
        SQLQuery = SQLQuery & ", CalendarCode = " & Report.CalendarCode.VBtoSQL
        ' VBtoSQLEgal is appended straight after the column name, so it supplies the comparison
        ' operator as well as the value, unlike the explicit "=" used for RType.
        SQLQuery = SQLQuery & " WHERE CompanyCode" & Report.CompanyCode.VBtoSQLEgal
        SQLQuery = SQLQuery & " AND RType = " & Report.RType
        SQLQuery = SQLQuery & " AND Code" & Report.Code.VBtoSQLEgal


        If GCommit Then OK = MDB.BeginTransaction
        If OK Then OK = MDB.ExecuteQuery(SQLQuery)
        If GCommit Then MDB.EndTransaction(OK)

        If Not OK Then
            UpgradeSupport.GDataGDGlobal_definst.GD.Error.Class = "GMGUIAccount"
            UpgradeSupport.GDataGDGlobal_definst.GD.Error.Method = "UpdateReport"
            UpgradeSupport.GDataGDGlobal_definst.GD.Error.Info = Report.CompanyCode.Value & " " & Report.Code.Value
        End If

        UpdateReport = OK

    End Function

    Public Function DeleteReport(ByVal Report As GUIReport, ByVal GCommit As Boolean) As Boolean
        Dim SQLQuery As String
        Dim OK As Boolean

        OK = True

        ' With GCommit True, both deletes share one transaction, and a failure is passed to
        ' EndTransaction for the pair as a whole.
        If GCommit Then OK = MDB.BeginTransaction

        ' Criteria rows are removed first, so the report row never disappears while its criteria
        ' remain.
        SQLQuery = "DELETE FROM ReportCriteria"
        SQLQuery = SQLQuery & " WHERE Report_CompanyCode" & Report.CompanyCode.VBtoSQLEgal
        SQLQuery = SQLQuery & " AND Report_Type=" & Report.RType
        SQLQuery = SQLQuery & " AND Report_Code" & Report.Code.VBtoSQLEgal
        If OK Then OK = MDB.ExecuteQuery(SQLQuery)

        ' When the first delete fails, the report delete is skipped and OK stays False.
        If OK Then
            SQLQuery = ("DELETE FROM Report")
            SQLQuery = SQLQuery & " WHERE CompanyCode" & Report.CompanyCode.VBtoSQLEgal
            SQLQuery = SQLQuery & " AND RType=" & Report.RType
            SQLQuery = SQLQuery & " AND Code" & Report.Code.VBtoSQLEgal
        End If
        If OK Then OK = MDB.ExecuteQuery(SQLQuery)
        If GCommit Then MDB.EndTransaction(OK)

        If Not OK Then
            UpgradeSupport.GDataGDGlobal_definst.GD.Error.Class = "GMGUIAccount"
            UpgradeSupport.GDataGDGlobal_definst.GD.Error.Method = "DeleteReport"
            UpgradeSupport.GDataGDGlobal_definst.GD.Error.Info = Report.CompanyCode.Value & " " & Report.Code.Value
        End If

        DeleteReport = OK

    End Function

    ''' <summary>
    ''' Removes every criteria row of the report, general and statistic alike, but leaves the Report
    ''' row itself.
    ''' </summary>
    Public Function DeleteAllCriteria(ByVal Report As GUIReport, ByVal GCommit As Boolean) As Boolean
        Dim SQLQuery As String
        Dim OK As Boolean

        OK = True

        If GCommit Then OK = MDB.BeginTransaction

        SQLQuery = "DELETE FROM ReportCriteria"
        SQLQuery = SQLQuery & " WHERE Report_CompanyCode" & Report.CompanyCode.VBtoSQLEgal
        SQLQuery = SQLQuery & " AND Report_Type=" & Report.RType
        SQLQuery = SQLQuery & " AND Report_Code" & Report.Code.VBtoSQLEgal
        If OK Then OK = MDB.ExecuteQuery(SQLQuery)

        If GCommit Then MDB.EndTransaction(OK)

        If Not OK Then
            UpgradeSupport.GDataGDGlobal_definst.GD.Error.Class = "GMGUIAccount"
            UpgradeSupport.GDataGDGlobal_definst.GD.Error.Method = "DeleteReport"
            UpgradeSupport.GDataGDGlobal_definst.GD.Error.Info = Report.CompanyCode.Value & " " & Report.Code.Value
        End If

        DeleteAllCriteria = OK

    End Function

    ''' <summary>
    ''' Report is filled in place field by field, so the caller must pass an existing instance; when
    ''' no single row is found, it is left unchanged.
    ''' </summary>
    Public Function FindReport(ByVal CompanyCode As GBasic.GBString, ByVal RType As GDeclaration.EReportType, ByVal Code As GBasic.GBString, ByRef Report As GUIReport) As Boolean
        Dim SQLQuery As String
        Dim OK As Boolean
        Dim MDBResultSet As GBasic.GMDBResultSet
        Dim numberret As Integer

        OK = True
        MDBResultSet = Nothing

        SQLQuery = "SELECT CompanyCode,RType,Code,Label,Detail,Check,Check2,"
        SQLQuery = SQLQuery & "CumulType,CumulType2,CumulType3,CalendarCode"
        SQLQuery = SQLQuery & " FROM Report"
        SQLQuery = SQLQuery & " WHERE CompanyCode" & CompanyCode.VBtoSQLEgal
        SQLQuery = SQLQuery & " AND RType=" & RType
        SQLQuery = SQLQuery & " AND Code" & Code.VBtoSQLEgal

        If OK Then OK = MDB.ExecuteQueryWithResult(SQLQuery, MDBResultSet, numberret)

        If OK Then
            ' Zero rows and duplicate rows are both treated as not found, and OK becomes False.
            If numberret <> 1 Then
                UpgradeSupport.GDataGDGlobal_definst.GD.Error.Init(GGlobal.MMessage, EUIAccountDomain.EUIADGMGUIAccount, Error_Renamed.EFindReport, GBasic.GDeclaration.EErrorLevel.ELError, "GMTicketReport", "FindReport", CompanyCode.Value & " " & Code.Value, String.Empty, 0, "")
                OK = False
            Else
                Report.CompanyCode.SQLToVB(MDBResultSet.rdoColumns("CompanyCode").Value)
                Report.Code.SQLToVB(MDBResultSet.rdoColumns("Code").Value)
                Report.RType = CType(MDBResultSet.rdoColumns("RType").Value, GDeclaration.EReportType)
                Report.Label.SQLToVB(MDBResultSet.rdoColumns("Label").Value)
                ' The flags take the raw column values directly, while the string fields go
                ' through SQLToVB.
                Report.detail.Value = MDBResultSet.rdoColumns("Detail").Value
                Report.Check.Value = MDBResultSet.rdoColumns("Check").Value
                Report.Check2.Value = MDBResultSet.rdoColumns("Check2").Value
                Report.CumulType = MDBResultSet.rdoColumns("CumulType").Value
                Report.CumulType2 = MDBResultSet.rdoColumns("CumulType2").Value
                Report.CumulType3 = MDBResultSet.rdoColumns("CumulType3").Value
                Report.CalendarCode.SQLToVB(MDBResultSet.rdoColumns("CalendarCode").Value)

            End If
            ' Runs whether or not a row matched, but only when the query succeeded, since
            ' otherwise MDBResultSet may still be Nothing.
            MDBResultSet.Close()
        End If

        FindReport = OK
    End Function

    ''' <summary>
    ''' Appends to CValues without clearing it, so CValues must already exist, and two calls with
    ''' the same collection give duplicate entries.
    ''' </summary>
    Public Function LoadCriteria(ByVal Report As GUIReport, ByVal [CType] As GDeclaration.EReportCriteria, ByRef CValues As GReport.GCollectionGCriteria) As Boolean
        Dim SQLQuery As String
        Dim CVALUE As GReport.GCriteria
        Dim OK As Boolean
        Dim MDBResultSet As GBasic.GMDBResultSet
        Dim numberret As Integer
        Dim i As Short

        OK = True
        MDBResultSet = Nothing

        SQLQuery = "SELECT CValue,Egality,Label"
        SQLQuery = SQLQuery & " FROM ReportCriteria "
        SQLQuery = SQLQuery & " WHERE  Report_CompanyCode" & Report.CompanyCode.VBtoSQLEgal
        SQLQuery = SQLQuery & " AND Report_Type=" & Report.RType
        SQLQuery = SQLQuery & " AND Report_Code" & Report.Code.VBtoSQLEgal
        SQLQuery = SQLQuery & " AND Criteria=" & [CType]
        ' Only general criteria of the requested kind are read; statistic rows are left to
        ' LoadStatCode.
        SQLQuery = SQLQuery & " AND CriteriaType=" & GDeclaration.ECriteriaType.ECTGeneral

        If OK Then OK = MDB.ExecuteQueryWithResult(SQLQuery, MDBResultSet, numberret)

        If OK Then
            ' numberret is the row count; with zero rows the loop body never runs and the method
            ' still returns True. MoveNext moves to the next row before the next read.
            For i = 0 To numberret - 1
                CVALUE = New GReport.GCriteria
                CVALUE.Value.SQLToVB(MDBResultSet.rdoColumns("CValue").Value)
                CVALUE.Egality.Value = MDBResultSet.rdoColumns("Egality").Value
                CVALUE.Name.SQLToVB(MDBResultSet.rdoColumns("Label").Value)
                CValues.Add(CVALUE, Nothing, Nothing, Nothing)
                MDBResultSet.MoveNext()
            Next i
            MDBResultSet.Close()
        End If

        LoadCriteria = OK
    End Function

    Public Function LoadStatCode(ByVal Report As GUIReport, ByRef CValues As GReport.GCollectionGCriteria) As Boolean
        Dim SQLQuery As String
        Dim CVALUE As GReport.GCriteria
        Dim OK As Boolean
        Dim MDBResultSet As GBasic.GMDBResultSet
        Dim numberret As Integer
        Dim i As Short

        OK = True
        MDBResultSet = Nothing

        SQLQuery = "SELECT CValue,Egality, criteriaType, statCode,Label"
        SQLQuery = SQLQuery & " FROM ReportCriteria"
        SQLQuery = SQLQuery & " WHERE Report_CompanyCode" & Report.CompanyCode.VBtoSQLEgal
        SQLQuery = SQLQuery & " AND Report_Type=" & Report.RType
        SQLQuery = SQLQuery & " AND Report_Code" & Report.Code.VBtoSQLEgal
        ' Statistic rows are read whatever their Criteria column holds, so all of the report's
        ' statistic codes come back together.
        SQLQuery = SQLQuery & " AND CriteriaType=" & GDeclaration.ECriteriaType.ECTStatistic
        If OK Then OK = MDB.ExecuteQueryWithResult(SQLQuery, MDBResultSet, numberret)

        If OK Then
            For i = 0 To numberret - 1
                CVALUE = New GReport.GCriteria
                CVALUE.Value.SQLToVB(MDBResultSet.rdoColumns("CValue").Value)
                CVALUE.Egality.Value = MDBResultSet.rdoColumns("Egality").Value
                ' StatCode is converted with CStr before it is stored in Criteria, mirroring how
                ' AddLinkCriteria writes Criteria into StatCode.
                CVALUE.Criteria.Value = CStr(MDBResultSet.rdoColumns("StatCode").Value)
                CVALUE.Name.SQLToVB(MDBResultSet.rdoColumns("Label").Value)
                CValues.Add(CVALUE, Nothing, Nothing, Nothing)
                MDBResultSet.MoveNext()
            Next i
            MDBResultSet.Close()
        End If
        LoadStatCode = OK
    End Function

End Class
