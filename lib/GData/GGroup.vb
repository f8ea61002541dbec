''' <summary>
''' A group of tickets of one kind (GroupType_Code, see GD.GetGroupTypeCode): accounting group,
''' ticket type, product family, price category, ... Its tickets are GroupTicket rows.
''' </summary>
Public Class GGroup
    Inherits GDataObject

    Public Code As New GBString
    Public CompanyCode As New GBString
    Public GroupType_Code As New GBString
    Public Label As New GBString
    Public ExternalRef As New GBString

    Public Sub New()
        MyBase.New("TGroup", "CompanyCode,GroupType_Code,Code")
    End Sub

    Public Shared Function FindByExternalRef(ByVal Ref As GBString) As GGenericCollection(Of GGroup)
        Return ByExternalRef(Of GGroup)(Ref)
    End Function

    ''' <summary>Items (code, label) of the company's groups of one kind.</summary>
    Public Shared Function MakeItemListWithoutCode(ByVal Company As GCompany, ByVal GroupType As GDeclaration.EGroupTypeCode, ByVal WithEmpty As Boolean) As GItemList
        Return ItemList(Of GGroup)(WithEmpty, "Label", "CompanyCode=? AND GroupType_Code=?", Company.Code.Value, GD.GetGroupTypeCode(GroupType).Value)
    End Function

    ''' <summary>Puts a ticket (any object with CompanyCode, Code and MinUnit) in the group: a GroupTicket row.</summary>
    Public Function LinkTicket(ByVal Ticket As Object, Optional ByVal ShowError As Boolean = True) As Boolean
        UnLinkTicket(Ticket)
        Return GDB.Execute("INSERT INTO GroupTicket (CompanyCode,Group_Type,Group_Code,Ticket_Code,Ticket_MinUnit) VALUES (?,?,?,?,?)",
                           CompanyCode.Value, GroupType_Code.Value, Code.Value, CStr(Ticket.Code.Value), CInt(Ticket.MinUnit)) = 1
    End Function

    Public Function UnLinkTicket(ByVal Ticket As Object, Optional ByVal ShowError As Boolean = True) As Boolean
        Return GDB.Execute("DELETE FROM GroupTicket WHERE CompanyCode=? AND Group_Type=? AND Group_Code=? AND Ticket_Code=? AND Ticket_MinUnit=?",
                           CompanyCode.Value, GroupType_Code.Value, Code.Value, CStr(Ticket.Code.Value), CInt(Ticket.MinUnit)) >= 0
    End Function

    ''' <summary>True when the ticket is in the group.</summary>
    Public Function FindLinkTicket(ByVal Ticket As GTicket) As Boolean
        Return CInt(GDB.Scalar("SELECT COUNT(*) FROM GroupTicket WHERE CompanyCode=? AND Group_Type=? AND Group_Code=? AND Ticket_Code=? AND Ticket_MinUnit=?",
                               CompanyCode.Value, GroupType_Code.Value, Code.Value, Ticket.Code.Value, CInt(Ticket.MinUnit))) > 0
    End Function
End Class
