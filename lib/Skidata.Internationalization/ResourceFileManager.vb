''' <summary>
''' The program's one holder of the translation resources it opened; the program disposes of it
''' when it ends. Nothing of the accounting program opens one yet, so Dispose has none to close.
''' </summary>
Public NotInheritable Class ResourceFileManager
    Implements IDisposable

    Private Shared ReadOnly mMyInstance As New ResourceFileManager

    Public Shared ReadOnly Property MyInstance() As ResourceFileManager
        Get
            Return mMyInstance
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

End Class
