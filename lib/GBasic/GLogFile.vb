''' <summary>
''' A log file of dated lines: Init names it, Log appends a line, Reset empties it.
''' </summary>
Public Class GLogFile
    Private mFilePath As String = String.Empty
    Private mWriter As StreamWriter

    ''' <summary>
    ''' Names the file (its folder is made when missing). Without Append the file is emptied.
    ''' </summary>
    Public Function Init(ByVal FilePath As String, Optional ByVal Append As Boolean = True) As Boolean
        CloseLog()
        mFilePath = GBasicCS.GG7.LocalPath(FilePath)
        Try
            Dim dir As String = Path.GetDirectoryName(Path.GetFullPath(mFilePath))
            Directory.CreateDirectory(dir)
            If Not Append Then File.WriteAllText(mFilePath, String.Empty)
            Return True
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is ArgumentException
            GBGlobal.GB.Error.InitWithString(ex.Message, GDeclaration.EErrorLevel.ELError, "GLogFile", "Init", FilePath, "", 0, "")
            Return False
        End Try
    End Function

    Public Function GetFilePath() As String
        Return mFilePath
    End Function

    ''' <summary>
    ''' Appends Text, after the date and time when WithDate; Flush writes it to disk at once.
    ''' </summary>
    Public Function Log(ByVal Text As String, Optional ByVal WithDate As Boolean = True, Optional ByVal Flush As Boolean = True) As Boolean
        If mFilePath = "" Then Return False
        Try
            If mWriter Is Nothing Then mWriter = New StreamWriter(mFilePath, True)
            mWriter.WriteLine(If(WithDate, Now.ToString("dd/MM/yyyy HH:mm:ss") & " ", "") & Text)
            If Flush Then mWriter.Flush()
            Return True
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Return False
        End Try
    End Function

    ''' <summary>Empties the file.</summary>
    Public Sub Reset()
        CloseLog()
        If mFilePath <> "" Then File.WriteAllText(mFilePath, String.Empty)
    End Sub

    Public Sub CloseLog()
        If mWriter IsNot Nothing Then
            mWriter.Dispose()
            mWriter = Nothing
        End If
    End Sub
End Class
