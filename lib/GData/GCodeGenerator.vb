''' <summary>
''' New codes for the data objects that a program creates: the next number (five digits, "00001";
''' "00000" for the first cash desk model, the DTA automat's) after the highest numeric code of the
''' company's objects of that kind and the codes already handed out for them (a program may take
''' several codes before it stores the objects); False (GD.Error) when the table can't be read.
''' </summary>
Public Class GCodeGenerator
    Private Shared ReadOnly mHandedOut As New Dictionary(Of String, Long)

    Private Shared Function NextCode(ByVal Table As String, ByVal Where As String, ByRef Code As String, ByVal ParamArray Args() As Object) As Boolean
        Return NextCodeFrom(1, Table, Where, Code, Args)
    End Function

    Private Shared Function NextCodeFrom(ByVal First As Long, ByVal Table As String, ByVal Where As String, ByRef Code As String, ByVal ParamArray Args() As Object) As Boolean
        Dim Rows As DataTable = GDB.Rows("SELECT Code FROM " & Table & " WHERE " & Where, Args)
        If Rows Is Nothing Then Return False
        Dim Highest As Long = First - 1, Number As Long
        For Each Row As DataRow In Rows.Rows
            If Not IsDBNull(Row(0)) AndAlso Long.TryParse(CStr(Row(0)).Trim(), Globalization.NumberStyles.None, Nothing, Number) Then Highest = Math.Max(Highest, Number)
        Next
        Dim Kind As String = Table & "|" & String.Join("|", Args)
        Dim Last As Long
        If mHandedOut.TryGetValue(Kind, Last) Then Highest = Math.Max(Highest, Last)
        mHandedOut(Kind) = Highest + 1
        Code = (Highest + 1).ToString("00000")
        Return True
    End Function

    Public Shared Function GetNextCalendarCode(ByVal Company As GCompany, ByRef Code As String) As Boolean
        Return NextCode("Calendar", "CompanyCode=?", Code, Company.Code.Value)
    End Function

    Public Shared Function GetNextCashDeskModelCode(ByVal Company As GCompany, ByRef Code As String) As Boolean
        Return NextCodeFrom(0, "CashDeskModel", "CompanyCode=?", Code, Company.Code.Value)
    End Function

    Public Shared Function GetNextCurrencyCode(ByVal Company As GCompany, ByRef Code As String) As Boolean
        Return NextCode("TCurrency", "CompanyCode=?", Code, Company.Code.Value)
    End Function

    Public Shared Function GetNextCustomerTypeCode(ByVal Company As GCompany, ByRef Code As String) As Boolean
        Return NextCode("CustomerType", "CompanyCode=?", Code, Company.Code.Value)
    End Function

    ''' <summary>The next code among the company's groups of one kind.</summary>
    Public Shared Function GetNextGroupCode(ByVal Company As GCompany, ByVal GroupType As GDeclaration.EGroupTypeCode, ByRef Code As String) As Boolean
        Return NextCode("TGroup", "CompanyCode=? AND GroupType_Code=?", Code, Company.Code.Value, GD.GetGroupTypeCode(GroupType).Value)
    End Function

    Public Shared Function GetNextInfoListCode(ByVal Company As GCompany, ByRef Code As String) As Boolean
        Return NextCode("InfoList", "CompanyCode=?", Code, Company.Code.Value)
    End Function

    ''' <summary>The next code among the items of one info list.</summary>
    Public Shared Function GetNextInfoListItemCode(ByVal Company As GCompany, ByVal InfoListCode As String, ByRef Code As String) As Boolean
        Return NextCode("InfoListItem", "CompanyCode=? AND InfoList_Code=?", Code, Company.Code.Value, InfoListCode)
    End Function

    Public Shared Function GetNextMoreInfoCode(ByVal Company As GCompany, ByRef Code As String) As Boolean
        Return NextCode("MoreInfo", "CompanyCode=?", Code, Company.Code.Value)
    End Function

    Public Shared Function GetNextPriceGroupCode(ByVal Company As GCompany, ByRef Code As String) As Boolean
        Return NextCode("PriceGroup", "CompanyCode=?", Code, Company.Code.Value)
    End Function

    Public Shared Function GetNextPrintingFormatCode(ByVal Company As GCompany, ByRef Code As String) As Boolean
        Return NextCode("PrintingFormat", "CompanyCode=?", Code, Company.Code.Value)
    End Function

    Public Shared Function GetNextProductTypeCode(ByVal Company As GCompany, ByRef Code As String) As Boolean
        Return NextCode("ProductType", "CompanyCode=?", Code, Company.Code.Value)
    End Function

    Public Shared Function GetNextSupportCode(ByVal Company As GCompany, ByRef Code As String) As Boolean
        Return NextCode("Support", "CompanyCode=?", Code, Company.Code.Value)
    End Function

    Public Shared Function GetNextSupportTypeCode(ByVal Company As GCompany, ByRef Code As String) As Boolean
        Return NextCode("SupportType", "CompanyCode=?", Code, Company.Code.Value)
    End Function

    Public Shared Function GetNextUnitCode(ByVal Company As GCompany, ByRef Code As String) As Boolean
        Return NextCode("Unit", "CompanyCode=?", Code, Company.Code.Value)
    End Function

    Private Shared ReadOnly mTicketCodes As New Dictionary(Of String, String)

    ''' <summary>
    ''' The code of the ticket of a product type, customer type and validity (its unit): the code of
    ''' the company's ticket that has them when there is one (a new import finds its tickets again),
    ''' the code handed out before for them, else a new ticket code.
    ''' </summary>
    Public Shared Function GetTicketCode(ByVal Company As GCompany, ByVal ProductType As GProductType, ByVal CustomerType As GCustomerType, ByVal Validity As GValidity, ByRef Code As String) As Boolean
        Dim Existing As Object = GDB.Scalar("SELECT Code FROM Ticket WHERE CompanyCode=? AND ProductType_Code=? AND CustomerType_Code=? AND Unit_Code=? ORDER BY Code",
                                            Company.Code.Value, ProductType.Code.Value, CustomerType.Code.Value, Validity.Code.Value)
        If Existing IsNot Nothing Then Code = CStr(Existing).Trim() : Return True
        Dim Kind As String = String.Join("|", Company.Code.Value, ProductType.Code.Value, CustomerType.Code.Value, Validity.Code.Value)
        If mTicketCodes.TryGetValue(Kind, Code) Then Return True
        If Not NextCode("Ticket", "CompanyCode=?", Code, Company.Code.Value) Then Return False
        mTicketCodes(Kind) = Code
        Return True
    End Function
End Class
