''' <summary>
''' A permission on a data carrier, as the access control gives it: the ticket (code and usage)
''' of the company that issued it, its validity, its use, and what the sale it came from says
''' (price group, B2B customer, pay-later credit; see GACPermission.UpdatePermissionWithRemoteDatabase).
''' </summary>
Public Class PermissionView
    Public Property Id As String = ""
    Public Property SerialNumber As String = ""
    Public Property IssuerControlId As Integer
    Public Property IssuerG7CompanyCode As String = ""
    Public Property DomainNumber As Integer
    Public Property TicketCode As String = ""
    Public Property TicketCodes As String()
    Public Property TicketUsage As Short
    Public Property TicketNumber As Integer
    Public Property Label As String = ""
    Public Property CashDeskCode As String = ""
    Public Property StartValidityDate As Date
    Public Property EndValidityDate As Date
    Public Property LastUse As Date
    Public Property IsDepositTicket As Boolean
    Public Property IsBlocked As Boolean
    Public Property PriceGroupCode As String = ""
    Public Property PriceGroupCompanyCode As String = ""
    Public Property B2BCustomerCode As String = ""
    Public Property B2BCustomerCompanyCode As String = ""
    ''' <summary>
    ''' The units left on the pay-later account of the permission (below 0: owed).
    ''' </summary>
    Public Property RemainingCredit As Integer

    ''' <summary>
    ''' A name and value the sale point shows for the permission.
    ''' </summary>
    Public Structure DisplayProperty
        Public Name As String
        Public Value As String

        Public Sub New(ByVal name As String, ByVal value As String)
            Me.Name = name
            Me.Value = value
        End Sub
    End Structure

    Public Function IsValid(ByVal AtDate As Date) As Boolean
        Return Not IsBlocked AndAlso AtDate >= StartValidityDate AndAlso AtDate <= EndValidityDate
    End Function

    ''' <summary>
    ''' A ticket permission of a company of the system (not a deposit) can be reloaded.
    ''' </summary>
    Public Function IsReloadable() As Boolean
        Return Not IsBlocked AndAlso Not IsDepositTicket AndAlso TicketCode <> "" AndAlso IssuerG7CompanyCode <> ""
    End Function

    Public Function IsAlreadyUsed() As Boolean
        Return LastUse <> Date.MinValue
    End Function

    ''' <summary>
    ''' The permission records its last use (a gate read it).
    ''' </summary>
    Public Function IsCapableLastUse() As Boolean
        Return IsAlreadyUsed()
    End Function

    Public Function IsDeposit() As Boolean
        Return IsDepositTicket
    End Function

    Public Function LastUseDate() As Date
        Return LastUse
    End Function

    ''' <summary>
    ''' A B2B customer bought it, or the sale it came from is not known.
    ''' </summary>
    Public ReadOnly Property IsKnownB2BCustomer As Boolean
        Get
            Return B2BCustomerCode <> "" OrElse PriceGroupCode = ""
        End Get
    End Property

    ''' <summary>
    ''' The pay-later account can be reloaded while the permission is not blocked nor over.
    ''' </summary>
    Public ReadOnly Property IsPaylaterAble As Boolean
        Get
            Return Not IsBlocked AndAlso Now <= EndValidityDate
        End Get
    End Property

    Public Function GetDisplayProperties() As DisplayProperty()
        Dim props As New List(Of DisplayProperty)
        props.Add(New DisplayProperty("Ticket", Label))
        props.Add(New DisplayProperty("Valid from", StartValidityDate.ToString("dd/MM/yyyy HH:mm")))
        props.Add(New DisplayProperty("Valid to", EndValidityDate.ToString("dd/MM/yyyy HH:mm")))
        If SerialNumber <> "" Then props.Add(New DisplayProperty("Serial number", SerialNumber))
        If IsAlreadyUsed() Then props.Add(New DisplayProperty("Last use", LastUse.ToString("dd/MM/yyyy HH:mm")))
        Return props.ToArray()
    End Function

    Private Shared ReadOnly Property GD As GData.GGData
        Get
            Return New GData.GDGlobal().GD
        End Get
    End Property

    ''' <summary>
    ''' The products of the price group that extend this permission's ticket (Code: the ticket's
    ''' key, code and usage): the tickets of the ticket's reload group (ReloadGroupTicket) that the
    ''' group sells, at their first usage; with a filter, only those of the filter group too.
    ''' Empty when the ticket has no reload group.
    ''' </summary>
    Public Function FindReloadTickets(ByVal CompanyCode As String, ByVal CashDeskModelCode As String, ByVal Ticket As GData.GTicket, ByVal PriceGroup As GData.GPriceGroup, ByVal Filter As GData.GGroup) As List(Of GProductView)
        Dim tickets As New List(Of GProductView)
        If Ticket.ReloadGroupTicket_Code.Value = "" Then Return tickets
        Dim rs As GBasic.GMDBResultSet = Nothing
        Dim n As Integer
        If Not GD.ExecuteQueryWithResult("SELECT DISTINCT Ticket_Code, Ticket_MinUnit FROM GroupTicket WHERE CompanyCode = ? AND Group_Code = ? ORDER BY Ticket_Code, Ticket_MinUnit", rs, n,
                Ticket.ReloadGroupTicket_CompanyCode.Value, Ticket.ReloadGroupTicket_Code.Value) Then Return tickets
        While Not rs.EOF
            Dim reload As New GData.GTicket
            If GD.FindTicketInPG(PriceGroup.CompanyCode, PriceGroup.Code, Ticket.ReloadGroupTicket_CompanyCode, New GBasic.GBString(CStr(rs.rdoColumns("Ticket_Code").Value)), CShort(rs.rdoColumns("Ticket_MinUnit").Value), reload) _
                    AndAlso (Filter Is Nothing OrElse Filter.FindLinkTicket(reload)) Then
                tickets.Add(New GProductView With {.Code = reload.Code.Value & reload.MinUnit, .Duration = reload.MinUnit})
            End If
            rs.MoveNext()
        End While
        rs.Close()
        Return tickets
    End Function

    ''' <summary>
    ''' What reloads the pay-later account of the permission: the account ticket of its ticket
    ''' (PaylaterContractOver), its price in the price group today and the units a permission of
    ''' it gives. Nothing when the ticket has no account ticket, or the group does not sell it.
    ''' </summary>
    Public Function FindPaylaterData(ByVal Ticket As GData.GTicket, ByVal PriceGroup As GData.GPriceGroup) As PaylaterView
        If Ticket.PaylaterContractOver_Code.Value = "" Then Return Nothing
        Dim account As New GData.GTicket
        If Not GD.FindTicketWithoutKeyInPG(PriceGroup.CompanyCode, PriceGroup.Code, Ticket.PaylaterContractOver_CompanyCode, Ticket.PaylaterContractOver_Code, 1, account) Then Return Nothing
        Dim price As New GBasic.GBDouble
        If Not PriceGroup.FindPriceWithDate(account, account.MinUnit, GD.MainCurrency.Code, New GBasic.GBDate(Now), price, True) Then Return Nothing
        Return New PaylaterView With {.TicketCodeUsage = New GBasic.GTicketCodeUsage(account.CompanyCode.Value, account.Code.Value, account.MinUnit),
            .Amount = CDec(price.Value), .PermissionNumberOfUnits = account.PermissionNumberOfUnits.Value}
    End Function

    ''' <summary>
    ''' The ticket to encode rewrites this permission (extension, pay-later reload) instead of
    ''' adding one.
    ''' </summary>
    Public Sub UpdateRTicket(ByVal RTicket As GDevice.GRTicketCode)
        RTicket.PermissionUPID = Id
        RTicket.PermissionSerialNumber = SerialNumber
    End Sub
End Class
