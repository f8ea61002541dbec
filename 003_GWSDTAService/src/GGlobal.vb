''' <summary>
''' The service's globals: the log maker the start gave, and GBasic's GB (its last error).
''' </summary>
Public Class GGlobal

  Public Shared LogMaker As GLogMaker

  Public Shared ReadOnly Property GB() As GBasic.GGBasic
    Get
      Return GBasic.GBGlobal.GB
    End Get
  End Property

End Class
