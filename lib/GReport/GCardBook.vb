''' <summary>
''' The card books: the card types, each giving its book's report type (ERTCardBook + the card
''' type: 12, 15, 16, 20, as the model lists query) and the messages of its title (30 + type).
''' </summary>
Public Class GCardBook

    Public Enum ECBCardTypeConst As Short
        ECBCTMkt = 0
        ECBCTClub = 3
        ECBCTActions = 4
        ECBCTHobbies = 8
    End Enum

End Class
