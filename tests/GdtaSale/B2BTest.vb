Imports GBasic
Imports GdtaSale

''' <summary>
''' J3: a business's order through a partner contract (the sample's DTA6: Hotel Alpina's two day passes through the travel
''' agency WORLDTOUR), sold to the contract customer its B2B code names.
''' </summary>
<Collection("Installation")>
Public Class B2BTest

    ''' <summary>Generate(15 January 2025) for the orders of partner WORLDTOUR's contract SKI: the messages and errors, then the result.</summary>
    Friend Shared Function RunWorldTour() As List(Of String)
        DtaSale.Start()
        Dim events As New List(Of String)
        Dim contract As New GDta.GPartnerContract
        Assert.True(contract.Find(New GBString("01"), New GBString("WORLDTOUR"), New GBString("01"), New GBString("SKI")))
        Dim generator As New GSaleGenerator(New GBString("01"), True)
        AddHandler generator.MessageEvent, Sub(m) events.Add(m)
        AddHandler generator.ErrorEvent, Sub(e) events.Add("error " & e.message.Message & " " & e.Info)
        events.Add(generator.Generate(New GBDate(New Date(2025, 1, 15)), contract).ToString())
        Return events
    End Function

    ''' <summary>DTA6's lines in the shift: type, amount, client, contract customer, voucher, payment type, label.</summary>
    Private Shared Function Lines() As List(Of String)
        Return Sales.Rows(Sales.Shift, "SELECT OperationType, Amount, ClientCode, ContractCustomerCode, Voucher, PaymentTypeCode, Label FROM SOperation WHERE ExternalRef = 'DTA6' ORDER BY InternalRef")
    End Function

    <Fact>
    Public Sub ABusinessOrderIsSoldToItsContractCustomerOnTerm()
        Try
            Assert.Equal({"Trans Count 1", "Proc Trans 1", "Proc Sales 2", "Proc CRM Sales 0", "True"}, RunWorldTour())
            ' no client: every line goes to HOTEL with the order's voucher, and the hotel pays on term
            Assert.Equal({"8|70||HOTEL|V-6||HOTEL - V-6", "0|35||HOTEL|V-6||Day pass - Adult - 01/22/2025", "0|35||HOTEL|V-6||Day pass - Adult - 01/22/2025",
                          "2|70||HOTEL|V-6|TP|Term payment"}, Lines())
            ' the contact keeps the contract customer it was matched to
            Assert.Equal({"01|HOTEL|1|0"}, Sales.Rows("GDta.mdb", "SELECT ContractCustomer_CompanyCode, ContractCustomer_Code, PayOnCredit, UpdateNeeded FROM Contact WHERE ContactID = 'TA000001'"))
        Finally
            Sales.Reinstall()
        End Try
    End Sub

    <Fact>
    Public Sub ABusinessThePartnerDoesNotKnowIsSoldWithoutContractCustomer()
        Try
            DtaSale.Start()
            Sales.Rows("GDta.mdb", "UPDATE ContactAttribute SET StringValue = 'OTHER' WHERE AKey = 'G7B2BCODE'")
            ' the message "unknown B2B" (once for the order, once for its items), then the order sold as a person's, paid as such
            Assert.Equal({"Trans Count 1", "Warn Unknow B2 BTA000001", "Warn Unknow B2 BTA000001", "Proc Trans 1", "Proc Sales 2", "Proc CRM Sales 0", "True"}, RunWorldTour())
            Assert.Equal({"8|70|||||", "0|35|||||Day pass - Adult - 01/22/2025", "0|35|||||Day pass - Adult - 01/22/2025", "2|70||||CASH|Cash"}, Lines())
        Finally
            Sales.Reinstall()
        End Try
    End Sub

End Class
