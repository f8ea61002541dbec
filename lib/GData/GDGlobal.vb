''' <summary>
''' Hands out the library's one GGData object: every GDGlobal gives the same GD, so each part
''' (and each library) that makes its own GDGlobal shares one connection and one configuration.
''' GD is shared, so a file that imports GData.GDGlobal reads it as GD.
''' </summary>
Public Class GDGlobal
    Private Shared ReadOnly mGD As New GGData

    Public Shared ReadOnly Property GD() As GGData
        Get
            Return mGD
        End Get
    End Property
End Class

''' <summary>The same GD for the files that import GData.GDataGlobal (or GData), and for the library's own code.</summary>
Public Module GDataGlobal
    Public ReadOnly Property GD() As GGData
        Get
            Return GDGlobal.GD
        End Get
    End Property
End Module
