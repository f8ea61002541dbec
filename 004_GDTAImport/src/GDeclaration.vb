''' <summary>
''' Defines the numbered domains of the GDTA import, starting at one.
''' </summary>
Module GDeclaration

    Public Enum EGDTAImportDomain
        EConnector = 1
        EB2BExporter
        EMCodeGeneration
        EGimporter
    End Enum

End Module
