''' <summary>
''' The start of the service: the log maker goes to GGlobal, the configs and the database to
''' GDataProxy. Until it ran, a session reads its config from the database itself.
''' </summary>
Public Class GApplication
  Implements IApplication

  Private Shared _isInitialized As Boolean

  Public Shared ReadOnly Property IsInitialized() As Boolean
    Get
      Return _isInitialized
    End Get
  End Property

  Public Sub Start(ByVal configs As List(Of GDta.GConfig), ByVal mdb As GMDB, ByVal logMaker As GLogMaker) Implements IApplication.Start
    GGlobal.LogMaker = logMaker
    GDataProxy.Init(configs, mdb)
    _isInitialized = True
  End Sub

End Class
