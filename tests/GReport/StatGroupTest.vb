Imports GBasic
Imports GReport.GDeclaration

<Collection("Installation")>
Public Class StatGroupTest

    <Fact>
    Public Sub StatGroupsAreDisconnectedUnlessATicketIsInTwoOfThem()
        Dim gr = Report.Start()
        Dim stat = ESaleBookGrpCriteria.ESBGCStatGroup, user = ESaleBookGrpCriteria.ESBGCUser
        ' no level groups by statistic group: nothing to check
        Assert.True(gr.IsStatGroupDisconnected(New GBString("01"), user, user, user, Nothing))
        ' the day pass is in SKI1 and SKI2
        Assert.False(gr.IsStatGroupDisconnected(New GBString("01"), user, stat, user, Report.Crit("SKI*")))
        Assert.Contains("A ticket is in two statistic groups. Message 38-1", GB.Error.ToString())
        Assert.True(gr.IsStatGroupDisconnected(New GBString("01"), stat, user, user, Report.Crit("SKI1")))
    End Sub

End Class
