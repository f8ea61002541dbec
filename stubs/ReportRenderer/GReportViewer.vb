' STAND-IN for the report renderer's viewer window: see GReportDoc.vb.

''' <summary>
''' Shows a GReportDoc: its title, header lines and rows, or a chart of the figures for a
''' graphic type; Save writes them to a text file.
''' </summary>
Public Class GReportViewer
    Inherits Form

    ''' <summary>Where a report goes; each destination the callers name opens this viewer.</summary>
    Public Enum DestinationEnum
        EWindow = 0
        RPTPreview = 0
        ToViewerMaximzed = 0
    End Enum

    Private ReadOnly Doc As GReportDoc

    Public Sub New(ByVal Doc As GReportDoc)
        Me.Doc = Doc
        Text = If(Doc.WindowTitle <> String.Empty, Doc.WindowTitle, Doc.ReportTitle)
        WindowState = Doc.WindowState
        Size = New Size(760, 540)
        Dim Header As New Label With {.Dock = DockStyle.Top, .AutoSize = True, .Padding = New Padding(6), .Text = Doc.ReportTitle & vbLf & String.Join(vbLf, Doc.HeaderLines())}
        Header.Font = New Font(Font.FontFamily, 10)
        Dim Save As New Button With {.Text = "Save", .Dock = DockStyle.Bottom}
        AddHandler Save.Click, AddressOf Save_Click
        If Doc.DataSource IsNot Nothing Then
            Dim Grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .DataSource = Doc.DataSource}
            ' The columns are headed by their captions, as SaveText writes them.
            AddHandler Grid.DataBindingComplete, Sub()
                                                     For Each Col As DataGridViewColumn In Grid.Columns
                                                         Col.HeaderText = Doc.DataSource.Columns(Col.DataPropertyName).Caption
                                                     Next
                                                 End Sub
            Controls.Add(Grid)
            If Doc.GraphicType <> 0 Then
                Dim Chart As New Panel With {.Dock = DockStyle.Top, .Height = 260, .BackColor = Color.White}
                AddHandler Chart.Paint, AddressOf Chart_Paint
                Controls.Add(Chart)
            End If
        End If
        Controls.Add(Header)
        Controls.Add(Save)
    End Sub

    ''' <summary>Opens the viewer of Doc.</summary>
    Friend Shared Sub Display(ByVal Doc As GReportDoc)
        Dim Viewer As New GReportViewer(Doc)
        Viewer.Show()
    End Sub

    Private Sub Save_Click(ByVal sender As Object, ByVal e As EventArgs)
        Using Dlg As New SaveFileDialog With {.Filter = "*.txt|*.txt", .FileName = "Report.txt"}
            If Dlg.ShowDialog(Me) = DialogResult.OK Then Doc.SaveText(Dlg.FileName)
        End Using
    End Sub

    ''' <summary>
    ''' One bar per row: its first column names it, its last numeric column gives the height.
    ''' </summary>
    Private Sub Chart_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        Dim Rows As DataTable = Doc.DataSource
        Dim ValueCol As Integer = -1
        For C As Integer = Rows.Columns.Count - 1 To 1 Step -1
            If Rows.Rows.Count > 0 AndAlso IsNumeric(Rows.Rows(0)(C)) Then ValueCol = C : Exit For
        Next
        If ValueCol < 0 OrElse Rows.Rows.Count = 0 Then Exit Sub
        Dim Max As Double = 0
        For Each R As DataRow In Rows.Rows
            If IsNumeric(R(ValueCol)) Then Max = Math.Max(Max, Math.Abs(CDbl(R(ValueCol))))
        Next
        If Max = 0 Then Max = 1
        Dim Area As Rectangle = CType(sender, Control).ClientRectangle
        Dim BarWidth As Single = CSng((Area.Width - 20) / Rows.Rows.Count)
        For I As Integer = 0 To Rows.Rows.Count - 1
            Dim V As Double = If(IsNumeric(Rows.Rows(I)(ValueCol)), Math.Abs(CDbl(Rows.Rows(I)(ValueCol))), 0)
            Dim H As Single = CSng((Area.Height - 40) * V / Max)
            e.Graphics.FillRectangle(Brushes.SteelBlue, 10 + I * BarWidth + 2, Area.Height - 20 - H, BarWidth - 4, H)
            e.Graphics.DrawString(Convert.ToString(Rows.Rows(I)(0)), Font, Brushes.Black, 10 + I * BarWidth, Area.Height - 18)
        Next
    End Sub
End Class
