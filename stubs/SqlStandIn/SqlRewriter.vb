' Stand-in for the SQL dialects of the Jet engine (Access files) and of SQL Server: the code's SQL
' stays as written, and this turns the constructs SQLite lacks into SQLite's own SQL just before a
' statement runs.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Namespace SqlStandIn

    ''' <summary>
    ''' Rewrites one SQL text of a dialect for SQLite. Only what SQLite lacks changes:
    ''' date literals (Jet #mm/dd/yyyy hh:nn:ss#, T-SQL 'yyyymmdd hh:mm:ss') become ISO text, the form
    ''' dates are stored in, and the null date (1/1/0001, the framework's empty date) becomes NULL, where
    ''' = and &lt;&gt; outside an UPDATE's SET list become IS [NOT] NULL;
    ''' + between text operands becomes ||; SELECT TOP n becomes LIMIT n; parenthesised UNION members
    ''' lose their parentheses; DELETE * loses its *; Jet's UPDATE a, b SET and T-SQL's qualified SET
    ''' columns become SQLite's UPDATE a SET col=... FROM b; Jet's "table IN 'file'" reads the table
    ''' of another file (attached under an alias, the path given back in attached); Right calls
    ''' and the bare type or date-part words of CONVERT/DATEPART/DATEADD are quoted for the
    ''' functions SqlFunctions registers; text columns of CREATE TABLE compare without case.
    ''' </summary>
    Public NotInheritable Class SqlRewriter

        Private Enum K
            Space
            Str
            Ident
            QIdent
            Num
            DateLit
            NullDate
            Sym
        End Enum

        Private Class Tok
            Public Kind As K
            Public Text As String

            Public Sub New(ByVal kind As K, ByVal text As String)
                Me.Kind = kind
                Me.Text = text
            End Sub
        End Class

        Private Shared ReadOnly TextFunctions As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "RTRIM", "LTRIM", "TRIM", "RIGHT", "LEFT", "MID", "SUBSTRING", "SUBSTR", "UPPER", "UCASE",
            "LOWER", "LCASE", "CSTR", "FORMAT", "STR", "REPLACE", "SPACE", "CHAR", "CHR"}
        Private Shared ReadOnly TextTypes As New Regex("^(N?VARCHAR|N?CHAR|N?TEXT|MEMO|STRING|LONGTEXT|CHARACTER)$", RegexOptions.IgnoreCase)
        Private Shared ReadOnly SqlServerDate As New Regex("^'(\d{4})(\d{2})(\d{2})( \d{1,2}:\d{2}(:\d{2}(\.\d+)?)?)?'$")
        Private Shared ReadOnly JetDate As New Regex("^#[0-9/ :.APMapm-]+#$")

        Private Sub New()
        End Sub

        ''' <summary>The SQL text for SQLite; attached receives the files of Jet IN 'file' clauses (alias jetin1, jetin2...).</summary>
        Public Shared Function Rewrite(ByVal sql As String, ByVal dialect As Dialect, ByVal attached As List(Of String)) As String
            Dim all As List(Of Tok) = Tokenize(sql)
            Dim result As New StringBuilder
            Dim statement As New List(Of Tok)
            For Each t As Tok In all
                If t.Kind = K.Sym AndAlso t.Text = ";" Then
                    result.Append(RewriteStatement(statement, dialect, attached)).Append(";")
                    statement = New List(Of Tok)
                Else
                    statement.Add(t)
                End If
            Next
            result.Append(RewriteStatement(statement, dialect, attached))
            Return result.ToString()
        End Function

        Private Shared Function RewriteStatement(ByVal t As List(Of Tok), ByVal dialect As Dialect, ByVal attached As List(Of String)) As String
            Literals(t, dialect)
            DeleteStar(t)
            Concatenation(t)
            NullComparisons(t)
            QuoteFunctionWords(t)
            UpdateFrom(t)
            TopToLimit(t)
            UnionParentheses(t)
            If dialect = Dialect.Jet Then ExternalTables(t, attached)
            TextColumnsWithoutCase(t)
            Dim sb As New StringBuilder
            For Each x As Tok In t
                sb.Append(x.Text)
            Next
            Return sb.ToString()
        End Function

#Region "Tokens"

        Private Shared Function Tokenize(ByVal s As String) As List(Of Tok)
            Dim list As New List(Of Tok)
            Dim i As Integer = 0
            Dim n As Integer = s.Length
            While i < n
                Dim c As Char = s(i)
                Dim j As Integer = i + 1
                Dim kind As K
                If Char.IsWhiteSpace(c) Then
                    While j < n AndAlso Char.IsWhiteSpace(s(j))
                        j += 1
                    End While
                    kind = K.Space
                ElseIf c = "-"c AndAlso j < n AndAlso s(j) = "-"c Then
                    While j < n AndAlso s(j) <> ControlChars.Lf
                        j += 1
                    End While
                    kind = K.Space
                ElseIf c = "/"c AndAlso j < n AndAlso s(j) = "*"c Then
                    j = s.IndexOf("*/", j + 1, StringComparison.Ordinal)
                    j = If(j < 0, n, j + 2)
                    kind = K.Space
                ElseIf c = "'"c OrElse c = "["c OrElse c = """"c Then
                    Dim close As Char = If(c = "["c, "]"c, c)
                    Do
                        While j < n AndAlso s(j) <> close
                            j += 1
                        End While
                        j += 1
                        ' A doubled closing character stands for itself inside the literal.
                        If j < n AndAlso s(j) = close Then j += 1 Else Exit Do
                    Loop
                    j = Math.Min(j, n)
                    kind = If(c = "'"c, K.Str, K.QIdent)
                ElseIf c = "#"c AndAlso s.IndexOf("#"c, j) > 0 AndAlso JetDate.IsMatch(s.Substring(i, s.IndexOf("#"c, j) - i + 1)) Then
                    j = s.IndexOf("#"c, j) + 1
                    kind = K.DateLit
                ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                    While j < n AndAlso (Char.IsLetterOrDigit(s(j)) OrElse s(j) = "_"c OrElse s(j) = "$"c)
                        j += 1
                    End While
                    kind = K.Ident
                ElseIf Char.IsDigit(c) Then
                    While j < n AndAlso (Char.IsDigit(s(j)) OrElse s(j) = "."c)
                        j += 1
                    End While
                    kind = K.Num
                Else
                    If j < n AndAlso Array.IndexOf(New String() {"<>", "<=", ">=", "!=", "||"}, s.Substring(i, 2)) >= 0 Then j += 1
                    kind = K.Sym
                End If
                list.Add(New Tok(kind, s.Substring(i, j - i)))
                i = j
            End While
            Return list
        End Function

        ''' <summary>The next (dir 1) or previous (dir -1) token that is not blank, or -1.</summary>
        Private Shared Function Sig(ByVal t As List(Of Tok), ByVal i As Integer, ByVal dir As Integer) As Integer
            i += dir
            While i >= 0 AndAlso i < t.Count
                If t(i).Kind <> K.Space Then Return i
                i += dir
            End While
            Return -1
        End Function

        ''' <summary>The parenthesis matching the one at i (forward for "(", backward for ")").</summary>
        Private Shared Function Match(ByVal t As List(Of Tok), ByVal i As Integer) As Integer
            Dim dir As Integer = If(t(i).Text = "(", 1, -1)
            Dim depth As Integer = 0
            While i >= 0 AndAlso i < t.Count
                If t(i).Kind = K.Sym Then
                    If t(i).Text = "(" Then depth += dir
                    If t(i).Text = ")" Then depth -= dir
                    If depth = 0 Then Return i
                End If
                i += dir
            End While
            Return If(dir = 1, t.Count - 1, 0)
        End Function

        Private Shared Function IsWord(ByVal t As List(Of Tok), ByVal i As Integer, ByVal word As String) As Boolean
            Return i >= 0 AndAlso t(i).Kind = K.Ident AndAlso String.Equals(t(i).Text, word, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Shared Function IsSym(ByVal t As List(Of Tok), ByVal i As Integer, ByVal s As String) As Boolean
            Return i >= 0 AndAlso t(i).Kind = K.Sym AndAlso t(i).Text = s
        End Function

        Private Shared Function IsName(ByVal t As List(Of Tok), ByVal i As Integer) As Boolean
            Return i >= 0 AndAlso (t(i).Kind = K.Ident OrElse t(i).Kind = K.QIdent)
        End Function

        Private Shared Sub Blank(ByVal t As List(Of Tok), ByVal i As Integer)
            t(i).Kind = K.Space
            t(i).Text = ""
        End Sub

        ''' <summary>The nesting depth of every token (0 outside any parenthesis).</summary>
        Private Shared Function Depths(ByVal t As List(Of Tok)) As Integer()
            Dim d(t.Count - 1) As Integer
            Dim depth As Integer = 0
            For i As Integer = 0 To t.Count - 1
                If IsSym(t, i, ")") Then depth -= 1
                d(i) = depth
                If IsSym(t, i, "(") Then depth += 1
            Next
            Return d
        End Function

        ''' <summary>The first token at depth 0 after i that is one of the words, or -1.</summary>
        Private Shared Function FindTop(ByVal t As List(Of Tok), ByVal d As Integer(), ByVal i As Integer, ByVal ParamArray words As String()) As Integer
            For j As Integer = i + 1 To t.Count - 1
                If d(j) = 0 Then
                    For Each w As String In words
                        If IsWord(t, j, w) OrElse IsSym(t, j, w) Then Return j
                    Next
                End If
            Next
            Return -1
        End Function

#End Region

#Region "Rewrites"

        Private Shared Sub Literals(ByVal t As List(Of Tok), ByVal dialect As Dialect)
            Dim d As Date
            For Each x As Tok In t
                d = Date.MaxValue
                If x.Kind = K.DateLit Then
                    If Date.TryParseExact(x.Text.Trim("#"c).Trim(), New String() {"M/d/yyyy", "M/d/yyyy H:mm:ss", "M/d/yyyy H:mm", "M/d/yyyy h:mm:ss tt"}, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then
                        x.Text = d.ToString("\'yyyy-MM-dd HH:mm:ss\'", CultureInfo.InvariantCulture)
                        x.Kind = K.Str
                    End If
                ElseIf x.Kind = K.Str AndAlso dialect = Dialect.TSql AndAlso SqlServerDate.IsMatch(x.Text) Then
                    Dim text As String = x.Text.Trim("'"c)
                    Dim formats As String() = {"yyyyMMdd", "yyyyMMdd H:mm", "yyyyMMdd H:mm:ss", "yyyyMMdd H:mm:ss.FFFFFFF"}
                    If Date.TryParseExact(text, formats, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then
                        x.Text = d.ToString("\'yyyy-MM-dd HH:mm:ss\'", CultureInfo.InvariantCulture)
                    End If
                End If
                If d = Date.MinValue Then
                    x.Text = "NULL"
                    x.Kind = K.NullDate
                End If
            Next
        End Sub

        ''' <summary>Jet's DELETE * FROM t: SQLite's DELETE FROM t.</summary>
        Private Shared Sub DeleteStar(ByVal t As List(Of Tok))
            Dim f As Integer = Sig(t, -1, 1)
            If IsWord(t, f, "DELETE") AndAlso IsSym(t, Sig(t, f, 1), "*") Then Blank(t, Sig(t, f, 1))
        End Sub

        ''' <summary>
        ''' Access and SQL Server join text with +; SQLite adds numbers with it. A + is text joining when
        ''' the operand before or after it is text: a string literal, a call of a text function
        ''' (RTRIM, Right, CStr, Format, CONVERT(varchar...), ...) or a parenthesis holding such text.
        ''' </summary>
        Private Shared Sub Concatenation(ByVal t As List(Of Tok))
            For i As Integer = 0 To t.Count - 1
                If IsSym(t, i, "+") Then
                    Dim l As Integer = Sig(t, i, -1)
                    Dim r As Integer = Sig(t, i, 1)
                    If l < 0 OrElse r < 0 Then Continue For
                    If t(l).Kind = K.Sym AndAlso t(l).Text <> ")" Then Continue For
                    If EndsText(t, l) OrElse StartsText(t, r) Then t(i).Text = "||"
                End If
            Next
        End Sub

        Private Shared Function EndsText(ByVal t As List(Of Tok), ByVal l As Integer) As Boolean
            If t(l).Kind = K.Str Then Return True
            If Not IsSym(t, l, ")") Then Return False
            Dim o As Integer = Match(t, l)
            Dim f As Integer = Sig(t, o, -1)
            If IsName(t, f) AndAlso Not IsWord(t, f, "IN") AndAlso Not IsWord(t, f, "AS") Then Return IsTextCall(t, f, o)
            Return GroupIsText(t, o)
        End Function

        Private Shared Function StartsText(ByVal t As List(Of Tok), ByVal r As Integer) As Boolean
            If t(r).Kind = K.Str Then Return True
            If IsName(t, r) AndAlso IsSym(t, Sig(t, r, 1), "(") Then Return IsTextCall(t, r, Sig(t, r, 1))
            If IsSym(t, r, "(") Then Return GroupIsText(t, r)
            Return False
        End Function

        Private Shared Function GroupIsText(ByVal t As List(Of Tok), ByVal o As Integer) As Boolean
            Dim first As Integer = Sig(t, o, 1)
            If first < 0 OrElse IsWord(t, first, "SELECT") Then Return False
            If StartsText(t, first) Then Return True
            Dim close As Integer = Match(t, o)
            Dim depth As Integer = 0
            For j As Integer = o + 1 To close - 1
                If IsSym(t, j, "(") Then depth += 1
                If IsSym(t, j, ")") Then depth -= 1
                If depth = 0 AndAlso IsSym(t, j, "||") Then Return True
            Next
            Return False
        End Function

        Private Shared Function IsTextCall(ByVal t As List(Of Tok), ByVal f As Integer, ByVal o As Integer) As Boolean
            Dim name As String = t(f).Text.Trim(""""c, "["c, "]"c)
            If TextFunctions.Contains(name) Then Return True
            Dim a As Integer = Sig(t, o, 1)
            If String.Equals(name, "CONVERT", StringComparison.OrdinalIgnoreCase) Then
                Return a >= 0 AndAlso TextTypes.IsMatch(t(a).Text.Trim("'"c, "("c))
            End If
            If String.Equals(name, "CAST", StringComparison.OrdinalIgnoreCase) Then
                Dim close As Integer = Match(t, o)
                Dim depth As Integer = 0
                For j As Integer = o + 1 To close - 1
                    If IsSym(t, j, "(") Then depth += 1
                    If IsSym(t, j, ")") Then depth -= 1
                    If depth = 0 AndAlso IsWord(t, j, "AS") Then Return TextTypes.IsMatch(t(Sig(t, j, 1)).Text)
                Next
            End If
            Return False
        End Function

        ''' <summary>
        ''' x = and x &lt;&gt; the null date ask for a null date: IS NULL / IS NOT NULL. An UPDATE's
        ''' SET col = null date stays an assignment; a plain NULL keeps SQL's rule (= NULL matches nothing).
        ''' </summary>
        Private Shared Sub NullComparisons(ByVal t As List(Of Tok))
            Dim d As Integer() = Depths(t)
            Dim setStart As Integer = -1
            Dim setEnd As Integer = -1
            If IsWord(t, Sig(t, -1, 1), "UPDATE") Then
                setStart = FindTop(t, d, 0, "SET")
                setEnd = If(setStart < 0, -1, FindTop(t, d, setStart, "WHERE", "FROM"))
                If setEnd < 0 Then setEnd = t.Count
            End If
            For i As Integer = 0 To t.Count - 1
                If IsSym(t, i, "=") OrElse IsSym(t, i, "<>") OrElse IsSym(t, i, "!=") Then
                    If i > setStart AndAlso i < setEnd AndAlso d(i) = 0 Then Continue For
                    Dim n As Integer = Sig(t, i, 1)
                    If n >= 0 AndAlso n < t.Count AndAlso t(n).Kind = K.NullDate Then t(i).Text = If(t(i).Text = "=", " IS ", " IS NOT ")
                End If
            Next
        End Sub

        ''' <summary>
        ''' Right( is an SQLite keyword: the registered function is called by its quoted name. CONVERT's type and DATEPART/DATEADD's part word become text
        ''' arguments of the registered functions.
        ''' </summary>
        Private Shared Sub QuoteFunctionWords(ByVal t As List(Of Tok))
            For i As Integer = 0 To t.Count - 1
                If t(i).Kind <> K.Ident Then Continue For
                Dim o As Integer = Sig(t, i, 1)
                If Not IsSym(t, o, "(") Then Continue For
                Dim name As String = t(i).Text.ToUpperInvariant()
                Dim a As Integer = Sig(t, o, 1)
                Select Case name
                    Case "RIGHT"
                        t(i).Text = """" & t(i).Text & """"
                        t(i).Kind = K.QIdent
                    Case "CONVERT"
                        If t(a).Kind = K.Ident Then
                            Dim typeText As String = t(a).Text
                            Dim p As Integer = Sig(t, a, 1)
                            If IsSym(t, p, "(") Then
                                Dim close As Integer = Match(t, p)
                                For j As Integer = p To close
                                    typeText &= t(j).Text
                                    Blank(t, j)
                                Next
                            End If
                            t(a).Text = "'" & typeText & "'"
                            t(a).Kind = K.Str
                        End If
                    Case "DATEPART", "DATEADD"
                        If t(a).Kind = K.Ident AndAlso IsSym(t, Sig(t, a, 1), ",") Then
                            t(a).Text = "'" & t(a).Text & "'"
                            t(a).Kind = K.Str
                        End If
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Jet: UPDATE a, b AS x SET a.c = v WHERE ... ; T-SQL: UPDATE a SET a.c = v FROM b WHERE ...
        ''' SQLite: UPDATE a SET c = v FROM b AS x WHERE ...
        ''' </summary>
        Private Shared Sub UpdateFrom(ByVal t As List(Of Tok))
            Dim f As Integer = Sig(t, -1, 1)
            If Not IsWord(t, f, "UPDATE") Then Return
            Dim d As Integer() = Depths(t)
            Dim s As Integer = FindTop(t, d, f, "SET")
            If s < 0 Then Return
            Dim setEnd As Integer = FindTop(t, d, s, "WHERE", "FROM")
            If setEnd < 0 Then setEnd = t.Count
            ' Qualified columns on the left of the assignments lose their table.
            For i As Integer = s To setEnd - 1
                If i = s OrElse (d(i) = 0 AndAlso IsSym(t, i, ",")) Then
                    Dim a As Integer = Sig(t, i, 1)
                    Dim dot As Integer = Sig(t, a, 1)
                    If IsName(t, a) AndAlso IsSym(t, dot, ".") AndAlso IsName(t, Sig(t, dot, 1)) AndAlso IsSym(t, Sig(t, Sig(t, dot, 1), 1), "=") Then
                        Blank(t, a)
                        Blank(t, dot)
                    End If
                End If
            Next
            ' Tables listed after the first one move to a FROM clause.
            Dim comma As Integer = FindTop(t, d, f, ",")
            If comma < 0 OrElse comma > s Then Return
            Dim others As New StringBuilder
            For i As Integer = comma + 1 To s - 1
                others.Append(t(i).Text)
                Blank(t, i)
            Next
            t(comma).Kind = K.Space
            t(comma).Text = " "
            Dim where As Integer = FindTop(t, d, s, "WHERE")
            Dim from As New Tok(K.Space, " FROM " & others.ToString().Trim() & " ")
            If where < 0 Then t.Add(from) Else t.Insert(where, from)
        End Sub

        ''' <summary>SELECT [DISTINCT] TOP n ...: SELECT [DISTINCT] ... LIMIT n.</summary>
        Private Shared Sub TopToLimit(ByVal t As List(Of Tok))
            Dim f As Integer = Sig(t, -1, 1)
            If Not IsWord(t, f, "SELECT") Then Return
            Dim a As Integer = Sig(t, f, 1)
            If IsWord(t, a, "DISTINCT") OrElse IsWord(t, a, "ALL") Then a = Sig(t, a, 1)
            If Not IsWord(t, a, "TOP") Then Return
            Dim n As Integer = Sig(t, a, 1)
            If n < 0 OrElse t(n).Kind <> K.Num Then Return
            Dim limit As String = t(n).Text
            Blank(t, a)
            Blank(t, n)
            t.Add(New Tok(K.Space, " LIMIT " & limit))
        End Sub

        ''' <summary>(SELECT ...) UNION (SELECT ...) ORDER BY ...: the members lose their parentheses.</summary>
        Private Shared Sub UnionParentheses(ByVal t As List(Of Tok))
            Dim d As Integer() = Depths(t)
            Dim pairs As New List(Of Integer)
            Dim union As Boolean = FindTop(t, d, -1, "UNION") >= 0
            If Not union Then Return
            For i As Integer = 0 To t.Count - 1
                If d(i) = 0 AndAlso IsSym(t, i, "(") AndAlso IsWord(t, Sig(t, i, 1), "SELECT") Then
                    Dim p As Integer = Sig(t, i, -1)
                    If p < 0 OrElse IsWord(t, p, "UNION") OrElse IsWord(t, p, "ALL") Then
                        Dim j As Integer = Match(t, i)
                        Dim q As Integer = Sig(t, j, 1)
                        If q < 0 OrElse IsWord(t, q, "UNION") OrElse IsWord(t, q, "ORDER") Then
                            pairs.Add(i)
                            pairs.Add(j)
                        End If
                    End If
                End If
            Next
            For Each i As Integer In pairs
                Blank(t, i)
                t(i).Text = " " ' keeps ")UNION(" apart
            Next
        End Sub

        ''' <summary>Jet's "FROM table IN 'file'": the table of the attached file jetinN.</summary>
        Private Shared Sub ExternalTables(ByVal t As List(Of Tok), ByVal attached As List(Of String))
            For i As Integer = 0 To t.Count - 1
                If Not IsWord(t, i, "IN") Then Continue For
                Dim s As Integer = Sig(t, i, 1)
                Dim p As Integer = Sig(t, i, -1)
                If s < 0 OrElse t(s).Kind <> K.Str OrElse Not IsName(t, p) Then Continue For
                attached.Add(t(s).Text.Substring(1, t(s).Text.Length - 2).Replace("''", "'"))
                t(p).Text = "jetin" & attached.Count & "." & t(p).Text
                Blank(t, i)
                Blank(t, s)
            Next
        End Sub

        ''' <summary>CREATE TABLE: text columns get COLLATE NOCASE, as Access and SQL Server compare text.</summary>
        Private Shared Sub TextColumnsWithoutCase(ByVal t As List(Of Tok))
            Dim f As Integer = Sig(t, -1, 1)
            If Not (IsWord(t, f, "CREATE") AndAlso IsWord(t, Sig(t, f, 1), "TABLE")) Then Return
            Dim o As Integer = -1
            For i As Integer = f To t.Count - 1
                If IsSym(t, i, "(") Then
                    o = i
                    Exit For
                End If
            Next
            If o < 0 Then Return
            Dim close As Integer = Match(t, o)
            Dim inserts As New List(Of Integer)
            Dim start As Integer = Sig(t, o, 1)
            While start > 0 AndAlso start < close
                ' One column definition runs to the next comma at its level.
                Dim finish As Integer = start
                Dim depth As Integer = 0
                While finish < close AndAlso Not (depth = 0 AndAlso IsSym(t, finish, ","))
                    If IsSym(t, finish, "(") Then depth += 1
                    If IsSym(t, finish, ")") Then depth -= 1
                    finish += 1
                End While
                Dim typ As Integer = Sig(t, start, 1)
                If typ > 0 AndAlso typ < finish AndAlso t(typ).Kind = K.Ident AndAlso TextTypes.IsMatch(t(typ).Text) Then
                    Dim hasCollate As Boolean = False
                    For j As Integer = start To finish - 1
                        If IsWord(t, j, "COLLATE") Then hasCollate = True
                    Next
                    Dim after As Integer = typ
                    If IsSym(t, Sig(t, typ, 1), "(") Then after = Match(t, Sig(t, typ, 1))
                    If Not hasCollate Then inserts.Add(after + 1)
                End If
                start = Sig(t, finish, 1)
            End While
            For n As Integer = inserts.Count - 1 To 0 Step -1
                t.Insert(inserts(n), New Tok(K.Space, " COLLATE NOCASE"))
            Next
        End Sub

#End Region

    End Class

End Namespace
