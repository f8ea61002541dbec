''' <summary>
''' The ODBC data sources of this machine (the odbc.ini named by ODBCINI). The programs only
''' make one; GMDB.Init opens a data source by name.
''' </summary>
Public Class GDsn
End Class
