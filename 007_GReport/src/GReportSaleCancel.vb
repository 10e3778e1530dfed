''' <summary>
''' Builds the sale-and-cancellation report in three steps: Make fills the GRSaleCancel work table
''' from the database, then Header and Edit set the report engine's formulas and point it at the
''' report file. Make empties the work table and, when a calendar is given, turns it into a period
''' SQL fragment. It then queries every sale operation linked to a SaleCancel record and writes one
''' work row for each sale or cancel line that passes the label, period and ticket filters. Header
''' starts with a reset of GRI.CR and writes formula slots 0 to 3 plus the filter lines; Edit writes
''' from slot 4 onward. Passing CalendarCode as Nothing makes every member use the DateDeb to
''' DateEnd range instead of calendar periods.
''' </summary>
Public Class GReportSaleCancel
    
    ''' <summary>
    ''' Width passed to GB.Tabul for the begin-date caption and for every filter caption in Header.
    ''' </summary>
    Const TABU As Short = 18
    ''' <summary>
    ''' Narrower width used only for the end-date caption.
    ''' </summary>
    Const TABUP As Short = 8
    
    Private Enum Label
        LTitle
        ELHUser
        ELHCashDesk
        ELHCashDeskModel
        ELHTicket
        ELHAccGrp
        ELHtype
        ELHPG
        ELHCC
        ELBeginDate
        ELEndDate
        ELHCompany
        ECalendar
        ELTicket
        ELLabel
        ELOpeDate
        ELCancelCashState
        ELCashState
        ELContractCustomer
        EYLabelGraph
        ELPriceGroup
        ELUnitPrice
        ELHUnit
        ELHProductType
        ELHCustomerType
        ELHValidity
    End Enum
    
    ''' <summary>
    ''' The work table is emptied before anything else, so a failure part-way leaves it holding only
    ''' the rows added so far. StatusBar is written at the start and then every 50 added rows.
    ''' </summary>
    Public Function Make(ByRef Company As GBasic.GBString,  ByRef Users As GCollectionGCriteria,  ByRef CDMs As GCollectionGCriteria, ByRef CDs As GCollectionGCriteria, ByRef Tickets As GCollectionGCriteria, ByRef Units As GCollectionGCriteria, ByRef ProductTypes As GCollectionGCriteria, ByRef CustomerTypes As GCollectionGCriteria, ByRef Validities As GCollectionGCriteria, ByRef Types As GCollectionGCriteria, ByRef DateDeb As GBasic.GBDate, ByRef DateEnd As GBasic.GBDate, ByRef CalendarCode As GBasic.GBString, ByVal StatusBar As GUI.GStatusBar) As Boolean
        Dim RS As GBasic.GMDBResultSet = Nothing
        Dim GR As GRSaleCancel = New GRSaleCancel
        Dim Sql As String
        Dim FirstSet As Boolean
        
        Dim TF As New GBasic.GBString
        Dim Label As New GBasic.GBString
        Dim LBT As New GBasic.GCollectionGBString
        
        Dim DMPeriod As New GBasic.GBDate
        Dim Period As New GData.GPeriod
        Dim FCPeriod As String = String.Empty
        Dim P As Boolean
        
        Dim Operation As GSale.GDeclaration.EOperation
        Dim RecX As Integer
        
        Dim CancelCashState As String
        
        Dim VOuchers As New GBasic.GBBoolean
        
        ' VOuchers stays False and is used only to render the False literal for the voucher and
        ' negative tests in the WHERE clause.
        VOuchers.Value = False
        'False = With Out vouchers
        
        Make = True
        FirstSet = True
        
        P = True
        
        StatusBar.State(1, MMessage.FindMessage(0, 0) & "...")
        
        ' Any failure from here down to the query ends the function at once with Make False.
        Make = MRSaleCancel.DeleteAllGRSaleCancel(True)
        If Not Make Then
            Exit Function
        End If
        
        If Not CalendarCode Is Nothing Then
            ' FCPeriod receives the SQL condition that replaces the DateDeb/DateEnd range at the
            ' WHERE clause below.
            Make = MakeTMPPeriods(Company, CalendarCode, FCPeriod)
            If Not Make Then
                Exit Function
            End If
        End If
        
        Sql = "SELECT S.TicketCompanyCode, S.TicketCode, S.TicketMinUnit, S.TicketUsage, SC.NumTicket"
        Sql = Sql & ", S.OperationType, S.OperationDate, S.CashDeskCode"
        ' The desk model and user of the sale itself are selected only when control ticket numbers
        ' are off; the same condition guards them in GROUP BY and where they are read in the loop,
        ' so all three places must change together.
        If GD.GDConfig.UseControlTicketNumber.Value = False Then
            Sql = Sql & ", S.CashDeskModelCode, S.UserCode"
        End If
        Sql = Sql & ", S.TicketQuantity, CS.CashDeskCode AS OpCashDeskCode, CS.CashDeskModelCode AS OpCashDeskModelCode"
        Sql = Sql & ", CS.UserCode AS OpUserCode, CS.PositionNumber as OpPositionNumber, S.ContractCustomerCode, S.PriceGroupCode, S.TicketPrice"
        If Not CalendarCode Is Nothing Then
            ' The accounting date is selected as text in DATEFORM and grouped by the same
            ' expression; the loop reads it back into DMPeriod to look up the row's period.
            Sql = Sql & ", Format(CS.AccountingDate,'" & DATEFORM & "') AS AccountingDate"
        End If

        Sql = Sql & " FROM SaleOperation AS S, CashState AS CS, SaleCancel AS SC"
        Sql = Sql & " WHERE CS.CompanyCode=S.CompanyCode"
        Sql = Sql & " AND CS.InternalRef=S.CashState_InternalRef "
        ' Both IsVoucher and IsNegative are compared to False as rendered by VBtoSQL for
        ' GA.BaseType, so voucher and negative operations never reach the report.
        Sql = Sql & " AND IsVoucher=" & VOuchers.VBtoSQL(GA.BaseType)
        Sql = Sql & " AND IsNegative=" & VOuchers.VBtoSQL(GA.BaseType)
        ' Without a calendar the range is inclusive on both ends of the cash state's accounting
        ' date, not of the operation date.
        If CalendarCode Is Nothing Then
            Sql = Sql & " AND CS.AccountingDate >= " & DateDeb.DateTimeVBtoSQL(GA.BaseType)
            Sql = Sql & " AND CS.AccountingDate <= " & DateEnd.DateTimeVBtoSQL(GA.BaseType)
        Else
            Sql = Sql & FCPeriod
        End If

        ' A sale operation joins a SaleCancel record either as its cancelling operation
        ' (CCashState/CancelInternalRef) or as its original sale (SCashState/SaleInternalRef), so
        ' both sides of each pair come back and share SC.NumTicket.
        Sql = Sql & " AND ((S.CashState_InternalRef=SC.CCashState_InternalRef"
        Sql = Sql & " AND S.InternalRef=SC.CancelInternalRef)"
        Sql = Sql & " OR (S.CashState_InternalRef=SC.SCashState_InternalRef"
        Sql = Sql & " AND S.InternalRef=SC.SaleInternalRef))"
        
        ' Each criterion collection adds its own restriction on the cash state's user, desk and
        ' desk model columns; tickets use MakeTicketLimit instead of a column name.
        Sql = Sql & MakeLimit(Users, "CS.UserCode")
        Sql = Sql & MakeLimit(CDs, "CS.CashDeskCode")
        Sql = Sql & MakeLimit(CDMs, "CS.CashDeskModelCode")
        Sql = Sql & MakeTicketLimit(Tickets)
        
        Sql = Sql & " GROUP BY S.TicketCompanyCode, S.TicketCode, S.TicketMinUnit"
        Sql = Sql & ", S.TicketUsage, SC.NumTicket, S.OperationType, S.OperationDate"
        Sql = Sql & ", S.CashDeskCode"
        If GD.GDConfig.UseControlTicketNumber.Value = False Then
            Sql = Sql & ", S.CashDeskModelCode, S.UserCode"
        End If
        Sql = Sql & ", S.TicketQuantity, CS.CashDeskCode, CS.CashDeskModelCode, CS.UserCode, CS.PositionNumber"
        Sql = Sql & ", S.ContractCustomerCode, S.PriceGroupCode, S.TicketPrice"
        If Not CalendarCode Is Nothing Then
            Sql = Sql & ", Format(CS.AccountingDate,'" & DATEFORM & "')"
        End If
       
        ' Ticket code and usage are sorted descending, and NumTicket keeps the sale and cancel of
        ' one pair next to each other within them.
        Sql = Sql & " ORDER BY S.TicketCode DESC,S.TicketUsage DESC,SC.NumTicket"
        
        ' RS is usable only when this returns True; on failure the function exits with Make False.
        Make = GA.ExecuteQueryWithResultNoNbr(Sql, RS)
        If Not Make Then
            Exit Function
        End If

        'LBT contain all cash state's label for all cash people (user cash desks and tickets)
        'which have earned money for all operations between DateDeb and DateEnd
        Make = MakeTS(Company, Nothing, Nothing, Types, Tickets, LBT)
        
        'and it is in this collection that we are going to pick up the good label for our report
        
        Dim ProductTypesCode As New List(Of String)
        Dim ProductTypesName As New List(Of String)
        ' Each criterion is split into parallel code and name lists, which ValidateValueInFilter
        ' checks ticket attributes against in the loop.
        GetCodesInCriterion(ProductTypes, ProductTypesCode, ProductTypesName)

        Dim CustomerTypesCode As New List(Of String)
        Dim CustomerTypesName As New List(Of String)
        GetCodesInCriterion(CustomerTypes, CustomerTypesCode, CustomerTypesName)

        Dim UnitsCode As New List(Of String)
        Dim UnitsName As New List(Of String)
        GetCodesInCriterion(Units, UnitsCode, UnitsName)

        Dim ValiditiesCode As New List(Of String)
        Dim ValiditiesName As New List(Of String)
        GetCodesInCriterion(Validities, ValiditiesCode, ValiditiesName)

        ' A failed MakeTS skips the whole loop, and the function then returns False.
        If Make Then
            If Not RS.EOF Then
            
                ' FirstSet turns False as soon as the query returns at least one row, whatever the
                ' loop does next.
                FirstSet = False
                
                ' The loop ends on the last row or on the first failed AddNew, because Make False
                ' also stops MoveNext below.
                Do While Not (RS.EOF Or Not Make)
                    ' The lookup key is the trimmed company code, ticket code and minimum unit run
                    ' together. For example, company A, ticket T1 and minimum unit 2 give AT12.
                    ' GR.Label is overwritten for every row.
                    GR.Label = LBT.FindItem(TrimObj(RS.rdoColumns("TicketCompanyCode").Value) & _
                                            TrimObj(RS.rdoColumns("TicketCode").Value) & _
                                            TrimObj(RS.rdoColumns("TicketMinUnit").Value))
                    
                    ' will check if ticketquantity <> 0
                    If (Not GR.Label Is Nothing AndAlso GR.Label.Value <> vbNullString) And CDbl(RS.rdoColumns("TicketQuantity").Value) Then
                                
                        ' With a calendar, P tells whether the row's accounting date falls in a
                        ' period and fills Period. Without one, P keeps its initial True for every
                        ' row.
                        If Not CalendarCode Is Nothing Then
                            
                            DMPeriod.Value = RS.rdoColumns("AccountingDate").Value
                            P = FindSalePeriod(DMPeriod, Period)
                            
                        End If
                        
                        If P Then
                            
                            ' The ticket is loaded again for every row, from the same three
                            ' columns that built the label key.
                            Dim Ticket As GData.GTicket = GData.GDataProxy.GetTicket(New GBasic.GBString(CStr(TrimObj(RS.rdoColumns("TicketCompanyCode").Value))), _
                                                                                     New GBasic.GBString(CStr(TrimObj(RS.rdoColumns("TicketCode").Value))), _
                                                                                     CShort(TrimObj(RS.rdoColumns("TicketMinUnit").Value)))
                            Dim TicketUsage As Integer = CInt(Trim(CStr(RS.rdoColumns("TicketUsage").Value)))
                            
                            ' The four filters run in order and stop at the first one that rejects
                            ' the row.
                            Dim FitlerOK As Boolean = True

                            If FitlerOK Then FitlerOK = ValidateValueInFilter(Ticket.ProductType_Code.Value.ToUpper(), ProductTypesCode, ProductTypesName)
                            If FitlerOK Then FitlerOK = ValidateValueInFilter(Ticket.CustomerType_Code.Value.ToUpper(), CustomerTypesCode, CustomerTypesName)
                            If FitlerOK Then FitlerOK = ValidateValueInFilter(Ticket.Unit_Code.Value.ToUpper(), UnitsCode, UnitsName)
                            ' The validity key is the upper-case unit code followed by the usage
                            ' without padding. For example, unit DAY with usage 3 gives DAY3.
                            If FitlerOK Then FitlerOK = ValidateValueInFilter(Ticket.Unit_Code.Value.ToUpper() & TicketUsage.ToString(), ValiditiesCode, ValiditiesName)

                            If FitlerOK Then
                            
                                'The period of a SaleCancel is calculated on its accounting date,
                                
                                GR.PeriodStartDate.Value = Period.StartDate.Value
                                GR.PeriodEndDate.Value = Period.EndDate.Value
                                GR.PeriodLabel.Value = Period.PeriodType_Code.Value
                                GR.CompanyCode.SQLToVB(RS.rdoColumns("TicketCompanyCode").Value)
                                ' The displayed ticket is the code followed by the usage padded to
                                ' two digits. For example, T1 with usage 3 gives T103, unlike the
                                ' unpadded validity key above.
                                GR.Ticket.Value = Ticket.Code.Value & TicketUsage.ToString("00")
                                ' Rows with zero quantity were already skipped, so a positive
                                ' quantity marks a sale and a negative one, such as -1, marks a
                                ' cancellation.
                                If CInt(RS.rdoColumns("TicketQuantity").Value) > 0 Then
                                    GR.SCType = GDeclaration.ESaleCancelType.ESCTSale
                                Else
                                    GR.SCType = GDeclaration.ESaleCancelType.ESCTCancel
                                End If
                                GR.NumTicket = RS.rdoColumns("NumTicket").Value
                                GR.OperationDate.Value = RS.rdoColumns("OperationDate").Value
                                
                                'We don't want the Operation Label but the Cash Label
                                'In fact, the GR.Label.Value will be not readed in this context
                                'It's the GR.CashState.Value that will be readed to know we had for a label
                                'La GR.Label.Value contiendra bien le Libellé d'opération, mais en fait on s'en sert absolument
                                'lors de l'impression, on utilise GR.CashState.Value qui va nous permettre de savoir ce qu'on a
                                'gagné en fait par rapport à ce certain opérateur et ce certain guichet
                                
                                Operation = CType(CShort(TrimObj(RS.rdoColumns("OperationType").Value)), GSale.GDeclaration.EOperation)
                                
                                ' The cash-state key is built from the cash session's desk, model,
                                ' user and position. For example, company C, desk D1, model M2,
                                ' user U3 and position 1 give C-D1-M2-U3-1.
                                GR.CashState.Value = GR.CompanyCode.Value & "-" & _
                                                     TrimObj(RS.rdoColumns("OpCashDeskCode").Value) & "-" & _
                                                     TrimObj(RS.rdoColumns("OpCashDeskModelCode").Value) & "-" & _
                                                     TrimObj(RS.rdoColumns("OpUserCode").Value) & "-" & _
                                                     TrimObj(RS.rdoColumns("OpPositionNumber").Value)
                        
                                ' For a sale or compensation, the requesting desk is the one
                                ' stored on the operation; for every other operation type it is
                                ' the desk of the cash session. With control ticket numbers on,
                                ' only the desk code is kept, because the model and user columns
                                ' were not selected.
                                If Operation = GSale.GDeclaration.EOperation.ESale Or Operation = GSale.GDeclaration.EOperation.ECompensation Then
                                'in this case, the guichet de demande de la billetterie est le guichet d'origine de la vente
                                    CancelCashState = GetStringValue(RS.rdoColumns("CashDeskCode").Value)
                                    If GD.GDConfig.UseControlTicketNumber.Value = False Then
                                        CancelCashState = CancelCashState & "-" & GetStringValue(RS.rdoColumns("CashDeskModelCode").Value) & "-" & GetStringValue(RS.rdoColumns("UserCode").Value)
                                    End If
                                Else
                                'in this case, the guichet de demande de la billetterie est le guichet de retour 
                                    CancelCashState = GetStringValue(RS.rdoColumns("OpCashDeskCode").Value)
                                    If GD.GDConfig.UseControlTicketNumber.Value = False Then
                                        CancelCashState = CancelCashState & "-" & GetStringValue(RS.rdoColumns("OpCashDeskModelCode").Value) & "-" & GetStringValue(RS.rdoColumns("OpUserCode").Value)
                                    End If
                                End If
                                GR.CancelCashState.Value = CancelCashState

                                GR.PriceGroupCode.SQLToVB(RS.rdoColumns("PriceGroupCode").Value)
                                GR.UnitPrice.SQLToVB(RS.rdoColumns("TicketPrice").Value)
                                GR.ContractCustomerCode.SQLToVB(RS.rdoColumns("ContractCustomerCode").Value)
                                
                                ' A failed AddNew sets Make False, which ends the loop without
                                ' moving to the next row.
                                Make = GR.AddNew(True)

                                If Make Then
                                    RecX = RecX + 1
                                    ' The status bar is refreshed only at multiples of 50 added
                                    ' rows, such as 50 and 100, not on every row.
                                    If RecX Mod 50 = 0 Then
                                        StatusBar.State(1, MMessage.FindMessage(0, 1) & " (" & CStr(RecX) & ")")
                                    End If
                                End If
                            
                            End If
                        
                        End If
                            
                    End If
    
                    If Make Then
                        RS.MoveNext()
                    End If
                
                Loop
            End If
            
        End If
        
        ' Returns True only when no row came back from the query and every step succeeded; once
        ' any row exists it returns False, even if every row is then filtered out. A failed empty,
        ' period build or query returns False through Exit Function.
        Return FirstSet And Make
        
    End Function

    ''' <summary>
    ''' Turns a database null into an empty string and otherwise returns the trimmed text, so
    ''' missing desk, model or user values still join into CancelCashState without error.
    ''' </summary>
    Private Function GetStringValue(ByVal FieldValue As Object) As String
        If IsDBNull(FieldValue) Then
            Return String.Empty
        Else
            Return Trim(CStr(FieldValue))
        End If
    End Function

    Public Sub Edit(ByVal destination As Short, ByRef RTitle As GBasic.GBString, ByRef CalendarCode As GBasic.GBString)
        Dim Title As String = String.Empty
        Dim Path As Short
        Dim Res As Boolean = True

        GRI.CR.ReportTitle = MMessage.FindMessage(32, 0)
        GRI.CR.WindowTitle = GRI.CR.ReportTitle

        ' Slots 0 to 3 are written by Header, so Edit's formulas start at slot 4 and run to slot
        ' 14.
        Path = 4
        
        ' Each column caption comes from message group 32, passed through GB.VBtoCR and wrapped in
        ' single quotes as a string formula.
        GRI.CR.FFormulas(Path) = "FGH1Ticket='" & GB.VBtoCR(MMessage.FindMessage(32, 13)) & "'"
        GRI.CR.FFormulas(Path + 1) = "FGH1Label='" & GB.VBtoCR(MMessage.FindMessage(32, 14)) & "'"
        GRI.CR.FFormulas(Path + 2) = "FGH1OpeDate='" & GB.VBtoCR(MMessage.FindMessage(32, 15)) & "'"
        GRI.CR.FFormulas(Path + 3) = "FGH1CancelCashState='" & GB.VBtoCR(MMessage.FindMessage(32, 16)) & "'"
        GRI.CR.FFormulas(Path + 4) = "FGH1CashState='" & GB.VBtoCR(MMessage.FindMessage(32, 17)) & "'"
        GRI.CR.FFormulas(Path + 5) = "FGH1ContractCustomer='" & GB.VBtoCR(MMessage.FindMessage(32, 18)) & "'"
        GRI.CR.FFormulas(Path + 6) = "FGH1PriceGroup='" & GB.VBtoCR(MMessage.FindMessage(32, 20)) & "'"
        GRI.CR.FFormulas(Path + 7) = "FGH1UnitPrice='" & GB.VBtoCR(MMessage.FindMessage(32, 21)) & "'"

        ' The report file name comes from the ReportSaleCancel section of the configuration. If it
        ' cannot be read, the sub returns with the captions already set but no file, destination
        ' or action.
        Res = Config.ReadString("ReportSaleCancel", "Report", String.Empty, Title, False)
        If Not Res Then Exit Sub
        
        Dim TextSymbol As String
    
        ' The space goes on the side facing the amount. For example, a symbol placed first becomes
        ' "EUR " and a symbol placed after becomes " EUR".
        TextSymbol = GD.MainCurrency.CodeAlpha.VBtoCR()
        If GD.MainCurrency.WithBlank.Value Then
            If GD.MainCurrency.SymbolFirst.Value Then
                TextSymbol = TextSymbol & " "
            Else
                TextSymbol = " " & TextSymbol
            End If
        End If
        
    
        GRI.CR.FFormulas(Path + 8) = "FCodeAlpha='" & TextSymbol & "'"
        GRI.CR.FFormulas(Path + 9) = "FFormat='" & GD.MainCurrency.CFormat.VBtoCR & "'"
        ' The placement is passed to the report as the word Before or After, and the report uses
        ' it together with FFormat.
        GRI.CR.FFormulas(Path + 10) = "FSymbolPlace='" & IIf(GD.MainCurrency.SymbolFirst.Value, "Before", "After") & "'"
    
        GRI.CR.ReportFileName = GB.G7Path & "\" & Title
        GRI.CR.Destination = destination
        GRI.CR.WindowState = Windows.Forms.FormWindowState.Maximized
        ' InitCR runs only after the file name, destination and window state are set, and Action
        ' is set last.
        GRI.InitCR()
        GRI.CR.Action = 1
                            
    End Sub
    
    Public Sub Header(ByRef Company As GData.GCompany, ByRef companys As String, ByRef Users As GCollectionGCriteria, ByRef CDMs As GCollectionGCriteria, ByRef CDs As GCollectionGCriteria, ByRef Tickets As GCollectionGCriteria, ByRef Units As GCollectionGCriteria, ByRef ProductTypes As GCollectionGCriteria, ByRef CustomerTypes As GCollectionGCriteria, ByRef Validities As GCollectionGCriteria, ByRef Types As GCollectionGCriteria, ByRef DateDeb As GBasic.GBDate, ByRef DateEnd As GBasic.GBDate, ByRef CalendarCode As GBasic.GBString)
        ' The reset comes before any formula slot is written, for both Header and Edit.
        GRI.CR.Reset()

        ' The first header line holds the message text, the current date and time, and the active
        ' season label.
        GRI.CR.FFormulas(0) = "FRHNow='" & GB.VBtoCR(MMessage.FindMessage(1, 0)) & " " & Now & " - " & GB.VBtoCR(GB.ActiveSeasonLabel) & "'"
        GRI.CR.FFormulas(1) = "FRHEditComp='" & Company.Name.VBtoCR() & " (" & Company.Code.VBtoCR() & ")'"
        ' A date range fills two header slots. A calendar fills only slot 2, with the calendar
        ' code, and slot 3 is not written.
        If CalendarCode Is Nothing Then
            GRI.CR.FFormulas(2) = "FRHBeginDate='" & GB.Tabul(MMessage.FindMessage(32, 9), TABU) & ": " & DateDeb.DateFormatString() & "'"
            GRI.CR.FFormulas(3) = "FRHEndDate='" & GB.Tabul(MMessage.FindMessage(32, 10), TABUP) & ": " & DateEnd.DateFormatString() & "'"
        Else
            GRI.CR.FFormulas(2) = "FRHBeginDate='" & GB.Tabul(MMessage.FindMessage(32, 12), TABU) & ": " & CalendarCode.Value & "'"
        End If
        
        ' The filter lines are rebuilt from a cleared state, one caption per criterion collection
        ' in the order shown, each padded to TABU.
        Call ClearReportFilter()
        Call MakeReportFilter(GB.Tabul(MMessage.FindMessage(32, 1), TABU) & ": ", Users, False)
        Call MakeReportFilter(GB.Tabul(MMessage.FindMessage(32, 3), TABU) & ": ", CDMs, False)
        Call MakeReportFilter(GB.Tabul(MMessage.FindMessage(32, 2), TABU) & ": ", CDs, False)
        Call MakeReportFilter(GB.Tabul(MMessage.FindMessage(32, 4), TABU) & ": ", Tickets, False)
        Call MakeReportFilter(GB.Tabul(MMessage.FindMessage(32, 23), TABU) & ": ", ProductTypes, False)
        Call MakeReportFilter(GB.Tabul(MMessage.FindMessage(32, 24), TABU) & ": ", CustomerTypes, False)
        Call MakeReportFilter(GB.Tabul(MMessage.FindMessage(32, 22), TABU) & ": ", Units, False)
        Call MakeReportFilter(GB.Tabul(MMessage.FindMessage(32, 25), TABU) & ": ", Validities, False)
        Call MakeReportFilter(GB.Tabul(MMessage.FindMessage(32, 6), TABU) & ": ", Types, False)
    End Sub

End Class
