''' <summary>
''' Hands out the library's one GGInvoicing: every GIGlobal gives the same GI.
''' </summary>
Public Class GIGlobal
    Private Shared ReadOnly mGI As New GGInvoicing

    Public Shared ReadOnly Property GI() As GGInvoicing
        Get
            Return mGI
        End Get
    End Property
End Class
