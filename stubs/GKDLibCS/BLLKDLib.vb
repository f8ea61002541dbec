' Stand-in for the key detector library (a serial RF reader/writer of key cards), which can't be
' had here. The card on the detector of serial port COM<n> is the file COM<n>.card of the device
' folder: $GPATH/Devices (or the temp folder's Devices when GPATH is not set). A try prepares that
' file (see RFDataCarrier); no file means no card on the detector.

Public Enum KDLibPort
    COM1 = 0
    COM2 = 1
    COM3 = 2
    COM4 = 3
    COM5 = 4
    COM6 = 5
    COM7 = 6
    COM8 = 7
End Enum

''' <summary>
''' The antennas of a detector; a duo detector has two.
''' </summary>
Public Enum ReadingUnit
    ReadingUnitA = 1
    ReadingUnitB = 2
    ReadingUnitAll = 3
End Enum

''' <summary>
''' What a read returns: the chip's descriptor, its layers.
''' </summary>
<Flags>
Public Enum ReadFlags
    Descriptor = 1
    Layers = 2
End Enum

Public Enum KDLibError
    BLLErrorNone = 0
    BLLErrorNoDataCarrier = 1
    BLLErrorCommunication = 2
    BLLErrorUnreadable = 3
End Enum

Public Class BLLException
    Inherits Exception

    Public ReadOnly Property BllError As KDLibError

    Public Sub New(ByVal bllError As KDLibError, ByVal message As String)
        MyBase.New(message)
        Me.BllError = bllError
    End Sub
End Class

''' <summary>
''' A key detector on a serial port.
''' </summary>
Public Class BLLKDLib
    Implements IDisposable

    Private ReadOnly mPort As KDLibPort
    Private mConnected As Boolean

    Public Sub New(ByVal port As KDLibPort, ByVal baudRate As Integer)
        mPort = port
    End Sub

    Public Shared ReadOnly Property DeviceFolder As String
        Get
            Dim root As String = Environment.GetEnvironmentVariable("GPATH")
            If String.IsNullOrEmpty(root) Then root = Path.GetTempPath()
            Return Path.Combine(root, "Devices")
        End Get
    End Property

    Public ReadOnly Property CardFile As String
        Get
            Return Path.Combine(DeviceFolder, "COM" & (CInt(mPort) + 1) & ".card")
        End Get
    End Property

    ''' <summary>
    ''' Opens the port; the detector is there when its device folder is.
    ''' </summary>
    Public Sub Connect()
        If Not Directory.Exists(DeviceFolder) Then Throw New BLLException(KDLibError.BLLErrorCommunication, "No key detector on COM" & (CInt(mPort) + 1))
        mConnected = True
    End Sub

    Public Function ReadDataCarrier(ByVal units As ReadingUnit, ByVal flags As ReadFlags) As RFDataCarrier
        If Not mConnected Then Throw New BLLException(KDLibError.BLLErrorCommunication, "Port not open")
        If Not File.Exists(CardFile) Then Throw New BLLException(KDLibError.BLLErrorNoDataCarrier, "No data carrier")
        Dim card As RFDataCarrier = RFDataCarrier.Load(CardFile)
        If card Is Nothing Then Throw New BLLException(KDLibError.BLLErrorUnreadable, "Data carrier unreadable")
        If (flags And ReadFlags.Layers) = 0 Then card.Layers = New RFLayer() {}
        Return card
    End Function

    ''' <summary>
    ''' Writes a layer of an application on the card on the detector (replacing the layer that
    ''' holds the same data); the card must be the one given.
    ''' </summary>
    Public Sub WriteLayer(ByVal card As RFDataCarrier, ByVal layer As RFLayer)
        Dim present As RFDataCarrier = ReadDataCarrier(ReadingUnit.ReadingUnitAll, ReadFlags.Descriptor Or ReadFlags.Layers)
        If present.Descriptor.SerialNumber <> card.Descriptor.SerialNumber Then Throw New BLLException(KDLibError.BLLErrorNoDataCarrier, "Another data carrier is on the detector")
        present.AddLayer(layer)
        present.Save(CardFile)
        card.Layers = present.Layers
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mConnected = False
    End Sub
End Class

Public Class KDHelper
    ''' <summary>
    ''' The application number of the ski access control's layers.
    ''' </summary>
    Public Const SkiApplication As Integer = 1

    Public Shared Function IsApplicationSki(ByVal applicationNumber As Integer) As Boolean
        Return applicationNumber = SkiApplication
    End Function
End Class
