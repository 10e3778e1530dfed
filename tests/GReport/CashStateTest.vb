Imports GBasic

<Collection("Installation")>
Public Class CashStateTest

    <Fact>
    Public Sub MakeEditPrintsTheShiftsPaymentsUnderTheSessionHeader()
        Dim gr = Report.Start()
        ' Connects the sales module to one shift database file for company 01 and 15 January 2025.
        ' The Finally block disconnects it even when an assertion fails.
        Assert.True(GSale.GSLGlobal.GSL.GetSCashStateFromFile(GB.GPath & "\DB\01\20250115\01-ADMIN-M1-D1-1.mdb"), GB.Error.ToString())
        Try
            ' The shared session header is filled by hand before RSHeader.Make: company 01,
            ' accounting dates from 15 January to 15 January, and connected company 01. state.Make
            ' runs after that.
            gr.RSHeader.CompanyCodes = New GCollectionString
            gr.RSHeader.CompanyCodes.Add("01", "01")
            gr.RSHeader.AccountingBeginDate = Report.Day("2025-01-15")
            gr.RSHeader.AccountingEndDate = Report.Day("2025-01-15")
            gr.RSHeader.ConnectCompanyCode = New GBString("01")
            gr.RSHeader.Make()
            Dim state As New GReport.GReportCashState
            state.Make()
            ' the shift's cash payment (40) and refund (-20), its term payment (20), and the card payment type with none
            Assert.Equal({"CARD|0|0", "CASH|2|20", "TP|1|20"}, Report.Rows("SELECT PaymentTypeCode, NbOperation, Amount FROM RCashState ORDER BY PaymentTypeCode"))
            ' the cash desk reads the same rows back
            Dim rows As New List(Of GReport.GRCashState)
            ' GetReportCashStates reads the RCashState rows back into objects. The projection is
            ' sorted because the test does not rely on the order of the returned list; CASH:20 is
            ' the 40 payment plus the -20 refund.
            Assert.True(gr.GetReportCashStates(rows), GB.Error.ToString())
            Assert.Equal({"CARD:0", "CASH:20", "TP:20"}, rows.Select(Function(r) r.PaymentTypeCode.Value & ":" & r.Amount.Value).OrderBy(Function(x) x).ToArray())
            ' The printed CASH line repeats the table row: 2 operations for 20, with 0 in the next
            ' column and the currency EUR.
            state.Edit(GUI.GReportViewer.DestinationEnum.eFile, 0, "Cash state")
            Dim printed = Report.Printed("CashState")
            Assert.Contains("FRHCashDesk=", printed)
            Assert.Contains("CASH | Cash | 2 | 20 | 0 | EUR", printed)
        Finally
            GSale.GSLGlobal.GSL.DisconnectSCashState()
        End Try
    End Sub

    <Fact>
    Public Sub TheSessionHeaderNamesTheFirstOfTheSelectedCashiersAsItsMainUser()
        Dim gr = Report.Start()
        ' Inserts a second cashier, BOB, straight into GData.mdb, so the same test run then holds
        ' two cashiers for company 01.
        Dim data As New GMDBDAO
        Assert.True(data.Init(GB.GPath & "\DB\GData.mdb"))
        Assert.True(data.ExecuteQuery("INSERT INTO Cashier (CompanyCode, Code, Name, Surname, Password, Administrator) VALUES ('01', 'BOB', 'Bob', '', 'bob', 0)"))
        data.Dispose()
        Try
            With gr.RSHeader
                .CompanyCodes = New GCollectionString : .CompanyCodes.Add("01", "01")
                .UserCodes = New GCollectionString : .UserCodes.Add("ADMIN", "ADMIN") : .UserCodes.Add("BOB", "BOB")
                ' Both names are cleared first, so the assertions see only what RSHeader.Make
                ' writes.
                .MainUserName = "" : .UserName = ""
                .Make()
                Assert.Equal("Administrator", .MainUserName)
                ' With ADMIN selected first and BOB second, MainUserName takes the first cashier's
                ' name, while UserName ends with the second one.
                Assert.EndsWith(" Bob (BOB)", .UserName)
            End With
        Finally
            ' gr is the one GGReport that Report.Start keeps for the whole process. Its header is
            ' reset here, and the installation rebuilt, so later tests do not start with two user
            ' codes or the extra cashier.
            gr.RSHeader.UserCodes = New GCollectionString : gr.RSHeader.UserName = ""
            Installation.Rebuild()
        End Try
    End Sub

End Class
