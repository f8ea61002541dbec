' STAND-IN for the report renderer (report documents printed to a viewer, a printer or a file):
' the renderer is not rebuilt. This plain stand-in keeps what the callers give a report (title,
' formulas, parameters, and the rows a report library hands it) and, when Action is set, shows
' them in GReportViewer: the title, the formulas' texts as header lines and the rows, or for a
' graphic type a chart of the figures beside their table. The viewer can save them to a text
' file (SaveText). When ReportFileName names a report file, its rows are read from it: the
' file's query runs on Connect with the parameters' values (format in GReportFile.vb).

''' <summary>A report to show: see the note at the top of this file.</summary>
Public Class GReportDoc
    Public ReportTitle As String = String.Empty
    Public WindowTitle As String = String.Empty
    Public WindowState As FormWindowState = FormWindowState.Normal
    Public Destination As GReportViewer.DestinationEnum = GReportViewer.DestinationEnum.EWindow
    Public ReportFileName As String = String.Empty
    Public Connect As String = String.Empty
    ''' <summary>The rows of the report, as the report library made them.</summary>
    Public DataSource As DataTable
    ''' <summary>0 for a table; another value for a chart of the figures.</summary>
    Public GraphicType As Integer

    Private ReadOnly mFormulas As New GReportSlots
    Private ReadOnly mParameters As New GReportSlots

    ''' <summary>The formulas, by slot: "Name='text'".</summary>
    Public ReadOnly Property FFormulas() As GReportSlots
        Get
            Return mFormulas
        End Get
    End Property

    Public Sub set_FFormulas(ByVal Index As Integer, ByVal Formula As String)
        mFormulas(Index) = Formula
    End Sub

    ''' <summary>The parameters, by slot: "Name;value;TRUE".</summary>
    Public ReadOnly Property ParameterFields() As GReportSlots
        Get
            Return mParameters
        End Get
    End Property

    Public Sub set_ParameterFields(ByVal Index As Integer, ByVal Parameter As String)
        mParameters(Index) = Parameter
    End Sub

    ''' <summary>Clears what an earlier report left.</summary>
    Public Sub Reset()
        mFormulas.Clear()
        mParameters.Clear()
        DataSource = Nothing
        GraphicType = 0
    End Sub

    ''' <summary>Setting 1 shows the report.</summary>
    Public WriteOnly Property Action() As Integer
        Set(ByVal Value As Integer)
            If Value <> 1 Then Exit Property
            If File.Exists(ReportFileName) Then DataSource = GReportFile.ReadRows(Me)
            GReportViewer.Display(Me)
        End Set
    End Property

    ''' <summary>The text of a formula: "Name='a ''b'''" gives "a 'b'".</summary>
    Friend Shared Function FormulaText(ByVal Formula As String) As String
        Dim Text As String = Formula.Substring(Formula.IndexOf("="c) + 1).Trim()
        If Text.Length >= 2 AndAlso Text.StartsWith("'") AndAlso Text.EndsWith("'") Then Text = Text.Substring(1, Text.Length - 2).Replace("''", "'")
        Return Text
    End Function

    ''' <summary>
    ''' The header lines: the text of each formula, in slot order, and of each parameter
    ''' ("Name: value").
    ''' </summary>
    Friend Function HeaderLines() As List(Of String)
        Dim Lines As New List(Of String)
        For Each Formula As String In mFormulas.Values
            Dim Text As String = FormulaText(Formula)
            If Text <> String.Empty Then Lines.Add(Text)
        Next
        For Each Parameter As String In mParameters.Values
            Dim Parts() As String = Parameter.Split(";"c)
            Lines.Add(Parts(0) & ": " & If(Parts.Length > 1, Parts(1), String.Empty))
        Next
        Return Lines
    End Function

    ''' <summary>Writes the title, the header lines and the rows (tab-separated) to FileName.</summary>
    Friend Sub SaveText(ByVal FileName As String)
        Using W As New StreamWriter(FileName, False, Text.Encoding.UTF8)
            W.WriteLine(ReportTitle)
            W.WriteLine()
            For Each Line As String In HeaderLines()
                W.WriteLine(Line)
            Next
            If DataSource Is Nothing Then Exit Sub
            W.WriteLine()
            Dim Cells As New List(Of String)
            For Each Col As DataColumn In DataSource.Columns
                Cells.Add(Col.Caption)
            Next
            W.WriteLine(String.Join(vbTab, Cells))
            For Each Row As DataRow In DataSource.Rows
                Cells.Clear()
                For Each Value As Object In Row.ItemArray
                    Cells.Add(Convert.ToString(Value))
                Next
                W.WriteLine(String.Join(vbTab, Cells))
            Next
        End Using
    End Sub
End Class

''' <summary>Texts by slot number, in slot order.</summary>
Public Class GReportSlots
    Inherits SortedDictionary(Of Integer, String)

    Default Public Shadows Property Item(ByVal Index As Integer) As String
        Get
            Dim Text As String = String.Empty
            TryGetValue(Index, Text)
            Return Text
        End Get
        Set(ByVal Value As String)
            MyBase.Item(Index) = Value
        End Set
    End Property
End Class
