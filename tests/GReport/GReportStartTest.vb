Imports GBasic

<Collection("Installation")>
Public Class GReportStartTest

    <Fact>
    Public Sub InitAccountStartsTheFrameworkAndTheWorkDatabase()
        ' Report.Start initialises GGReport for company 01 once per process. The company code must
        ' read 01 and the anomalies work table must start empty.
        Dim gr = Report.Start()
        Assert.Equal("01", gr.ACompanyCode.Value)
        Assert.Empty(Report.Rows("SELECT * FROM AnomaliesBook"))
        Assert.NotNull(gr.MakeErrorItemList())
    End Sub

End Class
