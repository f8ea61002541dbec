' Handles privilege cards at the automat, read either from a magnetic track or from a key card.
' Init must succeed first: it prepares the card service and finds the magnetic and key card
' systems asked for. CheckMagCard then reads a card and loads the sale context into globals.
' UpdateMagCard adds the sale's quantity to the in-memory card and encodes the new track, and
' WriteKeyCard writes a key card back at the end. The system chosen by the last CheckMagCard, with
' its quantities and cash ticket list, is shared by these later calls.
Imports GGCardSystem.GDeclaration
Imports GData
Imports GDevice
Imports GBasic

Friend Class GMagCard

    Private CardSystemMag As New GGCardSystem.GCardSystem
    Private CardSystemKC As New GGCardSystem.GCardSystem
    Private CurrentCardSystem As GGCardSystem.GCardSystem
    Private bInitOk As Boolean
    Private CardMaxQuantity As Integer
    Private CardTotQuantity As Integer
    Private PaperSource As GDevice.GDeclaration.EPaperSource
    Private collCashTickets As GBasic.GCollectionGBString
    Public Sub New()
    End Sub

    Public Function Init(ByVal bUseMagCard As Boolean, ByVal bUseKeycard As Boolean) As Boolean

        ' Any step that fails falls through to the error label, logs and returns False with
        ' bInitOk unset, so CheckMagCard later answers EMC_INIT_NOT_DONE.
        If UpgradeSupport.GC.Init Then
            UpgradeSupport.GC.InitAfterConnect(GGlobal.UI.Cashier)
            UpgradeSupport.GC.Allow(GGlobal.UI.CompanyCode)
            If UpgradeSupport.GC.MPrivateCard.Init(False) Then
                If bUseMagCard Then
                    If Not CardSystemMag.Find(GGlobal.UI.CompanyCode, ECardSystem.eMagStripCard) Then
                        'should never happen
                        GoTo Error_Renamed
                    End If
                End If

                If bUseKeycard Then
                    If Not CardSystemKC.Find(GGlobal.UI.CompanyCode, ECardSystem.eKeyCard) Then
                        'should never happen
                        GoTo Error_Renamed
                    End If

                    ' Only the key card system needs a reader opened here; magnetic tracks are
                    ' passed in by the host.
                    If Not CardSystemKC.InitReader Then
                        GoTo Error_Renamed
                    End If
                End If
                ' Also reached when neither card type is requested, which still counts as a
                ' successful init.
                GGlobal.bUseMonetic = True
                Init = True
                bInitOk = True
                Exit Function
            End If
        End If

Error_Renamed:
        GGlobal.LogGError("Error Init GMagCard")

    End Function

    ''' <summary>
    ''' Reads a privilege card: from the magnetic track the host read, or, with no track, from the
    ''' key card on the key card system's reader. The card sets the magnetic-card sale: its
    ''' contract customer (and the tickets that customer pays cash), its price group and tickets,
    ''' its quantity limits; CardInfo shows the card to the host.
    ''' </summary>
    Public Function CheckMagCard(ByVal lang As GDeclaration.ELanguageAutomat, ByVal strTrack As String, ByVal CardInfo As GCardInfo, ByVal DateVal As Date, ByRef strError As String) As GDeclaration.ECheckMagCard
        Dim Card As GBCard.GMoneticCard = Nothing

        strError = ""
        If Not bInitOk Then Return GDeclaration.ECheckMagCard.EMC_INIT_NOT_DONE
        GGlobal.CurrentLanguage = lang

        ' PaperSource is set only on this branch, and it is used only by WriteKeyCard, which
        ' refuses anything but the key card system.
        If String.IsNullOrEmpty(strTrack) Then
            CurrentCardSystem = CardSystemKC
            PaperSource = GDevice.GDeclaration.EPaperSource.OnitContactLess
            If Not CardSystemKC.ReadCard(strTrack) Then
                strError = "No key card on the reader"
                Return GDeclaration.ECheckMagCard.EMC_ERROR_TEXT
            End If
        Else
            CurrentCardSystem = CardSystemMag
        End If
        If Not UpgradeSupport.GC.MPrivateCard.ReadCard(strTrack, CurrentCardSystem, Card) Then
            GGlobal.LogGError("CheckMagCard")
            strError = GGlobal.GetLastError()
            Return GDeclaration.ECheckMagCard.EMC_ERROR_TEXT
        End If

        ' Only ECMQ and ECLUB cards are accepted; other types stop before any global sale state is
        ' changed.
        If Card.CardType <> GDeclaration.EAutCardType.ECMQ And Card.CardType <> GDeclaration.EAutCardType.ECLUB Then
            Return GDeclaration.ECheckMagCard.EMC_INVALID_CARD_TYPE
        End If

        ' Reset on every read so a previous card's customer and cash tickets do not carry over,
        ' even when a check below returns early.
        GGlobal.ContractCustomer = Nothing
        collCashTickets = New GBasic.GCollectionGBString
        If Card.ContractCustomerCode <> "" Then
            GGlobal.ContractCustomer = GDataProxy.GetContractCustomer(New GBString(Card.ContractCustomerCompanyCode), New GBString(Card.ContractCustomerCode))
            If GGlobal.ContractCustomer Is Nothing Then Return GDeclaration.ECheckMagCard.EMC_ERR_CONTRACT_CUSTOMER
            LoadCashTickets(GGlobal.ContractCustomer)
        End If

        GGlobal.MagPriceGroup = New GPriceGroup
        If Not UpgradeSupport.GD.FindPriceGroup(New GBString(Card.PriceGroupCompanyCode), New GBString(Card.PriceGroupCode), GGlobal.MagPriceGroup) Then
            Return GDeclaration.ECheckMagCard.EMC_ERR_PRICEGROUP
        End If
        ' The ticket list is loaded before the end validity check, so an expired card still
        ' replaces ListMagTickets before being refused.
        If Not GGlobal.MTicket.LoadTickets(GGlobal.MagPriceGroup, GGlobal.ListMagTickets) OrElse GGlobal.ListMagTickets.Count = 0 OrElse DateVal > Card.EndValidity Then
            Return GDeclaration.ECheckMagCard.EMC_NO_VALID_TICKETS
        End If

        ' Kept for UpdateMagCard's swallow test; CardInfo is filled only when every check has
        ' passed.
        CardMaxQuantity = Card.MaxQuantity
        CardTotQuantity = Card.TotQuantity
        With CardInfo
            .mvarMinQuantity = Card.MinQuantity
            .mvarMaxQuantity = Card.MaxQuantity
            .mvarCardType = CType(Card.CardType, GDeclaration.EAutCardType)
            .mvarCardNumber = Card.CardNumber
            .mvarOwnerCompanyCode = Card.OwnerCompanyCode
            .mvarContractCustomerCode = Card.ContractCustomerCode
            .mvarClientCode = Card.ClientCode
            .mvarClientSurname = Card.ClientSurname
            .mvarClientName = Card.ClientName
            .mvarCardEndValidity = Card.EndValidity
            .mvarCardTotQuantity = Card.TotQuantity
            .mvarCardDayQuantity = Card.DayQuantity
            .mvarBddMaxQuantity = Card.BddMaxQuantity
            .mvarBddMaxPerDay = Card.BddMaxPerDay
        End With
        Return GDeclaration.ECheckMagCard.EMC_OK
    End Function

    Public Function UpdateMagCard(ByRef strTrack As String, ByVal bTicketSold As Boolean, ByRef bSwallowCard As Boolean) As Boolean

        Dim Quantity As Short
        Dim Amount As Double
        Dim NetAmount As Double
        Dim Usage As Short
        Dim StartValidityDate As Date

        bSwallowCard = False

        With GGlobal.MSale
            ' The quantity of the current transaction comes from the sale module; zero means there
            ' is nothing to put on the card, and strTrack is left as it was.
            .GetInfoTransaction(bTicketSold, True, Quantity, Amount, NetAmount, 0, 0)
        End With

        If Quantity = 0 Then
            UpdateMagCard = False
            Exit Function
        End If

        ' The card is swallowed when the new total reaches the card's maximum: a maximum of 10,
        ' with 7 already used and 3 sold, gives 10 >= 10. A maximum of 0 never swallows.
        If CardMaxQuantity > 0 And CardTotQuantity + Quantity >= CardMaxQuantity Then
            bSwallowCard = True
        End If

        ' Usage and start validity are taken from the first sale line only.
        With GGlobal.SaleInfos(0)
            Usage = .ITick._Usage
            StartValidityDate = .MainOpe.SOpe.StartValidityDate.Value
        End With

        'Update the in memory info (needed for the Code function below)
        UpgradeSupport.GC.MPrivateCard.Card.Update(Usage, Quantity, 0, StartValidityDate)
        ' Encodes the updated card into strTrack for the caller; a key card is written separately
        ' through WriteKeyCard.
        UpgradeSupport.GC.MPrivateCard.CodeInfoCard(CurrentCardSystem, UpgradeSupport.GC.MPrivateCard.Card, strTrack)

        UpdateMagCard = True

    End Function

    Public Function WriteKeyCard() As Boolean
        'This function is realy used at the end of a sale process

        If CurrentCardSystem.Code <> ECardSystem.eKeyCard Then
            GGlobal.LogError("WriteKeyCard Error: Invalid CardSystem")
            Return False
        End If

        With UpgradeSupport.GC.MPrivateCard
            ' Requires the last CheckMagCard to have used the key card system; the card number is
            ' written with the paper source set at that point.
            If Not .WriteCard(UpgradeSupport.GC.MPrivateCard.Card.CardNumber, PaperSource) Then
                GGlobal.LogGError("WriteKeyCard Error")
                Return False
            End If
        End With

        Return True

    End Function

    Private Sub LoadCashTickets(ByRef CC As GContractCustomer)

        Dim SQL As String
        Dim TicketCode As GBasic.GBString
        Dim Nbr As Integer

        ' A customer without a payment group leaves the collection empty, so IsCashTicket then
        ' answers False for every ticket; a failed query has the same effect.
        If CC.PaymentGroup_Code.Value = "" Then Exit Sub

        SQL = " SELECT Ticket_Code,Ticket_MinUnit FROM GroupTicket "
        SQL = SQL & "WHERE CompanyCode" & CC.PaymentGroup_CompanyCode.VBtoSQLEgal
        SQL = SQL & "AND Group_Type" & CC.PaymentGroup_Type.VBtoSQLEgal
        SQL = SQL & "AND Group_Code" & CC.PaymentGroup_Code.VBtoSQLEgal
        Dim rs As GBasic.GMDBResultSet = Nothing
        If Not UpgradeSupport.GD.ExecuteQueryWithResult(SQL, rs, Nbr) Then Exit Sub
        While Not rs.EOF
            TicketCode = New GBasic.GBString
            TicketCode.SQLToVB(rs.rdoColumns("Ticket_Code").Value)
            ' Key is the ticket code, "_" and the min unit, e.g. "AB" and 2 give "AB_2".
            ' IsCashTicket must build the same key.
            collCashTickets.Add(TicketCode, TicketCode.Value & "_" & CStr(rs.rdoColumns("Ticket_MinUnit").Value))
            rs.MoveNext()
        End While
        rs.Close()

    End Sub

    Public Function IsCashTicket(ByVal TicketCode As String, ByVal MinUnit As Short) As Boolean

        ' Without a contract customer every ticket counts as cash.
        If GGlobal.ContractCustomer Is Nothing Then Return True
        ' MinUnit is appended as its text, matching the key built in LoadCashTickets.
        Return collCashTickets.ExistItem(TicketCode & "_" & MinUnit)

    End Function
End Class
