' Stand-in for the ticket printers of a sale point, which can't be had here: a printed ticket
' becomes a text file.

''' <summary>
''' A ticket printer: prints the lines of a ticket from a paper source into a file.
''' </summary>
Public Class TicketPrinter
    Public Shared Function Print(ByVal printerName As String, ByVal paperSource As Integer, ByVal fileName As String, ByVal lines As String()) As Boolean
        Try
            Directory.CreateDirectory(Path.GetDirectoryName(fileName))
            Dim text As New List(Of String)
            text.Add("# printer " & printerName & ", source " & paperSource)
            text.AddRange(lines)
            File.WriteAllLines(fileName, text.ToArray())
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
