Imports GBasic

''' <summary>
''' The SQL of the parts in its Access and SQL Server forms, run on the same engine: what each
''' rewrite and each converter expression must give.
''' </summary>
<Collection("Database")>
Public Class SqlDialectTest

    <Theory>
    <InlineData(GDeclaration.EDBDriverType.EAccess)>
    <InlineData(GDeclaration.EDBDriverType.ESQLServer)>
    Public Sub ShiftKeyJoinsTextWithPlus(ByVal driver As GDeclaration.EDBDriverType)
        ' DbTest opens a database of the given driver built from the schema script, and is
        ' disposed after the test.
        Using t As New DbTest
            Dim GA As GMDB = t.OpenDsn(driver, DbTest.GASchema)
            Dim MyMark As String = "SELECT CS.CompanyCode"
            ' 007 GReportFreeBook.vb:314-319
            MyMark = MyMark & "," & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate"))
            MyMark = MyMark & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode")
            MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode")
            MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode")
            MyMark = MyMark & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber"))
            MyMark = MyMark & " AS [Shift]"
            ' VBtoSQLEgal supplies both the comparison operator and the literal, since no = is
            ' written before it.
            MyMark = MyMark & " FROM CashState AS CS WHERE CS.CompanyCode" & New GBString("c1").VBtoSQLEgal
            Dim rs As GMDBResultSet = Nothing, n As Integer
            Assert.True(GA.ExecuteQueryWithResult(MyMark, rs, n))
            Assert.Equal(1, n)
            ' SQL Server's default datetime-to-text conversion gives "Mar  4 2026 12:00AM", with
            ' the day padded to two places. Access gives the date as CStr would show it.
            Dim day As String = If(driver = GDeclaration.EDBDriverType.ESQLServer, "Mar  4 2026 12:00AM", CStr(#3/4/2026#))
            ' The alias is [Shift] but the column is looked up as "shift", so the lookup ignores
            ' case.
            Assert.Equal(day & " CD1-M1-U1-3", rs.rdoColumns("shift").Value)
            GA.Dispose()
        End Using
    End Sub

    <Theory>
    <InlineData(GDeclaration.EDBDriverType.EDTAccessADO)>
    <InlineData(GDeclaration.EDBDriverType.EDTSQLClientADO)>
    Public Sub ContractSalesWithTheMoreInfoAreFlaggedByAJoinedUpdate(ByVal driver As GDeclaration.EDBDriverType)
        Using t As New DbTest
            Dim GA As GMDB = t.OpenDsn(driver, DbTest.GASchema)
            Dim MIInfo As New GBBoolean(False), FromRest As New GBBoolean(True)
            Dim Infoic As New With {.CompanyCode = New GBString("C1"), .Code = New GBString("MI")}
            ' 007 GReportTermBook.vb:210-231
            Dim request As String = "UPDATE SaleOperation SET BMoreInfo=" & MIInfo.VBtoSQL(GA.BaseType)
            request = request + " WHERE SaleOperation.ContractCustomerCode IS NOT NULL"
            Assert.True(GA.ExecuteQuery(request))
            Select Case GA.BaseType
                Case GDeclaration.EDBDriverType.EDTAccessADO
                    ' Access accepts several tables after UPDATE. SQL Server needs UPDATE ... FROM
                    ' instead. Both forms share the WHERE built below.
                    request = "UPDATE SaleOperation,SaleMoreInfo SET SaleOperation.BMoreInfo=" & FromRest.VBtoSQL(GA.BaseType)
                Case GDeclaration.EDBDriverType.EDTSQLClientADO
                    request = "UPDATE SaleOperation"
                    request = request + " SET SaleOperation.BMoreInfo=" & FromRest.VBtoSQL(GA.BaseType)
                    request = request + " FROM SaleMoreInfo"
            End Select
            request = request + " WHERE SaleOperation.ContractCustomerCode IS NOT NULL"
            request = request + " AND SaleMoreInfo.MoreInfoCompanyCode " & Infoic.CompanyCode.VBtoSQLEgal()
            request = request + " AND SaleMoreInfo.MoreInfoCode " & Infoic.Code.VBtoSQLEgal()
            ' The sale and its more-info row are matched on all three key columns: company, cash
            ' state and internal reference.
            request = request + " AND SaleOperation.CompanyCode=SaleMoreInfo.SaleOperation_CompanyCode"
            request = request + " AND SaleOperation.CashState_InternalRef=SaleMoreInfo.SaleOperation_CashStateRef"
            request = request + " AND SaleOperation.InternalRef=SaleMoreInfo.SaleOperation_InternalRef"
            Assert.True(GA.ExecuteQuery(request))
            Dim rs As GMDBResultSet = Nothing
            Assert.True(GA.ExecuteQueryWithResultNoNbr("SELECT InternalRef, BMoreInfo FROM SaleOperation ORDER BY InternalRef", rs))
            Dim flags As String = ""
            Do While Not rs.EOF
                ' CBool turns each driver's stored boolean into True or False, so one expected
                ' string fits both drivers. Each pair adds a trailing space.
                flags &= rs("InternalRef").Value & "=" & CBool(rs("BMoreInfo").Value) & " "
                rs.MoveNext()
            Loop
            Assert.Equal("S1=True S2=False S3=False ", flags)
            GA.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub OrdersStillToPostAreTheNullDateOnesBeforeTheLimit()
        Using t As New DbTest
            ' The five orders are chosen so that each filter drops one: O2 is in the waiting
            ' queue, O3 has a date, O4 is in company C2, and O5 was inserted at 13:00, after the
            ' noon limit. Only O1 is left.
            Dim GGDta As GMDB = t.OpenDsn(GDeclaration.EDBDriverType.ESQLServer,
                "CREATE TABLE [Order] (InternalRef varchar(20), AccountingDate datetime, InsertDate datetime, Contract_CompanyCode varchar(5), Contract_Code varchar(5), Partner_CompanyCode varchar(5), Partner_Code varchar(5));" &
                "CREATE TABLE OrderAttribute (Order_InternalRef varchar(20), AKey varchar(20));" &
                "INSERT INTO [Order] VALUES ('O1', NULL, '20260304 10:00:00', 'C1', 'K', 'P', 'A'), ('O2', NULL, '20260304 09:00:00', 'C1', 'K', 'P', 'A'), ('O3', '20260303', '20260303 10:00:00', 'C1', 'K', 'P', 'A'), ('O4', NULL, '20260304 10:00:00', 'C2', 'K', 'P', 'A'), ('O5', NULL, '20260304 13:00:00', 'C1', 'K', 'P', 'A');" &
                "INSERT INTO OrderAttribute VALUES ('O2', 'WAITING_QUEUE')")
            Dim TimeLimit As New GBDate, Company As New GBString("C1"), SaleTimeLimit As New GBDate(#3/4/2026 12:00:00 PM#)
            ' 001 GSaleGenerator.vb:477-492
            TimeLimit.SetDateNull()
            Dim query As String = "SELECT TOP 1000 InternalRef FROM [Order] O"
            query &= " WHERE AccountingDate=" & TimeLimit.DateVBtoSQL(GGDta.BaseType)
            query &= " AND Contract_CompanyCode" & Company.VBtoSQLEgal
            query &= " AND InsertDate <" & SaleTimeLimit.DateTimeVBtoSQL(GGDta.BaseType)
            query &= " AND NOT EXISTS (SELECT Order_InternalRef FROM  OrderAttribute WHERE OrderAttribute.AKey = 'WAITING_QUEUE'"
            query &= " AND O.InternalRef = OrderAttribute.Order_InternalRef)"
            query &= " ORDER BY Partner_CompanyCode,Partner_Code,Contract_Code,InsertDate"
            Dim Rs As GMDBResultSet = Nothing, n As Integer
            Assert.True(GGDta.ExecuteQueryWithResult(query, Rs, n))
            Assert.Equal(1, n)
            Assert.Equal("O1", Rs.rdoColumns("InternalRef").Value)
            ' A plain NULL keeps SQL's rule, which 007 GGlobal.vb ToSQLNumber counts on: it matches no row.
            Assert.True(GGDta.ExecuteQueryWithResult("SELECT InternalRef FROM [Order] WHERE AccountingDate = NULL", Rs, n))
            Assert.Equal(0, n)
            ' Setting a date back to the null date is an assignment, not a comparison.
            Assert.True(GGDta.ExecuteQuery("UPDATE [Order] SET AccountingDate=" & TimeLimit.DateVBtoSQL(GGDta.BaseType) & " WHERE InternalRef='O3'"))
            ' O3 now matches too, and it comes first because the sort reaches InsertDate and O3's
            ' 20260303 is the earliest.
            Assert.True(GGDta.ExecuteQueryWithResult(Replace(query, "TOP 1000", "TOP 1"), Rs, n))
            Assert.Equal(1, n)
            Assert.Equal("O3", Rs.rdoColumns("InternalRef").Value)
            GGDta.Dispose()
        End Using
    End Sub

    <Theory>
    <InlineData(GDeclaration.EDBDriverType.EAccess)>
    <InlineData(GDeclaration.EDBDriverType.ESQLServer)>
    Public Sub TimeSlotsAndRoundedAmountsAreTheSameOnBothDrivers(ByVal driver As GDeclaration.EDBDriverType)
        Using t As New DbTest
            Dim GA As GMDB = t.OpenDsn(driver, DbTest.GASchema)
            ' Time slots are 15 minutes wide.
            Dim intFrq As Integer = 15
            Dim C As GSQLConverter = GB.SQLConverter
            ' 007 GReportCrowdsBook.vb:118-125
            Dim strDateConvert As String = C.GFormatDate(GA.BaseType, "OperationDate", "yy/mm/dd")
            ' The hour is padded by prefixing '00' and keeping the right two characters: 9 gives
            ' "009" and then "09", and 14 gives "0014" and then "14".
            strDateConvert &= " + ' ' + right('00' + " & C.GTrim(GA.BaseType, C.GCStr(GA.BaseType, C.GDatePart(GA.BaseType, "h", "OperationDate"))) & ",2)"
            ' The minute is divided by 15, cut to a whole number and multiplied back to give the
            ' slot start. For example, minute 37 gives 2 and then 30, which yields the expected
            ' "14:30".
            Dim strHConvert As String = C.GCFix(GA.BaseType, C.GDatePart(GA.BaseType, "n", "OperationDate") & "/" & intFrq) & "*" & intFrq
            strDateConvert &= " + ':' + right('00' + " & C.GTrim(GA.BaseType, C.GCStr(GA.BaseType, strHConvert)) & ",2)"
            ' 007 GReportListPayment.vb:153
            Dim decim As New GBString("0.00")
            Dim str As String = "SELECT " & strDateConvert & " as CrowdsTime, count(*) AS CrowdsNbTrans"
            ' Each amount is formatted to two decimals with the "0.00" pattern and turned back
            ' into a double before the Sum, so both drivers add the same rounded values.
            str &= ", Sum(" & C.GCDbl(GA.BaseType, C.GFormatDouble(GA.BaseType, "Amount", decim.VBtoSQL)) & ") AS Amount"
            ' The alias is Ref but it is read as "REF" below, again without regard to case.
            str &= ", " & C.GUCase(GA.BaseType, "Max(InternalRef)") & " AS Ref"
            str &= " FROM SaleOperation WHERE ContractCustomerCode IS NOT NULL GROUP BY " & strDateConvert
            Dim rs As GMDBResultSet = Nothing, n As Integer
            Assert.True(GA.ExecuteQueryWithResult(str, rs, n))
            Assert.Equal(1, n)
            Assert.Equal("26/03/04 14:30", rs("CrowdsTime").Value)
            ' The expected value is the Long 2L: Assert.Equal compares the boxed values, so the
            ' count must come back as a Long on both drivers.
            Assert.Equal(2L, rs("CrowdsNbTrans").Value)
            Assert.Equal(15.0, CDbl(rs("Amount").Value), 6)
            Assert.Equal("S2", rs("REF").Value)
            GA.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub UnionMembersInParenthesesAndTablesMadeByTheCodeWork()
        Using t As New DbTest
            Dim GA As GMDB = t.OpenDsn(GDeclaration.EDBDriverType.EAccess, DbTest.GASchema)
            ' 007 GReportStockControlBook.vb:99-106: text columns of the code's tables compare without case
            GA.ExecuteQuery("DROP TABLE QStockUsed")
            Assert.True(GA.ExecuteQuery("CREATE" & " TABLE QStockUsed (PaperCode varchar(5), QtyUsed int, NPrQty int, CashDeskCode char(5))"))
            Assert.True(GA.ExecuteQuery("INSERT INTO QStockUsed VALUES ('pa', 2, 0, 'cd1')"))
            ' 007 GReportTermBook.vb:244, 296-300, 396-397: (SELECT ...) UNION (SELECT ...) ORDER BY
            Dim request As String = "( SELECT S.InternalRef FROM SaleOperation S WHERE S.Amount > 5"
            request = request + " ) "
            ' CreateSQLLimitation turns "CD*" into a LIKE 'CD%' predicate, which matches the
            ' stored 'cd1'.
            request = request + " UNION ( SELECT Q.PaperCode FROM QStockUsed Q WHERE Q.PaperCode='PA' AND " & GB.CreateSQLLimitation(True, "Q.CashDeskCode", "CD*")
            request = request + " ) "
            ' ORDER BY names a column of the first member through its alias. Sorted descending
            ' without case, S2 comes first and 'pa' comes last.
            request = request + " ORDER BY S.InternalRef desc"
            Dim rs As GMDBResultSet = Nothing, n As Integer
            Assert.True(GA.ExecuteQueryWithResult(request, rs, n))
            ' Two sales above 5 plus the one QStockUsed row make three rows.
            Assert.Equal(3, n)
            Assert.Equal("S2", rs(0).Value)
            rs.MoveLast()
            Assert.Equal("pa", rs(0).Value)
            GA.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub CriteriaBecomeEqualityLikeOrInPredicates()
        ' 007 GGlobal.vb:1098 (MakeLimit), 1202 (MakeTicketLimit), 631 (MakeTsTicketLabel), GReportStockControlBook.vb:278
        Assert.Equal("CS.UserCode = 'U''1' ", GB.CreateSQLLimitation(True, "CS.UserCode", "U'1"))
        Assert.Equal("CS.UserCode <> 'U1' ", GB.CreateSQLLimitation(False, "CS.UserCode", "U1"))
        ' * becomes % and ? becomes _.
        Assert.Equal("CS.UserCode LIKE 'U%_' ", GB.CreateSQLLimitation(True, "CS.UserCode", "U*?"))
        ' With the last argument False, * is kept as text (next line), but a % already in the
        ' value still gives LIKE.
        Assert.Equal("PaperCode NOT LIKE 'P%' ", GB.CreateSQLLimitation(False, "PaperCode", "P%", False))
        Assert.Equal("PaperCode = 'P*' ", GB.CreateSQLLimitation(True, "PaperCode", "P*", False))
        ' A comma list becomes IN or NOT IN with the items trimmed, and unlike the other forms
        ' this one has no trailing space.
        Assert.Equal("S.TicketCode NOT IN ('A','B')", GB.CreateSQLLimitation(False, "S.TicketCode", "A, B"))
        Assert.Equal("'ABC05','X'", GB.PrepareEnumCriteria("ABC05 , X"))
        ' Each item loses its last two characters, so ABC05 becomes ABC and T101 becomes T1, while
        ' the one-letter X stays whole.
        Assert.Equal("'ABC','X','T1'", GB.PrepareTicketEnumCriteria("ABC05 , X,T101"))
    End Sub

End Class
