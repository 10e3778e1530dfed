Imports GBasic
Imports GReport.GDeclaration

''' <summary>The prepaid card books: the card's credits against its sales, and the credits given twice.</summary>
<Collection("Installation")>
Public Class TempoBooksTest

    <Fact>
    Public Sub MakeHeaderEditShowTheSampleCardCreditsAndSales()
        Report.Start()
        Dim company As New GData.GCompany
        Assert.True(GData.GDGlobal.GD.FindCompany(New GBString("01"), company))
        Dim first As GBDate = Report.Day("2025-01-01"), last As GBDate = Report.Day("2025-01-31")

        ' card 1234567: three credits (50) given, two day passes (40) sold on it (GTempo's card ticket), by user and card
        Dim book As New GReport.GReportTempoBook
        Dim g1 = ETempoBookGrpCriteria.ETBGCUser, g2 = ETempoBookGrpCriteria.ETBGCCardNumber
        Assert.True(book.Make(New GBString("01"), Nothing, Nothing, Nothing, Nothing, Nothing, first, last, g1, g2, g2, False), GB.Error.ToString())
        Assert.Equal({"ADMIN|1234567|3|50|2|-40"}, Report.Rows("SELECT Col1, Col3, QuantityS, Send, QuantityR, Receive FROM TempoBook"))
        book.Header(company, "01", Nothing, Nothing, Nothing, Nothing, Report.Crit("1234567"), first, last)
        book.Edit(0, g1, g2, g2, False, New GBString(""))
        Dim text As String = Report.Window()
        Assert.Contains("PNbGrp;2;TRUE", text)
        Assert.Contains("ADMIN | Administrator  | 1234567 |  |  |  |  | 3 | 50 | 2 | -40", text)
        ' in detail, each credit on a row of its own: the two equal credits of 20 both
        book = New GReport.GReportTempoBook
        Assert.True(book.Make(New GBString("01"), Nothing, Nothing, Nothing, Nothing, Nothing, first, last, g1, g2, g2, True), GB.Error.ToString())
        Assert.Equal({"0|0|1|10", "0|0|1|20", "0|0|1|20", "2|-40|0|0"}, Report.Rows("SELECT QuantityR, Receive, QuantityS, Send FROM TempoBook ORDER BY QuantityR, Send"))

        ' the two credits of bar code BC0001, and the run that ends the set whole: BC0003 credited at 09:30 and at 09:35
        Assert.True(GAccount.GA.ExecuteQuery("INSERT INTO CreditTemposki VALUES ('01', '01D120250115080000', 4, '2025-01-15 09:30:00', '1234567', 'BC0003', 15), ('01', '01D120250115080000', 5, '2025-01-15 09:35:00', '1234567', 'BC0003', 15)"), GB.Error.ToString())
        Try
            Dim doubles As New GReport.GReportTempoDoublon
            Assert.True(doubles.Make(New GBString("01"), first, Report.Day("2025-01-31 23:59:59"), True), GB.Error.ToString())
            Assert.Equal({"BC0001|09:20:00|20", "BC0001|09:25:00|20", "BC0003|09:30:00|15", "BC0003|09:35:00|15"}, Report.Rows("SELECT BarCode, substr(TempoDate, 12), Credit FROM TempoDoublon ORDER BY TempoDate"))
            doubles.Header(company, "01", first, last, True)
            doubles.Edit(0, True)
            text = Report.Window()
            Assert.Contains("FGHCardNumber='Card Number'", text)
            Assert.Contains("BC0001 | 01/15/2025 09:25:00 | ADMIN | D1 | M1 | 1234567 | 20", text)
            Assert.Contains("BC0003 | 01/15/2025 09:35:00 | ADMIN | D1 | M1 | 1234567 | 15", text)
        Finally
            GAccount.GA.ExecuteQuery("DELETE FROM CreditTemposki WHERE BarCode = 'BC0003'")
        End Try
    End Sub

End Class
