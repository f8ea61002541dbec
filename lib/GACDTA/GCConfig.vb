''' <summary>
''' The DTA connection settings of this sale point: the contractor's service address and
''' account, the point of sale and the encoding mode (the one record of table DTAConfig).
''' </summary>
Public Class GCConfig
    Public Property ShortName As String = String.Empty
    Public Property UserName As String = String.Empty
    Public Property Password As String = String.Empty
    Public Property BaseServiceURL As String = String.Empty
    Public Property EncodingMode As GSDControl.GAccessControl.EncodingModeEnum
    Public Property PointOfSaleName As String = String.Empty
    Public Property WorkingClient As String = String.Empty
    Public Property UseOCC As Boolean
    Public Property IsProPOS As Boolean

    ''' <summary>
    ''' The point of sale's name, as the importer's connector calls it.
    ''' </summary>
    Public ReadOnly Property PointOfSale As String
        Get
            Return PointOfSaleName
        End Get
    End Property

    Friend Shared Function Read() As GCConfig
        If DB Is Nothing Then Return Nothing
        Dim table As DataTable = DB.Query("SELECT ShortName, UserName, Password, BaseServiceURL, EncodingMode, PointOfSaleName, WorkingClient, UseOCC, IsProPOS FROM DTAConfig", New Object() {})
        If table Is Nothing OrElse table.Rows.Count = 0 Then Return Nothing
        Dim r As DataRow = table.Rows(0)
        Return New GCConfig With {.ShortName = Text(r(0)), .UserName = Text(r(1)), .Password = Text(r(2)), .BaseServiceURL = Text(r(3)),
            .EncodingMode = CType(CInt(r(4)), GSDControl.GAccessControl.EncodingModeEnum), .PointOfSaleName = Text(r(5)), .WorkingClient = Text(r(6)),
            .UseOCC = CBool(r(7)), .IsProPOS = CBool(r(8))}
    End Function

    Private Shared Function Text(ByVal v As Object) As String
        Return If(IsDBNull(v), String.Empty, CStr(v))
    End Function

    ''' <summary>
    ''' Stores these settings as the sale point's one record.
    ''' </summary>
    Public Function Update() As Boolean
        If DB Is Nothing Then Return False
        If Not DB.BeginTransaction() Then Return False
        Dim ok As Boolean = DB.ExecuteQuery("DELETE FROM DTAConfig", New Object() {}) AndAlso
            DB.ExecuteQuery("INSERT INTO DTAConfig (ShortName, UserName, Password, BaseServiceURL, EncodingMode, PointOfSaleName, WorkingClient, UseOCC, IsProPOS) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?)",
                            New Object() {ShortName, UserName, Password, BaseServiceURL, CInt(EncodingMode), PointOfSaleName, WorkingClient, UseOCC, IsProPOS})
        DB.EndTransaction(ok)
        Return ok
    End Function
End Class
