' Decides whether catalogue packages can be imported, and moves tickets that have an external
' reference onto supports taken from an import. GetBarcodeSupport collects the codes of the
' company's barcode supports. ChangeAddProductInSupport uses those codes while it walks the
' external-reference tickets, dropping matching optional links and repointing the ticket's
' support. CheckPackage first applies basic checks to a package. Unless FirstLevelCheck is set, it
' also checks the package's items and the rest of the catalogue, using the deposits list of
' support ticket codes, which is filled on first use. Each rejection in CheckPackage is traced as
' a warning.
Option Strict Off
Option Explicit On


Imports System.Xml.Serialization

Imports GData
Imports GBasic
Imports GACDTA

Partial Public Class GImporter

#Region "package"
    ''' <summary>
    ''' Walks the company's supports with the FindFirst/FindNext cursor and returns the codes of
    ''' those whose support type has Kind Barcode, in cursor order.
    ''' </summary>
    Private Function GetBarcodeSupport() As List(Of String)

        Dim Result As List(Of String) = New List(Of String)

        Dim dSupport As GSupport = New GSupport
        Dim dSupportType As GSupportType
        ' dSupport is the cursor buffer, and FindNextSupport refills it on each step, so it must
        ' not be kept between iterations.
        Dim cs As Boolean = GGlobal.MyGdata.GD.FindFirstSupport(GGlobal.GDTAI.Company.Code, dSupport)

        While (cs)
            dSupportType = New GSupportType
            ' The support type is looked up only when both its company code and its code are
            ' filled; other supports are skipped.
            If Not String.IsNullOrEmpty(dSupport.SupportType_Code.Value) And Not String.IsNullOrEmpty(dSupport.SupportType_CompanyCode.Value) Then
                dSupportType = GSupportType.Find(dSupport.SupportType_CompanyCode.Value, dSupport.SupportType_Code.Value)
                ' Kind may be Nothing, and AndAlso keeps Value from being read in that case.
                If (dSupportType.Kind IsNot Nothing AndAlso dSupportType.Kind.Value = GDevice.GDeclaration.MediaKindEnum.Barcode) Then
                    Result.Add(dSupport.Code.Value)
                End If
            End If
            cs = GGlobal.MyGdata.GD.FindNextSupport(dSupport)
        End While
        Return Result
    End Function


    ''' <summary>
    ''' For each external-reference ticket, drops its optional linked tickets that match a support
    ''' in Supports on ticket company, code and min unit, then relinks the rest. Unless the ticket's
    ''' current support is a barcode support, it also moves the ticket onto the support of Supports
    ''' that carries the matched ticket code.
    ''' </summary>
    Private Sub ChangeAddProductInSupport(Supports As GGenericCollection(Of GData.GSupport))

        Dim dTicket As GTicket = New GTicket
        ' The barcode list is built once, before the ticket loop, and reused for every ticket.
        Dim bc As List(Of String) = GetBarcodeSupport()

        Dim cont As Boolean = GGlobal.MyGdata.GD.FindFirstTicketWithExternalRef(GGlobal.GDTAI.Company, True, dTicket)

        Dim lsLinkedTickets As GGenericCollection(Of LinkedTicket) = New GGenericCollection(Of LinkedTicket)

        While cont

            Dim IsBarcode As Boolean = False

            If Not String.IsNullOrEmpty(dTicket.Support_Code.Value) Then
                If (bc.Contains(dTicket.Support_Code.Value)) Then
                    IsBarcode = True
                End If
            End If

            Dim tmpSupport As GSupport = Nothing

            ' Reset for each ticket, so kept links from the previous ticket are not relinked here.
            lsLinkedTickets = New GGenericCollection(Of LinkedTicket)
            Dim lct As LinkedTicket = New LinkedTicket
            Dim okLink As Boolean = dTicket.FindFirstLinkTicket(lct.Ltick, lct.Loptional, lct.onePrinting, lct.Freelinked, lct.qtydeducted, lct.quantity, lct.moreInfolink, lct.supportUsed)

            While okLink

                Dim IsAdd As Boolean = True
                For Each sup As GSupport In Supports
                    ' A link matches only if it is optional and its company, code and min unit
                    ' equal a support's ticket fields. If several supports match, the last one in
                    ' Supports wins.
                    If (lct.Ltick.CompanyCode.Value = sup.Ticket_CompanyCode.Value AndAlso lct.Ltick.Code.Value = sup.Ticket_Code.Value AndAlso lct.Ltick.MinUnit = sup.Ticket_MinUnit.Value And CBool(lct.Loptional)) Then
                        tmpSupport = sup
                        IsAdd = False
                    End If
                Next
                ' Links that match no support are kept, to be linked again.
                If (IsAdd) Then
                    lsLinkedTickets.Add(lct, Nothing, Nothing, Nothing)
                End If
                ' A fresh instance for each link keeps the entry just added from being overwritten
                ' by the next read.
                lct = New LinkedTicket
                okLink = dTicket.FindNextLinkTicket(lct.Ltick, lct.Loptional, lct.onePrinting, lct.Freelinked, lct.qtydeducted, lct.quantity, lct.moreInfolink, lct.supportUsed)
            End While

            ' Tickets with no matching optional link are left as they are.
            If Not (tmpSupport Is Nothing) Then

                ' All links are removed, and only the kept ones are relinked with their original
                ' flags. If every link matched, the ticket ends with no linked tickets.
                dTicket.DeleteAllLinkTickets(False)
                If (lsLinkedTickets.Count > 0) Then
                    For Each lstick As LinkedTicket In lsLinkedTickets
                        Dim newt As GTicketCodeUsage = New GTicketCodeUsage(lstick.Ltick.CompanyCode.Value, lstick.Ltick.Code.Value, lstick.Ltick.MinUnit)
                        dTicket.LinkTicket(newt, lstick.Loptional, lstick.onePrinting, lstick.Freelinked, lstick.qtydeducted, lstick.quantity, lstick.moreInfolink, lstick.supportUsed, False)
                    Next
                End If

                ' Tickets already on a barcode support keep their support.
                If Not (IsBarcode) Then
                    Dim dExistingSupport As GSupport = Nothing
                    If Not String.IsNullOrEmpty(dTicket.Support_Code.Value) Then
                        'existing support
                        dExistingSupport = New GSupport
                        ' If the lookup finds nothing, dExistingSupport stays a new GSupport, and
                        ' its ticket code decides the check below.
                        GGlobal.MyGdata.GD.FindSupport(dTicket.Support_CompanyCode, dTicket.Support_Code, dExistingSupport)
                    End If

                    ' Nothing changes when the current support already carries the same ticket
                    ' code as the matched support.
                    If (dExistingSupport Is Nothing OrElse dExistingSupport.Ticket_Code.Value <> tmpSupport.Ticket_Code.Value) Then
                        Dim newSupCode As String = String.Empty
                        Dim newSupComp As String = String.Empty
                        ' Takes the last support in Supports with the matched ticket code.
                        ' tmpSupport itself qualifies, so one is always found.
                        For Each supItem As GSupport In Supports
                            If (supItem.Ticket_Code.Value = tmpSupport.Ticket_Code.Value) Then
                                newSupCode = supItem.Code.Value
                                newSupComp = supItem.CompanyCode.Value
                            End If
                        Next

                        'check if support alerady exists
                        Dim coll_Support As List(Of GSupport) = New List(Of GSupport)
                        Dim supExists As Boolean = False
                        ' Collects the supports already linked to the ticket as Alone, so the new
                        ' one is not linked twice.
                        okLink = dTicket.FindAllSupports(GData.GDeclaration.ETicketSupportType.Alone, coll_Support)
                        For Each sup2 As GSupport In coll_Support
                            If (sup2.Code.Value = newSupCode) Then
                                supExists = True
                            End If
                        Next
                        If Not supExists Then

                            'link Support
                            dTicket.LinkSupport(GData.GDeclaration.ETicketSupportType.Alone, New GBasic.GBString(newSupComp), New GBasic.GBString(newSupCode), False)
                        End If
                        ' The ticket's own support fields are set and saved whether or not a new
                        ' link was added above.
                        dTicket.Support_Code.Value = newSupCode
                        dTicket.Support_CompanyCode.Value = newSupComp
                        dTicket.Update(False)
                    End If
                End If
            End If

            cont = GGlobal.MyGdata.GD.FindNextTicketWithExternalRef(dTicket)

        End While
    End Sub
    ''' <summary>
    ''' True when any additional product entry has the given consumer category and product id. For
    ''' example, consumer "C1" with product "P9" matches an entry keyed C1 whose item has ProductId
    ''' P9. A null or empty list gives False.
    ''' </summary>
    Private Function IsAdditionalProduct(ticProd As InventoryService.TicketProduct, consumerId As String, addProdId As String) As Boolean
        If ticProd Is Nothing Then Return False
        If (ticProd.AdditionalProductItems Is Nothing OrElse ticProd.AdditionalProductItems.Length = 0) Then Return False

        For Each addProd In ticProd.AdditionalProductItems
            If addProd.Key.ConsumerCategoryId = consumerId AndAlso addProd.Value.AdditionalProductItem.ProductId = addProdId Then Return True
        Next

        Return False
    End Function
    ''' <summary>
    ''' Returns whether a package can be imported. The first checks need a category, items, no
    ''' additional-only flag and no mandatory additional products. With FirstLevelCheck False, it
    ''' also checks the package's items and every catalogue product that might use the package as an
    ''' additional product.
    ''' </summary>
    Private Function CheckPackage(ContCat As ContractorCatalogue, cat As InventoryService.Catalog, prod As InventoryService.PackageProduct, FirstLevelCheck As Boolean) As Boolean

        If (cat Is Nothing) Then Return False
        If (prod Is Nothing) Then Return False
        If (String.IsNullOrEmpty(prod.ProductCategoryId)) Then
            GGlobal.Trace.Print(GBasicCS.TraceLevel.Warn, "Package" & " [" & GetLocText(prod.Name) & "] " & "has no product category")
            Return False
        End If
        If (prod.IsAdditionalProductOnly) Then
            GGlobal.Trace.Print(GBasicCS.TraceLevel.Warn, "Package" & " [" & GetLocText(prod.Name) & "] " & "Is additional product only")
            Return False
        End If
        If (prod.PackageItems Is Nothing OrElse prod.PackageItems.Length = 0) Then
            GGlobal.Trace.Print(GBasicCS.TraceLevel.Warn, "Package" & " [" & GetLocText(prod.Name) & "] " & "has no items")
            Return False
        End If

        ' Only Mandatory additional products reject the package; other usage types are allowed.
        If Not (prod.AdditionalProductItems Is Nothing) AndAlso prod.AdditionalProductItems.Length > 0 Then
            For Each addProd In prod.AdditionalProductItems
                If addProd.Value.AdditionalProductItem.UsageType = InventoryService.AdditionalProductUsageEnum.Mandatory Then

                    GGlobal.Trace.Print(GBasicCS.TraceLevel.Warn, "Package" & " [" & GetLocText(prod.Name) & "] " & "has additional products")
                    Return False
                End If
            Next
        End If

        ' A first-level check stops here, before deposits is filled or any item is inspected.
        If (FirstLevelCheck) Then
            Return True
        End If

        ' deposits is filled only while it is Nothing, with the distinct non-empty ticket codes of
        ' the company's supports. Later calls reuse it, so supports added afterwards are not seen.
        If (deposits Is Nothing) Then
            deposits = New List(Of String)
            Dim d_Support As New GSupport
            Dim cont As Boolean = GGlobal.MyGdata.GD.FindFirstSupport(GGlobal.GDTAI.Company.Code, d_Support)
            While cont
                If (Not String.IsNullOrEmpty(d_Support.Ticket_Code.Value)) AndAlso (Not deposits.Contains(d_Support.Ticket_Code.Value)) Then deposits.Add(d_Support.Ticket_Code.Value)
                cont = GGlobal.MyGdata.GD.FindNextSupport(d_Support)
            End While
        End If

        ' A nested package rejects the whole package. An item that GetProduct does not resolve
        ' fails both TypeOf tests and passes.
        For Each pkItm In prod.PackageItems
            Dim ITem As InventoryService.Product = GetProduct(cat, pkItm.ProductId)
            If (TypeOf ITem Is InventoryService.PackageProduct) Then
                GGlobal.Trace.Print(GBasicCS.TraceLevel.Warn, "Package item" & " [" & GetLocText(ITem.Name) & "] " & "Is a package")
                Return False
            End If
            If (TypeOf ITem Is InventoryService.MerchandizeProduct) Then

                Dim item2 As InventoryService.MerchandizeProduct = CType(ITem, InventoryService.MerchandizeProduct)
                If Not (item2.AdditionalProductItems Is Nothing) AndAlso item2.AdditionalProductItems.Length > 0 Then
                    For Each addProd In item2.AdditionalProductItems
                        ' A mandatory additional product is accepted only if it maps to a ticket
                        ' whose code is in deposits. For example, if GetG7Product returns ticket
                        ' T1 and some support has ticket code T1, the item passes.
                        If addProd.Value.AdditionalProductItem.UsageType = InventoryService.AdditionalProductUsageEnum.Mandatory Then
                            Dim addpr As InventoryService.Product = GetProduct(cat, addProd.Value.AdditionalProductItem.ProductId)
                            Dim gT As GTicket = GetG7Product(ContCat, addpr, addProd.Key.ConsumerCategoryId, Nothing)
                            If gT Is Nothing OrElse Not (deposits.Contains(gT.Code.Value)) Then
                                GGlobal.Trace.Print(GBasicCS.TraceLevel.Warn, "Package item" & " [" & GetLocText(ITem.Name) & "] " & "has mandatory additional products")
                                Return False
                            End If
                        End If
                    Next
                End If
            End If
        Next
        ' A package that is listed as an additional product of any merchandise product in the
        ' catalogue is rejected.
        For Each prd In cat.Products
            If TypeOf (prd) Is InventoryService.MerchandizeProduct Then
                Dim ms As InventoryService.MerchandizeProduct = CType(prd, InventoryService.MerchandizeProduct)

                If Not (ms.AdditionalProductItems Is Nothing) AndAlso ms.AdditionalProductItems.Length > 0 Then
                    For Each addProd In ms.AdditionalProductItems
                        If (addProd.Value.AdditionalProductItem.ProductId = prod.Id) Then
                            GGlobal.Trace.Print(GBasicCS.TraceLevel.Warn, "Package" & " [" & GetLocText(prod.Name) & "] " & "Is additional product of product" & " " & GetLocText(prd.Name))
                            Return False
                        End If
                    Next
                End If
            End If
        Next
        Return True
    End Function

#End Region

End Class
