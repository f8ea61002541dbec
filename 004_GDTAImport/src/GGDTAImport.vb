''' <summary>
''' The import session that GDTGlobal.GDTAImp hands out: the company that catalogues are
''' imported into, the DTA connection settings (Connector), the contractor's inventory service
''' and the importer. The host has initialised GBasic and connected GData first.
''' </summary>
Public Class GGDTAImport
    Public Property Company As GData.GCompany
    Public Property [Error] As GBasic.GError
    Public Property Connector As GACDTA.GCConfig
    Public Property Importer As GImporter

    ''' <summary>
    ''' Opens the message texts (Message\GMGDTAImport.mdb), reads the company and
    ''' the DTA settings, and makes a new importer. False, with Error set, when one is missing.
    ''' </summary>
    Public Function Init() As Boolean
        [Error] = GGlobal.MyGbasic.GB.Error
        GGlobal.MMessage = New GBasic.GMMessage
        If Not GGlobal.MMessage.Init(GGlobal.MyGbasic.GB.G7Path & "\Message\GMGDTAImport.mdb") Then
            [Error].InitWithString("Message database Message\GMGDTAImport.mdb can't be opened", GBasic.GDeclaration.EErrorLevel.ELError, Me.GetType.Name, "Init")
            Return False
        End If
        Company = GData.GDataProxy.GetCompany(GGlobal.MyGdata.GD.CompanyCode)
        If Company Is Nothing Then
            [Error].InitWithString("No company " & GGlobal.MyGdata.GD.CompanyCode.Value, GBasic.GDeclaration.EErrorLevel.ELError, Me.GetType.Name, "Init")
            Return False
        End If
        Connector = GACDTA.GDataProxy.GetConfig()
        If Connector Is Nothing Then
            [Error].InitWithString("DTA is not configured", GBasic.GDeclaration.EErrorLevel.ELError, Me.GetType.Name, "Init")
            Return False
        End If
        ' Print masks give font sizes in points and positions in millimetres.
        GGlobal.SizeFactor = 72 / 25.4
        Importer = New GImporter
        Return True
    End Function

    ''' <summary>
    ''' Connects to the inventory service at the configured address and lists its catalogues,
    ''' each with its contractor (Nothing when the service does not know it). False, with Error
    ''' set, when the service can't be reached.
    ''' </summary>
    Public Function ConnectInventory() As Boolean
        Try
            GGlobal.InvServ = New GACDTA.InventoryService.SkidataInventoryServicev16(Connector.BaseServiceURL)
            Dim list As New List(Of ContractorCatalogue)
            Dim infos As GACDTA.InventoryService.CatalogInfo() = GGlobal.InvServ.GetCatalogInfos(New GACDTA.InventoryService.GetCatalogInfosRequest)
            If infos IsNot Nothing Then
                For Each info As GACDTA.InventoryService.CatalogInfo In infos
                    Dim contractor As GACDTA.InventoryService.Contractor = GGlobal.InvServ.GetContractor(New GACDTA.InventoryService.GetContractorRequest With {.ContractorId = info.ContractorId})
                    list.Add(New ContractorCatalogue(contractor, info.CatalogId, info.Name, info.MasterCatalogId))
                Next
            End If
            GGlobal.catalogInfoList = list
            Return True
        Catch ex As Exception
            [Error].InitWithString(ex.Message, GBasic.GDeclaration.EErrorLevel.ELError, Me.GetType.Name, "ConnectInventory")
            GGlobal.Trace.Print(GBasicCS.TraceLevel.Error, ex.ToString)
            Return False
        End Try
    End Function
End Class
