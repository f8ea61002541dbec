''' <summary>
''' A text field of a printing format: where it prints (position, frame, direction, font) and what:
''' a fixed text (Info), a piece of sale information (InfoCode, DisplayFormat), a ticket's code or
''' label, a more-info's value; Info may also hold several of these joined (MakeFixedText, MakeMacro).
''' </summary>
Public Class GTextField
    Inherits GDataObject

    Public CompanyCode As New GBString
    Public PrintingFormat_Code As New GBString
    Public InternalRef As Double
    Public Label As New GBString
    Public Info As New GBString
    Public InfoCode As GDeclaration.EInfoCode
    Public InfoType As GDeclaration.ETextFieldInfoType
    Public TicketInfoType As GDeclaration.ETicketInfoType
    Public DisplayFormat As GDeclaration.EFieldDisplayFormat
    Public Ticket_Code As New GBString
    Public Ticket_CompanyCode As New GBString
    Public Ticket_MinUnit As New GBLong
    Public MoreInfo_Code As New GBString
    Public MoreInfo_CompanyCode As New GBString
    Public Advert_Code As New GBString
    Public Advert_CompanyCode As New GBString
    Public XPos As Short
    Public YPos As Short
    Public XDim As Short
    Public YDim As Short
    Public FrameWidth As Double
    Public FrameHeight As Double
    Public Alignment As System.Drawing.StringAlignment
    Public LineAlignment As System.Drawing.StringAlignment
    Public WritingDirection As GDevice.GDeclaration.EFieldWritingDirection
    Public Font As New GBString
    Public Style As GDeclaration.EFieldStyle
    Public TextColor As Integer
    Public BackColor As Integer
    Public ULCase As GDeclaration.EFieldULCase
    Public FirstChar As Short
    Public NumberOfChar As Short
    Public AutoIncr As Integer
    Public Editable As New GBBoolean

    Public Sub New()
        MyBase.New("TextField", "CompanyCode,PrintingFormat_Code,InternalRef")
    End Sub

    ''' <summary>A fixed text as a piece of a joined text field ("^{text}", braces doubled).</summary>
    Public Shared Function MakeFixedText(ByVal Text As String) As String
        Return "^{" & Text.Replace("{", "{{").Replace("}", "}}") & "}"
    End Function

    ''' <summary>A piece of sale information as a piece of a joined text field ("^{#code;format}").</summary>
    Public Shared Function MakeMacro(ByVal InfoCode As GDeclaration.EInfoCode, ByVal DisplayFormat As GDeclaration.EFieldDisplayFormat) As String
        Return "^{#" & CInt(InfoCode) & ";" & CInt(DisplayFormat) & "}"
    End Function
End Class
