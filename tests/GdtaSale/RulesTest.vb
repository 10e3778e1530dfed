Imports GBasic
Imports GdtaSale

''' <summary>
''' The rules 001's generation rests on: which orders are due (the sale-time limit), an item for several persons split into
''' one sale a person, and which tickets are sold at once and which wait in a customer order.
''' </summary>
<Collection("Installation")>
Public Class RulesTest

    <Fact>
    Public Sub OrdersAreDueUpToTheLastPastSaleTimeLimit()
        Dim limit As New GBDate(Date.Now.AddHours(1))
        Dim due As Date = GSaleGenerator.GetSaleTimeLimit(limit).Value
        Assert.Equal(limit.Value.ToString("HH:mm"), due.ToString("HH:mm"))
        Assert.InRange(due, Date.Now.AddDays(-1), Date.Now)
        ' without a limit, every order inserted until now is due
        Dim none As New GBDate
        none.SetDateNull()
        Assert.InRange(GSaleGenerator.GetSaleTimeLimit(none).Value, Date.Now.AddSeconds(-5), Date.Now)
        Try
            DtaSale.Start()
            ' the sample's limit is 18:00: DTA5, inserted now, waits for the next run
            Sales.Rows("GDta.mdb", "UPDATE [Order] SET InsertDate = '" & Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & "' WHERE OrderID = '5'")
            Assert.Equal("Trans Count 3", Sales.Run()(0))
        Finally
            Sales.Reinstall()
        End Try
    End Sub

    <Fact>
    Public Sub AnItemForSeveralPersonsIsSoldToEachOfThem()
        Try
            DtaSale.Start()
            ' Anna Berg orders a third day pass (3 x 35), for Carl Weber, a new contact too
            Sales.Rows("GDta.mdb", "INSERT INTO Contact (CompanyCode, ContactID, ContactType, FirstName, LastName) VALUES ('01', 'WC000001', 'B2C', 'Carl', 'Weber');" &
                       "UPDATE OrderItem SET Quantity = 3 WHERE OrderItemID = '31'; UPDATE [Order] SET TotalAmount = 105 WHERE OrderID = '3';" &
                       "INSERT INTO TicketItem (Order_InternalRef, OrderItemID, TicketItemID, Contact_CompanyCode, Contact_ContactID, Identification, IdentificationType, PermissionSerialNumber) " &
                       "VALUES ('O-DTA3', '31', '313', '01', 'WC000001', '01-12345680', 0, '15-203-4583')")
            Sales.Run()
            ' one sale a ticket, with its own gate number, together the payment
            Assert.Equal({"WB0000001|35|4581", "WB0000001|35|4582", "WC0000001|35|4583"}, Sales.Rows(Sales.Shift, "SELECT ClientCode, Amount, NumControlTicket FROM SOperation WHERE ExternalRef = 'DTA3' AND OperationType = 0 ORDER BY InternalRef"))
            Assert.Equal({"105|105"}, Sales.Rows(Sales.Shift, "SELECT SUM(CASE OperationType WHEN 0 THEN Amount END), SUM(CASE OperationType WHEN 2 THEN Amount END) FROM SOperation WHERE ExternalRef = 'DTA3'"))
            Assert.Empty(Sales.Rows("GSDControl.mdb", "SELECT * FROM Permission WHERE TicketItemId = ''"))
            Assert.Equal({"311|WB000001|4581|1", "312|WB000001|4582|1", "313|WC000001|4583|1"}, Sales.Rows("GDta.mdb", "SELECT TicketItemID, Contact_ContactID, TicketNumber, IntegrationStatus FROM TicketItem WHERE Order_InternalRef = 'O-DTA3'"))
        Finally
            Sales.Reinstall()
        End Try
    End Sub

    <Fact>
    Public Sub AnItemTheChannelFailedIsSoldUnprintedNotOrdered()
        Try
            DtaSale.Start()
            ' Anne Martin's day pass, booked without a data carrier, failed on the channel
            Sales.Rows("GDta.mdb", "UPDATE OrderItem SET SuccessfulFlag = 0 WHERE OrderItemID = '41'")
            Sales.Run()
            Assert.Empty(Sales.Rows("GGCLient.mdb", "SELECT * FROM CurrentOrder WHERE ExternalRef = 'DTA4'"))
            Assert.Equal({"DTA3|1", "DTA3|1", "DTA4|0", "DTA6|1", "DTA6|1"}, Sales.Rows(Sales.Shift, "SELECT ExternalRef, RealNumberOfPrinted FROM SOperation WHERE OperationType = 0 ORDER BY InternalRef"))
        Finally
            Sales.Reinstall()
        End Try
    End Sub

End Class
