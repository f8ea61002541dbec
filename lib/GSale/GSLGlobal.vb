''' <summary>
''' Hands out the library's one GGSale: every GSLGlobal gives the same GSL.
''' </summary>
Public Class GSLGlobal
    Private Shared ReadOnly mGSL As New GGSale

    Public ReadOnly Property GSL() As GGSale
        Get
            Return mGSL
        End Get
    End Property

    ''' <summary>The same object, for the libraries' own code.</summary>
    Friend Shared ReadOnly Property Instance() As GGSale
        Get
            Return mGSL
        End Get
    End Property
End Class

Friend Module GSLShared
    ''' <summary>The main database's library, as its callers reach it.</summary>
    Friend ReadOnly GD As GData.GGData = New GData.GDGlobal().GD
End Module
