Imports System.IO
Imports System.Text
Imports GBasic

''' <summary>The ini rules the parts rely on: writes in place, sections in file order, typed reads, the file's encoding kept.</summary>
Public Class GConfigTest

    <Fact>
    Public Sub WritesInPlaceOrAtTheSectionsEndKeepingUtf16()
        Dim f As String = Path.GetTempFileName()
        ' The file is written as UTF-16 with a byte order mark. Section and key lookups ignore
        ' case, so Status is updated in place and keeps its original spelling. A new key goes
        ' after the section's last entry, before the blank line. A missing section is appended at
        ' the end. The first two bytes confirm the little-endian byte order mark survived the
        ' rewrite.
        File.WriteAllText(f, "[Company1]" & vbCrLf & "Company=01" & vbCrLf & "S1=3,2" & vbCrLf & vbCrLf & "[General]" & vbCrLf & "Status=1" & vbCrLf, Encoding.Unicode)
        Dim c As New GConfig(f)
        Assert.True(c.WriteString("general", "STATUS", "2"))
        Assert.True(c.WriteString("Company1", "S2", "4,1"))
        Assert.True(c.WriteLong("IXNOREL", "Content", 5))
        Assert.Equal("[Company1]|Company=01|S1=3,2|S2=4,1||[General]|Status=2||[IXNOREL]|Content=5|", String.Join("|", File.ReadAllText(f).Split({vbCrLf}, StringSplitOptions.None)))
        Assert.Equal({&HFF, &HFE}, File.ReadAllBytes(f).Take(2).Select(Function(b) CInt(b)).ToArray())
        Dim n As Short, keys() As String = Nothing, values() As String = Nothing
        ' ReadSection returns the entry count and parallel key and value arrays, in file order. An
        ' unknown section gives False.
        Assert.True(c.ReadSection("Company1", n, keys, values))
        Assert.Equal(3, n)
        Assert.Equal({"Company", "S1", "S2"}, keys)
        Assert.Equal({"01", "3,2", "4,1"}, values)
        Assert.False(c.ReadSection("None", n, keys, values))
        File.Delete(f)
    End Sub

    <Fact>
    Public Sub ReadsNumbersBooleansAndDatesOrGivesTheDefault()
        Dim f As String = Path.GetTempFileName()
        File.WriteAllText(f, "[A]" & vbCrLf & "N=12" & vbCrLf & "Bad=x" & vbCrLf & "B1=1" & vbCrLf & "B2=False" & vbCrLf & "D=04/03/2026 17:05:09" & vbCrLf & "Q=""quoted"" " & vbCrLf, Encoding.GetEncoding(1252))
        Dim c As New GConfig(f)
        Dim s As Short, i As Integer, b As Boolean, d As Date, t As String = Nothing
        ' A failed read returns False and sets the output to the default. Text such as "x" counts
        ' as a failure rather than zero. Booleans accept both 1 and the word False.
        Assert.True(c.ReadInteger("A", "N", 0, s)) : Assert.Equal(12S, s)
        Assert.False(c.ReadInteger("A", "Bad", -1, s)) : Assert.Equal(-1S, s)
        Assert.False(c.ReadLong("A", "None", 7, i)) : Assert.Equal(7, i)
        Assert.True(c.ReadBoolean("A", "B1", False, b)) : Assert.True(b)
        Assert.True(c.ReadBoolean("A", "B2", True, b)) : Assert.False(b)
        Assert.False(c.ReadBoolean("A", "Bad", True, b)) : Assert.True(b)
        ' The stored date text puts the day before the month. ReadString strips the surrounding
        ' quotes and the trailing space.
        Assert.True(c.ReadDate("A", "D", d)) : Assert.Equal(New Date(2026, 3, 4, 17, 5, 9), d)
        Assert.True(c.ReadString("A", "Q", "", t)) : Assert.Equal("quoted", t)
        ' WriteDate and ReadDate round-trip the value. WriteDouble stores the number with a point.
        Assert.True(c.WriteDate("A", "D", New Date(2025, 12, 31, 8, 0, 0)))
        Assert.True(c.WriteDouble("A", "T", 1234.5))
        Assert.True(c.ReadDate("A", "D", d)) : Assert.Equal(New Date(2025, 12, 31, 8, 0, 0), d)
        Assert.True(c.ReadString("A", "T", "", t)) : Assert.Equal("1234.5", t)
        File.Delete(f)
    End Sub

End Class
