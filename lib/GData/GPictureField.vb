''' <summary>
''' A picture field of a printing format: the picture (a more-info such as the photo) and its place and size.
''' </summary>
Public Class GPictureField
    Inherits GDataObject

    Public CompanyCode As New GBString
    Public PrintingFormat_Code As New GBString
    Public InternalRef As Double
    Public Label As New GBString
    Public InfoCode As New GBString
    Public Format_Renamed As GDeclaration.EPictureFormat
    Public MoreInfo_Code As New GBString
    Public MoreInfo_CompanyCode As New GBString
    Public XPos As Short
    Public YPos As Short
    Public ZoomX As Short
    Public ZoomY As Short

    Public Sub New()
        MyBase.New("PictureField", "CompanyCode,PrintingFormat_Code,InternalRef", "Format_Renamed=Format")
    End Sub
End Class
