''' <summary>
''' A ticket (product) of a company, sold for MinUnit to MaxUnit units. Sold in a price group, its
''' settings are those of its ParamTicket row there (the "InPG" members).
''' </summary>
Public Class GTicket
    Inherits GTicketSettings

    Public Code As New GBString
    Public CompanyCode As New GBString
    Public MinUnit As Short
    Public MaxUnit As Short
    Public SortOrder As Integer
    Public TType As GDeclaration.ETicketType
    Public UsedForStock As New GBBoolean

    Public Sub New()
        MyBase.New("Ticket", "CompanyCode,Code,MinUnit")
    End Sub

    Private mPriceGroupCode As String = ""

    ''' <summary>
    ''' Takes the settings of the ticket's ParamTicket row in a price group (the ticket as sold
    ''' there); False when the ticket is not in the group.
    ''' </summary>
    Friend Function ApplyPriceGroup(ByVal PGCompany As String, ByVal PGCode As String) As Boolean
        Dim Rows As DataTable = GDB.Rows("SELECT * FROM ParamTicket WHERE PriceGroup_CompanyCode=? AND PriceGroup_Code=? AND Ticket_CompanyCode=? AND Ticket_Code=? AND Ticket_MinUnit=?",
                                         PGCompany, PGCode, CompanyCode.Value, Code.Value, CInt(MinUnit))
        If Rows Is Nothing Then Return False
        If Rows.Rows.Count = 0 Then
            GD.SetError("GTicket", "ApplyPriceGroup", "Ticket " & Code.Value & " is not in price group " & PGCode)
            Return False
        End If
        LoadRow(Rows.Rows(0), "CompanyCode")
        mPriceGroupCode = PGCode
        Return True
    End Function

    ''' <summary>True when the ticket was found in the reserved price group (GD.ReservedPriceGroup).</summary>
    Public ReadOnly Property IsReservedPriceGroup() As Boolean
        Get
            Return mPriceGroupCode <> "" AndAlso mPriceGroupCode = GD.ReservedPriceGroup.Value
        End Get
    End Property

    Public Shared Function FindByExternalRef(ByVal Ref As GBString) As GGenericCollection(Of GTicket)
        Return ByExternalRef(Of GTicket)(Ref)
    End Function

    Public Shared Function MakeItemListWithoutCode(ByVal Company As GCompany, ByVal WithEmpty As Boolean) As GItemList
        Return ItemList(Of GTicket)(WithEmpty, "Label", "CompanyCode=?", Company.Code.Value)
    End Function

    ''' <summary>The ticket's label in a language, else its own label.</summary>
    Public Shared Function FindBestLabel(ByVal Ticket As GTicket, ByVal Language As GDeclaration.EListLanguage) As GLabelView
        Return New GLabelView(Ticket.BestLabel(Language), Language)
    End Function
End Class
