#Region "Imports"

Imports Microsoft.VisualBasic
Imports System
Imports GKDLibCS

Imports GGCLient
Imports GDTAImport
Imports GBasicCS

Imports GClub
Imports GBCard
Imports GTransmission
Imports GDrvPReader.GDrvPRTmrDeclaration

Imports System.Collections.Generic

#End Region

''' <summary>
''' One sale operation. Operations form a tree: a main operation is the root (no parent) and its
''' linked products, such as deposits, are its children.
''' </summary>
Public MustInherit Class GSaleOpe
    Friend _Parent As GSaleOpe
    Friend _Children As List(Of GSaleOpe)
    Friend _TI As GBaseTicketInfo

    Friend QtyAsked As Short
    Friend SOpe As GSale.GSOperation

    Friend PhotoFilename As String

    Friend _UPIDs() As String
    Friend _UTIDs() As String
    Friend _PSRNMs() As String

    Friend _bCustomerPay As Boolean

    ''' <summary>
    ''' Registers this operation in the parent's child list. If the ticket has a deposit
    ''' (_Caution), it creates a linked child operation.
    ''' </summary>
    Friend Sub New(ByVal bti As GBaseTicketInfo, ByVal parent As GSaleOpe)
        _TI = bti
        _Parent = parent
        ' _Children must exist before the deposit link is built below, because the link's base
        ' constructor adds itself to this list.
        _Children = New List(Of GSaleOpe)
        If parent IsNot Nothing Then
            _Parent._Children.Add(Me)
        End If
        SOpe = New GSale.GSOperation
        If bti._Caution IsNot Nothing Then
            ' The local variable is not used again; the link stays reachable only through
            ' _Children.
            Dim opeLink As New GSaleOpeLink(bti._Caution, Me)
        End If
    End Sub

    Friend ReadOnly Property Ticket() As GData.GTicket
        Get
            Ticket = _TI._Ticket
        End Get
    End Property
    Friend ReadOnly Property CodeMIPhoto() As String
        Get
            CodeMIPhoto = _TI._CodeMIPhoto
        End Get
    End Property

    Friend ReadOnly Property SSupport() As GData.GPrintSupport
        Get
            SSupport = _TI._SSupport
        End Get
    End Property

    Friend ReadOnly Property _OrderItem() As GACDTA.GOrderItem
        Get
            _OrderItem = _TI._OrderItem
        End Get
    End Property


    Friend ReadOnly Property _Caution() As GLinkTicketInfo
        Get
            _Caution = _TI._Caution
        End Get
    End Property


    Friend ReadOnly Property IsPaper() As Boolean
        Get
            IsPaper = GDevice.PrinterSource.GetKnownPrinterSource(_TI.PaperSource).IsPaper
        End Get
    End Property


    ''' <summary>
    ''' Null when unset. In read-only coder mode the IDs are turned into carrier serial numbers;
    ''' otherwise a copy of the array is returned, so callers cannot change the stored IDs.
    ''' </summary>
    Public ReadOnly Property UTIDs() As String()
        Get
            If _UTIDs Is Nothing Then
                Return Nothing
            ElseIf GGSDC.CommonConfig.ReadOnlyModeForCoder Then
                Dim retour As New List(Of String)
                For Each UTID As String In _UTIDs
                    retour.Add(New GSDControl.DataCarrierIdView(UTID).SerialNumber)
                Next
                Return retour.ToArray
            Else
                Return CType(_UTIDs.Clone, String())
            End If
        End Get
    End Property
    ''' <summary>
    ''' Returned as a copy; null when unset.
    ''' </summary>
    Public ReadOnly Property UPIDs() As String()
        Get
            If _UPIDs Is Nothing Then
                Return Nothing
            Else
                Return CType(_UPIDs.Clone, String())
            End If
        End Get
    End Property
    Public ReadOnly Property ProductLabel() As String
        Get
            ProductLabel = _TI.Label
        End Get
    End Property
    Public ReadOnly Property ProductCode() As String
        Get
            ProductCode = _TI.TicketCode
        End Get
    End Property
    Public ReadOnly Property ProductUsage() As Short
        Get
            ProductUsage = _TI.Usage
        End Get
    End Property
    Public ReadOnly Property TaxFiscalId() As String
        Get
            TaxFiscalId = GGlobal.GetTaxFiscalId(Ticket)
        End Get
    End Property
    Public ReadOnly Property TicketNumbers() As Integer()
        Get
            Dim ticketNumber As Integer
            If GD.GDConfig.UseControlTicketNumber.Value Then
                ticketNumber = SOpe.NumControlTicket
            Else
                ticketNumber = SOpe.NumFirstTicket
            End If
            ' Numbers are consecutive from the starting number. Example: start 1050 with 3
            ' printed tickets gives 1050, 1051, 1052. With 0 printed tickets the array is
            ' empty.
            Dim retour(NumberOfPrintedTickets - 1) As Integer
            For index As Integer = 0 To retour.Length - 1
                retour(index) = ticketNumber + index
            Next
            Return retour
        End Get
    End Property
    Public ReadOnly Property TaxRate() As Decimal
        Get
            ' With price data, only the first tax detail is used, converted from a fraction to
            ' a percentage (0.2 gives 20). Price data without details gives 0. Without price
            ' data, _TaxRate is returned unchanged.
            If _TI._DtaPrice IsNot Nothing Then
                If _TI._DtaPrice.TaxDetails IsNot Nothing AndAlso _TI._DtaPrice.TaxDetails.Length > 0 Then
                    Return _TI._DtaPrice.TaxDetails(0).TaxValue * 100
                Else
                    Return 0
                End If
            Else
                Return CType(_TI._TaxRate, Decimal)
            End If
        End Get
    End Property

    Public ReadOnly Property bCustomerPay As Boolean
        Get
            Return Me._bCustomerPay
        End Get
    End Property
    Public ReadOnly Property ProductUnitPrice() As Decimal
        Get
            Return Me._TI.UnitPrice
        End Get
    End Property
    Public ReadOnly Property StartValidityDate() As Date
        Get
            Return CType(Me._TI._ValidityStartDate.Value, Date)
        End Get
    End Property
    ''' <summary>
    ''' Builds a new wrapper on every call; null when there is no order item or it has no
    ''' client.
    ''' </summary>
    Public ReadOnly Property Client() As GClientInfo
        Get
            If _OrderItem IsNot Nothing AndAlso _OrderItem.Client IsNot Nothing Then
                Return New GClientInfo(_OrderItem.Client)
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property bWithCaution() As Boolean
        Get
            Return _Caution IsNot Nothing
        End Get
    End Property
    ''' <summary>
    ''' The deposit properties below return neutral values (False, 0 or an empty string) when
    ''' the product has no deposit.
    ''' </summary>
    Public ReadOnly Property bCautionCustomerPay() As Boolean
        Get
            If _Caution IsNot Nothing Then
                Return _Caution.bCustomerPay
            Else
                Return False
            End If
        End Get
    End Property
    Public ReadOnly Property CautionTaxRate() As Decimal
        Get
            If _Caution IsNot Nothing Then
                Return CType(_Caution._TaxRate, Decimal)
            Else
                Return 0
            End If
        End Get
    End Property
    Public ReadOnly Property CautionPrice() As Decimal
        Get
            If _Caution IsNot Nothing Then
                Return _Caution.UnitPrice
            Else
                Return 0
            End If
        End Get
    End Property
    Public ReadOnly Property CautionTaxFiscalId() As String
        Get
            If _Caution IsNot Nothing Then
                Return GGlobal.GetTaxFiscalId(_Caution._Ticket)
            Else
                Return ""
            End If
        End Get
    End Property
    Public ReadOnly Property CautionCode() As String
        Get
            If _Caution IsNot Nothing Then
                Return _Caution.TicketCode
            Else
                Return ""
            End If
        End Get
    End Property
    Public ReadOnly Property CautionUsage() As Short
        Get
            If _Caution IsNot Nothing Then
                ' The deposit usage is its minimum unit, not its Usage value.
                Return _Caution.MinUnit
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property CautionLabel() As String
        Get
            If _Caution IsNot Nothing Then
                Return _Caution.Label
            Else
                Return ""
            End If
        End Get
    End Property
    Public MustOverride ReadOnly Property IsPrintable() As Boolean
    Public MustOverride ReadOnly Property SelectedQuantity() As Integer
    Public MustOverride ReadOnly Property NumberOfPrintedTickets() As Integer
End Class

''' <summary>
''' Linked product, such as a deposit, sold alongside a main operation. It is printed on its own
''' ticket only when _bPrintApart is set.
''' </summary>
Public Class GSaleOpeLink
    Inherits GSaleOpe

    Dim _LinkTicket As GLinkTicketInfo

    Friend Sub New(ByVal linkTicket As GLinkTicketInfo, ByVal mainOpe As GSaleOpe)
        MyBase.New(linkTicket, mainOpe)
        _LinkTicket = linkTicket
    End Sub

    Public ReadOnly Property AdditionalProduct() As GLinkTicketInfo
        Get
            Return _LinkTicket
        End Get
    End Property
    Public ReadOnly Property LinkQuantity() As Short
        Get
            Return AdditionalProduct.LinkQuantity
        End Get
    End Property
    Public Overrides ReadOnly Property IsPrintable() As Boolean
        Get
            Return AdditionalProduct._bPrintApart
        End Get
    End Property
    Public Overrides ReadOnly Property NumberOfPrintedTickets() As Integer
        Get
            ' -2 means the printed count is derived from the main product. Example: 3 main
            ' tickets printed with a link quantity of 2 gives 6, capped to 4 if QtyAsked is 4.
            If SOpe.NumberOfPrinted = -2 Then
                ' Si MIAP, prendre le nombre de produits principaux selectionnés
                ' a multiplier par le nombre de produits lié
                Dim NumberOfPrinted As Integer = Me._Parent.NumberOfPrintedTickets * SOpe.LinkQuantity
                If NumberOfPrinted > Me.QtyAsked Then NumberOfPrinted = Me.QtyAsked ' Pas plus que ce qui avait été selectionné
                Return NumberOfPrinted
            Else
                Return SOpe.RealNumberOfPrinted
            End If
        End Get
    End Property
    Public Overrides ReadOnly Property SelectedQuantity() As Integer
        Get
            Return Me.QtyAsked
        End Get
    End Property
End Class

''' <summary>
''' Root operation of a sale, built with no parent.
''' </summary>
Public Class GSaleOpeMain
    Inherits GSaleOpe

    Dim _saleInfo As GSaleInfo
    Private ReadOnly Property _TicketInfo() As GTicketInfo
        Get
            Return _saleInfo.ITick
        End Get
    End Property
    Friend Sub New(ByVal saleinfo As GSaleInfo)
        MyBase.New(saleinfo.ITick, Nothing)
        _saleInfo = saleinfo
    End Sub

    Public ReadOnly Property StatusAdditionalProducts() As GSaleOpeLink()
        Get
            ' Returns a new array from the sale info's link list, not from _Children.
            Return _saleInfo.LinkOpes.ToArray
        End Get
    End Property
    Public ReadOnly Property Product() As GTicketInfo
        Get
            Return Me._TicketInfo
        End Get
    End Property

    Public Overrides ReadOnly Property IsPrintable() As Boolean
        Get
            Return _TicketInfo.IsPrintable
        End Get
    End Property

    Public ReadOnly Property HasPrintableAdditionalProducts() As Boolean
        Get
            Return _TicketInfo.HasPrintableAdditionalProducts
        End Get
    End Property

    Public Overrides ReadOnly Property NumberOfPrintedTickets() As Integer
        Get
            Select Case SOpe.NumberOfPrinted
                ' With the -2 value the main operation counts its full quantity as printed.
                ' Linked operations multiply this value, so changing it changes their count
                ' too.
                Case -2
                    Return SOpe.Quantity
                Case Else
                    Return SOpe.RealNumberOfPrinted
            End Select
        End Get
    End Property
    Public Overrides ReadOnly Property SelectedQuantity() As Integer
        Get
            Return Me.QtyAsked
        End Get
    End Property
End Class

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
    Public Function AddNew(Optional ByRef GCommit As Boolean = True) As Boolean
        AddNew = GGlobal.MSCashDesk.AddNewSCashDesk(Me, GCommit)

    End Function
    Public Function Update(Optional ByRef GCommit As Boolean = True) As Boolean
        Update = GGlobal.MSCashDesk.UpdateSCashDesk(Me, GCommit)
    End Function

End Class

Friend Class GSCashStateControl
    Dim mvarCompanyCode As GBasic.GBString
    Dim mvarInternalRef As GBasic.GBString
    Dim mvarUserCode As GBasic.GBString
    Dim mvarCashDeskCode As GBasic.GBString
    Dim mvarCashDeskModelCode As GBasic.GBString
    Dim mvarPositionNumber As Integer
    Dim mvarAccountingDate As GBasic.GBDate
    Dim mvarCreationDate As GBasic.GBDate
    Dim mvarNumFirstTicket As Integer
    Dim mvarNumLastTicket As Integer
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

    Public Function AddNew(Optional ByRef GCommit As Boolean = True) As Boolean
        AddNew = GGlobal.MSCashStateControl.AddNewSCashStateControl(Me, GCommit)
    End Function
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
        mstrFilename = Me.mvarCompanyCode.Value & "-" & Me.mvarUserCode.Value & "-" & Me.mvarCashDeskModelCode.Value & "-" & _
            Me.CashDeskCode.Value
        If mvarStatus = GSale.GDeclaration.ECashStateStatus.ECSS_PRECLOSE Then
            mstrFilename = GB.GPath & "\DB\" & mvarCompanyCode.Value & "\" & mstrFilename
        Else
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
        mvarCreationDate.Value = Now
        mvarNumFirstTicket = 0
        mvarNumLastTicket = 0
        mvarStatus = GSale.GDeclaration.ECashStateStatus.ECSS_FLOATING
        mvarTurnOver.Value = 0
    End Sub
    Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

End Class

' Classe de lecture écriture des états
Public Class GStateInfo
    Private StateSuper As New GBasic.GConfig
    Private Const SECTSTATE As String = "State"
    Private Const SECTCOMMAND As String = "Command"

    Public Function Init(ByVal cashDeskCode As String) As Boolean
        ' GPath is used in the file path, so a failed GB.Init returns False before the file is
        ' opened.
        If Not GB.Init(True) Then Return False
        StateSuper.bUseOpenFile = True
        StateSuper.Init(GB.GPath & "\SupervisionAutomat\" & cashDeskCode & ".txt")
        Return True
    End Function
    Public Sub Write_AutomatState(ByVal vData As GDeclaration.EStateSuper)
        StateSuper.WriteInteger(SECTSTATE, "Automat", CType(vData, Short))
    End Sub
    Public Function Read_AutomatState() As GDeclaration.EStateSuper
        Dim retour As Integer
        StateSuper.ReadLong(SECTSTATE, "Automat", 0, retour)
        Return CType(retour, GDeclaration.EStateSuper)
    End Function
    Public Sub Write_ReceiptState(ByVal vData As GDeclaration.EReceiptState)
        StateSuper.WriteLong(SECTSTATE, "Receipt", CType(vData, Short))
    End Sub
    Public Function Read_ReceiptState() As GDeclaration.EReceiptState
        Dim retour As Integer
        StateSuper.ReadLong(SECTSTATE, "Receipt", 0, retour)
        Return CType(retour, GDeclaration.EReceiptState)
    End Function
    Public Sub Write_SendTransactionState(ByVal vData As Boolean)
        StateSuper.WriteBoolean(SECTSTATE, "SendTransaction", vData)
    End Sub
    Public Function Read_SendTransactionState() As Boolean
        Dim retour As Boolean
        StateSuper.ReadBoolean(SECTSTATE, "SendTransaction", False, retour)
        Return retour
    End Function
    Public Sub Write_SendTransactionDate(ByVal vData As Date)
        StateSuper.WriteDate(SECTSTATE, "SendTransactionDate", vData)
    End Sub
    Public Function Read_SendTransactionDate() As Date
        Dim retour As Date
        ' A missing key reads as this fixed default date.
        StateSuper.ReadDate(SECTSTATE, "SendTransactionDate", New Date(2000, 1, 1), retour)
        Return retour
    End Function
    Public Sub Write_NumberOfTransactions(ByVal vData As Short)
        StateSuper.WriteInteger(SECTSTATE, "Transactions", vData)
    End Sub
    Public Function Read_NumberOfTransactions() As Short
        Dim retour As Short
        StateSuper.ReadInteger(SECTSTATE, "Transactions", 0, retour)
        Return retour
    End Function
    Public Sub Write_FeederState1(ByVal vData As GDeclaration.EFeederState)
        StateSuper.WriteInteger("Feeder", "State1", CType(vData, Short))
    End Sub
    Public Sub Write_FeederState2(ByVal vData As GDeclaration.EFeederState)
        StateSuper.WriteInteger("Feeder", "State2", CType(vData, Short))
    End Sub
    ''' <summary>
    ''' Combines both feeders into one state. An unknown second feeder falls back to the first
    ''' one alone; an unknown first feeder gives unknown; both empty gives empty. Any other mix,
    ''' such as one empty and one OK, counts as OK.
    ''' </summary>
    Public Function Read_FeederState() As GDeclaration.EFeederState
        Dim state1 As GDeclaration.EFeederState = Read_FeederState1()
        Dim state2 As GDeclaration.EFeederState = Read_FeederState2()
        ' Feeder states are read from the "Feeder" section.
        If state2 = GDeclaration.EFeederState.EFS_UNKNOWN Then ' On utilise l'ancien système qui ne testait qu'un chargeur ou que le chargeur 1
            Return state1
        ElseIf state1 = GDeclaration.EFeederState.EFS_UNKNOWN Then
            Return GDeclaration.EFeederState.EFS_UNKNOWN
        ElseIf state1 = GDeclaration.EFeederState.EFS_EMPTY And state2 = GDeclaration.EFeederState.EFS_EMPTY Then
            Return GDeclaration.EFeederState.EFS_EMPTY
        ElseIf state1 = GDeclaration.EFeederState.EFS_NEAR_EMPTY And state2 <> 0 Or state2 = GDeclaration.EFeederState.EFS_NEAR_EMPTY And state1 <> 0 Then
            Return GDeclaration.EFeederState.EFS_NEAR_EMPTY
        Else ' On a bourré un des deux chargeurs
            Return GDeclaration.EFeederState.EFS_OK
        End If
    End Function
    Public Function Read_FeederState1() As GDeclaration.EFeederState
        Dim retour As Short
        StateSuper.ReadInteger("Feeder", "State1", 0, retour)
        Return CType(retour, GDeclaration.EFeederState)
    End Function
    Public Function Read_FeederState2() As GDeclaration.EFeederState
        Dim retour As Short
        StateSuper.ReadInteger("Feeder", "State2", 0, retour)
        Return CType(retour, GDeclaration.EFeederState)
    End Function
    ' Fonction de lecture de l'état de GCancel
    Public Sub GetPause(ByRef bPause As Boolean, ByRef msg As String)
        bPause = False : msg = ""
        Dim commandState As Short
        StateSuper.ReadInteger(SECTCOMMAND, "Mode", 0, commandState)
        If commandState = 0 Then ' Pas de commande
            Exit Sub
        End If
        bPause = True
        ' The message is stored on one line, with "|" standing for line breaks. A literal "|"
        ' written by SetPause therefore comes back as a line break.
        StateSuper.ReadString(SECTCOMMAND, "Msg", "", msg, False) : Dim tmpString As New GBasic.GBString : tmpString.Value = msg : tmpString.Replace("|", vbCrLf) : msg = tmpString.Value
    End Sub
    Public Sub SetPause(ByVal bPause As Boolean, ByVal msg As String)
        ' Line breaks become "|" so the message fits on one line in the state file; GetPause
        ' reverses this.
        Dim tmpString As New GBasic.GBString With {.Value = msg} : tmpString.Replace(vbCrLf, "|") : msg = tmpString.Value
        ' The message is written even when the pause is cleared.
        StateSuper.WriteInteger(SECTCOMMAND, "Mode", CType(IIf(bPause, 1, 0), Short))
        StateSuper.WriteString(SECTCOMMAND, "Msg", msg)
    End Sub

End Class
