' Builds the anomalies book report from sale operations, their cash states and their recorded
' errors. Make queries these rows, filtered by company, by a date range or calendar periods, and
' by the caller's criteria, and writes one GRAnomaliesBook record per result row through AddNew.
' FillData fills the code and label pair for each of up to three grouping levels, using the label
' lists that Make builds in Col2, Col4 and Col6. Header resets the report engine and sets the
' header and filter formulas. Edit then sets the title and the formulas from index 5 upward, reads
' the report file name from configuration and starts output.
Option Strict Off
Option Explicit On

Imports GBasic
Imports GBCard
Imports GSale
Imports GData


Public Class GReportAnomaliesBook

    ''' <summary>
    ''' Each value here equals the second argument of a FindMessage(37, n) call in Header or Edit,
    ''' for example ELBeginDate = 6 and FindMessage(37, 6) for the begin-date line. Those calls pass
    ''' literal numbers, so changing a value here does not change which message is shown.
    ''' </summary>
    Private Enum Label
        ELHCompany = 0
        ELHUser = 1
        ELHCashDeskModel = 2
        ELHCashDesk = 3
        ELHTicketNumber = 4
        ELHAnomalieDate = 5
        ELBeginDate = 6
        ELEndDate = 7
        ELCalendar = 8
        LTitleDate = 9
        LTitleDate2 = 10
        LTitleUser = 11
        LTitleUser2 = 12
        LTitleCashDeskModel = 13
        LTitleCashDeskModel2 = 14
        LTitleCashDesk = 15
        LTitleCashDesk2 = 16
        LTitlePositionNumber = 17
        LTitlePositionNumber2 = 18
        LTitleAnomalieDate = 19
        LTitleAnomalieDate2 = 20
        LCashDeskModel = 21
        LCashDesk = 22
        LUser = 23
        LPositionNumber = 24
        LTransaction = 25
        LOperationNumber = 26
        LAnomalieDate = 27
        LNumFirstTicket = 28
        LQuantity = 29
        LErrorLabel = 30
        LTotal = 31
        LGeneral = 32
        EYLabelGraph = 33
        LRealNumberOfPrinted = 34
        ELHAnomalieCode = 35
    End Enum

    ''' <summary>
    ''' Widths passed to Tabul to pad the header and filter captions. TABU is used for every caption
    ''' except the end date, which is the only place TABUP is used.
    ''' </summary>
    Private Const TABU As Short = 18
    Private Const TABUP As Short = 8

    ''' <summary>
    ''' Label lists for grouping levels 1, 2 and 3. Make fills them with MakeColLabel, and FillData
    ''' looks up row labels in them. They are instance fields, so they keep their content between
    ''' calls.
    ''' </summary>
    Private Col2 As New GBasic.GCollectionGBString
    Private Col4 As New GBasic.GCollectionGBString
    Private Col6 As New GBasic.GCollectionGBString

    ''' <summary>
    ''' Returns True when every step succeeds, including the case where the query returns no rows.
    ''' Returns False as soon as the delete, the period setup, the query, a label list or an AddNew
    ''' fails. DateDeb and DateEnd are used only when CalendarCode is Nothing.
    ''' </summary>
    Public Function Make(ByVal Company As GBasic.GBString, _
                           ByVal Users As GCollectionGCriteria, ByVal CDMs As GCollectionGCriteria, _
                           ByVal CDs As GCollectionGCriteria, ByVal TNs As GCollectionGCriteria, _
                           ByVal Errs As GCollectionGCriteria, _
                           ByRef DateDeb As GBasic.GBDate, _
                           ByRef DateEnd As GBasic.GBDate, ByRef CalendarCode As GBasic.GBString, _
                           ByRef grp1 As GDeclaration.ESaleBookGrpCriteria, _
                           ByRef grp2 As GDeclaration.ESaleBookGrpCriteria, _
                           ByRef grp3 As GDeclaration.ESaleBookGrpCriteria, _
                           ByVal StatusBar As GUI.GStatusBar) As Boolean

        Dim myResult As GBasic.GMDBResultSet = Nothing
        Dim MRSaleBook As New GRAnomaliesBook
        Dim sqstring As String
        Dim boRes, Suc As Boolean
        Dim lopos As New GBasic.GBString
        Dim Nb As Integer
        Dim Cal As String = String.Empty
        Dim mydate As New GBasic.GBDate
        Dim aPeriod As New GData.GPeriod


        ' nbgrp decides whether grp2 and grp3 count. With nbgrp = 1, grp2 and grp3 add no columns
        ' and the level 2 and 3 record columns are set to empty strings. grp1 is always processed.
        Dim nbgrp As Integer = GGlobal.GiveNbGrp(grp1, grp2, grp3)
        Dim FirstTicket As String
        ' The chosen column name is used in the SELECT, the GROUP BY, the ticket-number limit and
        ' the read in the loop, so all four stay consistent.
        If (UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.UseControlTicketNumber.Value) Then
            FirstTicket = "NumControlTicket"
        Else
            FirstTicket = "NumFirstTicket"
        End If

        boRes = True
        Suc = True

        StatusBar.State(1, GGlobal.MMessage.FindMessage(0, 0) & "...")

        ' The delete runs before any record is added. If it fails, no later step runs and Make
        ' returns False.
        boRes = GGlobal.MRAnomaliesBook.DeleteAllGRAnomaliesBook(True)

        If CalendarCode IsNot Nothing Then
            ' In calendar mode MakeTMPPeriods fills Cal, which is appended to the WHERE clause in
            ' place of the DateDeb/DateEnd range. If this call fails, the query is never run.
            If boRes Then boRes = GGlobal.MakeTMPPeriods(Company, CalendarCode, Cal)
        End If

        ' The loop reads each of these columns by name, so renaming or aliasing one here requires
        ' the same change in the rdoColumns reads below.
        sqstring = "SELECT CS.CashDeskModelCode, CS.CashDeskCode, CS.UserCode, CS.PositionNumber,"
        sqstring = sqstring & " S.TransactionCode, S.InternalRef, S.TicketQuantity, S." & FirstTicket & ","
        sqstring = sqstring & " S.RealNumberOfPrinted, E.TicketNumber, E.ErrorDate, E.Label, S.CompanyCode, E.ErrorCode, E.ErrorInternalRef"

        ' AccountingDate is selected when the loop needs it to find a period (calendar mode) or
        ' when FillData needs it for an ESBGCDate grouping. Without it, those reads would find no
        ' such column.
        If (CalendarCode IsNot Nothing) Or (grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate) Or (grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate) Or (grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate) Or (grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCStartValidity) Or (grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCStartValidity) Or (grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCStartValidity) Then
            sqstring = sqstring & ",CS.AccountingDate as AccountingDate"
        End If


        ' Most grouping columns are already selected above. The ESBGCAnomalieDate case adds the
        ' formatted error date under the alias AnomalieDate, which is the column FillData reads
        ' for that grouping.
        Select Case grp1
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                sqstring = sqstring & ", CS.UserCode"
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                sqstring = sqstring & ", CS.CashDeskModelCode"
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                sqstring = sqstring & ", CS.CashDeskCode"
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCPositionNumber
                sqstring = sqstring & ", CS.PositionNumber"
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCAnomalieDate
                sqstring = sqstring & "," & UpgradeSupport.GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(UpgradeSupport.GAccountGAGlobal_definst.GA.BaseType, "E.ErrorDate", GGlobal.DATEFORM) & " as AnomalieDate"
        End Select

        If nbgrp >= 2 Then
            Select Case grp2
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                    sqstring = sqstring & ", CS.UserCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                    sqstring = sqstring & ", CS.CashDeskModelCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                    sqstring = sqstring & ", CS.CashDeskCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCPositionNumber
                    sqstring = sqstring & ", CS.PositionNumber"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCAnomalieDate
                    sqstring = sqstring & "," & UpgradeSupport.GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(UpgradeSupport.GAccountGAGlobal_definst.GA.BaseType, "E.ErrorDate", GGlobal.DATEFORM) & " as AnomalieDate"
            End Select
        End If

        If nbgrp >= 3 Then
            Select Case grp3
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                    sqstring = sqstring & ", CS.UserCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                    sqstring = sqstring & ", CS.CashDeskModelCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                    sqstring = sqstring & ", CS.CashDeskCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCPositionNumber
                    sqstring = sqstring & ", CS.PositionNumber"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCAnomalieDate
                    sqstring = sqstring & "," & UpgradeSupport.GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(UpgradeSupport.GAccountGAGlobal_definst.GA.BaseType, "E.ErrorDate", GGlobal.DATEFORM) & " as AnomalieDate"
            End Select
        End If

        ' This is a comma join. The conditions below link CashState to SaleOperation by company
        ' and internal reference, and SErrors to SaleOperation by company, cash state, transaction
        ' code and internal reference.
        sqstring = sqstring & " FROM SaleOperation AS S, CashState AS CS, SErrors AS E"
        sqstring = sqstring & " WHERE CS.CompanyCode=S.CompanyCode"
        sqstring = sqstring & " AND CS.InternalRef=S.CashState_InternalRef"
        ' The range check is inclusive at both ends, for example DateDeb = DateEnd selects a
        ' single accounting date.
        If CalendarCode Is Nothing Then
            sqstring = sqstring & " AND CS.AccountingDate >= " & DateDeb.DateTimeVBtoSQL(UpgradeSupport.GAccountGAGlobal_definst.GA.BaseType)
            sqstring = sqstring & " AND CS.AccountingDate <= " & DateEnd.DateTimeVBtoSQL(UpgradeSupport.GAccountGAGlobal_definst.GA.BaseType)
        Else
            sqstring = sqstring & Cal
        End If
        sqstring = sqstring & " AND S.CompanyCode" & Company.VBtoSQLEgal
        sqstring = sqstring & " AND S.CompanyCode=E.CompanyCode"
        sqstring = sqstring & " AND S.CashState_InternalRef=E.SCashState_InternalRef"
        sqstring = sqstring & " AND S.TransactionCode=E.TransactionCode"
        sqstring = sqstring & " AND S.InternalRef=E.InternalRef"
        ' Each helper appends a condition built from its criteria collection for the named column.
        sqstring = sqstring & GGlobal.MakeLimit(Users, "CS.UserCode")
        sqstring = sqstring & GGlobal.MakeLimit(CDs, "CS.CashDeskCode")
        sqstring = sqstring & GGlobal.MakeLimit(CDMs, "CS.CashDeskModelCode")
        sqstring = sqstring & GGlobal.MakeNumLimits(Errs, "E.ErrorCode")
        sqstring = sqstring & GGlobal.MakeTicketNumberLimit(TNs, "S." & FirstTicket)

        'GROUP BY
        sqstring = sqstring & " GROUP BY CS.CashDeskModelCode, CS.CashDeskCode, CS.UserCode,"
        ' Every non-aggregated column in the SELECT must also appear in GROUP BY. Each column or
        ' expression added to the SELECT above therefore has a matching entry here. Rows that are
        ' identical in all grouped columns collapse into one result row.
        sqstring = sqstring & " CS.PositionNumber, S.TransactionCode, S.InternalRef, S.TicketQuantity,"
        sqstring = sqstring & " S." & FirstTicket & ", S.RealNumberOfPrinted, E.TicketNumber, E.ErrorDate, E.Label,"
        sqstring = sqstring & " S.CompanyCode, E.ErrorCode, E.ErrorInternalRef"

        If (CalendarCode IsNot Nothing) Or (grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate) Or (grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate) Or (grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate) Or (grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCStartValidity) Or (grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCStartValidity) Or (grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCStartValidity) Then
            sqstring = sqstring & ", CS.AccountingDate"
        End If

        Select Case grp1
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                sqstring = sqstring & ", CS.UserCode"
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                sqstring = sqstring & ", CS.CashDeskModelCode"
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                sqstring = sqstring & ", CS.CashDeskCode"
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCPositionNumber
                sqstring = sqstring & ", CS.PositionNumber"
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCAnomalieDate
                ' The full date expression is repeated here instead of the AnomalieDate alias. It
                ' must stay identical to the expression in the SELECT.
                sqstring = sqstring & "," & UpgradeSupport.GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(UpgradeSupport.GAccountGAGlobal_definst.GA.BaseType, "E.ErrorDate", GGlobal.DATEFORM)
        End Select

        If nbgrp >= 2 Then
            Select Case grp2
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                    sqstring = sqstring & ", CS.UserCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                    sqstring = sqstring & ", CS.CashDeskModelCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                    sqstring = sqstring & ", CS.CashDeskCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCPositionNumber
                    sqstring = sqstring & ", CS.PositionNumber"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCAnomalieDate
                    sqstring = sqstring & "," & UpgradeSupport.GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(UpgradeSupport.GAccountGAGlobal_definst.GA.BaseType, "E.ErrorDate", GGlobal.DATEFORM)
            End Select
        End If

        If nbgrp >= 3 Then
            Select Case grp3
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                    sqstring = sqstring & ", CS.UserCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                    sqstring = sqstring & ", CS.CashDeskModelCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                    sqstring = sqstring & ", CS.CashDeskCode"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCPositionNumber
                    sqstring = sqstring & ", CS.PositionNumber"
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCAnomalieDate
                    sqstring = sqstring & "," & UpgradeSupport.GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(UpgradeSupport.GAccountGAGlobal_definst.GA.BaseType, "E.ErrorDate", GGlobal.DATEFORM)
            End Select
        End If

        ' Newest transactions and operations come first, and AddNew receives the records in this
        ' order.
        sqstring = sqstring & " ORDER BY S.TransactionCode DESC,S.InternalRef DESC"

        ' If any earlier step failed, the query is skipped and myResult stays Nothing. Every later
        ' use of myResult is guarded by boRes.
        If boRes Then boRes = UpgradeSupport.GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(sqstring, myResult)
        If boRes Then
            ' This plain assignment is safe because boRes is True here. AndAlso on the later
            ' levels skips further label lists after the first failure.
            boRes = GGlobal.MakeColLabel(Col2, Company, grp1)
            If nbgrp >= 2 Then
                boRes = boRes AndAlso GGlobal.MakeColLabel(Col4, Company, grp2)
            End If
            If nbgrp >= 3 Then
                boRes = boRes AndAlso GGlobal.MakeColLabel(Col6, Company, grp3)
            End If
            If boRes Then
                ' An empty result adds no records and leaves boRes True, so Make reports success.
                If Not myResult.EOF Then
                    ' The loop ends at the end of the results or at the first failed AddNew.
                    ' MoveNext runs only after a successful AddNew or a row that falls in no
                    ' period, and the False result is returned to the caller.
                    Do While Not (myResult.EOF Or Not boRes)

                        ' Outside calendar mode Suc stays True from its initial value, so every
                        ' row is kept. In calendar mode a date that falls in no period sets Suc to
                        ' False, and the row is skipped without changing boRes.
                        If (Not CalendarCode Is Nothing) Then
                            mydate.Value = CDate(myResult.rdoColumns("AccountingDate").Value)
                            Suc = GGlobal.FindSalePeriod(mydate, aPeriod)
                        End If
                        If Suc Then
                            ' Outside calendar mode aPeriod is never filled, so every record
                            ' receives the values of the freshly created GPeriod. The same
                            ' MRSaleBook object is reused for each row, so each field is assigned
                            ' every time.
                            MRSaleBook.PeriodStartDate.Value = aPeriod.StartDate.Value
                            MRSaleBook.PeriodEndDate.Value = aPeriod.EndDate.Value
                            MRSaleBook.PeriodLabel.Value = aPeriod.PeriodType_Code.Value
                            MRSaleBook.CompanyCode.SQLToVB(myResult.rdoColumns("CompanyCode").Value)

                            ' Unlike TicketNumber, these columns are converted without a DBNull
                            ' check. A NULL value makes CInt or CShort throw an
                            ' InvalidCastException out of Make.
                            MRSaleBook.SOperation_InternalRef = CInt(myResult.rdoColumns("InternalRef").Value)

                            MRSaleBook.CashDeskModelCode.SQLToVB(myResult.rdoColumns("CashDeskModelCode").Value)
                            MRSaleBook.CashDeskCode.SQLToVB(myResult.rdoColumns("CashDeskCode").Value)
                            MRSaleBook.UserCode.SQLToVB(myResult.rdoColumns("UserCode").Value)

                            MRSaleBook.PositionNumber = CInt(myResult.rdoColumns("PositionNumber").Value)

                            MRSaleBook.TransactionCode = CInt(myResult.rdoColumns("TransactionCode").Value)

                            ' CShort throws an OverflowException for values outside -32768 to
                            ' 32767.
                            MRSaleBook.TicketQuantity = CShort(myResult.rdoColumns("TicketQuantity").Value)

                            ' TicketNumber can be NULL. It is copied when a value is present and
                            ' set to 0 otherwise.
                            If Not IsDBNull(myResult.rdoColumns("TicketNumber").Value) Then
                                MRSaleBook.TicketNumber = CInt(myResult.rdoColumns("TicketNumber").Value)
                            Else
                                MRSaleBook.TicketNumber = 0
                            End If

                            ' This column is read by the same name that was selected, either
                            ' NumControlTicket or NumFirstTicket.
                            MRSaleBook.NumFirstTicket = CInt(myResult.rdoColumns(FirstTicket).Value)

                            MRSaleBook.RealNumberOfPrinted = CShort(myResult.rdoColumns("RealNumberOfPrinted").Value)

                            MRSaleBook.ErrorInternalRef = CInt(myResult.rdoColumns("ErrorInternalRef").Value)
                            MRSaleBook.ErrorCode = CInt(myResult.rdoColumns("ErrorCode").Value)
                            ' The error date goes through the text produced by
                            ' DateTimeFormatString and back through CDate. The stored value
                            ' therefore holds only what that format keeps.
                            mydate.Value = CDate(myResult.rdoColumns("ErrorDate").Value)
                            MRSaleBook.ErrorDate.Value = CDate(mydate.DateTimeFormatString)
                            MRSaleBook.ErrorLabel.Value = GGlobal.TrimObj(myResult.rdoColumns("Label").Value)

                            ' Level 1 writes Col1 and Col2 using the Col2 list, level 2 writes
                            ' Col3 and Col4 using Col4, and level 3 writes Col5 and Col6 using
                            ' Col6. Unused levels are cleared so that the reused record carries no
                            ' earlier values.
                            FillData(grp1, myResult, Col2, MRSaleBook.Col1, MRSaleBook.Col2)
                            If nbgrp >= 2 Then
                                FillData(grp2, myResult, Col4, MRSaleBook.Col3, MRSaleBook.Col4)
                            Else
                                MRSaleBook.Col3.Value = String.Empty
                                MRSaleBook.Col4.Value = String.Empty
                            End If
                            If nbgrp >= 3 Then
                                FillData(grp3, myResult, Col6, MRSaleBook.Col5, MRSaleBook.Col6)
                            Else
                                MRSaleBook.Col5.Value = String.Empty
                                MRSaleBook.Col6.Value = String.Empty
                            End If

                        End If
                        ' AddNew runs only for rows kept by the period check. A failure here ends
                        ' the loop with boRes False.
                        If Suc Then boRes = MRSaleBook.AddNew(True)

                        If boRes And Suc Then
                            Nb = Nb + 1
                            ' Progress is reported every 50 added records, for example at 50, 100
                            ' and 150. Rows skipped by the period check are not counted.
                            If Nb Mod 50 = 0 Then
                                StatusBar.State(1, GGlobal.MMessage.FindMessage(0, 1) & " (" & CStr(Nb) & ")")
                            End If
                        End If
                        If boRes Then myResult.MoveNext()
                    Loop
                End If
            End If
        End If
        ' boRes is False only when a step has failed. Rows skipped for lying outside every period
        ' do not affect it.
        Return boRes

    End Function
    ''' <summary>
    ''' Writes the code and label of one grouping level into the record fields passed in colCode and
    ''' colLabel. Date groupings build both values from the row's date. Every other grouping builds
    ''' a company-based key in buf and looks its label up in LabelList. A grouping value matching no
    ''' case leaves both fields unchanged.
    ''' </summary>
    Private Sub FillData(ByVal grp As GDeclaration.ESaleBookGrpCriteria, ByVal myResult As GBasic.GMDBResultSet, ByVal LabelList As GBasic.GCollectionGBString, ByRef colCode As GBasic.GBString, ByRef colLabel As GBasic.GBString)
        Dim buf As New GBasic.GBString
        Select Case grp
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCDate
                ' AccountingDate exists in the row only because Make selects it whenever any level
                ' is ESBGCDate. The code uses the reversed database format, and the label uses the
                ' display format.
                Dim tmpDate As New GBasic.GBDate(CDate(myResult.rdoColumns("AccountingDate").Value))
                colCode.Value = tmpDate.DateFormatStringRevDB
                colLabel.Value = tmpDate.DateFormatString
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                colCode.SQLToVB(myResult.rdoColumns("UserCode").Value)
                ' The lookup key is the trimmed company code, a dash and the code, for example
                ' company C1 and user U7 give C1-U7.
                buf.Value = GGlobal.TrimObj(myResult.rdoColumns("CompanyCode").Value) & "-" & colCode.Value
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                colCode.SQLToVB(myResult.rdoColumns("CashDeskModelCode").Value)
                buf.Value = GGlobal.TrimObj(myResult.rdoColumns("CompanyCode").Value) & "-" & colCode.Value
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                colCode.SQLToVB(myResult.rdoColumns("CashDeskCode").Value)
                buf.Value = GGlobal.TrimObj(myResult.rdoColumns("CompanyCode").Value) & "-" & colCode.Value
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCPositionNumber
                colCode.SQLToVB(myResult.rdoColumns("PositionNumber").Value)
                buf.Value = GGlobal.TrimObj(myResult.rdoColumns("CompanyCode").Value) & colCode.Value
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCAnomalieDate
                ' The AnomalieDate alias is selected only when a level is ESBGCAnomalieDate. This
                ' case is reached only for such a level, so the column is present.
                Dim tmpDate As New GBasic.GBDate(CDate(myResult.rdoColumns("AnomalieDate").Value))
                colCode.Value = tmpDate.DateFormatStringDB
                colLabel.Value = tmpDate.DateFormatString
        End Select

        ' Date groupings already set their label above. Every other grouping replaces colLabel
        ' with the result of FindLabel on the key in buf.
        Select Case grp
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCDate, GDeclaration.ESaleBookGrpCriteria.ESBGCAnomalieDate

            Case Else
                colLabel.Value = GGlobal.FindLabel(LabelList, buf.Value)
        End Select

    End Sub

    ''' <summary>
    ''' Begins the report setup with CR.Reset and fills formula indices 0 to 4. Edit does not call
    ''' Reset and writes its formulas from index 5 upward, so Header runs before Edit for each
    ''' report.
    ''' </summary>
    Public Sub Header(ByRef Company As GData.GCompany, ByRef companys As String, _
                       ByRef Users As GCollectionGCriteria, ByRef CDMs As GCollectionGCriteria, _
                       ByRef CDs As GCollectionGCriteria, ByRef PNs As GCollectionGCriteria, _
                       ByVal Errs As GCollectionGCriteria, _
            ByRef DateDeb As GBasic.GBDate, _
             ByRef DateEnd As GBasic.GBDate, ByRef CalendarCode As GBasic.GBString)
        GGlobal.GRI.CR.Reset()
        ' Each formula value is wrapped in single quotes, and text is passed through VBtoCR. The
        ' company name and code in the next formula use the VBtoCR member of GBString instead.
        GGlobal.GRI.CR.FFormulas(0) = "FRHNow='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(1, 0)) & " " & CStr(Now) & " - " & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(UpgradeSupport.GBasicGBGlobal_definst.GB.ActiveSeasonLabel) & "'"
        GGlobal.GRI.CR.FFormulas(1) = "FRHEditComp='" & Company.Name.VBtoCR & " (" & Company.Code.VBtoCR & ")'"
        GGlobal.GRI.CR.FFormulas(2) = "FRHCompany='" & UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(37, 0), TABU) & ": " & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(companys) & "'"
        ' In calendar mode index 3 shows the calendar code and index 4 is not set after the reset.
        ' Otherwise indices 3 and 4 show the begin and end dates.
        If (CalendarCode Is Nothing) Then
            GGlobal.GRI.CR.FFormulas(3) = "FRHBeginDate='" & UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(37, 6), TABU) & ": " & DateDeb.DateFormatString & "'"
            GGlobal.GRI.CR.FFormulas(4) = "FRHEndDate='" & UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(37, 7), TABUP) & ": " & DateEnd.DateFormatString & "'"
        Else
            GGlobal.GRI.CR.FFormulas(3) = "FRHBeginDate='" & UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(37, 8), TABU) & ": " & CalendarCode.Value & "'"
        End If
        ' The filter list is cleared first, so each call to Header builds it from scratch, with
        ' one entry per criteria collection. Errs uses caption message 35.
        GGlobal.ClearReportFilter()
        GGlobal.MakeReportFilter(UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(37, 1), TABU) & ": ", Users, False)
        GGlobal.MakeReportFilter(UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(37, 2), TABU) & ": ", CDMs, False)
        GGlobal.MakeReportFilter(UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(37, 3), TABU) & ": ", CDs, False)
        GGlobal.MakeReportFilter(UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(37, 4), TABU) & ": ", PNs, False)
        GGlobal.MakeReportFilter(UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(37, 35), TABU) & ": ", Errs, False)
    End Sub
    ''' <summary>
    ''' Sets the report title, the column-caption and flag formulas, and the output settings, then
    ''' starts the report. It uses the grouping criteria and CalendarCode that were given to Make
    ''' and Header.
    ''' </summary>
    Public Sub Edit(ByRef destination As Short, _
                        ByRef grp1 As GDeclaration.ESaleBookGrpCriteria, ByRef grp2 As GDeclaration.ESaleBookGrpCriteria, ByRef grp3 As GDeclaration.ESaleBookGrpCriteria, _
                        ByRef RTitle As GBasic.GBString, ByRef CalendarCode As GBasic.GBString)
        Dim reportname As String = String.Empty
        Dim z As Short
        Dim Suc As Boolean
        Dim nbgrp As Integer

        nbgrp = GGlobal.GiveNbGrp(grp1, grp2, grp3)

        Suc = True
        ' An empty RTitle produces a title built from the groupings. grp1 uses the odd messages 9
        ' to 19, and grp2 and grp3 append the even messages 10 to 20 after a space. For example,
        ' grp1 User and grp2 Cashdesk give message 11, a space, then message 16.
        If RTitle.Value = String.Empty Then
            Select Case grp1
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCDate
                    GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(37, 9)
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                    GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(37, 11)
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                    GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(37, 13)
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                    GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(37, 15)
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCPositionNumber
                    GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(37, 17)
                Case GDeclaration.ESaleBookGrpCriteria.ESBGCAnomalieDate
                    GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(37, 19)

            End Select
            ' grp2 and grp3 are appended only when nbgrp counts them, the same rule Make uses for
            ' the record columns.
            If nbgrp >= 2 Then
                Select Case grp2
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCDate
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(37, 10)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(37, 12)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(37, 14)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(37, 16)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCPositionNumber
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(37, 18)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCAnomalieDate
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(37, 20)
                End Select
            End If

            If nbgrp >= 3 Then
                Select Case grp3
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCDate
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(37, 10)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(37, 12)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(37, 14)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(37, 16)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCPositionNumber
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(37, 18)
                    Case GDeclaration.ESaleBookGrpCriteria.ESBGCAnomalieDate
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(37, 20)
                End Select
            End If
        Else
            GGlobal.GRI.CR.ReportTitle = RTitle.Value
        End If

        ' The window caption always matches the final title, whether it was built or supplied.
        GGlobal.GRI.CR.WindowTitle = GGlobal.GRI.CR.ReportTitle

        ' Column header formulas start at index z, after Header's FRHEndDate at 4, so z + 0
        ' through z + 17 fill indices 5 through 22.
        z = 5

        GGlobal.GRI.CR.FFormulas(z + 0) = "FGH1CashDeskModel='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(37, 21)) & "'"
        GGlobal.GRI.CR.FFormulas(z + 1) = "FGH1CashDesk='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(37, 22)) & "'"
        GGlobal.GRI.CR.FFormulas(z + 2) = "FGH1User='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(37, 23)) & "'"
        GGlobal.GRI.CR.FFormulas(z + 3) = "FGH1PositionNumber='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(37, 24)) & "'"
        GGlobal.GRI.CR.FFormulas(z + 4) = "FGH1Transaction='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(37, 25)) & "'"
        GGlobal.GRI.CR.FFormulas(z + 5) = "FGH1OperationNumber='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(37, 26)) & "'"
        GGlobal.GRI.CR.FFormulas(z + 6) = "FGH1AnomalieDate='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(37, 27)) & "'"
        GGlobal.GRI.CR.FFormulas(z + 7) = "FGH1NumFirstTicket='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(37, 28)) & "'"
        GGlobal.GRI.CR.FFormulas(z + 9) = "FGH1Quantity='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(37, 29)) & "'"
        GGlobal.GRI.CR.FFormulas(z + 10) = "FGH1ErrorLabel='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(37, 30)) & "'"

        GGlobal.GRI.CR.FFormulas(z + 11) = "FGF1Total='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(37, 31)) & "'"
        GGlobal.GRI.CR.FFormulas(z + 12) = "FRFGeneral='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(37, 32)) & "'"
        ' The date flags test grp2 and grp3 directly, without checking nbgrp.
        If (grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate) Or (grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCAnomalieDate) Then
            GGlobal.GRI.CR.FFormulas(z + 13) = "FIsDate='1'"
        Else
            GGlobal.GRI.CR.FFormulas(z + 13) = "FIsDate='0'"
        End If
        If (grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate) Or (grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCAnomalieDate) Then
            GGlobal.GRI.CR.FFormulas(z + 14) = "FIsDate2='1'"
        Else
            GGlobal.GRI.CR.FFormulas(z + 14) = "FIsDate2='0'"
        End If
        If (grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCDate) Or (grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCAnomalieDate) Then
            GGlobal.GRI.CR.FFormulas(z + 15) = "FIsDate3='1'"
        Else
            GGlobal.GRI.CR.FFormulas(z + 15) = "FIsDate3='0'"
        End If
        ' Str puts a leading space before a positive number, and Trim removes it, so nbgrp = 2
        ' gives FNbGrp='2'.
        GGlobal.GRI.CR.FFormulas(z + 16) = "FNbGrp='" & Trim(Str(nbgrp)) & "'"
        ' An empty quoted value is set outside calendar mode, so the formula is always assigned.
        If (CalendarCode IsNot Nothing) Then
            GGlobal.GRI.CR.FFormulas(z + 17) = "FCalendarCode='" & CalendarCode.Value & "'"
        Else
            GGlobal.GRI.CR.FFormulas(z + 17) = "FCalendarCode=''"
        End If


        ' The report file name comes from the Report key of the ReportAnomaliesBook section. When
        ' the key is missing, nothing is printed.
        Suc = GGlobal.Config.ReadString("ReportAnomaliesBook", "Report", String.Empty, reportname, False)
        ' If the key cannot be read, Edit returns before the file name, the output settings and
        ' Action are set, so no report is started.
        If Not Suc Then Exit Sub
        ' The configured name is joined to G7Path with a backslash, for example
        ' G7Path\Anomalies.rpt for the value Anomalies.rpt.
        GGlobal.GRI.CR.ReportFileName = UpgradeSupport.GBasicGBGlobal_definst.GB.G7Path & "\" & reportname
        GGlobal.GRI.CR.Destination = 0
        GGlobal.GRI.CR.WindowState = System.Windows.Forms.FormWindowState.Maximized
        ' InitCR runs after all settings and formulas are in place and before Action is set.
        GGlobal.GRI.InitCR()
        GGlobal.GRI.CR.Action = 1
    End Sub


End Class
