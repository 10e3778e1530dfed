''' <summary>
''' Builds a report table of contract-customer sales, voucher sales and payments, then prints it
''' with translated captions. Make empties the table through MRSTermBook and reads grouped rows from
''' SOperation with one UNION query. It copies each row into a single reused GRSTermBook object and
''' adds it as a new record, after looking up company, customer, price group and ticket names and,
''' when a second currency exists, converting amounts into it. Edit fills the report header, title
''' and formula slots from message group 9 and the main and second currencies in GD, then starts the
''' report file named in configuration. The two methods share only the GD currency settings and no
''' fields.
''' </summary>
Public Class GReportSTermBook
      
    '========================================================
    'Declaration des constantes locales
    '========================================================

    Private Const TABU As Short = 16 'Titre sans accent
    Private Const TABUT As Short = 17 'Titre sans accent
    Private Const TABUNB As Short = 6
    Private Const TABDEV As Short = 15 'Devise du rapport
    ''' <summary>
    ''' Message numbers passed with group 9 to MMessage.FindMessage in Edit; each value picks one
    ''' report caption, so renumbering a member changes which text appears in that slot.
    ''' </summary>
    Private Enum Label
        LTitle = 0
        LVoucher = 1
        LSaleDate = 2
        LQuantity = 3
        LUnitPrice = 4
        LAmount = 5
        LTerm = 6
        LCash = 7
        LTotalVoucher = 8
        LTotalCustomer = 9
        LGeneral = 10
        LEuroUnitPrice = 11
        LEuroAmount = 12
        LFrench = 13
        LTotal = 14
        LPriceGroup = 15
        LTermTotal = 16
        LCashTotal = 17
    End Enum
    '========================================================
    'Description des méthodes publiques
    '========================================================
    'Make
    '========================================================
    Public Function Make() As Boolean
        
        Dim SelectQuery As String
        Dim Rec As DAO.Recordset
        Dim Result As Boolean
        
        Dim RecCount As Integer
        Dim Stop_Renamed As Boolean
        
        Dim RSTermBook As GRSTermBook
        Dim Company As GData.GCompany
        Dim Convert As Double
        Dim ContractCustomer As GData.GContractCustomer
        
        Result = True
        Stop_Renamed = True
        
        RSTermBook = New GRSTermBook
        Company = New GData.GCompany
        ContractCustomer = New GData.GContractCustomer
                       
        ' Empties the report table first so every run starts from no rows. Result is overwritten
        ' by the query call below, so a failed delete does not stop the build.
        Result = MRSTermBook.DeleteAllGRSTermBook(True)
        
        '* Payment Term
        SelectQuery = " SELECT P.TicketCompanyCode,P.ContractCustomerCode,P.Voucher," & GetOperationSale & " AS OpType,"
        ' The first branch takes sale, sale-cancel, credit-sale and credit-sale-cancel operations
        ' but outputs them all with OpType set to GetOperationSale, so the loop treats them as one
        ' kind. Both dates are turned into dd/mm/yyyy text and grouped on that text, so sales of
        ' the same day at different times fall into one row.
        SelectQuery = SelectQuery & "P.TicketCode,P.TicketMinUnit,P.Usage," & GB.SQLConverter.GFormatDate(GB.DBDriverType, "P.OperationDate", "dd/mm/yyyy") & " AS OpeDate,"
        SelectQuery = SelectQuery & "P.PaymentTypeCode,P.TicketPrice,Sum(P.Quantity) As TicketQuantity,P.Deposit,"
        ' PAmount adds Amount and Difference over the group; for example rows with 10 and -1, and
        ' 20 and 0, give 29.
        SelectQuery = SelectQuery & "Sum(P.Amount+P.Difference) AS PAmount, P.PriceGroupCode," & GB.SQLConverter.GFormatDate(GB.DBDriverType, "P.StartValidityDate", "dd/mm/yyyy") & " AS StartValidityDate"
        SelectQuery = SelectQuery & " FROM SOperation AS P"
        ' Only rows with a contract customer are kept, since every output row is filed under a
        ' customer code.
        SelectQuery = SelectQuery & " WHERE (P.OperationType=" & GetOperationSale & " OR P.OperationType=" & GetOperationSaleCancel & " OR P.OperationType=" & GetOperationCreditSale & " OR P.OperationType=" & GetOperationCreditSaleCancel & ")"
        SelectQuery = SelectQuery & " AND P.ContractCustomerCode IS NOT NULL"
        SelectQuery = SelectQuery & " GROUP BY P.TicketCompanyCode,P.ContractCustomerCode,P.Voucher,"
        SelectQuery = SelectQuery & "P.TicketCode,P.TicketMinUnit,P.Usage," & GB.SQLConverter.GFormatDate(GB.DBDriverType, "P.OperationDate", "dd/mm/yyyy")
        SelectQuery = SelectQuery & ",P.TicketPrice,P.PaymentTypeCode,P.Deposit,P.PriceGroupCode," & GB.SQLConverter.GFormatDate(GB.DBDriverType, "P.StartValidityDate", "dd/mm/yyyy")
        
        ' Column names of a UNION come from the first SELECT, so its aliases (OpType, OpeDate,
        ' TicketQuantity, PAmount, StartValidityDate) are the names the loop reads; every branch
        ' must keep the same column count and order.
        SelectQuery = SelectQuery & " UNION"
        
        '* Voucher
        SelectQuery = SelectQuery & " SELECT P.TicketCompanyCode,P.ContractCustomerCode,P.Voucher," & GetOperationVoucherSale & " AS OpType,"
        ' Voucher branch: the four voucher sale and cancel codes are all reported as
        ' GetOperationVoucherSale, with the same day-text grouping as the sale branch.
        SelectQuery = SelectQuery & "P.TicketCode,P.TicketMinUnit,P.Usage," & GB.SQLConverter.GFormatDate(GB.DBDriverType, "P.OperationDate", "dd/mm/yyyy") & " AS OpeDate,"
        SelectQuery = SelectQuery & "P.PaymentTypeCode,P.TicketPrice,Sum(P.Quantity) As TicketQuantity,P.Deposit,"
        SelectQuery = SelectQuery & "Sum(P.Amount+P.Difference) AS PAmount, P.PriceGroupCode," & GB.SQLConverter.GFormatDate(GB.DBDriverType, "P.StartValidityDate", "dd/mm/yyyy") & " AS StartValidityDate"
        SelectQuery = SelectQuery & " FROM SOperation AS P"
        SelectQuery = SelectQuery & " WHERE (P.OperationType=" & GetOperationVoucherSale & " OR P.OperationType=" & GetOperationVoucherSaleCancel & " OR P.OperationType=" & GetOperationCreditVoucherSale & " OR P.OperationType=" & GetOperationCreditVoucherSaleCancel & ")"
        SelectQuery = SelectQuery & " AND P.ContractCustomerCode IS NOT NULL"
        SelectQuery = SelectQuery & " GROUP BY P.TicketCompanyCode,P.ContractCustomerCode,P.Voucher,"
        SelectQuery = SelectQuery & "P.TicketCode,P.TicketMinUnit,P.Usage," & GB.SQLConverter.GFormatDate(GB.DBDriverType, "P.OperationDate", "dd/mm/yyyy")
        SelectQuery = SelectQuery & ",P.TicketPrice,P.PaymentTypeCode,P.Deposit,P.PriceGroupCode," & GB.SQLConverter.GFormatDate(GB.DBDriverType, "P.StartValidityDate", "dd/mm/yyyy")
            
        SelectQuery = SelectQuery & " UNION"
        
        '* Tout sauf les operation de Prestation
        SelectQuery = SelectQuery & " SELECT P.TicketCompanyCode,P.ContractCustomerCode,P.Voucher,P.OperationType AS OpType,"
        ' Payment branches keep the real OperationType and the unformatted dates; the loop never
        ' parses dates for payment rows, so no day text is needed here.
        SelectQuery = SelectQuery & "P.TicketCode,P.TicketMinUnit,P.Usage,P.OperationDate AS OpeDate,"
        SelectQuery = SelectQuery & "P.PaymentTypeCode,P.TicketPrice,Sum(P.Quantity) As TicketQuantity,P.Deposit,"
        SelectQuery = SelectQuery & "Sum(P.Amount+P.Difference) AS PAmount, P.PriceGroupCode, P.StartValidityDate"
        SelectQuery = SelectQuery & " FROM SOperation AS P"
        SelectQuery = SelectQuery & " WHERE (P.OperationType=" & GetOperationCheckPayment & " OR P.OperationType=" & GetOperationBankCardPayment & ")"
        ' VBtoSQLEgal yields the comparison with the configured term payment code, and the next
        ' branch uses VBtoSQLDiff for the opposite test, so check and bank-card payments come out
        ' split into term and non-term rows.
        SelectQuery = SelectQuery & " AND P.ContractCustomerCode IS NOT NULL AND P.PaymentTypeCode " & GD.GDConfig.TermPayment_Code.VBtoSQLEgal
        SelectQuery = SelectQuery & " GROUP BY P.TicketCompanyCode,P.ContractCustomerCode,P.Voucher,"
        SelectQuery = SelectQuery & "P.OperationType,P.TicketCode,P.TicketMinUnit,P.Usage,P.OperationDate,"
        SelectQuery = SelectQuery & "P.TicketPrice,P.PaymentTypeCode, P.Deposit, P.PriceGroupCode, P.StartValidityDate"
        
        '* Tout sauf les operation de Prestation
        SelectQuery = SelectQuery & " UNION"
        SelectQuery = SelectQuery & " SELECT P.TicketCompanyCode,P.ContractCustomerCode,P.Voucher,P.OperationType AS OpType,"
        SelectQuery = SelectQuery & "P.TicketCode,P.TicketMinUnit,P.Usage,P.OperationDate AS OpeDate,"
        SelectQuery = SelectQuery & "P.PaymentTypeCode,P.TicketPrice,Sum(P.Quantity) As TicketQuantity,P.Deposit,"
        SelectQuery = SelectQuery & "Sum(P.Amount+P.Difference) AS PAmount, P.PriceGroupCode, P.StartValidityDate"
        SelectQuery = SelectQuery & " FROM SOperation AS P"
        SelectQuery = SelectQuery & " WHERE (P.OperationType=" & GetOperationCheckPayment & " OR P.OperationType=" & GetOperationBankCardPayment & ")"
        SelectQuery = SelectQuery & " AND P.ContractCustomerCode IS NOT NULL AND P.PaymentTypeCode " & GD.GDConfig.TermPayment_Code.VBtoSQLDiff
        SelectQuery = SelectQuery & " GROUP BY P.TicketCompanyCode,P.ContractCustomerCode,P.Voucher,"
        SelectQuery = SelectQuery & "P.OperationType,P.TicketCode,P.TicketMinUnit,P.Usage,P.OperationDate,"
        SelectQuery = SelectQuery & "P.TicketPrice,P.PaymentTypeCode, P.Deposit, P.PriceGroupCode, P.StartValidityDate"
        
        ' ExecuteQueryWithResult fills Rec and RecCount; when it returns False no row is processed
        ' and Make still closes Rec and returns True.
        Result = GSL.ExecuteQueryWithResult(SelectQuery, Rec, RecCount)
        If Result Then
            If RecCount <> 0 Then
                ' Stop_Renamed is what Make returns: it stays True when the query fails or returns
                ' no rows and becomes False once rows are processed. Failures of lookups or AddNew
                ' inside the loop do not change it.
                Stop_Renamed = False
                ' The same RSTermBook object is reused for every row, so the branches below clear
                ' or zero the ticket, date and amount fields they do not fill.
                While Not Rec.EOF
                    'Copie des données du recordset dans l'objet GRSTermBook
                    RSTermBook.CompanyCode.SQLToVB(Rec.Fields("TicketCompanyCode").Value)
                    ' The company name is copied only when FindCompany succeeds; the customer
                    ' lookup below follows the same pattern with the company and customer codes.
                    Result = GD.FindCompany(RSTermBook.CompanyCode, Company)
                    If Result Then
                        RSTermBook.CompanyName.SQLToVB(Company.Name)
                    End If
                    RSTermBook.ContractCustomerCode.SQLToVB(Rec.Fields("ContractCustomerCode").Value)
                    Result = GD.FindContractCustomer(RSTermBook.CompanyCode, RSTermBook.ContractCustomerCode, ContractCustomer)
                    If Result Then
                        RSTermBook.ContractCustomerName.SQLToVB(ContractCustomer.Name)
                    End If
                    RSTermBook.Voucher.SQLToVB(Rec.Fields("Voucher"))
                    RSTermBook.PriceGroupCode.SQLToVB(Rec.Fields("PriceGroupCode"))
                    
                    ' The label is cleared before the lookup, so a row whose price group is not
                    ' found prints an empty label.
                    RSTermBook.PriceGroupLabel.Value = ""
                    Dim tmpPriceGroup As GData.GPriceGroup
                    Dim Res As Boolean
                    tmpPriceGroup = New GData.GPriceGroup
                    ' FindPriceGroup is called only when both the company code and the price group
                    ' code are set.
                    If (RSTermBook.CompanyCode IsNot Nothing) AndAlso (RSTermBook.PriceGroupCode IsNot Nothing) Then
                        Res = GD.FindPriceGroup(RSTermBook.CompanyCode, RSTermBook.PriceGroupCode, tmpPriceGroup)
                        If Res Then
                            RSTermBook.PriceGroupLabel.Value = tmpPriceGroup.Label.Value
                        End If
                    End If
                    
                    ' Payment rows are recognized by their real operation type, which the payment
                    ' branches of the query keep.
                    If Rec.Fields("OpType").Value = GetOperationCheckPayment Or Rec.Fields("OpType").Value = GetOperationBankCardPayment Then
                        
                        RSTermBook.OperationType = GDeclaration.EOperationType.EOTPayment
                        ' Payments have no ticket, label, dates or deposit, so these are cleared
                        ' for each payment row.
                        RSTermBook.Ticket.Value = ""
                        RSTermBook.TicketLabel.Value = ""
                        RSTermBook.SaleDate.SetDateNull()
                        RSTermBook.StartValidityDate.SetDateNull()
                        RSTermBook.Deposit.Value = False
                    Else
                        ' The printed ticket joins the trimmed code and usage; for example code
                        ' "AB " and usage "2" give "AB2".
                        RSTermBook.Ticket.Value = Trim(Rec.Fields("TicketCode").Value) & Trim(Rec.Fields("Usage").Value)
                        ' OpeDate is the day text built in the query, so the time of day is
                        ' dropped here. The day texts are dd/mm/yyyy whatever this machine's date format.
                        RSTermBook.SaleDate.Value = Date.ParseExact(Rec.Fields("OpeDate").Value, "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
                        ' A null start date stays null; otherwise the dd/mm/yyyy text is parsed
                        ' like OpeDate.
                        RSTermBook.StartValidityDate.SQLToVB(If(IsDBNull(Rec.Fields("StartValidityDate").Value), DBNull.Value, Date.ParseExact(Rec.Fields("StartValidityDate").Value, "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)))
                        RSTermBook.Deposit.SQLToVB(Rec.Fields("Deposit").Value)
                        RSTermBook.TicketLabel.Value = ""
                    
                        Dim tmpCode As GBasic.GBString
                        Dim tmpMinUnit As Short
                        Dim tmpUsage As Short
                        
                        tmpCode = New GBasic.GBString
                        tmpCode.Value = Trim(Rec.Fields("TicketCode").Value)
                        ' CShort raises an error if the trimmed text is not a whole number within
                        ' the Short range.
                        tmpMinUnit = CShort(Trim(Rec.Fields("TicketMinUnit").Value))
                        tmpUsage = CShort(Trim(Rec.Fields("Usage").Value))
                    
                        Dim tmpTicket As GData.GTicket
                        tmpTicket = New GData.GTicket
                        
                        ' The ticket is looked up only with a company code, a non-empty code and a
                        ' non-zero minimum unit; otherwise TicketLabel stays empty.
                        If (RSTermBook.CompanyCode IsNot Nothing) AndAlso tmpCode.Value.Length > 0 AndAlso tmpMinUnit <> 0 Then
                            Res = GD.FindTicket(RSTermBook.CompanyCode, tmpCode, tmpMinUnit, tmpTicket)
                            If Res Then
                                RSTermBook.TicketLabel.Value = tmpTicket.Label.Value
                            End If
                        End If
                        ' Because the query maps every sale kind to GetOperationSale and every
                        ' voucher kind to GetOperationVoucherSale, those two values decide the
                        ' type here; the other codes are also accepted.
                        If Rec.Fields("OpType").Value = GetOperationSale Or Rec.Fields("OpType").Value = GetOperationSaleCancel Or Rec.Fields("OpType").Value = GetOperationCreditSale _
                                Or Rec.Fields("OpType").Value = GetOperationCreditSaleCancel Then
                            RSTermBook.OperationType = GDeclaration.EOperationType.EOTSale
                        ElseIf Rec.Fields("OpType").Value = GetOperationVoucherSale Or Rec.Fields("OpType").Value = GetOperationVoucherSaleCancel Or Rec.Fields("OpType").Value = GetOperationCreditVoucherSale _
                                Or Rec.Fields("OpType").Value = GetOperationCreditVoucherSaleCancel Then
                            RSTermBook.OperationType = GDeclaration.EOperationType.EOTVoucher
                        End If
                    End If
                    
                    ' For payment rows UnitPrice takes the grouped TicketPrice as it stands.
                    RSTermBook.UnitPrice.Value = CDbl(Rec.Fields("TicketPrice").Value)
                    
                    If RSTermBook.OperationType = GDeclaration.EOperationType.EOTPayment Then
                        
                        Dim tmpPayment As GBasic.GBString
                        
                        tmpPayment = New GBasic.GBString
                        tmpPayment.SQLToVB(Rec.Fields("PaymentTypeCode").Value)
                        
                        ' A payment goes wholly to TermAmount when its payment type text equals
                        ' the configured term code, otherwise wholly to CashAmount; for example
                        ' PAmount 120 with the term code gives TermAmount 120 and CashAmount 0.
                        If tmpPayment.Value = GD.GDConfig.TermPayment_Code.Value Then
                            RSTermBook.TermAmount.Value = CDbl(Rec.Fields("PAmount").Value)
                            RSTermBook.CashAmount.Value = 0#
                        Else
                            RSTermBook.CashAmount.Value = CDbl(Rec.Fields("PAmount").Value)
                            RSTermBook.TermAmount.Value = 0#
                        End If
                        
                        RSTermBook.Amount.Value = 0#
                        RSTermBook.OrderAmount.Value = 0#
                        RSTermBook.Quantity = 0
                        RSTermBook.OrderQuantity = 0
                    Else
                        ' Sales fill Amount and Quantity, and vouchers fill OrderAmount and
                        ' OrderQuantity; each branch zeroes the other pair so one row never shows
                        ' in two columns.
                        If RSTermBook.OperationType = GDeclaration.EOperationType.EOTSale Then
                            RSTermBook.TermAmount.Value = 0#
                            RSTermBook.CashAmount.Value = 0#
                            RSTermBook.Amount.Value = CDbl(Rec.Fields("PAmount").Value)
                            RSTermBook.OrderAmount.Value = 0#
                            RSTermBook.Quantity = CInt(Rec.Fields("TicketQuantity").Value)
                            RSTermBook.OrderQuantity = 0
                        Else
                            RSTermBook.TermAmount.Value = 0#
                            RSTermBook.CashAmount.Value = 0#
                            RSTermBook.OrderAmount.Value = CDbl(Rec.Fields("PAmount").Value)
                            RSTermBook.Amount.Value = 0#
                            RSTermBook.OrderQuantity = CInt(Rec.Fields("TicketQuantity").Value)
                            RSTermBook.Quantity = 0
                        End If
                    End If
                
                    ' Second-currency values are computed only when a second currency is
                    ' configured. Each non-zero value is converted from the main currency, and
                    ' zero is set directly to 0 without calling Convert.
                    If GD.SecondCurrency IsNot Nothing Then
                        If RSTermBook.UnitPrice.Value <> 0 Then
                            Result = GD.MainCurrency.Convert(RSTermBook.UnitPrice.Value, GD.SecondCurrency, Convert)
                            If Result Then RSTermBook.EuroUnitPrice.Value = Convert
                        Else
                            RSTermBook.EuroUnitPrice.Value = 0#
                        End If
                        If RSTermBook.TermAmount.Value <> 0 Then
                            Result = GD.MainCurrency.Convert(RSTermBook.TermAmount.Value, GD.SecondCurrency, Convert)
                            If Result Then RSTermBook.EuroTermAmount.Value = Convert
                        Else
                            RSTermBook.EuroTermAmount.Value = 0#
                        End If
                        If RSTermBook.CashAmount.Value <> 0 Then
                            Result = GD.MainCurrency.Convert(RSTermBook.CashAmount.Value, GD.SecondCurrency, Convert)
                            If Result Then RSTermBook.EuroCashAmount.Value = Convert
                        Else
                            RSTermBook.EuroCashAmount.Value = 0#
                        End If
                        If RSTermBook.Amount.Value <> 0 Then
                            Result = GD.MainCurrency.Convert(RSTermBook.Amount.Value, GD.SecondCurrency, Convert)
                            If Result Then RSTermBook.euroAmount.Value = Convert
                        Else
                            RSTermBook.euroAmount.Value = 0#
                        End If
                        If RSTermBook.OrderAmount.Value <> 0 Then
                            Result = GD.MainCurrency.Convert(RSTermBook.OrderAmount.Value, GD.SecondCurrency, Convert)
                            If Result Then RSTermBook.EuroOrderAmount.Value = Convert
                        Else
                            RSTermBook.EuroOrderAmount.Value = 0#
                        End If
                    End If
                    ' The loop moves to the next row once the add has been tried.
                    Result = RSTermBook.AddNew(True)
                    Rec.MoveNext()
                    
                End While
            End If
        End If
       
        ' Rec is closed on every path, including a failed or empty query.
        GBasic.GMDBDAO.SafeCloseResult(Rec)
        Make = Stop_Renamed
        
    End Function
    
    '========================================================
    'Edit
    '========================================================
    '* Procedure Public
    Public Sub Edit(ByVal destination As Short, ByVal windowTitle As String)

        Dim NomRPT As String
        Dim Result As Boolean
        Dim SaleCurrencyRate As GBasic.GBDouble
        Dim tmpStr As String

        SaleCurrencyRate = New GBasic.GBDouble
        Result = True
        NomRPT = ""
        With GRI.RSHeader
            ' The shared report header is prepared before the caption formulas are set.
            .Edit(Nothing)

            ' Each caption is fetched from message group 9 with a Label value and wrapped in
            ' single quotes as a text formula; the slot number ties it to the formula name the
            ' report expects.
            GRI.CR.ReportTitle = MMessage.FindMessage(9, Label.LTitle)
            GRI.CR.WindowTitle = windowTitle
            GRI.CR.FFormulas(10) = "FGH3Voucher='" & MMessage.FindMessage(9, Label.LVoucher) & "'"
            GRI.CR.FFormulas(11) = "FGH3SaleDate='" & MMessage.FindMessage(9, Label.LSaleDate) & "'"
            GRI.CR.FFormulas(12) = "FGH3Quantity='" & MMessage.FindMessage(9, Label.LQuantity) & "'"
            
            GRI.CR.FFormulas(13) = "FGH3UnitPrice='" & MMessage.FindMessage(9, Label.LUnitPrice) & "'"
            GRI.CR.FFormulas(14) = "FGH3Amount='" & MMessage.FindMessage(9, Label.LAmount) & "'"
            GRI.CR.FFormulas(15) = "FGF3Term='" & MMessage.FindMessage(9, Label.LTerm) & "'"
            GRI.CR.FFormulas(16) = "FGF3Cash='" & MMessage.FindMessage(9, Label.LCash) & "'"
            GRI.CR.FFormulas(17) = "FGF3TotalVoucher='" & MMessage.FindMessage(9, Label.LTotalVoucher) & "'"
            GRI.CR.FFormulas(18) = "FGF3Total='" & MMessage.FindMessage(9, Label.LTotal) & "'"
            GRI.CR.FFormulas(19) = "FGF2TotalCustomer='" & MMessage.FindMessage(9, Label.LTotalCustomer) & "'"
            GRI.CR.FFormulas(20) = "FRFGeneral='" & MMessage.FindMessage(9, Label.LGeneral) & "'"

            ' The currency code gets a space on the side facing the amount when WithBlank is set;
            ' for example "EUR" shown before the number becomes "EUR ", and shown after it becomes
            ' " EUR".
            tmpStr = GD.MainCurrency.CodeAlpha.VBtoCR
            If GD.MainCurrency.WithBlank.Value = True Then
                If GD.MainCurrency.SymbolFirst.Value = True Then
                    tmpStr = tmpStr & " "
                Else
                    tmpStr = " " & tmpStr
                End If
            End If
            GRI.CR.FFormulas(21) = "FCodeAlpha='" & tmpStr & "'"

            ' The main currency display format is passed as text for the report to apply to
            ' amounts.
            GRI.CR.FFormulas(23) = "FFormat='" & GD.MainCurrency.CFormat.Value & "'"
            GRI.CR.FFormulas(24) = "FGH3PriceGroup='" & MMessage.FindMessage(9, Label.LPriceGroup) & "'"
            If GD.SecondCurrency IsNot Nothing Then
                ' The three second-currency formulas are set only when a second currency exists
                ' and its rate from the main currency is found.
                Result = GD.MainCurrency.FindConvertRateIn(GD.SecondCurrency, SaleCurrencyRate)
                If Result Then
                    GRI.CR.FFormulas(25) = "FSecondCodeAlpha=' " & GD.SecondCurrency.CodeAlpha.Value & "'"
                    GRI.CR.FFormulas(26) = "FSecondFormat='" & GD.SecondCurrency.CFormat.Value & "'"
                    ' The rate is rounded to 8 decimals before being sent; for example 0.152449017
                    ' becomes 0.15244902.
                    GRI.CR.FFormulas(27) = "FSecondRate='" & GB.RoundDouble(SaleCurrencyRate.Value, 8) & "'"
                End If
            End If

            GRI.CR.FFormulas(28) = "FGF1TermTotal='" & MMessage.FindMessage(9, Label.LTermTotal) & "'"
            GRI.CR.FFormulas(29) = "FGF1CashTotal='" & MMessage.FindMessage(9, Label.LCashTotal) & "'"
            ' Tells the report on which side of the amount to place the currency code, matching
            ' the padding chosen above.
            GRI.CR.FFormulas(30) = "FSymbolPlace='" & IIf(GD.MainCurrency.SymbolFirst.Value = True, "Before", "After") & "'"
            
            ' The report file name is read from section ReportSTermBook, key ReportEuro; if the
            ' read fails, Edit returns before setting the file, destination or action, so no
            ' report is produced.
            Result = Config.ReadString("ReportSTermBook", "ReportEuro", "", NomRPT, False)
            If Not Result Then Exit Sub
            ' The file name is taken relative to the GB.G7Path folder.
            GRI.CR.ReportFileName = GB.G7Path & "\" & NomRPT
            GRI.CR.Destination = destination
            GRI.InitCR()
            ' Setting Action to 1 comes last, after InitCR, so the file name, destination and all
            ' formulas are in place when the report is started.
            GRI.CR.Action = 1
        End With
    End Sub
    
End Class
