' Models one sale operation as a tree: a main operation for the sold product, with linked
' operations beneath it for additional products. Each node wraps its ticket info and its own
' GSale.GSOperation record. Building a node adds it to its parent's child list, and when the
' ticket info carries a caution, the constructor at once builds a GSaleOpeLink child for it. Most
' read-only properties read through to the ticket info, and the caution ones fall back to 0 or ""
' when there is no caution. Printed-ticket counts are settled by the subclasses from
' SOpe.NumberOfPrinted, where a link can take its count from its parent.
#Region "Imports"

Imports Microsoft.VisualBasic
Imports System
Imports GKDLibCS

Imports GGCLient
Imports GDTAImport
Imports GBasicCS

Imports GClub
Imports GBCard
Imports GTransmission
Imports GDrvPReader.GDrvPRTmrDeclaration

Imports System.Collections.Generic

#End Region

''' <summary>
''' Base of every sale operation node; subclasses decide printability, selected quantity and
''' printed-ticket count.
''' </summary>
Public MustInherit Class GSaleOpe
    ''' <summary>
    ''' Nothing for a main operation, and the owning operation for a linked one.
    ''' </summary>
    Friend _Parent As GSaleOpe
    ''' <summary>
    ''' Filled only by the constructors of child operations, never emptied here.
    ''' </summary>
    Friend _Children As List(Of GSaleOpe)
    ''' <summary>
    ''' Source of most product data; the properties below read it live on each call.
    ''' </summary>
    Friend _TI As GBaseTicketInfo

    Friend QtyAsked As Short
    Friend SOpe As GSale.GSOperation

    Friend PhotoFilename As String

    ''' <summary>
    ''' Nothing until set; the public UPIDs and UTIDs properties return copies rather than these
    ''' arrays.
    ''' </summary>
    Friend _UPIDs() As String
    Friend _UTIDs() As String
    Friend _PSRNMs() As String

    Friend _bCustomerPay As Boolean

    Friend Sub New(ByVal bti As GBaseTicketInfo, ByVal parent As GSaleOpe)
        _TI = bti
        _Parent = parent
        _Children = New List(Of GSaleOpe)
        ' The child registers itself, so parents need no separate add step and the tree is
        ' complete once the constructors return.
        If parent IsNot Nothing Then
            _Parent._Children.Add(Me)
        End If
        ' Each node gets its own operation record, so parent and children keep separate quantities
        ' and print counts.
        SOpe = New GSale.GSOperation
        If bti._Caution IsNot Nothing Then
            ' The local is not used afterwards; the link stays reachable because its constructor
            ' adds it to this operation's _Children.
            Dim opeLink As New GSaleOpeLink(bti._Caution, Me)
        End If
    End Sub

    Friend ReadOnly Property Ticket() As GData.GTicket
        Get
            Ticket = _TI._Ticket
        End Get
    End Property
    Friend ReadOnly Property CodeMIPhoto() As String
        Get
            CodeMIPhoto = _TI._CodeMIPhoto
        End Get
    End Property

    Friend ReadOnly Property SSupport() As GData.GPrintSupport
        Get
            SSupport = _TI._SSupport
        End Get
    End Property

    Friend ReadOnly Property _OrderItem() As GACDTA.GOrderItem
        Get
            _OrderItem = _TI._OrderItem
        End Get
    End Property


    Friend ReadOnly Property _Caution() As GLinkTicketInfo
        Get
            _Caution = _TI._Caution
        End Get
    End Property


    Friend ReadOnly Property IsPaper() As Boolean
        Get
            ' Decided by the known printer source for the ticket's paper source, not by the ticket
            ' itself.
            IsPaper = GDevice.PrinterSource.GetKnownPrinterSource(_TI.PaperSource).IsPaper
        End Get
    End Property


    Public ReadOnly Property UTIDs() As String()
        Get
            If _UTIDs Is Nothing Then
                Return Nothing
            ElseIf GGSDC.CommonConfig.ReadOnlyModeForCoder Then
                Dim retour As New List(Of String)
                For Each UTID As String In _UTIDs
                    retour.Add(New GSDControl.DataCarrierIdView(UTID).SerialNumber)
                Next
                Return retour.ToArray
            Else
                ' A shallow clone, so callers cannot replace entries in the stored array.
                Return CType(_UTIDs.Clone, String())
            End If
        End Get
    End Property
    ''' <summary>
    ''' Returned as a copy; null when unset.
    ''' </summary>
    Public ReadOnly Property UPIDs() As String()
        Get
            If _UPIDs Is Nothing Then
                Return Nothing
            Else
                Return CType(_UPIDs.Clone, String())
            End If
        End Get
    End Property
    Public ReadOnly Property ProductLabel() As String
        Get
            ProductLabel = _TI.Label
        End Get
    End Property
    Public ReadOnly Property ProductCode() As String
        Get
            ProductCode = _TI.TicketCode
        End Get
    End Property
    Public ReadOnly Property ProductUsage() As Short
        Get
            ProductUsage = _TI.Usage
        End Get
    End Property
    Public ReadOnly Property TaxFiscalId() As String
        Get
            TaxFiscalId = GGlobal.GetTaxFiscalId(Ticket)
        End Get
    End Property
    ''' <summary>
    ''' Consecutive numbers starting at either the control or the first ticket number, one per
    ''' printed ticket. Example: start 1200 and 3 printed give {1200, 1201, 1202}; 0 printed gives
    ''' an empty array.
    ''' </summary>
    Public ReadOnly Property TicketNumbers() As Integer()
        Get
            Dim ticketNumber As Integer
            If GD.GDConfig.UseControlTicketNumber.Value Then
                ticketNumber = SOpe.NumControlTicket
            Else
                ticketNumber = SOpe.NumFirstTicket
            End If
            ' NumberOfPrintedTickets is the subclass override, so a link's count may depend on its
            ' parent's.
            Dim retour(NumberOfPrintedTickets - 1) As Integer
            For index As Integer = 0 To retour.Length - 1
                retour(index) = ticketNumber + index
            Next
            Return retour
        End Get
    End Property
    Public ReadOnly Property TaxRate() As Decimal
        Get
            ' A DTA price takes precedence over _TaxRate even when it has no tax details, in which
            ' case the result is 0.
            If _TI._DtaPrice IsNot Nothing Then
                If _TI._DtaPrice.TaxDetails IsNot Nothing AndAlso _TI._DtaPrice.TaxDetails.Length > 0 Then
                    ' Only the first tax detail counts, scaled to a percentage: a TaxValue of 0.2
                    ' gives 20.
                    Return _TI._DtaPrice.TaxDetails(0).TaxValue * 100
                Else
                    Return 0
                End If
            Else
                Return CType(_TI._TaxRate, Decimal)
            End If
        End Get
    End Property

    Public ReadOnly Property bCustomerPay As Boolean
        Get
            Return Me._bCustomerPay
        End Get
    End Property
    Public ReadOnly Property ProductUnitPrice() As Decimal
        Get
            Return Me._TI.UnitPrice
        End Get
    End Property
    Public ReadOnly Property StartValidityDate() As Date
        Get
            Return Me._TI._ValidityStartDate.Value
        End Get
    End Property
    Public ReadOnly Property Client() As GClientInfo
        Get
            If _OrderItem IsNot Nothing AndAlso _OrderItem.Client IsNot Nothing Then
                ' A new wrapper is built on each read, so two reads give two distinct objects.
                Return New GClientInfo(_OrderItem.Client)
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property bWithCaution() As Boolean
        Get
            Return _Caution IsNot Nothing
        End Get
    End Property
    Public ReadOnly Property bCautionCustomerPay() As Boolean
        Get
            If _Caution IsNot Nothing Then
                Return _Caution.bCustomerPay
            Else
                Return False
            End If
        End Get
    End Property
    Public ReadOnly Property CautionTaxRate() As Decimal
        Get
            If _Caution IsNot Nothing Then
                Return CType(_Caution._TaxRate, Decimal)
            Else
                Return 0
            End If
        End Get
    End Property
    Public ReadOnly Property CautionPrice() As Decimal
        Get
            If _Caution IsNot Nothing Then
                Return _Caution.UnitPrice
            Else
                Return 0
            End If
        End Get
    End Property
    Public ReadOnly Property CautionTaxFiscalId() As String
        Get
            If _Caution IsNot Nothing Then
                Return GGlobal.GetTaxFiscalId(_Caution._Ticket)
            Else
                Return ""
            End If
        End Get
    End Property
    Public ReadOnly Property CautionCode() As String
        Get
            If _Caution IsNot Nothing Then
                Return _Caution.TicketCode
            Else
                Return ""
            End If
        End Get
    End Property
    Public ReadOnly Property CautionUsage() As Short
        Get
            If _Caution IsNot Nothing Then
                ' Takes the caution's MinUnit, not its Usage as ProductUsage does.
                Return _Caution.MinUnit
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property CautionLabel() As String
        Get
            If _Caution IsNot Nothing Then
                Return _Caution.Label
            Else
                Return ""
            End If
        End Get
    End Property
    Public MustOverride ReadOnly Property IsPrintable() As Boolean
    Public MustOverride ReadOnly Property SelectedQuantity() As Integer
    Public MustOverride ReadOnly Property NumberOfPrintedTickets() As Integer
End Class

''' <summary>
''' Operation for an additional or caution product attached to a main operation.
''' </summary>
Public Class GSaleOpeLink
    Inherits GSaleOpe

    Dim _LinkTicket As GLinkTicketInfo

    Friend Sub New(ByVal linkTicket As GLinkTicketInfo, ByVal mainOpe As GSaleOpe)
        ' The base constructor adds this link to mainOpe's children, and to its own children a
        ' further link if the link ticket has a caution.
        MyBase.New(linkTicket, mainOpe)
        _LinkTicket = linkTicket
    End Sub

    Public ReadOnly Property AdditionalProduct() As GLinkTicketInfo
        Get
            Return _LinkTicket
        End Get
    End Property
    Public ReadOnly Property LinkQuantity() As Short
        Get
            Return AdditionalProduct.LinkQuantity
        End Get
    End Property
    Public Overrides ReadOnly Property IsPrintable() As Boolean
        Get
            Return AdditionalProduct._bPrintApart
        End Get
    End Property
    Public Overrides ReadOnly Property NumberOfPrintedTickets() As Integer
        Get
            ' -2 asks for a derived count instead of the recorded one.
            If SOpe.NumberOfPrinted = -2 Then
                ' Si MIAP, prendre le nombre de produits principaux selectionnés
                ' a multiplier par le nombre de produits lié
                Dim NumberOfPrinted As Integer = Me._Parent.NumberOfPrintedTickets * SOpe.LinkQuantity
                If NumberOfPrinted > Me.QtyAsked Then NumberOfPrinted = Me.QtyAsked ' Pas plus que ce qui avait été selectionné
                Return NumberOfPrinted
            Else
                ' Otherwise the record's own real printed count is used as is.
                Return SOpe.RealNumberOfPrinted
            End If
        End Get
    End Property
    Public Overrides ReadOnly Property SelectedQuantity() As Integer
        Get
            Return Me.QtyAsked
        End Get
    End Property
End Class

''' <summary>
''' Root operation for a sale; it has no parent, and its caution link is built during construction.
''' </summary>
Public Class GSaleOpeMain
    Inherits GSaleOpe

    Dim _saleInfo As GSaleInfo
    Private ReadOnly Property _TicketInfo() As GTicketInfo
        Get
            Return _saleInfo.ITick
        End Get
    End Property
    Friend Sub New(ByVal saleinfo As GSaleInfo)
        ' Passes Nothing as parent, so this node is not added to any child list.
        MyBase.New(saleinfo.ITick, Nothing)
        _saleInfo = saleinfo
    End Sub

    Public ReadOnly Property StatusAdditionalProducts() As GSaleOpeLink()
        Get
            ' Read from the sale info's LinkOpes, not from _Children, so the two can differ.
            Return _saleInfo.LinkOpes.ToArray
        End Get
    End Property
    Public ReadOnly Property Product() As GTicketInfo
        Get
            Return Me._TicketInfo
        End Get
    End Property

    Public Overrides ReadOnly Property IsPrintable() As Boolean
        Get
            Return _TicketInfo.IsPrintable
        End Get
    End Property

    Public ReadOnly Property HasPrintableAdditionalProducts() As Boolean
        Get
            Return _TicketInfo.HasPrintableAdditionalProducts
        End Get
    End Property

    Public Overrides ReadOnly Property NumberOfPrintedTickets() As Integer
        Get
            Select Case SOpe.NumberOfPrinted
                ' For -2 a main operation reports its full quantity, which its links then multiply
                ' by their link quantity.
                Case -2
                    Return SOpe.Quantity
                Case Else
                    Return SOpe.RealNumberOfPrinted
            End Select
        End Get
    End Property
    Public Overrides ReadOnly Property SelectedQuantity() As Integer
        Get
            Return Me.QtyAsked
        End Get
    End Property
End Class
