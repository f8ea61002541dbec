''' <summary>
''' A printing format (print mask) of a support and printer type: the text, barcode and picture
''' fields that a ticket prints.
''' </summary>
Public Class GPrintingFormat
    Inherits GDataObject

    Public Code As New GBString
    Public CompanyCode As New GBString
    Public Label As New GBString
    Public ExternalRef As New GBString
    Public Support_Code As New GBString
    Public Support_CompanyCode As New GBString
    Public PrinterType_Code As Integer
    Public OPOSUsage As GDeclaration.EOPOSUsage
    Public XDim As Integer
    Public YDim As Integer

    Public Sub New()
        MyBase.New("PrintingFormat", "CompanyCode,Code")
    End Sub

    Public Shared Function FindByExternalRef(ByVal Ref As GBString) As GGenericCollection(Of GPrintingFormat)
        Return ByExternalRef(Of GPrintingFormat)(Ref)
    End Function
End Class
