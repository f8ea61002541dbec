''' <summary>
''' The CRM library (GGC): the client database (DSN GGCLient, one for all companies, each row
''' under its CompanyCode) with clients, members and families, the clients' sale and payment
''' operations, badge and mile histories, payment orders, and the settings of each company
''' (CConfig). A failed connection is not fatal: IsConnected tells it.
''' </summary>
Public Class GGGCLient

    Public Const DSN As String = "GGCLient"

    Private ReadOnly mDB As New GMDB
    Private mConnected As Boolean
    Public CConfig As New GCConfig

    Public Sub New()
        CConfig.DB = mDB
    End Sub

    Public ReadOnly Property BaseType() As GBasic.GDeclaration.EDBDriverType
        Get
            Return mDB.BaseType
        End Get
    End Property

    Public ReadOnly Property IsConnected() As Boolean
        Get
            Return mConnected
        End Get
    End Property

    ''' <summary>
    ''' Opens the client database. True even when it can't be reached: the caller reads
    ''' IsConnected (the failure is in GB.Error).
    ''' </summary>
    Public Function Init(ByVal ShowError As Boolean, ByVal Application As String) As Boolean
        mConnected = mDB.Init(DSN, ShowError)
        Return True
    End Function

    Public Function ExecuteQueryWithResultNoNbr(ByVal SQL As String, ByRef RS As GMDBResultSet) As Boolean
        Return mDB.ExecuteQueryWithResultNoNbr(SQL, RS)
    End Function

    ''' <summary>The table that holds the payment orders of a work table.</summary>
    Public Function GetPaymentTableName(ByVal WorkTable As GDeclaration.EPaymentOrderWorkTable) As String
        Select Case WorkTable
            Case GDeclaration.EPaymentOrderWorkTable.EPOWTRegleT
                Return "PaymentOrder"
        End Select
        Return ""
    End Function

End Class
