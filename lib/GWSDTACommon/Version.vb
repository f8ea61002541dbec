Public Class Version
    ''' <summary>The DTA database version.</summary>
    Public ApplicationVersion As String
    ''' <summary>The version of the interface the service speaks.</summary>
    Public InterfaceVersion As String

    Public Sub New()
    End Sub

    Public Sub New(ByVal applicationVersion As String, ByVal interfaceVersion As String)
        Me.ApplicationVersion = applicationVersion
        Me.InterfaceVersion = interfaceVersion
    End Sub
End Class
