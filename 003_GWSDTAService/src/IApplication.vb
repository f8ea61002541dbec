''' <summary>
''' Receives configs, the database connection and the log maker at startup.
''' </summary>
Public Interface IApplication
    Sub Start(ByVal configs As List(Of GDta.GConfig), ByVal mdb As GBasic.GMDB, ByVal logMaker As GLogMaker)
End Interface
