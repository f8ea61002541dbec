''' <summary>
''' The access-control library's state: its common configuration.
''' </summary>
Public Class GGSDControl
    Public Property CommonConfig As New GCommonConfig
End Class
