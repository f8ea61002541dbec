''' <summary>
''' The card library (GC): the card system of the clients of the CRM (GGCLient), over the card
''' tables of the client database. Allow names the company whose cards are worked on;
''' GetCardComponent hands out the component of a kind of card; MPrivateCard reads and writes the
''' privilege cards.
''' </summary>
Public Class GGCard
    Private mCompanyCode As GBString
    Private ReadOnly mDB As New GMDB
    Public ReadOnly MPrivateCard As New GPrivateCard(mDB)
    ''' <summary>The cashier the cards are sold by.</summary>
    Public Cashier As GData.GCashier

    ''' <summary>Starts the client library that the cards belong to and opens the card database.</summary>
    Public Function Init() As Boolean
        GGCLient.GGCGlobal.GGC.Init(False, "GCard")
        Return ConnectDB()
    End Function

    Public Sub InitAfterConnect(ByVal Cashier As GData.GCashier)
        Me.Cashier = Cashier
    End Sub

    Public Function ConnectDB() As Boolean
        Return mDB.Init(GGCLient.GGGCLient.DSN)
    End Function

    Public Sub DisconnectDB()
        mDB.Dispose()
    End Sub

    ''' <summary>The card components open their connection when they first read.</summary>
    Public Function ConnectAllCardComponents() As Boolean
        Return True
    End Function

    Public Sub DisconnectAllCardComponents()
    End Sub

    ''' <summary>The company whose cards are worked on from now on.</summary>
    Public Function Allow(ByVal CompanyCode As GBString) As Boolean
        mCompanyCode = New GBString(CompanyCode.Value)
        Return True
    End Function

    ''' <summary>The component of a kind of card, or Nothing before a company is allowed.</summary>
    Public Function GetCardComponent(ByVal CardType As GData.GDeclaration.ECardType) As GBCard.GCardComponent
        If mCompanyCode Is Nothing Then Return Nothing
        Return New GBCard.GCardComponent(GGCLient.GGGCLient.DSN)
    End Function

    ''' <summary>
    ''' The more-info code that stores a card's data ("OwnerCompanyCode", "CardType",
    ''' "CardNumber") on a sale of the allowed company (table CardMoreInfo); empty when none.
    ''' </summary>
    Public Sub GetMoreInfoCode(ByVal CardMoreInfo As String, ByRef MoreInfoCode As GBString)
        Dim Rows As DataTable = mDB.Query("SELECT MoreInfoCode FROM CardMoreInfo WHERE CompanyCode=? AND CardMoreInfo=?", {If(mCompanyCode Is Nothing, "", mCompanyCode.Value), CardMoreInfo})
        If MoreInfoCode Is Nothing Then MoreInfoCode = New GBString
        MoreInfoCode.Value = If(Rows Is Nothing OrElse Rows.Rows.Count = 0, "", CStr(Rows.Rows(0)(0)).Trim())
    End Sub
End Class
