Imports System.IO
Imports GBasic

Namespace GGExport

    ''' <summary>
    ''' A batch of exports (table ExportBatch of the export database): its exports run in order for
    ''' the days FromDate to ToDate when it needs dates; each writes its file, takes its counter's
    ''' next number, and the batch records the last day run. Failures fill GB.Error.
    ''' </summary>
    Public Class GBatch

        Public Code As New GBString
        Public AllowAutomatic As New GBBoolean
        ''' <summary>
        ''' A plain Boolean copied from a GBBoolean in Find; it decides both the date filter in
        ''' RunExport and which day Run records.
        ''' </summary>
        Public NeedDates As Boolean
        ''' <summary>
        ''' LastRun, FromDate and ToDate are Friend so GGExportEngine can set the dates before Run,
        ''' as SetDefaultRunningDates and RunBatch do.
        ''' </summary>
        Friend LastRun As New GBDate
        Friend FromDate As New GBDate
        Friend ToDate As New GBDate
        ''' <summary>The rows written by the last run.</summary>
        Friend Rows As Integer
        ''' <summary>
        ''' The comma-separated export codes read by Find, empty when the column is null; with an
        ''' empty list Run writes no file but still records the day.
        ''' </summary>
        Private mExports As String = ""

        ''' <summary>Reads the batch of that code from the company's export database; False when there is none.</summary>
        Public Function Find(ByRef companyCode As GBString, ByRef code As GBString) As Boolean
            ' Only the code filters the query; companyCode appears in the failure message alone,
            ' the database being whichever one GGEXP has open.
            Dim t As DataTable = GGEXP.Query("SELECT Code, AllowAutomatic, NeedDates, LastRun, Exports FROM ExportBatch WHERE Code=@p0", code.Value)
            If t Is Nothing Then Return False
            If t.Rows.Count = 0 Then Return Fail("Unknown batch " & code.Value & " for company " & companyCode.Value & ".")
            Dim r As DataRow = t.Rows(0)
            Me.Code.SQLToVB(r("Code"))
            AllowAutomatic.SQLToVB(r("AllowAutomatic"))
            Dim need As New GBBoolean
            need.SQLToVB(r("NeedDates"))
            NeedDates = need.Value
            LastRun.SQLToVB(r("LastRun"))
            mExports = If(IsDBNull(r("Exports")), "", CStr(r("Exports")))
            Return True
        End Function

        ''' <summary>Runs the exports in order, then records the last day run (today when no dates are needed).</summary>
        Public Function Run() As Boolean
            ' Reset so Rows counts only this run; each RunExport adds its file's lines.
            Rows = 0
            For Each c As String In Split(mExports, ",")
                ' Blank entries are skipped, so "A, ,B" runs A then B; the first failing export
                ' stops the batch before LastRun is touched, while the files and counters of
                ' earlier exports stay as written.
                If Trim(c) <> "" AndAlso Not RunExport(Trim(c)) Then Return False
            Next
            ' With dates the recorded day is ToDate's day without its time; otherwise it is today.
            Dim last As Date = If(NeedDates, ToDate.Value.Date, Today)
            If Not GGEXP.Execute("UPDATE ExportBatch SET LastRun=@p0 WHERE Code=@p1", last, Code.Value) Then Return False
            ' Set in memory only after the UPDATE succeeds, so a failed UPDATE leaves both copies
            ' as they were.
            LastRun.Value = last
            Dim log As New GLogFile
            log.Init(GBGlobal.GB.G7Path & "\log\GUIGGExport.log")
            log.Log("Batch " & Code.Value & ": " & Rows & " rows written.", True, True)
            log.CloseLog()
            Return True
        End Function

        ''' <summary>Writes the file of one export: the rows of its table export (in the dates, within its limit), formatted by its lines.</summary>
        Private Function RunExport(ByVal code As String) As Boolean
            Dim def As DataTable = GGEXP.Query("SELECT e.FileName, e.Separator, e.LimitCode, e.CounterCode, t.SourceTable, t.DateColumn, t.DataSource FROM ExportDef e INNER JOIN TableExp t ON t.Code=e.TableExpCode WHERE e.Code=@p0", code)
            If def Is Nothing Then Return False
            If def.Rows.Count = 0 Then Return Fail("Unknown export " & code & " or its table export.")
            Dim d As DataRow = def.Rows(0)
            Dim lines As DataTable = GGEXP.Query("SELECT SourceColumn, Width, Format, TranslationCode FROM ExportLine WHERE ExportCode=@p0 ORDER BY Position", code)
            Dim translations As DataTable = GGEXP.Query("SELECT Code, SourceValue, TargetValue FROM Translation")
            If lines Is Nothing OrElse translations Is Nothing Then Return False

            Dim where As New List(Of String)
            Dim values As New List(Of Object)
            ' A half-open range on the date column: a run from day D1 to D3 takes rows from D1
            ' 00:00 up to, but not including, D4 00:00, so times during D3 are included.
            If NeedDates AndAlso Text(d("DateColumn")) <> "" Then
                where.Add("[" & Text(d("DateColumn")) & "]>=@p0 AND [" & Text(d("DateColumn")) & "]<@p1")
                values.Add(FromDate.Value.Date)
                values.Add(ToDate.Value.Date.AddDays(1))
            End If
            If Text(d("LimitCode")) <> "" Then
                Dim limit As DataTable = GGEXP.Query("SELECT ColumnName, Value FROM ExportLimit WHERE Code=@p0", Text(d("LimitCode")))
                If limit Is Nothing Then Return False
                If limit.Rows.Count = 0 Then Return Fail("Unknown limit " & Text(d("LimitCode")) & ".")
                ' The parameter index follows the values already added: @p0 with no date filter,
                ' @p2 after the two date parameters.
                where.Add("[" & Text(limit.Rows(0)("ColumnName")) & "]=@p" & values.Count)
                values.Add(Text(limit.Rows(0)("Value")))
            End If
            Dim sql As String = "SELECT * FROM [" & Text(d("SourceTable")) & "]" & If(where.Count > 0, " WHERE " & String.Join(" AND ", where), "")
            Dim source As DataTable
            ' No DataSource reads the export database itself; otherwise a GMDB is opened on that
            ' name for this one query and disposed by Using.
            If Text(d("DataSource")) = "" Then
                source = GGEXP.Query(sql, values.ToArray())
            Else
                Using db As New GMDB
                    If Not db.Init(Text(d("DataSource"))) Then Return Fail("The data source " & Text(d("DataSource")) & " cannot be opened.")
                    source = db.Query(sql, values.ToArray())
                End Using
            End If
            If source Is Nothing Then Return False

            Dim number As String = ""
            If Text(d("CounterCode")) <> "" Then
                Dim counter As DataTable = GGEXP.Query("SELECT Value FROM NumCounter WHERE Code=@p0", Text(d("CounterCode")))
                If counter Is Nothing Then Return False
                If counter.Rows.Count = 0 Then Return Fail("Unknown counter " & Text(d("CounterCode")) & ".")
                ' The next number is the stored value plus one, e.g. 41 gives "42"; it is stored
                ' back at once, so a later failure in this export still uses it up.
                number = CStr(CLng(counter.Rows(0)(0)) + 1)
                If Not GGEXP.Execute("UPDATE NumCounter SET Value=@p0 WHERE Code=@p1", CLng(number), Text(d("CounterCode"))) Then Return False
            End If

            ' {counter} becomes the number, or nothing when there is no counter; {date} becomes
            ' ToDate, or today, as yyyyMMdd.
            Dim file As String = Text(d("FileName")).Replace("{counter}", number).Replace("{date}", If(NeedDates, ToDate.Value, Today).ToString("yyyyMMdd"))
            file = GGBasic.NativePath(file)
            ' A relative name is placed under GPath.
            If Not Path.IsPathRooted(file) Then file = GGBasic.NativePath(GBGlobal.GB.GPath & "\" & file)
            Dim separator As String = Text(d("Separator"))
            Dim output As New List(Of String)
            For Each row As DataRow In source.Rows
                Dim fields As New List(Of String)
                For Each l As DataRow In lines.Rows
                    Dim v As Object = row(Text(l("SourceColumn")))
                    ' A null gives an empty field; otherwise the line's Format pattern goes
                    ' through VB's Format, or CStr when it has none.
                    Dim s As String = If(IsDBNull(v), "", If(Text(l("Format")) <> "", Format(v, Text(l("Format"))), CStr(v)))
                    If Text(l("TranslationCode")) <> "" Then
                        ' Rows are tested in table order against the value as changed so far, so
                        ' rows A to B then B to C turn A into C.
                        For Each t As DataRow In translations.Rows
                            If Text(t("Code")) = Text(l("TranslationCode")) AndAlso Text(t("SourceValue")) = s Then s = Text(t("TargetValue"))
                        Next
                    End If
                    ' Fixed width applies only with no separator and a width set: "AB" at width 4
                    ' becomes "AB  ", "ABCDEF" becomes "ABCD".
                    If separator = "" AndAlso Not IsDBNull(l("Width")) Then s = Left(s.PadRight(CInt(l("Width"))), CInt(l("Width")))
                    fields.Add(s)
                Next
                output.Add(String.Join(separator, fields))
            Next
            Try
                ' WriteAllLines replaces an existing file of that name; any I/O error becomes the
                ' failure message.
                Directory.CreateDirectory(Path.GetDirectoryName(file))
                System.IO.File.WriteAllLines(file, output)
            Catch ex As Exception
                Return Fail(ex.Message)
            End Try
            ' Counted only once the file is written.
            Rows += output.Count
            Return True
        End Function

        Private Shared Function Text(ByVal v As Object) As String
            Return If(IsDBNull(v) OrElse v Is Nothing, "", CStr(v))
        End Function

        Private Function Fail(ByVal message As String) As Boolean
            ' Every failure is recorded under GBatch.Run with the batch's current Code, which Find
            ' has not yet set when it fails on an unknown code.
            GBGlobal.GB.Error.InitWithString(message, GBasic.GDeclaration.EErrorLevel.EError, "GBatch", "Run", Code.Value)
            Return False
        End Function

    End Class

End Namespace
