Imports GBasic

''' <summary>GB's number and text helpers and the shared error, where the reports and the devices rely on their rules.</summary>
Public Class GBHelpersTest

    ''' <summary>A message file as GError.Init reaches it (late-bound FindMessage).</summary>
    Public Class Messages
        ''' <summary>
        ''' GError.Init calls FindMessage late-bound, so any object with this signature works. The
        ''' returned text shows which group and number were requested.
        ''' </summary>
        Public Function FindMessage(ByVal group As Integer, ByVal number As Integer) As String
            Return "text " & group & "-" & number
        End Function
    End Class

    <Fact>
    Public Sub ErrorTakesItsTextFromTheMessageFileOrAString()
        Dim e As New GError
        ' A STOP level given to Init is stored as ECritical. ToString produces "form.method:
        ' message (detail)", using the text from the message object.
        e.Init(New Messages, 12, 2, GDeclaration.EErrorLevel.ERRORLEVELSTOP, "frmDBCreate", "CreateDB", "GData", "", 0, "")
        Assert.Equal("text 12-2", e.message.Message)
        Assert.Equal(2, e.message.Code)
        Assert.Equal(GDeclaration.EErrorLevel.ECritical, e.Level)
        Assert.Equal("frmDBCreate.CreateDB: text 12-2 (GData)", e.ToString())
        ' InitWithString takes the text directly and resets the message code to 0. The number 18
        ' is appended as " #18", and the empty detail adds no parentheses.
        e.InitWithString("File compression failed", GDeclaration.EErrorLevel.eError, "BackupTask", "ZipFiles", "", "", 18, "")
        Assert.Equal("BackupTask.ZipFiles: File compression failed #18", e.ToString())
        Assert.Equal(0, e.message.Code)
    End Sub

    <Fact>
    Public Sub NumbersAndTextFollowTheirRules()
        Assert.Equal(3, GGBasic.LuhnCheck("799273987", "1"))
        ' Halves round away from zero: 2.5 gives 3 and -0.125 gives -0.13. Banker's rounding would
        ' give 2 and -0.12 instead.
        Assert.Equal(3.0, GB.RoundDouble(2.5, 0))
        Assert.Equal(-0.13, GB.RoundDouble(-0.125, 2))
        ' The comparison tolerates binary rounding error, so 0.1 + 0.2 counts as 0.3, while a gap
        ' of 0.01 does not.
        Assert.True(GB.IsDoubleEQ(0.1 + 0.2, 0.3))
        Assert.False(GB.IsDoubleEQ(10.0, 10.01))
        ' Tabul pads with spaces up to the given width. Text longer than the width is returned
        ' whole, not truncated.
        Assert.Equal("Date    : ", GB.Tabul("Date", 8) & ": ")
        Assert.Equal("Company name", GB.Tabul("Company name", 4))
        ' Consecutive InternalRef values increase.
        Dim first As Double = GB.InternalRef(), second As Double = GB.InternalRef()
        Assert.True(second > first)
        Dim c As New Collection
        c.Add(New GBString("Paper A"), "P1")
        ' FindColItem returns Nothing for an unknown key, where Collection.Item would throw.
        Assert.Equal("Paper A", CType(GB.FindColItem(c, "P1"), GBString).Value)
        Assert.Null(GB.FindColItem(c, "P2"))
    End Sub

End Class
