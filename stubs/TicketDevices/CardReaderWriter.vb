' Stand-in for the card readers/writers of the privilege cards (magnetic stripe or key card),
' which can't be had here: the card on a reader is a text file holding its track, which a try
' prepares; writing a card writes the file.

''' <summary>
''' The reader/writer whose card is the file Device.
''' </summary>
Public Class CardReaderWriter
    Public Shared Function IsPresent(ByVal device As String) As Boolean
        Return device <> "" AndAlso Directory.Exists(Path.GetDirectoryName(Path.GetFullPath(device)))
    End Function

    ''' <summary>
    ''' The track of the card on the reader; False when there is no card.
    ''' </summary>
    Public Shared Function Read(ByVal device As String, ByRef track As String) As Boolean
        If Not File.Exists(device) Then Return False
        track = File.ReadAllText(device).TrimEnd()
        Return True
    End Function

    Public Shared Function Write(ByVal device As String, ByVal track As String) As Boolean
        Try
            File.WriteAllText(device, track)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
