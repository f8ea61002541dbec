''' <summary>
''' Holder of the one GGBasic of the process: every library and program reaches the same GB.
''' </summary>
Public Class GBGlobal
    Private Shared ReadOnly mGB As New GGBasic

    Public Shared ReadOnly Property GB() As GGBasic
        Get
            Return mGB
        End Get
    End Property
End Class
