''' <summary>
''' The programs of the suite: their titles, read by Init from [Titles] of
''' GPath\ini\GPLApplication.ini (key: the ApplicationEnum value), and their icon.
''' </summary>
Public Class GGPLApplication
    Private Shared ReadOnly Titles As New Dictionary(Of ApplicationEnum, String)

    ''' <summary>Reads the titles; False, with GB.Error, when the file has none.</summary>
    Public Function Init() As Boolean
        Dim Config As New GConfig
        Dim Title As String = String.Empty
        Config.Init(GBGlobal.GB.GPath & "\ini\GPLApplication.ini")
        Titles.Clear()
        For Each App As ApplicationEnum In [Enum].GetValues(GetType(ApplicationEnum))
            If Config.ReadString("Titles", CStr(CInt(App)), String.Empty, Title) AndAlso Title <> String.Empty Then Titles(App) = Title
        Next
        If Titles.Count = 0 Then GBGlobal.GB.ErrorInitMessage("No application titles", "GGPLApplication", "Init", GBGlobal.GB.GPath & "\ini\GPLApplication.ini")
        Return Titles.Count > 0
    End Function

    Public Function GetApplicationTitle(ByVal Application As ApplicationEnum) As String
        Dim Title As String = String.Empty
        Titles.TryGetValue(Application, Title)
        Return Title
    End Function

    Public Function GetApplicationIcon(ByVal Application As ApplicationEnum) As Icon
        Return GPLApplicationGlobal.GetApplicationIcon(Application)
    End Function
End Class

''' <summary>The application's icon, for the windows that import this module.</summary>
Public Module GPLApplicationGlobal
    Public Function GetApplicationIcon(ByVal Application As ApplicationEnum) As Icon
        Return SystemIcons.Application
    End Function
End Module
