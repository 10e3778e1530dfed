''' <summary>
''' J5: loyalty miles, where company 01's licence allows them (SEPLoyaltyMilesCard, off in the sample): Anna Berg's first key
''' card (DTA3) is a loyalty card of the model MILES, which gives 10 miles a day pass.
''' </summary>
<Collection("Installation")>
Public Class MilesTest

    <Fact>
    Public Sub AKeyCardCollectsMilesOnlyWhereTheLicenceAllows()
        Const Miles As String = "SELECT Code, Info FROM SSaleMoreInfo WHERE Code LIKE 'LM%' ORDER BY Code"
        Try
            Sales.Run()
            Assert.Empty(Sales.Rows(Sales.Shift, Miles))
            Assert.Empty(Sales.Rows("GGCLient.mdb", "SELECT * FROM MileHisto"))
            Sales.Reinstall()
            Sales.Rows("GData.mdb", "INSERT INTO CompanyRight VALUES ('01', 'SEPLoyaltyMilesCard')")
            Sales.Run()
            Assert.Equal({"LMAOT|10", "LMCRD|L0000001"}, Sales.Rows(Sales.Shift, Miles))
            Assert.Equal({"WB0000001|10|Day pass - Adult - 01/20/2025|C1|ADMIN"}, Sales.Rows("GGCLient.mdb", "SELECT Client_Code, Miles, Label, CashDeskCode, UserCode FROM MileHisto"))
        Finally
            Sales.Reinstall()
        End Try
    End Sub

End Class
