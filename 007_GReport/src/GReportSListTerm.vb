' Builds and prints the list of term payments. Make clears the RSListTerm work table, then writes
' one row per SOperation of type 2 or 3 that has a contract customer and the configured term
' payment code, adding company and contract customer names and an optional second-currency amount.
' Edit sets the captions from message group 5 and the currency formulas, then launches the report
' file named in configuration, so Make should run before it.
Option Strict Off
Option Explicit On

Public Class GReportSListTerm
	
	Private Enum Label
		LTitle
		LVoucher
		LAmount
		LTotal
		LGeneral
		LAmountEuro
	End Enum
	
	Private Const TABU As Short = 16
	Private Const TABUT As Short = 17
	Private Const TABUNB As Short = 6
	Private Const TABDEV As Short = 15
	
	''' <summary>
	''' Returns True when the delete or the query fails or no row is found, and False once rows were
	''' read; if clearing the table fails, the query is skipped.
	''' </summary>
	Public Function Make() As Boolean
		
		Dim RsHisto As DAO.Recordset = Nothing
        Dim SQL As String
		Dim GRSListTerm As New GRSListTerm
		Dim GCompany As New GData.GCompany
		Dim GContractCustomer As New GData.GContractCustomer
		Dim Euro As Double
        Dim NbRecordRSListTerm As Integer
		Dim RecordRSOK As Boolean
		Dim EnableConversion As Boolean
		
		RecordRSOK = True
		EnableConversion = True
		
		' Efface la table de la situation
		RecordRSOK = GGlobal.MRSListTerm.DeleteAllGRSListTerm(True)
		
		' Amount and Difference are summed into PAmount, so each line shows the amount including
		' its difference; VBtoSQLEgal supplies the comparison with the configured term payment
		' code. Rows are grouped by company, then contract customer, then voucher.
		SQL = "SELECT P.TicketCompanyCode,P.ContractCustomerCode,P.Voucher,P.OperationDate,"
		SQL = SQL & "(P.Amount+P.Difference) AS PAmount"
		SQL = SQL & " FROM SOperation AS P"
		SQL = SQL & " WHERE (P.OperationType=" & 2 & " OR P.OperationType=" & 3 & ")"
		SQL = SQL & " AND P.ContractCustomerCode IS NOT NULL AND P.PaymentTypeCode " & GDataGDGlobal_definst.GD.GDConfig.TermPayment_Code.VBtoSQLEgal()
		SQL = SQL & " ORDER BY P.TicketCompanyCode,P.ContractCustomerCode,P.Voucher"

		If RecordRSOK Then
			RecordRSOK = GSaleGSLGlobal_definst.GSL.ExecuteQueryWithResult(SQL, RsHisto, NbRecordRSListTerm)
		End If
		If RecordRSOK Then
			If NbRecordRSListTerm Then
				EnableConversion = False
				
				Do While Not RsHisto.EOF
                    GRSListTerm.CompanyCode.SQLToVB(RsHisto.Fields("TicketCompanyCode").Value)
					' GRSListTerm is reused for every row. When a lookup fails, the name is
					' cleared.
					RecordRSOK = GDataGDGlobal_definst.GD.FindCompany(GRSListTerm.CompanyCode, GCompany)
					If RecordRSOK Then
						GRSListTerm.CompanyName.SQLToVB(GCompany.Name)
					Else
						GRSListTerm.CompanyName.SQLToVB(String.Empty)
					End If
					
                    GRSListTerm.ContractCustomerCode.SQLToVB(RsHisto.Fields("ContractCustomerCode").Value)
                    ' The contract customer is looked up under the row's company code, so
                    ' CompanyCode must be set first.
                    RecordRSOK = GDataGDGlobal_definst.GD.FindContractCustomer(GRSListTerm.CompanyCode, GRSListTerm.ContractCustomerCode, GContractCustomer)
					If RecordRSOK Then
						GRSListTerm.ContractCustomerName.SQLToVB(GContractCustomer.Name)
					Else
						GRSListTerm.ContractCustomerName.SQLToVB(String.Empty)
					End If
					
                    GRSListTerm.Voucher.SQLToVB(RsHisto.Fields("Voucher"))
					
					GRSListTerm.NbOperation = 1
					
					' Écriture de la ligne complète
                    GRSListTerm.OperationDate.Value = RsHisto.Fields("OperationDate").Value
                    GRSListTerm.Amount.Value = RsHisto.Fields("PAmount").Value
					' EuroAmount is set only when a second currency exists and Convert succeeds.
					If GDataGDGlobal_definst.GD.SecondCurrency IsNot Nothing Then
						RecordRSOK = GDataGDGlobal_definst.GD.MainCurrency.Convert(GRSListTerm.Amount.Value, GDataGDGlobal_definst.GD.SecondCurrency, Euro)
						If RecordRSOK Then
							GRSListTerm.EuroAmount.Value = Euro
						End If
					End If
					
					' A failed AddNew ends the loop, leaving later operations unwritten.
					RecordRSOK = GRSListTerm.AddNew(True)
					If RecordRSOK Then
						RsHisto.MoveNext()
					Else
						Exit Do
					End If
				Loop 
			End If
		End If
		
        GBasic.GMDBDAO.SafeCloseResult(RsHisto)
		
		Make = EnableConversion
		
	End Function
	
	''' <summary>
	''' Same sequence as the payment list, but with message group 5 and formula slots 10 to 19, and
	''' no difference or date captions.
	''' </summary>
	Public Sub Edit(ByVal destination As Short, ByVal windowTitle As String)
		
		Dim Title As String = ""
		Dim FactorRate As New GBasic.GBDouble
		Dim RecordRSOK As Boolean
		Dim MainSymbol As String
		RecordRSOK = True
		
        GGlobal.GRI.RSHeader.Edit(Nothing)
		' Récupère le titre du rapport
		GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(5, 0)
		GGlobal.GRI.CR.WindowTitle = windowTitle
		
		GGlobal.GRI.CR.FFormulas(10) = "FGH2Voucher='" & GGlobal.MMessage.FindMessage(5, 1) & "'"
        GGlobal.GRI.CR.FFormulas(11) = "FGH2Amount='" & GGlobal.MMessage.FindMessage(5, 2) & "'"
		GGlobal.GRI.CR.FFormulas(12) = "FGF2Total='" & GGlobal.MMessage.FindMessage(5, 3) & "'"
        GGlobal.GRI.CR.FFormulas(13) = "FRFGeneral='" & GGlobal.MMessage.FindMessage(5, 4) & "'"

        ' With WithBlank set, the space goes between symbol and amount: after a leading symbol,
        ' before a trailing one.
        MainSymbol = GDataGDGlobal_definst.GD.MainCurrency.CodeAlpha.VBtoCR()
        If GDataGDGlobal_definst.GD.MainCurrency.WithBlank.Value Then
            If GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value Then
                MainSymbol = MainSymbol & " "
            Else
                MainSymbol = " " & MainSymbol
            End If
        End If
        GGlobal.GRI.CR.FFormulas(14) = "FCodeAlpha='" & MainSymbol & "'"
		GGlobal.GRI.CR.FFormulas(15) = "FFormat='" & GDataGDGlobal_definst.GD.MainCurrency.CFormat.Value & "'"
		
        ' Slots 16 to 18 are filled only when a conversion rate to the second currency is found;
        ' the rate is rounded to 8 decimals.
        If GDataGDGlobal_definst.GD.SecondCurrency IsNot Nothing Then
            RecordRSOK = GDataGDGlobal_definst.GD.MainCurrency.FindConvertRateIn(GDataGDGlobal_definst.GD.SecondCurrency, FactorRate)
            If RecordRSOK Then
                GGlobal.GRI.CR.FFormulas(16) = "FSecondCodeAlpha=' " & GDataGDGlobal_definst.GD.SecondCurrency.CodeAlpha.Value & "'"
                GGlobal.GRI.CR.FFormulas(17) = "FSecondFormat='" & GDataGDGlobal_definst.GD.SecondCurrency.CFormat.Value & "'"
                GGlobal.GRI.CR.FFormulas(18) = "FSecondRate='" & GBasicGBGlobal_definst.GB.RoundDouble(FactorRate.Value, 8) & "'"
            End If
        End If

		GGlobal.GRI.CR.FFormulas(19) = "FSymbolPlace='" & IIf(GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value, "Before", "After") & "'"
		
        ' If the ReportEuro name cannot be read from the ReportSListTerm section, the sub returns
        ' and nothing is launched; Action = 1 is set last, after InitCR, to start the report.
        RecordRSOK = GGlobal.Config.ReadString("ReportSListTerm", "ReportEuro", String.Empty, Title, False)
		If Not RecordRSOK Then Exit Sub
		GGlobal.GRI.CR.ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" & Title
		
		GGlobal.GRI.CR.Destination = destination
		GGlobal.GRI.InitCR()
		GGlobal.GRI.CR.Action = 1
		
	End Sub
End Class
