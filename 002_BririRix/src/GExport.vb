' Holds one export definition, made of a company code, a code, a label and a grouping flag, and
' hands running, saving, deleting and lookup to the shared GGlobal.MExport manager, passing itself
' along. Its table exports are walked with FindFirstTableExp and then repeated FindNextTableExp
' calls through GGlobal.MTableExp, which keeps the position between calls. NeedDates uses that
' walk to report whether any table export needs dates.
#Region "BririRix"
Public Class GExport
    Public NumOrder As Short

    Private mvarCompanyCode As New GBasic.GBString
    Public Property CompanyCode() As GBasic.GBString
        Get
            Return mvarCompanyCode
        End Get
        Set(ByVal value As GBasic.GBString)
            ' The setter replaces the held object, so the property then returns the caller's own
            ' instance, and the caller's later edits show here.
            mvarCompanyCode = value
        End Set
    End Property

    Private mvarCode As New GBasic.GBString
    Public Property Code() As GBasic.GBString
        Get
            Return mvarCode
        End Get
        Set(ByVal Value As GBasic.GBString)
            ' The setter copies only Value into the existing object, so this export keeps its own
            ' GBString instance.
            mvarCode.Value = Value.Value
        End Set
    End Property

    Private mvarLabel As New GBasic.GBString
    Public Property Label() As GBasic.GBString
        Get
            Return mvarLabel
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarLabel.Value = Value.Value
        End Set
    End Property

    Private mvarGroupTableExp As New GBasic.GBBoolean
    Public Property GroupTableExp() As GBasic.GBBoolean
        Get
            Return mvarGroupTableExp
        End Get
        Set(ByVal value As GBasic.GBBoolean)
            ' Replaces the held object, as CompanyCode does, unlike Code and Label.
            mvarGroupTableExp = value
        End Set
    End Property

    Public Sub Trace(ByRef s As String)
        ' Prefixes the text with the word looked up for an export and with the export code, and
        ' writes it at ETLExport, so it appears only when the trace file's maximum is ETLExport or
        ' higher.
        GGlobal.TraceFile.TraceLine(" " & GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDObjectNames, GDeclaration.EObjectName.EONExport) & " " & mvarCode.Value & " - " & s, GDeclaration.ETraceLevel.ETLExport)
    End Sub

    Public Function Run() As Boolean
        Return GGlobal.MExport.Run(Me)
    End Function

    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        Return GGlobal.MExport.AddNew(Me, GCommit)
    End Function

    Public Function Update(ByRef GCommit As Boolean) As Boolean
        Return GGlobal.MExport.Update(Me, GCommit)
    End Function

    Public Function Delete(ByRef GCommit As Boolean) As Boolean
        Return GGlobal.MExport.Delete(Me, GCommit)
    End Function

    Public Function Find(ByVal CompanyCode As GBasic.GBString, ByVal Code As GBasic.GBString) As Boolean
        Return GGlobal.MExport.Find(CompanyCode, Code, Me)
    End Function

    Public Function FindFirstTableExp(ByRef TableExp As GTableExp) As Boolean
        Return GGlobal.MTableExp.FindFirstTableExpFromExport(Me, TableExp)
    End Function
    Public Function FindNextTableExp(ByRef TableExp As GTableExp) As Boolean
        ' Takes no export: MTableExp continues from the state that FindFirstTableExp left.
        Return GGlobal.MTableExp.FindNextTableExpFromExport(TableExp)
    End Function

    Public Sub Show()
        Dim f As New frmExport

        f.Export = Me

        f.ShowDialog()
    End Sub

    Public Sub Show(ByVal frmMain As System.Windows.Forms.Form)
        Dim TopScreen As Integer

        TopScreen = frmMain.Top
        ' Moves the main form far off screen while the modal dialog is open and puts it back at
        ' its old Top afterwards.
        frmMain.Top = -500000

        Show()
        frmMain.Top = TopScreen
    End Sub

    Public Function NeedDates() As Boolean
        ' Attention sert pour le TrtDateLim d'où GTableExp.NeedDates()
        Dim TableExp As New GTableExp
        Dim OK As Boolean

        OK = FindFirstTableExp(TableExp)
        While OK
            OK = TableExp.NeedDates()
            If OK Then
                ' Returning in the middle of the walk leaves the lookup open, so the results are
                ' closed first; if no table export needs dates, the loop ends on a failed FindNext
                ' and the function returns its default False.
                GGlobal.MTableExp.CloseAllResults()
                Return True
            End If
            OK = FindNextTableExp(TableExp)
        End While
    End Function
End Class
#End Region
