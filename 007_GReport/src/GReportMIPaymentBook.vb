' Builds the data and settings for a report of payment amounts summed per contract/customer, per
' PaymentMoreInfo value combination and per optional grouping levels. Make empties the
' GRMIPaymentBook table, runs one aggregated SQL query over PaymentOperation, CashState and one
' PaymentMoreInfo alias per requested info, then drops rows outside the calendar periods or the
' contract/customer list. It writes each remaining row with AddNew and uses FillData to fill the
' two group columns. Header and Edit then pass formula strings to GGlobal.GRI.CR and open the
' report file named in configuration. Clients, the info label lists and Col3/Col5 are filled by
' Make and read by FillData, so FillData only works while Make is running.
Imports System.windows.Forms
Imports GVar = GBasic.GGlobalVariables
Imports GGI = GBasic.GGraphicInterface
Imports GGB = GBasic.GGBasic
Imports GRIO = GBasic.GReportIO

Public Class GReportMIPaymentBook

    Private Const TABU As Short = 25
    Private Const TABUP As Short = 8
    ''' <summary>
    ''' Column width passed to Tabul for every caption in Header, so the filter labels line up
    ''' before their ": ".
    ''' </summary>
    Private Const TABUC As Short = 15

    ''' <summary>
    ''' Filled by MakeInfoLists in Make. InfoListCodes is searched with a more-info code. Its
    ''' result, joined with that code and the info text, forms the key searched in InfoListLabels.
    ''' </summary>
    Private InfoListCodes As GBasic.GCollectionGBString
    Private InfoListLabels As GBasic.GCollectionGBString
    ''' <summary>
    ''' Label lists built by MakeColLabel for grp1 (Col3) and grp2 (Col5). FillData receives them as
    ''' LabelList. They are not the same as the Col3/Col5 columns of GRMIPaymentBook.
    ''' </summary>
    Private Col3 As GBasic.GCollectionGBString
    Private Col5 As GBasic.GCollectionGBString

    ''' <summary>
    ''' Contract/customer list that Make rebuilds on each call. It is only filled when a contract
    ''' grouping or filter is requested. Rows whose ContractCustomerCode is not in it are dropped,
    ''' and FillData reads customer and contract data from it.
    ''' </summary>
    Private Clients As GCollectionGCustomer = New GCollectionGCustomer

    ''' <summary>
    ''' Each member is used as the index within the EMgpaimi message group passed to FindMessage, so
    ''' its numeric value selects the caption and must not be renumbered.
    ''' </summary>
    Private Enum Label
        EReportTitle = 0
        EFRHUser = 1
        EFRHCashDeskModel = 2
        EFRHCashDesk = 3
        EFRHPaymentType = 4
        EFRHBeginDate = 5
        EFRHEndDate = 6
        EFRHContractCustomer = 7
        EFGH1Amount = 8
        EFGH1EuroAmount = 9
        EFGF1Total = 10
        EFRFGeneral = 11
        ETitleDate = 12
        ETitleUser = 13
        ETitleCashDeskModel = 14
        ETitleCashDesk = 15
        ETitleContractCustomer = 16
        ETitleCashState = 17
        ETitleVoucher = 18
        ETitlePaymentType = 19
        ETitleNotDetail = 20
        ECalendar = 21

        LTitleContractCustomerType = 22
        LTitleContract = 23
        LTitleContractType = 24

        ELHTCC = 25
        ELHTC = 26
        ELHC = 27

        ETitleMoreInfo = 28
        ETitleShift = 29
        EFRHShift = 30
    End Enum

    ''' <summary>
    ''' Returns True on success. Each later step is guarded by If Make, so the first failing step
    ''' stops the rest and its False is returned. With CalendarCode set, the date range comes from
    ''' the calendar periods and DateDeb/DateEnd are ignored. TCCs, TCs and Cs never reach the SQL
    ''' and only act through the Clients list.
    ''' </summary>
    Public Function Make( _
        ByRef CompanyCode As GBasic.GBString, _
        ByRef Infos As GCollectionGCriteria, _
        ByRef nbInfos As Short, _
        ByRef shifts As GCollectionGCriteria, _
        ByRef Users As GCollectionGCriteria, ByRef CDs As GCollectionGCriteria, _
        ByRef PVs As GCollectionGCriteria, ByRef CCs As GCollectionGCriteria, _
        ByRef TCCs As GCollectionGCriteria, _
        ByRef TCs As GCollectionGCriteria, ByRef Cs As GCollectionGCriteria, _
        ByRef PTypes As GCollectionGCriteria, ByRef DateDeb As GBasic.GBDate, _
        ByRef DateEnd As GBasic.GBDate, ByRef grp1 As GDeclaration.ESaleBookGrpCriteria, _
        ByRef grp2 As GDeclaration.ESaleBookGrpCriteria, ByRef DetailGroup As Boolean, _
        ByRef CalendarCode As GBasic.GBString, _
        ByVal StatusBar As GUI.GStatusBar _
        ) As Boolean

        ' A single record object is reused for every row. Each field set below overwrites the
        ' value from the previous row before AddNew writes it again.
        Dim MiPaymentToAdd As GRMIPaymentBook = New GRMIPaymentBook
        Dim aClient As GCustomer
        Dim GFCCP As Boolean
        Dim GFTCP As Boolean
        Dim GFCP As Boolean
        Dim GFTCCP As Boolean
        Dim TheCCCode As GBasic.GBString = New GBasic.GBString
        Dim InTheTCCContract As Boolean
        ' Stays an unfilled GPeriod when no calendar is given, so the period fields written for
        ' every row then come from this empty instance.
        Dim FoundPeriod As GData.GPeriod = New GData.GPeriod
        ' Starts True so that, without a calendar, every row passes the period test.
        Dim dateok As Boolean
        Dim cpt As Short
        Dim Data1 As GBasic.GBString = New GBasic.GBString
        Dim Data2 As GBasic.GBString = New GBasic.GBString
        Dim Query As String
        Dim TheAmount As Double
        Dim rs As GBasic.GMDBResultSet = Nothing
        Dim TheAxis As GBasic.GBString = New GBasic.GBString
        Dim TheDate As GBasic.GBDate = New GBasic.GBDate
        ' Count of rows written. It starts at 0 and drives the progress message every 50 rows.
        Dim suite As Integer
        Dim Displayed As String = String.Empty
        Dim MIList As String
        Dim cr As String

        ' Number of active grouping levels. The code below adds a second group column only when
        ' this is 2.
        Dim nbGrp As Integer = GGlobal.GiveNbGrp(grp1, grp2, grp2)
        dateok = True
        TheCCCode.Value = String.Empty

        ' The table is emptied first, so every exit path, including the zero-info case, leaves
        ' only this run's rows.
        GGlobal.MRMIPaymentBook.DeleteAllGRMIPaymentBook(True) 'vidage table

        ' A fresh list each call keeps customers from an earlier run out of the contract filter.
        Clients = New GCollectionGCustomer

        ' The query always joins PaymentMoreInfo as PM1, so at least one info is required. With
        ' none, the function returns True and the table stays empty.
        If nbInfos = 0 Then
            Make = True
        Else

            StatusBar.State(GUI.GStatusBar.GSBState.GSBSTWait, GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgsearch, 0) & "...")

            Make = True
            ' MakeTMPPeriods prepares the calendar periods and fills Displayed, which is appended
            ' to the WHERE clause in place of the DateDeb/DateEnd range.
            If CalendarCode Is Nothing = False Then
                Make = GGlobal.MakeTMPPeriods(CompanyCode, CalendarCode, Displayed)
            End If

            ' Each flag is True when either grouping level is that contract-related criterion.
            ' These flags decide whether Clients is built and consulted for each row.
            GFCCP = grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomer Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomer
            GFTCP = grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomerType Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomerType
            GFCP = grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCContract Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCContract
            GFTCCP = grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractType Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCContractType

            ' Every non-aggregated column added to this SELECT must also be added, in the same
            ' case, to the GROUP BY built further down.
            Query = "SELECT SUM(PO.Amount) as Amount, PO.ContractCustomerCode"
            ' AccountingDate is needed per row by FindSalePeriod when a calendar is used, and by
            ' FillData when grouping by date in detail.
            If CalendarCode Is Nothing = False Or (DetailGroup And (grp1 = ESaleBookGrpCriteria.ESBGCDate _
            Or grp2 = ESaleBookGrpCriteria.ESBGCDate)) Then
                Query &= ", CS.AccountingDate as AccountingDate"
            End If

            ' Adds one column per grouping level. Date is handled above, and the contract-related
            ' criteria are derived from ContractCustomerCode. MoreInfo comes from the Info
            ' columns, so none of these has a Case here.
            If DetailGroup Then
                Select Case grp1
                    Case ESaleBookGrpCriteria.ESBGCShift
                        ' Shift key made of trimmed date + ' ' + cash desk + '-' + model + '-' +
                        ' user + '-' + position. For example, date D, desk 03, model A, user u1
                        ' and position 2 give "D 03-A-u1-2". GTrim and GCStr produce the
                        ' expression for the database BaseType.
                        Query &= ("," + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")))
                        Query &= ("+' '+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode"))
                        Query &= ("+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode"))
                        Query &= ("+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode"))
                        Query &= ("+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")))
                        ' FillData reads the shift key back through this alias.
                        Query &= " AS " & "[Shift]"
                    Case ESaleBookGrpCriteria.ESBGCUser
                        Query &= ", CS.UserCode"
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        Query &= ", CS.CashDeskModelCode"
                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        Query &= ", CS.CashDeskCode"
                    Case ESaleBookGrpCriteria.ESBGCVoucher
                        Query &= ", PO.Voucher"
                    Case ESaleBookGrpCriteria.ESBGCPaymentType
                        Query &= ", PO.PaymentTypeCode"
                End Select
                ' The second level is only added when GiveNbGrp reports two levels.
                If nbGrp = 2 Then
                    Select Case grp2
                        Case ESaleBookGrpCriteria.ESBGCShift
                            Query &= ("," + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")))
                            Query &= ("+' '+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode"))
                            Query &= ("+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode"))
                            Query &= ("+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode"))
                            Query &= ("+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")))
                            Query &= " AS " & "[Shift]"
                        Case ESaleBookGrpCriteria.ESBGCUser
                            Query &= ", CS.UserCode"
                        Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                            Query &= ", CS.CashDeskModelCode"
                        Case ESaleBookGrpCriteria.ESBGCCashdesk
                            Query &= ", CS.CashDeskCode"
                        Case ESaleBookGrpCriteria.ESBGCVoucher
                            Query &= ", PO.Voucher"
                        Case ESaleBookGrpCriteria.ESBGCPaymentType
                            Query &= ", PO.PaymentTypeCode"
                    End Select
                End If
            End If
            ' Adds two columns per info. For example, nbInfos = 2 adds Info1, MICode1, Info2 and
            ' MICode2, which the row loop reads by these names.
            For cpt = 1 To nbInfos
                Query = Query & ", PM" & cpt & ".Info AS Info" & cpt & ", PM" & cpt & ".MoreInfoCode AS MICode" & cpt
            Next

            ' Tables are joined with commas, so the WHERE clause below carries every join
            ' condition.
            Query = Query + " FROM PaymentOperation AS PO, CashState AS CS, "
            Query = Query + "PaymentMoreInfo AS PM1"
            For cpt = 2 To nbInfos
                Query = Query + ", PaymentMoreInfo AS PM" & cpt
            Next

            ' VBtoSQLEgal supplies the comparison against the company code.
            Query = Query + " WHERE PO.CompanyCode " + CompanyCode.VBtoSQLEgal

            ' Ties each payment operation to its cash state, which holds the date, desk, model,
            ' user and position.
            Query = Query + " AND CS.CompanyCode=PO.CompanyCode"
            Query = Query + " AND CS.InternalRef=PO.CashState_InternalRef"


            ' Without a calendar, both ends of the range are inclusive.
            If CalendarCode Is Nothing Then
                Query = Query + " AND CS.AccountingDate >= " + DateDeb.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
                Query = Query + " AND CS.AccountingDate <= " + DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            Else
                Query = Query + Displayed
            End If

            ' PM1 is tied to the payment operation on its three key columns.
            Query = Query & " AND PO.CompanyCode = PM1.PaymentOperation_CompanyCode"
            Query = Query & " AND PO.CashState_InternalRef = PM1.PaymentOperation_cashStateRef"
            Query = Query & " AND PO.InternalRef = PM1.PaymentOperation_InternalRef"
            ' Each further alias is tied to PM1 on the same three keys, so all aliases are info
            ' rows of the same payment. A payment therefore yields one result row per combination
            ' of its info rows, narrowed by the MakeMILimit restriction.
            For cpt = 2 To nbInfos
                Query = Query & " AND PM1.PaymentOperation_CompanyCode =PM" & cpt & ".PaymentOperation_CompanyCode"
                Query = Query & " AND PM1.PaymentOperation_CashStateRef =PM" & cpt & ".PaymentOperation_cashStateRef"
                Query = Query & " AND PM1.PaymentOperation_InternalRef =PM" & cpt & ".PaymentOperation_InternalRef"
            Next

            ' Appends the restriction built from the Infos criteria.
            Query = Query & GGlobal.MakeMILimit(Infos, True)
            ' The shift filter compares against the same concatenated expression as the SELECT, so
            ' criteria match the [Shift] values shown in the report.
            Query = Query & GGlobal.MakeLimit(shifts, GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) + "+' '+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") + "+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")))
            Query = Query & GGlobal.MakeLimit(Users, "CS.UserCode")
            Query = Query & GGlobal.MakeLimit(CDs, "CS.CashDeskCode")
            Query = Query & GGlobal.MakeLimit(PVs, "CS.CashDeskModelCode")
            Query = Query & GGlobal.MakeLimit(PTypes, "PO.PaymentTypeCode")
            ' Only CCs is applied in SQL. Type and contract filters act later through Clients.
            Query = Query & GGlobal.MakeCCLimit(CCs, "PO.ContractCustomerCode")

            ' Grouping by ContractCustomerCode and every info pair makes each SUM cover one
            ' customer and one combination of info values.
            Query = Query + " GROUP BY PO.ContractCustomerCode"

            For cpt = 1 To nbInfos
                Query = Query + ", PM" & cpt & ".Info, PM" & cpt & ".MoreInfoCode"
            Next

            ' Same condition as for the SELECT, so the selected AccountingDate is also grouped.
            If CalendarCode Is Nothing = False Or (DetailGroup And (grp1 = ESaleBookGrpCriteria.ESBGCDate _
            Or grp2 = ESaleBookGrpCriteria.ESBGCDate)) Then
                Query &= ", CS.AccountingDate"
            End If

            If DetailGroup Then
                Select Case grp1
                    Case ESaleBookGrpCriteria.ESBGCUser
                        Query &= ", CS.UserCode"
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        Query &= ", CS.CashDeskModelCode"
                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        Query &= ", CS.CashDeskCode"
                    ' The shift key is repeated as an expression because GROUP BY cannot refer to
                    ' the [Shift] alias.
                    Case ESaleBookGrpCriteria.ESBGCShift
                        Query &= ("," + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")))
                        Query &= ("+' '+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode"))
                        Query &= ("+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode"))
                        Query &= ("+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode"))
                        Query &= ("+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")))
                    Case ESaleBookGrpCriteria.ESBGCVoucher
                        Query &= ", PO.Voucher"
                    Case ESaleBookGrpCriteria.ESBGCPaymentType
                        Query &= ", PO.PaymentTypeCode"
                End Select
                If nbGrp = 2 Then
                    Select Case grp2
                        Case ESaleBookGrpCriteria.ESBGCUser
                            Query &= ", CS.UserCode"
                        Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                            Query &= ", CS.CashDeskModelCode"
                        Case ESaleBookGrpCriteria.ESBGCCashdesk
                            Query &= ", CS.CashDeskCode"
                        Case ESaleBookGrpCriteria.ESBGCShift
                            Query &= ("," + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")))
                            Query &= ("+' '+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode"))
                            Query &= ("+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode"))
                            Query &= ("+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode"))
                            Query &= ("+'-'+" + GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")))
                        Case ESaleBookGrpCriteria.ESBGCVoucher
                            Query &= ", PO.Voucher"
                        Case ESaleBookGrpCriteria.ESBGCPaymentType
                            Query &= ", PO.PaymentTypeCode"
                    End Select
                End If
            End If

            ' The query only runs if the calendar periods were prepared successfully. On success
            ' rs holds the grouped rows.
            If Make Then Make = GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(Query, rs)

            ' Label lists for the group columns are built only in detail mode. Col5 is only built
            ' when there is a second level.
            If Make And DetailGroup Then
                Col3 = New GBasic.GCollectionGBString
                Make = GGlobal.MakeColLabel(Col3, CompanyCode, grp1)
                If nbGrp = 2 And Make Then
                    Col5 = New GBasic.GCollectionGBString
                    Make = GGlobal.MakeColLabel(Col5, CompanyCode, grp2)
                End If
            End If

            If Make Then
                Make = GGlobal.MakeInfoLists( _
                    CompanyCode, InfoListCodes, InfoListLabels _
                    )
            End If

            'Creation de la liste des Contrat/Client
            If Make And (GFCCP Or GFTCP Or GFCP Or GFTCCP _
            Or CCs Is Nothing = False _
            Or TCCs Is Nothing = False _
            Or TCs Is Nothing = False _
            Or Cs Is Nothing = False) Then
                ' Built only when a contract grouping or any contract/customer filter is present.
                ' Otherwise Clients stays empty and rows are not checked against it.
                Make = GGlobal.MakeContractCustomer(CompanyCode, Clients, TCCs, TCs, Cs, CCs)
            End If

            If Make Then
                ' Walks every grouped row. Rows that fail the period or customer test are skipped,
                ' but the cursor still advances.
                Do While rs.EOF = False
                    ' FindSalePeriod fills FoundPeriod for the row's date. It sets dateok to False
                    ' when the date falls in no period, which drops the row.
                    If CalendarCode Is Nothing = False Then
                        TheDate.Value = CDate(rs.rdoColumns("AccountingDate").Value)
                        dateok = GGlobal.FindSalePeriod(TheDate, FoundPeriod)
                    End If
                    ' Rows default to kept, so rows with a null ContractCustomerCode survive even
                    ' when contract filters are active.
                    InTheTCCContract = True
                    If Not IsDBNull(rs.rdoColumns("ContractCustomerCode").Value) Then 'Controle que un cc a ete rentre
                        If GFCCP Or GFTCP Or GFCP Or GFTCCP _
                        Or CCs Is Nothing = False _
                        Or TCCs Is Nothing = False _
                        Or TCs Is Nothing = False _
                        Or Cs Is Nothing = False Then
                            ' The trimmed code is looked up. A miss means the customer is outside
                            ' the requested types, contracts or customers, and the row is dropped.
                            aClient = Clients.FindItem(GGlobal.TrimObj(rs.rdoColumns("ContractCustomerCode").Value))
                            InTheTCCContract = Not (aClient Is Nothing)
                        End If
                    End If
                    If dateok And InTheTCCContract Then
                        MiPaymentToAdd.PeriodStartDate.Value = FoundPeriod.StartDate.Value
                        MiPaymentToAdd.PeriodEndDate.Value = FoundPeriod.EndDate.Value
                        MiPaymentToAdd.PeriodLabel.Value = FoundPeriod.PeriodType_Code.Value
                        MiPaymentToAdd.CompanyCode.Value = CompanyCode.Value
                        ' The SUM of amounts for the group.
                        MiPaymentToAdd.Amount.Value = CDbl(rs.rdoColumns("Amount").Value)

                        ' EuroAmount is only set when a second currency exists, and a failed
                        ' conversion writes 0. Make is overwritten by AddNew below, so a failed
                        ' conversion alone does not end the run.
                        If GDataGDGlobal_definst.GD.SecondCurrency Is Nothing = False Then
                            Make = GDataGDGlobal_definst.GD.MainCurrency.Convert(MiPaymentToAdd.Amount.Value, GDataGDGlobal_definst.GD.SecondCurrency, TheAmount)
                            If Make Then
                                MiPaymentToAdd.EuroAmount.Value = TheAmount
                            Else
                                MiPaymentToAdd.EuroAmount.Value = 0
                            End If
                        End If

                        'Formatage des chaines des MI
                        MIList = String.Empty

                        ' Joins the info texts into one string. The first item has no separator.
                        ' Later items get none if the text already ends with CRLF. They get CRLF
                        ' if the current or previous info contains CRLF, and a space otherwise.
                        ' For example, "A" and "B" give "A B".
                        For cpt = 1 To nbInfos
                            cr = String.Empty
                            If cpt > 1 Then
                                If Right(MIList, 2) <> vbCrLf Then
                                    ' Trim(Str(cpt - 1)) removes the leading space Str puts before
                                    ' positive numbers. For cpt = 2 this gives the column name
                                    ' "Info1".
                                    If InStr(1, rs.rdoColumns("Info" & cpt).Value, vbCrLf) <> 0 Or InStr(1, rs.rdoColumns("Info" & Trim(Str(cpt - 1))).Value, vbCrLf) <> 0 Then
                                        cr = vbCrLf
                                    Else
                                        cr = " "
                                    End If
                                End If
                            End If

                            ' Two-step label lookup. The more-info code finds a value in
                            ' InfoListCodes, and code & value & info text form the key into
                            ' InfoListLabels. For example, code C, value L and info 5 give key
                            ' "CL5". A match shows "label (5)", and any miss shows the raw info
                            ' text.
                            Data2.Value = GGlobal.FindLabel(InfoListCodes, GGlobal.TrimObj(rs.rdoColumns("MICode" & cpt).Value))
                            If Data2.Value <> String.Empty Then
                                Data2.Value = GGlobal.FindLabel(InfoListLabels, GGlobal.TrimObj(rs.rdoColumns("MICode" & cpt).Value) & Data2.Value & GGlobal.TrimObj(rs.rdoColumns("Info" & cpt).Value))
                                If Data2.Value <> String.Empty Then
                                    MIList = MIList + cr + Data2.Value + " (" + GGlobal.TrimObj(rs.rdoColumns("Info" & cpt).Value) + ")"
                                Else
                                    MIList = MIList + cr + GGlobal.TrimObj(rs.rdoColumns("Info" & cpt).Value)
                                End If
                            Else
                                MIList = MIList + cr + GGlobal.TrimObj(rs.rdoColumns("Info" & cpt).Value)
                            End If
                        Next cpt

                        ' When the infos are themselves a grouping level, FillData puts MIList
                        ' into the group column, so Col1 is left blank to avoid showing it twice.
                        If DetailGroup And (grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCMoreInfo Or grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCMoreInfo) Then
                            MiPaymentToAdd.Col1.Value = String.Empty
                            MiPaymentToAdd.Col1Bis.Value = String.Empty
                        Else
                            MiPaymentToAdd.Col1.Value = MIList
                            MiPaymentToAdd.Col1Bis.Value = MIList
                        End If

                        ' Level one fills Col2/Col3 from the Col3 label list, and level two fills
                        ' Col4/Col5 from Col5. Without a second level, Col4/Col5 are cleared.
                        If DetailGroup Then
                            FillData(grp1, CompanyCode, MIList, rs, Col3, MiPaymentToAdd.Col2, MiPaymentToAdd.Col3)
                            If nbGrp >= 2 Then
                                FillData(grp2, CompanyCode, MIList, rs, Col5, MiPaymentToAdd.Col4, MiPaymentToAdd.Col5)
                            Else
                                MiPaymentToAdd.Col4.Value = String.Empty
                                MiPaymentToAdd.Col5.Value = String.Empty
                            End If
                        End If

                        ' A failed write ends Make at once with False. Rows already written stay
                        ' in the table.
                        Make = MiPaymentToAdd.AddNew(True)
                        If Make Then
                            suite = suite + 1
                            ' Refreshes the status bar at rows 50, 100, 150, and so on.
                            If suite Mod 50 = 0 Then StatusBar.State _
                            (GUI.GStatusBar.GSBState.GSBSTWait, _
                             GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgsearch, 1) & " (" & suite & ")")
                        Else
                            Make = False
                            Exit Function
                        End If
                    End If
                    rs.MoveNext()
                Loop
            End If

        End If

    End Function

    ''' <summary>
    ''' Fills the code and label of one group column from the current row. For most criteria the
    ''' label is found in LabelList with the key cspc, usually company &amp; "-" &amp; code. Date
    ''' and MoreInfo set the label directly and skip that lookup.
    ''' </summary>
    Private Sub FillData( _
    ByVal grp As GDeclaration.ESaleBookGrpCriteria, _
    ByVal CompanyCode As GBasic.GBString, _
    ByVal MoreInfo As String, _
    ByVal myResult As GBasic.GMDBResultSet, _
    ByVal LabelList As GBasic.GCollectionGBString, _
    ByRef colCode As GBasic.GBString, _
    ByRef colLabel As GBasic.GBString _
    )
        Dim cspc As GBasic.GBString = New GBasic.GBString
        Dim TheDate As GBasic.GBDate

        Select Case grp

            Case ESaleBookGrpCriteria.ESBGCMoreInfo
                colCode.Value = MoreInfo
                colLabel.Value = MoreInfo

            Case GDeclaration.ESaleBookGrpCriteria.ESBGCDate
                ' The code uses DateFormatStringRevDB and the label uses DateFormatString, from
                ' the row's AccountingDate.
                TheDate = New GBasic.GBDate(CDate(myResult.rdoColumns("AccountingDate").Value))
                colCode.Value = TheDate.DateFormatStringRevDB()
                colLabel.Value = TheDate.DateFormatString()

            ' Shift and Voucher use an empty lookup key.
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                colCode.SQLToVB(myResult.rdoColumns("Shift").Value)
                cspc.Value = String.Empty
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                colCode.SQLToVB(myResult.rdoColumns("UserCode").Value)
                cspc.SQLToVB(CompanyCode.Value & "-" & colCode.Value)
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                colCode.SQLToVB(myResult.rdoColumns("CashDeskModelCode").Value)
                cspc.Value = CompanyCode.Value & "-" & colCode.Value
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                colCode.SQLToVB(myResult.rdoColumns("CashDeskCode").Value)
                cspc.Value = CompanyCode.Value & "-" & colCode.Value

            ' The code comes straight from the row, so no Clients lookup is needed here.
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomer
                colCode.SQLToVB(myResult.rdoColumns("ContractCustomerCode").Value)
                cspc.Value = CompanyCode.Value & "-" & colCode.Value
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCVoucher
                colCode.SQLToVB(myResult.rdoColumns("Voucher").Value)
                cspc.Value = String.Empty
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCPaymentType
                colCode.SQLToVB(myResult.rdoColumns("PaymentTypeCode").Value)
                cspc.Value = CompanyCode.Value & "-" & colCode.Value

            ' For the three contract-derived criteria, Make has built Clients because its GF flags
            ' are True whenever grp is one of them. A null customer code leaves both code and key
            ' empty.
            Case ESaleBookGrpCriteria.ESBGCContractCustomerType
                cspc.Value = String.Empty
                colCode.Value = String.Empty
                If Not IsDBNull(myResult.rdoColumns("ContractCustomerCode").Value) Then
                    Dim aClient As GCustomer = Clients.FindItem(GGlobal.TrimObj(myResult.rdoColumns("ContractCustomerCode").Value))
                    colCode.Value = aClient.CustomerType.Value
                    cspc.Value = aClient.CompanyCode.Value & "-" & aClient.CustomerType.Value
                End If

            Case ESaleBookGrpCriteria.ESBGCContract
                cspc.Value = String.Empty
                colCode.Value = String.Empty
                If Not IsDBNull(myResult.rdoColumns("ContractCustomerCode").Value) Then
                    Dim aClient As GCustomer = Clients.FindItem(GGlobal.TrimObj(myResult.rdoColumns("ContractCustomerCode").Value))
                    colCode.Value = aClient.ContractCode.Value
                    cspc.Value = aClient.CompanyCode.Value & "-" & aClient.ContractCode.Value
                End If

            Case ESaleBookGrpCriteria.ESBGCContractType
                cspc.Value = String.Empty
                colCode.Value = String.Empty
                If Not IsDBNull(myResult.rdoColumns("ContractCustomerCode").Value) Then
                    Dim aClient As GCustomer = Clients.FindItem(GGlobal.TrimObj(myResult.rdoColumns("ContractCustomerCode").Value))
                    ' The label is a message from the EMgctype group, and the lookup key is the
                    ' bare contract type without the company prefix.
                    colCode.Value = GDataGDGlobal_definst.GD.MMessage.FindMessage(GVar.ERMessage.EMgctype, aClient.ContractType)
                    cspc.Value = aClient.ContractType
                End If

        End Select

        ' Final label lookup, skipped for Date and MoreInfo whose labels were already set.
        Select Case grp
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCDate, ESaleBookGrpCriteria.ESBGCMoreInfo
            Case Else
                colLabel.Value = GGlobal.FindLabel(LabelList, cspc.Value)
        End Select

    End Sub

    ''' <summary>
    ''' Fills the report header. Slot 0 holds the print caption, current time and active season
    ''' label, and slot 1 holds the company name and code. Slots 2–3 hold the date range, or slot 2
    ''' alone holds the calendar code. Then one filter line is added per criteria collection and per
    ''' info criterion. Edit's formulas start at 6, so both sets can coexist.
    ''' </summary>
    Public Sub Header( _
    ByRef Company As GData.GCompany, ByRef Infos As GCollectionGCriteria, _
    ByRef shifts As GCollectionGCriteria, ByRef Users As GCollectionGCriteria, _
    ByRef CDs As GCollectionGCriteria, ByRef PVs As GCollectionGCriteria, _
    ByRef CC As GCollectionGCriteria, ByRef TCC As GCollectionGCriteria, _
    ByRef TC As GCollectionGCriteria, ByRef C As GCollectionGCriteria, _
    ByRef PTypes As GCollectionGCriteria, ByRef DateDeb As GBasic.GBDate, _
    ByRef DateEnd As GBasic.GBDate, ByRef CalendarCode As GBasic.GBString _
    )
        Dim cpt As Integer

        ' The formula set is reset before slot 0 is written.
        GGlobal.GRI.CR.Reset()
        With GGlobal.GRI.CR
            cpt = 0
            .Set_FFormulas(cpt, "FRHNow='" + GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgprint, 0)) + " " + CStr(Now) + " - " + GBasicGBGlobal_definst.GB.VBtoCR(GBasicGBGlobal_definst.GB.ActiveSeasonLabel) + "'")
        End With

        GGlobal.GRI.CR.Set_FFormulas(1, "FRHEditComp='" + Company.Name.VBtoCR + " (" + Company.Code.VBtoCR + ")'")

        ' Without a calendar both dates are shown. With one, only slot 2 is set, to the calendar
        ' code.
        If CalendarCode Is Nothing Then
            GGlobal.GRI.CR.Set_FFormulas(2, "FRHBeginDate='" + GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.EFRHBeginDate), TABUC) + ": " + DateDeb.DateFormatString + "'")
            GGlobal.GRI.CR.Set_FFormulas(3, "FRHEndDate=' " + GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.EFRHEndDate), TABUC) + ": " + DateEnd.DateFormatString + "'")
        Else
            GGlobal.GRI.CR.Set_FFormulas(2, "FRHBeginDate='" + GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.ECalendar), TABUC) + ": " + CalendarCode.Value + "'")
        End If

        ' The filter text is cleared so lines from an earlier report are not repeated. Each
        ' MakeReportFilter call then adds one captioned line for its collection.
        GGlobal.ClearReportFilter()
        GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.EFRHShift), TABUC) + ": ", shifts, False)

        GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.EFRHUser), TABUC) + ": ", Users, False)
        GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.EFRHCashDeskModel), TABUC) + ": ", PVs, False)
        GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.EFRHCashDesk), TABUC) + ": ", CDs, False)
        GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.EFRHPaymentType), TABUC) + ": ", PTypes, False)
        GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.EFRHContractCustomer), TABUC) + ": ", CC, False)
        GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.ELHTCC), TABUC) + ": ", TCC, False)
        ' Only the TC line passes True as the third argument.
        GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.ELHTC), TABUC) + ": ", TC, True)
        GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.ELHC), TABUC) + ": ", C, False)

        ' Each info criterion is listed under its own label rather than a message caption.
        If Not Infos Is Nothing Then
            If Infos.Count > 0 Then
                For cpt = 1 To Infos.Count
                    GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(Infos.Item(cpt).Label.Value, TABUC) + ": ", Infos.Item(cpt))
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets the title, currency and grouping formulas, then opens the configured report file in a
    ''' maximized window. When RTitle is empty, the title is the base caption plus one suffix per
    ''' active level, or the not-detail suffix. Otherwise RTitle is used as is. For example, Detail
    ''' with Date then User gives "base date-suffix user-suffix".
    ''' </summary>
    Public Sub Edit(ByRef destination As Short, ByRef grp1 As GDeclaration.ESaleBookGrpCriteria, ByRef grp2 As GDeclaration.ESaleBookGrpCriteria, _
    ByRef Detail As Boolean, ByRef RTitle As GBasic.GBString, ByRef CalendarCode As GBasic.GBString)

        Dim cr As String = String.Empty
        Dim Change As GBasic.GBDouble = New GBasic.GBDouble
        Dim Res As Short
        Dim nbGrp As Integer = GGlobal.GiveNbGrp(grp1, grp2, grp2)

        If RTitle.Value = String.Empty Then

            GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.EReportTitle)

            If Detail Then
                Select Case grp1
                    Case ESaleBookGrpCriteria.ESBGCDate
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.ETitleDate)
                    Case ESaleBookGrpCriteria.ESBGCShift
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.ETitleShift)
                    Case ESaleBookGrpCriteria.ESBGCUser
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.ETitleUser)
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.ETitleCashDeskModel)
                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.ETitleCashDesk)
                    Case ESaleBookGrpCriteria.ESBGCContractCustomer
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.ETitleContractCustomer)
                    Case ESaleBookGrpCriteria.ESBGCVoucher
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.ETitleVoucher)
                    Case ESaleBookGrpCriteria.ESBGCPaymentType
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.ETitlePaymentType)
                    Case ESaleBookGrpCriteria.ESBGCContractCustomerType
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.LTitleContractCustomerType)
                    Case ESaleBookGrpCriteria.ESBGCContract
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.LTitleContract)
                    Case ESaleBookGrpCriteria.ESBGCContractType
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.LTitleContractType)
                    Case ESaleBookGrpCriteria.ESBGCMoreInfo
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.ETitleMoreInfo)
                End Select
                If nbGrp = 2 Then
                    Select Case grp2
                        Case ESaleBookGrpCriteria.ESBGCDate
                            GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.ETitleDate)
                        Case ESaleBookGrpCriteria.ESBGCShift
                            GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.ETitleShift)
                        Case ESaleBookGrpCriteria.ESBGCUser
                            GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.ETitleUser)
                        Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                            GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.ETitleCashDeskModel)
                        Case ESaleBookGrpCriteria.ESBGCCashdesk
                            GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.ETitleCashDesk)
                        Case ESaleBookGrpCriteria.ESBGCContractCustomer
                            GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.ETitleContractCustomer)
                        Case ESaleBookGrpCriteria.ESBGCVoucher
                            GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.ETitleVoucher)
                        Case ESaleBookGrpCriteria.ESBGCPaymentType
                            GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.ETitlePaymentType)
                        Case ESaleBookGrpCriteria.ESBGCContractCustomerType
                            GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.LTitleContractCustomerType)
                        Case ESaleBookGrpCriteria.ESBGCContract
                            GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.LTitleContract)
                        Case ESaleBookGrpCriteria.ESBGCContractType
                            GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.LTitleContractType)
                        Case ESaleBookGrpCriteria.ESBGCMoreInfo
                            GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.ETitleMoreInfo)
                    End Select
                End If
            Else
                GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.ETitleNotDetail)
            End If
        Else
            GGlobal.GRI.CR.ReportTitle = RTitle.Value
        End If

        GGlobal.GRI.CR.WindowTitle = GGlobal.GRI.CR.ReportTitle

        ' Edit's formulas start at index 6, above the 0–3 that Header fills, and run up to flds +
        ' 15 = 21.
        Dim flds As Short
        flds = 6

        GGlobal.GRI.CR.Set_FFormulas(flds + 0, "FFormat='" + GDataGDGlobal_definst.GD.MainCurrency.CFormat.VBtoCR + "'")
        ' The currency code gets a blank on the side facing the amount. With SymbolFirst "EUR"
        ' becomes "EUR ", otherwise " EUR".
        cr = GDataGDGlobal_definst.GD.MainCurrency.CodeAlpha.VBtoCR
        If GDataGDGlobal_definst.GD.MainCurrency.WithBlank.Value = True Then
            If GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value = True Then
                cr = cr + " "
            Else
                cr = " " + cr
            End If
        End If

        GGlobal.GRI.CR.Set_FFormulas(flds + 1, "FCodeAlpha='" + cr + "'")
        ' Second-currency formulas are only set when a conversion rate is found (Res <> 0). The
        ' rate is rounded to 8 decimals.
        If Not GDataGDGlobal_definst.GD.SecondCurrency Is Nothing Then
            Res = GDataGDGlobal_definst.GD.MainCurrency.FindConvertRateIn(GDataGDGlobal_definst.GD.SecondCurrency, Change)
            If Res <> 0 Then
                GGlobal.GRI.CR.Set_FFormulas(flds + 2, "FSecondFormat='" + GDataGDGlobal_definst.GD.SecondCurrency.CFormat.VBtoCR + "'")
                GGlobal.GRI.CR.Set_FFormulas(flds + 3, "FSecondCodeAlpha='" + GDataGDGlobal_definst.GD.SecondCurrency.CodeAlpha.VBtoCR + "'")
                GGlobal.GRI.CR.Set_FFormulas(flds + 4, "FSecondRate='" + CStr(GBasicGBGlobal_definst.GB.RoundDouble(Change.Value, 8)) + "'")
            End If
        End If

        GGlobal.GRI.CR.Set_FFormulas(flds + 5, "FGH1Amount='" + GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.EFGH1Amount)) + "'")
        GGlobal.GRI.CR.Set_FFormulas(flds + 6, "FGF1Total='" + GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.EFGF1Total)) + "'")
        GGlobal.GRI.CR.Set_FFormulas(flds + 7, "FRFGeneral='" + GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(GVar.ERMessage.EMgpaimi, Label.EFRFGeneral)) + " :'")

        ' The date flags tell the report which levels hold dates. FNbGrp is 0 outside detail mode
        ' whatever grp1/grp2 are.
        If Detail Then
            If grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Then
                GGlobal.GRI.CR.Set_FFormulas(flds + 8, "FIsDate1='1'")
            Else
                GGlobal.GRI.CR.Set_FFormulas(flds + 8, "FIsDate1='0'")
            End If
            If grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate Then
                GGlobal.GRI.CR.Set_FFormulas(flds + 9, "FIsDate2='1'")
            Else
                GGlobal.GRI.CR.Set_FFormulas(flds + 9, "FIsDate2='0'")
            End If

            GGlobal.GRI.CR.Set_FFormulas(flds + 10, "FNbGrp='" + Trim(Str(nbGrp)) + "'")

        Else
            GGlobal.GRI.CR.Set_FFormulas(flds + 10, "FNbGrp='0'")
        End If

        ' IIf yields 1 or 0, which is concatenated into the formula text. The flag is only 1 in
        ' detail mode.
        GGlobal.GRI.CR.Set_FFormulas(flds + 11, "FIsMoreInfo1='" & IIf(grp1 = ESaleBookGrpCriteria.ESBGCMoreInfo And Detail, 1, 0) & "'")
        GGlobal.GRI.CR.Set_FFormulas(flds + 12, "FIsMoreInfo2='" & IIf(grp2 = ESaleBookGrpCriteria.ESBGCMoreInfo And Detail, 1, 0) & "'")

        If CalendarCode Is Nothing = False Then
            GGlobal.GRI.CR.Set_FFormulas(flds + 14, "FCalendarCode='" + CalendarCode.Value + "'")
        Else
            GGlobal.GRI.CR.Set_FFormulas(flds + 14, "FCalendarCode=''")
        End If

        GGlobal.GRI.CR.Set_FFormulas(flds + 15, "FSymbolPlace='" & IIf(GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value, "Before", "After") & "'")

        ' Reads the report file name into cr, reusing that variable. A result of 0 ends Edit
        ' without opening the report.
        Res = GGlobal.Config.ReadString("ReportMIPaymentBook", "Report", String.Empty, cr, False)
        If Res = 0 Then Exit Sub

        ' The report file is looked up under G7Path.
        GGlobal.GRI.CR.ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" + cr

        GGlobal.GRI.CR.WindowState = FormWindowState.Maximized
        GGlobal.GRI.CR.Destination = GUI.GReportViewer.DestinationEnum.crptToWindow
        ' InitCR is called after every setting is in place, and assigning Action = 1 then sends
        ' the report to the window set above.
        GGlobal.GRI.InitCR()
        GGlobal.GRI.CR.Action = 1

    End Sub

    ''' <summary>
    ''' Leaves every shared collection Nothing after construction, including Clients despite its
    ''' initializer. Make must run and create them before FillData reads them.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        Clients = Nothing
        InfoListCodes = Nothing
        InfoListLabels = Nothing
        Col3 = Nothing
        Col5 = Nothing
    End Sub

    'UPGRADE_NOTE: Class_Initialize a été mis à niveau à Class_Initialize_Renamed. Cliquez ici pour en savoir plus.
    Public Sub New()
        MyBase.New()
        ' Runs the initialization above for each new instance.
        Class_Initialize_Renamed()
    End Sub

End Class
