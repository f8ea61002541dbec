''' <summary>
''' The CRM library (GGC): the client database (DSN GGCLient, one for all companies, each row
''' under its CompanyCode) with clients, members and families, the clients' sale and payment
''' operations, badge and mile histories, payment orders, orders (SOOrder, SMIOrder), and the
''' settings of each company (CConfig). A failed connection is not fatal: IsConnected tells it.
''' </summary>
Public Class GGGCLient

    Public Const DSN As String = "GGCLient"

    Private ReadOnly mDB As New GMDB
    Private mConnected As Boolean
    Public CConfig As New GCConfig
    ''' <summary>The client of the sale under way.</summary>
    Public Client As GClient
    ''' <summary>The folder of the clients' photos (&lt;code&gt;.jpg).</summary>
    Public PathPhoto As String = GBGlobal.GB.GPath & "\Photo"

    Public Sub New()
        CConfig.DB = mDB
    End Sub

    Public ReadOnly Property DB() As GMDB
        Get
            Return mDB
        End Get
    End Property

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
        Reconnect()
        Return True
    End Function

    Public Function Reconnect() As Boolean
        mConnected = mDB.Init(DSN, False)
        Return mConnected
    End Function

    ''' <summary>True when the database answers; else, with bReconnect, after opening it again.</summary>
    Public Function TestConnection(ByVal bReconnect As Boolean) As Boolean
        mConnected = mConnected AndAlso mDB.Query("SELECT 1", New Object() {}) IsNot Nothing
        If Not mConnected AndAlso bReconnect Then Reconnect()
        Return mConnected
    End Function

    Public Function BeginTransaction() As Boolean
        Return mDB.BeginTransaction()
    End Function

    Public Function EndTransaction(ByVal Commit As Boolean) As Boolean
        Return mDB.EndTransaction(Commit)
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

    ''' <summary>Reads a client; False when there is none.</summary>
    Public Function FindClient(ByVal CompanyCode As GBString, ByVal Code As GBString, ByRef Client As GClient) As Boolean
        Dim Rows As DataTable = mDB.Query("SELECT * FROM Client WHERE CompanyCode=? AND Code=?", {CompanyCode.Value, Code.Value})
        If Rows Is Nothing OrElse Rows.Rows.Count = 0 Then Return False
        If Client Is Nothing Then Client = New GClient
        Client.Read(Rows.Rows(0))
        Return True
    End Function

    ''' <summary>Puts the client's data into the values a ticket prints (GD.ClientValuesToEdit).</summary>
    Public Sub UpdateClientInfoToEdit(ByVal Client As GClient)
        Dim Values As Dictionary(Of String, String) = GData.GDGlobal.GD.ClientValuesToEdit
        Values.Clear()
        If Client Is Nothing Then Exit Sub
        Values("Code") = Client.Code.Value
        Values("Name") = Client.Name.Value
        Values("SurName") = Client.SurName.Value
        Values("Sex") = Client.Sex.Value
        Values("BirthDate") = If(Client.BirthDate.DateIsNull, "", Client.BirthDate.Value.ToShortDateString())
        Values("Mail") = Client.Mail.Value
        Values("TelephonNumber") = Client.TelephonNumber.Value
        Values("MobilNumber") = Client.MobilNumber.Value
    End Sub

    Public Sub UpdateClientInfoToEdit(ByVal CompanyCode As GBString, ByVal ClientCode As GBString)
        Dim Found As GClient = Nothing
        If FindClient(CompanyCode, ClientCode, Found) Then UpdateClientInfoToEdit(Found) Else UpdateClientInfoToEdit(CType(Nothing, GClient))
    End Sub

End Class
