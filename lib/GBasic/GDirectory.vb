''' <summary>
''' Walks the sub folders of Root, by name.
''' </summary>
Public Class GDirectory
    Public Property Root() As String = String.Empty
    Private mNames As String()
    Private mIndex As Integer

    ''' <summary>Name gets the first sub folder's name (no path); False when there is none.</summary>
    Public Function FindFirstSubDirectoryWithoutPath(ByRef Name As String) As Boolean
        Dim d As String = GBasicCS.GG7.LocalPath(Root)
        If IO.Directory.Exists(d) Then
            mNames = Array.ConvertAll(IO.Directory.GetDirectories(d), Function(p) IO.Path.GetFileName(p))
            Array.Sort(mNames, StringComparer.OrdinalIgnoreCase)
        Else
            mNames = New String() {}
        End If
        mIndex = 0
        Return FindNextSubDirectoryWithoutPath(Name)
    End Function

    Public Function FindNextSubDirectoryWithoutPath(ByRef Name As String) As Boolean
        If mNames Is Nothing OrElse mIndex >= mNames.Length Then Return False
        Name = mNames(mIndex)
        mIndex += 1
        Return True
    End Function
End Class
