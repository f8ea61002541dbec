''' <summary>
''' The shared GGBasic by its short name: a file that imports GBasic (or GBasic.GBasicGlobal)
''' writes GB.GPath.
''' </summary>
Public Module GBasicGlobal
    Public ReadOnly Property GB() As GGBasic
        Get
            Return GBGlobal.GB
        End Get
    End Property
End Module
