' Holds the sale state of one ticket entry: the product ticket and price category it was built
' from, its usage count, price, tax rate, print support and an optional linked caution. Entries
' form a tree, because each constructor adds the new entry to its parent's child list. After
' construction, callers set the Friend price and support fields and may call InitCaution and
' InitTaxRate. The read-only properties then return those values, with zero or None defaults when
' no caution or print support is present. Subclasses supply the price group and validity start
' date that PriceGroupTicketId uses.
Imports GData.GDeclaration
Imports GBasic

Public MustInherit Class GBaseTicketInfo
    Friend ReadOnly Property _Parent As GBaseTicketInfo
    ''' <summary>
    ''' Grows as child entries are constructed with this entry as their parent.
    ''' </summary>
    Friend _Children As List(Of GBaseTicketInfo)

    Friend ReadOnly Property _Ticket As GData.GTicket
    Friend ReadOnly Property _bCustomerPay As Boolean
    Friend _priceCategory As GPriceCategory
    Friend _Usage As Int16
    Friend _UnitPrice As Decimal                    'Prix du ticket(en devises systeme)
    Friend _TaxRate As Double                       'taux de TVA du ticket (en %)
    Friend _SSupport As GData.GPrintSupport         'Support d'impression du ticket, 0 (None)=pas d'impression	(3M)
    Friend _CodeMIPhoto As String                   'Code de l'image miniature associée au ticket.
    Friend _PhotoMandatory As Boolean               'Indique la présence obligatoire lors de l'achat	(LT0)
    Friend _Deposit As Boolean                      ' est ce que le ticket est un ticket non remisé ? idemmagnetic
    Friend _OrderItem As GACDTA.GOrderItem                   'élément de commande
    Friend _Caution As GLinkTicketInfo              'Caution associée au ticket
    Friend _DtaPrice As GACDTA.SalesService.Price   'prix DTA du produit vendu

    Public Sub New(pricecategory As GPriceCategory, ticket As GData.GTicket, parent As GBaseTicketInfo)
        ' VB names the hidden storage of an auto-property with a leading underscore, so __Parent
        ' is the field behind _Parent. A ReadOnly auto-property can only be set this way, inside
        ' the constructor.
        __Parent = parent
        _Children = New List(Of GBaseTicketInfo)
        ' A root entry, built with no parent, is not added to any list.
        If parent IsNot Nothing Then
            _Parent._Children.Add(Me)
        End If

        _priceCategory = pricecategory
        __Ticket = ticket
        ' Usage starts at the ticket's minimum unit. For example, MinUnit 1 gives Usage 1, and
        ' TicketId then appends 1 to the code.
        _Usage = ticket.MinUnit

        ' Outside the magnetic context _bCustomerPay keeps its default False. TicketCode and
        ' MinUnit read _Ticket, so this step must come after __Ticket is assigned.
        If pricecategory.Context = GDeclaration.EContext.EContextMagn Then
            __bCustomerPay = Not GGlobal.MagCard.IsCashTicket(TicketCode, MinUnit)
        End If
    End Sub

    Friend MustOverride ReadOnly Property _PriceGroup As GData.GPriceGroup
    Friend MustOverride ReadOnly Property _ValidityStartDate As GBasic.GBDate

    Friend ReadOnly Property TicketId As String
        Get
            ' Code and usage are joined without a separator. For example, code ABC, usage 2 and
            ' label Adult give <ABC2 'Adult'>.
            Return "<" & _Ticket.Code.Value & _Usage.ToString & " '" & _Ticket.Label.Value & "'>"
        End Get
    End Property

    Friend ReadOnly Property PriceGroupTicketId As String
        Get
            ' Gives the TicketId text, prefixed with the subclass's price group code and label.
            Return "<" & _PriceGroup.Code.Value & " '" & _PriceGroup.Label.Value & "'> <" & _Ticket.Code.Value & _Usage.ToString & " '" & _Ticket.Label.Value & "'>"
        End Get
    End Property

    Public ReadOnly Property Context As EContext
        Get
            Return _priceCategory.Context
        End Get
    End Property
    Public ReadOnly Property TicketCode As String
        Get
            Return _Ticket.Code.Value
        End Get
    End Property
    Public ReadOnly Property TicketCompanyCode As String
        Get
            Return _Ticket.CompanyCode.Value
        End Get
    End Property
    Public ReadOnly Property MinUnit As Short
        Get
            Return _Ticket.MinUnit
        End Get
    End Property
    Public ReadOnly Property Usage As Short
        Get
            Return _Usage
        End Get
    End Property
    Public ReadOnly Property Label As String
        Get
            Return _Ticket.Label.Value
        End Get
    End Property

    Public ReadOnly Property UnitPrice As Decimal
        Get
            Return _UnitPrice
        End Get
    End Property

    Public ReadOnly Property ProductCategoryCode As String
        Get
            Return _Ticket.ProductType_Code.Value
        End Get
    End Property

    Public ReadOnly Property ConsumerCategoryCode As String
        Get
            Return _Ticket.CustomerType_Code.Value
        End Get
    End Property

    Public ReadOnly Property ValidityCategoryCode As String
        Get
            Return _Ticket.Unit_Code.Value
        End Get
    End Property


    Friend ReadOnly Property Deposit As Boolean
        Get
            Return _Deposit
        End Get
    End Property

    Public ReadOnly Property PaperSource As GDeclaration.EAutPaperSource
        Get
            ' When there is no print support, the result is EPSNone rather than an error.
            If _SSupport IsNot Nothing Then
                Return _SSupport.PrinterSource.Value
            Else
                Return EAutPaperSource.EPSNone
            End If
        End Get
    End Property

    Public ReadOnly Property bCustomerPay As Boolean
        Get
            Return _bCustomerPay
        End Get
    End Property

    Public ReadOnly Property bWithCaution As Boolean
        Get
            Return _Caution IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property bCautionCustomerPay As Boolean
        Get
            ' AndAlso stops before reading _Caution when it is absent, so an entry with no caution
            ' reads as False.
            Return (_Caution IsNot Nothing) AndAlso _Caution.bCustomerPay
        End Get
    End Property

    Public ReadOnly Property CautionPrice As Decimal
        Get
            If _Caution IsNot Nothing Then
                Return _Caution.UnitPrice
            Else
                Return 0
            End If
        End Get
    End Property

    Public Sub InitCaution()
        ' _SSupport must already be set, because its support code is read without a check. When
        ' the price category has no caution for that support, _Caution keeps its previous value.
        Dim Caution As GData.GTicket = _priceCategory.GetCaution(_SSupport.Support.Code.Value)
        If Caution IsNot Nothing Then
            _Caution = New GLinkTicketInfo(Me, Caution)
            _Caution._LinkQuantity = 1
        End If
    End Sub

    Public Sub InitTaxRate()
        Dim rate As GBDouble = New GBDouble

        ' Looks up the rate in force today for the ticket's tax company and tax code. If no rate
        ' is found, _TaxRate keeps its previous value, which is zero for a new entry.
        If GD.FindTaxRate(_Ticket.Tax_CompanyCode, _Ticket.TaxCode, New GBDate(Date.Now), rate) Then
            _TaxRate = rate.Value
        End If
    End Sub
End Class
