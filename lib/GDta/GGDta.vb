''' <summary>
''' Entry to the DTA database: its connection, version and the contractors' configs.
''' </summary>
Public Class GGDta

    ''' <summary>The DSN of the DTA database (db/odbc.ini).</summary>
    Public Const DSN As String = "GDTA"

    Public Shared Function ConnectDB(ByVal mdb As GMDB) As Boolean
        Return mdb.Init(DSN)
    End Function

    ''' <summary>
    ''' The version of the DTA database, "" when it can't be read.
    ''' </summary>
    Public Shared Function GetVersion(ByVal mdb As GMDB) As String
        Dim row As DataRow = FirstRow(mdb.Query("SELECT Version FROM DBVersion", Nothing))
        If row Is Nothing Then Return ""
        Return GetString(row, "Version")
    End Function

    ''' <summary>
    ''' The config of one contractor company, Nothing when it has none.
    ''' </summary>
    Public Shared Function GetConfig(ByVal companyCode As GBString, ByVal mdb As GMDB) As GConfig
        Dim row As DataRow = FirstRow(mdb.Query("SELECT CompanyCode, ACType FROM Config WHERE CompanyCode = ?", New Object() {companyCode.Value}))
        If row Is Nothing Then Return Nothing
        Return New GConfig(row)
    End Function

    ''' <summary>
    ''' Every contractor's config, what the application starts with.
    ''' </summary>
    Public Shared Function GetConfigs(ByVal mdb As GMDB) As List(Of GConfig)
        Dim configs As New List(Of GConfig)
        Dim table As DataTable = mdb.Query("SELECT CompanyCode, ACType FROM Config", Nothing)
        If table IsNot Nothing Then
            For Each row As DataRow In table.Rows
                configs.Add(New GConfig(row))
            Next
        End If
        Return configs
    End Function

End Class
