''' <summary>
''' A barcode field of a printing format: its place, format and the information it encodes.
''' </summary>
Public Class GBarCodeField
    Inherits GDataObject

    Public CompanyCode As New GBString
    Public PrintingFormat_Code As New GBString
    Public InternalRef As Double
    Public Label As New GBString
    Public Info As New GBString
    Public InfoCode As New GBLong
    Public Format As GDevice.GDeclaration.EBarCodeFormat
    Public Style As GDevice.GDeclaration.EBarCodeStyle
    Public WritingDirection As GDevice.GDeclaration.EFieldWritingDirection
    Public XPos As Short
    Public YPos As Short
    Public XDim As Short
    Public YDim As Short

    Public Sub New()
        MyBase.New("BarCodeField", "CompanyCode,PrintingFormat_Code,InternalRef")
    End Sub
End Class
