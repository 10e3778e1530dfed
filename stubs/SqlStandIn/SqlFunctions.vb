' Stand-in for the built-in functions of the Jet engine and of SQL Server that the code's SQL (and
' the SQL the framework's converter writes) calls and SQLite lacks, registered with Mono.Data.Sqlite.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace SqlStandIn

    ''' <summary>
    ''' Registers the functions below with every SQLite connection opened afterwards, and holds what
    ''' they share: dates arrive as the ISO text they are stored in ('yyyy-MM-dd HH:mm:ss').
    ''' </summary>
    Public NotInheritable Class SqlFunctions

        Private Shared mRegistered As Boolean

        Private Sub New()
        End Sub

        Public Shared Sub Register()
            If mRegistered Then Return
            For Each f As Type In New Type() {GetType(RightFunction), GetType(UCaseFunction),
                    GetType(CStrFunction), GetType(FormatFunction), GetType(DatePartFunction), GetType(DateAddFunction),
                    GetType(FixFunction), GetType(CDblFunction), GetType(ConvertFunction)}
                SqliteFunction.RegisterFunction(f)
            Next
            mRegistered = True
        End Sub

        ''' <summary>The date behind a stored value (ISO text), if it is one.</summary>
        Friend Shared Function ToDate(ByVal v As Object, ByRef d As Date) As Boolean
            If TypeOf v Is Date Then
                d = CDate(v)
                Return True
            End If
            If Not TypeOf v Is String Then Return False
            Return Date.TryParseExact(CStr(v), New String() {"yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd", "yyyy-MM-dd HH:mm", "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss"},
                                      CultureInfo.InvariantCulture, DateTimeStyles.None, d)
        End Function

        Friend Shared Function IsoText(ByVal d As Date) As String
            Return d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function IsNull(ByVal v As Object) As Boolean
            Return v Is Nothing OrElse TypeOf v Is DBNull
        End Function

        ''' <summary>A value as text the way VB's CStr gives it (numbers in this machine's culture).</summary>
        Friend Shared Function AsText(ByVal v As Object) As String
            If TypeOf v Is Double Then Return CDbl(v).ToString(CultureInfo.CurrentCulture)
            Return Convert.ToString(v, CultureInfo.CurrentCulture)
        End Function

        ''' <summary>An Access/VB date format (mm month, nn minutes, hh hours) as a .NET one.</summary>
        Friend Shared Function DotNetDateFormat(ByVal fmt As String) As String
            Dim sb As New System.Text.StringBuilder
            Dim afterHour As Boolean = False
            Dim i As Integer = 0
            While i < fmt.Length
                Dim c As Char = fmt(i)
                Dim j As Integer = i
                While j < fmt.Length AndAlso Char.ToLowerInvariant(fmt(j)) = Char.ToLowerInvariant(c)
                    j += 1
                End While
                Dim run As String = fmt.Substring(i, j - i)
                Select Case Char.ToLowerInvariant(c)
                    Case "m"c
                        ' m right after an hour is minutes, otherwise the month.
                        sb.Append(If(afterHour AndAlso run.Length <= 2, run.ToLowerInvariant(), run.ToUpperInvariant()))
                        afterHour = False
                    Case "n"c
                        sb.Append(New String("m"c, run.Length))
                    Case "h"c
                        sb.Append(New String("H"c, run.Length))
                        afterHour = True
                    ' A single y maps to the .NET year letter here, whereas in Access and VB date
                    ' formats y alone is the day of the year.
                    Case "d"c, "y"c, "s"c
                        sb.Append(run.ToLowerInvariant())
                    Case ":"c, " "c
                        sb.Append(run)
                    ' Access's q, w and ww (quarter, weekday, week) and AM/PM come out here as
                    ' literal text. Access renders a value for each, and with AM/PM it shows
                    ' 12-hour time, while h here always becomes the 24-hour H.
                    Case Else
                        If Char.IsLetter(c) Then sb.Append("'" & run & "'") Else sb.Append(Regex.Replace(run, "(.)", "\$1"))
                        If Char.IsLetter(c) Then afterHour = False
                End Select
                i = j
            End While
            Return sb.ToString()
        End Function

        ''' <summary>The .NET date format of a SQL Server CONVERT style.</summary>
        Friend Shared Function StyleFormat(ByVal style As Integer) As String
            Select Case style
                Case 1 : Return "MM/dd/yy"
                Case 101 : Return "MM/dd/yyyy"
                Case 2 : Return "yy.MM.dd"
                Case 102 : Return "yyyy.MM.dd"
                Case 3 : Return "dd/MM/yy"
                Case 103 : Return "dd/MM/yyyy"
                Case 4 : Return "dd.MM.yy"
                Case 104 : Return "dd.MM.yyyy"
                Case 5 : Return "dd-MM-yy"
                Case 105 : Return "dd-MM-yyyy"
                Case 10 : Return "MM-dd-yy"
                Case 110 : Return "MM-dd-yyyy"
                Case 11 : Return "yy/MM/dd"
                Case 111 : Return "yyyy/MM/dd"
                Case 12 : Return "yyMMdd"
                Case 112 : Return "yyyyMMdd"
                Case 8, 108 : Return "HH:mm:ss"
                Case 20, 120 : Return "yyyy-MM-dd HH:mm:ss"
                Case 21, 121 : Return "yyyy-MM-dd HH:mm:ss.fff"
                Case 23 : Return "yyyy-MM-dd"
            End Select
            Return Nothing
        End Function

        ''' <summary>Jet's and SQL Server's names of a date part, as one of: y q m dy d w wk h n s.</summary>
        Friend Shared Function DatePartName(ByVal part As String) As String
            Select Case part.Trim().ToLowerInvariant()
                Case "yyyy", "year", "yy" : Return "y"
                Case "q", "quarter", "qq" : Return "q"
                Case "m", "month", "mm" : Return "m"
                Case "y", "dayofyear", "dy" : Return "dy"
                Case "d", "day", "dd" : Return "d"
                Case "w", "weekday", "dw" : Return "w"
                Case "ww", "week", "wk" : Return "wk"
                Case "h", "hour", "hh" : Return "h"
                Case "n", "minute", "mi" : Return "n"
                Case "s", "second", "ss" : Return "s"
            End Select
            Throw New ArgumentException("Unknown date part " & part)
        End Function

    End Class

    <SqliteFunction(Name:="Right", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Public Class RightFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args As Object()) As Object
            If SqlFunctions.IsNull(args(0)) Then Return DBNull.Value
            Return Microsoft.VisualBasic.Right(SqlFunctions.AsText(args(0)), CInt(args(1)))
        End Function
    End Class

    <SqliteFunction(Name:="UCase", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class UCaseFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args As Object()) As Object
            If SqlFunctions.IsNull(args(0)) Then Return DBNull.Value
            Return SqlFunctions.AsText(args(0)).ToUpper(CultureInfo.CurrentCulture)
        End Function
    End Class

    ''' <summary>Jet's CStr: a date as this machine's short date (and its time unless midnight).</summary>
    <SqliteFunction(Name:="CStr", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class CStrFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args As Object()) As Object
            Dim d As Date
            If SqlFunctions.IsNull(args(0)) Then Return DBNull.Value
            If SqlFunctions.ToDate(args(0), d) Then
                Dim f As DateTimeFormatInfo = CultureInfo.CurrentCulture.DateTimeFormat
                If d.TimeOfDay = TimeSpan.Zero Then Return d.ToString(f.ShortDatePattern)
                Return d.ToString(f.ShortDatePattern & " " & f.LongTimePattern)
            End If
            Return SqlFunctions.AsText(args(0))
        End Function
    End Class

    ''' <summary>Jet's Format(value, format): dates with the VB/Access format letters, numbers with a number pattern.</summary>
    <SqliteFunction(Name:="Format", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Public Class FormatFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args As Object()) As Object
            Dim d As Date
            If SqlFunctions.IsNull(args(0)) Then Return DBNull.Value
            Dim fmt As String = If(args.Length > 1, SqlFunctions.AsText(args(1)), "")
            ' Dates are formatted in the invariant culture, so month and day names come out in
            ' English where Access uses the machine's locale. Named formats such as Short Date are
            ' not recognised.
            If SqlFunctions.ToDate(args(0), d) Then Return d.ToString(SqlFunctions.DotNetDateFormat(fmt), CultureInfo.InvariantCulture)
            ' Only stored numbers get the pattern, and it is a .NET pattern. Numeric text falls
            ' through unformatted, while VB's Format also formats text that reads as a number.
            If TypeOf args(0) Is Long OrElse TypeOf args(0) Is Double Then Return Convert.ToDouble(args(0)).ToString(fmt, CultureInfo.CurrentCulture)
            Return SqlFunctions.AsText(args(0))
        End Function
    End Class

    ''' <summary>DatePart(part, date): Jet's part letters ('n', 'h', ...) and SQL Server's words (minute, hour, ...).</summary>
    <SqliteFunction(Name:="DatePart", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Public Class DatePartFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args As Object()) As Object
            Dim d As Date
            If Not SqlFunctions.ToDate(args(1), d) Then Return DBNull.Value
            ' Jet's optional firstdayofweek and firstweekofyear arguments are ignored, so weekdays
            ' and weeks always start on Sunday, Jet's default.
            Select Case SqlFunctions.DatePartName(CStr(args(0)))
                Case "y" : Return CLng(d.Year)
                Case "q" : Return CLng((d.Month - 1) \ 3 + 1)
                Case "m" : Return CLng(d.Month)
                Case "dy" : Return CLng(d.DayOfYear)
                Case "d" : Return CLng(d.Day)
                Case "w" : Return CLng(d.DayOfWeek) + 1
                Case "wk" : Return CLng(CultureInfo.InvariantCulture.Calendar.GetWeekOfYear(d, CalendarWeekRule.FirstDay, DayOfWeek.Sunday))
                Case "h" : Return CLng(d.Hour)
                Case "n" : Return CLng(d.Minute)
                Case Else : Return CLng(d.Second)
            End Select
        End Function
    End Class

    ''' <summary>DateAdd(part, number, date), Jet's and SQL Server's: the moved date as ISO text.</summary>
    <SqliteFunction(Name:="DateAdd", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Public Class DateAddFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args As Object()) As Object
            Dim d As Date
            If Not SqlFunctions.ToDate(args(2), d) Then Return DBNull.Value
            Dim n As Integer = CInt(Convert.ToDouble(args(1), CultureInfo.InvariantCulture))
            Select Case SqlFunctions.DatePartName(CStr(args(0)))
                Case "y" : d = d.AddYears(n)
                Case "q" : d = d.AddMonths(3 * n)
                Case "m" : d = d.AddMonths(n)
                Case "wk" : d = d.AddDays(7 * n)
                Case "h" : d = d.AddHours(n)
                Case "n" : d = d.AddMinutes(n)
                Case "s" : d = d.AddSeconds(n)
                Case Else : d = d.AddDays(n)
            End Select
            ' The result is ISO text, not a date value as Jet and SQL Server return.
            Return SqlFunctions.IsoText(d)
        End Function
    End Class

    ''' <summary>Jet's Fix: the whole part, towards zero.</summary>
    <SqliteFunction(Name:="Fix", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class FixFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args As Object()) As Object
            If SqlFunctions.IsNull(args(0)) Then Return DBNull.Value
            ' The result is always a whole Long, whereas Jet's Fix keeps the argument's type, so a
            ' Double stays a Double.
            Return CLng(Math.Truncate(Convert.ToDouble(args(0), CultureInfo.InvariantCulture)))
        End Function
    End Class

    ''' <summary>Jet's CDbl: text is read in this machine's culture, as Format wrote it.</summary>
    <SqliteFunction(Name:="CDbl", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class CDblFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args As Object()) As Object
            ' Null gives null here, while VB's CDbl raises an error on Null.
            If SqlFunctions.IsNull(args(0)) Then Return DBNull.Value
            If TypeOf args(0) Is String Then Return Double.Parse(CStr(args(0)), CultureInfo.CurrentCulture)
            Return Convert.ToDouble(args(0), CultureInfo.InvariantCulture)
        End Function
    End Class

    ''' <summary>
    ''' SQL Server's CONVERT(type, value[, style]) (the type arrives quoted): to text, a date in the
    ''' style's form (style 0: "Mar  4 2026 12:00AM"), cut to the type's length; to a number or a date.
    ''' </summary>
    <SqliteFunction(Name:="CONVERT", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Public Class ConvertFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args As Object()) As Object
            Dim d As Date
            If SqlFunctions.IsNull(args(1)) Then Return DBNull.Value
            Dim type As String = CStr(args(0)).ToLowerInvariant()
            Dim m As Match = Regex.Match(type, "^\s*(\w+)\s*(\(\s*(\d+)\s*\))?")
            Select Case m.Groups(1).Value
                Case "int", "integer", "bigint", "smallint", "tinyint"
                    ' Text such as '1.5' is truncated to 1 here, while SQL Server refuses to
                    ' convert text with a fraction to an integer type.
                    Return CLng(Math.Truncate(Convert.ToDouble(args(1), CultureInfo.InvariantCulture)))
                Case "float", "real", "decimal", "numeric", "money"
                    ' Decimal, numeric and money all become a Double, with no precision or scale.
                    ' SQL Server's decimal without a scale rounds 1.5 to 2.
                    Return Convert.ToDouble(args(1), CultureInfo.InvariantCulture)
                Case "datetime", "date", "smalldatetime"
                    If SqlFunctions.ToDate(args(1), d) Then Return SqlFunctions.IsoText(d)
                    ' A value that does not read as a date comes back unchanged, where SQL Server
                    ' raises a conversion error.
                    Return args(1)
            End Select
            Dim text As String
            If SqlFunctions.ToDate(args(1), d) Then
                Dim style As Integer = If(args.Length > 2, CInt(args(2)), 0)
                Dim fmt As String = SqlFunctions.StyleFormat(style)
                ' Styles without an entry, such as 9, 13 or 126, fall back to the style-0 form
                ' here, while SQL Server has its own form for each.
                If fmt Is Nothing Then
                    text = d.ToString("MMM", CultureInfo.InvariantCulture) & " " & d.Day.ToString().PadLeft(2) & " " & d.ToString("yyyy h:mmtt", CultureInfo.InvariantCulture)
                Else
                    text = d.ToString(fmt, CultureInfo.InvariantCulture)
                End If
            Else
                text = Convert.ToString(args(1), CultureInfo.InvariantCulture)
            End If
            Dim length As Integer = If(m.Groups(3).Success, CInt(m.Groups(3).Value), 30)
            If text.Length > length Then text = text.Substring(0, length)
            Return text
        End Function
    End Class

End Namespace
