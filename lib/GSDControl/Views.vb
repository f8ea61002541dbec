''' <summary>
''' The answer of an access-control call: done or not, and why.
''' </summary>
Public Class ValidationView
    Public ReadOnly Property Value As Boolean
    Public ReadOnly Property ErrorMessage As String

    Public Sub New(ByVal value As Boolean, ByVal errorMessage As String)
        Me.Value = value
        Me.ErrorMessage = errorMessage
    End Sub
End Class

''' <summary>
''' The id of a data carrier: &lt;kind&gt;-&lt;serial number&gt;, 01 for a key card's chip and
''' 12 for a barcode.
''' </summary>
Public Class DataCarrierIdView
    Public Const KeycardKind As String = "01"
    Public Const BarcodeKind As String = "12"
    Private ReadOnly mId As String

    Public Sub New(ByVal dataCarrierId As String)
        mId = If(dataCarrierId.Contains("-"), dataCarrierId, KeycardKind & "-" & dataCarrierId)
    End Sub

    Public Sub New(ByVal dataCarrier As GKDLibCS.RFDataCarrier)
        mId = KeycardKind & "-" & dataCarrier.Descriptor.SerialNumber
    End Sub

    Public ReadOnly Property SerialNumber As String
        Get
            Return mId.Substring(mId.IndexOf("-"c) + 1)
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return mId
    End Function
End Class

''' <summary>
''' The permissions of a data carrier, and whether they could be had.
''' </summary>
Public Class PermissionResponseView
    Public ReadOnly Property RequestStatus As ValidationView
    Public ReadOnly Property Permissions As List(Of PermissionView)

    Public Sub New(ByVal requestStatus As ValidationView, ByVal permissions As List(Of PermissionView))
        Me.RequestStatus = requestStatus
        Me.Permissions = permissions
    End Sub
End Class

''' <summary>
''' What the pay-later account of a permission needs: the ticket that reloads it, its price and
''' the units it gives.
''' </summary>
Public Class PaylaterView
    Public Property TicketCodeUsage As GBasic.GTicketCodeUsage
    Public Property Amount As Decimal
    Public Property PermissionNumberOfUnits As Integer
End Class

''' <summary>
''' A product (ticket of a price group, at a usage) as the access control is asked about it.
''' </summary>
Public Class GProductFilter
    Public Property PriceGroup As GData.GPriceGroup
    Public Property Ticket As GData.GTicket
    Public Property TicketUsage As Short
End Class

''' <summary>
''' A product as the access control knows it: its ticket key (code and usage) and how long it
''' lasts (in the units of its validity).
''' </summary>
Public Class GProductView
    Public Property Code As String = ""
    Public Property Duration As Integer
End Class

''' <summary>
''' Ticket, consumer type and validity of a ski product as the access control describes them:
''' SDInternalRef is the access control's own reference of each.
''' </summary>
Public Class GACSkiTicket
    Public Property Code As String = ""
    Public Property SDInternalRef As String = ""
End Class

Public Class GACSkiCustomerType
    Public Property Code As String = ""
    Public Property SDInternalRef As String = ""
End Class

Public Class GACSkiValidity
    Public Property Duration As Integer
    Public Property SDInternalRef As String = ""
End Class

''' <summary>
''' The access control's data of a ticket at a usage (GGSDControl.FindControlDataFromG7).
''' </summary>
Public Class GFindControlDataSki370Answer
    Public Property ACSkiTicket As GACSkiTicket
    Public Property ACSkiCustomerType As GACSkiCustomerType
    Public Property ACSkiValidity As GACSkiValidity
End Class
