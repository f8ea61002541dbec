''' <summary>
''' Writes the service's trace, one file a day, and, when IsFlowLog, the flow files: each request
''' and answer as XML, in a folder per service and partner request. Its Shared members build the
''' texts of the audit states.
''' </summary>
Public Class GLogMaker

  Private Shared ReadOnly _lock As New Object
  Private ReadOnly _path As String
  Private ReadOnly _isFlowLog As Boolean

  ''' <summary>
  ''' path "" writes under the temp folder (GWSDTAService).
  ''' </summary>
  Public Sub New(ByVal path As String, ByVal isFlowLog As Boolean)
    If String.IsNullOrEmpty(path) Then path = IO.Path.Combine(IO.Path.GetTempPath(), "GWSDTAService")
    _path = path
    _isFlowLog = isFlowLog
  End Sub

  Public ReadOnly Property IsFlowLog() As Boolean
    Get
      Return _isFlowLog
    End Get
  End Property

  Public Sub Trace(ByVal level As GDta.GDeclaration.ELogType, ByVal requestId As String, ByVal contractId As String, ByVal msg As String)
    Dim line As String = String.Format("{0:yyyy-MM-dd HH:mm:ss.fff} {1} [{2}] [{3}] {4}", Now, level, contractId, requestId, msg)
    SyncLock _lock
      Directory.CreateDirectory(_path)
      File.AppendAllText(Path.Combine(_path, "Trace-" & Now.ToString("yyyyMMdd") & ".log"), line & Environment.NewLine)
    End SyncLock
  End Sub

  Public Sub WriteFlow(ByVal serviceName As String, ByVal flowId As String, ByVal fileName As String, ByVal msg As String)
    Dim folder As String = Path.Combine(_path, "Flow", serviceName, flowId)
    SyncLock _lock
      Directory.CreateDirectory(folder)
      File.AppendAllText(Path.Combine(folder, fileName), msg & Environment.NewLine)
    End SyncLock
  End Sub

  ''' <summary>
  ''' "Transaction done (42)"; with a message "Blocking failed (P1): Unknown permission".
  ''' </summary>
  Public Shared Function GetStateWithId(ByVal state As String, ByVal id As String) As String
    Return state & " (" & id & ")"
  End Function

  Public Shared Function GetStateWithId(ByVal state As String, ByVal id As String, ByVal msg As String) As String
    Return GetStateWithId(state, id) & ": " & msg
  End Function

  ''' <summary>
  ''' "Permissions sent (3)".
  ''' </summary>
  Public Shared Function GetStateWithCount(ByVal state As String, ByVal count As Integer) As String
    Return state & " (" & count & ")"
  End Function

  ''' <summary>
  ''' What was found of what was expected: "... (1/2)".
  ''' </summary>
  Public Shared Function GetStateWithExpected(ByVal state As String, ByVal found As String, ByVal expected As String) As String
    Return state & " (" & found & "/" & expected & ")"
  End Function

End Class
