' Builds a stock control book report. For each paper code it gives the quantity taken from stock,
' the quantity printed on sale supports and the unprinted quantity, optionally split by one or two
' grouping criteria, and writes these as GRStockControlBook rows that the report engine then
' shows. Make rebuilds two work tables, QStockUsed from Stock and QStockPrinted from SaleSupport,
' each filtered by company, accounting-date range and the criteria collections, then merges them
' into one result set. MakePaper and FillData turn codes into labels through the LabelPapers, Col2
' and Col4 fields while the rows are written. Header starts with a Reset of the report engine,
' which Edit does not do, so Header comes before Edit; Edit sets the title and formulas and
' launches the report.
Imports GBasic
Imports GData
Imports GAccount
Imports GDeclaration

''' <summary>
''' The three label collections are instance fields: Make fills them and FillData reads them while
''' the rows of the same Make call are written.
''' </summary>
Public Class GReportStockControlBook
    ''' <summary>
    ''' Widths passed to GB.Tabul in Header. TABU is used for the company and begin-date labels, and
    ''' TABUP for the end-date label.
    ''' </summary>
    Const TABU As Short = 19
    Const TABUP As Short = 10
    ''' <summary>
    ''' Label slots for the report. As with any Visual Basic enum without explicit values, members
    ''' are numbered from 0 in declaration order, so inserting a member shifts the number of every
    ''' member after it.
    ''' </summary>
    Private Enum ELabel
        ELTitle
        ELHQuantityUsed
        ELHQuantityPrinted
        ELHQuantityLost
        ELHRange
        ELGeneral
        ELHCompany
        ELHPaper
        ELHCashDesk
        ELHCashDeskModel
        ELHUser
        ELHCashState
        ELTotal
        LTitleDate
        LTitleUser
        LTitleCashDeskModel
        LTitleCashDesk
        LTitleCashState
        LTitleDate2
        LTitleUser2
        LTitleCashDeskModel2
        LTitleCashDesk2
        LTitleCashState2
        ELHQtyNPr
    End Enum
    ''' <summary>
    ''' Paper labels keyed by paper code. MakePaper replaces the collection on each Make, and the
    ''' row loop in Make reads it to decide which rows are written.
    ''' </summary>
    Dim LabelPapers As Collection
    ''' <summary>
    ''' Label list for the first group level. GGlobal.MakeColLabel fills it in Make, and FillData
    ''' searches it for user, cash desk model and cash desk codes.
    ''' </summary>
    Dim Col2 As GBasic.GCollectionGBString = New GBasic.GCollectionGBString
    ''' <summary>
    ''' Label list for the second group level. It is filled only when nbGrp is 2, and FillData uses
    ''' it for Col3 and Col4.
    ''' </summary>
    Dim Col4 As GBasic.GCollectionGBString = New GBasic.GCollectionGBString

    ''' <summary>
    ''' Rebuilds the report rows for one company and date range. The steps run in a fixed order: old
    ''' rows are deleted, QStockUsed is rebuilt, QStockPrinted is rebuilt, the two are merged by one
    ''' query, labels are loaded, then one report row is written per merged row that has a paper
    ''' label. Returns False as soon as either INSERT, the merge query, the paper load, a label list
    ''' or a row write fails. The deleted rows and work tables are left as they are at that point.
    ''' </summary>
    Public Function Make( _
ByRef Company As GBasic.GBString, _
ByRef UICompany As GBasic.GBString, _
ByRef Users As GCollectionGCriteria, _
ByRef CDs As GCollectionGCriteria, _
ByRef PVs As GCollectionGCriteria, _
ByRef Papers As GCollectionGCriteria, _
ByRef CSs As GCollectionGCriteria, _
ByRef DateDeb As GBasic.GBDate, _
ByRef DateEnd As GBasic.GBDate, _
ByRef grp1 As ESaleBookGrpCriteria, _
ByRef grp2 As ESaleBookGrpCriteria, _
ByRef Detail As Boolean, _
ByRef range As Boolean, _
StatusBar As GUI.GStatusBar) As Boolean

        Dim rs As GMDBResultSet = Nothing
        Dim SQL As String
        Dim SQL1 As String
        Dim rrs As GRStockControlBook = New GRStockControlBook
        Dim DB_OK As Boolean
        Dim Date1 As GBasic.GBDate = New GBasic.GBDate
        Dim S1 As GBasic.GBString = New GBasic.GBString
        Dim i As Short
        Dim flagPar As Boolean
        Dim cptRandam As Integer
        Dim ok As Boolean

        Dim nbGrp As Integer 'Number of group

        ' nbGrp decides whether grp2 takes part. The grp1 columns depend on Detail alone, while
        ' grp2 columns are added only where nbGrp is 2. Forcing nbGrp to 0 without Detail keeps
        ' grp2 out of every query and out of the row loop.
        nbGrp = GiveNbGrp(grp1, grp2, grp2)

        If Detail = False Then
            nbGrp = 0
        End If

        ' The status bar shows message (0,4) followed by "..." while the old report rows are
        ' deleted and both work tables are built. It is replaced once the merge phase starts.
        StatusBar.State(1, MMessage.FindMessage(0, 4) & "...")

        'DELETE old records
        DB_OK = MRStockControlBook.DeleteAllGRStockControlBook(True)

        ' The DROP result goes into ok, which is never tested, so a table missing on a first run
        ' does not stop the build. The CREATE result below is treated the same way; only the
        ' INSERT results decide whether Make goes on.
        ok = GAccountGAGlobal_definst.GA.ExecuteQuery("DROP TABLE QStockUsed")
        ' QStockUsed receives one row per paper code and group key. QtyUsed and NPrQty are int
        ' columns for the two stock sums.
        SQL = "CREATE" & " TABLE QStockUsed ("
        SQL = SQL & "PaperCode varchar(5)"
        SQL = SQL & ", QtyUsed int"
        SQL = SQL & ", NPrQty int"
        ' The column list must match the SELECT list of the INSERT below in number and order,
        ' because INSERT INTO ... SELECT without a column list fills columns by position. Each
        ' grouping adds one column: a datetime for date, a char(5) code for user, cash desk model
        ' or cash desk, and a char(34) text for the shift key.
        If Detail Then
            'First Group
            Select Case grp1
                Case ESaleBookGrpCriteria.ESBGCDate
                    SQL = SQL & ", AccountingDate datetime"
                Case ESaleBookGrpCriteria.ESBGCUser
                    SQL = SQL & ", UserCode char(5)"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    SQL = SQL & ", CashDeskModelCode char(5)"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    SQL = SQL & ", CashDeskCode char(5)"
                Case ESaleBookGrpCriteria.ESBGCShift
                    SQL = SQL & ", CashState char(34)"
            End Select
            'Second Group...
            If nbGrp = 2 Then
                ' The second group adds its column after the first group's column. The merge query
                ' relies on the same names existing in both work tables.
                Select Case grp2
                    Case ESaleBookGrpCriteria.ESBGCDate
                        SQL = SQL & ", AccountingDate datetime"
                    Case ESaleBookGrpCriteria.ESBGCUser
                        SQL = SQL & ", UserCode char(5)"
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        SQL = SQL & ", CashDeskModelCode char(5)"
                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        SQL = SQL & ", CashDeskCode char(5)"
                    Case ESaleBookGrpCriteria.ESBGCShift
                        SQL = SQL & ", CashState char(34)"
                End Select
            End If
        End If
        SQL = SQL & ")"

        ok = GAccountGAGlobal_definst.GA.ExecuteQuery(SQL)

        ' The INSERT has no column list, so the SELECT must give PaperCode, the two sums and the
        ' group columns in the same order as the CREATE above.
        SQL = "" & "INSERT" & " INTO" & " QStockUsed "
        ' sum() over each group gives QtyUsed from Stock.Quantity and NPrQty from
        ' Stock.NoPrintedQuantity. For example, two stock lines of 100 and 50 for the same paper
        ' and group key give a single row with QtyUsed 150.
        SQL = SQL & " SELECT PaperCode, sum(ST.Quantity) as QtyUsed, sum(ST.NoPrintedQuantity) as NPrQty"
        If Detail = True Then
            'First Group
            Select Case grp1
                Case ESaleBookGrpCriteria.ESBGCDate
                    SQL = SQL & ", CS.AccountingDate as AccountingDate"
                Case ESaleBookGrpCriteria.ESBGCUser
                    SQL = SQL & ", CS.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    SQL = SQL & ", CS.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    SQL = SQL & ", CS.CashDeskCode"
                Case ESaleBookGrpCriteria.ESBGCShift
                    ' For shift grouping the key is one text built in SQL. It is the accounting
                    ' date formatted with DATEFORM, a space, then the trimmed user code, cash desk
                    ' model code, cash desk code and position number joined by hyphens, as in date
                    ' text, ' ', 'U1-M2-D3-4'. GCStr turns the position number into text so it can
                    ' be concatenated. FillData later splits the key at its first space, so a
                    ' space inside the DATEFORM text would cut the date short.
                    SQL = SQL & "," & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate", DATEFORM)
                    SQL = SQL & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                    SQL = SQL & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                    SQL = SQL & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                    SQL = SQL & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                    SQL = SQL + " as CashState"

            End Select
            'Second Group...
            If nbGrp = 2 Then
                Select Case grp2
                    Case ESaleBookGrpCriteria.ESBGCDate
                        SQL = SQL & ",CS.AccountingDate as AccountingDate"
                    Case ESaleBookGrpCriteria.ESBGCUser
                        SQL = SQL & ", CS.UserCode"
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        SQL = SQL & ", CS.CashDeskModelCode"
                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        SQL = SQL & ", CS.CashDeskCode"
                    Case ESaleBookGrpCriteria.ESBGCShift
                        SQL = SQL & "," & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate", DATEFORM)
                        SQL = SQL & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                        SQL = SQL & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                        SQL = SQL & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                        SQL = SQL & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                        SQL = SQL + " as CashState"
                End Select
            End If
        End If
        ' Stock and CashState are joined in the WHERE clause on the cash state's internal
        ' reference and company code. Stock lines without a matching cash state therefore drop out
        ' of the sums.
        SQL = SQL & " FROM Stock as ST, CashState as CS"
        SQL = SQL & " WHERE ST.PaperCompanyCode " & Company.VBtoSQLEgal
        SQL = SQL & " AND CS.InternalRef=ST.CashState_InternalRef"
        SQL = SQL & " AND CS.CompanyCode=ST.CashState_CompanyCode"
        ' Both bounds are inclusive (>= and <=) and apply to the cash state's accounting date, not
        ' to any date on the stock line.
        SQL = SQL & " AND CS.AccountingDate>=" & DateDeb.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
        SQL = SQL & " AND CS.AccountingDate<=" & DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
        ' On the used side, the user, cash desk and cash desk model restrictions come from
        ' MakeLimit, while the printed query below builds the same restrictions with explicit
        ' loops. A change to one side has to be matched on the other, or the two work tables will
        ' be filtered differently before they are merged.
        SQL = SQL + MakeLimit(Users, "CS.UserCode")
        ' Cash Desk
        SQL = SQL + MakeLimit(CDs, "CS.CashDeskCode")
        ' CashDeskModel
        SQL = SQL + MakeLimit(PVs, "CS.CashDeskModelCode")

        'CashState criteria
        Dim maxCSs As Short
        ' Cash state criteria are matched against the same composed key as the shift grouping.
        ' Equality criteria starting at the first item are ORed inside one bracket opened by ' AND
        ' ('. A non-equality criterion closes any open bracket and is ANDed. Example with items
        ' A(=), B(=), C(<>): ' AND (' + limit A + ' OR ' + limit B + ') ' + 'AND ' + limit C.
        ' flagPar tracks the open bracket and is shared by every criteria loop in Make; each loop
        ' closes the bracket at its end, so flagPar is False when the next loop starts.
        If Not CSs Is Nothing Then
            If CSs.Count > 0 Then
                maxCSs = CSs.Count
                For i = 1 To maxCSs
                    ' S1 is reused for every criterion. The raw value is passed through
                    ' TranslateLikeCriteria before CreateSQLLimitation turns it into a condition.
                    S1.Value = CSs.Item(i).Value.Value
                    S1.Value = S1.TranslateLikeCriteria(False)
                    If CSs.Item(i).Egality.Value = True Then
                        flagPar = True
                        If i = 1 Then
                            SQL = SQL & " AND ("
                        Else
                            SQL = SQL & " OR "
                        End If
                        SQL1 = GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate", DATEFORM)
                        SQL1 = SQL1 & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                        SQL1 = SQL1 & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                        SQL1 = SQL1 & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                        SQL1 = SQL1 & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                        ' The first argument of CreateSQLLimitation follows the criterion's
                        ' Egality flag. It is True inside the OR group and False for ANDed items,
                        ' and the whole key expression is passed in the field position.
                        SQL1 = GBasicGBGlobal_definst.GB.CreateSQLLimitation(True, SQL1, S1.Value, False)
                        SQL = SQL & SQL1
                    Else
                        If flagPar = True Then
                            flagPar = False
                            SQL = SQL & ") "
                        End If
                        SQL1 = GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate", DATEFORM)
                        SQL1 = SQL1 & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                        SQL1 = SQL1 & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                        SQL1 = SQL1 & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                        SQL1 = SQL1 & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                        SQL1 = GBasicGBGlobal_definst.GB.CreateSQLLimitation(False, SQL1, S1.Value, False)
                        SQL = SQL & "AND " & SQL1
                    End If
                Next i
                ' A run of equality criteria that reaches the last item is still open after the
                ' loop, so it is closed here.
                If flagPar = True Then
                    flagPar = False
                    SQL = SQL & ") "
                End If
            End If
        End If

        'Paper criteria
        Dim maxPapers As Short
        ' Paper criteria follow the same bracket rules as the cash state loop, applied to the
        ' PaperCode column.
        If Not Papers Is Nothing Then
            If Papers.Count > 0 Then
                maxPapers = Papers.Count
                For i = 1 To maxPapers
                    S1.Value = Papers.Item(i).Value.Value
                    S1.Value = S1.TranslateLikeCriteria(False)
                    If Papers.Item(i).Egality.Value = True Then
                        flagPar = True
                        If i = 1 Then
                            SQL = SQL & " AND ("
                        Else
                            SQL = SQL & " OR "
                        End If
                        SQL = SQL + GBasicGBGlobal_definst.GB.CreateSQLLimitation(True, "PaperCode", S1.Value, False)
                    Else
                        If flagPar = True Then
                            flagPar = False
                            SQL = SQL & ") "
                        End If
                        SQL = SQL & " AND " & GBasicGBGlobal_definst.GB.CreateSQLLimitation(False, "PaperCode", S1.Value, False)
                    End If
                Next i
                If flagPar = True Then
                    flagPar = False
                    SQL = SQL & ") "
                End If
            End If
        End If

        ' GROUP BY repeats each non-aggregated SELECT expression, including the whole shift key
        ' expression rather than its CashState alias. These expressions must stay identical to the
        ' ones in the SELECT list above, or the database will reject the query or group
        ' differently.
        SQL = SQL & " GROUP BY PaperCode"
        If Detail = True Then
            'First Group
            Select Case grp1
                Case ESaleBookGrpCriteria.ESBGCDate
                    SQL = SQL & ", CS.AccountingDate"
                Case ESaleBookGrpCriteria.ESBGCUser
                    SQL = SQL & ", CS.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    SQL = SQL & ", CS.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    SQL = SQL & ", CS.CashDeskCode"
                Case ESaleBookGrpCriteria.ESBGCShift
                    SQL = SQL & "," & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate", DATEFORM)
                    SQL = SQL & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                    SQL = SQL & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                    SQL = SQL & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                    SQL = SQL & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
            End Select
            'Second Group...
            If nbGrp = 2 Then
                Select Case grp2
                    Case ESaleBookGrpCriteria.ESBGCDate
                        SQL = SQL & ", CS.AccountingDate"
                    Case ESaleBookGrpCriteria.ESBGCUser
                        SQL = SQL & ", CS.UserCode"
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        SQL = SQL & ", CS.CashDeskModelCode"
                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        SQL = SQL & ", CS.CashDeskCode"
                    Case ESaleBookGrpCriteria.ESBGCShift
                        SQL = SQL & "," & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate", DATEFORM)
                        SQL = SQL & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                        SQL = SQL & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                        SQL = SQL & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                        SQL = SQL & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                End Select
            End If
        End If

        ' If this INSERT fails, Make returns False at once. At that point the report rows are
        ' already deleted and QStockPrinted has not been rebuilt.
        DB_OK = GAccountGAGlobal_definst.GA.ExecuteQuery(SQL)
        If DB_OK = False Then Return DB_OK

        ' QStockPrinted is rebuilt the same way as QStockUsed, with a single QtyPrinted sum
        ' instead of the two stock sums. Its group columns must carry the same names as in
        ' QStockUsed, because the merge compares them column by column.
        ok = GAccountGAGlobal_definst.GA.ExecuteQuery("DROP TABLE QStockPrinted")
        SQL = "CREATE TABLE QStockPrinted ("
        SQL = SQL & "PaperCode varchar(5)"
        SQL = SQL & ", QtyPrinted int"
        If Detail Then
            'First Group
            Select Case grp1
                Case ESaleBookGrpCriteria.ESBGCDate
                    SQL = SQL & ", AccountingDate datetime"
                Case ESaleBookGrpCriteria.ESBGCUser
                    SQL = SQL & ", UserCode char(5)"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    SQL = SQL & ", CashDeskModelCode char(5)"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    SQL = SQL & ", CashDeskCode char(5)"
                Case ESaleBookGrpCriteria.ESBGCShift
                    SQL = SQL & ", CashState char(34)"
            End Select
            'Second Group...
            If nbGrp = 2 Then
                Select Case grp2
                    Case ESaleBookGrpCriteria.ESBGCDate
                        SQL = SQL & ", AccountingDate datetime"
                    Case ESaleBookGrpCriteria.ESBGCUser
                        SQL = SQL & ", UserCode char(5)"
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        SQL = SQL & ", CashDeskModelCode char(5)"
                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        SQL = SQL & ", CashDeskCode char(5)"
                    Case ESaleBookGrpCriteria.ESBGCShift
                        SQL = SQL & ", CashState char(34)"
                End Select
            End If
        End If
        SQL = SQL & ")"

        ok = GAccountGAGlobal_definst.GA.ExecuteQuery(SQL)

        ' Printed quantities are the sum of SaleSupport.Quantity. The grouping expressions are the
        ' same as on the used side, so that the keys of both work tables line up in the merge.
        SQL = "" & "INSERT" & " INTO" & " QStockPrinted "
        SQL = SQL & " SELECT SS.PaperCode, sum(SS.Quantity) as QtyPrinted"
        If Detail = True Then
            'First Group
            Select Case grp1
                Case ESaleBookGrpCriteria.ESBGCDate
                    SQL = SQL & ", CS.AccountingDate as AccountingDate"
                Case ESaleBookGrpCriteria.ESBGCUser
                    SQL = SQL & ", CS.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    SQL = SQL & ", CS.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    SQL = SQL & ", CS.CashDeskCode"
                Case ESaleBookGrpCriteria.ESBGCShift
                    SQL = SQL & "," & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate", DATEFORM)
                    SQL = SQL & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                    SQL = SQL & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                    SQL = SQL & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                    SQL = SQL & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                    SQL = SQL + " as CashState"

            End Select
            'Second Group...
            If nbGrp = 2 Then
                Select Case grp2
                    Case ESaleBookGrpCriteria.ESBGCDate
                        SQL = SQL & ", CS.AccountingDate as AccountingDate"
                    Case ESaleBookGrpCriteria.ESBGCUser
                        SQL = SQL & ", CS.UserCode"
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        SQL = SQL & ", CS.CashDeskModelCode"
                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        SQL = SQL & ", CS.CashDeskCode"
                    Case ESaleBookGrpCriteria.ESBGCShift
                        SQL = SQL & "," & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate", DATEFORM)
                        SQL = SQL & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                        SQL = SQL & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                        SQL = SQL & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                        SQL = SQL & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                        SQL = SQL + " as CashState"

                End Select
            End If
        End If
        ' SaleSupport reaches CashState through SaleOperation. The support's company, cash state
        ' reference and operation reference must match the operation, and the operation's company
        ' and cash state reference must match the cash state. The company filter uses
        ' SS.PaperCompanyCode, mirroring ST.PaperCompanyCode on the used side.
        SQL = SQL & " FROM SaleOperation as SO"
        SQL = SQL & ", SaleSupport as SS"
        SQL = SQL & ", CashState as CS"
        SQL = SQL & " WHERE SS.PaperCompanyCode " & Company.VBtoSQLEgal
        SQL = SQL & " AND CS.CompanyCode=SO.CompanyCode"
        SQL = SQL & " AND CS.InternalRef=SO.CashState_InternalRef"
        SQL = SQL & " AND SS.SaleOperation_CompanyCode= SO.CompanyCode"
        SQL = SQL & " AND SS.SaleOperation_CashStateRef= SO.CashState_InternalRef"
        SQL = SQL & " AND SS.SaleOperation_InternalRef= SO.InternalRef"
        SQL = SQL & " AND CS.AccountingDate>=" & DateDeb.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
        SQL = SQL & " AND CS.AccountingDate<=" & DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)

        'Cash Desk Selection section
        If Not CDs Is Nothing Then
            ' Cash desk criteria follow the same bracket rules as the cash state loop, applied to
            ' CS.CashDeskCode. i restarts at 1, so a leading equality item opens a fresh ' AND ('
            ' bracket.
            If CDs.Count > 0 Then
                Dim maxCDs As Short
                maxCDs = CDs.Count
                For i = 1 To maxCDs
                    S1.Value = CDs.Item(i).Value.Value
                    S1.Value = S1.TranslateLikeCriteria(False)
                    If CDs.Item(i).Egality.Value = True Then
                        flagPar = True
                        If i = 1 Then
                            SQL = SQL & " AND ("
                        Else
                            SQL = SQL & " OR "
                        End If
                        SQL = SQL + GBasicGBGlobal_definst.GB.CreateSQLLimitation(True, "CS.CashDeskCode", S1.Value, False)
                    Else
                        If flagPar = True Then
                            flagPar = False
                            SQL = SQL & ") "
                        End If
                        SQL = SQL & " AND " & GBasicGBGlobal_definst.GB.CreateSQLLimitation(False, "CS.CashDeskCode", S1.Value, False)
                    End If
                Next i
                If flagPar = True Then
                    flagPar = False
                    SQL = SQL & ") "
                End If
            End If
        End If

        'User Selection section
        If Not Users Is Nothing Then
            ' User criteria follow the same bracket rules, applied to CS.UserCode.
            If Users.Count > 0 Then
                Dim maxUs As Short
                maxUs = Users.Count
                For i = 1 To maxUs
                    S1.Value = Users.Item(i).Value.Value
                    S1.Value = S1.TranslateLikeCriteria(False)
                    If Users.Item(i).Egality.Value = True Then
                        flagPar = True
                        If i = 1 Then
                            SQL = SQL & " AND ("
                        Else
                            SQL = SQL & " OR "
                        End If
                        SQL = SQL + GBasicGBGlobal_definst.GB.CreateSQLLimitation(True, "CS.UserCode", S1.Value, False)
                    Else
                        If flagPar = True Then
                            flagPar = False
                            SQL = SQL & ") "
                        End If
                        SQL = SQL & " AND " & GBasicGBGlobal_definst.GB.CreateSQLLimitation(False, "CS.UserCode", S1.Value, False)
                    End If
                Next i
                If flagPar = True Then
                    flagPar = False
                    SQL = SQL & ") "
                End If
            End If
        End If

        'CashDeskModel Selection section
        If Not PVs Is Nothing Then
            ' Cash desk model criteria follow the same bracket rules, applied to
            ' CS.CashDeskModelCode.
            If PVs.Count > 0 Then
                Dim maxPVs As Short
                maxPVs = PVs.Count
                For i = 1 To maxPVs
                    S1.Value = PVs.Item(i).Value.Value
                    S1.Value = S1.TranslateLikeCriteria(False)
                    If PVs.Item(i).Egality.Value = True Then
                        flagPar = True
                        If i = 1 Then
                            SQL = SQL & " AND ("
                        Else
                            SQL = SQL & " OR "
                        End If
                        SQL = SQL + GBasicGBGlobal_definst.GB.CreateSQLLimitation(True, "CS.CashDeskModelCode", S1.Value, False)
                    Else
                        If flagPar = True Then
                            flagPar = False
                            SQL = SQL & ") "
                        End If
                        SQL = SQL & " AND " & GBasicGBGlobal_definst.GB.CreateSQLLimitation(False, "CS.CashDeskModelCode", S1.Value, False)
                    End If
                Next i
                If flagPar = True Then
                    flagPar = False
                    SQL = SQL & ") "
                End If
            End If
        End If

        'CashState criteria
        If Not CSs Is Nothing Then
            ' Cash state criteria are built again against the composed key, because the printed
            ' query has its own WHERE clause. maxCSs is read from CSs.Count again rather than
            ' reused.
            If CSs.Count > 0 Then
                maxCSs = CSs.Count
                For i = 1 To maxCSs
                    S1.Value = CSs.Item(i).Value.Value
                    S1.Value = S1.TranslateLikeCriteria(False)
                    If CSs.Item(i).Egality.Value = True Then
                        flagPar = True
                        If i = 1 Then
                            SQL = SQL & " AND ("
                        Else
                            SQL = SQL & " OR "
                        End If

                        SQL1 = GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate", DATEFORM)
                        SQL1 = SQL1 & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                        SQL1 = SQL1 & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                        SQL1 = SQL1 & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                        SQL1 = SQL1 & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                        SQL1 = GBasicGBGlobal_definst.GB.CreateSQLLimitation(True, SQL1, S1.Value, False)
                        SQL = SQL & SQL1
                    Else
                        If flagPar = True Then
                            flagPar = False
                            SQL = SQL & ") "
                        End If
                        SQL1 = GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate", DATEFORM)
                        SQL1 = SQL1 & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                        SQL1 = SQL1 & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                        SQL1 = SQL1 & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                        SQL1 = SQL1 & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                        SQL1 = GBasicGBGlobal_definst.GB.CreateSQLLimitation(False, SQL1, S1.Value, False)
                        SQL = SQL & " AND " & SQL1
                    End If
                Next i
                If flagPar = True Then
                    flagPar = False
                    SQL = SQL & ") "
                End If
            End If
        End If

        'Paper criteria
        If Not Papers Is Nothing Then
            ' Paper criteria follow the same bracket rules; the SELECT and GROUP BY take the code
            ' from SS.PaperCode.
            If Papers.Count > 0 Then
                maxPapers = Papers.Count
                For i = 1 To maxPapers
                    S1.Value = Papers.Item(i).Value.Value
                    S1.Value = S1.TranslateLikeCriteria(False)
                    If Papers.Item(i).Egality.Value = True Then
                        flagPar = True
                        If i = 1 Then
                            SQL = SQL & " AND ("
                        Else
                            SQL = SQL & " OR "
                        End If
                        SQL = SQL + GBasicGBGlobal_definst.GB.CreateSQLLimitation(True, "PaperCode", S1.Value, False)
                    Else
                        If flagPar = True Then
                            flagPar = False
                            SQL = SQL & ") "
                        End If
                        SQL = SQL & " AND " & GBasicGBGlobal_definst.GB.CreateSQLLimitation(False, "PaperCode", S1.Value, False)
                    End If
                Next i
                If flagPar = True Then
                    flagPar = False
                    SQL = SQL & ") "
                End If
            End If
        End If

        ' The grouping here matches the used side, with SS.PaperCode as the first key.
        SQL = SQL & "GROUP BY SS.PaperCode"
        If Detail = True Then
            'First Group
            Select Case grp1
                Case ESaleBookGrpCriteria.ESBGCDate
                    SQL = SQL & ", CS.AccountingDate"
                Case ESaleBookGrpCriteria.ESBGCUser
                    SQL = SQL & ", CS.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    SQL = SQL & ", CS.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    SQL = SQL & ", CS.CashDeskCode"
                Case ESaleBookGrpCriteria.ESBGCShift
                    SQL = SQL & "," & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate", DATEFORM)
                    SQL = SQL & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                    SQL = SQL & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                    SQL = SQL & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                    SQL = SQL & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
            End Select
            'Second Group...
            If nbGrp = 2 Then
                Select Case grp2
                    Case ESaleBookGrpCriteria.ESBGCDate
                        SQL = SQL & ", CS.AccountingDate"
                    Case ESaleBookGrpCriteria.ESBGCUser
                        SQL = SQL & ", CS.UserCode"
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        SQL = SQL & ", CS.CashDeskModelCode"
                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        SQL = SQL & ", CS.CashDeskCode"
                    Case ESaleBookGrpCriteria.ESBGCShift
                        SQL = SQL & "," & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate", DATEFORM)
                        SQL = SQL & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode")
                        SQL = SQL & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode")
                        SQL = SQL & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode")
                        SQL = SQL & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
                End Select
            End If
        End If

        ' As with the used table, only the INSERT outcome is tested. On failure Make returns False
        ' with the report rows already deleted.
        DB_OK = GAccountGAGlobal_definst.GA.ExecuteQuery(SQL)
        If DB_OK = False Then Return DB_OK

        ' The status bar switches to message (0,0) for the merge and row-writing phase.
        StatusBar.State(1, MMessage.FindMessage(0, 0) & "...")

        ' The two work tables are merged as a full outer join built from three parts joined by
        ' UNION. The first part takes rows whose paper code and group keys appear in both tables.
        ' The second takes printed-only rows with 0 used and 0 unprinted. The third takes
        ' used-only rows with 0 printed. Result column names come from the first part, which is
        ' where the read loop's names QtyUsed, NPrQty, QtyPrinted and the group columns are fixed.
        SQL = "(SELECT QSP.PaperCode, QtyUsed, NPrQty, QtyPrinted"
        If Detail Then
            'First Group
            Select Case grp1
                Case ESaleBookGrpCriteria.ESBGCDate
                    SQL = SQL & ", QSP.AccountingDate as AccountingDate"
                Case ESaleBookGrpCriteria.ESBGCUser
                    SQL = SQL & ", QSP.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    SQL = SQL & ", QSP.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    SQL = SQL & ", QSP.CashDeskCode"
                Case ESaleBookGrpCriteria.ESBGCShift
                    SQL = SQL & ", QSP.CashState"
            End Select
            'Second Group...
            If nbGrp = 2 Then
                Select Case grp2
                    Case ESaleBookGrpCriteria.ESBGCDate
                        SQL = SQL & ", QSP.AccountingDate as AccountingDate"
                    Case ESaleBookGrpCriteria.ESBGCUser
                        SQL = SQL & ", QSP.UserCode"
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        SQL = SQL & ", QSP.CashDeskModelCode"
                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        SQL = SQL & ", QSP.CashDeskCode"
                    Case ESaleBookGrpCriteria.ESBGCShift
                        SQL = SQL & ", QSP.CashState"
                End Select
            End If
        End If

        ' Rows are paired on paper code plus each group column in use. Without Detail only the
        ' paper code is compared, which gives one row per paper.
        SQL = SQL & " FROM QStockPrinted as QSP, QStockUsed as QSU"
        SQL = SQL & " WHERE QSP.PaperCode=QSU.PaperCode"
        If Detail Then
            'First Group
            Select Case grp1
                Case ESaleBookGrpCriteria.ESBGCDate
                    SQL = SQL & " AND QSP.AccountingDate=QSU.AccountingDate"
                Case ESaleBookGrpCriteria.ESBGCUser
                    SQL = SQL & " AND QSP.UserCode=QSU.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    SQL = SQL & " AND QSP.CashDeskModelCode=QSU.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    SQL = SQL & " AND QSP.CashDeskCode=QSU.CashDeskCode"
                Case ESaleBookGrpCriteria.ESBGCShift
                    SQL = SQL & " AND QSP.CashState=QSU.CashState"
            End Select
            'Second Group...
            If nbGrp = 2 Then
                Select Case grp2
                    Case ESaleBookGrpCriteria.ESBGCDate
                        SQL = SQL & " AND QSP.AccountingDate=QSU.AccountingDate"
                    Case ESaleBookGrpCriteria.ESBGCUser
                        SQL = SQL & " AND QSP.UserCode=QSU.UserCode"
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        SQL = SQL & " AND QSP.CashDeskModelCode=QSU.CashDeskModelCode"
                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        SQL = SQL & " AND QSP.CashDeskCode=QSU.CashDeskCode"
                    Case ESaleBookGrpCriteria.ESBGCShift
                        SQL = SQL & " AND QSP.CashState=QSU.CashState"
                End Select
            End If
        End If

        ' In this printed-only part, the literal zeros take the QtyUsed and NPrQty positions. The
        ' column order here must match the first part exactly, since UNION pairs columns by
        ' position.
        SQL = SQL & ") UNION (SELECT QSP.PaperCode, 0, 0, QtyPrinted "
        If Detail Then
            'First Group
            Select Case grp1
                Case ESaleBookGrpCriteria.ESBGCDate
                    SQL = SQL & ", QSP.AccountingDate"
                Case ESaleBookGrpCriteria.ESBGCUser
                    SQL = SQL & ", QSP.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    SQL = SQL & ", QSP.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    SQL = SQL & ", QSP.CashDeskCode"
                Case ESaleBookGrpCriteria.ESBGCShift
                    SQL = SQL & ", QSP.CashState"
            End Select
            'Second Group...
            If nbGrp = 2 Then
                Select Case grp2
                    Case ESaleBookGrpCriteria.ESBGCDate
                        SQL = SQL & ", QSP.AccountingDate"
                    Case ESaleBookGrpCriteria.ESBGCUser
                        SQL = SQL & ", QSP.UserCode"
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        SQL = SQL & ", QSP.CashDeskModelCode"
                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        SQL = SQL & ", QSP.CashDeskCode"
                    Case ESaleBookGrpCriteria.ESBGCShift
                        SQL = SQL & ", QSP.CashState"
                End Select
            End If
        End If

        SQL = SQL & " FROM QStockPrinted AS QSP "
        ' The unprefixed columns in the subquery belong to QStockUsed and are compared with the
        ' outer QSP row on the same keys as the join above. A key added to the join must also be
        ' added here and in the used-only part, or rows will be counted twice or lost.
        SQL = SQL & " WHERE not exists (SELECT * FROM QStockUsed WHERE"
        SQL = SQL & " PaperCode = QSP.PaperCode"
        If Detail Then
            'First Group
            Select Case grp1
                Case ESaleBookGrpCriteria.ESBGCDate
                    SQL = SQL & " AND AccountingDate=QSP.AccountingDate"
                Case ESaleBookGrpCriteria.ESBGCUser
                    SQL = SQL & " AND UserCode=QSP.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    SQL = SQL & " AND CashDeskModelCode=QSP.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    SQL = SQL & " AND CashDeskCode=QSP.CashDeskCode"
                Case ESaleBookGrpCriteria.ESBGCShift
                    SQL = SQL & " AND CashState=QSP.CashState"
            End Select
            'Second Group...
            If nbGrp = 2 Then
                Select Case grp2
                    Case ESaleBookGrpCriteria.ESBGCDate
                        SQL = SQL & " AND AccountingDate=QSP.AccountingDate"
                    Case ESaleBookGrpCriteria.ESBGCUser
                        SQL = SQL & " AND UserCode=QSP.UserCode"
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        SQL = SQL & " AND CashDeskModelCode=QSP.CashDeskModelCode"
                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        SQL = SQL & " AND CashDeskCode=QSP.CashDeskCode"
                    Case ESaleBookGrpCriteria.ESBGCShift
                        SQL = SQL & " AND CashState=QSP.CashState"
                End Select
            End If
        End If

        ' The used-only part puts 0 in the QtyPrinted position and takes its group columns from
        ' QSU.
        SQL = SQL & ")) UNION (SELECT QSU.PaperCode, QtyUsed, NPrQty, 0 "
        If Detail Then
            'First Group
            Select Case grp1
                Case ESaleBookGrpCriteria.ESBGCDate
                    SQL = SQL & ", QSU.AccountingDate as AccountingDate"
                Case ESaleBookGrpCriteria.ESBGCUser
                    SQL = SQL & ", QSU.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    SQL = SQL & ", QSU.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    SQL = SQL & ", QSU.CashDeskCode"
                Case ESaleBookGrpCriteria.ESBGCShift
                    SQL = SQL & ", QSU.CashState"
            End Select
            'Second Group...
            If nbGrp = 2 Then
                Select Case grp2
                    Case ESaleBookGrpCriteria.ESBGCDate
                        SQL = SQL & ", QSU.AccountingDate as AccountingDate"
                    Case ESaleBookGrpCriteria.ESBGCUser
                        SQL = SQL & ", QSU.UserCode"
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        SQL = SQL & ", QSU.CashDeskModelCode"
                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        SQL = SQL & ", QSU.CashDeskCode"
                    Case ESaleBookGrpCriteria.ESBGCShift
                        SQL = SQL & ", QSU.CashState"
                End Select
            End If
        End If


        SQL = SQL & " FROM QStockUsed AS QSU "
        SQL = SQL & " WHERE not exists (SELECT * FROM QStockPrinted WHERE"
        SQL = SQL & " PaperCode = QSU.PaperCode"
        If Detail Then
            'First Group
            Select Case grp1
                Case ESaleBookGrpCriteria.ESBGCDate
                    SQL = SQL & " AND AccountingDate=QSU.AccountingDate"
                Case ESaleBookGrpCriteria.ESBGCUser
                    SQL = SQL & " AND UserCode=QSU.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    SQL = SQL & " AND CashDeskModelCode=QSU.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    SQL = SQL & " AND CashDeskCode=QSU.CashDeskCode"
                Case ESaleBookGrpCriteria.ESBGCShift
                    SQL = SQL & " AND CashState=QSU.CashState"
            End Select
            'Second Group...
            If nbGrp = 2 Then
                Select Case grp2
                    Case ESaleBookGrpCriteria.ESBGCDate
                        SQL = SQL & " AND AccountingDate=QSU.AccountingDate"
                    Case ESaleBookGrpCriteria.ESBGCUser
                        SQL = SQL & " AND UserCode=QSU.UserCode"
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        SQL = SQL & " AND CashDeskModelCode=QSU.CashDeskModelCode"
                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        SQL = SQL & " AND CashDeskCode=QSU.CashDeskCode"
                    Case ESaleBookGrpCriteria.ESBGCShift
                        SQL = SQL & " AND CashState=QSU.CashState"
                End Select
            End If
        End If

        ' The two closing brackets end the NOT EXISTS subquery and the third part of the union.
        SQL = SQL & "))"


        ' rs is filled only by this call. If it fails, DB_OK is False, none of the later steps
        ' run, and Make returns False.
        DB_OK = GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(SQL, rs)

        ' Labels are loaded after the data query. Paper labels for the company go into
        ' LabelPapers, then the grp1 labels go into Col2, and only with two groups the grp2 labels
        ' go into Col4. Col2 is built whenever the earlier steps succeed, even without Detail.
        If DB_OK = True Then DB_OK = MakePaper(Company)
        If DB_OK = True Then DB_OK = GGlobal.MakeColLabel(Col2, UICompany, grp1)
        If DB_OK = True And nbGrp = 2 Then DB_OK = GGlobal.MakeColLabel(Col4, UICompany, grp2)

        If DB_OK = True Then

            ' The loop ends when the result set is exhausted or a step fails. On failure MoveNext
            ' is skipped, so the loop exits with DB_OK False.
            Do While (rs.EOF = False) And (DB_OK = True)

                ' rrs is one object reused for every row, so any field not set for a row keeps the
                ' previous row's value when AddNew writes it. The paper label is looked up by
                ' trimmed code, and a row is written only when a label is found and is not empty.
                ' Papers without a label for the company are therefore left out of the report and
                ' are not counted.
                rrs.PaperLabel = GBasicGBGlobal_definst.GB.FindColItem(LabelPapers, GGlobal.TrimObj(rs.rdoColumns("PaperCode").Value))
                If Not rrs.PaperLabel Is Nothing Then
                    If Not rrs.PaperLabel.Value = String.Empty Then
                        rrs.PaperCode.SQLToVB(rs.rdoColumns("PaperCode"))
                        rrs.QuantityPrinted = rs.rdoColumns("QtyPrinted").Value
                        rrs.QuantityUsed = rs.rdoColumns("QtyUsed").Value
                        rrs.QuantityNPr = rs.rdoColumns("NPrQty").Value
                        ' With Detail, grp1 fills Col1 with the code and Col2 with the label,
                        ' using the Col2 label list. grp2 fills Col3 and Col4 from the Col4 list
                        ' only when nbGrp is at least 2; otherwise both are cleared so values from
                        ' an earlier row cannot remain. Without Detail, Col1 to Col4 are not
                        ' touched.
                        If Detail Then
                            FillData(grp1, UICompany, rs, Col2, rrs.Col1, rrs.Col2)
                            If nbGrp >= 2 Then
                                FillData(grp2, UICompany, rs, Col4, rrs.Col3, rrs.Col4)
                            Else
                                rrs.Col3.Value = String.Empty
                                rrs.Col4.Value = String.Empty
                            End If
                        End If
                        ' AddNew(True) writes the current values of rrs as a new report row. Its
                        ' result decides whether the loop continues.
                        DB_OK = rrs.AddNew(True)
                        If DB_OK = True Then
                            cptRandam += 1
                            ' cptRandam counts rows written, not rows read. The status bar is
                            ' updated on every 50th write, for example after writes 50, 100 and
                            ' 150, and shows the running count in brackets.
                            If cptRandam Mod 50 = 0 Then
                                StatusBar.State(1, MMessage.FindMessage(0, 1) & " (" & CStr(cptRandam) & ")")
                            End If
                        End If
                    End If
                End If
                If DB_OK = True Then rs.MoveNext()
            Loop

        End If

        Return DB_OK
    End Function

    ''' <summary>
    ''' Sets the code and label pair for one group level of the current row. For date and shift
    ''' groups both values come from the row itself. For user, cash desk model and cash desk, the
    ''' code comes from the row and the label is looked up in LabelList under UICompany &amp; '-'
    ''' &amp; code; for example, company 'C1' and user 'U7' give the key 'C1-U7'. LabelList is Col2
    ''' for the first group and Col4 for the second.
    ''' </summary>
    Private Sub FillData(ByVal grp As ESaleBookGrpCriteria, ByVal UICompany As GBasic.GBString, ByVal myResult As GMDBResultSet, ByVal LabelList As GBasic.GCollectionGBString, ByRef colCode As GBasic.GBString, ByRef colLabel As GBasic.GBString)
        Dim Code As GBasic.GBString = New GBasic.GBString
        Select Case grp
            Case ESaleBookGrpCriteria.ESBGCDate
                Dim Label As GBasic.GBDate
                ' The date group stores the date in DateFormatStringRevDB form as the code and in
                ' DateFormatString form as the label. Code stays empty, which does not matter
                ' because the lookup below is skipped for dates.
                Label = New GBasic.GBDate(CDate(myResult.rdoColumns("AccountingDate").Value))
                colCode.Value = Label.DateFormatStringRevDB
                colLabel.Value = Label.DateFormatString()
            Case ESaleBookGrpCriteria.ESBGCUser
                ' SQLToVB fills the code straight from the column value. The lookup key is then
                ' prefixed with the UI company code and a hyphen, the form the label list is
                ' searched with.
                colCode.SQLToVB(myResult.rdoColumns("UserCode").Value)
                Code.Value = UICompany.Value & "-" & colCode.Value
            Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                colCode.SQLToVB(myResult.rdoColumns("CashDeskModelCode").Value)
                Code.Value = UICompany.Value & "-" & colCode.Value
            Case ESaleBookGrpCriteria.ESBGCCashdesk
                colCode.SQLToVB(myResult.rdoColumns("CashDeskCode").Value)
                Code.Value = UICompany.Value & "-" & colCode.Value
            Case ESaleBookGrpCriteria.ESBGCShift
                Dim iPos As Short
                ' The shift key always contains a space, because Make builds it with one after the
                ' date. iPos is the position of the first space.
                iPos = InStr(CStr(myResult.rdoColumns("CashState").Value), " ")
                Dim Label As GBasic.GBDate
                ' The part before the space is read back as a date with CDate. The DATEFORM text
                ' written by the query has to be readable by CDate here.
                Label = New GBasic.GBDate(CDate(Left(CStr(myResult.rdoColumns("CashState").Value), iPos - 1)))
                ' The code becomes the date in DateFormatStringRevDB form followed by the rest of
                ' the key from the space on; Mid from iPos keeps the space. For example, key
                ' '<date> U1-M1-D1-3' gives code '<revdate> U1-M1-D1-3', while the label keeps the
                ' whole key exactly as it came from the database.
                colCode.Value = Label.DateFormatStringRevDB & Mid(CStr(myResult.rdoColumns("CashState").Value), iPos)
                colLabel.Value = CStr(myResult.rdoColumns("CashState").Value)
        End Select
        ' Only the three code-based groups need a label lookup, since date and shift groups
        ' already set colLabel above.
        Select Case grp
            Case ESaleBookGrpCriteria.ESBGCDate, ESaleBookGrpCriteria.ESBGCShift

            Case Else
                colLabel.Value = GGlobal.FindLabel(LabelList, Code.Value)
        End Select
    End Sub
    ''' <summary>
    ''' Fills header formulas 0 to 4: the print time with the active season label, the company being
    ''' edited, the selected company, and the begin and end dates. It then rebuilds the filter lines
    ''' from the five criteria collections. Texts pass through VBtoCR before being placed inside the
    ''' single-quoted formula values.
    ''' </summary>
    Public Sub Header(ByRef Company As GData.GCompany, _
        ByRef SCompany As String, _
ByRef Papers As GCollectionGCriteria, _
        ByRef CashDesks As GCollectionGCriteria, _
        ByRef CashDeskModels As GCollectionGCriteria, _
        ByRef Users As GCollectionGCriteria, _
        ByRef CashStates As GCollectionGCriteria, _
ByRef DateDeb As GBasic.GBDate, _
ByRef DateEnd As GBasic.GBDate)

        ' Reset runs here and not in Edit, so Header is the call that starts a fresh report setup.
        ' Edit then adds formulas from index 11 upward without clearing these.
        GGlobal.GRI.CR.Reset()
        With GGlobal.GRI.CR
            ' Header.
            .FFormulas(0) _
                = "FRHNow='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(1, 0)) & " " & CStr(Now()) _
                & " - " & GBasicGBGlobal_definst.GB.VBtoCR(GBasicGBGlobal_definst.GB.ActiveSeasonLabel) & "'"

            GGlobal.GRI.CR.FFormulas(1) = "FRHEditComp='" & Company.Name.VBtoCR & " (" & Company.Code.VBtoCR & ")'"
            ' Labels pass through GB.Tabul with TABU; the end-date label below uses TABUP instead.
            GGlobal.GRI.CR.FFormulas(2) = "FRHCompany='" _
                & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(19, 6), TABU) & ": " _
                & GBasicGBGlobal_definst.GB.VBtoCR(SCompany) & "'"
            GGlobal.GRI.CR.FFormulas(3) = "FRHBeginDate='" _
                & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(1, 6), TABU) & ": " _
                & DateDeb.DateFormatString & "'"
            GGlobal.GRI.CR.FFormulas(4) = "FRHEndDate='" _
                & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(1, 7), TABUP) & ": " _
                & DateEnd.DateFormatString & "'"

            ' Filter lines are cleared first so lines from an earlier report do not stay. Each
            ' MakeReportFilter call then adds the lines for one criteria collection, using width
            ' 19, the same value as TABU.
            GGlobal.ClearReportFilter()

            GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(19, 7), 19) & ": ", Papers, False)
            GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(19, 8), 19) & ": ", CashDesks, False)
            GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(19, 9), 19) & ": ", CashDeskModels, False)
            GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(19, 10), 19) & ": ", Users, False)
            GGlobal.MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(19, 11), 19) & ": ", CashStates, False)
        End With
    End Sub

    ''' <summary>
    ''' Sets the title, formulas 11 to 20 and the report file, then launches the report to the given
    ''' destination. detail, grp1 and grp2 decide nbGrp and the title suffixes, and range only sets
    ''' the FRange flag. Passing the same grouping arguments as to Make keeps the layout in line
    ''' with the rows written.
    ''' </summary>
    Public Sub Edit(ByRef destination As Short, ByRef grp1 As ESaleBookGrpCriteria, ByRef grp2 As ESaleBookGrpCriteria, ByVal detail As Boolean, _
    ByRef range As Boolean, ByRef RTitle As GBasic.GBString)
        Dim ReportName As String
        Dim nbGrp As Integer
        Dim flagReturn As Boolean
        ReportName = String.Empty
        ' nbGrp is computed the same way as in Make and zeroed without detail, so the title
        ' suffixes and FNbGrp follow the grouping of the data.
        nbGrp = GiveNbGrp(grp1, grp2, grp2)

        If detail = False Then
            nbGrp = 0
        End If

        ' An empty RTitle means a generated title: the base message (19,0) gets one suffix for
        ' grp1 when nbGrp is above 0 and a second one for grp2 when nbGrp is 2. A non-empty RTitle
        ' is used as it is, with no suffixes.
        If RTitle.Value = String.Empty Then
            GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(19, 0)
            If nbGrp > 0 Then
                Select Case grp1
                    Case ESaleBookGrpCriteria.ESBGCDate
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(19, 13)
                    Case ESaleBookGrpCriteria.ESBGCUser
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(19, 14)
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(19, 15)
                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(19, 16)
                    Case ESaleBookGrpCriteria.ESBGCShift
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(19, 17)
                End Select

            End If
            If nbGrp = 2 Then
                Select Case grp2
                    Case ESaleBookGrpCriteria.ESBGCDate
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(19, 18)
                    Case ESaleBookGrpCriteria.ESBGCUser
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(19, 19)
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(19, 20)
                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(19, 21)
                    Case ESaleBookGrpCriteria.ESBGCShift
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(19, 22)
                End Select
            End If

        Else

            GGlobal.GRI.CR.ReportTitle = RTitle.Value

        End If

        ' The window title always repeats the report title, whether it was generated or supplied.
        GGlobal.GRI.CR.WindowTitle = GGlobal.GRI.CR.ReportTitle

        With GGlobal.GRI.CR
            ' Default table labels.
            .FFormulas(11) = "FGH1QuantityLost='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(19, 3)) & "'"
            .FFormulas(12) = "FGH1QuantityUsed='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(19, 1)) & "'"
            .FFormulas(13) = "FGH1QuantityPrinted='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(19, 2)) & "'"
            .FFormulas(14) = "FGHQtyNPr='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(19, 23)) & "'"

            .FFormulas(15) = "FRFGeneral='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(19, 5)) & "'"

            ' FIsDate1 and FIsDate2 are '1' for date and shift grouping, the two groups whose
            ' codes start with a date. FIsDate2 follows grp2 even when nbGrp is below 2.
            If grp1 = ESaleBookGrpCriteria.ESBGCDate Or grp1 = ESaleBookGrpCriteria.ESBGCShift Then
                GGlobal.GRI.CR.FFormulas(16) = "FIsDate1='1'"
            Else
                GGlobal.GRI.CR.FFormulas(16) = "FIsDate1='0'"
            End If
            If grp2 = ESaleBookGrpCriteria.ESBGCDate Or grp2 = ESaleBookGrpCriteria.ESBGCShift Then
                GGlobal.GRI.CR.FFormulas(17) = "FIsDate2='1'"
            Else
                GGlobal.GRI.CR.FFormulas(17) = "FIsDate2='0'"
            End If

            ' Group 2 Total label.
            .FFormulas(18) = "FGF1Total='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(19, 12)) & "'"
            ' Str puts a leading space before a non-negative number, so Trim is needed to get '2'
            ' rather than ' 2' inside the formula.
            .FFormulas(19) = "FNbGrp='" & Trim(Str(nbGrp)) & "'"

            ' FRange is '1' or '0' to match the range flag.
            If range = True Then
                .FFormulas(20) = "FRange='1'"
            Else
                .FFormulas(20) = "FRange='0'"
            End If

            ' The report file name is read from the configuration section ReportStockControlBook,
            ' key Report. If the read fails the sub returns here: the title and formulas are set,
            ' but the file name, destination and launch steps are skipped, so nothing is shown.
            flagReturn = GGlobal.Config.ReadString("ReportStockControlBook", "Report", String.Empty, ReportName, False)
            If Not flagReturn Then Exit Sub

            ' Report file name.
            .ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" & ReportName

            ' destination is passed through unchanged to the report engine.
            .Destination = destination

            ' The window state, like the other properties, is set before InitCR and before the
            ' Action assignment that launches the report.
            .WindowState = System.Windows.Forms.FormWindowState.Maximized
        End With
        'Init the Crystal Reports
        GGlobal.GRI.InitCR()
        ' Launch report.
        GGlobal.GRI.CR.Action = 1
    End Sub
    ''' <summary>
    ''' Drops the references to the three label collections held by the instance.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        LabelPapers = Nothing
        Col2 = Nothing
        Col4 = Nothing
    End Sub
    ''' <summary>
    ''' Reloads LabelPapers with the labels of all papers of the company, keyed by trimmed code and
    ''' holding a GBString with the trimmed label, for the lookup in Make. Returns the query result.
    ''' If the query fails, LabelPapers stays empty and Make stops before reading any row.
    ''' </summary>
    Private Function MakePaper(ByRef Company As GBasic.GBString) As Boolean
        Dim myResult As GMDBResultSet = Nothing
        Dim myQuestion As String
        Dim FoundQ As Boolean


        ' A new Collection is created on each call so codes from a previous company or run do not
        ' stay.
        LabelPapers = New Collection

        'Form Query
        myQuestion = "SELECT Code, Label"
        myQuestion = myQuestion & " FROM Paper"
        ' The company filter uses the same VBtoSQLEgal form as the stock and printed queries, so
        ' labels and quantities come from the same company.
        myQuestion = myQuestion & " WHERE CompanyCode " & Company.VBtoSQLEgal
        FoundQ = GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(myQuestion, myResult)

        Dim Paper As GBasic.GBString
        If (FoundQ = True) Then
            Do While (Not myResult.EOF)
                Paper = New GBasic.GBString
                Paper.Value = GGlobal.TrimObj(myResult.rdoColumns("Label").Value)
                ' Collection.Add raises an error when the key already exists, so two paper codes
                ' that are equal after trimming would stop the load. Visual Basic Collection keys
                ' are compared without regard to case.
                LabelPapers.Add(Paper, GGlobal.TrimObj(myResult.rdoColumns("Code").Value))
                myResult.MoveNext()
            Loop
        End If
        Return FoundQ
    End Function
End Class
