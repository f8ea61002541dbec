''' <summary>
''' How a cash desk transfers its data: the mode and the network folder it sends to, kept per
''' cash desk in ini\GTransmission.ini under the install path, section [&lt;company&gt;/&lt;cash desk&gt;]:
''' Mode=0|1|2 (see ECurrentTransmission), NetworkPath=&lt;folder&gt;.
''' </summary>
Public Class GTransmissionConfig
    Public Property Current As GDeclaration.ECurrentTransmission
    Public Property NetworkPath As New GBasic.GBString

    ''' <summary>
    ''' The configuration of a cash desk; False when it has none.
    ''' </summary>
    Public Shared Function FindByCashDeskCode(ByVal CompanyCode As GBasic.GBString, ByVal CashDeskCode As GBasic.GBString, ByRef Config As GTransmissionConfig) As Boolean
        Dim ini As New GBasic.GConfig
        ini.Init(GBasic.GBGlobal.GB.GPath & "\ini\GTransmission.ini")
        Dim section As String = CompanyCode.Value & "/" & CashDeskCode.Value
        Dim mode As Integer
        If Not ini.ReadLong(section, "Mode", 0, mode) Then Return False
        If Config Is Nothing Then Config = New GTransmissionConfig
        Config.Current = CType(mode, GDeclaration.ECurrentTransmission)
        Dim path As String = ""
        ini.ReadString(section, "NetworkPath", "", path)
        Config.NetworkPath.Value = path
        Return True
    End Function
End Class
