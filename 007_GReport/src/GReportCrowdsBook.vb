''' <summary>
''' Builds and prints a report counting sale transactions per time interval, optionally split by up
''' to three grouping criteria such as user, cash desk model, cash desk or date. Make runs one
''' grouped SQL query over SaleOperation and CashState and saves each result row as a GRCrowdsBook
''' record, after clearing the old ones. Header and Edit then fill the report engine's formulas,
''' title, graph settings and file name from that data. Header resets the engine and writes formula
''' slots 0 to 3, Edit writes slots 5 to 13 without resetting, so Header must run before Edit. Make
''' must run before Edit too, because Edit reads lngNbValCol1 and may rewrite the saved rows.
''' </summary>
Public Class GReportCrowdsBook

    ''' <summary>
    ''' Used as the label padding width in Header and as the minute interval unit value in Make. It
    ''' equals ELTitleMinute in Label.
    ''' </summary>
    Private Const TABU As Short = 18
    ''' <summary>
    ''' Indexes into the EMLabel message table. Values 16 to 18 follow the unit values tested in
    ''' Make, so Edit can pass the unit straight to FindMessage to label the graph.
    ''' </summary>
    Private Enum Label
        ELMainTitle = 0
        ELNbOperation = 1
        ELEchantillon = 2
        ELTotal = 3
        ELGeneral = 4
        ELBeginDate = 5
        ELEndDate = 6
        ELHUser = 7
        ELHCashDesk = 8
        ELHCashDeskModel = 9

        ELTitleDate = 10
        ELTitleUser = 11
        ELTitleCashDeskModel = 12
        ELTitleCashDesk = 13

        ELTitleDate2 = 14
        ELTitleUser2 = 15

        ELTitleMinute = 18
        ELTitleHeure = 17
        ELTitleJour = 16

        ELTitleCashDeskModel2 = 19
        ELTitleCashDesk2 = 20
        ELTitleCashState2 = 21

        ELTitleDetail = 22
        ELTitleEach = 23

        ELOperationDate = 24
        ELDifference = 25
        ECalendar = 26
        ELTitleSimple = 27
        EYLabelGraph = 28
    End Enum

    ''' <summary>
    ''' Label lookup collections for grouping levels 1, 2 and 3. Make fills them through
    ''' MakeColLabel and searches them by a "CompanyCode-Code" key to get the display text of the
    ''' even columns.
    ''' </summary>
    Private Col2 As New GBasic.GCollectionGBString
    Private Col4 As New GBasic.GCollectionGBString
    Private Col6 As New GBasic.GCollectionGBString
    ''' <summary>
    ''' Col1 value of the previous saved row, used only to detect when the level-1 value changes.
    ''' </summary>
    Private strValCol1 As String
    ''' <summary>
    ''' Counts changes of Col1 between consecutive rows, so it equals the number of distinct level-1
    ''' values only when rows with the same value arrive together. Edit tests it for 1 to decide
    ''' whether level 2 is folded into the level-1 label.
    ''' </summary>
    Private lngNbValCol1 As Integer

    ''' <summary>
    ''' Returns False as soon as any step fails, and every later step is skipped once blnResult is
    ''' False. Rows already saved before a failure stay in the table.
    ''' </summary>
    Public Function Make(ByRef Company As GBasic.GBString, _
                   ByRef Users As GCollectionGCriteria, _
                   ByRef CDMs As GCollectionGCriteria, _
                   ByRef CDs As GCollectionGCriteria, _
                   ByRef DateDeb As GBasic.GBDate, _
                   ByRef DateEnd As GBasic.GBDate, ByRef CalendarCode As GBasic.GBString, _
                   ByRef grp1 As GDeclaration.ESaleBookGrpCriteria, ByRef grp2 As GDeclaration.ESaleBookGrpCriteria, ByRef grp3 As GDeclaration.ESaleBookGrpCriteria, _
                   ByRef Detail As Boolean, ByRef DetailGroup As Boolean, _
                   ByVal StatusBar As GUI.GStatusBar, ByRef intFrq As Short, _
                   ByRef EDLUnite As Short, ByRef strDateDeb As String) As Boolean

        Dim NbGrp As Integer
        Dim RSOperation As GBasic.GMDBResultSet = Nothing
        Dim Item As GRCrowdsBook = Nothing
        Dim strSQL As String
        Dim strCalendarCode As String = String.Empty
        Dim Periods As New GData.GPeriod
        Dim blnResult As Boolean
        Dim IgbdStartDate As New GBasic.GBDate
        Dim Currency As New GData.GCurrency
        Dim i As Integer
        Dim Goanddore As New GBasic.GBString
        Dim Mask As New GBasic.GBString
        Dim pos As Short
        Dim blnFirst As Boolean
        Dim SQLGroupDay As String = String.Empty
        Dim strDateConvert As String, strHConvert As String

        ' NbGrp decides how many of grp1, grp2 and grp3 are added to the query and read back, so
        ' grp2 and grp3 are ignored when it is lower.
        NbGrp = GGlobal.GiveNbGrp(grp1, grp2, grp3)

        blnFirst = True
        StatusBar.State(GUI.GStatusBar.EState.EInProgress, GGlobal.MMessage.FindMessage(Message.EMType.EMData, 0) & "...")
        ' Old report rows are cleared before the new rows are added, so the report only shows this
        ' run. A failed delete stops the whole build.
        blnResult = GGlobal.MRCrowdsBook.DeleteAllGRCrowdsBook(True)
        ' With no calendar code the period table is not built and DateDeb and DateEnd alone bound
        ' the query.
        If Not CalendarCode Is Nothing Then
            If blnResult Then blnResult = GGlobal.MakeTMPPeriods(Company, CalendarCode, strCalendarCode)
        End If


        Mask.Value = GData.GDGlobal.GD.MainCurrency.CFormat.Value

        Do
            pos = InStr(Mask.Value, "#")
            Mask.Value = Mid(Mask.Value, pos + 1)
        Loop Until pos = 0

        ' Builds the SQL text of the time bucket each operation falls into. The same expression is
        ' used in SELECT and GROUP BY, and the SQLConverter calls adapt it to the database type.
        Select Case EDLUnite
            ' Bucket "yy/mm/dd HH:MM", with the minute rounded down to a multiple of intFrq. With
            ' intFrq 15, an operation at 14:37 gives Fix(37/15)=2, then 2*15=30, so "… 14:30".
            Case TABU
                strDateConvert = GBasic.GBGlobal.GB.SQLConverter.GFormatDate(GAccount.GAGlobal.GA.BaseType, "OperationDate", "yy/mm/dd")
                strDateConvert &= " + ' ' + right('00' + " & GBasic.GBGlobal.GB.SQLConverter.GTrim(GAccount.GAGlobal.GA.BaseType, GBasic.GBGlobal.GB.SQLConverter.GCStr(GAccount.GAGlobal.GA.BaseType, GBasic.GBGlobal.GB.SQLConverter.GDatePart(GAccount.GAGlobal.GA.BaseType, "h", "OperationDate"))) & ",2)"

                strHConvert = GBasic.GBGlobal.GB.SQLConverter.GCFix(GAccount.GAGlobal.GA.BaseType, GBasic.GBGlobal.GB.SQLConverter.GDatePart(GAccount.GAGlobal.GA.BaseType, "n", "OperationDate") & "/" & intFrq) & "*" & intFrq
                strDateConvert &= " + ':' + right('00' + " & GBasic.GBGlobal.GB.SQLConverter.GTrim(GAccount.GAGlobal.GA.BaseType, GBasic.GBGlobal.GB.SQLConverter.GCStr(GAccount.GAGlobal.GA.BaseType, strHConvert)) & ",2)"
                SQLGroupDay = strDateConvert
            ' Bucket "yy/mm/dd HH:00", where the hour becomes the end of its interval:
            ' (Fix(h/intFrq)+1)*intFrq. With intFrq 4 and hour 14 this gives (3+1)*4=16, so "…
            ' 16:00", and hours 12 to 15 all share that bucket.
            Case 17
                strDateConvert = GBasic.GBGlobal.GB.SQLConverter.GFormatDate(GAccount.GAGlobal.GA.BaseType, "OperationDate", "yy/mm/dd")
                strHConvert = "(" & GBasic.GBGlobal.GB.SQLConverter.GCFix(GAccount.GAGlobal.GA.BaseType, GBasic.GBGlobal.GB.SQLConverter.GDatePart(GAccount.GAGlobal.GA.BaseType, "h", "OperationDate") & "/" & intFrq) & "+1)*" & intFrq
                strDateConvert &= " + ' ' + right('0' + " & GBasic.GBGlobal.GB.SQLConverter.GTrim(GAccount.GAGlobal.GA.BaseType, GBasic.GBGlobal.GB.SQLConverter.GCStr(GAccount.GAGlobal.GA.BaseType, strHConvert)) & ",2) + ':00'"

                SQLGroupDay = strDateConvert
            ' Bucket "yy/mm/dd", with the day rounded down to a multiple of intFrq. With intFrq 5,
            ' day 17 becomes 15 and day 3 becomes 0, shown as "00". For other unit values
            ' SQLGroupDay stays empty.
            Case 16
                strDateConvert = GBasic.GBGlobal.GB.SQLConverter.GFormatDate(GAccount.GAGlobal.GA.BaseType, "OperationDate", "yy/mm")
                strHConvert = GBasic.GBGlobal.GB.SQLConverter.GCFix(GAccount.GAGlobal.GA.BaseType, GBasic.GBGlobal.GB.SQLConverter.GDatePart(GAccount.GAGlobal.GA.BaseType, "d", "OperationDate") & "/" & intFrq) & "*" & intFrq
                strDateConvert &= " + '/' + right('0' + " & GBasic.GBGlobal.GB.SQLConverter.GTrim(GAccount.GAGlobal.GA.BaseType, GBasic.GBGlobal.GB.SQLConverter.GCStr(GAccount.GAGlobal.GA.BaseType, strHConvert)) & ",2)"
                SQLGroupDay = strDateConvert
        End Select

        ' Each result row holds one bucket, its transaction count and the company code, plus one
        ' column per grouping level. The column aliases are the names read back in the loop below.
        strSQL = "SELECT " & SQLGroupDay & " as CrowdsTime"
        strSQL &= ", count(SO.TransactionCode) AS CrowdsNbTrans, SO.CompanyCode"

        ' The date criterion is selected as OpeDate so the loop can read it under a fixed name.
        ' The other criteria keep their own column names.
        Select Case grp1
            Case ESaleBookGrpCriteria.ESBGCDate : strSQL &= ", " & GBasic.GBGlobal.GB.SQLConverter.GFormatDate(GAccount.GAGlobal.GA.BaseType, "SO.OperationDate", GGlobal.DATEFORM) & " as OpeDate"
            Case ESaleBookGrpCriteria.ESBGCUser : strSQL &= ", CS.UserCode"
            Case ESaleBookGrpCriteria.ESBGCCashDeskModel : strSQL &= ", CS.CashDeskModelCode"
            Case ESaleBookGrpCriteria.ESBGCCashdesk : strSQL &= ", CS.CashDeskCode"
        End Select
        ' A level is only added when NbGrp reaches it, so with NbGrp 1 the query groups by bucket
        ' and grp1 only.
        If NbGrp >= 2 Then
            Select Case grp2
                Case ESaleBookGrpCriteria.ESBGCDate : strSQL &= ", " & GBasic.GBGlobal.GB.SQLConverter.GFormatDate(GAccount.GAGlobal.GA.BaseType, "SO.OperationDate", GGlobal.DATEFORM) & " as OpeDate"
                Case ESaleBookGrpCriteria.ESBGCUser : strSQL &= ", CS.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel : strSQL &= ", CS.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk : strSQL &= ", CS.CashDeskCode"
            End Select
        End If
        If NbGrp >= 3 Then
            Select Case grp3
                Case ESaleBookGrpCriteria.ESBGCDate : strSQL &= ", " & GBasic.GBGlobal.GB.SQLConverter.GFormatDate(GAccount.GAGlobal.GA.BaseType, "SO.OperationDate", GGlobal.DATEFORM) & " as OpeDate"
                Case ESaleBookGrpCriteria.ESBGCUser : strSQL &= ", CS.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel : strSQL &= ", CS.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk : strSQL &= ", CS.CashDeskCode"
            End Select
        End If
        ' Implicit join: each operation is matched to its cash state through company code and
        ' CashState_InternalRef.
        strSQL &= " FROM SaleOperation AS SO, CashState as CS "
        strSQL &= " WHERE SO.CompanyCode = CS.CompanyCode"
        strSQL &= " AND SO.CashState_InternalRef = CS.InternalRef "

        ' Both bounds are inclusive and compared on the full date and time.
        strSQL &= " AND SO.OperationDate >= " & DateDeb.DateTimeVBtoSQL(GAccount.GAGlobal.GA.BaseType)
        strSQL &= " AND SO.OperationDate <= " & DateEnd.DateTimeVBtoSQL(GAccount.GAGlobal.GA.BaseType)

        ' MakeLimit appends a filter clause on the given column for each criteria collection.
        strSQL &= GGlobal.MakeLimit(Users, "CS.UserCode")
        strSQL &= GGlobal.MakeLimit(CDs, "CS.CashDeskCode")
        strSQL &= GGlobal.MakeLimit(CDMs, "CS.CashDeskModelCode")
        ' Keeps only the operation with the highest InternalRef for each transaction within its
        ' company and cash state, so a transaction with several operation rows is counted once.
        strSQL &= " AND SO.InternalRef = (SELECT Max(InternalRef) FROM  SaleOperation OS WHERE SO.CompanyCode = OS.CompanyCode"
        strSQL &= " AND SO.CashState_InternalRef = OS.CashState_InternalRef AND SO.TransactionCode = OS.TransactionCode"
        strSQL &= " GROUP BY TransactionCode)"
        ' The GROUP BY list repeats the exact SELECT expressions level by level, because every
        ' column that is not aggregated must be grouped. A change to one list has to be made to
        ' the other.
        strSQL &= " GROUP BY SO.CompanyCode," & SQLGroupDay
        Select Case grp1
            Case ESaleBookGrpCriteria.ESBGCDate : strSQL &= ", " & GBasic.GBGlobal.GB.SQLConverter.GFormatDate(GAccount.GAGlobal.GA.BaseType, "SO.OperationDate", GGlobal.DATEFORM)
            Case ESaleBookGrpCriteria.ESBGCUser : strSQL &= ", CS.UserCode"
            Case ESaleBookGrpCriteria.ESBGCCashDeskModel : strSQL &= ", CS.CashDeskModelCode"
            Case ESaleBookGrpCriteria.ESBGCCashdesk : strSQL &= ", CS.CashDeskCode"
        End Select
        If NbGrp >= 2 Then
            Select Case grp2
                Case ESaleBookGrpCriteria.ESBGCDate : strSQL &= ", " & GBasic.GBGlobal.GB.SQLConverter.GFormatDate(GAccount.GAGlobal.GA.BaseType, "SO.OperationDate", GGlobal.DATEFORM)
                Case ESaleBookGrpCriteria.ESBGCUser : strSQL &= ", CS.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel : strSQL &= ", CS.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk : strSQL &= ", CS.CashDeskCode"
            End Select
        End If
        If NbGrp >= 3 Then
            Select Case grp3
                Case ESaleBookGrpCriteria.ESBGCDate : strSQL &= ", " & GBasic.GBGlobal.GB.SQLConverter.GFormatDate(GAccount.GAGlobal.GA.BaseType, "SO.OperationDate", GGlobal.DATEFORM)
                Case ESaleBookGrpCriteria.ESBGCUser : strSQL &= ", CS.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel : strSQL &= ", CS.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk : strSQL &= ", CS.CashDeskCode"
            End Select
        End If

        ' RSOperation is only read when this call succeeds.
        If blnResult Then blnResult = GAccount.GAGlobal.GA.ExecuteQueryWithResultNoNbr(strSQL, RSOperation)

        If blnResult Then
            ' Label collections are built only for the levels in use, each from its own criterion.
            blnResult = GGlobal.MakeColLabel(Col2, Company, grp1)
            If NbGrp >= 2 AndAlso blnResult Then blnResult = GGlobal.MakeColLabel(Col4, Company, grp2)
            If NbGrp >= 3 AndAlso blnResult Then blnResult = GGlobal.MakeColLabel(Col6, Company, grp3)

            ' The change counter is reset on every call, so a second Make does not add to the
            ' first run's count.
            lngNbValCol1 = 0
            strValCol1 = String.Empty

            If blnResult Then
                If Not RSOperation.EOF Then
                    ' The loop ends on the last row or on the first failed save.
                    Do While Not RSOperation.EOF And blnResult
                        Item = New GRCrowdsBook
                        ' Ajout calendar

                        If blnFirst Then
                            ' Period fields are copied from Periods as it is when created in this
                            ' method.
                            Item.PeriodStartDate.Value = Periods.StartDate.Value
                            Item.PeriodEndDate.Value = Periods.EndDate.Value
                            Item.PeriodLabel.Value = Periods.PeriodType_Code.Value

                            ' Time is the bucket text built above and NbTrans the transaction
                            ' count for this bucket and group combination.
                            Item.Time.Value = RSOperation.rdoColumns("crowdstime").Value
                            Item.NbTrans = RSOperation.rdoColumns("CrowdsNbTrans").Value
                            ' Group columns are filled only when DetailGroup is set, otherwise the
                            ' row holds just the bucket and count. Odd columns get the raw code,
                            ' or the date in reversed database format so it sorts, and even
                            ' columns get the display text.
                            If DetailGroup Then
                                Select Case grp1
                                    Case ESaleBookGrpCriteria.ESBGCDate
                                        IgbdStartDate.Value = RSOperation.rdoColumns("OpeDate").Value
                                        Item.Col1.Value = IgbdStartDate.DateFormatStringRevDB
                                        Goanddore.Value = String.Empty
                                    Case ESaleBookGrpCriteria.ESBGCUser
                                        Item.Col1.SQLToVB(RSOperation.rdoColumns("UserCode").Value)
                                        ' Goanddore becomes the "CompanyCode-Code" key used to
                                        ' find the display label in the level's collection. For
                                        ' the date criterion it is emptied because the date is
                                        ' formatted directly.
                                        Goanddore.Value = GGlobal.TrimObj(RSOperation.rdoColumns("CompanyCode").Value) & "-" & Item.Col1.Value
                                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                                        Item.Col1.SQLToVB(RSOperation.rdoColumns("CashDeskModelCode").Value)
                                        Goanddore.Value = GGlobal.TrimObj(RSOperation.rdoColumns("CompanyCode").Value) & "-" & Item.Col1.Value
                                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                                        Item.Col1.SQLToVB(RSOperation.rdoColumns("CashDeskCode").Value)
                                        Goanddore.Value = GGlobal.TrimObj(RSOperation.rdoColumns("CompanyCode").Value) & "-" & Item.Col1.Value
                                End Select
                                ' Counts a change only when the value differs from the previous
                                ' row. Rows A, A, B, A give 3, not 2.
                                If Item.Col1.Value <> strValCol1 Then
                                    strValCol1 = Item.Col1.Value
                                    lngNbValCol1 += 1
                                End If
                                ' The date's display text comes from IgbdStartDate, which was just
                                ' set from OpeDate above.
                                Select Case grp1
                                    Case ESaleBookGrpCriteria.ESBGCDate : Item.Col2.Value = IgbdStartDate.DateFormatString
                                    Case Else
                                        Item.Col2.Value = GGlobal.FindLabel(Col2, Goanddore.Value)
                                End Select
                                ' Levels 2 and 3 repeat the level-1 logic on Col3/Col4 and
                                ' Col5/Col6 with their own label collections.
                                If NbGrp >= 2 Then
                                    Select Case grp2
                                        Case ESaleBookGrpCriteria.ESBGCDate
                                            IgbdStartDate.Value = RSOperation.rdoColumns("OpeDate").Value
                                            Item.Col3.Value = IgbdStartDate.DateFormatStringRevDB
                                            Goanddore.Value = String.Empty
                                        Case ESaleBookGrpCriteria.ESBGCUser
                                            Item.Col3.SQLToVB(RSOperation.rdoColumns("UserCode").Value)
                                            Goanddore.Value = GGlobal.TrimObj(RSOperation.rdoColumns("CompanyCode").Value) & "-" & Item.Col3.Value
                                        Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                                            Item.Col3.SQLToVB(RSOperation.rdoColumns("CashDeskModelCode").Value)
                                            Goanddore.Value = GGlobal.TrimObj(RSOperation.rdoColumns("CompanyCode").Value) & "-" & Item.Col3.Value
                                        Case ESaleBookGrpCriteria.ESBGCCashdesk
                                            Item.Col3.SQLToVB(RSOperation.rdoColumns("CashDeskCode").Value)
                                            Goanddore.Value = GGlobal.TrimObj(RSOperation.rdoColumns("CompanyCode").Value) & "-" & Item.Col3.Value
                                    End Select
                                    Select Case grp2
                                        Case ESaleBookGrpCriteria.ESBGCDate : Item.Col4.Value = IgbdStartDate.DateFormatString
                                        Case Else
                                            Item.Col4.Value = GGlobal.FindLabel(Col4, Goanddore.Value)
                                    End Select
                                End If
                                ' Col5 and Col6 are only filled when three grouping levels are in
                                ' use.
                                If NbGrp >= 3 Then
                                    Select Case grp3
                                        Case ESaleBookGrpCriteria.ESBGCDate
                                            IgbdStartDate.Value = RSOperation.rdoColumns("OpeDate").Value
                                            Item.Col5.Value = IgbdStartDate.DateFormatStringRevDB
                                            Goanddore.Value = String.Empty
                                        Case ESaleBookGrpCriteria.ESBGCUser
                                            Item.Col5.SQLToVB(RSOperation.rdoColumns("UserCode").Value)
                                            Goanddore.Value = GGlobal.TrimObj(RSOperation.rdoColumns("CompanyCode").Value) & "-" & Item.Col5.Value
                                        Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                                            Item.Col5.SQLToVB(RSOperation.rdoColumns("CashDeskModelCode").Value)
                                            Goanddore.Value = GGlobal.TrimObj(RSOperation.rdoColumns("CompanyCode").Value) & "-" & Item.Col5.Value
                                        Case ESaleBookGrpCriteria.ESBGCCashdesk
                                            Item.Col5.SQLToVB(RSOperation.rdoColumns("CashDeskCode").Value)
                                            Goanddore.Value = GGlobal.TrimObj(RSOperation.rdoColumns("CompanyCode").Value) & "-" & Item.Col5.Value
                                    End Select
                                    Select Case grp3
                                        Case ESaleBookGrpCriteria.ESBGCDate
                                            Item.Col6.Value = IgbdStartDate.DateFormatString
                                        Case Else
                                            Item.Col6.Value = GGlobal.FindLabel(Col6, Goanddore.Value)
                                    End Select
                                End If
                            End If
                            ' AddNew(True) saves the row. Only a successful save counts toward the
                            ' progress total.
                            blnResult = Item.AddNew(True)
                            If blnResult Then
                                i = i + 1
                                ' The status bar is refreshed every 50 saved rows, at 50, 100 and
                                ' so on, not on each row.
                                If i Mod 50 = 0 Then
                                    StatusBar.State(GUI.GStatusBar.EState.EInProgress, GGlobal.MMessage.FindMessage(Message.EMType.EMData, 1) & " (" & i & ")")
                                End If
                            End If
                        End If

                        ' The cursor does not move after a failure, and the loop ends on the
                        ' changed blnResult.
                        If blnResult Then
                            RSOperation.MoveNext()
                        End If
                    Loop
                End If
            End If
        End If
        ' True only when every step ran and all rows were saved. An empty result set still returns
        ' True.
        Make = blnResult
    End Function

    ''' <summary>
    ''' Header must run before Edit, because the Reset here would clear the formulas Edit sets.
    ''' </summary>
    Public Sub Header(ByRef Company As GData.GCompany, _
                    ByRef Users As GCollectionGCriteria, _
                    ByRef CDMs As GCollectionGCriteria, _
                    ByRef CDs As GCollectionGCriteria, _
                    ByRef DateDeb As GBasic.GBDate, _
                    ByRef DateEnd As GBasic.GBDate, ByRef CalendarCode As GBasic.GBString)

        ' Clears earlier formula and report settings so values from a previous report do not carry
        ' over.
        GGlobal.GRI.CR.Reset()

        ' Slot 0 shows a label, the current date and time and the active season, and slot 1 shows
        ' the company name and code. VBtoCR prepares each value for use inside the quoted formula
        ' text.
        GGlobal.GRI.CR.FFormulas(0) = "FRHNow='" & GBasic.GBGlobal.GB.VBtoCR(GGlobal.MMessage.FindMessage(Message.EMType.EMInfo, 0)) & " " & Now() & " - " & GBasic.GBGlobal.GB.VBtoCR(GBasic.GBGlobal.GB.ActiveSeasonLabel) & "'"
        GGlobal.GRI.CR.FFormulas(1) = "FRHEditComp='" & Company.Name.VBtoCR & " (" & Company.Code.VBtoCR & ")'"
        ' With no calendar, slots 2 and 3 show the begin and end dates. With a calendar, slot 2
        ' shows the calendar code and slot 3 stays as Reset left it.
        If CalendarCode Is Nothing Then
            GGlobal.GRI.CR.FFormulas(2) = "FRHBeginDate='" & GBasic.GBGlobal.GB.Tabul(GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, 5), TABU) & ": " & DateDeb.DateFormatString & "'"
            GGlobal.GRI.CR.FFormulas(3) = "FRHEndDate='" & GBasic.GBGlobal.GB.Tabul(GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, 6), TABU) & ": " & DateEnd.DateFormatString() & "'"
        Else
            ' Label 26 is ECalendar in Label.
            GGlobal.GRI.CR.FFormulas(2) = "FRHBeginDate='" & GBasic.GBGlobal.GB.Tabul(GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, 26), TABU) & ": " & CalendarCode.Value & "'"
        End If

        ' The filter text is rebuilt from empty and gets one line each for users (7), cash desk
        ' models (9) and cash desks (8), each label padded to TABU characters.
        GGlobal.ClearReportFilter()
        GGlobal.MakeReportFilter(GBasic.GBGlobal.GB.Tabul(GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, 7), TABU) & ": ", Users, False)
        GGlobal.MakeReportFilter(GBasic.GBGlobal.GB.Tabul(GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, 9), TABU) & ": ", CDMs, False)
        GGlobal.MakeReportFilter(GBasic.GBGlobal.GB.Tabul(GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, 8), TABU) & ": ", CDs, False)


    End Sub

    ''' <summary>
    ''' Reads lngNbValCol1 and may update the CrowdsBook table, so it depends on an earlier Make.
    ''' </summary>
    Public Sub Edit(ByRef destination As Short, _
                    ByRef grp1 As GDeclaration.ESaleBookGrpCriteria, ByRef grp2 As GDeclaration.ESaleBookGrpCriteria, ByRef grp3 As GDeclaration.ESaleBookGrpCriteria, _
                    ByRef Detail As Boolean, ByRef DetailGroup As Boolean, _
                    ByRef RTitle As GBasic.GBString, ByRef CalendarCode As GBasic.GBString, ByRef Graph As GDeclaration.EGraphicType, _
                    ByRef intFrq As Short, ByRef intUnite As Short)
        Dim pos As Short
        Dim NbGrp As Integer
        Dim strTitle As String = String.Empty
        Dim blnResult As Boolean

        blnResult = True
        NbGrp = GGlobal.GiveNbGrp(grp1, grp2, grp3)

        ' A non-empty RTitle always wins. Otherwise the title is built from the grouping labels
        ' when DetailGroup is set, or a single simple title is used.
        If RTitle.Value = String.Empty Then
            If DetailGroup Then
                Select Case grp1
                    Case ESaleBookGrpCriteria.ESBGCDate : GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, Label.ELTitleDate)
                    Case ESaleBookGrpCriteria.ESBGCUser : GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, Label.ELTitleUser)
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel : GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, Label.ELTitleCashDeskModel)
                    Case ESaleBookGrpCriteria.ESBGCCashdesk : GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, Label.ELTitleCashDesk)
                End Select
                ' The level-2 title is appended only with no graph, or when level 1 has one value,
                ' since Edit then folds level 2 into the graph labels. For example, with a bar
                ' graph and two level-1 values it is left out.
                If NbGrp >= 2 And (Graph = GDeclaration.EGraphicType.EGTNone Or lngNbValCol1 = 1) Then
                    Select Case grp2
                        Case ESaleBookGrpCriteria.ESBGCDate : GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, Label.ELTitleDate2)
                        Case ESaleBookGrpCriteria.ESBGCUser : GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, Label.ELTitleUser2)
                        Case ESaleBookGrpCriteria.ESBGCCashDeskModel : GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, Label.ELTitleCashDeskModel2)
                        Case ESaleBookGrpCriteria.ESBGCCashdesk : GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, Label.ELTitleCashDesk2)
                    End Select
                End If
                ' The level-3 title is only used when no graph is drawn.
                If NbGrp >= 3 And Graph = GDeclaration.EGraphicType.EGTNone Then
                    Select Case grp3
                        Case ESaleBookGrpCriteria.ESBGCDate : GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, Label.ELTitleDate2)
                        Case ESaleBookGrpCriteria.ESBGCUser : GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, Label.ELTitleUser2)
                        Case ESaleBookGrpCriteria.ESBGCCashDeskModel : GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, Label.ELTitleCashDeskModel2)
                        Case ESaleBookGrpCriteria.ESBGCCashdesk : GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, Label.ELTitleCashDesk2)
                    End Select
                End If
                If Detail Then
                    GGlobal.GRI.CR.ReportTitle &= " " & GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, Label.ELTitleDetail)
                End If
            Else
                GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, Label.ELTitleSimple)
            End If
        Else
            GGlobal.GRI.CR.ReportTitle = RTitle.Value
        End If
        ' The window caption always matches the final report title.
        GGlobal.GRI.CR.WindowTitle = GGlobal.GRI.CR.ReportTitle

        ' Edit's formula slots start at 5 because Header uses slots 0 to 3. Slots 5 to 13 are set
        ' below.
        pos = 5
        GGlobal.GRI.CR.FFormulas(CShort(pos + 0)) = "FGH1NbOperation='" & GBasic.GBGlobal.GB.VBtoCR(GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, Label.ELNbOperation)) & "'"
        GGlobal.GRI.CR.FFormulas(CShort(pos + 1)) = "FGH1OperationDate='" & GBasic.GBGlobal.GB.VBtoCR(GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, Label.ELEchantillon)) & "'"
        GGlobal.GRI.CR.FFormulas(CShort(pos + 2)) = "FGF1Total='" & GBasic.GBGlobal.GB.VBtoCR(GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, Label.ELTotal)) & "'"
        GGlobal.GRI.CR.FFormulas(CShort(pos + 3)) = "FRFGeneral='" & GBasic.GBGlobal.GB.VBtoCR(GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, Label.ELGeneral)) & "'"

        ' FNbGrp passes the number of grouping levels as text, e.g. '2'.
        GGlobal.GRI.CR.FFormulas(CShort(pos + 4)) = "FNbGrp='" & Trim(Str(NbGrp)) & "'"
        ' FSimple is '1' only for one grouping level of payment type without Detail, and '0' in
        ' all other cases.
        If NbGrp = 1 And grp1 = ESaleBookGrpCriteria.ESBGCPaymentType And Detail = False Then
            'Simple Bcard Non Avoir
            GGlobal.GRI.CR.FFormulas(CShort(pos + 5)) = "FSimple='1'"
        Else
            GGlobal.GRI.CR.FFormulas(CShort(pos + 5)) = "FSimple='0'"
        End If

        ' FCalendarCode is empty when no calendar was chosen.
        If Not CalendarCode Is Nothing Then
            GGlobal.GRI.CR.FFormulas(CShort(pos + 6)) = "FCalendarCode='" & CalendarCode.Value & "'"
        Else
            GGlobal.GRI.CR.FFormulas(CShort(pos + 6)) = "FCalendarCode=''"
        End If
        ' IIf gives 1 or 0, so FDetailGroup is '1' or '0'.
        GGlobal.GRI.CR.FFormulas(CShort(pos + 7)) = "FDetailGroup='" & IIf(DetailGroup = True, 1, 0) & "'"

        ' strTitle receives the report file name, which is used for ReportFileName below. Without
        ' the setting nothing is printed.
        blnResult = GGlobal.Config.ReadString("ReportCrowdsBook", "Report", String.Empty, strTitle, False)
        ' This exit comes before the graph setup and before the table update.
        If Not blnResult Then Exit Sub


        ' Graph settings are only set when a graph type is chosen, otherwise FGraph is 'FALSE'.
        If Not Graph = GDeclaration.EGraphicType.EGTNone Then
            ' With one level-1 value and more than one level, the level-2 value is appended to
            ' CrowdsCol2 in every saved row. This matches the title rule above that keeps the
            ' level-2 title in this case.
            If lngNbValCol1 = 1 And NbGrp > 1 Then
                GGlobal.MDB.ExecuteQuery("Update CrowdsBook set CrowdsCol2=CrowdsCol2 + ' ' + CrowdsCol3;")
            End If
            ' Only bars and pie set a graph type string. Other graph types still get the section,
            ' FGraph and text settings below.
            Select Case Graph
                Case GDeclaration.EGraphicType.EGTBars : GGlobal.GRI.CR.GraphType(0) = "REPORTHDR.0.3;0;SIDEBYSIDE"
                Case GDeclaration.EGraphicType.EGTPie : GGlobal.GRI.CR.GraphType(0) = "REPORTHDR.0.3;0;PIE"
            End Select

            ' Section and graph text are set together with FGraph='TRUE' in slot 13.
            GGlobal.GRI.CR.SectionFormat(0) = "REPORTFTR.0.0;F;;;;;;;;"
            GGlobal.GRI.CR.FFormulas(CShort(pos + 8)) = "FGraph='TRUE'"
            ' The graph text holds the main title, the interval built from intFrq and the unit
            ' label, and the Y-axis label. For example, intFrq 15 with intUnite 18 gives the
            ' ELDifference label, "15", then the ELTitleMinute label.
            GGlobal.GRI.CR.GraphText(0) = "REPORTHDR.0.3;0;" & GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, Label.ELMainTitle) & ";;" & GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, Label.ELDifference) & " " & intFrq & " " & GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, intUnite) & ";;;;" & GGlobal.MMessage.FindMessage(Message.EMType.EMLabel, Label.EYLabelGraph) & ";"
        Else
            GGlobal.GRI.CR.FFormulas(CShort(pos + 8)) = "FGraph='FALSE'"
        End If

        ' The report file is looked for in the G7Path folder, under the name read from the
        ' configuration.
        GGlobal.GRI.CR.ReportFileName = GBasic.GBGlobal.GB.G7Path & "\" & strTitle

        GGlobal.GRI.CR.Destination = destination
        GGlobal.GRI.CR.WindowState = System.Windows.Forms.FormWindowState.Maximized

        ' InitCR runs after all properties are set, and Action = 1 comes last so the report starts
        ' with every formula, title and graph setting in place.
        GGlobal.GRI.InitCR()

        GGlobal.GRI.CR.Action = 1


    End Sub

End Class
