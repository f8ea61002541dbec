''' <summary>
''' A support (ticket stock) of the main database as the device set-up prints it: the printer that
''' issues it and the source the printer takes it from (GDevice.GDSupport).
''' </summary>
Public Class GPrintSupport
    Public Support As GSupport
    Public Printer As GDevice.GPrinter
    Public PrinterSource As GDevice.PrinterSource

    Public Sub New(ByVal Support As GSupport, ByVal Printer As GDevice.GPrinter, ByVal Source As GDevice.PrinterSource)
        Me.Support = Support
        Me.Printer = Printer
        Me.PrinterSource = Source
    End Sub

    ''' <summary>The print supports of the set-up for one use whose support is in the main database.</summary>
    Public Shared Function GetSupports(ByVal SupportType As GDevice.GDeclaration.SupportTypeEnum) As GPrintSupport()
        Dim Result As New List(Of GPrintSupport)
        For Each Device As GDevice.GDSupport In GDevice.GDSupport.GetAll(SupportType)
            Dim Support As New GSupport
            If Support.LoadKey(Device.CompanyCode, Device.SupportCode) Then Result.Add(New GPrintSupport(Support, Device.Printer, Device.PrinterSource))
        Next
        Return Result.ToArray()
    End Function

    ''' <summary>The first print support of a support for one use, Nothing when the set-up has none.</summary>
    Public Shared Function FindValidPrintSupport(ByVal CompanyCode As String, ByVal SupportCode As String, ByVal SupportType As GDevice.GDeclaration.SupportTypeEnum) As GPrintSupport
        Return Array.Find(GetSupports(SupportType), Function(S) S.Support.CompanyCode.Value = CompanyCode AndAlso S.Support.Code.Value = SupportCode)
    End Function
End Class

''' <summary>A support of the main database as a reader of the device set-up reads it (GDevice.GDSupportView).</summary>
Public Class GViewSupport
    Public Support As GSupport
    Public Reader As GDevice.GReader
    Public ReaderSource As GDevice.PrinterSource

    Public Sub New(ByVal Support As GSupport, ByVal Reader As GDevice.GReader, ByVal Source As GDevice.PrinterSource)
        Me.Support = Support
        Me.Reader = Reader
        Me.ReaderSource = Source
    End Sub

    ''' <summary>The view supports of the set-up whose support is in the main database.</summary>
    Public Shared ReadOnly Property ViewPermissionSupports() As GViewSupport()
        Get
            Dim Result As New List(Of GViewSupport)
            For Each Device As GDevice.GDSupportView In GDevice.GDSupportView.GetAll()
                Dim Support As New GSupport
                If Support.LoadKey(Device.CompanyCode, Device.SupportCode) Then Result.Add(New GViewSupport(Support, Device.Reader, Device.ReaderSource))
            Next
            Return Result.ToArray()
        End Get
    End Property
End Class
