''' <summary>
''' The private (privilege) card manager of the card library (GC.MPrivateCard): reads a card from
''' the track its card system read, keeps it (Card), encodes it back as track text and writes it
''' to the card database and the card. A track is "OwnerCompanyCode;CardNumber".
''' </summary>
Public Class GPrivateCard
    ''' <summary>The card read last.</summary>
    Public Card As GBCard.GMoneticCard
    Private mCardSystem As GGCardSystem.GCardSystem
    Private mDB As GMDB

    Friend Sub New(ByVal DB As GMDB)
        mDB = DB
    End Sub

    Public Function Init(ByVal bShowError As Boolean) As Boolean
        Card = Nothing
        Return mDB.DSN <> ""
    End Function

    Private Shared Function Fail(ByVal Method As String, ByVal Text As String, ByVal Info As String) As Boolean
        GBGlobal.GB.Error.InitWithString(Text, GBasic.GDeclaration.EErrorLevel.ELError, "GPrivateCard", Method, Info)
        Return False
    End Function

    ''' <summary>
    ''' Reads the card of a track into Card (and keeps it): False when the track is not a card of
    ''' the system's company or the card database doesn't know it.
    ''' </summary>
    Public Function ReadCard(ByVal Track As String, ByVal CardSystem As GGCardSystem.GCardSystem, ByRef Card As GBCard.GMoneticCard) As Boolean
        Dim Parts() As String = If(Track, "").Split(";"c)
        If Parts.Length < 2 OrElse Parts(0) <> CardSystem.CompanyCode Then Return Fail("ReadCard", "Not a card of this card system", Track)
        Dim Rows As DataTable = mDB.Query("SELECT M.*, C.Name, C.Surname FROM MoneticCard M LEFT JOIN Client C ON C.CompanyCode=M.ClientCompanyCode AND C.Code=M.ClientCode WHERE M.OwnerCompanyCode=? AND M.CardNumber=?", {Parts(0), Parts(1)})
        If Rows Is Nothing OrElse Rows.Rows.Count = 0 Then Return Fail("ReadCard", "Unknown card", Track)
        Dim Row As DataRow = Rows.Rows(0)
        Card = New GBCard.GMoneticCard
        With Card
            .OwnerCompanyCode = Parts(0)
            .CardNumber = Parts(1)
            .CardType = CType(CInt(Row("CardType")), GData.GDeclaration.ECardType)
            .ContractCustomerCompanyCode = Text(Row("ContractCustomerCompanyCode"))
            .ContractCustomerCode = Text(Row("ContractCustomerCode"))
            .PriceGroupCompanyCode = Text(Row("PriceGroupCompanyCode"))
            .PriceGroupCode = Text(Row("PriceGroupCode"))
            .ClientCode = Text(Row("ClientCode"))
            .ClientName = Text(Row("Name"))
            .ClientSurname = Text(Row("Surname"))
            .EndValidity = If(IsDBNull(Row("EndValidity")), Date.MaxValue, CDate(Row("EndValidity")))
            .MinQuantity = CShort(Row("MinQuantity"))
            .MaxQuantity = CShort(Row("MaxQuantity"))
            .TotQuantity = CShort(Row("TotQuantity"))
            .LastUseDate = If(IsDBNull(Row("LastUseDate")), Date.MinValue, CDate(Row("LastUseDate")))
            .DayQuantity = If(.LastUseDate.Date = Today, CShort(Row("DayQuantity")), 0S)
            .BddMaxQuantity = CShort(Row("BddMaxQuantity"))
            .BddMaxPerDay = CShort(Row("BddMaxPerDay"))
        End With
        Me.Card = Card
        mCardSystem = CardSystem
        Return True
    End Function

    Private Shared Function Text(ByVal Value As Object) As String
        Return If(IsDBNull(Value), "", CStr(Value).Trim())
    End Function

    ''' <summary>The track text of a card.</summary>
    Public Sub CodeInfoCard(ByVal CardSystem As GGCardSystem.GCardSystem, ByVal Card As GBCard.GMoneticCard, ByRef Track As String)
        Track = Card.OwnerCompanyCode & ";" & Card.CardNumber
    End Sub

    ''' <summary>
    ''' Writes the card read last (its use) to the card database, and encodes its track on the
    ''' card on its card system's writer.
    ''' </summary>
    Public Function WriteCard(ByVal CardNumber As String, ByVal PaperSource As GDevice.GDeclaration.EPaperSource) As Boolean
        If Card Is Nothing OrElse Card.CardNumber <> CardNumber Then Return Fail("WriteCard", "No card read", CardNumber)
        If Not mDB.ExecuteQuery("UPDATE MoneticCard SET TotQuantity=?, DayQuantity=?, LastUseDate=? WHERE OwnerCompanyCode=? AND CardNumber=?",
                                Card.TotQuantity, Card.DayQuantity, Card.LastUseDate, Card.OwnerCompanyCode, Card.CardNumber) Then Return False
        Dim Track As String = ""
        CodeInfoCard(mCardSystem, Card, Track)
        Return mCardSystem.WriteCard(Track)
    End Function
End Class
