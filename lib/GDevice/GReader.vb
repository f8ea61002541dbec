''' <summary>
''' A reader of the sale point: the antenna of a printer or key detector, with the driver that
''' reads through it.
''' </summary>
Public Class GReader
    Public Property Code As Integer
    Public Property Printer As GPrinter
    Public Property ReaderDriver As IReaderDriver

    Public Sub SetReaderPrinter(ByVal printer As GPrinter)
        Me.Printer = printer
    End Sub

    ''' <summary>
    ''' Adds the reader to the set-up (GGDevice.Save writes it).
    ''' </summary>
    Public Function AddNew() As Boolean
        Dim dev As GGDevice = New GDevGlobal().GDev
        Code = dev.Readers.Count + 1
        dev.Readers.Add(Me)
        Return True
    End Function
End Class

''' <summary>
''' A driver that reads through a reader of the set-up.
''' </summary>
Public Interface IReaderDriver
    Function Init(ByVal reader As GReader) As Boolean
End Interface
