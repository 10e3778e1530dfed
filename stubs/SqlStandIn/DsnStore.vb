' Stand-in for the Windows ODBC data source registry (the ODBC.INI part of the registry that the ODBC
' Data Source Administrator and SQLConfigDataSource keep): named data sources as a plain ini file.
Imports System.Collections.Generic
Imports System.IO
Imports System.Text

Namespace SqlStandIn

    ''' <summary>
    ''' The named data sources of one ini file: a section per name with Driver= and the driver's
    ''' attributes (DBQ= for Access; Server= and Database= for SQL Server). Names are case-insensitive,
    ''' as ODBC's are. Every change is written to the file at once.
    ''' </summary>
    Public Class DsnStore

        Public Const AccessDriver As String = "Microsoft Access Driver (*.mdb)"
        Public Const SqlServerDriver As String = "SQL Server"

        Private ReadOnly mPath As String

        Public Sub New(ByVal path As String)
            mPath = SqliteDb.NativePath(path)
        End Sub

        ''' <summary>The attributes of a data source (Driver among them), or Nothing when there is none.</summary>
        Public Function Read(ByVal name As String) As Dictionary(Of String, String)
            Dim all As Dictionary(Of String, Dictionary(Of String, String)) = Load()
            If all.ContainsKey(name) Then Return all(name)
            Return Nothing
        End Function

        ''' <summary>Adds the data source, or replaces the one of that name.</summary>
        Public Sub Write(ByVal name As String, ByVal attributes As Dictionary(Of String, String))
            Dim all As Dictionary(Of String, Dictionary(Of String, String)) = Load()
            all(name) = attributes
            Save(all)
        End Sub

        ''' <summary>Removes the data source; False when there is none of that name.</summary>
        Public Function Remove(ByVal name As String) As Boolean
            Dim all As Dictionary(Of String, Dictionary(Of String, String)) = Load()
            If Not all.Remove(name) Then Return False
            Save(all)
            Return True
        End Function

        Private Function Load() As Dictionary(Of String, Dictionary(Of String, String))
            Dim all As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)
            If Not File.Exists(mPath) Then Return all
            Dim section As Dictionary(Of String, String) = Nothing
            For Each raw As String In File.ReadAllLines(mPath)
                Dim line As String = raw.Trim()
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    section = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    all(line.Substring(1, line.Length - 2)) = section
                ElseIf section IsNot Nothing AndAlso line.Contains("=") AndAlso Not line.StartsWith(";") Then
                    Dim i As Integer = line.IndexOf("="c)
                    section(line.Substring(0, i).Trim()) = line.Substring(i + 1).Trim()
                End If
            Next
            Return all
        End Function

        Private Sub Save(ByVal all As Dictionary(Of String, Dictionary(Of String, String)))
            Dim sb As New StringBuilder
            For Each dsn As KeyValuePair(Of String, Dictionary(Of String, String)) In all
                sb.Append("[").Append(dsn.Key).AppendLine("]")
                For Each a As KeyValuePair(Of String, String) In dsn.Value
                    sb.Append(a.Key).Append("=").AppendLine(a.Value)
                Next
                sb.AppendLine()
            Next
            File.WriteAllText(mPath, sb.ToString())
        End Sub

    End Class

End Namespace
