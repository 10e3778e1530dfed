Imports System.Globalization
Imports System.Threading
Imports GBasic

''' <summary>The SQL text and the column reading of the GBasic value types.</summary>
Public Class GBValueTest

    <Fact>
    Public Sub StringLiteralsDoubleQuotesAndEndInASpace()
        ' Literals are wrapped in single quotes with embedded quotes doubled. The Egal and Diff
        ' forms put spaces on both sides of the operator so they can sit between a column name and
        ' the next keyword. VBtoCR doubles the quotes without wrapping.
        Dim s As New GBString("AB'C")
        Assert.Equal("'AB''C'", s.VBtoSQL())
        Assert.Equal("WHERE Code = 'AB''C' AND X", "WHERE Code" & s.VBtoSQLEgal() & "AND X")
        Assert.Equal(" <> 'AB''C' ", s.VBtoSQLDiff())
        Assert.Equal(" = 'O''N' ", GBString.VBtoSQLEgal("O'N"))
        Assert.Equal("AB''C", s.VBtoCR())
    End Sub

    <Fact>
    Public Sub LikeCriteriaTurnsWildcardsQuotedOrNot()
        ' A * becomes % and a ? becomes _. The default argument wraps the result in quotes.
        Dim s As New GBString("A*B?")
        Assert.Equal("A%B_", s.TranslateLikeCriteria(False))
        Assert.Equal("'A%B_'", s.TranslateLikeCriteria())
    End Sub

    <Fact>
    Public Sub SeparateSplitsAtTheFirstSeparatorAndLastPositionFindsTheLast()
        ' Separate splits only at the first separator, so the right part keeps its leading space
        ' and any later separators. Without a separator, the whole text goes left and the right
        ' part is empty.
        Dim s As New GBString("CMP1, PRIX,2")
        Dim l As String = Nothing, r As String = Nothing
        s.Separate(",", l, r)
        Assert.Equal("CMP1", l)
        Assert.Equal(" PRIX,2", r)
        s.Value = "CMP1"
        s.Separate(",", l, r)
        Assert.Equal("CMP1", l)
        Assert.Equal("", r)
        s.Value = "C:\a\b\GData.mdb"
        ' LastPosition is 1-based and returns 0 when the character is absent. For the 16-character
        ' path, the last backslash is at 7, so Right takes 9 characters, giving "GData.mdb".
        Assert.Equal("GData.mdb", Right(s.Value, Len(s.Value) - s.LastPosition("\")))
        Assert.Equal(0, s.LastPosition("/"))
    End Sub

    <Fact>
    Public Sub DateLiteralsTakeTheDriversForm()
        ' Both Access drivers use #MM/dd/yyyy# with an optional time. Both SQL Server drivers use
        ' a quoted yyyyMMdd with an optional time. DateFormatStringRevDB gives the bare yyyyMMdd
        ' form.
        Dim d As New GBDate(New Date(2026, 3, 4, 17, 5, 9))
        Assert.Equal("#03/04/2026#", d.DateVBtoSQL(GDeclaration.EDBDriverType.EDBAccess))
        Assert.Equal("#03/04/2026 17:05:09#", d.DateTimeVBtoSQL(GDeclaration.EDBDriverType.EDTAccessADO))
        Assert.Equal("'20260304'", d.DateVBtoSQL(GDeclaration.EDBDriverType.EDBSQLServer))
        Assert.Equal("'20260304 17:05:09'", d.DateTimeVBtoSQL(GDeclaration.EDBDriverType.EDTSQLClientADO))
        Assert.Equal("20260304", d.DateFormatStringRevDB())
    End Sub

    <Fact>
    Public Sub NullDateKeepsATimeOfDay()
        ' A null date is the first day of year 1, which SQL Server text renders as '00010101'.
        ' Setting only a time of day keeps the date part null, but the whole value stops counting
        ' as null. A DBNull column resets the value to null.
        Dim d As New GBDate
        d.SetDateNull()
        Assert.Equal("'00010101'", d.DateVBtoSQL(GDeclaration.EDBDriverType.EDBSQLServer))
        Assert.True(d.DateTimeIsNull())
        d.Value = #6:30:00 PM#
        Assert.True(d.DateIsNull())
        Assert.False(d.DateTimeIsNull())
        Assert.False(d.TimeIsNull())
        d.SQLToVB(DBNull.Value)
        Assert.True(d.DateTimeIsNull())
    End Sub

    <Fact>
    Public Sub NumbersAndBooleansIgnoreTheCultureAndReadColumns()
        Dim saved = Thread.CurrentThread.CurrentCulture
        ' French culture uses a comma as the decimal separator, but the SQL text must still use a
        ' point. The caller's culture is restored in Finally so later code on this thread is not
        ' affected.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("fr-FR")
        Try
            Dim n As New GBDouble(12.5)
            Assert.Equal("12.5", n.VBtoSQL())
        Finally
            Thread.CurrentThread.CurrentCulture = saved
        End Try
        Dim b As New GBBoolean
        ' A short -1, the usual true from an Access column, reads as true. It is written as True
        ' for Access and 1 for SQL Server.
        b.SQLToVB(-1S)
        Assert.Equal("True", b.VBtoSQL(GDeclaration.EDBDriverType.EAccess))
        Assert.Equal("1", b.VBtoSQL(GDeclaration.EDBDriverType.ESQLServer))
        ' a column object hands its Value on; a null column gives the empty value
        Dim s As New GBString
        ' When given a value object, SQLToVB copies its Value, and a DBNull gives the empty value.
        ' A GBLong filled from a double 7 is written without decimals.
        s.SQLToVB(New GBString("AB"))
        Assert.Equal("AB", s.Value)
        s.SQLToVB(DBNull.Value)
        Assert.Equal("", s.Value)
        Dim l As New GBLong
        l.SQLToVB(New GBDouble(7))
        Assert.Equal("7", l.VBtoSQL())
    End Sub

End Class
