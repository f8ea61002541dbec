''' <summary>
''' Settings shared by every access-control back-end, kept in [Common] of ini\GSDControl.ini.
''' </summary>
Public Class GCommonConfig
    ''' <summary>
    ''' The coder only reads media and writes nothing on them.
    ''' </summary>
    Public Property ReadOnlyModeForCoder As Boolean

    Friend Sub Read(ByVal ini As GBasic.GConfig)
        ini.ReadBoolean("Common", "ReadOnlyModeForCoder", False, ReadOnlyModeForCoder)
    End Sub

    Public Function Update() As Boolean
        Dim ini As New GBasic.GConfig
        ini.Init(GGSDControl.ConfigFile)
        Return ini.WriteBoolean("Common", "ReadOnlyModeForCoder", ReadOnlyModeForCoder)
    End Function
End Class
