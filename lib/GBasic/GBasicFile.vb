''' <summary>
''' A file path and its parts.
''' </summary>
Public Class GBasicFile
    Public Property Path() As String = String.Empty

    ''' <summary>The folder of the file.</summary>
    Public Function GetDirPath() As String
        Dim dirPath As String = String.Empty
        GBGlobal.GB.AnalyzePath(Path, dirPath, String.Empty)
        Return dirPath
    End Function
End Class
