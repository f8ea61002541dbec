''' <summary>
''' Reads values of one key of the registry (on Mono, its own registry store).
''' </summary>
Public Class GRegistry
    Public Enum HKEY_REGISTRY
        HKEY_USERS = 3
    End Enum

    Private mRoot As RegistryKey
    Private mKeyPath As String = String.Empty

    Public Function Init(ByVal Root As HKEY_REGISTRY, ByVal KeyPath As String) As Boolean
        If Root = HKEY_REGISTRY.HKEY_USERS Then mRoot = Registry.Users
        mKeyPath = KeyPath
        Return True
    End Function

    ''' <summary>Value gets the text of Name; False, and an empty text, when missing.</summary>
    Public Function ReadString(ByVal Name As String, ByRef Value As String) As Boolean
        Value = String.Empty
        Try
            Using k As RegistryKey = mRoot.OpenSubKey(mKeyPath)
                If k Is Nothing Then Return False
                Dim v As Object = k.GetValue(Name)
                If v Is Nothing Then Return False
                Value = CStr(v)
                Return True
            End Using
        Catch ex As Exception When TypeOf ex Is Security.SecurityException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is IO.IOException
            Return False
        End Try
    End Function
End Class
