''' <summary>
''' Hands out the library's one GGGCLient: every GGCGlobal gives the same GGC.
''' </summary>
Public Class GGCGlobal
    Private Shared ReadOnly mGGC As New GGGCLient

    Public Shared ReadOnly Property GGC() As GGGCLient
        Get
            Return mGGC
        End Get
    End Property
End Class
