''' <summary>
''' Holds a cash desk's counters: its company and desk codes and its current ticket and invoice
''' numbers. The code wrappers are created where they are declared, and both numbers start at 0.
''' AddNew and Update pass the whole object to GGlobal.MSCashDesk to be stored.
''' </summary>
Friend Class GSCashdesk
    Dim mvarCompanyCode As New GBasic.GBString
    Dim mvarCashDeskCode As New GBasic.GBString

    Dim mvarNumTicket As Integer
    Dim mvarNumInvoice As Integer

    Public Property CompanyCode() As GBasic.GBString
        Get
            CompanyCode = mvarCompanyCode
        End Get
        Set(ByVal vData As GBasic.GBString)
            mvarCompanyCode = vData
        End Set
    End Property
    Public Property CashDeskCode() As GBasic.GBString
        Get
            CashDeskCode = mvarCashDeskCode
        End Get
        Set(ByVal vData As GBasic.GBString)
            mvarCashDeskCode = vData
        End Set
    End Property
    Public Property NumTicket() As Integer
        Get
            NumTicket = mvarNumTicket
        End Get
        Set(ByVal vData As Integer)
            mvarNumTicket = vData
        End Set
    End Property
    Public Property NumInvoice() As Integer
        Get
            NumInvoice = mvarNumInvoice
        End Get
        Set(ByVal vData As Integer)
            mvarNumInvoice = vData
        End Set
    End Property
    ''' <summary>
    ''' Returns the result of AddNewSCashDesk. GCommit defaults to True and goes ByRef, so the store
    ''' call may change the caller's variable.
    ''' </summary>
    Public Function AddNew(Optional ByRef GCommit As Boolean = True) As Boolean
        AddNew = GGlobal.MSCashDesk.AddNewSCashDesk(Me, GCommit)

    End Function
    Public Function Update(Optional ByRef GCommit As Boolean = True) As Boolean
        Update = GGlobal.MSCashDesk.UpdateSCashDesk(Me, GCommit)
    End Function

End Class
