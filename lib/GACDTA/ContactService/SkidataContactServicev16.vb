Namespace ContactService

    ''' <summary>
    ''' Client of the contractor's contact service; the importer holds one but calls nothing on it.
    ''' </summary>
    Public Class SkidataContactServicev16
    End Class

End Namespace
