''' <summary>
''' New codes for the data objects that a program creates: the next number (five digits, "00001")
''' after the highest numeric code of the company's objects of that kind; False (GD.Error) when the
''' table can't be read.
''' </summary>
Public Class GCodeGenerator
    Private Shared Function NextCode(ByVal Table As String, ByVal Where As String, ByRef Code As String, ByVal ParamArray Args() As Object) As Boolean
        Dim Rows As DataTable = GDB.Rows("SELECT Code FROM " & Table & " WHERE " & Where, Args)
        If Rows Is Nothing Then Return False
        Dim Highest As Long = 0, Number As Long
        For Each Row As DataRow In Rows.Rows
            If Not IsDBNull(Row(0)) AndAlso Long.TryParse(CStr(Row(0)).Trim(), Globalization.NumberStyles.None, Nothing, Number) Then Highest = Math.Max(Highest, Number)
        Next
        Code = (Highest + 1).ToString("00000")
        Return True
    End Function

    Public Shared Function GetNextCalendarCode(ByVal Company As GCompany, ByRef Code As String) As Boolean
        Return NextCode("Calendar", "CompanyCode=?", Code, Company.Code.Value)
    End Function

    Public Shared Function GetNextCashDeskModelCode(ByVal Company As GCompany, ByRef Code As String) As Boolean
        Return NextCode("CashDeskModel", "CompanyCode=?", Code, Company.Code.Value)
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

    ''' <summary>
    ''' The code of a new ticket of a product type, customer type and validity: the next ticket
    ''' code of the company (tickets of one product differ by these, so each gets its own code).
    ''' </summary>
    Public Shared Function GetTicketCode(ByVal Company As GCompany, ByVal ProductType As GProductType, ByVal CustomerType As GCustomerType, ByVal Validity As GValidity, ByRef Code As String) As Boolean
        Return NextCode("Ticket", "CompanyCode=?", Code, Company.Code.Value)
    End Function
End Class
