Namespace InventoryService

    ''' <summary>
    ''' Client of the contractor's inventory service at Url. The service here is the local
    ''' replacement in stubs/InventoryService; its answers come back in the data contracts'
    ''' serialized form and are read into the contracts.
    ''' </summary>
    Public Class SkidataInventoryServicev16
        Public Property Url As String

        ''' <summary>
        ''' The serializer cache is shared by every instance and keyed by the target type and the
        ''' answer's root name. It exists because an XmlSerializer built with an XmlRootAttribute is
        ''' not cached by the framework, so building one per call would generate new serializer code
        ''' each time.
        ''' </summary>
        Private Shared ReadOnly Serializers As New Dictionary(Of String, XmlSerializer)

        Public Sub New(ByVal url As String)
            Me.Url = url
        End Sub

        Private ReadOnly Property Server As DTAInventory.InventoryServer
            Get
                ' Each access builds a new InventoryServer at the current Url. A change to Url
                ' therefore takes effect on the next call, and each public method uses one server.
                Return New DTAInventory.InventoryServer(Url)
            End Get
        End Property

        ''' <summary>
        ''' Reads an answer element into T; Nothing when the service has no such element.
        ''' </summary>
        Private Shared Function Read(Of T)(ByVal answer As XmlElement) As T
            ' For a missing answer, Nothing becomes the default of T, which is Nothing for the
            ' classes and arrays read here.
            If answer Is Nothing Then Return Nothing
            Dim ser As XmlSerializer
            ' The lock covers only the lookup and insertion into the shared Dictionary, which is
            ' not thread-safe. Deserialize runs after the lock is released.
            SyncLock Serializers
                ' For example, Read(Of Contractor) on an element named "Contractor" uses the key
                ' made of Contractor's full type name, "/", and "Contractor".
                Dim key As String = GetType(T).FullName & "/" & answer.Name
                If Not Serializers.TryGetValue(key, ser) Then
                    ' The root is set to the element's own name, so an array type such as
                    ' CatalogInfo() is read from whatever element the server returns, not only
                    ' from the default ArrayOf… root.
                    ser = New XmlSerializer(GetType(T), New XmlRootAttribute(answer.Name))
                    Serializers.Add(key, ser)
                End If
            End SyncLock
            Return CType(ser.Deserialize(New XmlNodeReader(answer)), T)
        End Function

        Public Function GetCatalogInfos(ByVal request As GetCatalogInfosRequest) As CatalogInfo()
            Return Read(Of CatalogInfo())(Server.GetCatalogInfos())
        End Function

        Public Function GetContractor(ByVal request As GetContractorRequest) As Contractor
            Return Read(Of Contractor)(Server.GetContractor(request.ContractorId))
        End Function

        Public Function GetCatalogVersion(ByVal request As GetCatalogVersionRequest) As GetCatalogVersionResponse
            Return New GetCatalogVersionResponse With {.Version = Server.GetCatalogVersion(request.CatalogId)}
        End Function

        Public Function GetCatalog(ByVal request As GetCatalogRequest) As GetCatalogResponse
            Return New GetCatalogResponse With {.Catalog = Read(Of Catalog)(Server.GetCatalog(request.CatalogId))}
        End Function

        Public Function GetPriceList(ByVal request As GetPriceListRequest) As GetPriceListResponse
            Return New GetPriceListResponse With {.PriceList = Read(Of PriceList)(Server.GetPriceList(request.PriceListId))}
        End Function

        Public Function GetTicketMediaProductAssignments(ByVal request As GetTicketMediaProductAssignmentsRequest) As TicketMediaProductAssignment()
            Return Read(Of TicketMediaProductAssignment())(Server.GetTicketMediaProductAssignments(request.CatalogId))
        End Function

        Public Function GetAttributeTypes(ByVal request As GetAttributeTypesRequest) As GetAttributeTypesResponse
            Return New GetAttributeTypesResponse With {.AttributeTypes = Read(Of AttributeType())(Server.GetAttributeTypes(request.CatalogId))}
        End Function
    End Class

End Namespace
