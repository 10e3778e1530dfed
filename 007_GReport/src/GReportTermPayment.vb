''' <summary>
''' Fills the GRTermPayment table with per-customer totals of term payments and then drives the
''' report that prints them. Make clears the table, builds one grouped query over PaymentOperation
''' joined to CashState, and writes one GRTermPayment row per result row. Make relies on the CCs and
''' Cs caches, which MakeCCs and MakeCs fill, to look up display names. Header and Edit only set
''' report formulas and options on GRI.CR, so they are meant to run after Make has filled the table.
''' Edit triggers the run itself as its last step.
''' </summary>
Public Class GReportTermPayment
    
    ''' <summary>
    ''' Each value is passed as the message index with group 10 to MMessage.FindMessage, so its
    ''' numeric position selects the text; inserting or reordering members changes which message
    ''' every label shows.
    ''' </summary>
    Private Enum Label
        LTitle
        LNbOperation
        LAmount
        LTotal
        LGeneral
        LAmountEuro
        ELBeginDate
        ELEndDate
        ELHPay
        ELHCompany
        ELHUser
        ELHCashDesk
        ELHCashDeskModel
        ELSSTotal
        ECalendar
        LTitleCashier
        LTitlePeriod
        ELVoucher
        ELSSTotalDate
        ELSSTotalCash
        ELSSTotalCustomer
        ELSSTotalVoucher
        LTitleCustomerVoucher
        EYLabelGraph
        ELHShift
    End Enum
    ''' <summary>
    ''' Column widths handed to GB.Tabul when padding header captions: TABU for most captions, TABUP
    ''' for the company and end-date lines.
    ''' </summary>
    Private Const TABU As Short = 18
    Private Const TABUP As Short = 8
    ''' <summary>
    ''' Contract customers keyed by code, filled by MakeCCs and searched by Make to get the customer
    ''' name for each result row.
    ''' </summary>
    Private CCs As New GData.GCollectionGContractCustomer
    ''' <summary>
    ''' Cashiers keyed by code, filled by MakeCs only for the date-and-cashier grouping, and
    ''' searched by Make for the cashier code and name.
    ''' </summary>
    Private Cs As New GData.GCollectionGCashier
    
    ''' <summary>
    ''' Returns False as soon as any step fails (clearing the table, building periods, the main
    ''' query, loading caches or adding a row); rows added before the failure stay in the table.
    ''' Detail and the grp value change both the GROUP BY list and which columns are read back, so
    ''' the select, group and read steps must change together.
    ''' </summary>
    Function Make(ByRef Company As GBasic.GBString, _
                  ByRef ContractCustomers As GCollectionGCriteria, _
                  ByRef Shifts As GCollectionGCriteria, _
                  ByRef Users As GCollectionGCriteria, _
                  ByRef CDMs As GCollectionGCriteria, _
                  ByRef CDs As GCollectionGCriteria, _
                  ByRef DateDeb As GBasic.GBDate, _
                  ByRef DateEnd As GBasic.GBDate, _
                  ByRef CalendarCode As GBasic.GBString, _
                  ByRef grp As GDeclaration.EListPayGrpCriteria, _
                  ByRef Detail As Boolean, _
                  ByRef DetailGroup As Boolean, _
                  ByVal StatusBar As GUI.GStatusBar) As Boolean
        Dim RSQ As GBasic.GMDBResultSet = Nothing
        Dim RG As New GRTermPayment
        Dim TermPaymentEuro As Double
        Dim SQ As String
        Dim OK As Boolean
        Dim CC As GData.GContractCustomer
        Dim Cas As GData.GCashier
        Dim PDate As New GBasic.GBDate
        Dim ShiftNum As New GBasic.GBString
        Dim Nb As Integer
        Dim P As New GData.GPeriod
        Dim OKDate As Boolean
        Dim TempoName As String = String.Empty

        OKDate = True
        OK = True
        StatusBar.State(GUI.GStatusBar.Spec.Message, MMessage.FindMessage(0, 0) & "...")
        ' The previous contents of the GRTermPayment table are removed first, so each call
        ' produces only the rows of this run.
        OK = GGlobal.MRTermPayment.DeleteAllGRTermPayment(True)
        If CalendarCode Is Nothing = False And OK Then
            ' TempoName receives the condition that is appended below in place of the begin and
            ' end date bounds.
            OK = MakeTMPPeriods(Company, CalendarCode, TempoName)

        End If
        If OK = False Then
            Make = OK
            Exit Function
        End If
        ' PAmount adds each operation's Difference to its Amount; for example operations of 100
        ' with difference -2 and 50 with difference 0 give PAmount 148 and NbOperation 2 in one
        ' group.
        SQ = "SELECT P.ContractCustomerCompanyCode, P.ContractCustomerCode"
        SQ = SQ & ", Sum(P.Amount+P.Difference) AS PAmount, count(*) as NbOperation,Voucher"

        ' AccountingDate is selected whenever a calendar is used, because FindSalePeriod needs it,
        ' and for the two date groupings, because RG.PDate is read from it.
        If CalendarCode Is Nothing = False Or _
                      grp = GDeclaration.EListPayGrpCriteria.ELPGCDateCashier Or _
                      grp = GDeclaration.EListPayGrpCriteria.ELPGCDate Then
            SQ = SQ & ", CS.AccountingDate as AccountingDate"
        End If
        If grp = GDeclaration.EListPayGrpCriteria.ELPGCDateCashier Then
            SQ = SQ & ",CS.UserCode"
        End If
        ' The join ties each payment operation to its cash state through company code and internal
        ' reference, which gives access to the accounting date, user, cash desk and position used
        ' by the filters.
        SQ = SQ & " FROM PaymentOperation AS P, CashState as CS"
        SQ = SQ & " WHERE CS.CompanyCode=P.CompanyCode"
        SQ = SQ & " AND CS.InternalRef=P.CashState_InternalRef"

        ' With no calendar the plain begin and end dates bound the accounting date inclusively;
        ' with a calendar the condition from MakeTMPPeriods takes their place.
        If CalendarCode Is Nothing Then

            SQ = SQ & " AND CS.AccountingDate >= " & DateDeb.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            SQ = SQ & " AND CS.AccountingDate <= " & DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
        Else
            SQ = SQ & TempoName
        End If
        ' Only operations whose payment type equals the configured term payment code, and whose
        ' contract customer belongs to the given company, are counted.
        SQ = SQ & " AND PaymentTypeCode " & GDataGDGlobal_definst.GD.GDConfig.TermPayment_Code.VBtoSQLEgal
        SQ = SQ & " AND P.ContractCustomerCompanyCode " & Company.VBtoSQLEgal
        ' Shift criteria are matched against one composed string per cash state: trimmed
        ' accounting date, a space, then cash desk, cash desk model, user and position number
        ' joined by hyphens, for example date, desk D1, model M1, user U1 and position 2 give
        ' "<date> D1-M1-U1-2".
        SQ = SQ & MakeLimit(Shifts, GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) & "+' '+" & _
                                    GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") & "+'-'+" & _
                                    GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & _
                                    GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") & "+'-'+" & _
                                    GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")))
        ' The same ContractCustomers criteria are applied again in MakeCCs, so the cache holds the
        ' customers this query can return.
        SQ = SQ & MakeLimit(ContractCustomers, "P.ContractCustomerCode")
        SQ = SQ & MakeLimit(Users, "CS.UserCode")
        SQ = SQ & MakeLimit(CDs, "CS.CashDeskCode")
        SQ = SQ & MakeLimit(CDMs, "CS.CashDeskModelCode")
        ' Every non-aggregated column in the select list must also be grouped; Voucher is grouped
        ' so that each voucher gets its own total per customer.
        SQ = SQ & " GROUP BY P.ContractCustomerCompanyCode,P.ContractCustomerCode,Voucher"
        ' OperationDate is grouped but not selected, which splits a customer's total into one row
        ' per operation date.
        If Detail Then
            SQ = SQ & ",P.OperationDate"
        End If

        ' This condition must stay identical to the one on the select list, because AccountingDate
        ' is selected only when it is also grouped. It is read back in the row loop.
        If CalendarCode Is Nothing = False Or _
                              grp = GDeclaration.EListPayGrpCriteria.ELPGCDateCashier Or _
                              grp = GDeclaration.EListPayGrpCriteria.ELPGCDate Then
            SQ = SQ & ", CS.AccountingDate"
        End If
        If grp = GDeclaration.EListPayGrpCriteria.ELPGCDateCashier Then
            SQ = SQ & ",CS.UserCode"

        End If
        ' Rows arrive in descending customer code order.
        SQ = SQ & " ORDER BY P.ContractCustomerCode DESC"


        ' The result set is opened before the caches are built; a failed query stops Make before
        ' any GRTermPayment row is written.
        OK = GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(SQ, RSQ)
        If OK = False Then

            Make = OK
            Exit Function
        End If
        ' CCs is filled on every call, but Cs is filled only when cashier names will be needed.
        OK = MakeCCs(Company, ContractCustomers)
        If OK And grp = GDeclaration.EListPayGrpCriteria.ELPGCDateCashier Then
            OK = MakeCs(Company, Users)
        End If
        If OK Then
            If RSQ.EOF = False Then
                ' The loop ends at the last row or at the first failure, because a failed step
                ' also skips MoveNext.
                Do While RSQ.EOF = False And OK
                    CC = CCs.FindItem(TrimObj(RSQ.rdoColumns("ContractCustomerCode").Value))
                    ' Rows whose customer code is not in CCs are passed over without being
                    ' written, and the loop goes on to the next row.
                    If CC Is Nothing = False Then
                        ' Each row's accounting date is resolved to a sale period; when
                        ' FindSalePeriod fails, OKDate is False and that row is skipped, but the
                        ' loop continues.
                        If CalendarCode Is Nothing = False Then

                            PDate.Value = RSQ.rdoColumns("AccountingDate").Value
                            OKDate = FindSalePeriod(PDate, P)

                        End If
                        If OKDate Then
                            ' RG is one object reused for every row; each field set here
                            ' overwrites the value written for the previous row before AddNew is
                            ' called.
                            RG.PeriodStartDate.Value = P.StartDate.Value
                            RG.PeriodEndDate.Value = P.EndDate.Value
                            RG.PeriodLabel.Value = P.PeriodType_Code.Value
                            RG.CompanyCode.SQLToVB(RSQ.rdoColumns("ContractCustomerCompanyCode").Value)
                            RG.ContractCustomerLabel.Value = CC.Name.Value
                            RG.OrderPaymentType = EOPOTCustomerCodeLabel
                            RG.ContractCustomerCode.SQLToVB(RSQ.rdoColumns("ContractCustomerCode").Value)

                            RG.NbOperation = RSQ.rdoColumns("NbOperation").Value
                            RG.Amount.Value = RSQ.rdoColumns("PAmount").Value

                            RG.Voucher.SQLToVB(RSQ.rdoColumns("Voucher").Value)
                            If grp = GDeclaration.EListPayGrpCriteria.ELPGCDateCashier Then
                                ' A cashier missing from Cs leaves the cashier fields empty for
                                ' this row.
                                Cas = Cs.FindItem(TrimObj(RSQ.rdoColumns("UserCode").Value))
                                If Cas Is Nothing = False Then
                                    RG.CashierCode.Value = Cas.Code.Value
                                    RG.CashierName.Value = Cas.Name.Value
                                Else
                                    RG.CashierCode.Value = String.Empty
                                    RG.CashierName.Value = String.Empty
                                End If
                            End If
                            ' For the period and customer-voucher groupings no per-row date is
                            ' stored; every other grouping reads AccountingDate, which the select
                            ' list includes for the date groupings.
                            If grp <> GDeclaration.EListPayGrpCriteria.ELPGCPeriod And grp <> GDeclaration.EListPayGrpCriteria.ELPGCCustomerVoucher Then
                                RG.PDate.Value = RSQ.rdoColumns("AccountingDate").Value
                            End If

                            ' A converted amount is stored only when a second currency is
                            ' configured and Convert succeeds. Whether the loop continues is
                            ' decided by the AddNew result that follows.
                            If GDataGDGlobal_definst.GD.SecondCurrency Is Nothing = False Then
                                OK = GDataGDGlobal_definst.GD.MainCurrency.Convert(RG.Amount.Value, _
                                                GDataGDGlobal_definst.GD.SecondCurrency, _
                                                TermPaymentEuro)
                                If OK Then
                                    RG.EuroAmount.Value = TermPaymentEuro
                                End If
                            End If

                            ' AddNew writes the current field values of RG as a new table row; its
                            ' result decides whether the loop goes on.
                            OK = RG.AddNew(True)

                            If OK Then
                                Nb = Nb + 1
                                ' The status bar is refreshed every 50 added rows, at 50, 100, 150
                                ' and so on, instead of once per row.
                                If Nb Mod 50 = 0 Then
                                    StatusBar.State(GUI.GStatusBar.Spec.Message, MMessage.FindMessage(0, 1) & " (" & Nb & ")")
                                End If
                            End If

                        End If
                    End If
                    If OK Then
                        RSQ.MoveNext()
                    End If
                Loop
            End If
        End If
        Make = OK
    End Function
    
    ''' <summary>
    ''' Writes the header formulas at slots 0 to 4 and the list of active filter criteria shown on
    ''' the report. Edit uses slots from 6 upward, so the two sets of slots must not overlap.
    ''' </summary>
    Sub Header(ByRef Company As GData.GCompany, _
               ByRef companys As String, _
               ByRef Shifts As GCollectionGCriteria, _
               ByRef Users As GCollectionGCriteria, _
               ByRef CDMs As GCollectionGCriteria, _
               ByRef CDs As GCollectionGCriteria, _
               ByRef ContractCustomers As GCollectionGCriteria, _
               ByRef DateDeb As GBasic.GBDate, _
               ByRef DateEnd As GBasic.GBDate, _
               ByRef CalendarCode As GBasic.GBString)
        ' The report object is reset before any formula is set, so Header has to run before Edit.
        GRI.CR.Reset()
        GRI.CR.set_FFormulas(0, "FRHNow='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(1, 0)) & " " & Now & " - " & GBasicGBGlobal_definst.GB.VBtoCR(GBasicGBGlobal_definst.GB.ActiveSeasonLabel) & "'")
        'Affichage des informations relatives à la société dans l'entête
        GRI.CR.set_FFormulas(1, "FRHEditComp='" & Company.Name.VBtoCR & " (" & _
                            Company.Code.VBtoCR & ")'")
        ' companys is printed as given; it is not the Company object whose name and code appear in
        ' the line above.
        GRI.CR.set_FFormulas(2, "FRHCompany=' " & GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(10, Label.ELHCompany), TABUP) & ": " & GBasicGBGlobal_definst.GB.VBtoCR(companys) & "'")

        ' With a calendar only slot 3 is written, and it holds the calendar code instead of the
        ' begin date; slot 4 is left as Reset leaves it.
        If CalendarCode Is Nothing Then
            GRI.CR.set_FFormulas(3, "FRHBeginDate='" & GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(10, Label.ELBeginDate), TABU) & ": " & DateDeb.DateFormatString & "'")

            GRI.CR.set_FFormulas(4, "FRHEndDate='" & GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(10, Label.ELEndDate), TABUP) & ": " & DateEnd.DateFormatString & "'")

        Else
            GRI.CR.set_FFormulas(3, "FRHBeginDate='" & GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(10, Label.ECalendar), TABU) & ": " & CalendarCode.Value & "'")
        End If


        ' Earlier filter lines are cleared so that each MakeReportFilter call below appends one
        ' caption with its criteria for this report only.
        ClearReportFilter()

        'intialisation des critères
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(10, Label.ELHShift), TABU) & ": ", Shifts, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(10, Label.ELHUser), TABU) & ": ", Users, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(10, Label.ELHCashDeskModel), TABU) & ": ", CDMs, False)

        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(10, Label.ELHCashDesk), TABU) & ": ", CDs, False)

        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(MMessage.FindMessage(10, Label.ELHPay), TABU) & ": ", ContractCustomers, False)

    End Sub
    
    ''' <summary>
    ''' Sets the title, captions, currency formats, grouping flags and graph options, then loads the
    ''' report file named in the configuration and runs it to destination. It returns early, without
    ''' running the report, when the file name cannot be read.
    ''' </summary>
    Sub Edit(ByRef destination As Short, _
             ByRef grp As GDeclaration.EListPayGrpCriteria, _
             ByRef Detail As Boolean, _
             ByRef DetailGroup As Boolean, _
             ByRef RTitle As GBasic.GBString, _
             ByRef CalendarCode As GBasic.GBString, _
             ByRef Graph As GDeclaration.EGraphicType)

        Dim I As Short
        Dim pathini As String = String.Empty
        Dim OK As Boolean
        Dim EuroRate As New GBasic.GBDouble
        Dim LabelCodeAlpha As String

        OK = True
        ' A grouping outside the four listed cases leaves the title unchanged, unless RTitle
        ' supplies one.
        Select Case grp
            Case GDeclaration.EListPayGrpCriteria.ELPGCDate
                GRI.CR.ReportTitle = MMessage.FindMessage(10, Label.LTitle)
            Case GDeclaration.EListPayGrpCriteria.ELPGCDateCashier
                GRI.CR.ReportTitle = MMessage.FindMessage(10, Label.LTitleCashier)
            Case GDeclaration.EListPayGrpCriteria.ELPGCPeriod
                GRI.CR.ReportTitle = MMessage.FindMessage(10, Label.LTitlePeriod)
            Case GDeclaration.EListPayGrpCriteria.ELPGCCustomerVoucher
                GRI.CR.ReportTitle = MMessage.FindMessage(10, Label.LTitleCustomerVoucher)
        End Select
        ' A non-empty RTitle overrides the title chosen by grouping, and the window title follows
        ' whichever title wins.
        If RTitle.Value <> String.Empty Then
            GRI.CR.ReportTitle = RTitle.Value
        End If

        GRI.CR.WindowTitle = GRI.CR.ReportTitle

        ' Formula slots from here on are counted from I = 6, giving slots 6 to 24.
        I = 6
        ' With Detail both simple flags are 0. Without it, only the customer-voucher grouping
        ' keeps the customer part detailed.
        If Detail Then
            GRI.CR.set_FFormulas(I + 0, "FCustomerSimple='0'")
            GRI.CR.set_FFormulas(I + 1, "FCommandSimple='0'")
        Else
            If grp = GDeclaration.EListPayGrpCriteria.ELPGCCustomerVoucher Then
                GRI.CR.set_FFormulas(I + 0, "FCustomerSimple='0'")
            Else
                GRI.CR.set_FFormulas(I + 0, "FCustomerSimple='1'")
            End If
            GRI.CR.set_FFormulas(I + 1, "FCommandSimple='1'")
        End If

        GRI.CR.set_FFormulas(I + 2, "FGH1NbOperation='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(10, Label.LNbOperation)) & "'")
        GRI.CR.set_FFormulas(I + 3, "FGH1Amount='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(10, Label.LAmount)) & "'")
        GRI.CR.set_FFormulas(I + 4, "FSSTotal1='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(10, Label.ELSSTotalDate)) & "'")
        GRI.CR.set_FFormulas(I + 5, "FRFGeneral='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(10, Label.LGeneral)) & "'")

        ' The blank goes on the side that faces the amount: for a code XYZ with a blank, a symbol
        ' placed first gives "XYZ " and a symbol placed after gives " XYZ".
        LabelCodeAlpha = GDataGDGlobal_definst.GD.MainCurrency.CodeAlpha.VBtoCR
        If GDataGDGlobal_definst.GD.MainCurrency.WithBlank.Value Then
            If GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value Then
                LabelCodeAlpha = LabelCodeAlpha & " "
            Else
                LabelCodeAlpha = " " & LabelCodeAlpha
            End If
        End If

        GRI.CR.set_FFormulas(I + 6, "FCodeAlpha='" & LabelCodeAlpha & "'")
        GRI.CR.set_FFormulas(I + 7, "FFormat='" & GDataGDGlobal_definst.GD.MainCurrency.CFormat.VBtoCR & "'")
        ' The second-currency code, format and rate are set only when a rate to the second
        ' currency is found; otherwise slots 14 to 16 stay unset.
        If GDataGDGlobal_definst.GD.SecondCurrency Is Nothing = False Then
            OK = (GDataGDGlobal_definst.GD.MainCurrency.FindConvertRateIn(GDataGDGlobal_definst.GD.SecondCurrency, EuroRate))
            If OK Then

                GRI.CR.set_FFormulas(I + 8, "FSecondCodeAlpha=' " & GDataGDGlobal_definst.GD.SecondCurrency.CodeAlpha.VBtoCR & "'")
                GRI.CR.set_FFormulas(I + 9, "FSecondFormat='" & GDataGDGlobal_definst.GD.SecondCurrency.CFormat.VBtoCR & "'")

                ' The rate is rounded to 8 decimals before it is embedded in the formula text.
                GRI.CR.set_FFormulas(I + 10, "FSecondRate='" & GBasicGBGlobal_definst.GB.RoundDouble((EuroRate.Value), 8) & "'")

            End If
        End If
        ' The OK value from the rate lookup is not checked again; the configuration read further
        ' down overwrites it.
        GRI.CR.set_FFormulas(I + 11, "FSSTotal2='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(10, Label.ELSSTotalCash)) & " '")
        GRI.CR.set_FFormulas(I + 12, "FSSTotal3='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(10, Label.ELSSTotalCustomer)) & " '")
        GRI.CR.set_FFormulas(I + 13, "FSSTotal4='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(10, Label.ELSSTotalVoucher)) & " '")
        If Detail Then
            GRI.CR.set_FFormulas(I + 14, "FGH1Voucher='" & GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(10, Label.ELVoucher)) & "'")
        End If
        If CalendarCode Is Nothing = False Then
            GRI.CR.set_FFormulas(I + 15, "FCalendarCode='" & CalendarCode.Value & "'")
        Else
            GRI.CR.set_FFormulas(I + 15, "FCalendarCode=''")
        End If

        ' The flags are passed as the text '1' or '0', and grp as its numeric enum value.
        GRI.CR.set_FFormulas(I + 16, "FDetailGroup='" & IIf(DetailGroup, 1, 0) & "'")
        GRI.CR.set_FFormulas(I + 17, "FDetail='" & IIf(Detail, 1, 0) & "'")
        GRI.CR.set_FFormulas(I + 18, "FGrp='" & grp & "'")
        ' The report file name comes from section ReportListPayment, key ReportTermEuro, with an
        ' empty default, and is joined to G7Path below.
        OK = GGlobal.Config.ReadString("ReportListPayment", "ReportTermEuro", String.Empty, pathini, False)
        ' Without a report file name from the configuration the report is neither initialised nor
        ' run.
        If Not OK Then Exit Sub
        ' Any non-zero graph type turns on the graph; a value other than bars or pie keeps the
        ' graph flag on but sets no graph type.
        If Graph Then
            Select Case Graph
                Case GDeclaration.EGraphicType.EGTBars
                    GRI.CR.set_GraphType(0, "REPORTHDR.0.4;0;SIDEBYSIDE")
                Case GDeclaration.EGraphicType.EGTPie
                    GRI.CR.set_GraphType(0, "REPORTHDR.0.4;0;PIE")
            End Select
            ' Slots 30 and 31 are set at fixed positions, outside the I-based range.
            GRI.CR.set_SectionFormat(0, "REPORTFTR.0.0;F;;;;;;;;")
            GRI.CR.set_FFormulas(30, "FGraph='TRUE'")
            GRI.CR.set_GraphText(0, "REPORTHDR.0.4;0;;;;;;;" & MMessage.FindMessage(10, Label.EYLabelGraph) & ";")
        Else
            GRI.CR.set_FFormulas(30, "FGraph='FALSE'")
        End If

        GRI.CR.set_FFormulas(31, "FSymbolPlace='" & IIf(GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value, "Before", "After") & "'")
        ' The configured name is relative and is joined to G7Path with a backslash.
        GRI.CR.ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" & pathini
        GRI.CR.Destination = destination
        GRI.CR.WindowState = System.Windows.Forms.FormWindowState.Maximized
        GRI.InitCR()
        ' Setting Action comes last, after InitCR, so the run uses every formula and option set
        ' above.
        GRI.CR.Action = 1
    End Sub
    
    ''' <summary>
    ''' Loads the code and name of each contract customer of the company that matches the criteria
    ''' into CCs, keyed by code, and returns the query result.
    ''' </summary>
    Private Function MakeCCs(ByRef Company As GBasic.GBString, ByRef ContractCustomers As GCollectionGCriteria) As Boolean
        Dim SQ As String
        Dim OK As Boolean
        Dim Code As New GBasic.GBString
        Dim RSQ As GBasic.GMDBResultSet = Nothing

        Dim CC As GData.GContractCustomer

        SQ = "SELECT Code, Name"
        SQ = SQ & " FROM  ContractCustomer"
        SQ = SQ & " WHERE CompanyCode " & Company.VBtoSQLEgal
        SQ = SQ & MakeLimit(ContractCustomers, "Code")

        OK = GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(SQ, RSQ)
        If OK Then
            Do While RSQ.EOF = False
                CC = New GData.GContractCustomer
                CC.Name.SQLToVB(RSQ.rdoColumns("Name").Value)
                CC.Code.SQLToVB(RSQ.rdoColumns("Code").Value)
                ' The customer code is the collection key, which is what Make passes to FindItem
                ' after trimming the column value.
                CCs.Add(CC, CC.Code.Value, Nothing, Nothing)
                RSQ.MoveNext()
            Loop
        End If
        MakeCCs = OK
    End Function
    
    ''' <summary>
    ''' Loads cashiers matching the criteria into Cs, keyed by code, for the cashier lookups done in
    ''' Make.
    ''' </summary>
    Private Function MakeCs(ByRef Company As GBasic.GBString, ByRef Cashiers As GCollectionGCriteria) As Boolean
        Dim SQ As String
        Dim OK As Boolean
        Dim Code As New GBasic.GBString
        Dim RSQ As GBasic.GMDBResultSet = Nothing
        Dim Nb As Integer
        Dim Cas As GData.GCashier = Nothing

        SQ = "SELECT Code, Name"
        SQ = SQ & " FROM Cashier"
        ' The company filter here uses GRI.ACompanyCode; the Company argument does not appear in
        ' this query.
        SQ = SQ & " WHERE CompanyCode " & GRI.ACompanyCode.VBtoSQLEgal
        SQ = SQ & MakeLimit(Cashiers, "Code")

        ' This overload also returns a row count in Nb, which the loop below does not use; it
        ' stops on EOF.
        OK = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(SQ, RSQ, Nb)

        If OK Then
            Do While RSQ.EOF = False
                Cas = New GData.GCashier
                Cas.Name.SQLToVB(RSQ.rdoColumns("Name").Value)
                Cas.Code.SQLToVB(RSQ.rdoColumns("Code").Value)
                Cs.Add(Cas, Cas.Code.Value, Nothing, Nothing)
                RSQ.MoveNext()
            Loop
        End If
        MakeCs = OK

    End Function
End Class
