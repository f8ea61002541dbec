''' <summary>
''' System services of GB.FSystem.
''' </summary>
Public Class GFileSystem
    Public Sub Sleep(ByVal Milliseconds As Integer)
        Threading.Thread.Sleep(Milliseconds)
    End Sub
End Class
