Imports GBasic
Imports GReport.GDeclaration

''' <summary>The VAT book: the sales' amounts, tax and net, by user and VAT rate.</summary>
<Collection("Installation")>
Public Class VATBookTest

    ''' <summary>
    ''' Every filter is Nothing except the VAT rate criteria given. Nothing there means no rate
    ''' filter. The range is January, grouped by user, then VAT rate at both lower levels.
    ''' </summary>
    Private Shared Function Make(ByVal book As GReport.GReportVATBook, ByVal vats As GCollectionGCriteria) As Boolean
        Return book.Make(New GBString("01"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, vats, Nothing,
                         Report.Day("2025-01-01"), Report.Day("2025-01-31"), Nothing, ESaleBookGrpCriteria.ESBGCUser, ESaleBookGrpCriteria.ESBGCVATRate, ESaleBookGrpCriteria.ESBGCVATRate, True, True, Report.Bar())
    End Function

    <Fact>
    Public Sub MakeHeaderEditPrintsTheTaxByUserAndRate()
        Report.Start()
        Dim book As New GReport.GReportVATBook
        Dim company As New GData.GCompany
        Assert.True(GData.GDGlobal.GD.FindCompany(New GBString("01"), company))
        ' two day passes sold (40, tax 8), one refunded (-20, tax -4): 20 of which 4 of tax at 25 %
        Assert.True(Make(book, Nothing), GB.Error.ToString())
        ' 40 - 20 = 20 gross and 8 - 4 = 4 tax leave 20 - 4 = 16 net, at a rate of 25 %.
        Assert.Equal({"ADMIN|25|VAT Standard rate|DAY01|20|4|16"}, Report.Rows("SELECT Col1, Col3, Col4, Ticket, Amount, TaxAmount, HTAmount FROM VATBook"))
        book.Header(company, "01", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Report.Crit("25"), Nothing,
                    Report.Day("2025-01-01"), Report.Day("2025-01-31"), Nothing)
        ' The file destination lets Report.Printed read the VAT book back.
        book.Edit(GUI.GReportViewer.DestinationEnum.eFile, ESaleBookGrpCriteria.ESBGCUser, ESaleBookGrpCriteria.ESBGCVATRate, ESaleBookGrpCriteria.ESBGCVATRate, True, True, New GBString("VAT"), Nothing, EGraphicType.EGTNone)
        Dim printed = Report.Printed("VATBook")
        Assert.StartsWith("VAT book", printed)
        Assert.Contains("FGH1TaxAmount='Tax Amount'", printed)
        Assert.Contains("| 25 | VAT Standard rate |  |  | DAY01 | Day pass | 20 | 4 | 16", printed)
        ' a VAT rate criterion that excludes 25 % leaves nothing
        Assert.True(Make(book, Report.Crit("25", False)), GB.Error.ToString())
        Assert.Empty(Report.Rows("SELECT * FROM VATBook"))
    End Sub

End Class
