''' <summary>
''' Builds a cash-desk stock report: Make fills two model tables from database totals, and Header
''' and Edit set up the report engine and print it. Make first calls MakePaper, which loads each
''' paper's label, price and currency into three collections keyed by the trimmed paper code. Those
''' collections then filter and enrich the total rows. Make deletes all rows of both model tables
''' before inserting, so each run replaces the previous content. Header and Edit both write into the
''' shared GGlobal.GRI.CR object, and Header calls Reset on it, so Header must run before Edit or
''' Edit's formulas would be cleared.
''' </summary>
Public Class GReportDeskStockStateBook
	''' <summary>
	''' Widths passed to Tabul so header captions line up: TABU for the company line, TABUP for the
	''' two date lines.
	''' </summary>
	Private Const TABU As Short = 18
	Private Const TABUP As Short = 10
	Private Enum ELabel
		ELTitle
		ELHBeginDate
		ELHEndDate
		ELHCompany
		ELGeneral
		ELHPaper
		ELHQuantityUsed
		ELHQuantityRemain
		ELHQuantitySend
		ELHStockValue
		ELHModel
	End Enum
	''' <summary>
	''' Filled together by MakePaper under the same key, so one paper code gives its label, price
	''' and currency; they are Nothing until MakePaper has run.
	''' </summary>
	Private LabelPapers As GBasic.GCollectionGBString
	Private PricePapers As GBasic.GCollectionGBDouble
	Private CurrPapers As GBasic.GCollectionGBString
	''' <summary>
	''' If a delete fails, Exit Function leaves Make unassigned, so the function returns False.
	''' </summary>
	Public Function Make(ByRef Company As GBasic.GBString, ByRef DateEnd As GBasic.GBDate, ByVal StatusBar As GUI.GStatusBar) As Boolean
		Dim RS1 As GBasic.GMDBResultSet, RS2 As GBasic.GMDBResultSet
		Dim SSQL As String
		Dim Model As GRModelStockStateBook
		Model = New GRModelStockStateBook
		Dim Model2 As GRModelStockStateBook2
		Model2 = New GRModelStockStateBook2
		Dim R As Boolean
		Dim Com As GData.GCompany = New GData.GCompany
		Dim DB As GBasic.GBDate = New GBasic.GBDate
		Dim I As Integer
		
		StatusBar.State((1), GGlobal.MMessage.FindMessage(0, 0) & "...")
		
		R = GGlobal.MRModelStockStateBook.DeleteAllGRModelStockStateBook(True)
		If Not R Then Exit Function
		R = GGlobal.MRModelStockStateBook2.DeleteAllGRModelStockStateBook(True)
		If Not R Then Exit Function
		' When MakePaper fails, R is False and both total queries are skipped.
		R = MakePaper(Company)
		
		If R Then
			' Sums Stock quantities per paper and cash desk, for the company's papers, with
			' accounting dates from the configured start date to DateEnd, both ends included.
			SSQL = "SELECT  sum(ST.Quantity) as QtyUsed, ST.PaperCode as PapCode, CS.CashDeskCode as CDCode"
			SSQL = SSQL & " FROM Stock as ST, CashState as CS"
			SSQL = SSQL & " WHERE CS.CompanyCode=ST.CashState_CompanyCode"
			SSQL = SSQL & " AND CS.InternalRef=ST.CashState_InternalRef"
			SSQL = SSQL & " AND ST.PaperCompanyCode " & Company.VBtoSQLEgal
			SSQL = SSQL & " AND CS.AccountingDate>=" & GDataGDGlobal_definst.GD.GDConfig.StartDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
			SSQL = SSQL & " AND CS.AccountingDate<=" & DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
			SSQL = SSQL & " GROUP BY ST.PaperCode, CS.CashDeskCode"
			R = GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(SSQL, RS1)
			' The loop ends at the end of the results or as soon as R turns False, for example
			' after a failed insert.
			While Not (RS1.EOF Or Not R)
				Model.PaperLabel = LabelPapers.FindItem(Trim(CStr(RS1.rdoColumns("PapCode").Value)))
				' Rows are skipped, and not counted, when the paper code is not among the
				' cash-desk papers MakePaper loaded or when that paper's label is empty.
				If Not Model.PaperLabel Is Nothing Then
					If Model.PaperLabel.Value <> String.Empty Then
						Model.Code.SQLToVB(RS1.rdoColumns("CDCode").Value)
						Model.PaperCode.SQLToVB(RS1.rdoColumns("PapCode").Value)
						Model.QuantityUsed = RS1.rdoColumns("QtyUsed").Value
						' The lookup uses the same trimmed code as the label lookup, and MakePaper
						' adds each code to all three collections.
						Model.CurrencyCode.Value = CurrPapers.FindItem(Trim(CStr(RS1.rdoColumns("PapCode").Value))).Value
						' StockValue receives the paper's unit price from the Paper table; it is
						' not multiplied by the quantity here.
						Model.StockValue.Value = PricePapers.FindItem(Trim(CStr(RS1.rdoColumns("PapCode").Value))).Value
						' The single Model object is refilled and added again for each row.
						R = Model.AddNew(True)
						If R Then
							I = I + 1
							If I Mod 50 = 0 Then StatusBar.State(1, GGlobal.MMessage.FindMessage(0, 1) & " (" & I & ")")
						End If
					End If
				End If
				' The cursor moves on only after a successful insert, so a failure stops the loop
				' on the failing row.
				If R Then RS1.MoveNext()
			End While
		End If
		' Runs only if everything before succeeded, with the same company and date filter, but
		' sums PaperManagement quantities per paper and desk as the quantity sent.
		If R Then
			SSQL = "SELECT  sum(PM.Quantity) as QtyTake, pm.PaperCode as PapCode, CS.CashDeskCode as CDCode"
			SSQL = SSQL & " FROM CashState as CS, PaperManagement as PM"
			SSQL = SSQL & " WHERE CS.CompanyCode=PM.CashState_CompanyCode"
			SSQL = SSQL & " AND CS.InternalRef=PM.CashState_InternalRef"
			SSQL = SSQL & " AND pm.PaperCompanyCode " & Company.VBtoSQLEgal
			SSQL = SSQL & " AND CS.AccountingDate>=" & GDataGDGlobal_definst.GD.GDConfig.StartDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
			SSQL = SSQL & " AND CS.AccountingDate<=" & DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
			SSQL = SSQL & " GROUP BY PM.PaperCode, CS.CashDeskCode"
			R = GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(SSQL, RS2)
			While Not (RS2.EOF Or Not R)
				Model2.PaperLabel = LabelPapers.FindItem(Trim(CStr(RS2.rdoColumns("PapCode").Value)))
				If Not Model2.PaperLabel Is Nothing Then
					If Model2.PaperLabel.Value <> String.Empty Then
						Model2.Code.SQLToVB(RS2.rdoColumns("CDCode").Value)
						Model2.PaperCode.SQLToVB(RS2.rdoColumns("PapCode").Value)
						' Model2 rows carry only the sent quantity, with no price or currency.
						Model2.QuantitySend = RS2.rdoColumns("QtyTake").Value
						R = Model2.AddNew(True)
						If R Then
							I = I + 1
							If I Mod 50 = 0 Then StatusBar.State(1, GGlobal.MMessage.FindMessage(0, 1) & " (" & I & ")")
						End If
					End If
				End If
				If R Then RS2.MoveNext()
			End While
		End If
		' True only if the deletes, the paper load, both queries and every insert succeeded.
		Make = R
	End Function
	''' <summary>
	''' SCompany is printed as the company line text, while Company supplies the name and code for
	''' the editing-company line.
	''' </summary>
	Public Sub Header(ByRef Company As GData.GCompany, ByRef SCompany As String, ByRef DateEnd As GBasic.GBDate)
		GGlobal.GRI.CR.Reset()
		With GGlobal.GRI.CR
			.FFormulas(0) = "FRHNow='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(1, 0)) & " " & Now & " - " & GBasicGBGlobal_definst.GB.VBtoCR(GBasicGBGlobal_definst.GB.ActiveSeasonLabel) & "'"
		End With
		GGlobal.GRI.CR.FFormulas(1) = "FRHEditComp='" & Company.Name.VBtoCR & " (" & Company.Code.VBtoCR & ")'"
		' Tabul pads the caption to the given width before the colon and value are appended.
		GGlobal.GRI.CR.FFormulas(2) = "FRHCompany=' " & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(28, 3), GReportDeskStockStateBook.TABU) & ": " & GBasicGBGlobal_definst.GB.VBtoCR(SCompany) & "'"
		GGlobal.GRI.CR.FFormulas(3) = "FRHBeginDate=' " & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(28, 1), GReportDeskStockStateBook.TABUP) & ": " & GDataGDGlobal_definst.GD.GDConfig.StartDate.DateFormatString & "'"
		GGlobal.GRI.CR.FFormulas(4) = "FRHEndDate=' " & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(28, 2), GReportDeskStockStateBook.TABUP) & ": " & DateEnd.DateFormatString & "'"
		GGlobal.GRI.CR.FFormulas(5) = "FPFCopyRight='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(1, 8)) & "'"
	End Sub
	''' <summary>
	''' Sets column captions and currency formulas, reads the report file name from the
	''' configuration and starts output to the given destination.
	''' </summary>
	Public Sub Edit(ByRef destination As Short)
		Dim ReportFileName As String
		Dim R As Boolean
		Dim SCurrency As String
		
		ReportFileName = String.Empty
		GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(28, 0)
		GGlobal.GRI.CR.WindowTitle = GGlobal.GRI.CR.ReportTitle
		GGlobal.GRI.CR.FFormulas(6) = "FGH1Paper='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(28, 5)) & "'"
		GGlobal.GRI.CR.FFormulas(7) = "FGH1QuantityUsed='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(28, 6)) & "'"
		GGlobal.GRI.CR.FFormulas(8) = "FGH1QuantityRemain='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(28, 7)) & "'"
		GGlobal.GRI.CR.FFormulas(9) = "FGH1QuantitySend='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(28, 8)) & "'"
		GGlobal.GRI.CR.FFormulas(10) = "FGH1StockValue='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(28, 9)) & "'"
		GGlobal.GRI.CR.FFormulas(11) = "FRH2Model='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(28, 10)) & "'"
		GGlobal.GRI.CR.FFormulas(12) = "FRFGeneral='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(28, 4)) & "'"
		SCurrency = GDataGDGlobal_definst.GD.MainCurrency.CodeAlpha.VBtoCR
		
		' Worked example with code "CHF": with WithBlank and SymbolFirst it becomes "CHF ", and
		' with WithBlank but not SymbolFirst it becomes " CHF". Without WithBlank no space is
		' added.
		If GDataGDGlobal_definst.GD.MainCurrency.WithBlank.Value = True Then
			If GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value Then
				SCurrency = SCurrency & " "
			Else
				SCurrency = " " & SCurrency
			End If
		End If
		GGlobal.GRI.CR.FFormulas(13) = "FCodeAlpha='" & SCurrency & "'"
		GGlobal.GRI.CR.FFormulas(14) = "FFormat='" & GDataGDGlobal_definst.GD.MainCurrency.CFormat.VBtoCR & "'"
		' With no configured entry nothing is printed.
		R = GGlobal.Config.ReadString("ReportDeskStockStateBook", "Report", String.Empty, ReportFileName, False)
		If Not R Then Exit Sub
		' The configured file name is relative to G7Path.
		GGlobal.GRI.CR.ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" & ReportFileName
		GGlobal.GRI.CR.Destination = destination
		GGlobal.GRI.CR.WindowState = System.Windows.Forms.FormWindowState.Maximized
		GGlobal.GRI.InitCR()
		' Assigning 1 to Action starts the output, after InitCR has prepared the engine.
		GGlobal.GRI.CR.Action = 1
	End Sub
	''' <summary>
	''' Creates new collections on each call, so entries from an earlier run are dropped. If the
	''' query fails, the collections stay empty and the function returns False.
	''' </summary>
	Private Function MakePaper(ByRef Company As GBasic.GBString) As Boolean
		Dim SSQL As String
		Dim RS As GBasic.GMDBResultSet
		LabelPapers = New GBasic.GCollectionGBString
		PricePapers = New GBasic.GCollectionGBDouble
		CurrPapers = New GBasic.GCollectionGBString
		Dim Label As GBasic.GBString
		Dim Curr As GBasic.GBString
		Dim Price As GBasic.GBDouble
		Dim B As GBasic.GBBoolean
		Dim R As Boolean
		B = New GBasic.GBBoolean
		B.Value = True
		SSQL = "SELECT Code, Label, Price, CurrencyCode "
		SSQL = SSQL & " FROM Paper"
		SSQL = SSQL & " WHERE Paper.CompanyCode " & Company.VBtoSQLEgal
		' Only papers flagged for cash-desk stock are loaded; the True flag is written in the SQL
		' form for the data base type.
		SSQL = SSQL & " AND CashDeskStock =" & B.VBtoSQL(GDataGDGlobal_definst.GD.BaseType)
		R = GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(SSQL, RS)
		If R Then
			While Not RS.EOF
				Label = New GBasic.GBString
				Curr = New GBasic.GBString
				Price = New GBasic.GBDouble
				Label.Value = GGlobal.TrimObj(RS.rdoColumns("Label").Value)
				Price.Value = CDbl(RS.rdoColumns("Price").Value)
				Curr.Value = GGlobal.TrimObj(RS.rdoColumns("CurrencyCode").Value)
				' The same trimmed Code is the key in all three collections, matching the trimmed
				' lookups in Make.
				LabelPapers.Add(Label, GGlobal.TrimObj(RS.rdoColumns("Code").Value), Nothing, Nothing)
				PricePapers.Add(Price, GGlobal.TrimObj(RS.rdoColumns("Code").Value), Nothing, Nothing)
				CurrPapers.Add(Curr, GGlobal.TrimObj(RS.rdoColumns("Code").Value), Nothing, Nothing)
				RS.MoveNext()
			End While
		End If
		MakePaper = R
	End Function
End Class
