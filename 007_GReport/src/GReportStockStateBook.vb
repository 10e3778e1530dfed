''' <summary>
''' Builds a stock-state report. Make empties the report table and sums the used quantity per paper
''' code from stock lines tied to cash states dated between the configured start date and the given
''' end date. For each paper it knows, it writes one record holding the total, used, unused and
''' cash-desk quantities and the stock value. Make calls MakePaper after that query; MakePaper fills
''' five lookup collections, keyed by trimmed paper code, that Make reads back. Header and then Edit
''' fill the report engine's formula slots (0–5, then 6–15), and Edit launches the report file named
''' in configuration.
''' </summary>
Public Class GReportStockStateBook
    ''' <summary>
    ''' Each member's value is passed as the message index within group 18, so member order decides
    ''' which message text labels the title, the header and each column; inserting or reordering
    ''' members shifts them all.
    ''' </summary>
    Private Enum ELabel
        ELTitle
        ELHBeginDate
        ELHEndDate
        ELHCompany
        ELGeneral
        ELHPaper
        ELHQuantity
        ELHQuantityUsed
        ELHQuantityRemain
        ELHQuantitySend
        ELHStockValue
    End Enum
    ''' <summary>
    ''' Widths passed to Tabul for the header labels: the company label is padded to 18 and the two
    ''' date labels to 10.
    ''' </summary>
    Private Const TABU As Short = 18
    Private Const TABUP As Short = 10
    ''' <summary>
    ''' Lookups filled by MakePaper, all keyed by the trimmed paper code. Whenever MakePaper returns
    ''' True, each code it read has an entry in all five, which lets Make call FindItem on the
    ''' others once the label lookup succeeds.
    ''' </summary>
    Private LabelPapers As GBasic.GCollectionGBString
    Private QtePapers As GBasic.GCollectionGBString
    Private PricePapers As GBasic.GCollectionGBDouble
    Private CurrPapers As GBasic.GCollectionGBString
    Private CDQtePapers As GBasic.GCollectionGBString


   ''' <summary>
   ''' Returns False as soon as the used-quantity query, MakePaper or a record insert fails; records
   ''' already added stay in the table.
   ''' </summary>
   Public Function Make(ByRef Company As GBasic.GBString, ByRef DateEnd As GBasic.GBDate, ByVal StatusBar As GUI.GStatusBar) As Boolean
        Dim RSReport As GBasic.GMDBResultSet
        Dim PQRSELECT As String
        Dim GRReport As GRStockStateBook
        Dim PBCont As Boolean
        Dim Nbr As Integer

        Dim Com As GData.GCompany
        Dim Date1 As GBasic.GBDate

        GRReport = New GRStockStateBook
        Com = New GData.GCompany
        Date1 = New GBasic.GBDate

        StatusBar.State(1, GGlobal.MMessage.FindMessage(0, MRStockStateBook.EMessageReport.EMRStart) & "...")

        ' The delete result is overwritten by the next query's result, so only the query decides
        ' whether Make goes on.
        PBCont = GGlobal.MRStockStateBook.DeleteAllGRStockStateBook(True)

        ' Used quantity counts only stock lines whose cash-state accounting date lies between the
        ' configured start date and DateEnd, both inclusive. The total from MakePaper sums all
        ' stock for the paper with no date limit.
        PQRSELECT = "SELECT PaperCode, sum(Quantity) as QuantityUsed"
        PQRSELECT = PQRSELECT & " FROM Stock as ST, CashState as CS"
        PQRSELECT = PQRSELECT & " WHERE CS.CompanyCode=ST.CashState_CompanyCode"
        PQRSELECT = PQRSELECT & " AND CS.InternalRef=ST.CashState_InternalRef"
        PQRSELECT = PQRSELECT & " AND ST.PaperCompanyCode " & Company.VBtoSQLEgal()
        PQRSELECT = PQRSELECT & " AND CS.AccountingDate>=" & UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.StartDate.DateTimeVBtoSQL(UpgradeSupport.GAccountGAGlobal_definst.GA.BaseType)
        PQRSELECT = PQRSELECT & " AND CS.AccountingDate<=" & DateEnd.DateTimeVBtoSQL(UpgradeSupport.GAccountGAGlobal_definst.GA.BaseType)
        PQRSELECT = PQRSELECT & " GROUP BY PaperCode"
        PBCont = UpgradeSupport.GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(PQRSELECT, RSReport)
        If Not PBCont Then
            Make = PBCont
            Exit Function
        End If

        ' MakePaper runs only after the used-quantity query succeeds; if it fails, the loop is
        ' skipped and False is returned.
        PBCont = MakePaper(Company)
        If PBCont Then
            While Not RSReport.EOF And PBCont
                GRReport.PaperLabel = LabelPapers.FindItem(TrimObj(RSReport.rdoColumns("PaperCode").Value))
                ' A code with no label entry, meaning MakePaper did not return it, or with an
                ' empty label produces no record, but the loop still steps past it.
                If (Not GRReport.PaperLabel Is Nothing) Then
                    If GRReport.PaperLabel.Value <> String.Empty Then
                        GRReport.PaperCode.SQLToVB(RSReport.rdoColumns("PaperCode"))
                        GRReport.QuantityTotal = QtePapers.FindItem(TrimObj(RSReport.rdoColumns("PaperCode").Value)).Value
                        GRReport.QuantityUsed = RSReport.rdoColumns("QuantityUsed").Value
                        GRReport.QuantitySend = CDQtePapers.FindItem(TrimObj(RSReport.rdoColumns("PaperCode").Value)).Value
                        ' Unused is total minus used. For example, a total of 500 and a used
                        ' quantity of 120 give 380, and with a unit price of 2.5 the next two
                        ' lines make StockValue 950.
                        GRReport.QuantityUnused = GRReport.QuantityTotal - GRReport.QuantityUsed
                        GRReport.CurrencyCode.Value = CurrPapers.FindItem(TrimObj(RSReport.rdoColumns("PaperCode").Value)).Value
                        ' StockValue first receives the unit price and is then multiplied by the
                        ' unused quantity.
                        GRReport.StockValue.Value = PricePapers.FindItem(TrimObj(RSReport.rdoColumns("PaperCode").Value)).Value
                        GRReport.StockValue.Value = (GRReport.StockValue.Value * GRReport.QuantityUnused)
                        PBCont = GRReport.AddNew(True)
                        If PBCont Then
                            Nbr = Nbr + 1
                            ' Progress is shown every 50 records, and only successfully added
                            ' records are counted.
                            If Nbr Mod 50 = 0 Then StatusBar.State(1, GGlobal.MMessage.FindMessage(0, MRStockStateBook.EMessageReport.EMRStep) & " (" & Nbr & ")")
                        End If
                    End If
                End If
                ' MoveNext is skipped after a failed insert, and the loop condition then ends the
                ' loop on that row.
                If PBCont Then
                    RSReport.MoveNext()
                End If
            End While
        End If
        Make = PBCont
    End Function
    ''' <summary>
    ''' Calls CR.Reset and fills formula slots 0–5. Edit fills slots 6–15 without resetting, so
    ''' Header is called before Edit.
    ''' </summary>
    Public Sub Header(ByRef Company As GData.GCompany, ByRef SCompany As String, ByRef DateEnd As GBasic.GBDate)
        GGlobal.GRI.CR.Reset()
        GGlobal.GRI.CR.FFormulas(0) = "FRHNow='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(1, 0)) & " " & Now() & " - " & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(UpgradeSupport.GBasicGBGlobal_definst.GB.ActiveSeasonLabel) & "'"
        GGlobal.GRI.CR.FFormulas(1) = "FRHEditComp='" & Company.Name.VBtoCR() & " (" & Company.Code.VBtoCR() & ")'"
        GGlobal.GRI.CR.FFormulas(2) = "FRHCompany=' " & UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(18, ELabel.ELHCompany), TABU) & ": " & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(SCompany) & "'"
        ' The begin date is the configured start date, the same lower bound the used-quantity
        ' query in Make applies.
        GGlobal.GRI.CR.FFormulas(3) = "FRHBeginDate=' " & UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(18, ELabel.ELHBeginDate), TABUP) & ": " & UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.StartDate.DateFormatString() & "'"
        GGlobal.GRI.CR.FFormulas(4) = "FRHEndDate=' " & UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(18, ELabel.ELHEndDate), TABUP) & ": " & DateEnd.DateFormatString() & "'"
        GGlobal.GRI.CR.FFormulas(5) = "FPFCopyRight='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(1, 8)) & "'"
    End Sub
    Public Sub Edit(ByRef destination As Short)
        Dim reportName As String = String.Empty
        Dim PBCont As Boolean

        GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(18, ELabel.ELTitle)
        GGlobal.GRI.CR.WindowTitle = GGlobal.GRI.CR.ReportTitle

        GGlobal.GRI.CR.FFormulas(6) = "FGH1Paper='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(18, ELabel.ELHPaper)) & "'"
        GGlobal.GRI.CR.FFormulas(7) = "FGH1Quantity='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(18, ELabel.ELHQuantity)) & "'"
        GGlobal.GRI.CR.FFormulas(8) = "FGH1QuantityUsed='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(18, ELabel.ELHQuantityUsed)) & "'"
        GGlobal.GRI.CR.FFormulas(9) = "FGH1QuantityRemain='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(18, ELabel.ELHQuantityRemain)) & "'"
        GGlobal.GRI.CR.FFormulas(10) = "FGH1QuantitySend='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(18, ELabel.ELHQuantitySend)) & "'"
        GGlobal.GRI.CR.FFormulas(11) = "FGH1StockValue='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(18, ELabel.ELHStockValue)) & "'"
        GGlobal.GRI.CR.FFormulas(12) = "FRFGeneral='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(18, ELabel.ELGeneral)) & "'"

        ' With WithBlank set, a currency symbol placed first gets a trailing space and one placed
        ' after gets a leading space. For example, "EUR" becomes "EUR " before the amount or "
        ' EUR" after it; without WithBlank it stays "EUR".
        Dim codeAlpha As String = UpgradeSupport.GDataGDGlobal_definst.GD.MainCurrency.CodeAlpha.VBtoCR
        If UpgradeSupport.GDataGDGlobal_definst.GD.MainCurrency.WithBlank.Value Then
            If UpgradeSupport.GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value Then
                codeAlpha = codeAlpha & " "
            Else
                codeAlpha = " " & codeAlpha
            End If
        End If
        GGlobal.GRI.CR.FFormulas(13) = "FCodeAlpha='" & codeAlpha & "'"
        GGlobal.GRI.CR.FFormulas(14) = "FFormat='" & UpgradeSupport.GDataGDGlobal_definst.GD.MainCurrency.CFormat.VBtoCR() & "'"
        GGlobal.GRI.CR.FFormulas(15) = "FSymbolPlace='" & IIf(UpgradeSupport.GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value, "Before", "After") & "'"

        ' If no report file name can be read from section ReportStockStateBook, key Report, the
        ' sub returns with the formulas set but no report started.
        PBCont = GGlobal.Config.ReadString("ReportStockStateBook", "Report", String.Empty, reportName, False)
        If Not PBCont Then Exit Sub
        GGlobal.GRI.CR.ReportFileName = UpgradeSupport.GBasicGBGlobal_definst.GB.G7Path & "\" & reportName

        GGlobal.GRI.CR.Destination = destination
        GGlobal.GRI.CR.WindowState = System.Windows.Forms.FormWindowState.Maximized
        GGlobal.GRI.InitCR()
        ' Action is set last, once the file name, destination and InitCR are in place.
        GGlobal.GRI.CR.Action = 1
    End Sub
    ''' <summary>
    ''' Releases the five lookup collections filled by MakePaper.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        LabelPapers = Nothing
        QtePapers = Nothing
        PricePapers = Nothing
        CurrPapers = Nothing
        CDQtePapers = Nothing
    End Sub
    ''' <summary>
    ''' Creates the five lookups anew on each call, so entries from an earlier company do not
    ''' remain.
    ''' </summary>
    Private Function MakePaper(ByRef Company As GBasic.GBString) As Boolean
        Dim PQRSELECT As String
        Dim RSPaper As GBasic.GMDBResultSet
        Dim RSDatas As GBasic.GMDBResultSet
        Dim PBCont As Boolean
        Dim Label As GBasic.GBString
        Dim Code As GBasic.GBString
        Dim Currency As GBasic.GBString
        Dim Qty As GBasic.GBString
        Dim QtyS As GBasic.GBString
        Dim Price As GBasic.GBDouble
        Dim FCDS As GBasic.GBBoolean
        FCDS = New GBasic.GBBoolean

        QtePapers = New GBasic.GCollectionGBString
        LabelPapers = New GBasic.GCollectionGBString
        PricePapers = New GBasic.GCollectionGBDouble
        CurrPapers = New GBasic.GCollectionGBString
        CDQtePapers = New GBasic.GCollectionGBString

        ' The inner join with Stock leaves out papers that have no stock rows; qty sums all of a
        ' paper's stock quantities for the company.
        PQRSELECT = "SELECT Paper.Code, Paper.Label, Paper.Price, Paper.CurrencyCode, Paper.CashDeskStock, sum(Stock.Quantity) as qty "
        PQRSELECT = PQRSELECT & " FROM Paper, Stock"
        PQRSELECT = PQRSELECT & " WHERE Paper.CompanyCode " & Company.VBtoSQLEgal
        PQRSELECT = PQRSELECT & " AND Stock.CompanyCode=Paper.CompanyCode"
        PQRSELECT = PQRSELECT & " AND Stock.Paper_Code=Paper.Code"
        PQRSELECT = PQRSELECT & " GROUP BY  Paper.Code, Paper.Label, Paper.Price, Paper.CurrencyCode, Paper.CashDeskStock"

        PBCont = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(PQRSELECT, RSPaper)
        If PBCont Then
            While Not RSPaper.EOF And PBCont
                Label = New GBasic.GBString
                Currency = New GBasic.GBString
                Code = New GBasic.GBString
                Qty = New GBasic.GBString
                Price = New GBasic.GBDouble

                Code.Value = TrimObj(RSPaper.rdoColumns("Code").Value)
                Label.Value = TrimObj(RSPaper.rdoColumns("Label").Value)
                Price.Value = RSPaper.rdoColumns("Price").Value
                Currency.Value = TrimObj(RSPaper.rdoColumns("CurrencyCode").Value)
                Qty.Value = RSPaper.rdoColumns("qty").Value

                ' The same trimmed code keys all four collections, matching the trimmed PaperCode
                ' that Make looks up.
                LabelPapers.Add(Label, TrimObj(RSPaper.rdoColumns("Code").Value), Nothing, Nothing)
                PricePapers.Add(Price, TrimObj(RSPaper.rdoColumns("Code").Value), Nothing, Nothing)
                CurrPapers.Add(Currency, TrimObj(RSPaper.rdoColumns("Code").Value), Nothing, Nothing)
                QtePapers.Add(Qty, TrimObj(RSPaper.rdoColumns("Code").Value), Nothing, Nothing)

                FCDS.Value = RSPaper.rdoColumns("CashDeskStock").Value

                ' For papers flagged CashDeskStock, the cash-desk quantity is summed from
                ' CashDeskModelPaper for the same company and code; every other paper gets "0". If
                ' that query fails, no entry is added, the loop stops and MakePaper returns False.
                If FCDS.Value And PBCont Then
                    PQRSELECT = "SELECT sum(Quantity) as qty FROM CashDeskModelPaper"
                    PQRSELECT = PQRSELECT & " WHERE CompanyCode " & Company.VBtoSQLEgal()
                    PQRSELECT = PQRSELECT & " AND Paper_Code " & Code.VBtoSQLEgal
                    PBCont = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(PQRSELECT, RSDatas)
                    If PBCont Then
                        ' A NULL sum, when no CashDeskModelPaper row matches, stores "0" in
                        ' CDQtePapers for that code.
                        If Not IsDBNull(RSDatas.rdoColumns("qty").Value) Then
                            QtyS = New GBasic.GBString
                            QtyS.Value = RSDatas.rdoColumns("qty").Value
                            CDQtePapers.Add(QtyS, TrimObj(RSPaper.rdoColumns("Code").Value), Nothing, Nothing)
                        Else
                            QtyS = New GBasic.GBString
                            QtyS.Value = "0"
                            CDQtePapers.Add(QtyS, TrimObj(RSPaper.rdoColumns("Code").Value), Nothing, Nothing)
                        End If
                    End If
                Else
                    QtyS = New GBasic.GBString
                    QtyS.Value = "0"
                    CDQtePapers.Add(QtyS, TrimObj(RSPaper.rdoColumns("Code").Value), Nothing, Nothing)
                End If
                ' MoveNext runs even after a failed cash-desk query; the loop condition then stops
                ' on the next check.
                RSPaper.MoveNext()
            End While
        End If
        MakePaper = PBCont
    End Function
End Class
