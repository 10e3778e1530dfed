Imports GBasic

<Collection("Installation")>
Public Class DTAOrderCheckTest

    <Fact>
    Public Sub MakeHeaderEditListsTheOnlineOrdersNeitherAccountedNorInTheClientsOrders()
        Report.Start()
        Dim check As New GReport.GReportDTAOrder
        Dim company As New GData.GCompany
        Assert.True(GData.GDGlobal.GD.FindCompany(New GBString("01"), company))
        ' Only the company and the January period are given; there are no criteria or groupings.
        Assert.True(check.Make(New GBString("01"), Report.Day("2025-01-01"), Report.Day("2025-01-31")), GB.Error.ToString())
        ' DTA1: 60 ordered, 40 accounted, none in the clients' orders; DTA2's 40 are in the clients' orders
        Assert.Equal({"DTA1|60|40|0"}, Report.Rows("SELECT ConfirmationNumber, DTAAmount, AccountAmount, CRMAmount FROM DTAOrder"))
        check.Header(company, Report.Day("2025-01-01"), Report.Day("2025-01-31"))
        check.Edit(GUI.GReportViewer.DestinationEnum.eFile)
        Dim printed = Report.Printed("DTAOrderCheck")
        ' The printed file must begin with the report title and hold the DTA1 line: 60 ordered, 40
        ' accounted, 0 in the clients' orders.
        Assert.StartsWith("Online orders not accounted", printed)
        Assert.Contains("| DTA1 | 60 | 40 | 0", printed)
    End Sub

End Class
