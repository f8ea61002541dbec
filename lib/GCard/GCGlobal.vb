''' <summary>
''' Hands out the library's one GGCard: every GCGlobal gives the same GC.
''' </summary>
Public Class GCGlobal
    Private Shared ReadOnly mGC As New GGCard

    Public Shared ReadOnly Property GC() As GGCard
        Get
            Return mGC
        End Get
    End Property
End Class
