' Holds one export line with its company code, code, label, export type and the column definitions
' in ColExpList. Lookup, running, saving and loading the columns are handed to the shared MLine
' and MColExp managers along with the line itself. Trace writes to the shared trace file, and
' UseRefInfo answers from the columns already loaded.
Imports GBasic.GDeclaration.EDBDriverType
Imports GData.GCountry
Imports GBasic.GError
Imports GBasic


Class GLine

    Private mvarCompanyCode As New GBasic.GBString
    Private mvarCode As New GBasic.GBString
    Private mvarLabel As New GBasic.GBString
    Private mvarTypeExp As GDeclaration.EExportType
    Public ColExpList As New GCollectionGColExp

    Public Property CompanyCode() As GBasic.GBString
        Get
            CompanyCode = mvarCompanyCode
        End Get
        Set(ByVal vNewValue As GBasic.GBString)
            mvarCompanyCode = vNewValue
        End Set
    End Property
    Public Property Code() As GBasic.GBString
        Get
            Code = mvarCode
        End Get
        Set(ByVal vNewValue As GBasic.GBString)
            ' Copies the text into the existing object, whereas CompanyCode keeps the caller's
            ' instance.
            mvarCode.Value = vNewValue.Value
        End Set
    End Property
    Public Property Label() As GBasic.GBString
        Get
            Label = mvarLabel
        End Get
        Set(ByVal vNewValue As GBasic.GBString)
            mvarLabel.Value = vNewValue.Value
        End Set
    End Property
    Public Property TypeExp() As GDeclaration.EExportType
        Get
            TypeExp = mvarTypeExp
        End Get
        Set(ByVal value As GDeclaration.EExportType)
            mvarTypeExp = value
        End Set
    End Property

    Public Function Find(ByVal CompanyCode As GBasic.GBString, _
                            ByVal Code As GBasic.GBString) As Boolean

        Find = MLine.Find(CompanyCode, Code, Me)

    End Function

    Public Function Run() As Boolean
        Run = MLine.Run(Me)
    End Function

    Public Sub Trace(ByRef s As String)
        ' Writes an indented trace entry at line level. For code L1 and text "done", it writes
        ' three spaces, the object name, then "L1 - done".
        TraceFile.TraceLine("   " & MMessage.FindMessage(EGGEXPDomain.EGGEXPDObjectNames, EObjectName.EONLine) & " " & mvarCode.Value & " - " & s, GDeclaration.ETraceLevel.ETLLine)
    End Sub

    Public Sub Show()

        Dim frmLine As New frmLine
        frmLine.LineExp = Me
        frmLine.ShowDialog()
    End Sub
    Public Sub Show(ByVal frmMain As System.Windows.Forms.Form)
        Dim top As Integer

        top = frmMain.Top
        ' Hides the main form off screen during the modal dialog and restores its position
        ' afterwards.
        frmMain.Top = -500000

        Show()

        frmMain.Top = top
    End Sub


    Public Function GetAllColExp() As Boolean
        GetAllColExp = MColExp.GetAllColExpFromLine(Me)
    End Function

    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        AddNew = MLine.AddNew(Me, GCommit)
    End Function

    Public Function Update(ByRef GCommit As Boolean) As Boolean
        Update = MLine.Update(Me, GCommit)
    End Function

    Public Function Delete(ByRef GCommit As Boolean) As Boolean
        Delete = MLine.Delete(Me, GCommit)
    End Function


    Public Function UseDBRefInfo() As Boolean
        UseDBRefInfo = MLine.UseDBRefInfo(Me)
    End Function


    Private Sub Class_Terminate_Renamed()
        mvarCompanyCode = Nothing
        mvarCode = Nothing
        mvarLabel = Nothing
        ColExpList = Nothing
    End Sub


    Public Sub New()
        MyBase.New()
    End Sub


    ''' <summary>
    ''' Scans the loaded columns from index 1 up to Count and returns True at the first one that
    ''' uses the given reference info. It returns False when the list is Nothing, is empty or has no
    ''' match. Because the counter is a Short, the scan can cover at most 32767 columns.
    ''' </summary>
    Public Function UseRefInfo(ByRef RefInfoCode As GDeclaration.ERefInfoCode) As Boolean
        Dim i As Short

        If Not ColExpList Is Nothing Then
            For i = 1 To ColExpList.Count
                If ColExpList.Item(i).RefInfo_Code = RefInfoCode Then
                    UseRefInfo = True
                    Exit For
                End If
            Next i
        End If
    End Function
End Class
