''' <summary>
''' Exercises the mail sending and the period check of the GUI library. One test starts a small SMTP
''' sink on a loopback port chosen by the system, sends a mail with an attachment through
''' SendToEMail, and looks for both recipients, the subject and the attachment's file name in what
''' the sink recorded. Another points the sender at port 1 and expects False. The period test passes
''' date strings to IsPeriodFieldValid and checks which field's label turns red.
''' </summary>
Public Class GUITests

    ''' <summary>
    ''' The result and alert mails of the export batches and of the daily load: SendToEMail hands
    ''' the mail, with its attachment, to the SMTP server it names.
    ''' </summary>
    <Fact>
    Public Sub SendToEMailDeliversToTheServer()
        ' Port 0 lets the system pick a free port, read back through LocalEndpoint when the mail
        ' parameters are built.
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        Dim Received As New Text.StringBuilder
        Dim Sink As New Thread(
            Sub()
                ' The sink serves a single client and greets it with 220 before reading any
                ' command.
                Using Client As TcpClient = Listener.AcceptTcpClient(), Stream As NetworkStream = Client.GetStream(), R As New StreamReader(Stream), W As New StreamWriter(Stream)
                    W.AutoFlush = True
                    W.Write("220 sink" & vbCrLf)
                    Dim InData As Boolean = False
                    Do
                        Dim Line As String = R.ReadLine()
                        If Line Is Nothing Then Exit Do
                        ' Between DATA and a lone "." every line is message content and is
                        ' recorded. The dot ends the message and gets 250.
                        If InData Then
                            If Line = "." Then
                                InData = False
                                W.Write("250 OK" & vbCrLf)
                            Else
                                Received.AppendLine(Line)
                            End If
                        ElseIf Line.StartsWith("DATA") Then
                            InData = True
                            W.Write("354 go" & vbCrLf)
                        ElseIf Line.StartsWith("QUIT") Then
                            W.Write("221 bye" & vbCrLf)
                            Exit Do
                        Else
                            Received.AppendLine(Line)
                            W.Write("250 OK" & vbCrLf)
                        End If
                    Loop
                End Using
            End Sub)
        Sink.Start()
        Dim Attached As String = Path.GetTempFileName()
        File.WriteAllText(Attached, "summary")
        Dim Param As New MSMailParam With {.MSMail_Server = "127.0.0.1", .MSMail_Port = CType(Listener.LocalEndpoint, IPEndPoint).Port, .MSMail_From = "desk@resort.test", .MSMail_ToList = "a@resort.test;b@resort.test", .MSMail_Subject = "Daily load", .MSMail_Message = "All loaded", .MSMail_AttachmentName = Attached}

        Assert.True(GGUI.SendToEMail(Param))
        ' Waits up to ten seconds for the sink to finish before Received is read.
        Sink.Join(10000)
        Listener.Stop()
        Dim Text As String = Received.ToString()
        Assert.Contains("RCPT TO:<a@resort.test>", Text)
        Assert.Contains("RCPT TO:<b@resort.test>", Text)
        Assert.Contains("Daily load", Text)
        Assert.Contains(Path.GetFileName(Attached), Text)
    End Sub

    <Fact>
    Public Sub SendToEMailFailsWithoutServer()
        Dim Param As New MSMailParam With {.MSMail_Server = "127.0.0.1", .MSMail_Port = 1, .MSMail_From = "desk@resort.test", .MSMail_ToList = "a@resort.test"}
        Assert.False(GGUI.SendToEMail(Param))
    End Sub

    ''' <summary>A report window refuses an empty or inverted period.</summary>
    <Fact>
    Public Sub PeriodMustBeTwoDatesInOrder()
        Dim GU As New GGUI
        Dim StartLabel As New Windows.Forms.Label, EndLabel As New Windows.Forms.Label
        Assert.True(GU.IsPeriodFieldValid("01/02/2024", "03/02/2024", StartLabel, EndLabel))
        Assert.False(GU.IsPeriodFieldValid("03/02/2024", "01/02/2024", StartLabel, EndLabel))
        Assert.Equal(Drawing.Color.Red, EndLabel.ForeColor)
        Assert.False(GU.IsPeriodFieldValid("", "01/02/2024", StartLabel, EndLabel))
        Assert.Equal(Drawing.Color.Red, StartLabel.ForeColor)
    End Sub
End Class
