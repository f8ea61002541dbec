''' <summary>
''' The data controls read their rows from the database (DSN GXTest of db/odbc.ini: the message
''' database, schema gxtest, which these tests fill).
''' </summary>
Public Class DataControlTests
    Private Const DSN As String = "GXTest"

    Shared Sub New()
        Dim db As New GBasic.GMDB
        Assert.True(db.Init(DSN))
        db.ExecuteQuery("DROP SCHEMA IF EXISTS gxtest CASCADE")
        db.ExecuteQuery("SELECT public.message_source('gxtest')")
        db.ExecuteQuery("CREATE TABLE gxtest.Company (Code varchar(10), Name varchar(40))")
        db.ExecuteQuery("INSERT INTO gxtest.Company VALUES (?, ?), (?, ?)", "B2", "Second", "A1  ", "First")
        db.ExecuteQuery("INSERT INTO gxtest.Message (Domain, Code, Message) VALUES (?, ?, ?), (?, ?, ?), (?, ?, ?)", 85, 11, "Zone", 85, 12, "Day", 85, 13, "Cash desk")
        db.ExecuteQuery("INSERT INTO gxtest.Message (Domain, Code, Language, Message) VALUES (?, ?, ?, ?)", 85, 13, "FR", "Caisse")
        db.Dispose()
    End Sub

    ''' <summary>The connect dialog's company combo: rows of its SQL, the code chosen by BoundText or typed.</summary>
    <Fact>
    Public Sub ComboFillsFromItsSqlAndFollowsTheCode()
        Dim combo As New GXCombo.GCombo
        Dim changes As Integer
        AddHandler combo.Change, Sub() changes += 1
        combo.DSN = DSN
        combo.SQL = "SELECT ltrim(rtrim(Code)) as CCode,Code+' '+Name As CodeLabel FROM Company ORDER BY Code,Name"
        combo.BoundColumn = "CCode"
        combo.ListField = "CodeLabel"

        combo.BoundText = "B2"
        Assert.Equal("B2", combo.Text)
        Assert.Equal("B2 Second", combo.defText)
        Assert.Equal(1, combo.SelectedIndex)

        combo.Text = "a1"
        Assert.Equal("A1", combo.BoundText)
        combo.Text = "ZZ"
        Assert.Equal("", combo.BoundText)
        Assert.Equal("", combo.defText)
        Assert.True(changes >= 3)
        ' The same code again is no change (005 frmUpdateMoreInfo's designer sets BoundText = "").
        changes = 0
        combo.BoundText = "ZZ"
        Assert.Equal(0, changes)
        combo.GConnectClose()
    End Sub

    ''' <summary>The grouping lists of the report windows: the messages of a domain in a language, chosen by code.</summary>
    <Fact>
    Public Sub MessageListsShowADomainAndChooseByCode()
        Dim list As New GXEList.GEList
        list.DatabaseName = "C:\G7\Message\" & DSN & ".mdb"
        list.Domain = "85"
        list.Sorted = True
        list.BoundText = "12"
        Assert.Equal("12", list.BoundText)
        list.BoundText = "99"
        Assert.Equal("", list.BoundText)

        Dim combo As New GXECombo.GECombo
        combo.EmptyAllowed = True
        combo.CodeLimit = "Code NOT IN (12)"
        combo.DatabaseName = DSN
        combo.Domain = "85"
        combo.BoundText = "13"
        Assert.Equal("Cash desk", combo.Text)
        Assert.Equal(New Object() {"", "Zone", "Cash desk"}, combo.Items.Cast(Of Object)().ToArray())
        combo.Language = "FR"
        combo.OrderBy = "Label ASC"
        combo.BoundText = "13"
        Assert.Equal(New Object() {"", "Caisse", "Zone"}, combo.Items.Cast(Of Object)().ToArray())
        combo.BoundText = "12"
        Assert.Equal("", combo.BoundText)
    End Sub

    ''' <summary>The batch's path-line selector: the label of the code typed.</summary>
    <Fact>
    Public Sub SelectorShowsTheLabelOfItsCode()
        Dim sel As New GXSelector.GSelector
        Dim changed As Boolean
        AddHandler sel.Change, Sub() changed = True
        sel.Code = "A1"
        sel.DSN = DSN
        sel.SQL = "SELECT ltrim(rtrim(Code)) as SCode, ltrim(rtrim(Code)) + ' ' + ltrim(rtrim(Name)) as SLabel FROM Company"
        sel.CodeField = "SCode"
        sel.LabelField = "SLabel"
        Dim label As TextBox = sel.Controls.OfType(Of TextBox)().First(Function(t) t.ReadOnly)
        Assert.Equal("A1 First", label.Text)
        changed = False
        sel.Code = "B2"
        Assert.True(changed)
        Assert.Equal("B2 Second", label.Text)
    End Sub
End Class
