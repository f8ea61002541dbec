''' <summary>
''' Hands out the library's one GGData object: every GDGlobal gives the same GD, so each part
''' (and each library) that makes its own GDGlobal shares one connection and one configuration.
''' </summary>
Public Class GDGlobal
    Private Shared ReadOnly mGD As New GGData

    Public ReadOnly Property GD() As GGData
        Get
            Return mGD
        End Get
    End Property

    ''' <summary>The same object, for the library's own code.</summary>
    Friend Shared ReadOnly Property Instance() As GGData
        Get
            Return mGD
        End Get
    End Property
End Class

Friend Module GDShared
    ''' <summary>The library's GGData, as the callers' GD.</summary>
    Friend ReadOnly Property GD() As GGData
        Get
            Return GDGlobal.Instance
        End Get
    End Property
End Module
