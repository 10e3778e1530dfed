Imports GBasic
Imports GReport.GDeclaration

''' <summary>The sale books: by extra information (MoreInfoBook), the sales book on three levels, the sales paired with their
''' cancellations (SaleCancel), and the host-queried lists of tariffs (TicketDetailList) and units (UnitList).</summary>
<Collection("Installation")>
Public Class SaleBooksTest

    ''' <summary>
    ''' Looks up company "01" and fails the test if it is missing. Each Header call below takes the
    ''' filled company, which is how the printout shows 'Company 1 (01)'.
    ''' </summary>
    Private Shared Function Company() As GData.GCompany
        Dim c As New GData.GCompany
        Assert.True(GData.GDGlobal.GD.FindCompany(New GBString("01"), c))
        Return c
    End Function

    <Fact>
    Public Sub MoreInfoBookShowsTheSalesByTheirCardIssuer()
        ' Every test calls Report.Start before its first Make. Report.Rows then reads the table
        ' that Make filled and returns one string per row, with its columns joined by '|'.
        Report.Start()
        Dim book As New GReport.GReportMoreInfoBook
        ' The same three criteria go to Make and to Edit in the same order, so the printout is
        ' grouped the way the table was filled. Here t serves as both the second and the third
        ' level.
        Dim g = ESaleBookGrpCriteria.ESBGCUser, t = ESaleBookGrpCriteria.ESBGCTicket
        ' the two day passes sold on a card of issuer BANK: two skier-days
        Assert.True(book.Make(New GBString("01"), PaymentBooksTest.Info("MCOWN", "*"), 1, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                              Nothing, Nothing, Nothing, Nothing, Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"), g, t, t, True, False, True, Nothing, Report.Bar()), GB.Error.ToString())
        ' The two passes fold into one row for issuer BANK, user ADMIN and ticket DAY01, with
        ' quantity 2 and amount 40 summed over both.
        Assert.Equal({"BANK|ADMIN|DAY01|Day pass|2|40|2"}, Report.Rows("SELECT Col1, Col2, Col4, Col5, Quantity, Amount, RefUnitCount FROM MoreInfoBook"))
        ' Header gets the same extra-information criterion and date range as Make, so the heading
        ' describes the data that was built.
        book.Header(Company(), "01", Nothing, Nothing, Nothing, Nothing, PaymentBooksTest.Info("MCOWN", "*"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                    Nothing, Nothing, Nothing, Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"), Nothing)
        ' The rendered text is read back with Report.Window. In it, columns are separated by ' |
        ' ', and empty columns still appear as blanks between separators.
        book.Edit(GUI.GReportViewer.DestinationEnum.eFile, g, t, t, True, True, New GBString(""), Nothing)
        Dim shown = Report.Window()
        Assert.StartsWith("Sales by extra information", shown)
        Assert.Contains("FRHEditComp='Company 1 (01)'", shown)
        Assert.Contains("BANK | ADMIN | Administrator  | DAY01 | Day pass |  |  | 2 | 40 | 2", shown)
    End Sub

    <Fact>
    Public Sub SaleBookGroupsOnThreeLevelsAndDrawsItsGraph()
        Report.Start()
        Dim book As New GReport.GReportSaleBook
        ' The third level groups by ticket price, which lands in Col5 as a zero-padded text.
        ' Sorting by Col5 therefore puts the 0 row before the 20 row.
        Dim g1 = ESaleBookGrpCriteria.ESBGCUser, g2 = ESaleBookGrpCriteria.ESBGCPriceGroup, g3 = ESaleBookGrpCriteria.ESBGCTicketPrice
        Assert.True(book.Make(New GBString("01"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                              Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"), Nothing, g1, g2, g3, False, True, Report.Bar()), GB.Error.ToString())
        ' the free day pass, and the two paid ones less the refunded one
        Assert.Equal({"ADMIN|Administrator |ADULT|Adult|000000000.000000000|1|0", "ADMIN|Administrator |ADULT|Adult|000000020.000000000|1|20"},
                     Report.Rows("SELECT Col1, Col2, Col3, Col4, Col5, Quantity, Amount FROM SaleBook ORDER BY Col5"))
        book.Header(Company(), "01", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                    Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"), Nothing)
        ' Three levels and a bar graph are asked for. The checks below find them as FNbGrp='3' and
        ' FGraph='TRUE' in the printed formulas.
        book.Edit(GUI.GReportViewer.DestinationEnum.eFile, g1, g2, g3, False, True, New GBString("Sales"), Nothing, EGraphicType.EGTBars)
        Dim printed = Report.Printed("SaleBookEuroSimple")
        Assert.StartsWith("Sales book (totals)", printed)
        Assert.Contains("FNbGrp='3'", printed)
        Assert.Contains("FIsNum3='1'", printed)
        Assert.Contains("FGraph='TRUE'", printed)
        ' the graph, as the document (GGlobal.GRI.CR) holds it
        Dim gri = GetType(GReport.GGReport).Assembly.GetType("GReport.GGlobal").GetField("GRI").GetValue(Nothing)
        Dim doc = CType(GetType(GReport.GGReport).GetField("CR", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(gri), GUI.GReportDoc)
        Assert.Equal("REPORTHDR.0.4;0;SIDEBYSIDE", doc.GraphType(0))
        Assert.Equal("REPORTFTR.0.0;F;;;;;;;;", doc.SectionFormat(0))
        ' The printed row shows the raw padded price next to its formatted form, 20.00EUR, then
        ' quantity 1 and amount 20.
        Assert.Contains("ADMIN | Administrator  | ADULT | Adult | 000000020.000000000 | 20.00EUR | 1 | 20", printed)
    End Sub

    <Fact>
    Public Sub SaleBookTestRunsItsGroupingCombinationsIntoItsLog()
        Report.Start()
        ' Each message carries a criterion in Code and is keyed by that criterion's integer value
        ' as text.
        Dim grps As New GCollectionGMessage
        For Each g In {ESaleBookGrpCriteria.ESBGCShift, ESaleBookGrpCriteria.ESBGCDate, ESaleBookGrpCriteria.ESBGCStartValidity}
            grps.Add(New GMessage With {.Code = g}, CStr(CInt(g)))
        Next
        ' A GUID in "N" format (32 hex digits) gives each run its own log file. The Finally block
        ' deletes it even when an assertion fails.
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "salebook-test-" & Guid.NewGuid().ToString("N") & ".log")
        Dim log As New GLogFile
        Assert.True(log.Init(path))
        Try
            Assert.True(New GReport.GReportSaleBook().Test(New GBString("01"), Report.Day("2025-01-01"), Report.Day("2025-01-31"), grps, log, Report.Bar()), GB.Error.ToString())
            ' The log is closed before its text is read and the file is deleted.
            log.CloseLog()
            Dim text As String = IO.File.ReadAllText(path)
            ' The log names the three criteria in an order other than the one in which they were
            ' added to grps.
            Assert.Contains("ESBGCStartValidity, ESBGCShift, ESBGCDate", text)
            ' Splitting on the end marker yields one piece more than the number of markers. With
            ' three completed runs there are four pieces, and 4 − 1 = 3.
            Assert.Equal(3, text.Split({"Fin de traitement: True"}, StringSplitOptions.None).Length - 1)
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub SaleCancelPairsTheSaleWithItsCancellation()
        Report.Start()
        Dim book As New GReport.GReportSaleCancel
        ' Make is True only when no sale was found
        Assert.False(book.Make(New GBString("01"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"), Nothing, Report.Bar()))
        ' The two rows, SCType 1 and 2, share ticket DAY01, number 101 and the same cash state and
        ' cancel cash state.
        Assert.Equal({"1|DAY01|101|01-D1-M1-ADMIN-1|D1-M1-ADMIN", "2|DAY01|101|01-D1-M1-ADMIN-1|D1-M1-ADMIN"},
                     Report.Rows("SELECT SCType, Ticket, NumTicket, CashState, CancelCashState FROM RSaleCancel ORDER BY SCType"))
        book.Header(Company(), "01", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"), Nothing)
        book.Edit(GUI.GReportViewer.DestinationEnum.eFile, New GBString("Cancellations"), Nothing)
        Dim printed = Report.Printed("SaleCancel")
        Assert.StartsWith("Sales and their cancellations", printed)
        Assert.Contains("FGH1OpeDate=", printed)
        ' The printed row carries ticket number 101 with SCType 2.
        Assert.Contains("101 | 2 | DAY01 | Day pass", printed)
        ' over calendar C1 (the accounting date read through Access's Format), each row carries its period
        Assert.False(book.Make(New GBString("01"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Report.Day("2025-01-01"), Report.Day("2025-01-31"), New GBString("C1"), Report.Bar()))
        Assert.Equal({"1|January", "2|January"}, Report.Rows("SELECT SCType, PeriodLabel FROM RSaleCancel ORDER BY SCType"))
    End Sub

    <Fact>
    Public Sub TicketDetailAndUnitListsListWhatTheHostQueries()
        Report.Start()
        ' The query joins each ticket to its price-group tariffs and their group labels on company
        ' and code keys. Make receives the SQL text as it is.
        Dim tariffs As String = "SELECT T.CompanyCode, T.Code, T.MinUnit, T.MaxUnit, T.Label, G.Label AS PriceGroupLabel, P.* FROM Ticket T, PriceGroupTicket P, PriceGroup G" &
            " WHERE P.CompanyCode = T.CompanyCode AND P.Ticket_Code = T.Code AND P.Ticket_MinUnit = T.MinUnit AND G.CompanyCode = P.PriceGroup_CompanyCode AND G.Code = P.PriceGroup_Code"
        Assert.True(GReport.GReportTicketDetailList.Make(Company(), tariffs), GB.Error.ToString())
        ' the tariff's default support first (starred), then its other supports, its printing formats and extra informations
        Assert.Equal({"DAY|ADULT|Adult|VAT|CARD *" & vbCrLf & "PAPER" & vbCrLf & "|F1" & vbCrLf & "|MCOWN" & vbCrLf & "NAME" & vbCrLf},
                     Report.Rows("SELECT Ticket_Code, PriceGroup_Code, PriceGroup_Label, TaxCode, PSupports, PFormats, MoreInfos FROM TicketDetailList"))
        ' Edit receives the report design file under G7Path and a list of formula assignments,
        ' which the printout echoes back.
        GReport.GReportTicketDetailList.Edit(Company(), GUI.GReportViewer.DestinationEnum.eFile, "Tariffs", GB.G7Path & "\DesignReport\TicketDetailList.rpt", New List(Of String) From {"FTitle='Tariffs'"})
        Dim printed = Report.Printed("TicketDetailList")
        Assert.Contains("FTitle='Tariffs'", printed)
        Assert.Contains("PIsOtherConfigSuppliers;False", printed)
        Assert.Contains("DAY | 1 | 1 | Day pass | ADULT | Adult", printed)
        ' a tariff of one and a half days, listed where the decimal separator is a comma
        Dim data As String = GB.GPath & "/DB/GData.mdb", culture = Threading.Thread.CurrentThread.CurrentCulture
        ' Writes straight into GData.mdb. The Finally block resets Duration to 1 and restores the
        ' culture, so later tests see the original data even if Make fails.
        Sql(data, "UPDATE PriceGroupTicket SET Duration = 1.5")
        ' fr-FR writes decimals with a comma. The check after the Finally block still expects the
        ' stored Duration to read 1.5.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("fr-FR")
        Try
            Assert.True(GReport.GReportTicketDetailList.Make(Company(), tariffs), GB.Error.ToString())
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
            Sql(data, "UPDATE PriceGroupTicket SET Duration = 1")
        End Try
        ' The table is read after the culture has been restored. It still holds what Make wrote
        ' under fr-FR.
        Assert.Equal({"DAY|1.5"}, Report.Rows("SELECT Ticket_Code, Duration FROM TicketDetailList"))
        ' The query selects Code twice, aliased as ReportCode and UnitCode. The single row
        ' therefore shows D in both columns.
        Assert.True(GReport.GReportUnitList.Make(Company(), "SELECT CompanyCode, Code AS ReportCode, Code AS UnitCode, Label, RefUnit, NumberOfRefUnit, Usage FROM Validity"), GB.Error.ToString())
        Assert.Equal({"D|D|One day|0|1|1"}, Report.Rows("SELECT Code, UnitCode, Label, RefUnit, NumberOfRefUnit, Usage FROM UnitList"))
        GReport.GReportUnitList.Edit(Company(), GUI.GReportViewer.DestinationEnum.eFile, "Units", GB.G7Path & "\DesignReport\UnitList.rpt", New List(Of String) From {"FTitle='Units'"})
        ' The printed unit row repeats the table row, with ' | ' between the columns.
        Assert.Contains("D | D | One day | 0 | 1 | 1", Report.Printed("UnitList"))
    End Sub

End Class
