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

    ''' <summary>
    ''' Opens Target in the machine's viewer; when it is missing or can't be shown, the user is
    ''' told (as the help viewer does), unless GB.NoMsgBoxForError.
    ''' </summary>
    Private Function Open(ByVal Target As String) As Boolean
        Target = GBasicCS.GG7.LocalPath(Target)
        Dim Text As String = "Help file not found"
        If IO.File.Exists(Target) Then
            Try
                Process.Start(Target)
                Return True
            Catch ex As ComponentModel.Win32Exception
                Text = ex.Message
            End Try
        End If
        GBGlobal.GB.Error.InitWithString(Text, GDeclaration.EErrorLevel.ELWarning, "GMHelp", "Display", Target, "", 0, "")
        If Not GBGlobal.GB.NoMsgBoxForError Then MessageBox.Show(Text & ":" & vbNewLine & Target, "Help", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
    End Function
End Class
