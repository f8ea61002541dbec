''' <summary>
''' Shows the text of the file at FilePath in a text box, titled by a message looked up for FileType
''' plus any AdditionalTitle, so callers must set these fields before the form loads. Load reads the
''' whole file and fills the box only when it has fewer than 32000 characters; otherwise it shows a
''' too-long message and opens the file in Write.exe. The buttons close the form, print the title
''' with the box text, or copy the file to a chosen .txt path.
''' </summary>
Friend Class frmFileExp
#Region "Declaration"
	Inherits System.Windows.Forms.Form

    Public FileType As GDeclaration.EFileType
    Public FilePath As String
    Public AdditionalTitle As String

    ''' <summary>
    ''' Keys for the captions and messages of this form within its FindMessage domain.
    ''' </summary>
    Private Enum EfrmFileExp
        EcmdOK = 1
        EcmdPrint = 2
        EmsgFileTooLong = 3
        EcmdSaveAs = 4
        EfileFilter = 5
    End Enum
#End Region

#Region "Load/Show"
    ''' <summary>
    ''' Called first in Load, so the captions are set even if reading the file fails.
    ''' </summary>
    Private Sub LoadMessage()
        'Title
        Me.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDFileType, CShort(FileType)) & IIf(AdditionalTitle = "", "", " - " & AdditionalTitle)
        cmdOK.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmFileExp, EfrmFileExp.EcmdOK)
        cmdPrint.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmFileExp, EfrmFileExp.EcmdPrint)
        cmdSaveAs.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmFileExp, EfrmFileExp.EcmdSaveAs) & "..."
    End Sub
#End Region

#Region "Click event"
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		Me.Close()
	End Sub

    Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrint.Click
        Dim sText As String

        Me.Cursor = Cursors.WaitCursor

        ' Printed text is the title, a blank line, then the box contents.
        sText = Me.Text & vbNewLine & vbNewLine & Me.txtFileExp.Text
        GUI.GGUI.PrintText(sText, Me.txtFileExp.Font, Nothing, False)

        Me.Cursor = Cursors.Default
    End Sub

    Private Sub cmdSaveAs_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSaveAs.Click
        Dim cdlFile As New SaveFileDialog

        With cdlFile
            .Filter = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmFileExp, EfrmFileExp.EfileFilter) & " (*.txt)|*.txt"
            .CheckPathExists = True
            .OverwritePrompt = True

            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                ' Copies the file on disk rather than the box text, so a file over the limit is
                ' still saved in full.
                If Not GBasicGBGlobal_definst.GB.CopyFile(Me.FilePath, .FileName, False) Then
                    GUI.GErrorMessage.Display(GGlobal.GGEXPI.Error, True, "", "", Nothing)
                End If
            Else
                Exit Sub
            End If
        End With
    End Sub
#End Region

    Private Sub frmFileExp_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim lLength As Integer

        Try
            Dim strInput As System.IO.StreamReader
            Dim strText As String

            ' The designer size becomes the minimum, so the form can only grow.
            Me.MinimumSize = Me.Size

            Call LoadMessage()

            ' True lets the reader detect the encoding from a byte order mark.
            strInput = New System.IO.StreamReader(Me.FilePath, True)
            strText = strInput.ReadToEnd
            strInput.Close()

            lLength = strText.Length
            ' A 40000-character file leaves the box empty, which the check below then catches.
            If lLength < 32000 Then
                Me.txtFileExp.Text = strText
            End If

            Me.cmdSaveAs.Enabled = (lLength > 0)
            ' Print needs the file's text in the box (under the limit) and at least one installed printer.
            Me.cmdPrint.Enabled = ((lLength > 0) And (lLength < 32000) And (System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count > 0))

            ' A non-empty file with an empty box means the text was over the limit.
            If (lLength > 0) And (Me.txtFileExp.Text = vbNullString) Then
                Me.txtFileExp.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmFileExp, EfrmFileExp.EmsgFileTooLong)
                Shell("Write.exe """ & Me.FilePath & """", AppWinStyle.MaximizedFocus)
            End If
        Catch ex As Exception
            ' A read failure, such as a missing file, shows its message and leaves the form open.
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub
End Class
