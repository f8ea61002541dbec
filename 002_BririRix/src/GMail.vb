' Reads and writes one row of the MailConfig table, keyed by company, export and user codes, which
' records how that user is mailed about an export. Find loads a row into the object, Insert and
' Update write it, and Save chooses between them by probing for an existing row. The shared
' functions list the users who should get mail for an export, either by usage type or for results.
' All statements run on the shared MDB database.
Imports GBasic

Imports GData.GCashier
Imports GBasic.GDeclaration.EDBDriverType
Imports GError = GBasic.GError

Public Class GMail

    Public CompanyCode As New GBString
    Public ExportCode As New GBString
    Public UserCode As New GBString
    Public MailUsage As GData.GCashier.EMailAdvertType = 0
    Public MailResult As GData.GCashier.EMailAdvertType = 0

    Public Sub New()
        MyBase.New()
    End Sub
     ''' <summary>
     ''' VBtoSQLEgal supplies the comparison and quoted value for each key column. The function
     ''' returns True only when the query runs and finds at least one row, and it then loads this
     ''' object from the current row. The result set is closed on both paths that received one.
     ''' </summary>
     Public Function Find(ByVal company As GBString, ByVal export As GBString, ByVal user As GBString) As Boolean

        Dim result As GMDBResultSet = Nothing
        Dim EnregNbr As Integer = 0

        Dim sql As String = "SELECT CompanyCode, ExportCode, UserCode, MailUsage, MailResult" _
            & " FROM MailConfig" _
            & " WHERE CompanyCode" & company.VBtoSQLEgal _
            & " AND ExportCode" & export.VBtoSQLEgal _
            & " AND UserCode" & user.VBtoSQLEgal

        If MDB.ExecuteQueryWithResult(sql, result, EnregNbr) Then
            If EnregNbr > 0 Then
                Init(result)
                result.Close()
                Return True
            End If
            result.Close()
        End If
        Return False
    End Function

    ''' <summary>
    ''' With commit True, the insert runs in its own transaction and its outcome is passed to
    ''' EndTransaction. With commit False, it runs inside whatever transaction the caller has open.
    ''' The enum values are written as integers.
    ''' </summary>
    Public Function Insert(ByVal commit As Boolean) As Boolean
        Insert = True
        If commit Then Insert = MDB.BeginTransaction
        Dim sql As String = "INSERT INTO MailConfig (CompanyCode, ExportCode, UserCode, MailUsage,MailResult)" _
            & " VALUES (" & CompanyCode.VBtoSQL
        sql &= ", " & ExportCode.VBtoSQL
        sql &= ", " & UserCode.VBtoSQL
        sql &= ", " & CInt(MailUsage)
        sql &= "," & CInt(MailResult)
        sql &= ")"
        If Insert Then Insert = MDB.ExecuteQuery(sql)
        If commit Then MDB.EndTransaction(Insert)
    End Function

    Public Function Update(ByVal commit As Boolean) As Boolean

        Update = True
        ' Only the two mail fields change, and the three key columns select the row.
        If commit Then Update = MDB.BeginTransaction

        Dim sql As String = "UPDATE MailConfig SET MailUsage=" & CInt(MailUsage)
        sql &= ", MailResult=" & CInt(MailResult)

        sql &= " WHERE CompanyCode" & CompanyCode.VBtoSQLEgal
        sql &= " AND ExportCode" & ExportCode.VBtoSQLEgal
        sql &= " AND UserCode" & UserCode.VBtoSQLEgal

        If Update Then Update = MDB.ExecuteQuery(sql)
        If commit Then MDB.EndTransaction(Update)
    End Function

    ''' <summary>
    ''' A separate GMail does the probing because Find overwrites the fields of the object it is
    ''' called on. Calling it on this object would replace the values about to be saved.
    ''' </summary>
    Friend Function Save(ByVal commit As Boolean) As Boolean
        Dim mail As New GMail
        If mail.Find(CompanyCode, ExportCode, UserCode) Then
            Return Update(commit)
        Else
            Return Insert(commit)
        End If
    End Function

    Private Sub Init(ByVal Result As GBasic.GMDBResultSet)
        CompanyCode.SQLToVB(Result.rdoColumns("CompanyCode").Value)
        ExportCode.SQLToVB(Result.rdoColumns("ExportCode").Value)
        UserCode.SQLToVB(Result.rdoColumns("UserCode").Value)

        ' The stored integers are turned back into the enum fields.
        MailUsage = CInt(Result.rdoColumns("MailUsage").Value)
        MailResult = CInt(Result.rdoColumns("MailResult").Value)

    End Sub


    ''' <summary>
    ''' The first query only checks whether the export has any mail configuration for the company,
    ''' and Nothing is returned if it fails or finds none. Otherwise the function returns the users
    ''' whose usage equals AlertType or EBoth, sorted by code. A configured export with no matching
    ''' user therefore gives an empty list rather than Nothing.
    ''' </summary>
    Public Shared Function GetUserCodes(ByVal company As GBString, ByVal export As GBString, ByVal AlertType As EMailAdvertType) As List(Of GBString)
        Dim sql As String
        sql = "SELECT UserCode FROM MailConfig WHERE CompanyCode" & company.VBtoSQLEgal
        sql &= " AND ExportCode" & export.VBtoSQLEgal
        Dim result As GMDBResultSet = Nothing
        Dim EnregNbr As Integer = 0
        Dim b As Boolean = MDB.ExecuteQueryWithResult(sql, result, EnregNbr)
        If b Then result.Close()
        If Not b OrElse EnregNbr = 0 Then
            Return Nothing
        End If

        sql = "SELECT UserCode FROM MailConfig WHERE CompanyCode" & company.VBtoSQLEgal
        sql &= " AND ExportCode" & export.VBtoSQLEgal
        sql &= " AND (MailUsage=" & CInt(AlertType)
        sql &= " OR MailUsage=" & CInt(EMailAdvertType.EBoth) & ")"
        sql &= " ORDER BY UserCode"

        b = MDB.ExecuteQueryWithResultNoNbr(sql, result)
        If Not b Then
            Return Nothing
        End If

        Dim l As New List(Of GBString)
        Dim st As GBString
        While Not result.EOF

            st = New GBString
            st.SQLToVB(result.rdoColumns("UserCode").Value)
            l.Add(st)
            result.MoveNext()
        End While
        result.Close()
        Return l
    End Function

    ''' <summary>
    ''' Returns the users whose result setting is EBoth, sorted by code. It gives Nothing when the
    ''' query fails and an empty list when no row matches.
    ''' </summary>
    Public Shared Function GetUserCodesForResult(ByVal company As GBString, ByVal export As GBString) As List(Of GBString)
        Dim sql As String
        sql = "SELECT UserCode FROM MailConfig WHERE CompanyCode" & company.VBtoSQLEgal
        sql &= " AND ExportCode" & export.VBtoSQLEgal
        sql &= " AND MailResult=" & CInt(EMailAdvertType.EBoth)
        sql &= " ORDER BY UserCode"
        Dim result As GMDBResultSet = Nothing
        Dim EnregNbr As Integer = 0
        Dim b As Boolean = MDB.ExecuteQueryWithResultNoNbr(sql, result)
        If Not b Then Return Nothing
        Dim l As New List(Of GBString)
        Dim st As GBString
        While Not result.EOF
            st = New GBString
            st.SQLToVB(result.rdoColumns("UserCode").Value)
            l.Add(st)
            result.MoveNext()
        End While
        result.Close()
        Return l
    End Function
End Class
