Namespace GDTAPersist

    ''' <summary>
    ''' How much a Retrieve reads: DepthLevel_0 the whole tree (items, sub items, ticket items,
    ''' attributes), DepthLevel_1 the object's own row and attributes.
    ''' </summary>
    Public Enum PersistenceDepthEnum
        DepthLevel_0 = 0
        DepthLevel_1 = 1
    End Enum

End Namespace
