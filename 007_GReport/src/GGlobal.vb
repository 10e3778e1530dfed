' Holds the shared objects of the report layer and the helpers its reports use to read and filter
' data. The label and ticket builders run a query, read each row's label and store it in a keyed
' collection whose key is built from the row's codes, so a report can later turn a code into its
' label with FindLabel. The Make...Limit functions turn a criteria collection, where Egality true
' means include and false means exclude, into a text fragment beginning with AND that the caller
' appends to a WHERE clause, or into an empty string when there is nothing to filter.
' MakeTMPPeriods fills TMP_Periods in the MDB database for FindSalePeriod to read, and the
' MakeReportFilter overloads append rows to TMP_ReportFilter until ClearReportFilter empties it.
' GetCodesInCriterion and ValidateValueInFilter apply the same include and exclude rule in memory.
Imports GBasic
Imports GData

Module GGlobal

#Region "Public Var"
    Public InitOK As Boolean

    Public MMessage As GMMessage
    Public Config As GConfig
    ''' <summary>
    ''' Database used for the temporary tables TMP_Periods and TMP_ReportFilter; dates written to it
    ''' are formatted with MDB.BaseType rather than the report source's base type.
    ''' </summary>
    Public MDB As GMDBDAO

    Public RSHeader As GRSHeader

    ''' <summary>
    ''' Shared report objects, one variable per report kind; nothing in this module assigns or reads
    ''' them.
    ''' </summary>
    Public MRCashState As GMRCashState
    Public MRSSaleBook As GMRSSaleBook
    Public MRSaleBook As GMRSaleBook
    Public MRSTermBook As GMRSTermBook
    Public MRSListPayment As GMRSListPayment
    Public MRListPayment As GMRListPayment
    Public MRCrowdsBook As GMRCrowdsBook
    Public MRTermBook As GMRTermBook
    Public MRSListTerm As GMRSListTerm
    Public MRSCancelBook As GMRSCancelBook
    Public MRSFreeBook As GMRSFreeBook
    Public GRI As GGReport
    Public MRTermPayment As GMRTermPayment
    Public MRSaleCancel As GMRSaleCancel
    Public MRCancelBook As GMRCancelBook
    Public MRFreeBook As GMRFreeBook
    Public MRMoreInfoBook As GMRMoreInfoBook
    Public MRRefUnitBook As GMRRefUnitBook
    Public MRSkiBook As GMRSkiBook
    Public MRStockStateBook As GMRStockStateBook
    Public MRModelStockStateBook As GMRModelStockStateBook
    Public MRModelStockStateBook2 As GMRModelStockStateBook2
    Public MRStockControlBook As GMRStockControlBook
    Public MRTempoDoublon As GMRTempoDoublon
    Public MRTempoBook As GMRTempoBook
    Public MRCardBook As GMRCardBook
    Public MRStartBook As GMRStartBook
    Public MRCheckTicketNumber As GMRCheckTicketNumber
    Public MRMIPaymentBook As GMRMIPaymentBook
    Public MRRecycledKeycard As GMRRecycledKeycard
    Public MRSRecycledKeycard As GMRSRecycledKeycard
    Public MRSupervCashDesks As GMRSupervCashDesks
    Public MRSupervFiles As GMRSupervFiles
    Public MRAnomaliesBook As GMRAnomaliesBook
    Public MRDTAOrders As GMRDTAOrders

    Public Const ADDSTEP As Short = 50

#End Region

#Region "Fonction"


    ''' <summary>
    ''' Read on every access, so it follows the current value of GBDate.StringFormatOfDate instead
    ''' of a copy taken at startup.
    ''' </summary>
    Public ReadOnly Property DATEFORM() As String
        Get
            DATEFORM = GBDate.StringFormatOfDate
        End Get
    End Property

    'Construction des collections de libell((s) prét à l'emploi
    'Ex : ListeCodeprestatin, libelléprestation
    Public Function MakeColLabel(ByRef col As GCollectionGBString, ByVal Company As GBasic.GBString, ByVal grp As GDeclaration.ESaleBookGrpCriteria) As Boolean
        Dim req As String
        Dim rs As GMDBResultSet = Nothing
        ' Contract labels are gathered from several connections, so that grouping is handled by
        ' its own function and returns before col is touched here.
        If grp = GDeclaration.ESaleBookGrpCriteria.ESBGCContract Then
            Return MakeColLabelForContract(col, Company, grp)

        Else
            Dim nrows As Integer
            Dim lab As GBString
            Dim ret As Boolean = True

            ' col is ByRef and is replaced, so whatever the caller passed in is dropped; even the
            ' Case Else path below returns this new, empty collection.
            col = New GCollectionGBString

            ' Each case builds a query that returns a Label column plus the code columns that the
            ' key-building Select further down expects for the same grouping.
            Select Case grp
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCTime
                    req = "SELECT CompanyCode,Code,Label FROM Unit"
                    req = req & " WHERE CompanyCode " & Company.VBtoSQLEgal
                Case GDeclaration.ESaleBookGrpCriteria.ESbGCProduct
                    req = "SELECT CompanyCode,Code,Label FROM ProductType"
                    req = req & " WHERE CompanyCode " & Company.VBtoSQLEgal
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCustomer
                    req = "SELECT CompanyCode,Code,Label FROM CustomerType"
                    req = req & " WHERE CompanyCode " & Company.VBtoSQLEgal
                ' No join condition links the two types beyond the company, so every product type
                ' is paired with every customer type of that company and the label reads "product
                ' customer".
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCProductCustomer
                    req = "SELECT PT.CompanyCode,PT.Code as PTC,CT.Code as CTC,PT.Label+ ' '+ CT.Label as Label"
                    req = req & " FROM ProductType PT,CustomerType CT"
                    req = req & " WHERE PT.CompanyCode " & Company.VBtoSQLEgal
                    req = req & " AND PT.CompanyCode=CT.CompanyCode "
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketType
                    req = "SELECT CompanyCode,Code,Label FROM TGroup "
                    req = req & " WHERE CompanyCode " & Company.VBtoSQLEgal
                    req = req & " AND GroupType_Code " & GDGlobal.GD.GetGroupTypeCode(EGroupTypeCode.ETicketType).VBtoSQLEgal
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicketacc
                    req = "SELECT CompanyCode,Code,Label FROM TGroup "
                    req = req & " WHERE CompanyCode " & Company.VBtoSQLEgal
                    req = req & " AND GroupType_Code " & GDGlobal.GD.GetGroupTypeCode(EGroupTypeCode.EGECTicket).VBtoSQLEgal
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCStatGroup
                    req = "SELECT CompanyCode,Code,Label FROM TGroup "
                    req = req & " WHERE CompanyCode " & Company.VBtoSQLEgal
                    req = req & " AND GroupType_Code " & GDGlobal.GD.GetGroupTypeCode(EGroupTypeCode.EGECStatTicket).VBtoSQLEgal
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCPriceGroup
                    req = "SELECT CompanyCode,Code,Label FROM PriceGroup"
                    req = req & " WHERE CompanyCode " & Company.VBtoSQLEgal
                ' The same concatenated text, accounting date then desk, desk model, user and
                ' position separated by dashes, is selected twice: as Shift, which becomes the
                ' key, and as Label. GB.SQLConverter wraps each column for GA.BaseType so the
                ' concatenation works on that database.
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                    req = "SELECT " & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate"))
                    req = req & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode")
                    req = req & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode")
                    req = req & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode")
                    req = req & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber"))
                    req = req & " AS Shift"
                    req = req & "," & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.AccountingDate"))
                    req = req & "+' '+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskCode")
                    req = req & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.CashDeskModelCode")
                    req = req & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, "CS.UserCode")
                    req = req & "+'-'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "CS.PositionNumber"))
                    req = req & " AS Label"
                    req = req & " FROM CashState AS CS"
                    req = req & " WHERE CompanyCode " & Company.VBtoSQLEgal
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                    req = "SELECT CompanyCode,Code,Name +' '+ Surname as Label"
                    req = req & " FROM Cashier"
                    req = req & " WHERE CompanyCode " & Company.VBtoSQLEgal
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                    req = "SELECT CompanyCode,Code,Label FROM CashDeskModel"
                    req = req & " WHERE CompanyCode " & Company.VBtoSQLEgal
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                    req = "SELECT CompanyCode,Code,Label FROM CashDesk "
                    req = req & " WHERE CompanyCode " & Company.VBtoSQLEgal
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomer
                    req = "SELECT CompanyCode,Code,Name AS Label FROM ContractCustomer "
                    req = req & " WHERE CompanyCode " & Company.VBtoSQLEgal
                ' The item list is the system info list of the free-code kind, looked up through
                ' GD.GetSystemInfoList; the company filter then applies to its items.
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCFreeCode
                    req = "SELECT CompanyCode, Code, Label FROM InfoListItem"
                    req = req & " WHERE InfoList_Code" & New GBasic.GBString(GD.GetSystemInfoList(GData.GDeclaration.EInfoListType.EILTFreeCode).Code).VBtoSQLEgal
                    req = req & " AND CompanyCode " & Company.VBtoSQLEgal
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicket
                    req = "SELECT CompanyCode,Code,MinUnit,Label FROM Ticket"
                    req = req & " WHERE CompanyCode " & Company.VBtoSQLEgal
                    'TD 725 Label Produit Client RU
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCProductCustomerUnit
                    ' Three-way pairing: every product type, customer type and unit of the company
                    ' is combined, and the key below joins all four codes.
                    req = "SELECT PT.CompanyCode, PT.Code as PTC"
                    req = req & ", CT.Code as CTC, U.Code as UC"
                    req = req & ", PT.Label + ' ' + CT.Label + ' ' + U.Label as Label"
                    req = req & " FROM ProductType PT, CustomerType CT, Unit as U"
                    req = req & " WHERE PT.CompanyCode " & Company.VBtoSQLEgal
                    req = req & " AND PT.CompanyCode=CT.CompanyCode"
                    req = req & " AND PT.CompanyCode=U.CompanyCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCUnit
                    req = "SELECT CompanyCode, Code, Label"
                    req = req & " FROM Unit"
                    req = req & " WHERE CompanyCode " & Company.VBtoSQLEgal
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCPaymentType
                    ' This query has no company condition, so payment types of every company are
                    ' read; the key still starts with each row's own CompanyCode.
                    req = "SELECT CompanyCode, Code, Label"
                    req = req & " FROM PaymentType"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCVATRate
                    ' DISTINCT with the rate as Code means a tax that appears in several periods
                    ' with the same rate yields one row per rate and label.
                    req = "SELECT DISTINCT TaxPeriod.Rate as Code, TaxPeriod.Tax_Code + ' ' + Tax.Label as Label"
                    req = req & " ,TaxPeriod.CompanyCode"
                    req = req & " FROM TaxPeriod, Tax"
                    req = req & " WHERE TaxPeriod.CompanyCode" & Company.VBtoSQLEgal
                    req = req & " AND TaxPeriod.CompanyCode=Tax.CompanyCode"
                    req = req & " AND TaxPeriod.Tax_Code = Tax.Code"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCContractCustomerType
                    req = " SELECT CompanyCode, Code, Label"
                    req = req & " FROM InfoListItem"
                    req = req & " WHERE CompanyCode" & Company.VBtoSQLEgal
                    req = req & " AND InfoList_Code" & New GBasic.GBString(GD.GetSystemInfoList(GData.GDeclaration.EInfoListType.EILTContractCustomerType).Code).VBtoSQLEgal
                Case Else
                    ' Groupings not listed return success without any query, leaving col empty.
                    Return True
            End Select

            ' Only the shift grouping runs through GA with a row count; every other grouping goes
            ' through GD.ExecuteQueryWithResultNoNbr.
            If grp = GDeclaration.ESaleBookGrpCriteria.ESBGCShift Then
                ret = GA.ExecuteQueryWithResult(req, rs, nrows)
            Else
                ret = GD.ExecuteQueryWithResultNoNbr(req, rs)
            End If

            If ret Then
                Do While Not rs.EOF
                    lab = New GBasic.GBString
                    lab.SQLToVB(rs.rdoColumns("Label").Value) 'Libellé

                    Dim Code As String
                    ' Keys are "company-code" by default; product-customer adds the customer code,
                    ' ticket adds MinUnit, product-customer-unit adds the unit, and shift uses the
                    ' concatenated text alone. Example: company C1, ticket T5, MinUnit 2 gives
                    ' "C1-T5-2".
                    Select Case grp
                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCProductCustomer
                            'Condensation du code multiple product customer en une variable
                            Code = Trim(rs.rdoColumns("CompanyCode").Value) & "-" & Trim(rs.rdoColumns("PTC").Value) & "-" & Trim(rs.rdoColumns("CTC").Value)

                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCTicket
                            Code = Trim(rs.rdoColumns("CompanyCode").Value) & "-" & Trim(rs.rdoColumns("Code").Value) & "-" & Trim(rs.rdoColumns("MinUnit").Value)

                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCProductCustomerUnit
                            'Condensation du code multiple product customer en une variable
                            Code = Trim(rs.rdoColumns("CompanyCode").Value) & "-" & Trim(rs.rdoColumns("PTC").Value) & "-" & Trim(rs.rdoColumns("CTC").Value) & "-" & Trim(rs.rdoColumns("UC").Value)

                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCShift
                            Code = Trim(rs.rdoColumns("Shift").Value)

                        Case GDeclaration.ESaleBookGrpCriteria.ESBGCVATRate
                            ' Str renders the numeric rate with a leading space for positive
                            ' values and a period as decimal mark, so Trim is needed: rate 5.5 in
                            ' company C1 gives the key "C1-5.5".
                            Code = Trim(rs.rdoColumns("CompanyCode").Value) & "-" & Trim(Str(rs.rdoColumns("Code").Value))

                        Case Else
                            Code = Trim(rs.rdoColumns("CompanyCode").Value) & "-" & Trim(rs.rdoColumns("Code").Value)
                    End Select
                    ' When two rows produce the same key, the first label read is kept and later
                    ' ones are skipped, so repeated shift rows collapse into one entry.
                    If Not col.ExistItem(Code) Then col.Add(lab, Code)
                    rs.MoveNext()
                Loop
                ' The result set is closed only when the query succeeded; on failure the function
                ' returns False with col empty.
                rs.Close()
            End If
            Return ret

        End If
    End Function

    ''' <summary>
    ''' Runs the same Contract query against GD and then against each of GD.GDCBedDay, GD.GDCComm
    ''' and GD.GDCRide that is set, merging all rows into one collection keyed "company-code". The
    ''' first label read for a key wins, so GD's labels take precedence over the other sources. The
    ''' returned value is the result of the last query executed, not a combination of all of them.
    ''' </summary>
    Public Function MakeColLabelForContract(ByRef col As GCollectionGBString, ByVal Company As GBasic.GBString, ByVal grp As GDeclaration.ESaleBookGrpCriteria) As Boolean
        Dim req As String
        Dim rs As GMDBResultSet = Nothing
        Dim nrows As Integer
        Dim lab As GBString
        Dim ret As Boolean = True

        ' col is ByRef and recreated, so entries from an earlier call are not kept.
        col = New GCollectionGBString

        req = " SELECT CompanyCode, Code, Label"
        req = req & " FROM Contract"
        req = req & " WHERE CompanyCode" & Company.VBtoSQLEgal

        ret = GD.ExecuteQueryWithResultNoNbr(req, rs)

        Dim Code As String
        If ret Then
            Do While Not rs.EOF
                lab = New GBasic.GBString
                lab.SQLToVB(rs.rdoColumns("Label").Value) 'Libellé
                Code = Trim(rs.rdoColumns("CompanyCode").Value) & "-" & Trim(rs.rdoColumns("Code").Value)
                If Not col.ExistItem(Code) Then col.Add(lab, Code)
                rs.MoveNext()
            Loop
            rs.Close()
        End If

        ' Each extra source is optional; a Nothing source is skipped without changing ret.
        If GD.GDCBedDay IsNot Nothing Then
            ret = GD.GDCBedDay.ExecuteQueryWithResult(req, rs, nrows)
            If ret Then
                Do While Not rs.EOF
                    lab = New GBasic.GBString
                    lab.SQLToVB(rs.rdoColumns("Label").Value) 'Libellé
                    Code = Trim(rs.rdoColumns("CompanyCode").Value) & "-" & Trim(rs.rdoColumns("Code").Value)
                    If Not col.ExistItem(Code) Then col.Add(lab, Code)
                    rs.MoveNext()
                Loop
                rs.Close()
            End If
        End If

        If GD.GDCComm IsNot Nothing Then
            ret = GD.GDCComm.ExecuteQueryWithResult(req, rs, nrows)
            If ret Then
                Do While Not rs.EOF
                    lab = New GBasic.GBString
                    lab.SQLToVB(rs.rdoColumns("Label").Value) 'Libellé
                    Code = Trim(rs.rdoColumns("CompanyCode").Value) & "-" & Trim(rs.rdoColumns("Code").Value)
                    If Not col.ExistItem(Code) Then col.Add(lab, Code)
                    rs.MoveNext()
                Loop
                rs.Close()
            End If
        End If

        If GD.GDCRide IsNot Nothing Then
            ret = GD.GDCRide.ExecuteQueryWithResult(req, rs, nrows)
            If ret Then
                Do While Not rs.EOF
                    lab = New GBasic.GBString
                    lab.SQLToVB(rs.rdoColumns("Label").Value) 'Libellé
                    Code = Trim(rs.rdoColumns("CompanyCode").Value) & "-" & Trim(rs.rdoColumns("Code").Value)
                    If Not col.ExistItem(Code) Then col.Add(lab, Code)
                    rs.MoveNext()
                Loop
                rs.Close()
            End If
        End If

        Return ret
    End Function

    'Remplit la table TMP_Periods de toutes les périodes qui sont sélectionnées au moment de la saisie
    'du rapport de chiffre d'affaire free sale par date d'opération
    Public Function MakeTMPPeriods(ByRef Company As GBasic.GBString, ByRef CalendarCode As GBString, ByRef reqPeriods As String) As Boolean

        ' Fills TMP_Periods with the user-calendar periods of the given calendar and, in parallel,
        ' builds in reqPeriods a condition on CS.AccountingDate that keeps dates inside any of
        ' those periods; the caller's query must use the alias CS.
        Dim req As String
        Dim ret As Boolean
        Dim rs As GMDBResultSet = Nothing
        Dim i As Short
        Dim StartDate As New GBasic.GBDate
        Dim EndDate As New GBasic.GBDate
        Dim label As New GBasic.GBString

        ' The table is emptied first so periods from an earlier run cannot match in
        ' FindSalePeriod.
        req = "DELETE * FROM TMP_Periods"
        ret = MDB.ExecuteQuery(req)

        If ret Then
            req = "SELECT P.StartDate, P.EndDate, PT.Label as PLabel"
            req = req & " FROM Period as P, PeriodType as PT"
            req = req & " WHERE P.CompanyCode " & Company.VBtoSQLEgal
            req = req & " AND P.Calendar_Type=" & CStr(GData.GDeclaration.EPeriodCalendarType.EPCTUser)
            req = req & " AND P.Calendar_Code " & CalendarCode.VBtoSQLEgal
            req = req & " AND P.CompanyCode=PT.CompanyCode"
            req = req & " AND P.Calendar_Type=PT.Calendar_Type"
            req = req & " AND P.Calendar_Code=PT.Calendar_Code"
            req = req & " AND P.PeriodType_Code=PT.Code"
            ' Only periods of the user calendar type are read, each with the label of its period
            ' type.
            ret = GD.ExecuteQueryWithResultNoNbr(req, rs)
            If ret Then
                ' ret is part of the loop condition, so the loop stops after the first failed
                ' insert and the function returns False.
                Do While Not rs.EOF And ret
                    ' StartDate, EndDate and label are reused for every row; their values are
                    ' turned into SQL text within the same iteration, so reuse does not mix rows.
                    StartDate.Value = CDate(rs.rdoColumns("StartDate").Value)
                    EndDate.Value = CDate(rs.rdoColumns("EndDate").Value)
                    label.Value = Trim(rs.rdoColumns("PLabel").Value)

                    ' i counts periods: the first opens " AND (" and later ones add " OR ". Two
                    ' periods give " AND ((CS.AccountingDate >= s1 AND CS.AccountingDate <= e1) OR
                    ' (CS.AccountingDate >= s2 AND CS.AccountingDate <= e2))".
                    If i = 0 Then
                        reqPeriods = " AND ("
                    Else
                        reqPeriods = reqPeriods & " OR "
                    End If
                    ' The condition is for the report query, so dates use GA.BaseType, while the
                    ' INSERT below targets the MDB table and uses MDB.BaseType.
                    reqPeriods = reqPeriods & "(CS.AccountingDate >= " & StartDate.DateTimeVBtoSQL(GA.BaseType)
                    reqPeriods = reqPeriods & " AND CS.AccountingDate <= " & EndDate.DateTimeVBtoSQL(GA.BaseType)
                    reqPeriods = reqPeriods & ")"

                    req = "INSERT INTO TMP_Periods(StartDate, EndDate, Label)"
                    req = req & " VALUES (" & StartDate.DateTimeVBtoSQL(MDB.BaseType)
                    req = req & "," & EndDate.DateTimeVBtoSQL(MDB.BaseType)
                    req = req & "," & label.VBtoSQL
                    req = req & ")"

                    ret = MDB.ExecuteQuery(req)
                    rs.MoveNext()
                    i = i + 1
                Loop
                rs.Close()
                ' The outer bracket is closed only when at least one period was found; with no
                ' periods reqPeriods is not assigned and keeps the caller's value.
                If i > 0 Then reqPeriods = reqPeriods & ")"
            End If
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Looks up in TMP_Periods the period whose inclusive range contains the date, so
    ''' MakeTMPPeriods must have filled the table first. Success requires at least one row; when
    ''' periods overlap, the first row returned is used. period is assigned only on success,
    ''' otherwise the caller's value is left as it was.
    ''' </summary>
    Public Function FindSalePeriod(ByVal AccountingDate As GBasic.GBDate, ByRef period As GData.GPeriod) As Boolean

        Dim sql As String
        Dim ret As Boolean
        Dim Nbr As Integer
        Dim rs As DAO.Recordset = Nothing

        sql = "SELECT StartDate, EndDate, Label"
        sql = sql & " FROM TMP_Periods"
        sql = sql & " WHERE StartDate<=" & AccountingDate.DateTimeVBtoSQL(MDB.BaseType)
        sql = sql & " AND EndDate>=" & AccountingDate.DateTimeVBtoSQL(MDB.BaseType)

        ' And evaluates both sides, so Nbr is read after the query even when it failed; a zero
        ' count turns a successful query into False.
        ret = MDB.ExecuteQueryWithResult(sql, rs, Nbr) And Nbr > 0

        If ret Then
            period = New GPeriod
            period.StartDate.Value = CDate(rs.Fields("StartDate").Value)
            period.EndDate.Value = CDate(rs.Fields("EndDate").Value)
            ' The period type label is stored in PeriodType_Code, so callers read the label from
            ' that field.
            period.PeriodType_Code.Value = Trim(rs.Fields("Label").Value)
        End If
        ' The recordset is closed whenever it was assigned, including when the query returned no
        ' row.
        If rs IsNot Nothing Then
            rs.Close()
        End If
        Return ret

    End Function

    'Remplissage de la collection de tickets
    Public Function MakeTS(ByVal Company As GBasic.GBString _
   , ByRef Stats As GCollectionGCriteria _
   , ByRef Accs As GCollectionGCriteria _
   , ByRef Types As GCollectionGCriteria _
   , ByRef Tickets As GCollectionGCriteria _
   , ByRef Ts As GBasic.GCollectionGBString _
   ) As Boolean

        ' Fills Ts with the tickets that match the name filter and the group criteria, keyed by
        ' company, code and MinUnit run together with no separator, e.g. C1, T5 and 2 give
        ' "C1T52". Ts is not recreated, so results are added to the caller's collection.
        Dim req As String
        Dim rs As GMDBResultSet = Nothing
        Dim ret As Boolean
        Dim StatsN As New GCollectionGCriteria
        Dim StatsP As New GCollectionGCriteria
        Dim C As GCriteria
        Dim Nc As GCriteria
        Dim T As GBasic.GBString
        Dim Ti As GBasic.GColItem

        Dim Res As New GBasic.GCollection
        Dim Res2 As New GBasic.GCollection
        Dim RES3 As New GBasic.GCollection
        Dim Crt As GBasic.GBString

        ' With no group criteria of any kind, tickets are read directly from Ticket and only the
        ' name filter applies.
        If Accs Is Nothing And Types Is Nothing And Stats Is Nothing Then
            req = "SELECT CompanyCode,Code,MinUnit,Label FROM Ticket"
            req = req & " WHERE CompanyCode " & Company.VBtoSQLEgal
            req = req & MakeTsTicketLabel(Tickets)
            ret = GD.ExecuteQueryWithResultNoNbr(req, rs)
            ' A failed query jumps to Failure and returns False; nothing is added to Ts.
            If Not ret Then GoTo Failure

            Do While Not rs.EOF
                T = New GBasic.GBString
                T.SQLToVB(rs.rdoColumns("Label"))
                Ts.Add(T, Trim(rs.rdoColumns("CompanyCode").Value) & Trim(rs.rdoColumns("Code").Value) & Trim(rs.rdoColumns("MinUnit").Value))
                rs.MoveNext()
            Loop
            rs.Close()
        Else
            Dim crit As GBasic.GBString
            ' The first set is always built with the Accs group type; when Accs is Nothing,
            ' MakeGroupQuery omits the group filter and the set holds every ticket with at least
            ' one GroupTicket row that passes the name filter.
            crit = GD.GetGroupTypeCode(EGroupTypeCode.EGECTicket)
            req = MakeGroupQuery(Company, Tickets, Accs, crit)
            ret = GD.ExecuteQueryWithResultNoNbr(req, rs)

            If ret Then
                Res.Clear()
                Do While Not rs.EOF
                    T = New GBasic.GBString
                    T.SQLToVB(rs.rdoColumns("Label"))
                    Ti = New GBasic.GColItem
                    Ti.Init(T, Trim(rs.rdoColumns("CompanyCode").Value) & Trim(rs.rdoColumns("Code").Value) & Trim(rs.rdoColumns("MinUnit").Value))
                    ret = Res.Add(Ti)
                    ' A failed Add stops reading and leaves ret False, which skips every later
                    ' step.
                    If Not ret Then Exit Do
                    rs.MoveNext()
                Loop
                rs.Close()
            End If

            If ret And Not Types Is Nothing Then
                Dim crit2 As GBasic.GBString
                crit2 = GD.GetGroupTypeCode(EGroupTypeCode.ETicketType)
                ' Type criteria narrow the set: the tickets in the chosen type groups are
                ' intersected with the current set.
                req = MakeGroupQuery(Company, Tickets, Types, crit2)
                ret = GD.ExecuteQueryWithResultNoNbr(req, rs)
                If ret Then
                    Res2.Clear()
                    Do While Not rs.EOF
                        T = New GBasic.GBString
                        T.SQLToVB(rs.rdoColumns("Label"))
                        Ti = New GBasic.GColItem
                        Ti.Init(T, Trim(rs.rdoColumns("CompanyCode").Value) & Trim(rs.rdoColumns("Code").Value) & Trim(rs.rdoColumns("MinUnit").Value))
                        ret = Res2.Add(Ti)
                        If Not ret Then Exit Do
                        rs.MoveNext()
                    Loop
                    rs.Close()
                    Res.MakeIntersectionWith(Res2, RES3)
                    ' RES3 becomes the current set and a fresh collection takes its place, so the
                    ' next intersection or subtraction writes into an empty target.
                    Res = RES3
                    RES3 = New GBasic.GCollection
                End If
            End If

            'Selection des statistiques
            If ret And Not Stats Is Nothing Then
                ' Inclusions go to StatsP as they are; exclusions are cloned with Egality set to
                ' True so the group query selects the tickets to remove, without altering the
                ' caller's criteria.
                For Each C In Stats
                    If C.Egality.Value Then
                        StatsP.Add(C)
                    Else
                        Nc = C.Clone
                        Nc.Egality.Value = True
                        StatsN.Add(Nc)
                    End If
                Next

                'Les statistiques positives sont un sous ensemble de l'or. des codes
                If StatsP.Count > 0 Then
                    ' Tickets in the included statistic groups are intersected with the current
                    ' set.
                    Res2.Clear()
                    Dim crit3 As GBasic.GBString
                    crit3 = GD.GetGroupTypeCode(EGroupTypeCode.EGECStatTicket)
                    req = MakeGroupQuery(Company, Tickets, StatsP, crit3)
                    ret = GD.ExecuteQueryWithResultNoNbr(req, rs)
                    If ret Then
                        Do While Not rs.EOF
                            T = New GBasic.GBString
                            T.SQLToVB(rs.rdoColumns("Label"))
                            Ti = New GBasic.GColItem
                            Ti.Init(T, Trim(rs.rdoColumns("CompanyCode").Value) & Trim(rs.rdoColumns("Code").Value) & Trim(rs.rdoColumns("MinUnit").Value))
                            ret = Res2.Add(Ti)
                            If Not ret Then Exit Do
                            rs.MoveNext()
                        Loop
                        rs.Close()
                    End If
                    If ret Then
                        Res.MakeIntersectionWith(Res2, RES3)
                        Res = RES3
                        RES3 = New GBasic.GCollection
                    End If
                End If
                'Les statistiques négatives sont  les tickets qui ne sont pas dans. Pas facile!!!!
                If StatsN.Count > 0 Then
                    Res2.Clear()
                    Dim crit4 As GBasic.GBString
                    crit4 = GD.GetGroupTypeCode(EGroupTypeCode.EGECStatTicket)
                    ' The name filter is left out here because the subtraction can only remove
                    ' tickets already in the current set, which passed that filter earlier.
                    req = MakeGroupQuery(Company, Nothing, StatsN, crit4)
                    ret = GD.ExecuteQueryWithResultNoNbr(req, rs)
                    If ret Then
                        Do While Not rs.EOF
                            T = New GBasic.GBString
                            T.SQLToVB(rs.rdoColumns("Label"))
                            Ti = New GBasic.GColItem
                            Ti.Init(T, Trim(rs.rdoColumns("CompanyCode").Value) & Trim(rs.rdoColumns("Code").Value) & Trim(rs.rdoColumns("MinUnit").Value))
                            ret = Res2.Add(Ti)
                            If Not ret Then Exit Do
                            rs.MoveNext()
                        Loop
                        rs.Close()
                    End If
                    If ret Then
                        ' Tickets in any excluded statistic group are removed from the current
                        ' set.
                        Res.MakeSubtractionWith(Res2, RES3)
                        Res = RES3
                        RES3 = New GBasic.GCollection
                    End If
                End If
            End If

            ' The final set is copied into Ts only on this path; Ts receives it even when an
            ' earlier step set ret to False.
            Res.GetCollection(Ts)
        End If

        Return ret
Failure:
        Return False
    End Function

    ''' <summary>
    ''' Builds the query shared by every group step of MakeTS, returning the ticket columns that
    ''' MakeTS reads for its key. DISTINCT is needed because a ticket linked to several selected
    ''' groups would otherwise appear once per link. The group type and group code conditions are
    ''' added only when Groups is given.
    ''' </summary>
    Private Function MakeGroupQuery(ByRef Company As GBasic.GBString, ByRef Tickets As GCollectionGCriteria, ByRef Groups As GCollectionGCriteria, ByRef GroupType As GBasic.GBString) As String

        MakeGroupQuery = "SELECT DISTINCT T.CompanyCode,T.Code,T.MinUnit,T.Label"
        MakeGroupQuery = MakeGroupQuery & " FROM Ticket as T, GroupTicket as GT"
        MakeGroupQuery = MakeGroupQuery & " WHERE GT.CompanyCode=T.CompanyCode "
        MakeGroupQuery = MakeGroupQuery & " AND GT.Ticket_Code=T.Code "
        MakeGroupQuery = MakeGroupQuery & " AND GT.Ticket_MinUnit=T.MinUnit "
        MakeGroupQuery = MakeGroupQuery & " AND T.CompanyCode " & Company.VBtoSQLEgal

        MakeGroupQuery = MakeGroupQuery & MakeTsTicketLabel(Tickets)

        If Not Groups Is Nothing Then
            MakeGroupQuery = MakeGroupQuery & " AND GT.Group_Type" & GroupType.VBtoSQLEgal
            MakeGroupQuery = MakeGroupQuery & MakeLimit(Groups, "GT.Group_Code")
        End If

    End Function

    ''' <summary>
    ''' Builds the ticket-name filter on the Code column from the inclusion criteria only;
    ''' exclusions are ignored here. Str receives " AND (" before any term is written, so the result
    ''' is returned only when q shows that at least one inclusion was written; otherwise the
    ''' function returns an empty string.
    ''' </summary>
    Private Function MakeTsTicketLabel(ByRef Tickets As GCollectionGCriteria) As String

        Dim t1 As String
        Dim i As Short
        Dim Str As String = String.Empty
        Dim q As Boolean
        Dim tlab As New GBasic.GBString
        Dim liketest As Boolean

        Dim usage As String
        Dim length As Short

        MakeTsTicketLabel = String.Empty

        If Not Tickets Is Nothing Then
            If Tickets.Count > 0 Then

                Str = Str & " AND ("

                For i = 1 To CShort(Tickets.Count)

                    If Tickets.Item(i).Egality.Value = True Then
                        If q Then Str = Str & " OR "

                        tlab.Value = Tickets.Item(i).Value.Value

                        ' st is the 1-based position of the first "*", or 0 when there is none; it
                        ' is used below to cut the pattern.
                        Dim st As Short = InStr(tlab.Value, "*")

                        If InStr(tlab.Value, "?") <> 0 Or st <> 0 Then
                            liketest = True
                        Else
                            liketest = False
                        End If

                        'La valeur contient une énumération => code du ticket in (   )
                        If InStr(tlab.Value, ",") Then
                            ' A comma-separated value becomes an IN list on the trimmed code,
                            ' built by GB.PrepareTicketEnumCriteria.
                            Str = Str & " RTRIM(Code) IN ( " & GB.PrepareTicketEnumCriteria(tlab.Value) & ")"
                            'Sinon c'est un seul code tickets
                        Else

                            ' A wildcard pattern is shortened to the code length: with short
                            ' codes, a value under 5 characters whose "*" sits before position 4
                            ' is cut just after the star, then at most 3 characters remain. "AB*"
                            ' stays "AB*"; "ABCD*X" becomes "ABC". Long codes follow the same rule
                            ' with 7, 6 and 5.
                            If liketest Then
                                If Not GD.IsLongProductCode Then
                                    length = Len(tlab.Value)
                                    If length < 5 Then
                                        If st < 4 Then tlab.Value = Left(tlab.Value, st)
                                    End If

                                    tlab.Value = Mid(tlab.Value, 1, 3)
                                Else
                                    length = Len(tlab.Value)
                                    If length < 7 Then
                                        If st < 6 Then tlab.Value = Left(tlab.Value, st)
                                    End If

                                    tlab.Value = Mid(tlab.Value, 1, 5)
                                End If

                            Else

                                ' A plain value is passed to GTicketCodeUsage; only its Code, or
                                ' its Usage as text when Code is empty, is kept, so this filter
                                ' compares the code alone.
                                Dim ticketUsage As New GTicketCodeUsage(String.Empty, tlab.Value)

                                If Not String.IsNullOrEmpty(ticketUsage.Code) Then
                                    tlab.Value = ticketUsage.Code
                                Else
                                    tlab.Value = ticketUsage.Usage.ToString
                                End If

                                ticketUsage = Nothing

                            End If

                            tlab.Value = tlab.TranslateLikeCriteria(False)

                            ' The term compares RTRIM(Code) with the translated value through
                            ' GB.CreateSQLLimitation with the positive flag.
                            Str = Str & GB.CreateSQLLimitation(True, " RTRIM(Code) ", tlab.Value)
                        End If

                        'La condition est positive, on ajoute une non négation
                        q = True
                    End If
                Next

                Str = Str & " ) "
            End If
        End If

        If q Then
            MakeTsTicketLabel = Str
        End If

    End Function

    'Construction des libellés avec code pour les groupes
    Function MakeGroupLabel(ByRef Company As GBasic.GBString, ByRef Groups As GCollectionGCriteria _
     , ByRef GroupTickets As GBasic.GCollectionGBString, ByRef GroupTicket As GBasic.GBString) As Boolean

        ' Adds to GroupTickets, for each ticket in the selected groups of the given group type,
        ' the group code under the key company + ticket code + MinUnit, the same key format MakeTS
        ' uses. GroupTickets is not recreated. Any runtime error is recorded in GB.Error and the
        ' function returns False.
        Dim req As String
        Dim rs As GMDBResultSet = Nothing
        Dim label As New GBasic.GBString

        On Error GoTo GerError

        Dim ret As Boolean = True
        Dim str As GBasic.GBString

        req = "SELECT distinct CompanyCode,Ticket_Code,Ticket_MinUnit,Group_Code"
        req = req & " FROM GroupTicket as GT"
        req = req & " WHERE GT.CompanyCode " & Company.VBtoSQLEgal
        req = req & " AND Group_Type " & GroupTicket.VBtoSQLEgal
        ' When Groups is Nothing or empty, MakeLimit adds nothing and every group of that type is
        ' read.
        req = req & MakeLimit(Groups, "GT.Group_Code")

        ret = GD.ExecuteQueryWithResultNoNbr(req, rs)

        If ret Then
            Do While Not rs.EOF
                str = New GBasic.GBString
                str.Value = Trim(rs.rdoColumns("Group_Code").Value)
                GroupTickets.Add(str, Trim(rs.rdoColumns("CompanyCode").Value) & Trim(rs.rdoColumns("Ticket_Code").Value) & Trim(rs.rdoColumns("Ticket_MinUnit").Value))
                rs.MoveNext()
            Loop
            rs.Close()
        End If

        Return ret
GerError:
        GB.Error.InitWithString(Err.Description, , "GGlobal", "MakeGroupLabel")
        Return False
    End Function

    ''' <summary>
    ''' Fills a new dictionary with the number of reference units for each unit and validity of the
    ''' company that uses the given reference unit. Unit keys get the suffix "|**" and validity keys
    ''' get "|" plus the usage on two digits, so a unit and a validity sharing a code stay distinct.
    ''' The return value reflects only the validity query.
    ''' </summary>
    Public Function MakeRefUnits(ByVal Company As GBasic.GBString, ByVal refUnit As GData.GDeclaration.ERefUnit, ByRef RefUnits As Dictionary(Of String, Double)) As Boolean

        Dim req As String
        Dim rs As GMDBResultSet = Nothing

        Dim newrefCode As New GBasic.GBString

        Dim ret As Boolean = True
        Dim newnbref As GBasic.GBDouble

        RefUnits = New Dictionary(Of String, Double)

        req = "SELECT CompanyCode,Code,NumberOfRefUnit"
        req = req & " FROM Unit WHERE CompanyCode " & Company.VBtoSQLEgal
        req = req & " AND RefUnit=" & CStr(refUnit)

        ret = GD.ExecuteQueryWithResultNoNbr(req, rs)

        Dim str As GBasic.GBString
        If ret Then
            Do While Not rs.EOF
                newnbref = New GBasic.GBDouble
                newnbref.SQLToVB(rs.rdoColumns("NumberOfRefUnit").Value)

                newrefCode = New GBasic.GBString()
                newrefCode.SQLToVB(rs.rdoColumns("Code").Value)
                ' str is the same object as newrefCode, so the suffix appended here ends up in the
                ' key added on the next line.
                str = newrefCode
                str.Value = str.Value & "|**"
                ' Dictionary.Add throws on a duplicate key and there is no handler here, so a
                ' repeated key ends the call with an exception.
                RefUnits.Add(newrefCode.Value, newnbref.Value)
                rs.MoveNext()
            Loop
        End If

        If rs IsNot Nothing Then
            rs.Close()
        End If

        req = "SELECT CompanyCode,Code,Usage,NumberOfRefUnit"
        req = req & " FROM Validity WHERE CompanyCode " & Company.VBtoSQLEgal
        req = req & " AND RefUnit=" & CStr(refUnit)

        ret = GD.ExecuteQueryWithResultNoNbr(req, rs)

        If ret Then
            Do While Not rs.EOF
                newnbref = New GBasic.GBDouble
                newnbref.SQLToVB(rs.rdoColumns("NumberOfRefUnit").Value)

                Dim usage As Integer
                newrefCode = New GBasic.GBString()
                newrefCode.SQLToVB(rs.rdoColumns("Code").Value)
                usage = rs.rdoColumns("Usage").Value
                str = newrefCode
                ' Usage 3 gives "03", so code V1 becomes the key "V1|03"; usages of 100 or more
                ' keep all their digits.
                str.Value = str.Value & "|" & usage.ToString("00") 'Integer devient String avec 2 caractères
                RefUnits.Add(newrefCode.Value, newnbref.Value)
                rs.MoveNext()
            Loop
        End If

        If rs IsNot Nothing Then
            rs.Close()
        End If

        Return ret
    End Function

    Public Function MakeInfoLists(ByRef Company As GBasic.GBString, ByRef InfoListCodes As GBasic.GCollectionGBString, ByRef InfoListLabels As GBasic.GCollectionGBString) As Boolean

        Dim req As String
        Dim ret As Boolean
        Dim rs As GMDBResultSet = Nothing

        ' Both collections are recreated, so earlier contents are dropped; on a failed query they
        ' keep whatever had been added before the failure.
        InfoListCodes = New GBasic.GCollectionGBString
        InfoListLabels = New GBasic.GCollectionGBString

        'On imprime tous les groupes qui ont au moins une valeur possible
        'Récuperer les différents rsieing list utilisés par more info
        req = "SELECT Code, InfoListCode"
        req = req & " FROM MoreInfo"
        req = req & " WHERE CompanyCode " & Company.VBtoSQLEgal
        req = req & " AND InfoListCode is not null"

        Dim code As GBasic.GBString

        ret = GD.ExecuteQueryWithResultNoNbr(req, rs)

        If Not ret Then GoTo Failure

        Do While Not rs.EOF
            code = New GBasic.GBString
            code.SQLToVB(rs.rdoColumns("InfoListCode"))
            ' InfoListCodes maps each more-info code to the info list it uses; more-info rows
            ' without a list are left out by the query.
            InfoListCodes.Add(code, Trim(rs.rdoColumns("Code").Value))
            rs.MoveNext()
        Loop
        rs.Close()

        'Regarde les valeurs possibles 
        req = "SELECT ILI.InfoList_Code AS ILICode, ILI.Code, ILI.Label, MI.Code AS MICode"
        req = req & " FROM InfoListItem ILI, MoreInfo MI"
        req = req & " WHERE ILI.CompanyCode " & Company.VBtoSQLEgal
        req = req & " AND MI.CompanyCode " & Company.VBtoSQLEgal
        req = req & " AND ILI.InfoList_Code= MI.InfoListCode"
        req = req & " AND ILI.InfoList_Code= MI.InfoListCode"

        ret = GD.ExecuteQueryWithResultNoNbr(req, rs)

        If Not ret Then GoTo Failure

        Do While Not rs.EOF
            code = New GBasic.GBString
            code.SQLToVB(rs.rdoColumns("Label"))
            ' The label key is the more-info code, list code and item code run together with no
            ' separator.
            InfoListLabels.Add(code, Trim(rs.rdoColumns("MICode").Value) & Trim(rs.rdoColumns("ILICode").Value) & Trim(rs.rdoColumns("Code").Value))
            rs.MoveNext()
        Loop
        rs.Close()

        'Regarde les valeurs possibles de types de ligne PeriodType
        req = "SELECT PT.Calendar_Code AS CCode, PT.Code, PT.Label, MI.Code AS MICode"
        req = req & " FROM PeriodType PT, MoreInfo MI"
        req = req & " WHERE PT.CompanyCode " & Company.VBtoSQLEgal
        req = req & " AND MI.CompanyCode " & Company.VBtoSQLEgal
        ' A more-info code can also point to an individual custom calendar; its period types are
        ' added as possible values under the same key layout, with the calendar code in the list
        ' position.
        req = req & " AND PT.Calendar_Code= MI.InfoListCode"
        req = req & " AND PT.Calendar_Type=" & CStr(GData.GDeclaration.EPeriodCalendarType.EPCTIndiviualCustom)

        ret = GD.ExecuteQueryWithResultNoNbr(req, rs)

        If Not ret Then GoTo Failure

        Do While Not rs.EOF
            code = New GBasic.GBString
            code.SQLToVB(rs.rdoColumns("Label"))
            InfoListLabels.Add(code, Trim(rs.rdoColumns("MICode").Value) & Trim(rs.rdoColumns("CCode").Value) & Trim(rs.rdoColumns("Code").Value))
            rs.MoveNext()
        Loop
        rs.Close()

        Return ret

Failure:
        Return False
    End Function

    ''' <summary>
    ''' Builds conditions on more-info rows aliased SM1, SM2... for sales or PM1, PM2... for
    ''' payments, one alias per run of consecutive items that share the same more-info code. Infos
    ''' must not be Nothing and items of one code need to be adjacent, because j advances each time
    ''' the code changes.
    ''' </summary>
    Public Function MakeMILimit(ByRef Infos As GCollectionGCriteria, ByVal isPaymentMoreInfoLimit As Boolean) As String

        Dim i As Short
        Dim j As Short = 0
        Dim str As String = String.Empty
        Dim Current As New GBasic.GBString 'Contains the code of the m.i
        Dim value As New GBasic.GBString 'Contains the value of the code
        Dim isImBracket As Boolean
        Dim Libi As String = CStr(IIf(Not isPaymentMoreInfoLimit, "SM", "PM"))

        Current.Value = String.Empty
        isImBracket = False

        For i = 1 To CShort(Infos.Count)
            value.Value = Infos(i).Value.Value

            ' Values without commas go through TranslateLikeCriteria; a comma list is passed
            ' unchanged to GB.CreateSQLLimitation.
            If InStr(value.Value, ",") = 0 Then value.Value = value.TranslateLikeCriteria(False)

            If CStr(Infos(i).Criteria.Value) <> Current.Value Then
                j = j + 1
                Current.Value = Infos(i).Criteria.Value

                If isImBracket Then
                    isImBracket = False
                    str = str & ") "
                End If

                ' Example: two inclusions x and y for code A, then an exclusion z for code B, give
                ' "AND SM1.MoreInfoCode matching A AND (SM1.Info matches x OR SM1.Info matches y)
                ' AND SM2.MoreInfoCode matching B AND SM2.Info not matching z".
                str = str & " AND " & Libi & j & ".MoreInfoCode " & Current.VBtoSQLEgal
                If Infos(i).Egality.Value Then
                    isImBracket = True
                    str = str & " AND (" & GB.CreateSQLLimitation(True, Libi & j & ".Info", value.Value)
                Else
                    str = str & " AND " & GB.CreateSQLLimitation(False, Libi & j & ".Info", value.Value)
                End If
            Else
                If Infos(i).Egality.Value Then
                    str = str & " OR " & GB.CreateSQLLimitation(True, Libi & j & ".Info", value.Value)
                Else
                    ' An exclusion within the same code closes any open inclusion bracket and is
                    ' joined with AND.
                    If isImBracket Then
                        isImBracket = False
                        str = str & ") "
                    End If
                    str = str & " AND " & GB.CreateSQLLimitation(False, Libi & j & ".Info", value.Value)
                End If
            End If
        Next

        If isImBracket Then
            isImBracket = False
            str = str & ") "
        End If

        MakeMILimit = str

    End Function

    ''' <summary>
    ''' Lets a value into SQL only when it parses as an invariant-culture number: "12.5" is returned
    ''' trimmed, while "12,5" or "abc" becomes NULL. Under standard SQL null comparison neither "=
    ''' NULL" nor "&lt;&gt; NULL" is true, so such a value matches no row.
    ''' </summary>
    Private Function ToSQLNumber(ByVal value As String) As String
        Dim number As Double
        If Double.TryParse(Trim(value), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, number) Then
            Return Trim(value)
        End If
        Return "NULL"
    End Function

    'Renvoie l'expression pour la requete
    Public Function MakeNumLimit(ByRef Limits As GCollectionGCriteria _
                               , ByRef Criteria As String _
                               ) As String
        ' Builds a numeric filter: inclusions are joined with OR inside a bracket that opens only
        ' when item 1 is an inclusion, and each exclusion closes the bracket and adds "AND col<>
        ' n". Items =1, =2, <>5 give " AND ( col= 1 OR col= 2)  AND col<> 5".
        Dim i As Short
        Dim str As String
        Dim q As Boolean

        MakeNumLimit = String.Empty

        If Not Limits Is Nothing Then
            If Limits.Count > 0 Then

                str = String.Empty
                q = False

                For i = 1 To CShort(Limits.Count)
                    If Limits.Item(i).Egality.Value = True Then
                        q = True
                        If i = 1 Then
                            str = str & " AND ( "
                        Else
                            str = str & " OR "
                        End If
                        str = str & Criteria & "= " & ToSQLNumber(Limits.Item(i).Value.Value)

                    Else
                        If q Then
                            q = False
                            str = str & ") "
                        End If
                        str = str & " AND " & Criteria & "<> " & ToSQLNumber(Limits.Item(i).Value.Value)
                    End If
                Next
                If q Then
                    q = False
                    str = str & ") "
                End If

                MakeNumLimit = str

            End If
        End If
    End Function

    'Renvoie l'expression pour la requete
    Public Function MakeNumLimits(ByRef Limits As GCollectionGCriteria _
        , ByRef Criteria As String _
        ) As String
        ' Same as MakeNumLimit, but each item's value is split on commas and every piece becomes
        ' its own term. Included "1,2" gives " AND (col= 1 OR col= 2) "; excluded "3,4" gives "
        ' AND col<> 3 AND col<> 4".
        Dim i As Short
        Dim j As Integer
        Dim str As String
        Dim q As Boolean

        MakeNumLimits = String.Empty

        If Limits IsNot Nothing Then
            If Limits.Count > 0 Then

                str = String.Empty
                q = False

                For i = 1 To CShort(Limits.Count)
                    Dim splitValues() As String = Limits.Item(i).Value.Value.Split(",")
                    If Limits.Item(i).Egality.Value = True Then
                        q = True

                        For j = 0 To splitValues.Length - 1
                            If i = 1 And j = 0 Then
                                str = str & " AND ("
                            Else
                                str = str & " OR "
                            End If
                            str = str & Criteria & "= " & ToSQLNumber(splitValues(j))
                        Next
                    Else
                        If q Then
                            q = False
                            str = str & ") "
                        End If
                        For j = 0 To splitValues.Length - 1
                            str = str & " AND " & Criteria & "<> " & ToSQLNumber(splitValues(j))
                        Next
                    End If
                Next
                If q Then
                    q = False
                    str = str & ") "
                End If

                MakeNumLimits = str

            End If
        End If
    End Function

    Public Function MakeLimit(ByRef Limits As GCollectionGCriteria _
                              , ByRef Criteria As String _
                              ) As String

        ' Text version of the filter: each item's Egality is passed to GB.CreateSQLLimitation,
        ' which builds the comparison on Criteria. Inclusions are joined with OR in one bracket
        ' opened at item 1; exclusions close it and are joined with AND. Returns an empty string
        ' when Limits is Nothing or empty.
        Dim i As Short
        Dim str As String
        Dim q As Boolean

        MakeLimit = String.Empty

        Dim v As New GBasic.GBString

        If Not Limits Is Nothing Then
            If Limits.Count > 0 Then

                str = String.Empty
                q = False

                For i = 1 To CShort(Limits.Count)

                    v.Value = Limits.Item(i).Value.Value

                    ' Only a value without a comma is translated, so a comma list reaches
                    ' GB.CreateSQLLimitation unchanged.
                    If InStr(v.Value, ",") = 0 Then
                        v.Value = v.TranslateLikeCriteria(False)
                    End If

                    If Limits.Item(i).Egality.Value = True Then
                        q = True
                        If i = 1 Then
                            str = str & " AND ("
                        Else
                            str = str & " OR "
                        End If
                    Else
                        If q Then
                            q = False
                            str = str & ") "
                        End If
                        str = str & " AND "
                    End If
                    str = str & GB.CreateSQLLimitation(Limits.Item(i).Egality.Value, Criteria, v.Value)
                Next
                If q Then
                    q = False
                    str = str & ") "
                End If

                MakeLimit = str

            End If
        End If
    End Function

    'Mise à jour de la construction du filtre sur tickets dans le cas du not in
    Public Function MakeTicketLimit(ByRef Tickets As GCollectionGCriteria) As String

        ' Builds a ticket filter on the columns S.TicketCode and S.TicketUsage, so the caller's
        ' query must use the alias S. Inclusions are ORed in one bracket and exclusions are ANDed,
        ' closing the bracket first. Wildcard and list values are compared with the code followed
        ' by the usage on two digits, so code ABC with usage 3 is seen as "ABC03".
        Dim q As Boolean

        Dim tLab As New GBasic.GBString
        Dim t1 As New GBasic.GBString

        Dim i As Short

        Dim Ext As Boolean
        Dim t2 As String
        Dim str As String = String.Empty

        MakeTicketLimit = String.Empty

        If Not Tickets Is Nothing Then
            If Tickets.Count > 0 Then

                For i = 1 To CShort(Tickets.Count)
                    tLab.Value = Tickets.Item(i).Value.Value

                    If InStr(tLab.Value, "?") <> 0 Or InStr(tLab.Value, "*") <> 0 Then
                        Ext = True
                    Else
                        Ext = False
                    End If

                    If InStr(tLab.Value, ",") = 0 Then
                        If Not Ext Then
                            ' A plain value is split by GTicketCodeUsage: with a code, t1 holds
                            ' the usage and tLab the code; without one, t1 is left empty and the
                            ' usage text is compared with TicketCode alone.
                            Dim ticketUsage As New GTicketCodeUsage(String.Empty, tLab.Value)

                            If Not String.IsNullOrEmpty(ticketUsage.Code) Then
                                t1.Value = ticketUsage.Usage.ToString
                                tLab.Value = ticketUsage.Code
                            Else
                                t1.Value = ticketUsage.Code
                                tLab.Value = ticketUsage.Usage.ToString
                            End If

                            ticketUsage = Nothing
                        End If

                        tLab.Value = tLab.TranslateLikeCriteria(False)
                    End If

                    If Tickets.Item(i).Egality.Value = True Then
                        q = True

                        If i > 1 Then
                            str = str & " OR "
                        Else
                            str = str & " AND ( "
                        End If

                        If InStr(tLab.Value, ",") = 0 Then
                            If Ext Then
                                t2 = " (RTRIM(S.TicketCode)+Right('0'+" & GB.SQLConverter.GCStr(GA.BaseType, "RTRIM(S.TicketUsage)") & ",2))"
                                str = str & GB.CreateSQLLimitation(True, t2, tLab.Value)
                            Else
                                ' A numeric usage makes the term require both the code and that
                                ' usage, so one usage of a ticket can be selected apart from the
                                ' others.
                                If Trim(t1.Value) <> String.Empty And IsNumeric(Trim(t1.Value)) Then
                                    str = str & " ( "
                                    str = str & GB.CreateSQLLimitation(True, "S.TicketCode", tLab.Value)
                                    str = str & " AND S.TicketUsage =" & CStr(CShort(t1.Value)) & " ) "
                                Else
                                    str = str & GB.CreateSQLLimitation(True, "S.TicketCode", tLab.Value)
                                End If
                            End If
                        Else
                            t2 = " (RTRIM(S.TicketCode)+Right('0'+" & GB.SQLConverter.GCStr(GA.BaseType, "RTRIM(S.TicketUsage)") & ",2))"
                            ' A comma list is compared as a whole against the code-plus-usage text
                            ' with IN, built by GB.PrepareEnumCriteria.
                            str = str & t2 & " IN ( " & GB.PrepareEnumCriteria(tLab.Value) & ")"
                        End If

                    Else
                        If q Then str = str & " ) "
                        q = False

                        If InStr(tLab.Value, ",") = 0 Then
                            If Ext Then
                                t2 = " (RTRIM(S.TicketCode)+Right('0'+" & GB.SQLConverter.GCStr(GA.BaseType, "RTRIM(S.TicketUsage)") & ",2))"
                                str = str & " AND "
                                str = str & GB.CreateSQLLimitation(False, t2, tLab.Value)
                            Else
                                If Trim(t1.Value) <> String.Empty And IsNumeric(Trim(t1.Value)) Then
                                    ' An exclusion with a usage wraps the pair in NOT, so only
                                    ' that code and usage combination is removed and the other
                                    ' usages of the code stay.
                                    str = str & " AND ( NOT ( "
                                    str = str & GB.CreateSQLLimitation(True, "S.TicketCode", tLab.Value)
                                    str = str & " AND S.TicketUsage =" & CStr(CShort(t1.Value)) & " ) ) "
                                Else
                                    str = str & " AND "
                                    str = str & GB.CreateSQLLimitation(False, "S.TicketCode", tLab.Value)
                                End If
                            End If
                        Else
                            t2 = " AND (RTRIM(S.TicketCode)+Right('0'+" & GB.SQLConverter.GCStr(GA.BaseType, "RTRIM(S.TicketUsage)") & ",2))"
                            str = str & t2 & " NOT IN ( " & GB.PrepareEnumCriteria(tLab.Value) & ")"
                        End If

                    End If
                Next
                If q Then str = str & " ) "
            End If
        End If

        MakeTicketLimit = str

    End Function

    'Retourne la requete pour les CC liées à une vente
    Function MakeCCLimit(ByRef CCs As GCollectionGCriteria, ByRef Criteria As String) As String

        ' Filter for the CC column in Criteria; it works like MakeLimit except that an inclusion
        ' whose value is the word NULL, in any case and with spaces trimmed, becomes "IS NULL".
        ' Exclusions do not get this case and go through GB.CreateSQLLimitation with the
        ' translated value.
        Dim i As Short
        Dim q As Boolean
        Dim str As String = String.Empty
        Dim tLab As New GBasic.GBString

        MakeCCLimit = String.Empty

        If Not CCs Is Nothing Then
            If CCs.Count > 0 Then

                str = String.Empty
                q = False

                For i = 1 To CShort(CCs.Count)
                    tLab.Value = CCs.Item(i).Value.Value
                    If InStr(tLab.Value, ",") = 0 Then
                        tLab.Value = tLab.TranslateLikeCriteria(False)
                    End If
                    If CCs.Item(i).Egality.Value = True Then
                        q = True
                        If i > 1 Then
                            str = str & " OR "
                        Else
                            str = str & " AND ( "
                        End If

                        If Trim(UCase(CCs.Item(i).Value.Value)) = "NULL" Then
                            str = str & Criteria & " IS NULL "
                        Else
                            str = str & GB.CreateSQLLimitation(True, Criteria, tLab.Value)
                        End If

                    Else
                        If q Then
                            q = False
                            str = str & " )"
                        End If
                        str = str & " AND "
                        str = str & GB.CreateSQLLimitation(False, Criteria, tLab.Value)
                    End If
                Next
                If q Then str = str & " ) "
            End If
        End If

        MakeCCLimit = str

    End Function

    ''' <summary>
    ''' Filters on the position of Criteria relative to CS.FirstAdjustTransaction: a value of "A"
    ''' keeps rows at or after it and any other value keeps rows before it. Rows with a zero
    ''' CS.FirstAdjustTransaction are dropped whenever any criterion is given.
    ''' </summary>
    Function MakeOperationTypeLimit(ByRef OperationTypes As GCollectionGCriteria _
                                  , ByRef Criteria As String _
                                  ) As String
        Dim i As Short
        Dim q As Boolean
        MakeOperationTypeLimit = String.Empty
        Dim str As String
        Dim val As Boolean

        If Not OperationTypes Is Nothing Then
            If OperationTypes.Count > 0 Then

                str = " AND CS.FirstAdjustTransaction <> 0 "
                q = False

                For i = 1 To CShort(OperationTypes.Count)
                    val = (Trim(OperationTypes.Item(i).Value.Value) = "A")
                    If OperationTypes.Item(i).Egality.Value = True Then
                        q = True
                        If i = 1 Then
                            str = str & " AND ("
                        Else
                            str = str & " OR "
                        End If

                        str = str & Criteria & IIf(val, " >=", " <") & " CS.FirstAdjustTransaction "

                    Else
                        If q Then
                            q = False
                            str = str & ") "
                        End If
                        ' An exclusion flips the test, so excluding "A" writes the same "<"
                        ' condition as including any other value.
                        val = Not val
                        str = str & " AND " & Criteria & IIf(val, " >=", " <") & " CS.FirstAdjustTransaction "
                    End If
                Next
                If q Then
                    q = False
                    str = str & ") "
                End If

                MakeOperationTypeLimit = str
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds a filter on a boolean column: each value is converted with CBool and rendered for
    ''' GA.BaseType. Text such as "True", "False" or a number converts; any other text raises an
    ''' error, the handler returns an empty string and the whole filter is dropped.
    ''' </summary>
    Function MakeBooleanLimit(ByVal Bool As GCollectionGCriteria, ByRef Criteria As String) As String

        Dim i As Short
        Dim q As Boolean

        MakeBooleanLimit = String.Empty

        Dim b As New GBasic.GBBoolean
        Dim str As String

        If Not (Bool Is Nothing) Then
            If Bool.Count > 0 Then

                str = String.Empty
                q = False

                For i = 1 To CShort(Bool.Count)
                    On Error GoTo GerError

                    b.Value = CBool(Bool.Item(i).Value.Value)

                    If Bool.Item(i).Egality.Value = True Then
                        q = True
                        If i = 1 Then
                            str = str & " AND ( "
                        Else
                            str = str & " OR "
                        End If
                        str = str & Criteria & "= " & b.VBtoSQL(GA.BaseType)
                    Else
                        If q Then
                            q = False
                            str = str & ") "
                        End If
                        str = str & " AND " & Criteria & "<> " & b.VBtoSQL(GA.BaseType)
                    End If
                Next

                If q Then
                    q = False
                    str = str & ") "
                End If

                MakeBooleanLimit = str
            End If
        End If

        Exit Function
GerError:
        MakeBooleanLimit = String.Empty
    End Function

    ''' <summary>
    ''' Builds a filter on a date or time column: each item's value is split on commas and each
    ''' piece is parsed with Date.TryParse in the current culture. Included "08:00,09:30" gives "
    ''' AND (col = t1 OR col = t2) " with each value rendered by DateVBtoSQL for GA.BaseType;
    ''' exclusions add "AND col&lt;&gt; t" per piece.
    ''' </summary>
    Public Function MakeTimeLimit(ByRef Limits As GCollectionGCriteria _
                              , ByRef Criteria As String _
                              ) As String

        Dim q As Boolean
        Dim i As Short
        Dim ch As String
        Dim d As New GBasic.GBDate

        MakeTimeLimit = String.Empty
        ch = String.Empty

        If Not Limits Is Nothing Then
            If Limits.Count > 0 Then
                For i = 1 To CShort(Limits.Count)
                    Dim splitValues() As String = Limits.Item(i).Value.Value.Split(",")

                    If Limits.Item(i).Egality.Value = True Then
                        q = True
                        For j = 0 To splitValues.Length - 1
                            If i = 1 And j = 0 Then
                                ch = ch & " AND ("
                            Else
                                ch = ch & " OR "
                            End If

                            Dim tryDate As New DateTime
                            If Date.TryParse(splitValues(j), tryDate) Then
                                d.Value = tryDate
                            Else
                                'Si l'utilisateur saisit une heure invalide, on retourne un résultat impossible
                                d.Value = Date.MinValue
                            End If
                            ch = ch & Criteria & " = " & d.DateVBtoSQL(GA.BaseType)
                        Next
                    Else
                        If q Then
                            q = False
                            ch = ch & ") "
                        End If
                        For j = 0 To splitValues.Length - 1
                            Dim tryDate As New DateTime
                            If Date.TryParse(splitValues(j), tryDate) Then
                                d.Value = tryDate
                            Else
                                'Si l'utilisateur saisit une heure invalide, on retourne un résultat impossible
                                d.Value = Date.MinValue
                            End If
                            ch = ch & " AND " & Criteria & "<> " & d.DateVBtoSQL(GA.BaseType)
                        Next
                    End If
                Next
                If q Then
                    q = False
                    ch = ch & ") "
                End If
            End If
        End If
        MakeTimeLimit = ch

    End Function

    'Renvoie une requete donnant toutes les société qui ont les critére contractuels demandés
    'Les critére contractuels sont optionnel
    Public Function MakeContractCustomer(ByRef Company As GBasic.GBString, ByRef Clients As GCollectionGCustomer,
                                         Optional ByRef TCCs As GCollectionGCriteria = Nothing, Optional ByRef TCs As GCollectionGCriteria = Nothing, Optional ByRef Cs As GCollectionGCriteria = Nothing, Optional ByRef CCs As GCollectionGCriteria = Nothing) As Boolean
        ' Adds to Clients one GCustomer for each contract customer of the company that passes the
        ' optional filters, keyed by the trimmed code. Clients is not created here and must exist
        ' beforehand. Codes, customer types and contract codes are filtered as text, contract
        ' types as numbers split on commas. Returns the query result; on failure Clients is
        ' unchanged.
        Dim C As GCustomer
        Dim item = New GBasic.GBString
        Dim req As String
        Dim rss As GMDBResultSet = Nothing
        Dim ret As Boolean = False

        Dim check As New GInfoListItem
        req = "SELECT CompanyCode,Code,Name,CustomerType"
        req = req & ",ContractType,Contract_Code"
        req = req & " FROM ContractCustomer"
        req = req & " WHERE CompanyCode" & Company.VBtoSQLEgal

        If CCs IsNot Nothing Then
            req = req & MakeLimit(CCs, "Code")
        End If
        If TCCs IsNot Nothing Then
            req = req & MakeLimit(TCCs, "CustomerType")
        End If
        If TCs IsNot Nothing Then
            req = req & MakeNumLimits(TCs, "ContractType")
        End If
        If Cs IsNot Nothing Then
            req = req & MakeLimit(Cs, "Contract_Code")
        End If
        ret = GD.ExecuteQueryWithResultNoNbr(req, rss)
        If ret Then

            Do While Not rss.EOF
                C = New GCustomer
                C.CompanyCode.SQLToVB(rss.rdoColumns("CompanyCode").Value)
                C.Code.SQLToVB(rss.rdoColumns("Code").Value)
                C.Name.SQLToVB(rss.rdoColumns("Name").Value)
                C.CustomerType.SQLToVB(rss.rdoColumns("CustomerType").Value)
                C.ContractType = rss.rdoColumns("ContractType").Value
                C.ContractCode.SQLToVB(rss.rdoColumns("Contract_Code").Value)
                Clients.Add(C, Trim(rss.rdoColumns("Code").Value))
                rss.MoveNext()
            Loop
            rss.Close()
        End If
        Return ret
    End Function

    'TD 896 should not sum tickets costs in catering
    Public Function MakeTicketNumberLimit(ByRef Limits As GCollectionGCriteria _
                                          , ByRef Criteria As String _
                                          ) As String
        ' Matches a ticket number against the block of numbers a sale row covers: n matches when n
        ' >= Criteria and n < Criteria + ABS(S.TicketQuantity). A row starting at 100 with
        ' quantity 3 covers 100, 101 and 102, so 102 matches and 103 does not. ABS gives a
        ' negative quantity the same size of block, and the caller's query must use the alias S.
        Dim i As Short
        Dim str As String
        Dim q As Boolean
        Dim v As New GBasic.GBString
        MakeTicketNumberLimit = String.Empty

        If Not Limits Is Nothing Then
            If Limits.Count > 0 Then

                str = String.Empty
                q = False

                For i = 1 To CShort(Limits.Count)

                    v.Value = Limits.Item(i).Value.Value
                    Dim splitValues() As String = Limits.Item(i).Value.Value.Split(",")

                    If Limits.Item(i).Egality.Value = True Then
                        q = True

                        For j = 0 To splitValues.Length - 1
                            If i = 1 And j = 0 Then
                                str = str & " AND ("
                            Else
                                str = str & " OR "
                            End If
                            str = str & "(" & ToSQLNumber(splitValues(j)) & " >= " & Criteria & " AND "
                            str = str & ToSQLNumber(splitValues(j)) & " < " & Criteria & " + ABS(S.TicketQuantity))"
                        Next
                    Else
                        If q Then
                            q = False
                            str = str & " )"
                        End If
                        For j = 0 To splitValues.Length - 1
                            ' An exclusion writes NOT around the same range test, so a row is
                            ' dropped when its block contains the number.
                            str = str & " AND NOT (" & ToSQLNumber(splitValues(j)) & " >= " & Criteria & " AND "
                            str = str & ToSQLNumber(splitValues(j)) & " < " & Criteria & " + ABS(S.TicketQuantity))"
                        Next
                    End If
                Next
                If q Then
                    str = str & " ) "
                End If
                MakeTicketNumberLimit = str
            End If
        End If
    End Function

    'Renvoie le libellé d'une validité ou d'une unité
    Public Function FindBestValidityLabel(ByVal CompanyCode As String, ByVal Code As String, ByVal Usage As Integer) As String
        Dim validity As GValidity
        Dim unit As GUnit

        validity = GDataProxy.GetValidity(New GBasic.GBString(CompanyCode), New GBasic.GBString(Code), Usage)
        If Not validity Is Nothing Then
            Return validity.Label.Value
        End If

        unit = GDataProxy.GetUnit(New GBasic.GBString(CompanyCode), New GBasic.GBString(Code))
        If Not unit Is Nothing Then
            Return unit.Label.Value
        End If

        Return String.Empty

    End Function

    ''' <summary>
    ''' Returns the label stored under Key, or an empty string when the key is absent; Col must not
    ''' be Nothing.
    ''' </summary>
    Public Function FindLabel(ByVal Col As GBasic.GCollectionGBString, ByVal Key As String) As String

        Dim item As New GBasic.GBString

        item = Col.FindItem(Key)

        If item Is Nothing Then Return String.Empty

        Return item.Value
    End Function

    ''' <summary>
    ''' Writes the text to the PalNull panel and does nothing when no status bar is given.
    ''' </summary>
    Public Sub DisplayStatus(ByVal StatusBar As GUI.GStatusBar, ByVal status As String)
        If Not StatusBar Is Nothing Then
            StatusBar.State(GUI.GDeclaration.StatusPanels.PalNull, status)
        End If
    End Sub


    ''' <summary>
    ''' Counts how many different grouping criteria are among the three. With exactly two distinct
    ''' values and grp1 equal to grp2, the ByRef grp2 is set to grp3, so the caller's first two
    ''' slots hold the two distinct values. (A,A,B) returns 2 and grp2 becomes B; (A,B,A) returns 2
    ''' and grp2 stays B; (A,B,C) returns 3.
    ''' </summary>
    Public Function GiveNbGrp(ByVal grp1 As GDeclaration.ESaleBookGrpCriteria, ByRef grp2 As GDeclaration.ESaleBookGrpCriteria, ByVal grp3 As GDeclaration.ESaleBookGrpCriteria) As Integer
        If grp1 = grp2 And grp2 = grp3 And grp1 = grp3 Then
            GiveNbGrp = 1
        ElseIf grp1 = grp2 Or grp2 = grp3 Or grp1 = grp3 Then
            GiveNbGrp = 2
            If grp1 = grp2 Then grp2 = grp3
        Else
            GiveNbGrp = 3
        End If
    End Function

    ''' <summary>
    ''' A database null becomes an empty string; any other value is converted to text and trimmed.
    ''' </summary>
    Public Function TrimObj(ByVal obj As Object) As String
        If GBasic.GGBasic.IsDBValueNull(obj) Then Return String.Empty
        Return Trim(obj)
    End Function

    ''' <summary>
    ''' Turns a comma-separated list of contract type numbers into their message labels joined with
    ''' ", ": "1, 3" gives the label of type 1, then ", ", then the label of type 3. Each piece goes
    ''' through CInt without a handler, so non-numeric text raises an error to the caller.
    ''' </summary>
    Private Function GetContractTypeLabels(ByVal XValue As String) As String
        Dim Label As String = String.Empty
        Dim strArray() As String
        If Not String.IsNullOrEmpty(XValue) Then
            strArray = XValue.Split(",")
            If strArray IsNot Nothing AndAlso strArray.Length > 0 Then
                Dim array(strArray.Length - 1) As String
                For i As Integer = 0 To strArray.Length - 1
                    array(i) = Trim(strArray(i))
                    If Not String.IsNullOrEmpty(Label) Then
                        Label &= ", "
                    End If
                    Label &= GD.MMessage.FindMessage(GData.GDeclaration.DefMsg.DCompanyContractType, CInt(Trim(strArray(i))))
                Next
            End If
        End If
        Return Label
    End Function

    ''' <summary>
    ''' The MakeReportFilter overloads only insert, so rows stay in TMP_ReportFilter until this
    ''' runs.
    ''' </summary>
    Public Function ClearReportFilter() As Boolean
        Dim req As String = "DELETE FROM TMP_ReportFilter"
        Return GGlobal.MDB.ExecuteQuery(req)
    End Function

    ''' <summary>
    ''' Writes one TMP_ReportFilter row per criterion, named filterLabel, with the value "name
    ''' (value)" and "[-] " in front of the value for exclusions: name Ticket, value ABC, excluded
    ''' gives "Ticket ([-] ABC)". With ContractType set, the type numbers are replaced by their
    ''' labels. A Nothing or empty collection writes nothing and returns True.
    ''' </summary>
    Public Function MakeReportFilter(ByVal filterLabel As String, ByVal criterion As GCollectionGCriteria, Optional ByRef ContractType As Boolean = False) As Boolean

        Dim req As String
        Dim ret As Boolean = True
        If criterion IsNot Nothing AndAlso criterion.Count > 0 Then

            For Each Crt As GCriteria In criterion
                Dim FName As New GBasic.GBString(filterLabel)
                Dim equalSignSymbol As String = IIf(Crt.Egality.Value, String.Empty, "[-] ")
                Dim FValue As New GBasic.GBString
                If Not ContractType Then
                    FValue.Value = Crt.Name.Value & " (" & equalSignSymbol & Crt.Value.Value & ")"
                Else
                    FValue.Value = Crt.Name.Value & " (" & equalSignSymbol & GetContractTypeLabels(Crt.Value.Value) & ")"

                End If
                ' The text is cut to 200 characters after it is composed, so long values lose
                ' their closing bracket.
                FValue.Value = Left(FValue.Value, 200)

                req = "INSERT INTO TMP_ReportFilter(FName, FValue)"
                req &= " VALUES (" & FName.VBtoSQL
                req &= "," & FValue.VBtoSQL
                req &= ")"

                ret = GGlobal.MDB.ExecuteQuery(req)
                ' Writing stops at the first failed insert and returns False; rows already
                ' inserted stay.
                If Not ret Then Exit For
            Next
        End If
        Return ret
    End Function

    Public Function MakeReportFilter(ByVal filterLabel As String, ByVal criteria As GCriteria) As Boolean

        Dim req As String
        Dim ret As Boolean = True
        If criteria IsNot Nothing Then
            Dim FName As New GBasic.GBString(filterLabel)
            Dim equalSignSymbol As String = IIf(criteria.Egality.Value, String.Empty, "[-] ")
            ' The value is cut to 200 characters before the name is added and the whole text is
            ' cut again, so the result never exceeds 200 characters.
            Dim FValue As New GBasic.GBString(criteria.Name.Value & " (" & equalSignSymbol & Left(criteria.Value.Value, 200) & ")")
            FValue.Value = Left(FValue.Value, 200)

            req = "INSERT INTO TMP_ReportFilter(FName, FValue)"
            req = req & " VALUES (" & FName.VBtoSQL
            req = req & "," & FValue.VBtoSQL
            req = req & ")"

            ret = GGlobal.MDB.ExecuteQuery(req)
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Writes a row with the given value cut to 200 characters, without the name and sign
    ''' formatting of the criteria overloads.
    ''' </summary>
    Public Function MakeReportFilter(ByVal filterLabel As String, ByVal value As String) As Boolean
        Dim req As String
        Dim ret As Boolean = True

        req = "INSERT INTO TMP_ReportFilter(FName, FValue)"
        req &= " VALUES (" & New GBasic.GBString(filterLabel).VBtoSQL
        req &= "," & New GBasic.GBString(Left(value, 200)).VBtoSQL
        req &= ")"

        ret = GGlobal.MDB.ExecuteQuery(req)
        Return ret
    End Function

    ''' <summary>
    ''' Splits the criterion value on commas, trims and upper-cases each piece and drops repeats: "
    ''' ab, AB ,c" gives AB and C. Returns Nothing when the criterion or its value is empty; empty
    ''' pieces between commas are kept as an empty code.
    ''' </summary>
    Private Function GetCodesInCriteria(ByVal criteria As GCriteria) As List(Of String)
        Dim result As List(Of String) = Nothing

        If criteria IsNot Nothing AndAlso Not String.IsNullOrEmpty(criteria.Value.Value) Then
            Dim valueList() As String

            valueList = criteria.Value.Value.Split(",")
            If valueList IsNot Nothing AndAlso valueList.Length > 0 Then
                result = New List(Of String)
                For i As Integer = 0 To valueList.Length - 1
                    Dim currentValue As String = Trim(valueList(i)).ToUpper()
                    If Not result.Contains(currentValue) Then
                        result.Add(currentValue)
                    End If
                Next
            End If
        End If

        Return result

    End Function

    ''' <summary>
    ''' Splits all criteria into a list of included codes and a list of excluded codes, both
    ''' upper-cased and without repeats. The lists are recreated on each call, so they are never
    ''' Nothing on return.
    ''' </summary>
    Public Sub GetCodesInCriterion(ByVal criterion As GCollectionGCriteria, ByRef criteriaCodesEqual As List(Of String), ByRef criteriaCodesNotEqual As List(Of String))

        criteriaCodesEqual = New List(Of String)
        criteriaCodesNotEqual = New List(Of String)

        If criterion IsNot Nothing AndAlso criterion.Count > 0 Then
            For Each crit As GCriteria In criterion
                Dim criteriaCodes As List(Of String) = GetCodesInCriteria(crit)

                If criteriaCodes IsNot Nothing AndAlso criteriaCodes.Count > 0 Then
                    For Each codeValue As String In criteriaCodes
                        If crit.Egality.Value Then
                            If Not criteriaCodesEqual.Contains(codeValue) Then
                                criteriaCodesEqual.Add(codeValue)
                            End If
                        Else
                            If Not criteriaCodesNotEqual.Contains(codeValue) Then
                                criteriaCodesNotEqual.Add(codeValue)
                            End If
                        End If

                    Next
                End If
            Next
        End If


    End Sub

    ''' <summary>
    ''' A value passes when the include list is empty or contains it and the exclude list does not
    ''' contain it. Contains is case-sensitive while the lists hold upper-cased, trimmed codes, so
    ''' with include A and B, "A" passes but "a" and "C" fail.
    ''' </summary>
    Public Function ValidateValueInFilter(ByVal value As String, ByVal criteriaCodesEqual As List(Of String), ByVal criteriaCodesNotEqual As List(Of String)) As Boolean
        Dim result As Boolean = True

        If (criteriaCodesEqual IsNot Nothing AndAlso criteriaCodesEqual.Count > 0 AndAlso Not criteriaCodesEqual.Contains(value)) OrElse (criteriaCodesNotEqual IsNot Nothing AndAlso criteriaCodesNotEqual.Count > 0 AndAlso criteriaCodesNotEqual.Contains(value)) Then
            result = False
        End If

        Return result
    End Function

#End Region

End Module
