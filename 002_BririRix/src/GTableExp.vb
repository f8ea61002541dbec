''' <summary>
''' Holds one TableExp row in memory and passes itself to GGlobal.MTableExp for finding, storing,
''' deleting and running the export. Besides code, label and export type, it carries a working-date
''' choice, an offset, line and limit codes, start and end section tags, a headline type and a
''' public NumOrder. WorkingDate starts at EWDNone, so NeedDates is False until another value is
''' set. Trace writes lines tagged with the object name and this code, and Show opens a modal
''' frmTableExp on this same object.
''' </summary>
Public Class GTableExp
    ' *********************************************************************************
    ' class GTableExp
    ' created : Fri 9/2/1999 - 9:39
    '
    ' Management of TableExp table
    ' *********************************************************************************

    Private mvarCompanyCode As New GBasic.GBString
    Private mvarCode As New GBasic.GBString
    Private mvarLabel As New GBasic.GBString
    Private mvarTypeExp As GDeclaration.EExportType
    Private mvarWorkingDate As GDeclaration.EWorkingDate
    Private mvarOffset As Short
    Private mvarLine_Code As New GBasic.GBString
    Private mvarLimit_Code As New GBasic.GBString
    Private mvarStartSectionTag As New GBasic.GBString
    Private mvarEndSectionTag As New GBasic.GBString
    ''' <summary>
    ''' Stored as a Byte and cast back in the getter, so only enum values from 0 to 255 can be
    ''' stored.
    ''' </summary>
    Private mvarHeadLineType As Byte
    Public NumOrder As Short

    ''' <summary>
    ''' This setter, like those of Line_Code, Limit_Code and both section tags, keeps the caller's
    ''' object itself. Code and Label copy only the text into this object's own GBString.
    ''' </summary>
    Public Property CompanyCode() As GBasic.GBString
        Get
            CompanyCode = mvarCompanyCode
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarCompanyCode = Value
        End Set
    End Property

    Public Property Code() As GBasic.GBString
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarCode.Value = Value.Value
        End Set
    End Property

    Public Property Label() As GBasic.GBString
        Get
            Label = mvarLabel
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarLabel.Value = Value.Value
        End Set
    End Property

    Public Property TypeExp() As GDeclaration.EExportType
        Get
            TypeExp = mvarTypeExp
        End Get
        Set(ByVal Value As GDeclaration.EExportType)
            mvarTypeExp = Value
        End Set
    End Property

    Public Property WorkingDate() As GDeclaration.EWorkingDate
        Get
            WorkingDate = mvarWorkingDate
        End Get
        Set(ByVal Value As GDeclaration.EWorkingDate)
            mvarWorkingDate = Value
        End Set
    End Property

    Public Property Offset() As Short
        Get
            Offset = mvarOffset
        End Get
        Set(ByVal Value As Short)
            mvarOffset = Value
        End Set
    End Property

    Public Property Line_Code() As GBasic.GBString
        Get
            Line_Code = mvarLine_Code
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarLine_Code = Value
        End Set
    End Property

    Public Property Limit_Code() As GBasic.GBString
        Get
            Limit_Code = mvarLimit_Code
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarLimit_Code = Value
        End Set
    End Property

    Public Property StartSectionTag() As GBasic.GBString
        Get
            StartSectionTag = mvarStartSectionTag
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarStartSectionTag = Value
        End Set
    End Property

    Public Property EndSectionTag() As GBasic.GBString
        Get
            EndSectionTag = mvarEndSectionTag
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarEndSectionTag = Value
        End Set
    End Property

    Public Property HeadLineType() As GDeclaration.EHeadLineType
        Get
            HeadLineType = CType(mvarHeadLineType, GDeclaration.EHeadLineType)
        End Get
        Set(ByVal Value As GDeclaration.EHeadLineType)
            mvarHeadLineType = Value
        End Set
    End Property

    ''' <summary>
    ''' GGlobal.MTableExp.Run performs the export with this object, and its result is returned as
    ''' is.
    ''' </summary>
    Public Function Run() As Boolean
        ' *********************************************************************
        ' Run
        ' created : Fri 9/2/1999 - 10:33
        '
        ' *********************************************************************

        Run = GGlobal.MTableExp.Run(Me)

    End Function

    ''' <summary>
    ''' Writes one indented line at level ETLTableExp as object name, code, " - " and s; e.g. code
    ''' T1 with s "start" gives "  &lt;name&gt; T1 - start".
    ''' </summary>
    Public Sub Trace(ByRef s As String)
        ' *********************************************************************
        ' Trace
        ' created : Sun 10/22/2000
        '
        ' *********************************************************************

        GGlobal.TraceFile.TraceLine("  " & GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDObjectNames, GDeclaration.EObjectName.EONTableExp) & " " & mvarCode.Value & " - " & s, GDeclaration.ETraceLevel.ETLTableExp)

    End Sub

    Public Sub Show()
        ' *********************************************************************
        ' Show
        ' created : Fri 9/2/1999 - 10:04
        '
        ' *********************************************************************

        Dim TableExpForm As frmTableExp

        TableExpForm = New frmTableExp
        TableExpForm.TableExp = Me
        TableExpForm.ShowDialog()

    End Sub

    ''' <summary>
    ''' Moves the main form to Top -500000 while the modal dialog is open, then restores its saved
    ''' Top once the dialog closes.
    ''' </summary>
    Public Sub Show(ByVal frmMain As System.Windows.Forms.Form)
        Dim Top As Integer
        ' *********************************************************************
        ' Show
        ' created : 13/07/2003
        '
        ' *********************************************************************
        Top = frmMain.Top
        frmMain.Top = -500000
        Me.Show()
        frmMain.Top = Top
    End Sub

    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        ' *********************************************************************
        ' AddNew
        ' created : Fri 9/2/1999
        '
        ' Objective : Add a record into TableExp
        '
        ' *********************************************************************

        AddNew = GGlobal.MTableExp.AddNew(Me, GCommit)

    End Function

    Public Function Update(ByRef GCommit As Boolean) As Boolean
        ' *********************************************************************
        ' Update
        ' created : Fri 9/2/1999
        '
        ' Objective : Update a TableExp
        '
        ' *********************************************************************

        Update = GGlobal.MTableExp.Update(Me, GCommit)

    End Function

    ''' <summary>
    ''' Fills this object from the row matching the company and code.
    ''' </summary>
    Public Function Find(ByVal CompanyCode As GBasic.GBString, ByVal Code As GBasic.GBString) As Boolean
        ' *********************************************************************
        ' Find
        ' created : Fri 9/2/1999
        '
        ' Objective : Get the informations of a TableExp
        '
        ' *********************************************************************

        Find = GGlobal.MTableExp.Find(CompanyCode, Code, Me)

    End Function

    Public Function Delete(ByRef GCommit As Boolean) As Boolean
        ' *********************************************************************
        ' Delete
        ' created : Fri 9/2/1999
        '
        ' Objective : Delete a record from TableExp table
        '
        ' *********************************************************************

        Delete = GGlobal.MTableExp.Delete(Me, GCommit)

    End Function

    ''' <summary>
    ''' Any WorkingDate other than EWDNone means dates are needed. The constructor starts it there.
    ''' </summary>
    Public Function NeedDates() As Boolean
        ' *********************************************************************
        ' NeedDates
        ' created : 21 mai 01
        '
        ' *********************************************************************

        NeedDates = mvarWorkingDate <> GDeclaration.EWorkingDate.EWDNone
    End Function
    ''' <summary>
    ''' Called from New so that a new object needs no dates until WorkingDate is set.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        ' *********************************************************************
        ' Class_Initialize
        '
        ' *********************************************************************

        mvarWorkingDate = GDeclaration.EWorkingDate.EWDNone
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
End Class
