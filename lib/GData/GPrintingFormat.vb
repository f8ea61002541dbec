''' <summary>
''' A printing format (print mask) of a support and printer type: the text, barcode and picture
''' fields that a ticket prints.
''' </summary>
Partial Public Class GPrintingFormat
    Inherits GDataObject

    Public Code As New GBString
    Public CompanyCode As New GBString
    Public Label As New GBString
    Public ExternalRef As New GBString
    Public Support_Code As New GBString
    Public Support_CompanyCode As New GBString
    Public PrinterType_Code As GDevice.GDeclaration.EPrinterType
    Public OPOSUsage As GDeclaration.EOPOSUsage
    Public XDim As Short
    Public YDim As Short

    Public Sub New()
        MyBase.New("PrintingFormat", "CompanyCode,Code")
    End Sub

    Public Shared Function FindByExternalRef(ByVal Ref As GBString) As GGenericCollection(Of GPrintingFormat)
        Return ByExternalRef(Of GPrintingFormat)(Ref)
    End Function

    Private Function DeleteFields(ByVal Table As String) As Boolean
        Return GDB.Execute("DELETE FROM " & Table & " WHERE CompanyCode=? AND PrintingFormat_Code=?", CompanyCode.Value, Code.Value) >= 0
    End Function

    Public Function DeleteAllTextField() As Boolean
        Return DeleteFields("TextField")
    End Function

    Public Function DeleteAllBarCodeField() As Boolean
        Return DeleteFields("BarCodeField")
    End Function

    Public Function DeleteAllPictureField() As Boolean
        Return DeleteFields("PictureField")
    End Function

    ''' <summary>The formats of this database have no background pictures: nothing to delete.</summary>
    Public Function DeleteAllBackground() As Boolean
        Return True
    End Function
End Class
