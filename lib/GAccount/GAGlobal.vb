''' <summary>
''' Hands out the library's one GGAccount: every GAGlobal gives the same GA.
''' </summary>
Public Class GAGlobal
    Private Shared ReadOnly mGA As New GGAccount

    Public ReadOnly Property GA() As GGAccount
        Get
            Return mGA
        End Get
    End Property

    ''' <summary>The same object, for the library's own code.</summary>
    Friend Shared ReadOnly Property Instance() As GGAccount
        Get
            Return mGA
        End Get
    End Property
End Class

Friend Module GAShared
    ''' <summary>The main database's library, as its callers reach it.</summary>
    Friend ReadOnly GD As GData.GGData = New GData.GDGlobal().GD
End Module
