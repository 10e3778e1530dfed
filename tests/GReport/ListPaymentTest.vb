Imports GBasic
Imports GReport.GDeclaration

<Collection("Installation")>
Public Class ListPaymentTest

    ''' <summary>
    ''' Runs the payment list for company 01 over January 2025, grouped by user on all three levels.
    ''' Only the payment criterion changes between calls.
    ''' </summary>
    Private Shared Function Make(ByVal list As GReport.GReportListPayment, ByVal payments As GCollectionGCriteria) As Boolean
        Return list.Make(New GBString("01"), payments, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"), Nothing,
                         ESaleBookGrpCriteria.ESBGCUser, ESaleBookGrpCriteria.ESBGCUser, ESaleBookGrpCriteria.ESBGCUser, True, True, Report.Bar())
    End Function

    <Fact>
    Public Sub MakeHeaderEditPrintsThePaymentsByUser()
        Report.Start()
        Dim list As New GReport.GReportListPayment
        Dim company As New GData.GCompany
        Assert.True(GData.GDGlobal.GD.FindCompany(New GBString("01"), company))
        Assert.True(Make(list, Nothing), GB.Error.ToString())
        ' The payment and the refund stay on two rows, 40 and -20 with one operation each, rather
        ' than being netted into a single 20.
        Assert.Equal({"ADMIN|CASH|Cash|1|40", "ADMIN|CASH|Cash|1|-20"}, Report.Rows("SELECT Col1, PaymentTypeCode, Label, NbOperation, Amount FROM ListPayment"))
        ' The header shows CASH as its payment criterion, with the same January period used by
        ' Make.
        list.Header(company, Nothing, Nothing, Nothing, Nothing, Report.Crit("CASH"), Nothing, Nothing, Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"), Nothing)
        list.Edit(GUI.GReportViewer.DestinationEnum.eFile, ESaleBookGrpCriteria.ESBGCUser, ESaleBookGrpCriteria.ESBGCUser, ESaleBookGrpCriteria.ESBGCUser, True, True, New GBString(""), Nothing, EGraphicType.EGTNone)
        ' The file this report prints to is named ListPaymentEuro, not ListPayment.
        Dim printed = Report.Printed("ListPaymentEuro")
        Assert.Contains("FRHEditComp='Company 1 (01)'", printed)
        Assert.Contains("| CASH | Cash | 1 | 40 |", printed)
        ' a payment criterion that excludes cash leaves nothing
        Assert.True(Make(list, Report.Crit("CASH", False)), GB.Error.ToString())
        Assert.Empty(Report.Rows("SELECT * FROM ListPayment"))
    End Sub

    <Fact>
    Public Sub TestRunsItsGroupingCombinationsIntoItsLog()
        Report.Start()
        ' Each grouping is keyed by its enum value as text. The log must then name both orders of
        ' the two groupings: user then payment type, and the reverse.
        Dim grps As New GCollectionGMessage
        For Each g In {ESaleBookGrpCriteria.ESBGCUser, ESaleBookGrpCriteria.ESBGCPaymentType}
            grps.Add(New GMessage With {.Code = g}, CStr(CInt(g)))
        Next
        ' A fresh GUID in the file name gives each run its own log in the temp folder.
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "listpayment-test-" & Guid.NewGuid().ToString("N") & ".log")
        Dim log As New GLogFile
        Assert.True(log.Init(path))
        Try
            Assert.True(New GReport.GReportListPayment().Test(New GBString("01"), Report.Day("2025-01-01"), Report.Day("2025-01-31"), grps, log, Report.Bar()), GB.Error.ToString())
            ' The log is closed before File.ReadAllText reads it back.
            log.CloseLog()
            Dim text As String = IO.File.ReadAllText(path)
            Assert.Contains("ESBGCUser, ESBGCPaymentType", text)
            Assert.Contains("ESBGCPaymentType, ESBGCUser", text)
        Finally
            ' The temp log is deleted in Finally even when an assertion fails. File.Delete raises
            ' no error if the file does not exist.
            IO.File.Delete(path)
        End Try
    End Sub

End Class
