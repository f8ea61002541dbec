''' <summary>
''' The INI files that the parts read their settings from.
''' </summary>
Public Class GConfigTests
    <Fact>
    Public Sub WritesAndReadsBackKeepingTheOtherLines()
        Dim file As String = Path.Combine(Path.GetTempPath(), "gbasic-" & Guid.NewGuid().ToString("N"), "ini\GUIAccount.ini")
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        IO.File.WriteAllLines(file, {"; settings", "[Database]", "Message = Message\Msg.mdb", "", "[Report]", "ReportName=1"})
        Dim cfg As New GConfig
        cfg.Init(file)

        Dim s As String = Nothing, n As Short, b As Boolean, d As Date
        ' The section and key are found whatever their letter case. The spaces around the equals
        ' sign are not part of the value read back.
        Assert.True(cfg.ReadString("database", "MESSAGE", "", s, False))
        Assert.Equal("Message\Msg.mdb", s)
        ' A missing key makes ReadString return False and sets the output to the given default.
        Assert.False(cfg.ReadString("Database", "GUIAccount", "none", s, False))
        Assert.Equal("none", s)

        Assert.True(cfg.WriteString("Database", "GUIAccount", "Report"))
        ' The Parameters and Param sections do not exist in the file. The writes must create them
        ' for the reads below to succeed.
        Assert.True(cfg.WriteDate("Parameters", "StartDate", New Date(2024, 3, 1)))
        Assert.True(cfg.WriteBoolean("Param", "RotatePrint", True))
        Assert.True(cfg.WriteInteger("Report", "ReportName", 2))

        Dim again As New GConfig
        again.Init(file)
        ' A second GConfig reads the file from disk, so these reads check what was written to the
        ' file rather than held in memory.
        Assert.True(again.ReadString("Database", "GUIAccount", "", s))
        Assert.Equal("Report", s)
        Assert.True(again.ReadDate("Parameters", "StartDate", d))
        Assert.Equal(New Date(2024, 3, 1), d)
        Assert.True(again.ReadBoolean("Param", "RotatePrint", False, b))
        Assert.True(b)
        Assert.True(again.ReadInteger("Report", "ReportName", 0, n))
        Assert.Equal(2S, n)
        ' The code's spelling of a path need not have the files' case (GB.GPath & "\INI\BririRix.ini").
        Dim upper As New GConfig
        ' The key read here was written through the other spelling. Finding it shows both
        ' spellings reach the same file rather than a new, empty one.
        upper.Init(file.Replace("ini\GUIAccount.ini", "INI\guiaccount.INI"))
        Assert.True(upper.ReadString("Database", "GUIAccount", "", s))
        Dim lines As String() = IO.File.ReadAllLines(file)
        Assert.Equal("; settings", lines(0))
        ' The comment line and the Message line keep their places and their spacing. The new key
        ' is written as key=value directly after the section's last existing key, before the blank
        ' line.
        Assert.Equal(2, Array.IndexOf(lines, "Message = Message\Msg.mdb"))
        Assert.Equal(3, Array.IndexOf(lines, "GUIAccount=Report"))

        ' A missing key leaves a date as it was.
        d = New Date(2000, 1, 1)
        Assert.False(again.ReadDate("Parameters", "EndDate", d))
        Assert.Equal(New Date(2000, 1, 1), d)
        Directory.Delete(Path.GetDirectoryName(Path.GetDirectoryName(file)), True)
    End Sub
End Class
