' STAND-IN for the report renderer's reading of a report file (see GReportDoc.vb). A report file
' here is plain text, one "Key=value" a line (a line starting with ";" is a comment):
'   Parameters=Name,Name...        the values bound, in order, to the query's ? marks: the value
'                                  of the parameter of that name ("Name;value;TRUE"), else the
'                                  text of the formula of that name ("Name='text'")
'   Column=Field;Heading[;Prefix]  a column of the report: the query's Field under the text of
'                                  formula Heading (without a trailing ":"); with Prefix, a value
'                                  v shows the text of formula Prefix & v where there is one
'   Query=...                      the query of the rows; several Query lines are joined
' The query runs on Connect, an ODBC connection string ("DSN=...;UID=...;PWD=...;"; an empty UID or
' PWD leaves the DSN's own).

Friend Module GReportFile
    ''' <summary>The rows of Doc's report file, one column a Column line, captioned by its heading.</summary>
    Friend Function ReadRows(ByVal Doc As GReportDoc) As DataTable
        Dim Names As New List(Of String)
        Dim Cols As New List(Of String())
        Dim Query As String = String.Empty
        For Each Line As String In File.ReadAllLines(Doc.ReportFileName)
            Dim At As Integer = Line.IndexOf("="c)
            If Line.StartsWith(";") OrElse At < 0 Then Continue For
            Dim Value As String = Line.Substring(At + 1).Trim()
            Select Case Line.Substring(0, At).Trim()
                Case "Parameters" : Names.AddRange(Value.Split(","c))
                Case "Column" : Cols.Add(Value.Split(";"c))
                Case "Query" : Query &= " " & Value
            End Select
        Next
        Dim Found As New DataTable
        Using Adapter As New Odbc.OdbcDataAdapter(Query, String.Join(";", Doc.Connect.Split(";"c).Where(Function(P) Not P.Trim().EndsWith("="))))
            For Each Name As String In Names
                Dim Parameter As String = Doc.ParameterFields.Values.FirstOrDefault(Function(P) P.Split(";"c)(0).Trim() = Name.Trim())
                Adapter.SelectCommand.Parameters.AddWithValue(Name, If(Parameter Is Nothing, FormulaText(Doc, Name.Trim()), Parameter.Split(";"c)(1)))
            Next
            Adapter.Fill(Found)
        End Using
        Dim Rows As New DataTable
        For Each Col As String() In Cols
            Dim Heading As String = If(Col.Length > 1, FormulaText(Doc, Col(1)), Nothing)
            Rows.Columns.Add(Col(0)).Caption = If(Heading, Col(0)).TrimEnd(":"c)
        Next
        For Each Row As DataRow In Found.Rows
            Dim Cells As New List(Of Object)
            For Each Col As String() In Cols
                Dim Cell As String = Convert.ToString(Row(Col(0)))
                Cells.Add(If(If(Col.Length > 2, FormulaText(Doc, Col(2) & Cell), Nothing), Cell))
            Next
            Rows.Rows.Add(Cells.ToArray())
        Next
        Return Rows
    End Function

    ''' <summary>The text of Doc's formula Name (GReportDoc.FormulaText); Nothing without one.</summary>
    Private Function FormulaText(ByVal Doc As GReportDoc, ByVal Name As String) As String
        For Each Formula As String In Doc.FFormulas.Values
            Dim At As Integer = Formula.IndexOf("="c)
            If At >= 0 AndAlso Formula.Substring(0, At).Trim().Equals(Name, StringComparison.OrdinalIgnoreCase) Then Return GReportDoc.FormulaText(Formula)
        Next
        Return Nothing
    End Function
End Module
