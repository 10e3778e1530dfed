Imports System.IO
Imports GBasicCS

''' <summary>Trace lines go to the source's file, up to the level the installation sets for it.</summary>
<Collection("Installation")>
Public Class GTraceTest

    <Fact>
    Public Sub PrintsUpToTheSourcesLevel()
        Dim folder As String = Installation.Use()
        Dim trace As New GTrace(TraceSourceEnum.DataTransfert)
        Dim file As String = folder & "/G7/log/DataTransfert.log"
        ' TraceFilename keeps the backslashes it is built with, while the file is read at the
        ' forward-slash path.
        Assert.Equal(folder & "/G7\log\DataTransfert.log", trace.TraceFilename)
        trace.Print(TraceLevel.Error_, "Copy of {0} failed", "Company")
        trace.Print(TraceLevel.Verbose, "detail")
        ' The installation sets this source to Info, so Error and Info lines print and Verbose
        ' ones do not.
        Assert.True(trace.IsTraceEnabled(TraceLevel.Info))
        Assert.False(trace.IsTraceEnabled(TraceLevel.Verb))
        Dim text As String = IO.File.ReadAllText(file)
        Assert.Matches("\d\d:\d\d:\d\d\.\d{3} \[Error\] Copy of Company failed", text)
        Assert.DoesNotContain("detail", text)
        Dim ini As New GBasic.GConfig(folder & "/G7/GTrace.ini")
        ' The new level takes effect on the same GTrace object. Finally puts Info back for the
        ' other tests.
        ini.WriteString("Trace", "DataTransfert", "Verbose")
        Try
            ' The object is written as XML after the prefix.
            trace.PrintObject(TraceLevel.Verbose, "Item: ", New GBasic.GBString("A1"))
            Assert.Contains("[Verbose] Item: <?xml", IO.File.ReadAllText(file))
            Assert.Contains("<Value>A1</Value>", IO.File.ReadAllText(file))
        Finally
            ini.WriteString("Trace", "DataTransfert", "Info")
        End Try
    End Sub

End Class
