Imports GBasic
Imports GdtaSale

''' <summary>
''' 001 as its host runs it: started (J0), then the sample's pending online orders of company 01 generated for 15 January
''' 2025 (J1): DTA3, Anna Berg's two day passes on her key cards, sold in the web shift (J1a, J1b); DTA4, Anne Martin's day
''' pass without a data carrier, a customer order to pick up (J1c); DTA5, an unknown product, rolled back (J6).
''' </summary>
<Collection("Installation")>
Public Class GenerateTest

    <Fact>
    Public Sub InitStartsTheComponentsAndReadsItsMessages()
        DtaSale.Start()
        Assert.True(GGDtaSale.Init())
        Dim generator As New GSaleGenerator(New GBString("01"), True)
        Dim folder As String = IO.Path.Combine(Installation.Use(), "Data", "Current", "History", "Guidta")
        Dim log As String = IO.File.ReadAllText(IO.Directory.GetFiles(folder, "log.txt", IO.SearchOption.AllDirectories).Max())
        Assert.Contains("Log Initfor Date", log)
    End Sub

    <Fact>
    Public Sub GenerateTurnsThePendingOrdersIntoSalesAndAccountsThem()
        Try
            Assert.Equal({"Trans Count 4", "0/4", "shift 01-ADMIN-M1-C1", "1/4", "2/4", "error No published ticket for the product. SKI|NOPASS|ADULT|STD", "3/4",
                          "Proc Trans 3", "Proc Sales 4", "Proc CRM Sales 1", "True"}, Sales.Run())
            Assert.Equal({"O-DTA3|2025-01-15 00:00:00", "O-DTA4|2025-01-15 00:00:00", "O-DTA5|", "O-DTA6|2025-01-15 00:00:00"},
                         Sales.Rows("GDta.mdb", "SELECT InternalRef, AccountingDate FROM [Order] WHERE OrderID > '2' ORDER BY 1"))
            ' a second run finds only the failed order, and generates nothing
            Dim again As List(Of String) = Sales.Run()
            Assert.Equal({"Trans Count 1", "Proc Trans 0", "Proc Sales 0"}, again.Where(Function(e) e.StartsWith("Trans") Or e.StartsWith("Proc T") Or e.StartsWith("Proc S")))
        Finally
            Sales.Reinstall()
        End Try
    End Sub

    <Fact>
    Public Sub AnOrderOnKeyCardsBecomesTheSalesOfItsNewClient()
        Try
            Sales.Run()
            ' the transaction's header (with its total), a sale line a ticket (the control number the gates gave), the payment
            Assert.Equal({"1|8|70|WB0000001|0|PAY-3 - WB0000001 - Berg - 01-12345679", "2|0|35|WB0000001|4581|Day pass - Adult - 01/20/2025",
                          "3|0|35|WB0000001|4582|Day pass - Adult - 01/20/2025", "4|2|70|WB0000001|0|Cash"},
                         Sales.Rows(Sales.Shift, "SELECT InternalRef, OperationType, Amount, ClientCode, NumControlTicket, Label FROM SOperation WHERE ExternalRef = 'DTA3' ORDER BY TransactionCode, InternalRef > 1, InternalRef"))
            Assert.Equal({"2|CTNUM|01-12345678", "2|UPID|15_203_4581", "2|NAME|Berg", "3|CTNUM|01-12345679", "3|UPID|15_203_4582", "3|NAME|Berg", "9|UPID|01_204_1", "10|UPID|01_204_2"},
                         Sales.Rows(Sales.Shift, "SELECT SOperation_InternalRef, Code, Info FROM SSaleMoreInfo ORDER BY SOperation_InternalRef, rowid"))
            Assert.Equal({"WB0000001|Berg|Anna|Innsbruck|A"}, Sales.Rows("GGCLient.mdb", "SELECT Code, Name, SurName, Town, Country_ListCode FROM Client WHERE Code <> 'C0000001'"))
            Assert.Equal({"WB0000001|4581|1", "WB0000001|4582|1"},
                         Sales.Rows("GDta.mdb", "SELECT c.ClientCode, t.TicketNumber, t.IntegrationStatus FROM TicketItem t JOIN Contact c ON c.ContactID = t.Contact_ContactID WHERE Order_InternalRef = 'O-DTA3'"))
        Finally
            Sales.Reinstall()
        End Try
    End Sub

    <Fact>
    Public Sub AnOrderWithoutDataCarrierBecomesACustomerOrderToPickUp()
        Try
            Sales.Run()
            Assert.Equal({"C1000000000001|C0000001|35|M1|0|2025-01-21 00:00:00"},
                         Sales.Rows("GGCLient.mdb", "SELECT Code, Client_Code, TotalAmount, SaleCashDeskModel, SendToHome, ExpectedSaleDate FROM CurrentOrder WHERE ExternalRef = 'DTA4'"))
            Assert.Equal({"DAY|1|35|Martin"}, Sales.Rows("GGCLient.mdb", "SELECT o.TicketCode, o.Quantity, o.Amount, i.Info FROM SOOrder o JOIN SMIOrder i ON i.SOOrder_InternalRef = o.InternalRef WHERE o.Order_Code = 'C1000000000001'"))
            Assert.Equal({"C1000000000001|35|CASH|PAY-4"}, Sales.Rows("GGCLient.mdb", "SELECT Code, Amount, PaymentTypeCode, Comment FROM PaymentOrder WHERE ExternalRef = 'DTA4'"))
            ' in the shift, the payment taken online is balanced by the order's
            Assert.Equal({"3|-35|CASH", "2|35|CASH"}, Sales.Rows(Sales.Shift, "SELECT OperationType, Amount, PaymentTypeCode FROM SOperation WHERE ExternalRef = 'DTA4' AND OperationType <> 8 ORDER BY InternalRef"))
        Finally
            Sales.Reinstall()
        End Try
    End Sub

    <Fact>
    Public Sub AKeyCardOrderedWithATicketComesFirstInTheCustomerOrder()
        Try
            DtaSale.Start()
            ' Anne Martin's day pass comes with a key card (a product ending with the key code KEYCARD), linked to it
            Sales.Rows("GDta.mdb", "INSERT INTO PublishedTicket VALUES ('01', 2, '01', 'SKI', 'DAY-KEYCARD', 'ADULT', 'STD', '01', 'ADULT', '01', 'DAY', 1, 1, 1);" &
                       "INSERT INTO OrderItem (Order_InternalRef, OrderItemID, MainOrderItemID, Contact_CompanyCode, Contact_ContactID, ProductID, ConsumerCategoryID, PriceCategoryID, ValidityStartDate, TicketPrice) " &
                       "VALUES ('O-DTA4', '42', '41', '01', 'WM000001', 'DAY-KEYCARD', 'ADULT', 'STD', '2025-01-21 00:00:00', 40);" &
                       "INSERT INTO TicketItem (Order_InternalRef, OrderItemID, TicketItemID, Contact_CompanyCode, Contact_ContactID, IdentificationType) VALUES ('O-DTA4', '42', '421', '01', 'WM000001', 2)")
            Sales.Run()
            ' the key card's line is a main line of its own, before the contact's day pass
            Assert.Equal({"1|40|0|0", "2|35|0|0"}, Sales.Rows("GGCLient.mdb", "SELECT InsertNum, Amount, MainInternalRef, LinkQuantity FROM SOOrder WHERE Order_Code = 'C1000000000001' ORDER BY InsertNum"))
        Finally
            Sales.Reinstall()
        End Try
    End Sub

    <Fact>
    Public Sub ARunWhoseLastOrderIsRolledBackSucceeds()
        Try
            Sales.Run()
            ' only the failed order is left: it is rolled back, as in the first run, and the run goes on to its end
            Assert.Equal("True", Sales.Run().Last())
        Finally
            Sales.Reinstall()
        End Try
    End Sub

    <Fact>
    Public Sub AnInfoGivenByTheOrderAndByTheTicketIsStoredFromBoth()
        Try
            DtaSale.Start()
            ' Anna Berg's day passes ask for the info MCOWN; her order's item gives it, and her first ticket too
            Sales.Rows("GData.mdb", "UPDATE PriceGroupTicketMoreInfo SET Mandatory = 1 WHERE MoreInfo_Code = 'MCOWN'")
            Sales.Rows("GDta.mdb", "INSERT INTO OrderItemAttribute VALUES ('O-DTA3', '31', '01-MCOWN', 0, 'Own', NULL);" &
                       "INSERT INTO TicketItemAttribute VALUES ('O-DTA3', '311', '01-MCOWN', 0, 'Mine', NULL)")
            Assert.Equal("True", Sales.Run().Last())
            Assert.Equal({"2|Own", "2|Mine", "3|Own"}, Sales.Rows(Sales.Shift, "SELECT SOperation_InternalRef, Info FROM SSaleMoreInfo WHERE Code = 'MCOWN' ORDER BY rowid"))
        Finally
            Sales.Reinstall()
        End Try
    End Sub

    <Fact>
    Public Sub AFailedOrderIsRolledBack()
        Try
            Sales.Run()
            Assert.Empty(Sales.Rows(Sales.Shift, "SELECT * FROM SOperation WHERE ExternalRef = 'DTA5'"))
            Assert.Empty(Sales.Rows("GGCLient.mdb", "SELECT * FROM CurrentOrder WHERE ExternalRef = 'DTA5'"))
            Assert.Equal({"0|0"}, Sales.Rows("GDta.mdb", "SELECT i.IntegrationStatus, t.IntegrationStatus FROM OrderItem i JOIN TicketItem t USING (Order_InternalRef, OrderItemID) WHERE Order_InternalRef = 'O-DTA5'"))
        Finally
            Sales.Reinstall()
        End Try
    End Sub

End Class
