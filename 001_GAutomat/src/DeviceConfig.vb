''' <summary>
''' The device set-up of an automat that GDTAConfigurator writes into the device configuration:
''' the ticket printer/encoder type, the serial ports of its key detectors and, for a printer with
''' two stacks, what each stack holds.
''' </summary>
Public Class DeviceConfig
    Public Property PrinterType As GDeclaration.EAutPrinterType
    Public Property SerialPortKeyDetector As Integer
    Public Property SerialPortKDGateExt As Integer
    Public Property RotatePrint As Boolean
    Public Property EvolisKDModel As EvoKDModel
    Public Property MediaStack1 As MediaType
    Public Property MediaStack2 As MediaType

    ''' <summary>
    ''' Every setting as one line of text, for the traces.
    ''' </summary>
    Public Function ToExtendedString() As String
        Return String.Format("PrinterType:{0} SerialPortKeyDetector:{1} SerialPortKDGateExt:{2} RotatePrint:{3} " & _
             "EvolisKDModel:{4} MediaStack1:{5} MediaStack2:{6}", _
             PrinterType, SerialPortKeyDetector, SerialPortKDGateExt, RotatePrint, EvolisKDModel, MediaStack1, MediaStack2)
    End Function
End Class
