Imports System.IO
Imports GBasic

''' <summary>A log line appended, dated, in a folder the log makes.</summary>
<Collection("Installation")>
Public Class GLogFileTest

    <Fact>
    Public Sub LogsDatedLinesInAFolderItMakes()
        ' Init creates the missing folders of the unique path. A False first flag writes the text
        ' bare, while True prefixes "yyyy-MM-dd HH:mm:ss ". The file is then read back with
        ' forward slashes.
        Installation.Use()
        GB.Init()
        Dim path As String = GB.G7Path & "\log\History\" & Guid.NewGuid().ToString("N") & "\log.txt"
        Dim log As New GLogFile
        Assert.True(log.Init(path))
        log.Log("=====", False, True)
        log.Log("Import stopped", True, True)
        log.CloseLog()
        Dim lines() As String = File.ReadAllLines(path.Replace("\", "/"))
        Assert.Equal("=====", lines(0))
        Assert.Matches("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d Import stopped$", lines(1))
    End Sub

End Class
