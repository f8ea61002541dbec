''' <summary>
''' Checks and imports a contractor's catalogue (catalogue.xml, served by the inventory service
''' stand-in) through 004's GDTGlobal and GImporter, in the order 001's GDTAConfigurator calls
''' them, into the main database of a company that holds only its reference rows.
''' </summary>
Public Class ImporterTests
    ''' <summary>
    ''' All rows of this test live under their own company code, so the clean-up in the constructor
    ''' touches no other tests' data.
    ''' </summary>
    Private Const COMPANY As String = "ALPS"
    ''' <summary>
    ''' PGPORT is part of the file name, so runs against different database ports edit different
    ''' catalogue copies.
    ''' </summary>
    Private ReadOnly CatalogueFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "dta004-catalogue" & Environment.GetEnvironmentVariable("PGPORT") & ".xml")
    Private ReadOnly Messages As New List(Of String)

    Private Shared Function Open(ByVal dsn As String) As GMDB
        Dim db As New GMDB
        Assert.True(db.Init(dsn), GBGlobal.GB.Error.ToString())
        Return db
    End Function

    Private Shared Function Count(ByVal db As GMDB, ByVal sql As String, ByVal ParamArray values() As Object) As Integer
        Return CInt(db.Query(sql, values).Rows(0)(0))
    End Function

    ''' <summary>
    ''' Empties both databases of the company's rows, enters the company's reference rows and the DTA settings that
    ''' point the inventory service at the catalogue file, then makes the host's connections.
    ''' </summary>
    Public Sub New()
        ' Only the company's own rows are removed: other programs' tests share the databases.
        For Each dsn As String In {"GData", "GACDTA"}
            Dim db As GMDB = Open(dsn)
            ' TicketAttributes rows carry a catalogue id rather than a company code. They are
            ' found through ContractorCatalogue, so they must go before that table's rows of this
            ' company are deleted.
            If dsn = "GACDTA" Then Assert.True(db.ExecuteQuery("DELETE FROM TicketAttributes WHERE CatalogId IN (SELECT CatalogId FROM ContractorCatalogue WHERE CompanyCode = ?)", New Object() {COMPANY}))
            ' PostgreSQL stores column names in lower case, so the pattern matches every public
            ' table column ending in companycode. For each such table, the query builds one
            ' condition per column, joined by OR.
            For Each row As DataRow In db.Query("SELECT table_name, string_agg(column_name || ' = ?', ' OR ') FROM information_schema.columns WHERE table_schema = 'public' AND column_name LIKE '%companycode' AND table_name IN (SELECT tablename FROM pg_tables WHERE schemaname = 'public') GROUP BY table_name", New Object() {}).Rows
                Dim columns As String = CStr(row(1))
                ' The condition is split on " OR " to count its placeholders, and COMPANY is
                ' repeated that many times. For example, "companycode = ? OR ticket_companycode =
                ' ?" gets two values.
                Assert.True(db.ExecuteQuery("DELETE FROM " & CStr(row(0)) & " WHERE " & columns, Enumerable.Repeat(Of Object)(COMPANY, columns.Split({" OR "}, StringSplitOptions.None).Length).ToArray()))
            Next
            ' The Company table keys its rows by Code, which the column pattern does not match, so
            ' its row is deleted on its own.
            Assert.True(db.ExecuteQuery(If(dsn = "GData", "DELETE FROM Company WHERE Code = ?", "DELETE FROM ContractorCatalogue WHERE CompanyCode = ?"), New Object() {COMPANY}))
            db.Dispose()
        Next
        Dim gd As GMDB = Open("GData")
        Assert.True(gd.ExecuteQuery("INSERT INTO Company (Code, Name) VALUES (?, ?)", New Object() {COMPANY, "Valley resort"}))
        Assert.True(gd.ExecuteQuery("INSERT INTO TCurrency (Code, CompanyCode, Label, CodeIso) VALUES ('LOC', ?, 'Local', '')", New Object() {COMPANY}))
        ' Config is a single row with Id 1 shared by every company. The upsert overwrites it so
        ' that its main currency is this company's LOC.
        Assert.True(gd.ExecuteQuery("INSERT INTO Config (Id, StartDate, EndDate, MainCurrency_Code, MainCurrency_CompanyCode) VALUES (1, ?, ?, 'LOC', ?) ON CONFLICT (Id) DO UPDATE SET StartDate = EXCLUDED.StartDate, EndDate = EXCLUDED.EndDate, MainCurrency_Code = EXCLUDED.MainCurrency_Code, MainCurrency_CompanyCode = EXCLUDED.MainCurrency_CompanyCode", New Object() {New Date(2026, 11, 1), New Date(2027, 5, 1), COMPANY}))
        ' The lock key is the machine name, as CreateModel gives the central cash desk in the
        ' set-up tests.
        Assert.True(gd.ExecuteQuery("INSERT INTO CashDesk (Code, CompanyCode, Label, LockKey) VALUES ('01', ?, 'Desk', ?)", New Object() {COMPANY, Environment.MachineName}))
        ' One DataPresentation row is entered per value of EDataType. The results of these inserts
        ' are not asserted.
        For Each dataType As Integer In [Enum].GetValues(GetType(GData.GDeclaration.EDataType))
            gd.ExecuteQuery("INSERT INTO DataPresentation (CompanyCode, DataType, SortOrder) VALUES (?, ?, 0)", New Object() {COMPANY, dataType})
        Next
        gd.Dispose()
        ' The inventory service's base URL is the catalogue file's path. Update stores these
        ' settings before the importer reads them.
        Dim cfg As New GACDTA.GCConfig With {.BaseServiceURL = CatalogueFile, .PointOfSaleName = "Kiosk Valley",
            .EncodingMode = GSDControl.GAccessControl.EncodingModeEnum.InfineonISO}
        Assert.True(cfg.Update())
        ' Each test starts from the catalogue in the build output, overwriting the copy that
        ' earlier tests edited.
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "catalogue.xml"), CatalogueFile, True)

        Assert.True(GBGlobal.GB.Init(False), GBGlobal.GB.Error.ToString())
        Dim gdg As New GData.GDGlobal
        Assert.True(gdg.GD.Init(), gdg.GD.Error.ToString())
        ' The data layer works for COMPANY from here on, so the importer writes its rows under
        ' that code.
        gdg.GD.CompanyCode.Value = COMPANY
    End Sub

    ''' <summary>
    ''' New GDTGlobal, Init, ConnectInventory: what GDTAConfigurator does before each call.
    ''' </summary>
    Private Function Connect() As GDTAImport.GGDTAImport
        Dim imp As GDTAImport.GGDTAImport = New GDTAImport.GDTGlobal().GDTAImp
        Assert.True(imp.Init(), imp.Error.ToString())
        Assert.True(imp.ConnectInventory(), imp.Error.ToString())
        ' Messages collects the importer's messages, and the import assertions add them to their
        ' failure text.
        AddHandler imp.Importer.MessageEvent, AddressOf Messages.Add
        Return imp
    End Function

    <Fact>
    Public Sub CheckSaysImportNeededImportWritesTheCatalogueAndTheSameVersionIsNothingToDo()
        Dim imp As GDTAImport.GGDTAImport = Connect()
        Dim infos As List(Of GACDTA.InventoryService.CatalogInfo) = imp.Importer.GetCatalogInfos()
        Assert.Equal("WIN Winter ALP", String.Join(";", infos.Select(Function(i) i.CatalogId & " " & i.Name & " " & i.ContractorId)))

        Dim upToDate As Boolean
        ' CheckContractors returns True when an import is needed and sets upToDate to False. After
        ' the import it returns False with upToDate True.
        Assert.True(imp.Importer.CheckContractors(True, upToDate), imp.Error.ToString())
        Assert.False(upToDate)
        Assert.True(imp.Importer.ImportContractors(True), imp.Error.ToString() & String.Join(vbLf, Messages))

        Dim gd As GMDB = Open("GData")
        ' q runs a count on the open GData connection with the given values.
        Dim q = Function(sql As String, values As Object()) Count(gd, sql, values)
        Assert.Equal(2, q("SELECT COUNT(*) FROM PriceGroup WHERE CompanyCode = ? AND ExternalRef LIKE ?", {COMPANY, "%PC_"}))
        Assert.Equal(2, q("SELECT COUNT(*) FROM CustomerType WHERE CompanyCode = ? AND ExternalRef LIKE ? AND AgeMin > 0", {COMPANY, "%CC_"}))
        Assert.Equal(1, q("SELECT COUNT(*) FROM ProductType WHERE CompanyCode = ? AND ExternalRef LIKE ?", {COMPANY, "%SKI"}))
        ' The WIN% pattern matches rows whose external reference starts with the catalogue id.
        ' There are three units and three validities.
        Assert.Equal(3, q("SELECT COUNT(*) FROM Unit WHERE CompanyCode = ? AND ExternalRef LIKE ?", {COMPANY, "WIN%"}))
        Assert.Equal(3, q("SELECT COUNT(*) FROM Validity WHERE CompanyCode = ? AND ExternalRef LIKE ?", {COMPANY, "WIN%"}))
        Assert.Equal(1, q("SELECT COUNT(*) FROM Support WHERE CompanyCode = ? AND ExternalRef LIKE ?", {COMPANY, "%BC"}))
        Assert.Equal(1, q("SELECT COUNT(*) FROM MoreInfo WHERE CompanyCode = ? AND ExternalRef LIKE ?", {COMPANY, "%Holder"}))
        Assert.True(q("SELECT COUNT(*) FROM PrintingFormat WHERE CompanyCode = ?", {COMPANY}) >= 1)
        Assert.Equal(1, q("SELECT COUNT(*) FROM CashDesk WHERE CompanyCode = ? AND Label = ?", {COMPANY, "Kiosk Valley"}))
        ' The six valid tickets are those whose references end in DAY, WEEK or HALF.
        Assert.Equal(6, q("SELECT COUNT(*) FROM Ticket WHERE CompanyCode = ? AND Valid AND (ExternalRef LIKE ? OR ExternalRef LIKE ? OR ExternalRef LIKE ?)", {COMPANY, "%DAY", "%WEEK", "%HALF"}))
        gd.Dispose()
        ' Attributes are stored in the GACDTA database under the catalogue id. Zone has the value
        ' Valley there.
        Assert.Equal(1, Count(Open("GACDTA"), "SELECT COUNT(*) FROM TicketAttributes WHERE CatalogId = ? AND AttrKey = ? AND StrValue = ?", "WIN", "Zone", "Valley"))
        Assert.Equal("1", GACDTA.GContractorCatalogue.GetContractor(New GBString(COMPANY), New GBString("WIN")).CatalogVersion.Value)

        ' A new importer is built for the check, as the configurator does before each call.
        imp = Connect()
        Assert.False(imp.Importer.CheckContractors(True, upToDate))
        Assert.True(upToDate)
    End Sub

    <Fact>
    Public Sub ANewVersionUpdatesTheImportedTicketsInPlace()
        Dim imp As GDTAImport.GGDTAImport = Connect()
        Dim upToDate As Boolean
        Assert.True(imp.Importer.CheckContractors(True, upToDate))
        Assert.True(imp.Importer.ImportContractors(True), imp.Error.ToString())
        ' The version in the file is raised to 2 and the label Day pass is renamed. The next check
        ' must then see a newer catalogue.
        IO.File.WriteAllText(CatalogueFile, IO.File.ReadAllText(CatalogueFile).Replace("<Version>1</Version>", "<Version>2</Version>").Replace(">Day pass<", ">Day ticket<"))

        imp = Connect()
        Assert.True(imp.Importer.CheckContractors(True, upToDate))
        Assert.True(imp.Importer.ImportContractors(True), imp.Error.ToString())
        Dim tickets As DataTable = Open("GData").Query("SELECT Code, Label FROM Ticket WHERE CompanyCode = ? AND Valid ORDER BY Code", New Object() {COMPANY})
        ' The first three codes, 00001 to 00003, are kept and carry the new label, and the count
        ' stays 6. The imported tickets were updated rather than added again.
        Assert.Equal("00001 Day ticket Adult;00002 Day ticket Child;00003 6-day pass Adult", String.Join(";", tickets.Rows.Cast(Of DataRow).Take(3).Select(Function(r) CStr(r(0)) & " " & CStr(r(1)))))
        Assert.Equal(6, tickets.Rows.Count)
        Assert.Equal("2", GACDTA.GContractorCatalogue.GetContractor(New GBString(COMPANY), New GBString("WIN")).CatalogVersion.Value)
    End Sub

    <Fact>
    Public Sub AReimportDeletesOnlyThisCataloguesMedia()
        ' A medium of another catalogue whose id begins with this one's, coded after the imported ones.
        Assert.True(Open("GData").ExecuteQuery("INSERT INTO Support (Code, CompanyCode, Label, ExternalRef) VALUES ('ZZ', ?, 'Summer card', 'WINTER|KC')", New Object() {COMPANY}))
        Dim imp As GDTAImport.GGDTAImport = Connect()
        Dim upToDate As Boolean
        Assert.True(imp.Importer.CheckContractors(True, upToDate))
        Assert.True(imp.Importer.ImportContractors(True), imp.Error.ToString())
        IO.File.WriteAllText(CatalogueFile, IO.File.ReadAllText(CatalogueFile).Replace("<Version>1</Version>", "<Version>2</Version>"))

        imp = Connect()
        Assert.True(imp.Importer.CheckContractors(True, upToDate))
        Assert.True(imp.Importer.ImportContractors(True), imp.Error.ToString())
        Dim media As DataTable = Open("GData").Query("SELECT ExternalRef FROM Support WHERE CompanyCode = ? ORDER BY Code", New Object() {COMPANY})
        ' Ordered by code, the two re-imported media come first and the other catalogue's medium
        ' is still there.
        Assert.Equal("WIN|BC;WIN|KC;WINTER|KC", String.Join(";", media.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0)))))
    End Sub

    <Fact>
    Public Sub AnAttributeTakesItsValueAndPriceCategoryAndAWholeRoundingGivesNoDecimals()
        ' A photo for the online price category only, a product that is said to be no deposit,
        ' and a currency rounded to whole units.
        Dim photo As String = "<AttributeMapItem><Key><PriceCategoryId>PC2</PriceCategoryId></Key><Value><Attribute><Key>PhotoRequired</Key><AttributeTypeId>STR</AttributeTypeId><IsVariable>false</IsVariable><Value xsi:type=""StringAttributeValue""><Value>mandatory</Value></Value></Attribute></Value></AttributeMapItem>"
        Dim noDeposit As String = "<AttributeMapItem><Key /><Value><Attribute><Key>IsDeposit</Key><AttributeTypeId>BOOL</AttributeTypeId><IsVariable>false</IsVariable><Value xsi:type=""BooleanAttributeValue""><Value>false</Value></Value></Attribute></Value></AttributeMapItem>"
        ' Three edits are made to the file: a BOOL attribute type is added, both new items are
        ' inserted after the Valley zone attribute, and the currency loses its digit count while
        ' its rounding precision becomes 1.
        IO.File.WriteAllText(CatalogueFile, IO.File.ReadAllText(CatalogueFile) _
            .Replace("</AttributeTypes>", "<AttributeType xsi:type=""BooleanAttributeType""><Id>BOOL</Id></AttributeType></AttributeTypes>") _
            .Replace("<Value>Valley</Value></Value></Attribute></Value></AttributeMapItem>", "<Value>Valley</Value></Value></Attribute></Value></AttributeMapItem>" & photo & noDeposit) _
            .Replace("<DigitsAfterDecimalPoint>2</DigitsAfterDecimalPoint><RoundingPrecision>0.05</RoundingPrecision>", "<RoundingPrecision>1</RoundingPrecision>"))
        Dim imp As GDTAImport.GGDTAImport = Connect()
        Dim upToDate As Boolean
        Assert.True(imp.Importer.CheckContractors(True, upToDate))
        Assert.True(imp.Importer.ImportContractors(True), imp.Error.ToString())

        Dim gd As GMDB = Open("GData")
        Dim photos As DataTable = gd.Query("SELECT g.ExternalRef FROM TicketMoreInfo m JOIN PriceGroup g ON g.CompanyCode = m.PriceGroup_CompanyCode AND g.Code = m.PriceGroup_Code WHERE m.MoreInfo_Code = 'PHOTO' AND m.Control AND m.Ticket_CompanyCode = ?", New Object() {COMPANY})
        ' Two PHOTO rows with Control set are expected, and both belong to the PC2 price group.
        ' None belongs to the other category.
        Assert.Equal("WIN|PC2;WIN|PC2", String.Join(";", photos.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0)))))
        ' With IsDeposit false, no medium row is tied to a ticket code.
        Assert.Equal(0, Count(gd, "SELECT COUNT(*) FROM Support WHERE CompanyCode = ? AND Ticket_Code <> ''", COMPANY))
        ' A rounding precision of 1 gives the main currency a display format with no decimals.
        Assert.Equal("###,###,##0", gd.Query("SELECT t.CFormat FROM TCurrency t JOIN Config c ON t.Code = c.MainCurrency_Code AND t.CompanyCode = c.MainCurrency_CompanyCode", New Object() {}).Rows(0)(0))
    End Sub
End Class
