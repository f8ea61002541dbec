''' <summary>
''' Where the installation lives on this machine: the GPATH environment variable names the
''' install folder (G7PATH, when set, the shared G7 folder).
''' </summary>
Public Class GG7

    Public Shared ReadOnly Property GetGPath() As String
        Get
            Dim p As String = Environment.GetEnvironmentVariable("GPATH")
            If String.IsNullOrEmpty(p) Then p = AppDomain.CurrentDomain.BaseDirectory
            Return p.TrimEnd("\"c, "/"c)
        End Get
    End Property

    Public Shared ReadOnly Property GetG7Path() As String
        Get
            Dim p As String = Environment.GetEnvironmentVariable("G7PATH")
            If String.IsNullOrEmpty(p) Then Return GetGPath
            Return p.TrimEnd("\"c, "/"c)
        End Get
    End Property

    ''' <summary>
    ''' The code writes Windows paths ("C:\G7\ini\x.ini", "..\x"); on this machine the
    ''' separator is turned into the local one.
    ''' </summary>
    Public Shared Function LocalPath(ByVal p As String) As String
        If p Is Nothing Then Return p
        If IO.Path.DirectorySeparatorChar = "/"c Then Return p.Replace("\"c, "/"c)
        Return p
    End Function
End Class
