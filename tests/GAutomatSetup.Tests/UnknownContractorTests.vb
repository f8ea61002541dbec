''' <summary>
''' A catalogue whose contractor the contractor's inventory service does not know, listed after
''' a known one: the set-up lists it without contractor, and the check and the import go their
''' own way with the known one.
''' </summary>
Partial Public Class DTASetupTests
    <Fact>
    Public Sub CatalogueOfAnUnknownContractorIsListedWithoutOne()
        Dim doc As New Xml.XmlDocument
        doc.Load(CatalogueFile)
        Dim info As Xml.XmlNode = doc.SelectSingleNode("//CatalogInfos/CatalogInfo").CloneNode(True)
        info("CatalogId").InnerText = "SUM"
        info("ContractorId").InnerText = "UNK"
        info("Name").InnerText = "Summer"
        doc.SelectSingleNode("//CatalogInfos").AppendChild(info)
        doc.Save(CatalogueFile)

        Assert.Equal(GDTAConfigurator.GetCatalogInfosStatusEnum.Success, GDTAConfigurator.GetCatalogInfos(Channel, Catalogs))
        Assert.Equal("[Winter] (WIN);[Summer] (SUM)", String.Join(";", Catalogs.Select(Function(c) c.ToString())))
        Assert.Equal(GDTAConfigurator.CheckImportNeededEnum.ImportNeeded, GDTAConfigurator.CheckImportNeeded())
        Assert.True(GDTAConfigurator.Import(False, Devices, Channel, False), GDTAConfigurator.GetLastError())
        Assert.Equal("WIN", String.Join(";", GDTAConfigurator.GetCatalogs().Select(Function(c) c.Id)))
    End Sub
End Class
