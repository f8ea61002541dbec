' The key card of the key detector stand-in (see BLLKDLib): a text file of Key=Value lines,
'   SerialNumber=0A1B2C3D   the chip's serial number (hex)
'   ChipId=7                the chip type (26 is a single-use chip)
'   SingleUse=0, SingleLayer=0
'   Layer=1;<data>          one line per layer: application number ; data (for the ski
'                           application, the id of the permission written on it)

Public Class RFDescriptor
    Public Property SerialNumber As String = ""
    Public Property ChipId As Integer
    Public Property IsSingleUse As Boolean
    Public Property IsSingleLayer As Boolean

    Public Overrides Function ToString() As String
        Return "Chip " & SerialNumber & " (type " & ChipId & ")"
    End Function
End Class

Public Class RFLayer
    Public Property ApplicationNumber As Integer
    Public Property Data As String = ""
End Class

Public Class RFDataCarrier
    Public Property Descriptor As New RFDescriptor
    Public Property Layers As RFLayer() = New RFLayer() {}

    Public Sub AddLayer(ByVal layer As RFLayer)
        Dim list As New List(Of RFLayer)(Layers)
        list.RemoveAll(Function(l) l.ApplicationNumber = layer.ApplicationNumber AndAlso l.Data = layer.Data)
        list.Add(layer)
        Layers = list.ToArray()
    End Sub

    Public Shared Function Load(ByVal fileName As String) As RFDataCarrier
        Try
            Dim card As New RFDataCarrier
            Dim layers As New List(Of RFLayer)
            For Each line As String In File.ReadAllLines(fileName)
                Dim eq As Integer = line.IndexOf("="c)
                If eq <= 0 Then Continue For
                Dim value As String = line.Substring(eq + 1).Trim()
                Select Case line.Substring(0, eq).Trim().ToLowerInvariant()
                    Case "serialnumber" : card.Descriptor.SerialNumber = value
                    Case "chipid" : card.Descriptor.ChipId = CInt(value)
                    Case "singleuse" : card.Descriptor.IsSingleUse = value = "1"
                    Case "singlelayer" : card.Descriptor.IsSingleLayer = value = "1"
                    Case "layer"
                        Dim parts() As String = value.Split(";"c)
                        layers.Add(New RFLayer With {.ApplicationNumber = CInt(parts(0)), .Data = If(parts.Length > 1, parts(1), "")})
                End Select
            Next
            If card.Descriptor.SerialNumber = "" Then Return Nothing
            card.Layers = layers.ToArray()
            Return card
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Sub Save(ByVal fileName As String)
        Dim lines As New List(Of String)
        lines.Add("SerialNumber=" & Descriptor.SerialNumber)
        lines.Add("ChipId=" & Descriptor.ChipId)
        lines.Add("SingleUse=" & If(Descriptor.IsSingleUse, "1", "0"))
        lines.Add("SingleLayer=" & If(Descriptor.IsSingleLayer, "1", "0"))
        For Each l As RFLayer In Layers
            lines.Add("Layer=" & l.ApplicationNumber & ";" & l.Data)
        Next
        Directory.CreateDirectory(Path.GetDirectoryName(fileName))
        File.WriteAllLines(fileName, lines.ToArray())
    End Sub
End Class
