''' <summary>
''' The web service partners call (host/GWS.asmx). Each call opens a GSession with the partner's
''' header, runs the operation through the contractor's GService and closes the session; a
''' failure is audited and answered as a SOAP fault with its message.
''' </summary>
<WebService(Namespace:="urn:GWSDTAService")> _
Public Class GWS
  Inherits WebService

  ''' <summary>
  ''' Each call that declares SoapHeader("AuthenticationHeader") fills this field from its SOAP
  ''' header, and Run hands it to the session; the attribute binds only to a public member.
  ''' </summary>
  Public AuthenticationHeader As GWSDTACommon.AuthenticationHeader

  ''' <summary>
  ''' The start of the application, before its first call: the configs of the DTA database and
  ''' the log maker of the web.config settings LogPath and FlowLog.
  ''' </summary>
  Shared Sub New()
    ' The shared constructor runs once, before the first call to GWS is served, so the configs and
    ' the log maker are in place for every session.
    Dim mdb As New GMDB
    Dim configs As New List(Of GDta.GConfig)
    ' When the database cannot be connected, the application starts with an empty config list.
    If GDta.GGDta.ConnectDB(mdb) Then configs = GDta.GGDta.GetConfigs(mdb)
    Dim settings = System.Configuration.ConfigurationManager.AppSettings
    ' FlowLog is compared as a case-sensitive string, so only exactly "true" turns the flow files
    ' on. A missing LogPath gives Nothing, which GLogMaker treats like "" and writes under the
    ' temp folder.
    CType(New GApplication, IApplication).Start(configs, mdb, New GLogMaker(settings("LogPath"), settings("FlowLog") = "true"))
  End Sub

  <WebMethod(), SoapHeader("AuthenticationHeader")> _
  Public Function GetVersion() As GWSDTACommon.Version
    ' Each web method passes its operation as a lambda, so opening and closing the session, the
    ' audit and the fault handling all stay in Run.
    Return Run(EContractorService.EGetVersion, Function(s) s.GetVersion())
  End Function

  <WebMethod(), SoapHeader("AuthenticationHeader")> _
  Public Function GetProductCatalog() As GWSDTACommon.Catalog
    Return Run(EContractorService.EGetProductCatalog, Function(s) s.GetProductCatalog())
  End Function

  <WebMethod(), SoapHeader("AuthenticationHeader")> _
  Public Function GetContractorData() As GWSDTACommon.Contractor
    Return Run(EContractorService.EGetContractorData, Function(s) s.GetContractorData())
  End Function

  <WebMethod(), SoapHeader("AuthenticationHeader")> _
  Public Function BookOrders(ByVal OrderInformations() As GWSDTACommon.OrderInformation) As GWSDTACommon.OrderConfirmation()
    Return Run(EContractorService.EBookOrders, Function(s) s.BookOrders(OrderInformations))
  End Function

  <WebMethod(), SoapHeader("AuthenticationHeader")> _
  Public Function CancelItems(ByVal ItemIdentifiers() As GWSDTACommon.ItemIdentifier) As GWSDTACommon.CancelationError()
    Return Run(EContractorService.ECancelItems, Function(s) s.CancelItems(ItemIdentifiers))
  End Function

  <WebMethod(), SoapHeader("AuthenticationHeader")> _
  Public Function CancelTicketItems(ByVal TicketItemIdentifiers() As GWSDTACommon.TicketItemIdentifier) As GWSDTACommon.CancelationError()
    Return Run(EContractorService.ECancelTicketItems, Function(s) s.CancelTicketItems(TicketItemIdentifiers))
  End Function

  <WebMethod(), SoapHeader("AuthenticationHeader")> _
  Public Function BlockIdentifications(ByVal BlockIdentificationCallItems() As GWSDTACommon.BlockIdentificationCallItem) As GWSDTACommon.IdentificationError()
    Return Run(EContractorService.EBlockIdentifications, Function(s) s.BlockIdentifications(BlockIdentificationCallItems))
  End Function

  <WebMethod(), SoapHeader("AuthenticationHeader")> _
  Public Function UnblockIdentifications(ByVal Identifications() As GWSDTACommon.Identification) As GWSDTACommon.IdentificationError()
    Return Run(EContractorService.EUnblockIdentifications, Function(s) s.UnblockIdentifications(Identifications))
  End Function

  <WebMethod(), SoapHeader("AuthenticationHeader")> _
  Public Function CheckOrderConsumptionStatus(ByVal ConsumptionIdentifierList() As GWSDTACommon.ConsumptionIdentifier) As GWSDTACommon.ConsumptionItem()
    Return Run(EContractorService.ECheckOrderConsumptionStatus, Function(s) s.CheckOrderConsumptionStatus(ConsumptionIdentifierList))
  End Function

  <WebMethod(), SoapHeader("AuthenticationHeader")> _
  Public Function CheckOnlineStatus() As GWSDTACommon.AccessLocationItem()
    Return Run(EContractorService.ECheckOnlineStatus, Function(s) s.CheckOnlineStatus())
  End Function

  <WebMethod(), SoapHeader("AuthenticationHeader")> _
  Public Function GetPermission(ByVal PermissionSerialNumber As String) As GWSDTACommon.Permission
    Return Run(EContractorService.EGetPermission, Function(s) s.GetPermission(PermissionSerialNumber))
  End Function

  <WebMethod(), SoapHeader("AuthenticationHeader")> _
  Public Function GetPermissions(ByVal Identification As GWSDTACommon.Identification, ByVal StartDate As Date, ByVal StartDateSpecified As Boolean, ByVal EndDate As Date, ByVal EndDateSpecified As Boolean, ByVal OnlyValidOnes As Boolean) As GWSDTACommon.Permission()
    Return Run(EContractorService.EGetPermissions, Function(s) s.GetPermissions(Identification, StartDate, StartDateSpecified, EndDate, EndDateSpecified, OnlyValidOnes))
  End Function

  <WebMethod(), SoapHeader("AuthenticationHeader")> _
  Public Function BlockPermissions(ByVal BlockPermissionCallItems() As GWSDTACommon.BlockPermissionCallItem) As GWSDTACommon.PermissionError()
    Return Run(EContractorService.EBlockPermissions, Function(s) s.BlockPermissions(BlockPermissionCallItems))
  End Function

  <WebMethod(), SoapHeader("AuthenticationHeader")> _
  Public Function UnblockPermissions(ByVal PermissionSerialNumbers() As String) As GWSDTACommon.PermissionError()
    Return Run(EContractorService.EUnblockPermissions, Function(s) s.UnblockPermissions(PermissionSerialNumbers))
  End Function

  ''' <summary>
  ''' The EContractorService value tells the session which operation is running; T is the web
  ''' method's return type.
  ''' </summary>
  Private Function Run(Of T)(ByVal service As EContractorService, ByVal operation As Func(Of GService, T)) As T
    Dim session As New GSession
    Try
      ' Open is inside the Try, so a failure while opening is audited and answered as a fault, and
      ' the session is still closed.
      session.Open(service, AuthenticationHeader)
      ' A new GAdmissionControlService is built on each call, bound to the session that was just
      ' opened.
      Return operation(New GAdmissionControlService(session))
    Catch ex As SoapException
      ' A SoapException is passed on unchanged, which keeps its fault code, and it is not written
      ' to the audit log.
      Throw
    Catch ex As Exception
      ' Any other exception is written to the session's audit log, then returned as a server fault
      ' that carries only its message.
      session.AddNewAuditLog(ELogType.ERROR, ex)
      Throw New SoapException(ex.Message, SoapException.ServerFaultCode)
    Finally
      ' Close runs on every path: after the operation's result is computed, after a fault, and
      ' after a failed Open.
      session.Close()
    End Try
  End Function

End Class
