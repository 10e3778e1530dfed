' Rebuilds a sale-book report table and then prints it. Make empties the GRSSaleBook rows and sums
' quantity and amount from SOperation for sale, receipt, return and deposit-sale operations. It
' writes one row per distinct ticket, usage, label, price and price group, adding the company
' name, the price-group label and second-currency values where they can be found. Edit fills the
' header formulas from message group 3 and the main currency settings, takes the report file from
' configuration and starts the report, so the report shows whatever Make last wrote.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Public Class GReportSSaleBook
	
	''' <summary>
	''' Members are used as message numbers in group 3 for the header texts, so their order decides
	''' which message each heading gets; LTitle is 0 and LPriceGroup is 10.
	''' </summary>
	Private Enum Label
		LTitle
		LTicket
		LLabel
		LQuantity
		LAmount
        LTotal
        LGeneral
        LAmountEuro
		LUnitPrice
		LUnitPriceEuro	
		LPriceGroup	
	End Enum 'Label

	Private Const TABU As Short = 16
	Private Const TABUT As Short = 17
	Private Const TABUNB As Short = 6
	Private Const TABDEV As Short = 15
	
	''' <summary>
	''' Returns True when the query fails or finds no operations, and False once at least one
	''' grouped row was found; that flag, not the success of the inserts, is the result. The table
	''' is emptied first whatever happens afterwards.
	''' </summary>
	Public Function Make() As Boolean
		Dim RQr As DAO.Recordset = Nothing
        ' One record object is reused for every row: each pass overwrites its fields and then
        ' calls AddNew.
        Dim RSR As GRSSaleBook = New GRSSaleBook
        Dim Company As GData.GCompany = New GData.GCompany()
        Dim euroamount As Double
		Dim euroUnitPrice As Double
		Dim Request As String
		Dim Nbr As Integer
		Dim ret As Boolean
		Dim AllowDTO As Boolean
		
		ret = True
		AllowDTO = True
		ret = Gglobal.MRSSaleBook.DeleteAllGRSSaleBook(True)
		
		Request = "SELECT S.TicketCompanyCode,S.TicketCode,S.Usage,"
		Request = Request & "S.TicketLabel,S.TicketPrice,S.PriceGroupCode,"
		Request = Request & "Sum(S.Quantity) AS TicketQuantity,"
		Request = Request & "Sum(S.Amount) AS SAmount"
		Request = Request & " FROM SOperation AS S"
		' Only these four operation types are summed, so no other operation type appears in the
		' book.
		Request = Request & " WHERE (S.OperationType=" & CStr(GSale.EOperation.ESale) & " OR S.OperationType=" & CStr(GSale.EOperation.EReceipt) & " OR S.OperationType=" & CStr(GSale.EOperation.EReturn) & " OR S.OperationType=" & CStr(GSale.EOperation.EDepositSale) & ")"
		Request = Request & " GROUP BY S.TicketCompanyCode,S.TicketCode,S.Usage,S.TicketLabel,S.TicketPrice,S.PriceGroupCode"
		Request = Request & " ORDER BY S.TicketCode DESC, S.Usage DESC"
		
		ret = GSaleGSLGlobal_definst.GSL.ExecuteQueryWithResult(RQuery:=Request, Rs:=RQr, Nbr:=Nbr)
		If ret Then
			If Nbr Then
				AllowDTO = False
				While Not RQr.EOF
                    RSR.CompanyCode.SQLToVB(RQr.Fields.Item("TicketCompanyCode").Value)
                    ret = GDataGDGlobal_definst.GD.FindCompany(RSR.CompanyCode, Company)
					' A company code with no matching company still yields a row, with an empty
					' company name.
					If ret Then RSR.CompanyName.SQLToVB(Company.Name) Else RSR.CompanyName.SQLToVB(String.Empty)
					RSR.PriceGroupCode.Value = VB.Trim(RQr.Fields.Item("PriceGroupCode").Value)
					' The label is cleared first, so a row whose price group is not found does not
					' keep the previous row's label.
					RSR.PriceGroupLabel.Value = String.Empty
					Dim PriceGroup As GData.GPriceGroup = New GData.GPriceGroup
					If (Not RSR.CompanyCode Is Nothing) AndAlso (Not RSR.PriceGroupCode Is Nothing) Then
						If GDataGDGlobal_definst.GD.FindPriceGroup(RSR.CompanyCode, RSR.PriceGroupCode, PriceGroup) Then
							RSR.PriceGroupLabel.Value = PriceGroup.Label.Value
						End If
                    End If

                    ' The ticket column joins the trimmed code and usage with no separator, e.g.
                    ' code "T10 " and usage "2" give "T102".
                    RSR.Ticket.SQLToVB(VB.Trim(RQr.Fields.Item("TicketCode").Value) & VB.Trim(RQr.Fields.Item("Usage").Value))
                    RSR.Label.SQLToVB(RQr.Fields.Item("TicketLabel").Value)
                    RSR.Quantity = RQr.Fields.Item("TicketQuantity").Value
                    RSR.UnitPrice.Value = RQr.Fields.Item("TicketPrice").Value
                    RSR.Amount.Value = RQr.Fields.Item("SAmount").Value
                    ' The second-currency columns are filled only when a second currency is
                    ' configured, converting the main-currency unit price and amount through
                    ' MainCurrency.Convert.
                    If Not GDataGDGlobal_definst.GD.SecondCurrency Is Nothing Then
                        ret = GDataGDGlobal_definst.GD.MainCurrency.Convert(RSR.UnitPrice.Value, GDataGDGlobal_definst.GD.SecondCurrency, euroUnitPrice)
                        If ret Then RSR.EuroUnitPrice.Value = euroUnitPrice
                        ret = GDataGDGlobal_definst.GD.MainCurrency.Convert(RSR.Amount.Value, GDataGDGlobal_definst.GD.SecondCurrency, euroamount)
                        If ret Then RSR.euroAmount.Value = euroamount
                    End If
                    ret = RSR.AddNew()
                    RQr.MoveNext()
				End While
			End If
		End If
		' The recordset is closed through SafeCloseResult whether or not the query succeeded.
		GBasic.GMDBDAO.SafeCloseResult(RQr)

        Return AllowDTO

    End Function
	''' <summary>
	''' Sets report formulas 11 to 24 on the shared Gri.CR and then runs the report; the page header
	''' part comes from RHeader.Edit.
	''' </summary>
	Public Sub Edit(ByVal destination As Short, ByVal windowTitle As String)
		Dim defReport As String = String.Empty
		Dim ret As Boolean
		Dim convert As New GBasic.GBDouble
        Dim currencyFormat As String

        ret = True

        Dim RHeader As GRSHeader = Gglobal.Gri.RSHeader
        RHeader.Edit()
        Gglobal.Gri.CR.ReportTitle = Gglobal.MMessage.FindMessage(3, Label.LTitle)

        Gglobal.Gri.CR.WindowTitle = windowTitle
        Gglobal.Gri.CR.set_FFormulas(11, "FGH1Ticket='" & Gglobal.MMessage.FindMessage(3, Label.LTicket) & "'")
        Gglobal.Gri.CR.set_FFormulas(12, "FGH1Label='" & Gglobal.MMessage.FindMessage(3, Label.LLabel) & "'")
        Gglobal.Gri.CR.set_FFormulas(13, "FGH1Quantity='" & Gglobal.MMessage.FindMessage(3, Label.LQuantity) & "'")
        Gglobal.Gri.CR.set_FFormulas(14, "FGH1UnitPrice='" & Gglobal.MMessage.FindMessage(3, Label.LUnitPrice) & "'")
        Gglobal.Gri.CR.set_FFormulas(15, "FGH1Amount='" & Gglobal.MMessage.FindMessage(3, Label.LAmount) & "'")
        Gglobal.Gri.CR.set_FFormulas(16, "FGF1Total='" & Gglobal.MMessage.FindMessage(3, Label.LTotal) & "'")
        Gglobal.Gri.CR.set_FFormulas(17, "FRFGeneral='" & Gglobal.MMessage.FindMessage(3, Label.LGeneral) & "'")
        ' When WithBlank is set, a blank goes on the side of the code facing the number: with code
        ' "EUR" it becomes "EUR " if the symbol comes first and " EUR" otherwise.
        currencyFormat = GDataGDGlobal_definst.GD.MainCurrency.CodeAlpha.VBtoCR()
        If GDataGDGlobal_definst.GD.MainCurrency.WithBlank.Value Then
            If GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value Then
                currencyFormat = currencyFormat & " "
            Else
                currencyFormat = " " & currencyFormat
            End If
        End If
        Gglobal.Gri.CR.set_FFormulas(18, "FCodeAlpha='" & currencyFormat & "'")
        Gglobal.Gri.CR.set_FFormulas(19, "FFormat='" & GDataGDGlobal_definst.GD.MainCurrency.CFormat.Value & "'")
        Gglobal.Gri.CR.set_FFormulas(20, "FGH1PriceGroup='" & Gglobal.MMessage.FindMessage(3, Label.LPriceGroup) & "'")
        ' Formulas 21 to 23 are set only when a second currency exists and a conversion rate to it
        ' is found; the rate is rounded to 8 decimals before being passed.
        If Not GDataGDGlobal_definst.GD.SecondCurrency Is Nothing Then
            ret = GDataGDGlobal_definst.GD.MainCurrency.FindConvertRateIn(GDataGDGlobal_definst.GD.SecondCurrency, convert)
            If ret Then
                Gglobal.Gri.CR.set_FFormulas(21, "FSecondCodeAlpha=' " & GDataGDGlobal_definst.GD.SecondCurrency.CodeAlpha.Value & "'")
                Gglobal.Gri.CR.set_FFormulas(22, "FSecondFormat='" & GDataGDGlobal_definst.GD.SecondCurrency.CFormat.Value & "'")
                Gglobal.Gri.CR.set_FFormulas(23, "FSecondRate='" & GBasicGBGlobal_definst.GB.RoundDouble(convert.Value, 8) & "'")
            End If
        End If
        Gglobal.Gri.CR.set_FFormulas(24, "FSymbolPlace='" & IIf(GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value, "Before", "After") & "'")
        ret = Gglobal.Config.ReadString("ReportSSaleBook", "ReportEuro", String.Empty, defReport, False)
        If Not ret Then Exit Sub
        ' The report file name is read from key ReportEuro of section ReportSSaleBook and joined
        ' to G7Path; with no such entry the sub exits before this point and nothing runs.
        Gglobal.Gri.CR.ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" & defReport
        Gglobal.Gri.CR.Destination = destination
        Gglobal.Gri.InitCR()
        ' Action is set last, once the formulas, file name and destination are in place.
        Gglobal.Gri.CR.Action = 1
    End Sub
End Class
