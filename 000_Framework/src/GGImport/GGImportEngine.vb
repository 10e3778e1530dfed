Imports System.Globalization
Imports System.IO
Imports GBasic
Imports GData

Namespace GGImport

    ''' <summary>
    ''' The import engine. Its definitions are kept in the company's import database (the data
    ''' source GPath\INI\GGImport.ini [Database] GGImport names, followed by the company code):
    ''' ImportDef (an import: its source file under GPath, CSV or FIXED, separator, target table, and
    ''' the data source of that table, as G7Path\odbc.ini names it; none: this database),
    ''' ImportLine (a source field: its number or start and length, the target column, its type
    ''' TEXT, INTEGER, NUMBER or DATE, its translation), Translation (a source value to a target value),
    ''' Builder (a target column composed of source fields: "{1} {2}"), ImportBatch (imports run in
    ''' the order listed). An import writes its target rows in one transaction.
    ''' Failures fill GB.Error.
    ''' </summary>
    Public Class GGImportEngine
        Inherits GDBGlobal

        ''' <summary>
        ''' Replaced in InitAfterConnect; ShowList asks it for the SEUpdate right.
        ''' </summary>
        Private mCashier As New GCashier
        ''' <summary>
        ''' The last run's outcome line, set by Run and read both by the list's runner and by
        ''' RunAutomatic.
        ''' </summary>
        Private mOutcome As String = ""

        Public Sub New()
            MyBase.New("GGImport", True)
        End Sub

        ''' <summary>Starts GB; an automatic run (no login) starts GD too.</summary>
        Public Function Init(ByVal automatic As Boolean) As Boolean
            If Not GBGlobal.GB.Initialized AndAlso Not GBGlobal.GB.Init() Then Return False
            ' An interactive run stops after GB; only an automatic one also starts GD.
            Return Not automatic OrElse GDGlobal.GD.Init()
        End Function

        ''' <summary>Keeps the cashier (for the rights) and opens the import database of the company.</summary>
        Public Sub InitAfterConnect(ByVal cashier As GCashier, ByVal cashDesk As GCashDesk, ByVal company As GCompany)
            mCashier = cashier
            InitCompany(company.Code.Value)
        End Sub

        Public Function GetPluralObjectName(ByVal what As GDeclaration.EObjectName) As String
            Select Case what
                Case GDeclaration.EObjectName.oBatch : Return "Batches"
                Case GDeclaration.EObjectName.oImport : Return "Imports"
                Case GDeclaration.EObjectName.oLine : Return "Lines"
                Case GDeclaration.EObjectName.oBuilder : Return "Builders"
                ' Case Else covers oTranslation and any value outside the enum.
                Case Else : Return "Translations"
            End Select
        End Function

        Public Sub ShowBatchList()
            ShowList(GDeclaration.EObjectName.oBatch, "ImportBatch", 1, True)
        End Sub

        Public Sub ShowImportList()
            ShowList(GDeclaration.EObjectName.oImport, "ImportDef", 1, True)
        End Sub

        Public Sub ShowLineList()
            ShowList(GDeclaration.EObjectName.oLine, "ImportLine", 2, False)
        End Sub

        Public Sub ShowTranslationList()
            ShowList(GDeclaration.EObjectName.oTranslation, "Translation", 2, False)
        End Sub

        Public Sub ShowBuilderList()
            ShowList(GDeclaration.EObjectName.oBuilder, "Builder", 2, False)
        End Sub

        Private Sub ShowList(ByVal what As GDeclaration.EObjectName, ByVal table As String, ByVal keys As Integer, ByVal withRun As Boolean)
            Dim runner As Func(Of String, String) = Nothing
            ' The runner gives the list the outcome line, followed by the GB.Error text when Run
            ' fails.
            If withRun Then runner = Function(code As String) If(Run(code), mOutcome, mOutcome & vbCrLf & GBGlobal.GB.Error.ToString())
            Call New GUI.frmDefinitionList(Me, GetPluralObjectName(what), table, keys, mCashier.Allow("SEUpdate"), runner).ShowInMain()
        End Sub

        ''' <summary>Runs the batch or import of that code and logs the outcome (G7Path\log\GUIGGImport.log).</summary>
        Public Function RunAutomatic(ByVal code As String) As Boolean
            ' The log is written whether the run succeeds or fails.
            Dim ok As Boolean = Run(code)
            Dim log As New GLogFile
            log.Init(GBGlobal.GB.G7Path & "\log\GUIGGImport.log")
            log.Log(mOutcome & If(ok, "", " " & GBGlobal.GB.Error.ToString()), True, True)
            log.CloseLog()
            Return ok
        End Function

        ''' <summary>Runs the batch of that code (its imports in order), else the import of that code.</summary>
        Private Function Run(ByVal code As String) As Boolean
            Dim total As Integer
            Dim batch As DataTable = Query("SELECT Imports FROM ImportBatch WHERE Code=@p0", code)
            ' Set before any work so that an early failure already has an outcome line.
            mOutcome = "Import " & code & " failed."
            If batch Is Nothing Then Return False
            ' A batch of that code takes precedence and its comma list is run; when no batch row
            ' exists, the code is run as a single import.
            Dim codes As String() = If(batch.Rows.Count > 0, Split(CStr(batch.Rows(0)(0)), ","), New String() {code})
            For Each c As String In codes
                Dim count As Integer
                ' Each import runs in its own transaction, so when one fails the imports before it
                ' stay written and only the failing one writes nothing.
                If Not RunImport(Trim(c), count) Then
                    mOutcome = "Import " & Trim(c) & " failed, nothing written."
                    Return False
                End If
                total += count
            Next
            mOutcome = "Import " & code & ": " & total & " rows written."
            Return True
        End Function

        ''' <summary>Reads the source file of the import, maps, translates, builds and writes its rows in one transaction.</summary>
        Private Function RunImport(ByVal code As String, ByRef count As Integer) As Boolean
            Dim def As DataTable = Query("SELECT SourceFile, Format, Separator, TargetTable, DataSource FROM ImportDef WHERE Code=@p0", code)
            If def Is Nothing Then Return False
            If def.Rows.Count = 0 Then Return Fail("Unknown import " & code & ".", code)
            ' Ordered by Field, which fixes both the column order of the INSERT and the order in
            ' which values are added for each record.
            Dim lines As DataTable = Query("SELECT Field, TargetColumn, Start, Length, Type, TranslationCode FROM ImportLine WHERE ImportCode=@p0 ORDER BY Field", code)
            Dim builders As DataTable = Query("SELECT TargetColumn, Pattern FROM Builder WHERE ImportCode=@p0", code)
            Dim translations As DataTable = Query("SELECT Code, SourceValue, TargetValue FROM Translation")
            If lines Is Nothing OrElse builders Is Nothing OrElse translations Is Nothing Then Return False
            Dim d As DataRow = def.Rows(0)
            Dim source As String = CStr(d("SourceFile"))
            source = GGBasic.NativePath(source)
            If Not Path.IsPathRooted(source) Then source = GGBasic.NativePath(GBGlobal.GB.GPath & "\" & source)
            ' A missing source file fails before any transaction begins.
            If Not File.Exists(source) Then Return Fail("The source file " & source & " does not exist.", code)
            Dim fixedWidth As Boolean = UCase(CStr(d("Format"))) = "FIXED"
            ' A null or empty separator falls back to ";".
            Dim separator As String = If(IsDBNull(d("Separator")) OrElse CStr(d("Separator")) = "", ";", CStr(d("Separator")))

            Dim columns As New List(Of String)
            Dim names As New List(Of String)
            For Each l As DataRow In lines.Rows
                columns.Add("[" & CStr(l("TargetColumn")) & "]")
            Next
            For Each b As DataRow In builders.Rows
                columns.Add("[" & CStr(b("TargetColumn")) & "]")
            Next
            ' One parameter per column, line columns first: three lines and one builder give @p0
            ' to @p3, with the builder's value last.
            For i As Integer = 0 To columns.Count - 1
                names.Add("@p" & i)
            Next
            Dim sql As String = "INSERT INTO [" & CStr(d("TargetTable")) & "] (" & String.Join(",", columns) & ") VALUES (" & String.Join(",", names) & ")"

            ' The whole file is read into memory first, decoded with Encoding.Default.
            Dim records As String() = File.ReadAllLines(source, Text.Encoding.Default)
            ' DB is the engine's own import database; a named DataSource gets its own GMDB,
            ' disposed at the end.
            Dim target As GMDB = DB
            Dim dataSource As String = If(IsDBNull(d("DataSource")), "", CStr(d("DataSource")))
            If dataSource <> "" Then
                target = New GMDB
                If Not target.Init(dataSource) Then Return Fail("The data source " & dataSource & " cannot be opened.", code)
            End If
            ' Covers a Nothing DB as well as a refused transaction; neither case calls Fail.
            Dim ok As Boolean = target IsNot Nothing AndAlso target.BeginTransaction()
            If Not ok Then Return False
            count = 0
            For n As Integer = 0 To records.Length - 1
                ' Blank records are skipped and not counted, while n still counts them, so the
                ' line number in an error matches the file's.
                If Trim(records(n)) = "" Then Continue For
                Dim fields As New Dictionary(Of Integer, String)
                Dim parts As String() = records(n).Split(New String() {separator}, StringSplitOptions.None)
                Dim values As New List(Of Object)
                For Each l As DataRow In lines.Rows
                    Dim field As Integer = CInt(l("Field"))
                    Dim v As String
                    If fixedWidth Then
                        ' Mid is 1-based: Start 1 with Length 5 takes the first five characters,
                        ' and a record shorter than Start gives an empty value.
                        v = Mid(records(n), CInt(l("Start")), CInt(l("Length")))
                    Else
                        ' Field is 1-based, and a record with fewer fields gives empty text, e.g.
                        ' "a;b" read for field 3.
                        v = If(field <= parts.Length, parts(field - 1), "")
                    End If
                    v = Trim(v)
                    ' Builders see the trimmed value from before translation.
                    fields(field) = v
                    If Not IsDBNull(l("TranslationCode")) AndAlso CStr(l("TranslationCode")) <> "" Then
                        ' Quotes in the code are doubled for the filter; each matching row is
                        ' applied to the value as changed so far.
                        For Each t As DataRow In translations.Select("Code='" & CStr(l("TranslationCode")).Replace("'", "''") & "'")
                            If CStr(t("SourceValue")) = v Then v = CStr(t("TargetValue"))
                        Next
                    End If
                    Dim value As Object = Nothing
                    ' A null Type is treated as text.
                    If Not Convert(v, If(IsDBNull(l("Type")), "", UCase(CStr(l("Type")))), value) Then
                        ' Fail sets ok to False; the inner loop ends here and the record loop ends
                        ' at the check below, before any INSERT for this record.
                        ok = Fail("Line " & (n + 1) & ", field " & field & ": '" & v & "' is not a " & LCase(CStr(l("Type"))) & ".", code)
                        Exit For
                    End If
                    values.Add(value)
                Next
                If Not ok Then Exit For
                For Each b As DataRow In builders.Rows
                    Dim built As String = CStr(b("Pattern"))
                    ' Each {n} is replaced by field n's value, and a placeholder with no such
                    ' field stays as written, e.g. "{1} {2}" with fields A and B gives "A B".
                    For Each f As KeyValuePair(Of Integer, String) In fields
                        built = built.Replace("{" & f.Key & "}", f.Value)
                    Next
                    values.Add(built)
                Next
                ' The first refused INSERT stops the import.
                ok = target.Execute(sql, values.ToArray())
                If Not ok Then Exit For
                ' Run adds count to its total only when the import succeeds.
                count += 1
            Next
            ' The transaction is ended with ok, so all of this import's rows stand or fall
            ' together.
            target.EndTransaction(ok)
            ' Only a GMDB opened here is disposed; the engine's own DB stays open.
            If dataSource <> "" Then target.Dispose()
            Return ok
        End Function

        ''' <summary>The value of a source text for a column of that type; False when it does not convert.</summary>
        Private Shared Function Convert(ByVal text As String, ByVal type As String, ByRef value As Object) As Boolean
            Select Case type
                Case "INTEGER"
                    Dim i As Long
                    ' Whole numbers only: "12" passes, "1.5" fails.
                    If Not Long.TryParse(text, i) Then Return False
                    value = i
                Case "NUMBER"
                    Dim x As Double
                    ' A comma is read as the decimal point: "3,5" gives 3.5, but "1.234,5" becomes
                    ' "1.234.5" and fails.
                    If Not Double.TryParse(text.Replace(",", "."), NumberStyles.Float, CultureInfo.InvariantCulture, x) Then Return False
                    value = x
                Case "DATE"
                    Dim t As Date
                    ' Exactly one of three patterns, year-month-day with dashes or day.month.year
                    ' with dots or slashes; any time part fails.
                    If Not Date.TryParseExact(text, New String() {"yyyy-MM-dd", "dd.MM.yyyy", "dd/MM/yyyy"}, CultureInfo.InvariantCulture, DateTimeStyles.None, t) Then Return False
                    value = t
                Case Else
                    ' TEXT and any unknown type keep the text as it is, empty included.
                    value = text
            End Select
            Return True
        End Function

        Private Function Fail(ByVal text As String, ByVal code As String) As Boolean
            ' Every failure is recorded under GGImport.Run with the import code, wherever it came
            ' from.
            GBGlobal.GB.Error.InitWithString(text, GBasic.GDeclaration.EErrorLevel.EError, "GGImport", "Run", code)
            Return False
        End Function

    End Class

End Namespace
