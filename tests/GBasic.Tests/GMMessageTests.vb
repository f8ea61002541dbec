''' <summary>
''' Message lookup in the message database (schema gbasictest, made here), and an error whose
''' text comes from it.
''' </summary>
Public Class GMMessageTests
    <Fact>
    Public Sub FindsTextsByDomainCodeAndLanguage()
        Dim db As New GMDB
        Assert.True(db.Init("GBasicTest"))
        Assert.True(db.ExecuteQuery("SELECT message_source('gbasictest')"))
        Assert.True(db.ExecuteQuery("DELETE FROM Message WHERE Domain = 9001"))
        Assert.True(db.ExecuteQuery("INSERT INTO Message (Domain, Code, Language, Message) VALUES (9001, 1, '', 'Report'), (9001, 1, 'DE', 'Bericht'), (9001, 2, '', 'Not found')"))
        db.Dispose()

        Dim msg As New GMMessage
        ' The path of a message database file names the DSN by its base name.
        Assert.True(msg.Init("C:\G7\Message\GBasicTest.mdb"))
        Assert.Equal("GBasicTest", msg.Source)
        Assert.Equal("Report", msg.FindMessage(9001, 1))
        Assert.Equal("Bericht", msg.FindMessageWithLanguage(9001, 1, "DE"))
        Assert.Equal("Not found", msg.FindMessageWithLanguage(9001, 2, "DE"))
        Assert.Equal("", msg.FindMessage(9001, 3))

        Dim m As New GMessage, codes As New List(Of Integer)
        Dim found As Boolean = msg.FindFirstMessage(9001, m)
        While found
            codes.Add(m.Code)
            found = msg.FindNextMessage(m)
        End While
        Assert.Equal(New Integer() {1, 2}, codes.ToArray())

        Dim err As New GError
        err.Init(msg, 9001, 2, GDeclaration.EErrorLevel.ELError, "GMReport", "Find", "C1 R1", "", 0, "")
        Assert.Equal("Not found", err.message.Message)
        Assert.Equal(EErrorLevel.ELError, err.Level)
    End Sub
End Class
