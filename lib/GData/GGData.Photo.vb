Partial Public Class GGData
    ''' <summary>
    ''' The file name of the control photo of an issued medium: its serial number and the end of its
    ''' validity ("SERIAL_yyyyMMdd.JPG"); empty when the request has no serial number.
    ''' </summary>
    Public Function PhotoFileName(ByVal Request As GDevice.GRequest, ByVal EndValidity As Date) As String
        If Request.SerialNumber.Value = "" Then Return ""
        Return Request.SerialNumber.Value & "_" & EndValidity.ToString("yyyyMMdd") & ".JPG"
    End Function
End Class
