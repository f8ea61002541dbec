' Groups the read-only data objects the automat exposes: card limits and holder details, a client
' view, and the automat configuration. GCardInfo and GConfigAutomat only return Friend fields that
' other code in the assembly fills in, and their getters do no checking. GConfigAut links to the
' global cash desk: CheckCashDesk accepts only vending or ticket machines, and GetConfigAutomat
' copies the cash desk's automat settings into a GConfigAutomat. GClientInfo wraps a client record
' and converts its raw values, mapping sex codes to EGender and a null birth date to the default
' Date.
Imports GData.GDeclaration
Imports GACDTA.GDeclaration
Imports GBasic

''' <summary>
''' Holds card limits and holder details. Code in the assembly writes the mvar fields directly, and
''' the properties only return them.
''' </summary>
Public Class GCardInfo
    Friend mvarMinQuantity As Int16
    Friend mvarMaxQuantity As Int16
    Friend mvarCardType As EAutCardType
    ''' <summary>
    ''' The string fields start empty, so their getters return an empty string rather than Nothing
    ''' until they are assigned.
    ''' </summary>
    Friend mvarCardNumber As String = ""
    Friend mvarOwnerCompanyCode As String = ""
    Friend mvarContractCustomerCode As String = ""
    Friend mvarClientCode As String = ""
    Friend mvarClientSurname As String = ""
    Friend mvarClientName As String = ""
    ''' <summary>
    ''' Date and quantity fields start at their type defaults, so a card that is never filled in
    ''' reads as zero quantities and the default Date.
    ''' </summary>
    Friend mvarCardEndValidity As Date
    Friend mvarCardTotQuantity As Int16
    Friend mvarCardDayQuantity As Int16
    ''' <summary>
    ''' These limits are kept apart from MinQuantity and MaxQuantity, and this class does not
    ''' compare or combine the two sets.
    ''' </summary>
    Friend mvarBddMaxQuantity As Int16
    Friend mvarBddMaxPerDay As Int16


    Public ReadOnly Property MinQuantity() As Short
        Get
            MinQuantity = mvarMinQuantity
        End Get
    End Property


    Public ReadOnly Property MaxQuantity() As Short
        Get
            MaxQuantity = mvarMaxQuantity
        End Get
    End Property

    Public ReadOnly Property CardType() As EAutCardType
        Get
            CardType = mvarCardType
        End Get
    End Property

    Public ReadOnly Property CardNumber() As String
        Get
            CardNumber = mvarCardNumber
        End Get
    End Property

    Public ReadOnly Property OwnerCompanyCode() As String
        Get
            OwnerCompanyCode = mvarOwnerCompanyCode
        End Get
    End Property

    Public ReadOnly Property ContractCustomerCode() As String
        Get
            ContractCustomerCode = mvarContractCustomerCode
        End Get
    End Property

    Public ReadOnly Property ClientCode() As String
        Get
            ClientCode = mvarClientCode
        End Get
    End Property

    Public ReadOnly Property ClientSurname() As String
        Get
            ClientSurname = mvarClientSurname
        End Get
    End Property

    Public ReadOnly Property ClientName() As String
        Get
            ClientName = mvarClientName
        End Get
    End Property

    Public ReadOnly Property CardEndValidity() As Date
        Get
            CardEndValidity = mvarCardEndValidity
        End Get
    End Property


    Public ReadOnly Property CardTotQuantity() As Short
        Get
            CardTotQuantity = mvarCardTotQuantity
        End Get
    End Property


    Public ReadOnly Property CardDayQuantity() As Short
        Get
            CardDayQuantity = mvarCardDayQuantity
        End Get
    End Property

    Public ReadOnly Property BddMaxQuantity() As Short
        Get
            BddMaxQuantity = mvarBddMaxQuantity
        End Get
    End Property

    Public ReadOnly Property BddMaxPerDay() As Short
        Get
            BddMaxPerDay = mvarBddMaxPerDay
        End Get
    End Property
End Class

''' <summary>
''' Read-only view over one client record. Each property reads the wrapped object when it is called,
''' so later changes to the record show through.
''' </summary>
Public Class GClientInfo
    Private _client As GGCLient.GClient

    ''' <summary>
    ''' Friend, so only this assembly creates these views. The client is stored exactly as given.
    ''' </summary>
    Friend Sub New(client As GGCLient.GClient)
        _client = client
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return _client.Name.Value
        End Get
    End Property

    Public ReadOnly Property SurName As String
        Get
            Return _client.SurName.Value
        End Get
    End Property

    Public ReadOnly Property Gender As EGender
        Get
            ' Only the values M and F are recognised, and any other value maps to Unknown.
            Select Case _client.Sex.Value
                Case "M" : Return EGender.Male
                Case "F" : Return EGender.Female
                Case Else : Return EGender.Unknown
            End Select
        End Get
    End Property

    Public ReadOnly Property MobileNumber As String
        Get
            Return _client.MobilNumber.Value
        End Get
    End Property

    Public ReadOnly Property Mail As String
        Get
            Return _client.Mail.Value
        End Get
    End Property

    Public ReadOnly Property TelephoneNumber As String
        Get
            Return _client.TelephonNumber.Value
        End Get
    End Property

    Public ReadOnly Property BirthDate As Date
        Get
            ' Returning Nothing from a Date property yields the default Date value, so callers see
            ' that value and never a null.
            If _client.BirthDate.DateIsNull() Then Return Nothing
            Return _client.BirthDate.Value
        End Get
    End Property
End Class

''' <summary>
''' Helper that reads the global cash desk. Its string fields are not used by the two methods below,
''' which work only from GGlobal.UI.CashDesk.
''' </summary>
Class GConfigAut
    Public UserCode As GBasic.GBString = New GBasic.GBString
    Public CashDeskModelCode As GBasic.GBString = New GBasic.GBString
    Public PaymentType As GBasic.GBString = New GBasic.GBString
    Public CashPaymentType As GBasic.GBString = New GBasic.GBString

    Public Function CheckCashDesk() As Boolean
        With GGlobal.UI.CashDesk
            ' Exactly two automat types are accepted. Any other type records an error tagged with
            ' the cash desk code and returns False.
            If .AutomatType.Value <> ECashDeskAutomatType.VendingMachine And .AutomatType.Value <> ECashDeskAutomatType.TicketMachine Then
                GB.Error.InitWithString("CashDesk is not a Vending Machine", GBasic.GDeclaration.EErrorLevel.ELError, "", "", .Code.Value, "", 0, "")
                Return False
            Else
                Return True
            End If
        End With
    End Function

    ''' <summary>
    ''' Writes straight into PCfg's Friend fields and overwrites whatever they held, so PCfg must
    ''' not be Nothing.
    ''' </summary>
    Public Sub GetConfigAutomat(ByVal PCfg As GConfigAutomat)
        With GGlobal.UI.CashDesk
            PCfg.mvarChangeValidityHour = .AutomatChangeValidityHour.Value
            PCfg.mvarStopCashDeskHour = .AutomatStopCashDeskHour.Value
            PCfg.mvarSendTransactionsHour = .AutomatSendTransactionsHour.Value
            PCfg.mvarRestartHour = .AutomatRestartHour.Value
            ' Display mode, inventory and the language slots are assigned directly, while the
            ' other settings are read through .Value.
            PCfg.mvarDisplayMode = .AutomatDisplayMode
            PCfg.mvarbReceiptRequired = .AutomatReceiptRequired.Value
            PCfg.mvarbDisplayTermAmount = .AutomatDisplayTermAmount.Value
            PCfg.mvarStartHour = .AutomatStartHour.Value
            PCfg.mvarbAutoSendOnDisk = .AutomatSendOnDisk.Value
            ' The cash desk's force-deposit flag becomes DepositMode.
            PCfg.mvarDepositMode = .AutomatForceDeposit.Value
            PCfg.mvarAutoReceiveInventory = .AutoReceiveInventory
            ' The six language slots are copied one to one. A negative value marks an empty slot,
            ' as Languages shows.
            PCfg.mvarLanguage1 = .AutomatLanguage1
            PCfg.mvarLanguage2 = .AutomatLanguage2
            PCfg.mvarLanguage3 = .AutomatLanguage3
            PCfg.mvarLanguage4 = .AutomatLanguage4
            PCfg.mvarLanguage5 = .AutomatLanguage5
            PCfg.mvarLanguage6 = .AutomatLanguage6
            PCfg.mvarbReload = .AReloadEnabled.Value
            PCfg.mvarbExtension = .AExtensionEnabled.Value
            PCfg.mvarbPayLater = .APayLaterEnabled.Value
        End With

    End Sub
End Class

''' <summary>
''' Snapshot of the automat configuration. GConfigAut.GetConfigAutomat fills it, and the read-only
''' properties return the stored values.
''' </summary>
Public Class GConfigAutomat
    ''' <summary>
    ''' All hour settings are stored as Date values copied from the cash desk.
    ''' </summary>
    Friend mvarStopCashDeskHour As Date
    Friend mvarChangeValidityHour As Date
    Friend mvarSendTransactionsHour As Date
    Friend mvarRestartHour As Date
    Friend mvarDisplayMode As GData.GDeclaration.EAutomatDisplayMode
    Friend mvarbReceiptRequired As Boolean
    Friend mvarStartHour As Date
    Friend mvarbDisplayTermAmount As Boolean
    Friend mvarbAutoSendOnDisk As Boolean
    Friend mvarbReload As Boolean
    Friend mvarbExtension As Boolean
    Friend mvarbPayLater As Boolean
    Friend mvarDepositMode As Boolean
    Friend mvarAutoReceiveInventory As Boolean

    Friend mvarLanguage1 As Short
    Friend mvarLanguage2 As Short
    Friend mvarLanguage3 As Short
    Friend mvarLanguage4 As Short
    Friend mvarLanguage5 As Short
    Friend mvarLanguage6 As Short

    Public ReadOnly Property bAutoSendOnDisk() As Boolean
        Get
            bAutoSendOnDisk = mvarbAutoSendOnDisk
        End Get
    End Property


    Public ReadOnly Property bDisplayTermAmount() As Boolean
        Get
            bDisplayTermAmount = mvarbDisplayTermAmount
        End Get
    End Property


    Public ReadOnly Property bReceiptRequired() As Boolean
        Get
            bReceiptRequired = mvarbReceiptRequired
        End Get
    End Property

    Public ReadOnly Property bExtension() As Boolean
        Get
            bExtension = mvarbExtension
        End Get
    End Property

    Public ReadOnly Property bReload() As Boolean
        Get
            bReload = mvarbReload
        End Get
    End Property

    Public ReadOnly Property PayLaterEnabled() As Boolean
        Get
            PayLaterEnabled = mvarbPayLater
        End Get
    End Property

    Public ReadOnly Property ChangeValidityHour() As Date
        Get
            ChangeValidityHour = mvarChangeValidityHour
        End Get
    End Property

    ''' <summary>
    ''' Builds a new array on each call from the six slots in slot order, skipping negative ones.
    ''' For example, slots 0, -1, 2, -1, -1, -1 give two languages, 0 then 2. If every slot is
    ''' negative, the array is empty.
    ''' </summary>
    Public ReadOnly Property Languages() As GDeclaration.ELanguageAutomat()
        Get
            Dim langs As List(Of ELanguageAutomat) = New List(Of ELanguageAutomat)

            If mvarLanguage1 >= 0 Then langs.Add(CType(mvarLanguage1, ELanguageAutomat))
            If mvarLanguage2 >= 0 Then langs.Add(CType(mvarLanguage2, ELanguageAutomat))
            If mvarLanguage3 >= 0 Then langs.Add(CType(mvarLanguage3, ELanguageAutomat))
            If mvarLanguage4 >= 0 Then langs.Add(CType(mvarLanguage4, ELanguageAutomat))
            If mvarLanguage5 >= 0 Then langs.Add(CType(mvarLanguage5, ELanguageAutomat))
            If mvarLanguage6 >= 0 Then langs.Add(CType(mvarLanguage6, ELanguageAutomat))

            Languages = langs.ToArray
        End Get
    End Property


    Public ReadOnly Property RestartHour() As Date
        Get
            RestartHour = mvarRestartHour
        End Get
    End Property

    Public ReadOnly Property SendTransactionsHour() As Date
        Get
            SendTransactionsHour = mvarSendTransactionsHour
        End Get
    End Property

    Public ReadOnly Property StartHour() As Date
        Get
            StartHour = mvarStartHour
        End Get
    End Property

    Public ReadOnly Property StopCashDeskHour() As Date
        Get
            StopCashDeskHour = mvarStopCashDeskHour
        End Get
    End Property

    Public ReadOnly Property DisplayMode() As GData.GDeclaration.EAutDisplayMode
        Get
            DisplayMode = mvarDisplayMode
        End Get
    End Property

    ''' <summary>
    ''' This value is not stored in the object: it reads the global flag at call time, so it can
    ''' differ from the moment GetConfigAutomat ran.
    ''' </summary>
    Public ReadOnly Property DynamicPricingMode As Boolean
        Get
            Return GGlobal.bDTAMode
        End Get
    End Property

    ''' <summary>
    ''' Holds the cash desk's force-deposit setting, copied from AutomatForceDeposit.
    ''' </summary>
    Public ReadOnly Property DepositMode As Boolean
        Get
            Return mvarDepositMode
        End Get
    End Property

    ''' <summary>
    ''' Copied from the cash desk's AutoReceiveInventory setting with no conversion.
    ''' </summary>
    Public ReadOnly Property AutoReceiveInventory() As Boolean
        Get
            Return mvarAutoReceiveInventory
        End Get
    End Property
End Class
