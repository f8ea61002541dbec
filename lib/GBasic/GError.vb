''' <summary>
''' The last error of a library: its text (from the message database or given), level, where it
''' arose (Class, Method), what it concerned (Info) and the system's own words (System).
''' </summary>
Public Class GError
    Public Property Level() As GDeclaration.EErrorLevel
    Public Property message() As New GMessage
    Public Property [Class]() As String = String.Empty
    Public Property Method() As String = String.Empty
    Public Property Info() As String = String.Empty
    Public Property System() As String = String.Empty
    Public Property ErrNumber() As Integer
    Public Property Description() As String = String.Empty

    ''' <summary>
    ''' Records an error whose text is message Code of Domain in MMessage.
    ''' </summary>
    Public Sub Init(ByVal MMessage As GMMessage, ByVal Domain As Integer, ByVal Code As Integer, Optional ByVal Level As GDeclaration.EErrorLevel = GDeclaration.EErrorLevel.ELError, Optional ByVal ClassName As String = "", Optional ByVal Method As String = "", Optional ByVal Info As String = "", Optional ByVal System As String = "", Optional ByVal ErrNumber As Integer = 0, Optional ByVal Description As String = "")
        Dim text As String = String.Empty
        If MMessage IsNot Nothing Then text = MMessage.FindMessage(Domain, Code)
        InitWithString(text, Level, ClassName, Method, Info, System, ErrNumber, Description)
        Me.message.Domain = Domain
        Me.message.Code = Code
    End Sub

    ''' <summary>
    ''' Records an error whose text is given.
    ''' </summary>
    Public Sub InitWithString(ByVal Text As String, Optional ByVal Level As GDeclaration.EErrorLevel = GDeclaration.EErrorLevel.ELError, Optional ByVal ClassName As String = "", Optional ByVal Method As String = "", Optional ByVal Info As String = "", Optional ByVal System As String = "", Optional ByVal ErrNumber As Integer = 0, Optional ByVal Description As String = "")
        Me.message = New GMessage With {.Message = If(Text, String.Empty)}
        Me.Level = Level
        Me.Class = If(ClassName, String.Empty)
        Me.Method = If(Method, String.Empty)
        Me.Info = If(Info, String.Empty)
        Me.System = If(System, String.Empty)
        Me.ErrNumber = ErrNumber
        Me.Description = If(Description, String.Empty)
    End Sub

    Public Overrides Function ToString() As String
        Dim s As String = message.Message
        If Info <> "" Then s &= ", " & Info
        If [Class] <> "" Then s &= ", " & [Class]
        If Method <> "" Then s &= "." & Method
        If ErrNumber <> 0 Then s &= ", N°:" & ErrNumber
        If System <> "" Then s &= ", " & System
        Return s
    End Function
End Class
