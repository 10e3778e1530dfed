' Builds a stock state report for each cash desk model and paper, then sends it to a report
' engine. Make clears the report table and reads the total quantity of each paper assigned to each
' model. It then loads paper labels, prices and currencies through MakePaper, and for each
' model/paper pair it sums the stock used and the paper taken between the configured start date
' and the chosen end date before adding one report line. Header and Edit fill the formula slots of
' the shared GRI.CR object: Header resets it and fills slots 0 to 5, and Edit fills slots 6 to 16
' and starts output, so Header runs before Edit.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports GBasic
Imports GUI

Public Class GReportModelStockStateBook
	
	''' <summary>
	''' Member order matters because each value is a message index in EMIReports, and from ELHPaper
	''' to ELHModel it is also one less than its formula slot in Edit, so inserting or reordering
	''' members shifts both the labels and the slots.
	''' </summary>
	Private Enum ELabel
		ELTitle '  'Titles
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
        ELHModel
    End Enum
	
	''' <summary>
	''' Column widths passed to GB.Tabul to pad the company label (TABU) and the two date labels
	''' (TABUP) in the header.
	''' </summary>
	Private Const TABU As Short = 18
	Private Const TABUP As Short = 10

	''' <summary>
	''' Three lookups keyed by the trimmed paper code, rebuilt together by MakePaper and read in
	''' Make for the label, unit price and currency.
	''' </summary>
	Private LabelPapers As New GCollectionGBString ' 'For get paper Label from paper code
	''' <summary>
	''' Unlike the other two lookups, this one is not created at declaration, so it stays Nothing
	''' until MakePaper runs.
	''' </summary>
	Private PricePapers As GCollectionGBDouble ' 'For get paper Price from paper code
	Private CurrPapers As New GCollectionGBString ' 'For get paper currencyCode from paper code
	
    ''' <summary>
    ''' Returns False if deleting the old lines, any query or an insert fails; a failure inside the
    ''' loop stops it at the current row, and lines already added are not removed here.
    ''' </summary>
    Public Function Make(ByRef Company As GBasic.GBString, ByRef DateEnd As GBasic.GBDate, ByVal StatusBar As GStatusBar) As Boolean
        Dim Sql As String
        Dim rs As GBasic.GMDBResultSet = Nothing
        Dim rsUsed As GBasic.GMDBResultSet = Nothing
        Dim rsSend As GBasic.GMDBResultSet = Nothing
        ' One record object serves every row, and its fields are overwritten on each pass before
        ' AddNew writes it.
        Dim RModelStockStateBook As New GRModelStockStateBook
        Dim Rok As Boolean
        Dim comp As New GData.GCompany
        Dim Bdate As New GBasic.GBDate

        StatusBar.State(1, MMessage.FindMessage(EMessageIdentifier.EMIWaitMsg, 0) & "...")
        ' 'delete all line
        Rok = MRModelStockStateBook.DeleteAllGRModelStockStateBook(True)

        ' The grouped query gives one row per model and paper with the summed assigned quantity
        ' (QtySend), and it only runs after the old lines were deleted.
        If Rok Then
            'open CashDeskModelPaper
            'select paper
            'select cashdeskmodel
            Sql = "SELECT Paper_Code, CashDeskModel_Code, sum(Quantity) as QtySend"
            Sql = Sql & " FROM CashDeskModelPaper"
            Sql = Sql & " WHERE CompanyCode " & Company.VBtoSQLEgal
            Sql = Sql & " GROUP BY CashDeskModel_Code,Paper_Code"

            Rok = GD.ExecuteQueryWithResultNoNbr(Sql, rs)

        End If

        ' Exiting here leaves Make at its default result of False.
        If Not Rok Then Exit Function
        ' 'get list paper in dictionnary
        Rok = MakePaper(Company)
        ' The lookups must be filled before the loop reads them; if MakePaper fails, no row is
        ' processed.
        If Rok Then
            Dim Ind As Integer
            While Not rs.EOF And Rok
                ' Pairs whose paper code has no label (the lookup gives Nothing or an empty
                ' string) are skipped, but the loop still advances.
                RModelStockStateBook.PaperLabel = LabelPapers.FindItem(TrimObj(rs.rdoColumns("Paper_Code").Value))
                If Not RModelStockStateBook.PaperLabel Is Nothing Then
                    If RModelStockStateBook.PaperLabel.Value <> String.Empty Then
                        RModelStockStateBook.code.SQLToVB(rs.rdoColumns("CashDeskModel_Code").Value)
                        RModelStockStateBook.PaperCode.SQLToVB(rs.rdoColumns("Paper_Code").Value)
                        RModelStockStateBook.QuantityTotal = rs.rdoColumns("QtySend").Value

                        ' select quantity used
                        Sql = "SELECT  sum(ST.Quantity) as QtyUsed"
                        Sql = Sql & " FROM Stock as ST, CashState as CS"
                        Sql = Sql & " WHERE CS.CompanyCode=ST.CashState_CompanyCode"
                        Sql = Sql & " AND CS.InternalRef=ST.CashState_InternalRef"
                        Sql = Sql & " AND ST.PaperCompanyCode " & Company.VBtoSQLEgal
                        ' Both sums use the same inclusive window on AccountingDate, from the
                        ' configured start date to DateEnd, filtered to this model and paper.
                        Sql = Sql & " AND CS.AccountingDate>=" & GD.GDConfig.StartDate.DateTimeVBtoSQL(GA.BaseType)
                        Sql = Sql & " AND CS.AccountingDate<=" & DateEnd.DateTimeVBtoSQL(GA.BaseType)
                        Sql = Sql & " AND CS.CashDeskModelCode " & RModelStockStateBook.code.VBtoSQLEgal
                        Sql = Sql & " AND ST.PaperCode " & RModelStockStateBook.PaperCode.VBtoSQLEgal

                        Rok = GA.ExecuteQueryWithResultNoNbr(Sql, rsUsed)

                        ' select quantitySend
                        Sql = "SELECT  sum(PM.Quantity) as QtyTake "
                        Sql = Sql & " FROM CashState as CS, PaperManagement as PM"
                        Sql = Sql & " WHERE CS.CompanyCode=PM.CashState_CompanyCode"
                        Sql = Sql & " AND CS.InternalRef=PM.CashState_InternalRef"
                        Sql = Sql & " AND PM.PaperCompanyCode " & Company.VBtoSQLEgal
                        Sql = Sql & " AND CS.AccountingDate>=" & GD.GDConfig.StartDate.DateTimeVBtoSQL(GA.BaseType)
                        Sql = Sql & " AND CS.AccountingDate<=" & DateEnd.DateTimeVBtoSQL(GA.BaseType)
                        Sql = Sql & " AND CS.CashDeskModelCode " & RModelStockStateBook.code.VBtoSQLEgal
                        Sql = Sql & " AND PM.PaperCode " & RModelStockStateBook.PaperCode.VBtoSQLEgal

                        Rok = GA.ExecuteQueryWithResultNoNbr(Sql, rsSend)
                        If Rok Then
                            ' When no stock row falls in the window, the used sum is NULL and no
                            ' line is added for this pair; a NULL taken sum is instead stored as
                            ' 0.
                            If Not VB.IsDBNull(rsUsed.rdoColumns("QtyUsed").Value) Then
                                RModelStockStateBook.QuantityUsed = rsUsed.rdoColumns("QtyUsed").Value
                                If Not VB.IsDBNull(rsSend.rdoColumns("QtyTake").Value) Then
                                    RModelStockStateBook.QuantitySend = rsSend.rdoColumns("QtyTake").Value
                                Else
                                    RModelStockStateBook.QuantitySend = 0
                                End If
                                ' Remaining stock is the assigned total minus the used sum; the
                                ' taken quantity is reported but not subtracted. For example, 500
                                ' assigned and 120 used gives 380 unused.
                                RModelStockStateBook.QuantityUnused = RModelStockStateBook.QuantityTotal - RModelStockStateBook.QuantityUsed
                                RModelStockStateBook.CurrencyCode.Value = CurrPapers.FindItem(TrimObj(rs.rdoColumns("Paper_Code").Value)).Value
                                RModelStockStateBook.StockValue.Value = PricePapers.FindItem(TrimObj(rs.rdoColumns("Paper_Code").Value)).Value
                                ' Stock value is the paper's unit price times the unused quantity,
                                ' in the paper's own currency: a price of 2.5 with 380 unused
                                ' gives 950.
                                RModelStockStateBook.StockValue.Value = RModelStockStateBook.StockValue.Value * RModelStockStateBook.QuantityUnused
                                ' add line
                                Rok = RModelStockStateBook.AddNew(True)
                            End If
                        End If
                    End If
                End If
                ' MoveNext is skipped on failure, so the loop ends on the failing row with Rok
                ' False.
                If Rok Then rs.MoveNext()
                ' 'status bar
                If Rok Then
                    Ind = Ind + 1
                    ' Ind counts successful rows, and the status bar is refreshed on every 50th,
                    ' for example at 50, 100 and 150.
                    If Ind Mod 50 = 0 Then StatusBar.State(1, MMessage.FindMessage(EMessageIdentifier.EMIWaitMsg, 1) & " (" & Ind & ")")
                End If
            End While
        End If

        Make = Rok

    End Function
    ''' <summary>
    ''' Resets the shared report object and fills slots 0 to 5: the print time with the active
    ''' season, the editing company, then the selected company and the date range labels padded by
    ''' GB.Tabul. Edit writes the later slots without resetting, so Header comes first.
    ''' </summary>
    Public Sub Header(ByRef Company As GData.GCompany, ByRef SCompany As String, ByRef DateEnd As GBasic.GBDate)

        GRI.CR.Reset()
        With GRI.CR
            .FFormulas(0) = "FRHNow='" & GB.VBtoCR(MMessage.FindMessage(EMessageIdentifier.EMISimpleMsg, 0)) & " " & Now & " - " & GB.VBtoCR(GB.ActiveSeasonLabel) & "'"

            GRI.CR.FFormulas(1) = "FRHEditComp='" & Company.Name.VBtoCR & " (" & Company.Code.VBtoCR & ")'"
            GRI.CR.FFormulas(2) = "FRHCompany=' " & GB.Tabul(MMessage.FindMessage(EMessageIdentifier.EMIReports, ELabel.ELHCompany), TABU) & ": " & GB.VBtoCR(SCompany) & "'"
            ' The start date shown is the configured StartDate, the same lower bound Make uses in
            ' its queries.
            GRI.CR.FFormulas(3) = "FRHBeginDate=' " & GB.Tabul(MMessage.FindMessage(EMessageIdentifier.EMIReports, ELabel.ELHBeginDate), TABUP) & ": " & GD.GDConfig.StartDate.DateFormatString & "'"
            GRI.CR.FFormulas(4) = "FRHEndDate=' " & GB.Tabul(MMessage.FindMessage(EMessageIdentifier.EMIReports, ELabel.ELHEndDate), TABUP) & ": " & DateEnd.DateFormatString & "'"
            GRI.CR.FFormulas(5) = "FPFCopyRight='" & GB.VBtoCR(MMessage.FindMessage(EMessageIdentifier.EMISimpleMsg, 8)) & "'"
        End With

    End Sub

    ''' <summary>
    ''' Sets the title, column labels and currency formulas, then runs the report file named in the
    ''' configuration to the given destination.
    ''' </summary>
    Public Sub Edit(ByRef destination As Short)

        Dim OutputFileName As String = String.Empty
        Dim Ok As Boolean
        Dim CodeAlpha As String

        ' 	'Initialises Title
        GRI.CR.ReportTitle = MMessage.FindMessage(EMessageIdentifier.EMIReports, ELabel.ELTitle)
        GRI.CR.WindowTitle = GRI.CR.ReportTitle

        ' 	'Initialises Labels
        GRI.CR.FFormulas(ELabel.ELHPaper + 1) = "FGH1Paper='" & GB.VBtoCR(MMessage.FindMessage(EMessageIdentifier.EMIReports, ELabel.ELHPaper)) & "'"
        ' Each column label sits in the slot of its enum value plus one: ELHPaper (5) goes to slot
        ' 6, just after Header's slots, up to ELHModel (11) in slot 12; the general footer label
        ' takes slot 13.
        GRI.CR.FFormulas(ELabel.ELHQuantity + 1) = "FGH1Quantity='" & GB.VBtoCR(MMessage.FindMessage(EMessageIdentifier.EMIReports, ELabel.ELHQuantity)) & "'"
        GRI.CR.FFormulas(ELabel.ELHQuantityUsed + 1) = "FGH1QuantityUsed='" & GB.VBtoCR(MMessage.FindMessage(EMessageIdentifier.EMIReports, ELabel.ELHQuantityUsed)) & "'"
        GRI.CR.FFormulas(ELabel.ELHQuantityRemain + 1) = "FGH1QuantityRemain='" & GB.VBtoCR(MMessage.FindMessage(EMessageIdentifier.EMIReports, ELabel.ELHQuantityRemain)) & "'"
        GRI.CR.FFormulas(ELabel.ELHQuantitySend + 1) = "FGH1QuantitySend='" & GB.VBtoCR(MMessage.FindMessage(EMessageIdentifier.EMIReports, ELabel.ELHQuantitySend)) & "'"
        GRI.CR.FFormulas(ELabel.ELHStockValue + 1) = "FGH1StockValue='" & GB.VBtoCR(MMessage.FindMessage(EMessageIdentifier.EMIReports, ELabel.ELHStockValue)) & "'"
        GRI.CR.FFormulas(ELabel.ELHModel + 1) = "FRH2Model='" & GB.VBtoCR(MMessage.FindMessage(EMessageIdentifier.EMIReports, ELabel.ELHModel)) & "'"
        GRI.CR.FFormulas(13) = "FRFGeneral='" & GB.VBtoCR(MMessage.FindMessage(EMessageIdentifier.EMIReports, ELabel.ELGeneral)) & "'"

        'formula global
        CodeAlpha = GD.MainCurrency.CodeAlpha.VBtoCR()
        ' When the currency has a blank, it goes on the side facing the amount: after the code
        ' when the symbol comes first and before it otherwise, so code ABC becomes "ABC " or "
        ' ABC".
        If GD.MainCurrency.WithBlank.Value Then
            If GD.MainCurrency.SymbolFirst.Value Then
                CodeAlpha = CodeAlpha & " "
            Else
                CodeAlpha = " " & CodeAlpha
            End If
        End If

        GRI.CR.FFormulas(14) = "FCodeAlpha='" & CodeAlpha & "'"
        GRI.CR.FFormulas(15) = "FFormat='" & GD.MainCurrency.CFormat.VBtoCR() & "'"
        ' Slot 16 carries the same SymbolFirst choice as text, either Before or After.
        If GD.MainCurrency.SymbolFirst.Value Then
            GRI.CR.FFormulas(16) = "FSymbolPlace='Before'"
        Else
            GRI.CR.FFormulas(16) = "FSymbolPlace='After'"
        End If


        ' The report file name comes from the Report entry of the ReportModelStockStateBook
        ' section; if it cannot be read, Edit returns without running the report.
        Ok = Config.ReadString("ReportModelStockStateBook", "Report", String.Empty, OutputFileName, False)
        If Not Ok Then Exit Sub

        ' The file is looked up under GB.G7Path, and every property is set before InitCR and
        ' Action so the run uses them.
        GRI.CR.ReportFileName = GB.G7Path & "\" & OutputFileName
        GRI.CR.Destination = destination
        GRI.CR.WindowState = Windows.Forms.FormWindowState.Maximized
        GRI.InitCR()
        GRI.CR.Action = 1
    End Sub

    ''' <summary>
    ''' Replaces all three lookups with fresh collections, so entries from an earlier company do not
    ''' remain. It returns the query result, which is True with empty lookups if the company has no
    ''' paper.
    ''' </summary>
    Private Function MakePaper(ByRef Company As GBasic.GBString) As Boolean
        Dim Sql As String
        Dim rs As GBasic.GMDBResultSet = Nothing
        Dim Label As GBasic.GBString
        Dim Price As GBasic.GBDouble
        Dim CurrCode As GBasic.GBString
        Dim Rok As Boolean

        LabelPapers = New GCollectionGBString
        PricePapers = New GCollectionGBDouble
        CurrPapers = New GCollectionGBString

        Sql = "SELECT Code, Label, Price, CurrencyCode "
        Sql = Sql & " FROM Paper"
        Sql = Sql & " WHERE Paper.CompanyCode " & Company.VBtoSQLEgal

        Rok = GD.ExecuteQueryWithResultNoNbr(Sql, rs)
        If Rok Then
            While Not rs.EOF
                Label = New GBasic.GBString
                Price = New GBasic.GBDouble
                CurrCode = New GBasic.GBString

                Label.Value = TrimObj(rs.rdoColumns("Label").Value)
                Price.Value = rs.rdoColumns("Price").Value
                CurrCode.Value = TrimObj(rs.rdoColumns("CurrencyCode").Value)
                ' Each paper is added under the same trimmed Code in all three collections, which
                ' is the key Make uses with the trimmed Paper_Code.
                LabelPapers.Add(Label, TrimObj(rs.rdoColumns("Code").Value))
                PricePapers.Add(Price, TrimObj(rs.rdoColumns("Code").Value))
                CurrPapers.Add(CurrCode, TrimObj(rs.rdoColumns("Code").Value))
                rs.MoveNext()
            End While
        End If

        MakePaper = Rok
    End Function
End Class
