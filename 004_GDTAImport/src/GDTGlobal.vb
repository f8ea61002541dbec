''' <summary>
''' Exposes the module-level GGDTAImport, creating it on first construction so later instances reuse
''' it rather than replacing it.
''' </summary>
Public Class GDTGlobal
    Public ReadOnly Property GDTAImp As GGDTAImport
        Get
            Return GGlobal.GDTAI
        End Get
    End Property
    Sub New()
        If GGlobal.GDTAI Is Nothing Then GGlobal.GDTAI = New GGDTAImport
    End Sub
End Class
