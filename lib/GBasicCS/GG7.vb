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
    ''' The code writes Windows paths ("C:\G7\ini\x.ini", "..\x") whose case need not be that of
    ''' the files: on this machine the separator is turned into the local one, and each folder or
    ''' file that isn't there as written takes the name of the first one of its folder that matches
    ''' it without case; from the first that matches none, the rest stays as written.
    ''' </summary>
    Public Shared Function LocalPath(ByVal p As String) As String
        If p Is Nothing OrElse IO.Path.DirectorySeparatorChar <> "/"c Then Return p
        p = p.Replace("\"c, "/"c)
        If p.Length = 0 OrElse IO.File.Exists(p) OrElse IO.Directory.Exists(p) Then Return p
        Dim Parts As String() = p.Split("/"c)
        Dim Found As String = If(p.StartsWith("/"), "/", "")
        For i As Integer = If(Found.Length = 0, 0, 1) To Parts.Length - 1
            Dim Name As String = Parts(i)
            Dim Folder As String = If(Found.Length = 0, ".", Found)
            If Name.Length > 0 AndAlso Name <> "." AndAlso Name <> ".." AndAlso Not (IO.File.Exists(Found & Name) OrElse IO.Directory.Exists(Found & Name)) AndAlso IO.Directory.Exists(Folder) Then
                For Each Entry As String In IO.Directory.GetFileSystemEntries(Folder)
                    If String.Equals(IO.Path.GetFileName(Entry), Name, StringComparison.OrdinalIgnoreCase) Then Name = IO.Path.GetFileName(Entry) : Exit For
                Next
            End If
            Found &= Name & If(i < Parts.Length - 1, "/", "")
        Next
        Return Found
    End Function
End Class
