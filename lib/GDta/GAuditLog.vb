''' <summary>
''' One row of the audit of the service calls.
''' </summary>
Public Class GAuditLog
    Public LogType As GDeclaration.ELogType
    Public Service As GDeclaration.EContractorService
    Public State As New GBString
    Public Partner_CompanyCode As New GBString
    Public Partner_Code As New GBString
    Public Contract_CompanyCode As New GBString
    Public Contract_Code As New GBString

    ''' <summary>
    ''' Inserts one AuditLog row. LogType and Service are stored as their integer values, so
    ''' renumbering either enum changes the meaning of rows already stored. The seven positional
    ''' placeholders must match the column order.
    ''' </summary>
    Public Function AddNew(ByVal mdb As GMDB, ByVal ownTransaction As Boolean) As Boolean
        Return mdb.ExecuteQuery("INSERT INTO AuditLog (LogType, Service, State, Partner_CompanyCode, Partner_Code, Contract_CompanyCode, Contract_Code) VALUES (?, ?, ?, ?, ?, ?, ?)", _
                                New Object() {CInt(LogType), CInt(Service), State.Value, Partner_CompanyCode.Value, Partner_Code.Value, Contract_CompanyCode.Value, Contract_Code.Value})
    End Function
End Class
