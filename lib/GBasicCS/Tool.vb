''' <summary>
''' Machine helpers.
''' </summary>
Public Class Tool
    ''' <summary>
    ''' Parallel ports of this machine (LPT1.. on Windows, /dev/lp* elsewhere), in order.
    ''' </summary>
    Public Shared Function GetParallelPortNames() As String()
        Dim names As New List(Of String)
        If IO.Path.DirectorySeparatorChar = "/"c Then
            If IO.Directory.Exists("/dev") Then names.AddRange(IO.Directory.GetFiles("/dev", "lp*"))
        Else
            For i As Integer = 1 To 9
                If IO.File.Exists("\\.\LPT" & i) Then names.Add("LPT" & i)
            Next
        End If
        names.Sort()
        Return names.ToArray()
    End Function
End Class
