' Stand-in for the report engine behind GUI.GReportDoc (the Crystal Reports print engine that the
' product drives): prints a report as the plain layout file of the sample describes it. A layout
' is lines of Key=Value: Title= (a heading), then one or more Table= lines each followed by its
' Columns= line (comma list) and an optional OrderBy= line. The engine writes the title, the
' formulas and parameters, then the rows of those tables of the work database.
Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports System.Windows.Forms

Namespace ReportEngine

    Public Class ReportEngine

        ''' <summary>
        ''' Prints layoutFile over the SQLite file dataFile: to a window for destination 0, else to
        ''' outputFile. Returns the printed text. A missing layout or table raises an error.
        ''' </summary>
        Public Shared Function Print(ByVal layoutFile As String, ByVal dataFile As String, ByVal title As String, ByVal windowTitle As String, ByVal formulas As IEnumerable(Of String), ByVal parameters As IEnumerable(Of String), ByVal destination As Integer, ByVal outputFile As String) As String
            Dim text As New StringBuilder
            text.AppendLine(title)
            For Each f In formulas
                If Not String.IsNullOrEmpty(f) Then text.AppendLine("  " & f)
            Next
            For Each p In parameters
                If Not String.IsNullOrEmpty(p) Then text.AppendLine("  " & p)
            Next
            Dim table As String = Nothing
            Using db = SqlStandIn.SqliteDb.Open(dataFile, SqlStandIn.Dialect.Jet)
                Dim lines As New List(Of String)(File.ReadAllLines(SqlStandIn.SqliteDb.NativePath(layoutFile)))
                lines.Add("Table=")
                Dim columns As String = "*", orderBy As String = ""
                For Each line In lines
                    Dim i As Integer = line.IndexOf("="c)
                    If i < 0 Then Continue For
                    Dim key As String = line.Substring(0, i).Trim(), value As String = line.Substring(i + 1).Trim()
                    Select Case key.ToLowerInvariant()
                        Case "title"
                            text.Insert(0, value & Environment.NewLine)
                        Case "columns"
                            columns = value
                        Case "orderby"
                            orderBy = value
                        Case "table"
                            If table IsNot Nothing Then PrintTable(db, table, columns, orderBy, text)
                            table = value
                            columns = "*"
                            orderBy = ""
                    End Select
                Next
            End Using
            If destination = 0 Then
                Dim f As New Form With {.Text = windowTitle, .Width = 900, .Height = 600}
                f.Controls.Add(New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Both, .Font = New Drawing.Font(Drawing.FontFamily.GenericMonospace, 9), .Text = text.ToString()})
                f.Show()
            Else
                Dim path As String = SqlStandIn.SqliteDb.NativePath(outputFile)
                Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
                File.WriteAllText(path, text.ToString())
            End If
            Return text.ToString()
        End Function

        Private Shared Sub PrintTable(ByVal db As SqlStandIn.SqliteDb, ByVal table As String, ByVal columns As String, ByVal orderBy As String, ByVal text As StringBuilder)
            If table = "" Then Return
            Dim sql As String = "SELECT " & columns & " FROM [" & table & "]" & If(orderBy = "", "", " ORDER BY " & orderBy)
            Dim rows As DataTable = db.Query(sql)
            text.AppendLine("[" & table & "]")
            Dim names As New List(Of String)
            For Each c As DataColumn In rows.Columns
                names.Add(c.ColumnName)
            Next
            text.AppendLine(String.Join(" | ", names))
            For Each r As DataRow In rows.Rows
                Dim cells As New List(Of String)
                For Each v In r.ItemArray
                    cells.Add(If(v Is DBNull.Value, "", Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)))
                Next
                text.AppendLine(String.Join(" | ", cells))
            Next
        End Sub

    End Class

End Namespace
