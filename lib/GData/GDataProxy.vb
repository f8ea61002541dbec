''' <summary>
''' Read-only access to the data objects by their key, for code that wants the object itself:
''' each Get answers the object, or Nothing when there is none (GD.Error then says why).
''' </summary>
Public Class GDataProxy
    ''' <summary>
    ''' Generic look-up behind the Get methods. A fresh T is built with its parameterless
    ''' constructor and asked to load the row whose key values are given, in the order of T's key
    ''' columns. The object is returned only when the load succeeds, so a caller never receives an
    ''' object that failed to load.
    ''' </summary>
    Private Shared Function [Get](Of T As {GDataObject, New})(ByVal ParamArray Key() As Object) As T
        Dim Item As New T
        If Item.LoadKey(Key) Then Return Item
        Return Nothing
    End Function

    ''' <summary>
    ''' Code.Value is read before the look-up, so Code must not be Nothing; the same holds for every
    ''' GBString argument below.
    ''' </summary>
    Public Shared Function GetCompany(ByVal Code As GBString) As GCompany
        Return [Get](Of GCompany)(Code.Value)
    End Function

    ''' <summary>
    ''' The company value comes first and the code second, the key order of the contract customer
    ''' row.
    ''' </summary>
    Public Shared Function GetContractCustomer(ByVal Company As GBString, ByVal Code As GBString) As GContractCustomer
        Return [Get](Of GContractCustomer)(Company.Value, Code.Value)
    End Function

    ''' <summary>
    ''' Reads the plain CompanyCode and Code fields of the key, so it finds the same row as the
    ''' GBString overload for the same pair.
    ''' </summary>
    Public Shared Function GetContractCustomer(ByVal Key As GCodeAndCompany) As GContractCustomer
        Return [Get](Of GContractCustomer)(Key.CompanyCode, Key.Code)
    End Function

    Public Shared Function GetCustomerType(ByVal Company As GBString, ByVal Code As GBString) As GCustomerType
        Return [Get](Of GCustomerType)(Company.Value, Code.Value)
    End Function

    Public Shared Function GetCustomerType(ByVal Key As GCodeAndCompany) As GCustomerType
        Return [Get](Of GCustomerType)(Key.CompanyCode, Key.Code)
    End Function

    Public Shared Function GetMoreInfo(ByVal Company As GBString, ByVal Code As GBString) As GMoreInfo
        Return [Get](Of GMoreInfo)(Company.Value, Code.Value)
    End Function

    Public Shared Function GetPaymentType(ByVal Company As GBString, ByVal Code As GBString) As GPaymentType
        Return [Get](Of GPaymentType)(Company.Value, Code.Value)
    End Function

    Public Shared Function GetPriceGroup(ByVal Company As GBString, ByVal Code As GBString) As GPriceGroup
        Return [Get](Of GPriceGroup)(Company.Value, Code.Value)
    End Function

    Public Shared Function GetPriceGroup(ByVal Key As GCodeAndCompany) As GPriceGroup
        Return [Get](Of GPriceGroup)(Key.CompanyCode, Key.Code)
    End Function

    Public Shared Function GetProductType(ByVal Company As GBString, ByVal Code As GBString) As GProductType
        Return [Get](Of GProductType)(Company.Value, Code.Value)
    End Function

    Public Shared Function GetSupport(ByVal Key As GCodeAndCompany) As GSupport
        Return [Get](Of GSupport)(Key.CompanyCode, Key.Code)
    End Function

    Public Shared Function GetTax(ByVal Company As GBString, ByVal Code As GBString) As GTax
        Return [Get](Of GTax)(Company.Value, Code.Value)
    End Function

    ''' <summary>
    ''' Usage is passed as a third key value and must equal the stored one; it is not tested against
    ''' a unit range as in GetTicket.
    ''' </summary>
    Public Shared Function GetValidity(ByVal Company As GBString, ByVal Code As GBString, ByVal Usage As Short) As GValidity
        Return [Get](Of GValidity)(Company.Value, Code.Value, Usage)
    End Function

    ''' <summary>The ticket whose unit range holds the usage.</summary>
    Public Shared Function GetTicket(ByVal Company As GBString, ByVal Code As GBString, ByVal Usage As Short) As GTicket
        ' The generic Get is not used because a ticket's key holds its MinUnit, not the usage.
        ' GD.FindTicketWithoutKey instead searches for the row whose unit range holds the usage,
        ' so usage 3 finds a ticket stored with units 1 to 5.
        Dim Ticket As New GTicket
        If GD.FindTicketWithoutKey(Company, Code, Usage, Ticket) Then Return Ticket
        Return Nothing
    End Function

    Public Shared Function GetTicket(ByVal Key As GTicketCodeUsage) As GTicket
        ' The key's plain strings are wrapped in new GBString values so that the GBString overload
        ' can be reused.
        Return GetTicket(New GBString(Key.CompanyCode), New GBString(Key.Code), Key.Usage)
    End Function

    ''' <summary>The ticket whose unit range holds the usage, as sold in a price group.</summary>
    Public Shared Function GetTicket(ByVal PriceGroup As GCodeAndCompany, ByVal Key As GTicketCodeUsage) As GTicket
        Dim Ticket As New GTicket
        ' The ticket is searched by unit range first, and then given its settings in the price
        ' group. Nothing is returned when either step fails.
        If GD.FindTicketWithoutKeyInPG(New GBString(PriceGroup.CompanyCode), New GBString(PriceGroup.Code), New GBString(Key.CompanyCode), New GBString(Key.Code), Key.Usage, Ticket) Then Return Ticket
        Return Nothing
    End Function

    ''' <summary>The cash desk of this machine (the one whose LockKey is GB.LockKey), in the connected company.</summary>
    Public Shared Function GetThisComputerCashDesk() As GCashDesk
        Dim Key As New GBString
        Dim CashDesk As New GCashDesk
        ' When GB.LockKey fails, no database search is made. The search covers only
        ' GD.CompanyCode, so a desk with this lock key in another company is not found.
        If GBGlobal.GB.LockKey(Key) AndAlso GD.FindCashDeskWithLockKey(GD.CompanyCode, Key, CashDesk) Then Return CashDesk
        Return Nothing
    End Function
End Class
