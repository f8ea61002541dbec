''' <summary>
''' The DTA access-control library's shared state: its database (DSN "GACDTA") and its proxy
''' over the sale data.
''' </summary>
Public Module GACDTAGlobal

    Private mDB As GBasic.GMDB

    ''' <summary>
    ''' The GACDTA database, opened on first use.
    ''' </summary>
    Friend ReadOnly Property DB As GBasic.GMDB
        Get
            If mDB Is Nothing Then
                Dim base As New GBasic.GMDB
                If Not base.Init("GACDTA") Then Return Nothing
                mDB = base
            End If
            Return mDB
        End Get
    End Property

    ''' <summary>
    ''' Reads of the DTA set-up and of the sale data as DTA sees it.
    ''' </summary>
    Public Class GDataProxy

        ''' <summary>
        ''' The DTA connection settings; Nothing when none are stored.
        ''' </summary>
        Public Shared Function GetConfig() As GCConfig
            Return GCConfig.Read()
        End Function

        ''' <summary>
        ''' The ticket imported for a catalogue's product and consumer category (any category when
        ''' none is given); Nothing when there is none.
        ''' </summary>
        Public Shared Function GetProductFromCatalog(ByVal CatalogId As String, ByVal ProductId As String, ByVal ConsumerCategoryId As String, Optional ByVal PriceGroupCode As String = Nothing) As GData.GTicket
            Dim tickets As GBasic.GGenericCollection(Of GData.GTicket) = GData.GTicket.FindByExternalRef(New GBasic.GBString(GBasic.GGBasic.FormatId(New GBasic.GBString(CatalogId), New GBasic.GBString(ProductId))))
            If tickets Is Nothing Then Return Nothing
            Dim consumerRef As String = GBasic.GGBasic.FormatId(New GBasic.GBString(CatalogId), New GBasic.GBString(ConsumerCategoryId))
            For Each tick As GData.GTicket In tickets
                If String.IsNullOrEmpty(ConsumerCategoryId) Then Return tick
                Dim ct As New GData.GCustomerType
                If ct.Find(tick.CustomerType_CompanyCode, tick.CustomerType_Code) AndAlso ct.ExternalRef.Value = consumerRef Then Return tick
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' What an imported ticket is, from the company group the importer filed it in:
        ''' merchandise is a Product, a package a Package, any other ticket a MainProduct.
        ''' </summary>
        Public Shared Function GetProductObjectType(ByVal Ticket As GData.GTicket) As GAccessControlDTA.ProductObjectTypeEnum
            If InGroup(Ticket, GAccessControlDTA.Package_Group) Then Return GAccessControlDTA.ProductObjectTypeEnum.Package
            If InGroup(Ticket, GAccessControlDTA.Merchandize_Group) Then Return GAccessControlDTA.ProductObjectTypeEnum.Product
            Return GAccessControlDTA.ProductObjectTypeEnum.MainProduct
        End Function

        Private Shared Function InGroup(ByVal Ticket As GData.GTicket, ByVal GroupId As String) As Boolean
            Dim groups As GBasic.GGenericCollection(Of GData.GGroup) = GData.GGroup.FindByExternalRef(New GBasic.GBString(GBasic.GGBasic.FormatId(Ticket.CompanyCode, New GBasic.GBString(GroupId))))
            If groups Is Nothing Then Return False
            For Each grp As GData.GGroup In groups
                If grp.FindLinkTicket(Ticket) Then Return True
            Next
            Return False
        End Function

    End Class

End Module
