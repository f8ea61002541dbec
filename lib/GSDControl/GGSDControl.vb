''' <summary>
''' The access-control library: its settings (ini\GSDControl.ini under the install path) and the
''' access control of the sale point they name:
'''   [AccessControl] Type=&lt;AccessControlTypeEnum name&gt; (none: no access control),
'''                   Server=&lt;the back-end's address&gt;
'''   [Common] ReadOnlyModeForCoder=0|1, MoreInfoPhotoControl=&lt;more-info code of control photos&gt;
''' An access control of another library (DTA) is created from its class name, as a plug-in.
''' </summary>
Public Class GGSDControl
    Public Property CommonConfig As New GCommonConfig
    Public Property MoreInfoPhotoControl As String = ""

    Private Shared ReadOnly PlugIns As New Dictionary(Of GAccessControl.AccessControlTypeEnum, String) From {
        {GAccessControl.AccessControlTypeEnum.AccessControlDTA, "GACDTA.GAccessControlDTA, GACDTA"}}

    Friend Shared ReadOnly Property ConfigFile As String
        Get
            Return GBasic.GBGlobal.GB.GPath & "\ini\GSDControl.ini"
        End Get
    End Property

    ''' <summary>
    ''' Reads the settings and sets up the access control they name. False (GB.Error) when the
    ''' type is unknown or its back-end can't be set up.
    ''' </summary>
    Public Function Init() As Boolean
        Dim ini As New GBasic.GConfig
        ini.Init(ConfigFile)
        CommonConfig.Read(ini)
        Dim s As String = ""
        ini.ReadString("Common", "MoreInfoPhotoControl", "", s) : MoreInfoPhotoControl = s
        ini.ReadString("AccessControl", "Type", "", s)
        GAccessControl.CurrentAccessControl = Nothing
        GDevice.GTskPrinting.Encoder = Nothing
        If s = "" Then Return True

        Dim type As GAccessControl.AccessControlTypeEnum
        If Not [Enum].TryParse(s, True, type) Then Return InitError("Unknown access control type", s)
        Dim ac As GAccessControl
        If PlugIns.ContainsKey(type) Then
            Dim t As Type = System.Type.GetType(PlugIns(type))
            If t Is Nothing Then Return InitError("Access control library not found", PlugIns(type))
            ac = CType(Activator.CreateInstance(t), GAccessControl)
        Else
            Dim server As String = ""
            ini.ReadString("AccessControl", "Server", "", server)
            If server = "" Then Return InitError("No access-control server", ConfigFile)
            ac = New GAccessControlSD(GBasicCS.GG7.LocalPath(server))
        End If
        ac.mAccessControlType = type
        GAccessControl.CurrentAccessControl = ac
        GDevice.GTskPrinting.Encoder = TryCast(ac, GDevice.IEncoder)
        Return ac.ConnectDB()
    End Function

    Private Shared Function InitError(ByVal text As String, ByVal info As String) As Boolean
        GBasic.GBGlobal.GB.Error.InitWithString(text, GBasic.GDeclaration.EErrorLevel.ELError, "GGSDControl", "Init", info, "", 0, "")
        Return False
    End Function

    Public Function ConnectDB() As Boolean
        Return True
    End Function

    Public Sub DisconnectDB()
    End Sub

    Public Function ConnectDBAll() As Boolean
        If Not ConnectDB() Then Return False
        Return GAccessControl.CurrentAccessControl Is Nothing OrElse GAccessControl.CurrentAccessControl.ConnectDB()
    End Function

    Public Sub DisconnectDBAll()
        DisconnectDB()
        If GAccessControl.CurrentAccessControl IsNot Nothing Then GAccessControl.CurrentAccessControl.DisconnectDB()
    End Sub

    ''' <summary>
    ''' The access control's data of a ticket at a usage (Key: ticket code and usage, e.g.
    ''' "ABC2"): the ticket, its consumer type and its validity, each with the reference the
    ''' access control knows it by (their external references in the main database, or their
    ''' codes when they have none). False (GB.Error) when the main database has no such ticket.
    ''' </summary>
    Public Function FindControlDataFromG7(ByVal CompanyCode As GBasic.GBString, ByVal Key As GBasic.GBString, ByVal Ticket As Object, ByVal CustomerType As Object, ByVal Validity As Object, ByVal Reserved As Object, ByRef Answer As GFindControlDataSki370Answer) As Boolean
        Dim GD As GData.GGData = New GData.GDGlobal().GD
        Dim code As New GBasic.GTicketCodeUsage(CompanyCode.Value, Key.Value)
        Dim found As New GData.GTicket
        If Not GD.FindTicketWithoutKey(CompanyCode, New GBasic.GBString(code.Code), code.Usage, found) Then
            GBasic.GBGlobal.GB.Error.InitWithString("Ticket unknown to the access control", GBasic.GDeclaration.EErrorLevel.ELError, "GGSDControl", "FindControlDataFromG7", Key.Value, "", 0, "")
            Return False
        End If
        Dim consumer As GData.GCustomerType = GData.GDataProxy.GetCustomerType(found.CustomerType_CompanyCode, found.CustomerType_Code)
        Dim valid As GData.GValidity = GData.GDataProxy.GetValidity(found.Unit_CompanyCode, found.Unit_Code, code.Usage)
        Answer = New GFindControlDataSki370Answer With {
            .ACSkiTicket = New GACSkiTicket With {.Code = Key.Value, .SDInternalRef = If(found.ExternalRef.Value <> "", found.ExternalRef.Value, Key.Value)},
            .ACSkiCustomerType = New GACSkiCustomerType With {.Code = found.CustomerType_Code.Value,
                .SDInternalRef = If(consumer IsNot Nothing AndAlso consumer.ExternalRef.Value <> "", consumer.ExternalRef.Value, found.CustomerType_Code.Value)},
            .ACSkiValidity = New GACSkiValidity With {.Duration = code.Usage,
                .SDInternalRef = If(valid IsNot Nothing AndAlso valid.ExternalRef.Value <> "", valid.ExternalRef.Value, found.Unit_Code.Value & code.Usage)}}
        Return True
    End Function
End Class
