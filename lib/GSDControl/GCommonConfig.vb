''' <summary>
''' Settings shared by every access-control back-end.
''' </summary>
Public Class GCommonConfig
    ''' <summary>
    ''' The coder only reads media and writes nothing on them.
    ''' </summary>
    Public Property ReadOnlyModeForCoder As Boolean
End Class
