''' <summary>
''' Describes a ticket attached to a main ticket or to another link. It is built with its parent's
''' price category and takes its price group and validity start date from the parent, so a chain of
''' links resolves both through each parent in turn. Some of its Friend flags are exposed as
''' read-only properties.
''' </summary>
Public Class GLinkTicketInfo : Inherits GBaseTicketInfo
    'Parent  : Ticket principal ou autre Link
    Friend _LinkQuantity As Short
    Friend _bNoPrice As Boolean
    Friend _LinkOptional As Boolean
    Friend _bPrintApart As Boolean
    Friend _FreeLink As Boolean

    Sub New(ByVal parent As GBaseTicketInfo, ByVal ticket As GData.GTicket)
        MyBase.New(parent._priceCategory, ticket, parent)
    End Sub

    Friend Overrides ReadOnly Property _PriceGroup() As GData.GPriceGroup
        Get
            Return _Parent._PriceGroup
        End Get
    End Property
    Friend Overrides ReadOnly Property _ValidityStartDate() As GBasic.GBDate
        Get
            Return _Parent._ValidityStartDate
        End Get
    End Property
    Public Function FindILabel(ByVal lang As GDeclaration.ELanguageAutomat) As String
        ' Delegates to GGlobal.MTicket with this link's own ticket.
        Return GGlobal.MTicket.FindILabel(lang, _Ticket)
    End Function
    Public ReadOnly Property bPrintApart() As Boolean
        Get
            Return _bPrintApart
        End Get
    End Property
    Public ReadOnly Property LinkOptional() As Boolean
        Get
            Return _LinkOptional
        End Get
    End Property
    Public ReadOnly Property LinkQuantity() As Short
        Get
            Return _LinkQuantity
        End Get
    End Property

End Class
