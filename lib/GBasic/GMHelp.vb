''' <summary>
''' The help of a program: an HTML help file (FileName) shown by the machine's viewer.
''' </summary>
Public Class GMHelp
    Public Property FileName() As String = String.Empty

    Public Function Display(ByVal OwnerHandle As Integer) As Boolean
        Return Open(FileName)
    End Function

    ''' <summary>Shows the page Topic, which lies beside the help file.</summary>
    Public Function DisplayTopic(ByVal OwnerHandle As Integer, ByVal Topic As String) As Boolean
        Return Open(IO.Path.Combine(IO.Path.GetDirectoryName(GBasicCS.GG7.LocalPath(FileName)), Topic))
    End Function

    Private Function Open(ByVal Target As String) As Boolean
        Target = GBasicCS.GG7.LocalPath(Target)
        If Not IO.File.Exists(Target) Then
            GBGlobal.GB.Error.InitWithString("Help file not found", GDeclaration.EErrorLevel.ELWarning, "GMHelp", "Display", Target, "", 0, "")
            Return False
        End If
        Try
            Process.Start(Target)
            Return True
        Catch ex As ComponentModel.Win32Exception
            GBGlobal.GB.Error.InitWithString(ex.Message, GDeclaration.EErrorLevel.ELWarning, "GMHelp", "Display", Target, "", 0, "")
            Return False
        End Try
    End Function
End Class
