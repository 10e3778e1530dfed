Imports System.Text.RegularExpressions

Namespace GBasic

    ''' <summary>
    ''' SQL expressions in the form each driver takes (GB.SQLConverter): Jet's VB functions for Access
    ''' (and for no driver), T-SQL for SQL Server. Each returns the expression only, to be placed in a
    ''' SELECT list, a GROUP BY or ORDER BY, or on the left of a comparison.
    ''' </summary>
    Public Class GSQLConverter

        Private Shared Function IsSQLServer(ByVal driver As GDeclaration.EDBDriverType) As Boolean
            Return driver = GDeclaration.EDBDriverType.ESQLServer
        End Function

        ''' <summary>The text without its leading and trailing spaces.</summary>
        Public Function GTrim(ByVal driver As GDeclaration.EDBDriverType, ByVal expr As String) As String
            If IsSQLServer(driver) Then Return "LTRIM(RTRIM(" & expr & "))"
            Return "Trim(" & expr & ")"
        End Function

        ''' <summary>The value as text.</summary>
        Public Function GCStr(ByVal driver As GDeclaration.EDBDriverType, ByVal expr As String) As String
            If IsSQLServer(driver) Then Return "CONVERT(varchar, " & expr & ")"
            Return "CStr(" & expr & ")"
        End Function

        Public Function GUCase(ByVal driver As GDeclaration.EDBDriverType, ByVal expr As String) As String
            If IsSQLServer(driver) Then Return "UPPER(" & expr & ")"
            Return "UCase(" & expr & ")"
        End Function

        ''' <summary>
        ''' The date as text in a VB/Access format (dd/mm/yyyy, yy/mm/dd, yy/mm, a machine's short date
        ''' format...). SQL Server takes the CONVERT style of the same layout.
        ''' </summary>
        Public Function GFormatDate(ByVal driver As GDeclaration.EDBDriverType, ByVal expr As String, ByVal format As String) As String
            If Not IsSQLServer(driver) Then Return "Format(" & expr & ",'" & format & "')"
            ' One or two letters per part count the same: d/m/yyyy is dd/mm/yyyy.
            Dim layout As String = Regex.Replace(Regex.Replace(LCase(format), "d+", "dd"), "(?<!m)m{1,2}(?!m)", "mm")
            Dim style As Integer
            Select Case layout
                Case "mm/dd/yy" : style = 1
                Case "mm/dd/yyyy" : style = 101
                Case "yy.mm.dd" : style = 2
                Case "yyyy.mm.dd" : style = 102
                Case "dd/mm/yy" : style = 3
                Case "dd/mm/yyyy" : style = 103
                Case "dd.mm.yy" : style = 4
                Case "dd.mm.yyyy" : style = 104
                Case "dd-mm-yy" : style = 5
                Case "dd-mm-yyyy" : style = 105
                Case "mm-dd-yy" : style = 10
                Case "mm-dd-yyyy" : style = 110
                Case "yy/mm/dd", "yy/mm" : style = 11
                Case "yyyy/mm/dd" : style = 111
                Case "yymmdd" : style = 12
                Case "yyyymmdd" : style = 112
                Case Else
                    ' Any other layout: the ISO date.
                    Return "CONVERT(varchar(10), " & expr & ", 120)"
            End Select
            Return "CONVERT(varchar(" & Len(layout) & "), " & expr & ", " & style & ")"
        End Function

        ''' <summary>A part of a date as a number; part is Jet's letter: yyyy q m y d w ww h n s.</summary>
        Public Function GDatePart(ByVal driver As GDeclaration.EDBDriverType, ByVal part As String, ByVal expr As String) As String
            If Not IsSQLServer(driver) Then Return "DatePart('" & part & "'," & expr & ")"
            Dim name As String
            Select Case LCase(part)
                Case "yyyy" : name = "year"
                Case "q" : name = "quarter"
                Case "m" : name = "month"
                Case "y" : name = "dayofyear"
                Case "w" : name = "weekday"
                Case "ww" : name = "week"
                Case "h" : name = "hour"
                Case "n" : name = "minute"
                Case "s" : name = "second"
                Case Else : name = "day"
            End Select
            Return "DATEPART(" & name & "," & expr & ")"
        End Function

        ''' <summary>The whole part of a number, towards zero.</summary>
        Public Function GCFix(ByVal driver As GDeclaration.EDBDriverType, ByVal expr As String) As String
            If IsSQLServer(driver) Then Return "CAST(" & expr & " AS int)"
            Return "Fix(" & expr & ")"
        End Function

        ''' <summary>
        ''' The number as the number pattern shows it (format is a quoted literal such as '0.00'),
        ''' i.e. rounded to the pattern's decimals; SQL Server rounds it.
        ''' </summary>
        Public Function GFormatDouble(ByVal driver As GDeclaration.EDBDriverType, ByVal expr As String, ByVal format As String) As String
            If Not IsSQLServer(driver) Then Return "Format(" & expr & "," & format & ")"
            Dim pattern As String = Trim(format).Trim("'"c)
            Dim decimals As Integer = 0
            If InStr(pattern, ".") > 0 Then decimals = Len(Regex.Match(Mid(pattern, InStr(pattern, ".") + 1), "^[0#]*").Value)
            Return "ROUND(" & expr & "," & decimals & ")"
        End Function

        Public Function GCDbl(ByVal driver As GDeclaration.EDBDriverType, ByVal expr As String) As String
            If IsSQLServer(driver) Then Return "CAST(" & expr & " AS float)"
            Return "CDbl(" & expr & ")"
        End Function

    End Class

End Namespace
