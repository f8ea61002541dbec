''' <summary>
''' Holds one cash state record: the company, user, cash desk model and cash desk codes, a position
''' number, accounting and creation dates, a first and last ticket number, a status and a turnover.
''' The constructor runs Class_Initialize_Renamed, so every field has a value before any caller
''' reads it. AddNew and Update hand the whole object to GGlobal.MSCashStateControl to be stored.
''' GetFileName and GetFileNameWithOutPath derive the record's database file name from the codes,
''' status, position and accounting date, so those fields must be set before either is called.
''' </summary>
Friend Class GSCashStateControl
    Dim mvarCompanyCode As GBasic.GBString
    Dim mvarInternalRef As GBasic.GBString
    Dim mvarUserCode As GBasic.GBString
    Dim mvarCashDeskCode As GBasic.GBString
    Dim mvarCashDeskModelCode As GBasic.GBString
    ''' <summary>
    ''' Appended to the file name for every status except pre-close, so two records that differ only
    ''' by position get separate files.
    ''' </summary>
    Dim mvarPositionNumber As Integer
    Dim mvarAccountingDate As GBasic.GBDate
    Dim mvarCreationDate As GBasic.GBDate
    Dim mvarNumFirstTicket As Integer
    Dim mvarNumLastTicket As Integer
    ''' <summary>
    ''' Chooses the folder layout and suffix in both file name methods; a new record starts as
    ''' floating.
    ''' </summary>
    Dim mvarStatus As GSale.GDeclaration.ECashStateStatus
    Dim mvarTurnOver As GBasic.GBDouble

    Public Property CompanyCode() As GBasic.GBString
        Get
            CompanyCode = mvarCompanyCode
        End Get
        Set(ByVal vData As GBasic.GBString)
            mvarCompanyCode = vData
        End Set
    End Property

    Public Property InternalRef() As GBasic.GBString
        Get
            InternalRef = mvarInternalRef
        End Get
        Set(ByVal vData As GBasic.GBString)
            mvarInternalRef = vData
        End Set
    End Property

    Public Property UserCode() As GBasic.GBString
        Get
            UserCode = mvarUserCode
        End Get
        Set(ByVal vData As GBasic.GBString)

            mvarUserCode = vData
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

    Public Property CashDeskModelCode() As GBasic.GBString
        Get
            CashDeskModelCode = mvarCashDeskModelCode
        End Get
        Set(ByVal vData As GBasic.GBString)

            mvarCashDeskModelCode = vData
        End Set
    End Property

    Public Property PositionNumber() As Integer
        Get
            PositionNumber = mvarPositionNumber
        End Get
        Set(ByVal vData As Integer)

            mvarPositionNumber = vData
        End Set
    End Property

    Public Property AccountingDate() As GBasic.GBDate
        Get
            AccountingDate = mvarAccountingDate
        End Get
        Set(ByVal vData As GBasic.GBDate)

            mvarAccountingDate = vData
        End Set
    End Property
    Public Property CreationDate() As GBasic.GBDate
        Get
            CreationDate = mvarCreationDate
        End Get
        Set(ByVal vData As GBasic.GBDate)

            mvarCreationDate = vData
        End Set
    End Property
    Public Property NumFirstTicket() As Integer
        Get
            NumFirstTicket = mvarNumFirstTicket
        End Get
        Set(ByVal vData As Integer)

            mvarNumFirstTicket = vData
        End Set
    End Property
    Public Property NumLastTicket() As Integer
        Get
            NumLastTicket = mvarNumLastTicket
        End Get
        Set(ByVal vData As Integer)

            mvarNumLastTicket = vData
        End Set
    End Property
    Public Property Status() As GSale.GDeclaration.ECashStateStatus
        Get
            Status = mvarStatus
        End Get
        Set(ByVal vData As GSale.GDeclaration.ECashStateStatus)

            mvarStatus = vData
        End Set
    End Property
    Public Property TurnOver() As GBasic.GBDouble
        Get
            TurnOver = mvarTurnOver
        End Get
        Set(ByVal vData As GBasic.GBDouble)

            mvarTurnOver = vData
        End Set
    End Property

    ''' <summary>
    ''' Returns whatever AddNewSCashStateControl returns for this object. GCommit defaults to True
    ''' and is passed ByRef, so the store call can change the caller's variable.
    ''' </summary>
    Public Function AddNew(Optional ByRef GCommit As Boolean = True) As Boolean
        AddNew = GGlobal.MSCashStateControl.AddNewSCashStateControl(Me, GCommit)
    End Function
    ''' <summary>
    ''' Same contract as AddNew, but goes through UpdateSCashStateControl.
    ''' </summary>
    Public Function Update(Optional ByRef GCommit As Boolean = True) As Boolean
        Update = GGlobal.MSCashStateControl.UpdateSCashStateControl(Me, GCommit)
    End Function
    ''' <summary>
    ''' Cash state database path. A pre-close state sits directly in the company folder with no
    ''' position suffix. Any other status goes in a folder named after the accounting date, with
    ''' the position appended. Example: C1, U, M, D at position 2 gives
    ''' GPath\DB\C1\&lt;date&gt;\C1-U-M-D-2.mdb.
    ''' </summary>
    Public Function GetFileName() As String
        Dim mstrFilename As String
        ' The name parts are joined with "-" in a fixed order: company, user, model, desk. Empty
        ' codes still add their separator, so four empty codes give "---".
        mstrFilename = Me.mvarCompanyCode.Value & "-" & Me.mvarUserCode.Value & "-" & Me.mvarCashDeskModelCode.Value & "-" & _
            Me.CashDeskCode.Value
        If mvarStatus = GSale.GDeclaration.ECashStateStatus.ECSS_PRECLOSE Then
            ' Example: codes C1, U, M, D with pre-close status give GPath\DB\C1\C1-U-M-D.mdb,
            ' whatever the position or accounting date.
            mstrFilename = GB.GPath & "\DB\" & mvarCompanyCode.Value & "\" & mstrFilename
        Else
            ' The date folder comes from the accounting date. Class_Initialize_Renamed leaves that
            ' date null, so it must be set before a non-pre-close name is built.
            mstrFilename = GB.GPath & "\DB\" & mvarCompanyCode.Value & "\" & mvarAccountingDate.DateFormatStringRevDB & "\" & _
                mstrFilename & "-" & CStr(mvarPositionNumber)
        End If
        mstrFilename = mstrFilename & ".mdb"
        GetFileName = mstrFilename
    End Function
    ''' <summary>
    ''' Must build the same name as GetFileName, with the same pre-close rule, or the two will
    ''' point at different files.
    ''' </summary>
    Public Function GetFileNameWithOutPath() As String
        Dim mstrFilename As String
        mstrFilename = Me.mvarCompanyCode.Value & "-" & Me.mvarUserCode.Value & "-" & Me.mvarCashDeskModelCode.Value & "-" & _
            Me.CashDeskCode.Value
        ' Example: C1, U, M, D at position 2 gives C1-U-M-D-2.mdb, or C1-U-M-D.mdb when the status
        ' is pre-close.
        If mvarStatus <> GSale.GDeclaration.ECashStateStatus.ECSS_PRECLOSE Then mstrFilename = mstrFilename & "-" & CStr(mvarPositionNumber)
        mstrFilename = mstrFilename & ".mdb"
        GetFileNameWithOutPath = mstrFilename
    End Function
    ''' <summary>
    ''' Every field is set here, so the properties never return Nothing after construction. A
    ''' new record starts floating, with a null accounting date and the current time as creation
    ''' date.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarCompanyCode = New GBasic.GBString
        mvarInternalRef = New GBasic.GBString
        mvarUserCode = New GBasic.GBString
        mvarCashDeskCode = New GBasic.GBString
        mvarCashDeskModelCode = New GBasic.GBString
        mvarAccountingDate = New GBasic.GBDate
        mvarCreationDate = New GBasic.GBDate
        mvarTurnOver = New GBasic.GBDouble

        mvarCompanyCode.Value = ""
        mvarInternalRef.Value = ""
        mvarUserCode.Value = ""
        mvarCashDeskCode.Value = ""
        mvarCashDeskModelCode.Value = ""
        mvarPositionNumber = 0
        mvarAccountingDate.SetDateNull()
        ' The creation date is the time the object was built, not the time AddNew stores it.
        mvarCreationDate.Value = Now
        mvarNumFirstTicket = 0
        mvarNumLastTicket = 0
        mvarStatus = GSale.GDeclaration.ECashStateStatus.ECSS_FLOATING
        mvarTurnOver.Value = 0
    End Sub
    Sub New()
        MyBase.New()
        ' Runs straight after base construction, so no property returns an unset wrapper.
        Class_Initialize_Renamed()
    End Sub

End Class
