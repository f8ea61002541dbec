''' <summary>
''' The card library (GC): the card system of the clients of the CRM (GGCLient). Allow names the
''' company whose cards are worked on; GetCardComponent hands out the component of a kind of card
''' for that company, over the client database.
''' </summary>
Public Class GGCard
    Private mCompanyCode As GBString

    ''' <summary>Starts the client library that the cards belong to.</summary>
    Public Function Init() As Boolean
        Return New GGCLient.GGCGlobal().GGC.Init(False, "GCard")
    End Function

    ''' <summary>The company whose cards are worked on from now on.</summary>
    Public Sub Allow(ByVal CompanyCode As GBString)
        mCompanyCode = New GBString(CompanyCode.Value)
    End Sub

    ''' <summary>The component of a kind of card, or Nothing before a company is allowed.</summary>
    Public Function GetCardComponent(ByVal CardType As GData.GDeclaration.ECardType) As GBCard.GCardComponent
        If mCompanyCode Is Nothing Then Return Nothing
        Return New GBCard.GCardComponent(CardType, GGCLient.GGGCLient.DSN)
    End Function
End Class
