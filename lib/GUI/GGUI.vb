''' <summary>
''' The GUI library's global object (GUIGlobal.GU): its texts, the common dialogs (splash,
''' about, items to choose, what a deletion touches, a day), the field checks of the entry forms,
''' and the shared helpers (mail, picture and folder choice, text printing).
''' </summary>
Public Class GGUI
    Private mTranslator As New GTranslator
    Private Splash As Form

    ''' <summary>The grey of the cells that may be changed.</summary>
    Public ReadOnly GGrey As Color = Color.FromArgb(224, 224, 224)

    Public ReadOnly Property Translator() As GTranslator
        Get
            Return mTranslator
        End Get
    End Property

    ''' <summary>
    ''' Opens the library's texts: the message database named in [Database] Message of
    ''' GPath\ini\GUI.ini. False, with GB.Error, when it cannot be opened.
    ''' </summary>
    Public Function Init() As Boolean
        Dim Config As New GConfig
        Dim DataBase As String = String.Empty
        Config.Init(GBGlobal.GB.GPath & "\ini\GUI.ini")
        Config.ReadString("Database", "Message", "GMGUI", DataBase)
        Return mTranslator.MMessage.Init(DataBase)
    End Function

#Region "Dialogs"
    ''' <summary>A dialog with its OK (and Cancel) buttons under Content.</summary>
    Private Function MakeDialog(ByVal Title As String, ByVal Content As Control, ByVal WithCancel As Boolean, Optional ByVal Icon As Icon = Nothing) As Form
        Dim Dlg As New Form With {.Text = Title, .StartPosition = FormStartPosition.CenterParent, .MinimizeBox = False, .MaximizeBox = False, .ShowInTaskbar = False, .Size = New Size(420, 320)}
        If Icon IsNot Nothing Then Dlg.Icon = Icon
        Dim Buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
        If WithCancel Then
            Dim Cancel As New Button With {.Text = Translator.GetGlobalMessage(GDeclaration.EGGUIDglobalMessages.EDGMCancel), .DialogResult = DialogResult.Cancel}
            Buttons.Controls.Add(Cancel)
            Dlg.CancelButton = Cancel
        End If
        Dim OK As New Button With {.Text = Translator.GetGlobalMessage(GDeclaration.EGGUIDglobalMessages.EDGMOK), .DialogResult = DialogResult.OK, .Name = "OK"}
        Buttons.Controls.Add(OK)
        Dlg.AcceptButton = OK
        Content.Dock = DockStyle.Fill
        Dlg.Controls.Add(Content)
        Dlg.Controls.Add(Buttons)
        Return Dlg
    End Function

    Public Sub ShowSplash(ByVal Application As GPLApplication.ApplicationEnum)
        Dim App As New GPLApplication.GGPLApplication
        Splash = New Form With {.FormBorderStyle = FormBorderStyle.FixedSingle, .ControlBox = False, .StartPosition = FormStartPosition.CenterScreen, .Size = New Size(360, 140), .ShowInTaskbar = False, .Icon = App.GetApplicationIcon(Application)}
        Splash.Controls.Add(New Label With {.Text = App.GetApplicationTitle(Application), .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter, .Font = New Font(SystemFonts.DefaultFont.FontFamily, 14)})
        Splash.Show()
        Splash.Refresh()
    End Sub

    Public Sub UnloadSplash()
        If Splash IsNot Nothing Then Splash.Close()
        Splash = Nothing
    End Sub

    ''' <summary>The application's title, icon and version.</summary>
    Public Sub ShowAbout(ByVal Application As GPLApplication.ApplicationEnum)
        Dim App As New GPLApplication.GGPLApplication
        Dim Text As New Label With {.TextAlign = ContentAlignment.MiddleCenter, .Text = App.GetApplicationTitle(Application) & vbNewLine & vbNewLine & Translator.GetGlobalMessage(GDeclaration.EGGUIDglobalMessages.EVersion) & " " & Reflection.Assembly.GetEntryAssembly().GetName().Version.ToString()}
        Using Dlg As Form = MakeDialog(App.GetApplicationTitle(Application), Text, False, App.GetApplicationIcon(Application))
            Dlg.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Lets the user choose among Items (shown by label; the Selected ones, or all with
    ''' AllSelected, chosen at first). With MustChoose, OK needs a choice. The chosen GItems, or
    ''' Nothing when the dialog is cancelled.
    ''' </summary>
    Public Function AskItems(ByVal Items As GItemList, ByVal Selected As GItemList, ByVal Message As String, ByVal Title As String, ByVal Mode As SelectionMode, ByVal MustChoose As Boolean, ByVal AllSelected As Boolean, Optional ByVal Icon As Icon = Nothing) As Object()
        Dim List As New ListBox With {.SelectionMode = Mode, .IntegralHeight = False}
        For Each Item As GItem In Items
            List.Items.Add(Item.Label)
            If AllSelected OrElse (Selected IsNot Nothing AndAlso Selected.Exists(Function(s) s.Code = Item.Code AndAlso s.Suffix = Item.Suffix)) Then
                If Mode <> SelectionMode.None Then List.SetSelected(List.Items.Count - 1, True)
            End If
        Next
        Dim Panel As New Panel
        Panel.Controls.Add(List)
        List.Dock = DockStyle.Fill
        Panel.Controls.Add(New Label With {.Text = Message, .Dock = DockStyle.Top, .Height = 36})
        Using Dlg As Form = MakeDialog(If(Title = String.Empty, Translator.GetGlobalMessage(GDeclaration.EGGUIDglobalMessages.EChooseItems), Title), Panel, True, Icon)
            Dim OK As Control = Dlg.Controls.Find("OK", True)(0)
            If MustChoose Then
                OK.Enabled = List.SelectedIndices.Count > 0
                AddHandler List.SelectedIndexChanged, Sub() OK.Enabled = List.SelectedIndices.Count > 0
            End If
            If Dlg.ShowDialog() <> DialogResult.OK Then Return Nothing
        End Using
        Dim Chosen As New List(Of Object)
        For Each Index As Integer In List.SelectedIndices
            Chosen.Add(Items(Index))
        Next
        Return Chosen.ToArray()
    End Function

    ''' <summary>
    ''' Shows which items use the one to delete (UsedBy: their descriptions). OK means the deletion
    ''' may go ahead; it is offered only when DeleteList.EnableDelete.
    ''' </summary>
    Public Function ShowDeleteList(ByVal DeleteList As GDeleteList, ByVal UsedBy As Collection) As DialogResult
        Dim List As New ListBox With {.IntegralHeight = False, .Dock = DockStyle.Fill}
        For Each Text As Object In UsedBy
            List.Items.Add(CStr(Text))
        Next
        Dim Panel As New Panel
        Panel.Controls.Add(List)
        Panel.Controls.Add(New Label With {.Text = DeleteList.ObjectCode & " " & Translator.GetGlobalMessage(GDeclaration.EGGUIDglobalMessages.EUsedBy), .Dock = DockStyle.Top, .Height = 24})
        Using Dlg As Form = MakeDialog(Translator.GetGlobalMessage(GDeclaration.EGGUIDglobalMessages.EDelete), Panel, True)
            Dlg.Controls.Find("OK", True)(0).Enabled = DeleteList.EnableDelete
            Return Dlg.ShowDialog()
        End Using
    End Function

    ''' <summary>
    ''' Lets the user pick a day from MinDate to MaxDate into NewDate. Refresh is True when the
    ''' dialog is cancelled, and NewDate is left as it was.
    ''' </summary>
    Public Sub ShowDay(ByVal MinDate As GBDate, ByVal MaxDate As GBDate, ByRef NewDate As GBDate, ByRef Refresh As GBBoolean)
        Dim Calendar As New MonthCalendar With {.MaxSelectionCount = 1}
        If MinDate IsNot Nothing AndAlso Not MinDate.DateIsNull Then Calendar.MinDate = MinDate.Value.Date
        If MaxDate IsNot Nothing AndAlso Not MaxDate.DateIsNull Then Calendar.MaxDate = MaxDate.Value.Date
        Using Dlg As Form = MakeDialog(Translator.GetGlobalMessage(GDeclaration.EGGUIDglobalMessages.EDateApply), Calendar, True)
            Refresh.Value = Dlg.ShowDialog() <> DialogResult.OK
        End Using
        If Not Refresh.Value Then NewDate.Value = Calendar.SelectionStart
    End Sub
#End Region

#Region "Field checks"
    ''' <summary>Shows Field (a label) in red when Valid is False; gives Valid back.</summary>
    Public Function IsFieldValid(ByVal Valid As Boolean, ByVal Field As Control) As Boolean
        Field.ForeColor = If(Valid, SystemColors.ControlText, Color.Red)
        Return Valid
    End Function

    Public Function IsDateFieldValid(ByVal Text As String) As Boolean
        Return IsDate(Text)
    End Function

    Public Function IsIntegerFieldValid(ByVal Text As String) As Boolean
        Dim Value As Integer
        Return Integer.TryParse(Trim(Text), Value)
    End Function

    ''' <summary>
    ''' True when both texts are dates and the first is not after the second; each label is shown
    ''' in red when its date is wrong (the end's also when it comes before the start).
    ''' </summary>
    Public Function IsPeriodFieldValid(ByVal StartText As String, ByVal EndText As String, ByVal StartField As Control, ByVal EndField As Control) As Boolean
        Dim StartOK As Boolean = IsFieldValid(IsDateFieldValid(StartText), StartField)
        Dim EndOK As Boolean = IsDateFieldValid(EndText)
        If StartOK AndAlso EndOK Then EndOK = CDate(StartText) <= CDate(EndText)
        Return IsFieldValid(EndOK, EndField) And StartOK
    End Function
#End Region

#Region "Shared helpers"
    ''' <summary>
    ''' Sends the mail that Param describes through its SMTP server. False when it could not be
    ''' sent.
    ''' </summary>
    Public Shared Function SendToEMail(ByVal Param As MSMailParam) As Boolean
        Try
            Using Mail As New MailMessage()
                Mail.From = New MailAddress(Param.MSMail_From)
                For Each Address As String In Param.MSMail_ToList.Split(New Char() {";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                    Mail.To.Add(Trim(Address))
                Next
                Mail.Subject = Param.MSMail_Subject
                Mail.Body = Param.MSMail_Message
                For Each FileName As String In Param.MSMail_AttachmentName.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
                    Mail.Attachments.Add(New Attachment(FileName))
                Next
                If Param.MSMail_DeliveryNotification Then Mail.DeliveryNotificationOptions = DeliveryNotificationOptions.OnSuccess Or DeliveryNotificationOptions.OnFailure
                Dim Client As New SmtpClient(Param.MSMail_Server, If(Param.MSMail_Port = 0, 25, Param.MSMail_Port))
                Client.EnableSsl = Param.MSMail_SSL
                If Param.MSMail_User <> String.Empty Then Client.Credentials = New Net.NetworkCredential(Param.MSMail_User, Param.MSMail_Password)
                Client.Send(Mail)
            End Using
            Return True
        Catch ex As Exception
            GBGlobal.GB.Error.InitWithString(ex.Message, GBasic.GDeclaration.EErrorLevel.ELError, "GGUI", "SendToEMail", Param.MSMail_Server, ex.GetType().Name)
            Return False
        End Try
    End Function

    ''' <summary>Lets the user choose a picture file; FileName gets it. False when cancelled.</summary>
    Public Shared Function PicBrowser(ByRef FileName As String) As Boolean
        Using Dlg As New OpenFileDialog With {.Filter = "Images|*.bmp;*.jpg;*.jpeg;*.gif;*.png;*.ico|*.*|*.*", .FileName = FileName}
            If Dlg.ShowDialog() <> DialogResult.OK Then Return False
            FileName = Dlg.FileName
        End Using
        Return True
    End Function

    ''' <summary>Lets the user choose a folder, from StartPath; an empty text when cancelled.</summary>
    Public Shared Function ShowFolders(ByVal StartPath As String, ByVal Owner As IWin32Window) As String
        Using Dlg As New FolderBrowserDialog With {.SelectedPath = StartPath}
            If Dlg.ShowDialog(Owner) <> DialogResult.OK Then Return String.Empty
            Return Dlg.SelectedPath
        End Using
    End Function

    ''' <summary>
    ''' Prints Text in Font on the printer of Settings (the default one when Nothing), page after
    ''' page; with Preview, shows the pages first.
    ''' </summary>
    Public Shared Sub PrintText(ByVal Text As String, ByVal Font As Font, ByVal Settings As PrinterSettings, ByVal Preview As Boolean)
        Dim Lines() As String = Text.Replace(vbCrLf, vbLf).Split(CChar(vbLf))
        Dim Line As Integer = 0
        Using Doc As New PrintDocument
            If Settings IsNot Nothing Then Doc.PrinterSettings = Settings
            AddHandler Doc.BeginPrint, Sub() Line = 0
            AddHandler Doc.PrintPage,
                Sub(sender As Object, e As PrintPageEventArgs)
                    Dim Y As Single = e.MarginBounds.Top
                    Do While Line < Lines.Length AndAlso Y + Font.GetHeight(e.Graphics) <= e.MarginBounds.Bottom
                        e.Graphics.DrawString(Lines(Line), Font, Brushes.Black, e.MarginBounds.Left, Y)
                        Y += Font.GetHeight(e.Graphics)
                        Line += 1
                    Loop
                    e.HasMorePages = Line < Lines.Length
                End Sub
            Try
                If Preview Then
                    Using Dlg As New PrintPreviewDialog With {.Document = Doc}
                        Dlg.ShowDialog()
                    End Using
                Else
                    Doc.Print()
                End If
            Catch ex As Exception
                GErrorMessage.DisplaySingleMessage(ex.Message)
            End Try
        End Using
    End Sub
#End Region
End Class
