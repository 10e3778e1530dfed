' Builds a recycled-keycard report in three steps: Make fills the GRRecycledKeycard work table,
' Header writes formula slots 0 to 4 and the filter text, and Edit writes slots from 5 onward,
' picks the report file and starts output. Make clears the work table, then runs one query joining
' RecycledKeycard to CashState. The query is restricted by period and criteria lists and extended
' with up to three grouping columns. Each result row becomes one table row, and FillData turns
' each active grouping criterion into a code/label column pair. Edit's slot numbering starts right
' after the slots Header writes.
Imports System.Windows.Forms

Public Class GReportRecycledKeycard

    ''' <summary>
    ''' Indices passed as the second argument of FindMessage(34, ...), so member order decides which
    ''' message each caption uses, and inserting or reordering a member shifts every later caption.
    ''' ELH members are header captions; ELT members are title words for the first group, and the
    ''' ELT...2 members are the words appended for the second and third groups.
    ''' </summary>
    Private Enum Label
        ELTitle
        ELHUser
        ELHCashDeskModel
        ELHCashDesk
        ELHSerialNumber
        ELHRecycledDate
        ELHBeginDate
        ELHEndDate
        ELHCalendar
        ELHCompany
        ELTUser
        ELTCashDeskModel
        ELTCashDesk
        ELTSerialNumber
        ELTRecycledDate
        ELTUser2
        ELTCashDeskModel2
        ELTCashDesk2
        ELTSerialNumber2
        ELTRecycledDate2
        ELNbOfTimes
        ELFirstTimeDate
        ELLastTimeDate
        ELGeneral
        ELTotal
    End Enum

    ''' <summary>
    ''' Pad widths for GB.Tabul in Header; TABU is used for every caption except the end date, which
    ''' uses TABUP.
    ''' </summary>
    Private Const TABU As Short = 18
    Private Const TABUP As Short = 8

    ''' <summary>
    ''' Returns True when every step succeeds. Returns False if the calendar period text cannot be
    ''' built, the query fails, a label list cannot be loaded, or a row cannot be added. p_grp1 to
    ''' p_grp3 choose the grouping columns, and GiveNbGrp decides how many of them are active.
    ''' </summary>
    Public Function Make(ByRef p_company As GBasic.GBString _
                         , ByRef p_users As GCollectionGCriteria _
                         , ByRef p_cashdesks As GCollectionGCriteria _
                         , ByRef p_cashdeskModels As GCollectionGCriteria _
                         , ByRef p_serialNumbers As GCollectionGCriteria _
                         , ByRef p_recycledDates As GCollectionGCriteria _
                         , ByRef p_calendarCode As GBasic.GBString _
                         , ByRef p_begDate As GBasic.GBDate _
                         , ByRef p_endDate As GBasic.GBDate _
                         , ByRef p_grp1 As ESaleBookGrpCriteria _
                         , ByRef p_grp2 As ESaleBookGrpCriteria _
                         , ByRef p_grp3 As ESaleBookGrpCriteria _
                         , ByRef p_statusBar As GUI.GStatusBar) As Boolean

        Dim List As GRRecycledKeycard
        Dim mySQL As String
        Dim myResult As GBasic.GMDBResultSet = Nothing
        Dim Tmp As String = String.Empty
        Dim LabelList1 As New GBasic.GCollectionGBString()
        Dim LabelList2 As New GBasic.GCollectionGBString()
        Dim LabelList3 As New GBasic.GCollectionGBString()
        Dim tmpDate As New GBasic.GBDate()
        Dim CalendarLabel$ = String.Empty
        List = New GRRecycledKeycard()

        Dim counter%
        ' nbGrp gates every use of p_grp2 and p_grp3 below, so those two are ignored when fewer
        ' groups are active.
        Dim nbGrp% = GGlobal.GiveNbGrp(p_grp1, p_grp2, p_grp3)
        Dim Ok As Boolean = True

        ' Preset to success; every exit below overwrites it with Ok.
        Make = True

        p_statusBar.State(GUI.GStatusBar.StatusBarConstants.sbrText, GGlobal.MMessage.FindMessage(0, 0) & "...")
        ' Empties the work table so rows from an earlier run are not mixed into this report; Ok is
        ' overwritten by the next call that assigns it.
        Ok = GGlobal.MRRecycledKeycard.DeleteAllGRRecycledKeycard(True)

        ' With a calendar code, MakeTMPPeriods returns the date restriction as SQL text in Tmp;
        ' its result is only checked once the SELECT part has been built.
        If (p_calendarCode IsNot Nothing) Then
            Ok = GGlobal.MakeTMPPeriods(p_company, p_calendarCode, Tmp)
        End If

        ' These five keycard columns are always selected because the row loop and FillData read
        ' them by name.
        mySQL = "SELECT RK.CompanyCode"
        mySQL = mySQL & ", RK.SCashState_InternalRef"
        mySQL = mySQL & ", RK.InternalRef"
        mySQL = mySQL & ", RK.SerialNumber"
        mySQL = mySQL & ", RK.RecycledDate"

        ' Only user, cash desk model and cash desk add a column here; serial number and recycled
        ' date are already in the base SELECT, so those criteria need nothing extra.
        Select Case p_grp1
            Case ESaleBookGrpCriteria.ESBGCUser
                mySQL = mySQL & ", CS.UserCode"
            Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                mySQL = mySQL & ", CS.CashDeskModelCode"
            Case ESaleBookGrpCriteria.ESBGCCashdesk
                mySQL = mySQL & ", CS.CashDeskCode"
        End Select
        If nbGrp >= 2 Then
            Select Case p_grp2
                Case ESaleBookGrpCriteria.ESBGCUser
                    mySQL = mySQL & ", CS.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    mySQL = mySQL & ", CS.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    mySQL = mySQL & ", CS.CashDeskCode"
            End Select
        End If
        If nbGrp >= 3 Then
            Select Case p_grp3
                Case ESaleBookGrpCriteria.ESBGCUser
                    mySQL = mySQL & ", CS.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    mySQL = mySQL & ", CS.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    mySQL = mySQL & ", CS.CashDeskCode"
            End Select
        End If

        ' The join is written as WHERE equalities on company code and cash state reference, so
        ' each keycard row is paired with its cash state.
        mySQL = mySQL & " FROM CashState AS CS, RecycledKeycard AS RK"
        mySQL = mySQL & " WHERE CS.CompanyCode=RK.CompanyCode"
        mySQL = mySQL & " AND CS.InternalRef=RK.SCashState_InternalRef"

        ' A calendar code takes priority over the begin/end dates; if the period text failed, Make
        ' returns False before any query runs.
        If p_calendarCode IsNot Nothing Then
            If Not Ok Then
                Make = Ok
                Exit Function
            End If
            mySQL = mySQL & Tmp
        Else
            ' Both bounds are inclusive and formatted for the database type in GA.BaseType.
            mySQL = mySQL & " AND CS.AccountingDate >= " & p_begDate.DateTimeVBtoSQL(UpgradeSupport.GAccountGAGlobal_definst.GA.BaseType)
            mySQL = mySQL & " AND CS.AccountingDate <= " & p_endDate.DateTimeVBtoSQL(UpgradeSupport.GAccountGAGlobal_definst.GA.BaseType)
        End If

        ' Each MakeLimit call appends a restriction built from one criteria collection on the
        ' named column.
        mySQL = mySQL & GGlobal.MakeLimit(p_users, "CS.UserCode")
        mySQL = mySQL & GGlobal.MakeLimit(p_cashdesks, "CS.CashDeskCode")
        mySQL = mySQL & GGlobal.MakeLimit(p_cashdeskModels, "CS.CashDeskModelCode")
        mySQL = mySQL & GGlobal.MakeLimit(p_serialNumbers, "RK.SerialNumber")
        ' Recycled dates are compared on the date expression formatted with DATEFORM rather than
        ' on the raw column.
        mySQL = mySQL & GGlobal.MakeTimeLimit(p_recycledDates, UpgradeSupport.GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(UpgradeSupport.GAccountGAGlobal_definst.GA.BaseType, "RK.RecycledDate", GGlobal.DATEFORM))

        ' GROUP BY repeats every selected column in the same order, which the query needs because
        ' it has no aggregate; rows that are identical in all columns collapse into one.
        mySQL = mySQL & " GROUP BY RK.CompanyCode, RK.SCashState_InternalRef"
        mySQL = mySQL & ", RK.InternalRef, RK.SerialNumber, RK.RecycledDate"
        If nbGrp >= 1 Then
            Select Case p_grp1
                Case ESaleBookGrpCriteria.ESBGCUser
                    mySQL = mySQL & ", CS.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    mySQL = mySQL & ", CS.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    mySQL = mySQL & ", CS.CashDeskCode"
            End Select
        End If
        If nbGrp >= 2 Then
            Select Case p_grp2
                Case ESaleBookGrpCriteria.ESBGCUser
                    mySQL = mySQL & ", CS.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    mySQL = mySQL & ", CS.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    mySQL = mySQL & ", CS.CashDeskCode"
            End Select
        End If
        If nbGrp >= 3 Then
            Select Case p_grp3
                Case ESaleBookGrpCriteria.ESBGCUser
                    mySQL = mySQL & ", CS.UserCode"
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    mySQL = mySQL & ", CS.CashDeskModelCode"
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    mySQL = mySQL & ", CS.CashDeskCode"
            End Select
        End If
        ' Newest first. The date is sorted through a yyyy/mm/dd formatted expression so that text
        ' order matches calendar order.
        mySQL = mySQL & " ORDER BY RK.CompanyCode DESC, RK.SCashState_InternalRef DESC"
        mySQL = mySQL & ", RK.InternalRef DESC, RK.SerialNumber DESC"
        mySQL = mySQL & ", " & UpgradeSupport.GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(UpgradeSupport.GAccountGAGlobal_definst.GA.BaseType, "RK.RecycledDate", "yyyy/mm/dd") & " DESC"

        ' On failure Make returns False and the work table stays empty, because it was cleared
        ' above.
        Ok = UpgradeSupport.GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(mySQL, myResult)
        If Not Ok Then
            Make = Ok
            Exit Function
        End If

        ' Loads the code-to-label lists that FillData searches; a failure in any list skips the
        ' loop, and Make returns False.
        Ok = GGlobal.MakeColLabel(LabelList1, p_company, p_grp1)
        If nbGrp >= 2 Then
            Ok = Ok And GGlobal.MakeColLabel(LabelList2, p_company, p_grp2)
        End If
        If nbGrp >= 3 Then
            Ok = Ok And GGlobal.MakeColLabel(LabelList3, p_company, p_grp3)
        End If
        If Ok Then
            counter = 0
            ' The same List object is reused for every row, so each field is assigned again on
            ' each pass before AddNew stores it.
            While Not myResult.EOF And Ok
                List.CompanyCode.SQLToVB(myResult.rdoColumns("CompanyCode"))
                List.SCashState_InternalRef.SQLToVB(myResult.rdoColumns("SCashState_InternalRef"))
                List.InternalRef.SQLToVB(myResult.rdoColumns("InternalRef"))
                List.SerialNumber.SQLToVB(myResult.rdoColumns("SerialNumber"))
                ' CDate converts the raw column value; the date is routed through tmpDate before
                ' it reaches the table field.
                tmpDate.Value = CDate(myResult.rdoColumns("RecycledDate").Value)
                List.RecycledDate.Value = tmpDate.Value
                FillData(p_grp1, myResult, LabelList1, List.Col1, List.Col2)
                If nbGrp >= 2 Then
                    FillData(p_grp2, myResult, LabelList2, List.Col3, List.Col4)
                Else
                    List.Col3.Value = String.Empty
                    List.Col4.Value = String.Empty
                End If
                If nbGrp >= 3 Then
                    FillData(p_grp3, myResult, LabelList3, List.Col5, List.Col6)
                Else
                    List.Col5.Value = String.Empty
                    List.Col6.Value = String.Empty
                End If
                ' Each stored row stands for a single recycle, so its count is 1 and its first and
                ' last dates both equal its own date.
                List.NbOfTimes = 1
                List.FirstTimeDate.Value = List.RecycledDate.Value
                List.LastTimeDate.Value = List.RecycledDate.Value
                ' A failed AddNew sets Ok to False, which ends the loop and makes Make return
                ' False.
                Ok = List.AddNew(True)
                If Ok Then
                    counter = counter + 1
                    ' The status bar refreshes every 50 rows, for example at 50, 100 and 150; the
                    ' line after the loop always shows the final count.
                    If counter Mod 50 = 0 Then
                        p_statusBar.State(GUI.GStatusBar.StatusBarConstants.sbrText, GGlobal.MMessage.FindMessage(0, 1) & " (" & CStr(counter) & ")")
                    End If
                End If
                If myResult IsNot Nothing Then myResult.MoveNext()
            End While
        End If

        p_statusBar.State(GUI.GStatusBar.StatusBarConstants.sbrText, GGlobal.MMessage.FindMessage(0, 1) & " (" & CStr(counter) & ")")

        Make = Ok

    End Function

    ''' <summary>
    ''' Sets colCode, and usually colLabel, from the current result row for one grouping criterion.
    ''' For user, model and cash desk, the lookup key is the trimmed company code, a dash and the
    ''' code: company "C1 " with user "U7" gives "C1-U7", which FindLabel searches in LabelList. For
    ''' serial number, the serial itself is the code. For recycled date, the code is the
    ''' database-format date string and the label is the display string.
    ''' </summary>
    Private Sub FillData(ByVal grp As GDeclaration.ESaleBookGrpCriteria, ByVal myResult As GBasic.GMDBResultSet, ByVal LabelList As GBasic.GCollectionGBString, ByRef colCode As GBasic.GBString, ByRef colLabel As GBasic.GBString)
        Dim toFind As New GBasic.GBString
        Dim tmpDate As GBasic.GBDate

        Select Case grp
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCUser
                colCode.SQLToVB(myResult.rdoColumns("UserCode").Value)
                toFind.Value = Trim(CStr(myResult.rdoColumns("CompanyCode").Value)) & "-" & colCode.Value
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashDeskModel
                colCode.SQLToVB(myResult.rdoColumns("CashDeskModelCode").Value)
                toFind.Value = Trim(CStr(myResult.rdoColumns("CompanyCode").Value)) & "-" & colCode.Value
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCCashdesk
                colCode.SQLToVB(myResult.rdoColumns("CashDeskCode").Value)
                toFind.Value = Trim(CStr(myResult.rdoColumns("CompanyCode").Value)) & "-" & colCode.Value
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCSerialNumber
                colCode.SQLToVB(myResult.rdoColumns("SerialNumber").Value)
                toFind.Value = String.Empty
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCRecycledDate
                tmpDate = New GBasic.GBDate(CDate(myResult.rdoColumns("RecycledDate").Value))
                colCode.Value = tmpDate.DateTimeFormatStringDB()
                colLabel.Value = tmpDate.DateTimeFormatString()
        End Select

        ' Serial number and recycled date skip the label lookup; the other criteria take their
        ' label from FindLabel using the key built above.
        Select Case grp
            Case GDeclaration.ESaleBookGrpCriteria.ESBGCSerialNumber _
                , GDeclaration.ESaleBookGrpCriteria.ESBGCRecycledDate
            Case Else
                colLabel.Value = GGlobal.FindLabel(LabelList, toFind.Value)
        End Select

    End Sub

    ''' <summary>
    ''' Builds the report title and the column captions, sets the group flags, and then selects and
    ''' starts the report file. When p_RTitle is empty, the title is the p_grp1 word followed by a
    ''' space and the "2" word of each further group. For example, user then cash desk gives the
    ''' ELTUser message, a space, then the ELTCashDesk2 message. A non-empty p_RTitle is used as
    ''' given.
    ''' </summary>
    Public Sub Edit(ByRef p_destination As Short _
                    , ByRef p_grp1 As GDeclaration.ESaleBookGrpCriteria _
                    , ByRef p_grp2 As GDeclaration.ESaleBookGrpCriteria _
                    , ByRef p_grp3 As GDeclaration.ESaleBookGrpCriteria _
                    , ByRef p_RTitle As GBasic.GBString _
                    , ByRef p_calendarCode As GBasic.GBString)
        Dim myKey As String = String.Empty
        Dim TabOff As Short
        Dim nbGrp% = GGlobal.GiveNbGrp(p_grp1, p_grp2, p_grp3)
        Dim Ok As Boolean = True

        'Init Report Title
        If p_RTitle.Value = String.Empty Then
            Select Case p_grp1
                Case ESaleBookGrpCriteria.ESBGCUser
                    GGlobal.GRI.CR.ReportTitle = UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(34, Label.ELTUser))
                Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                    GGlobal.GRI.CR.ReportTitle = UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(34, Label.ELTCashDeskModel))
                Case ESaleBookGrpCriteria.ESBGCCashdesk
                    GGlobal.GRI.CR.ReportTitle = UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(34, Label.ELTCashDesk))
                Case ESaleBookGrpCriteria.ESBGCSerialNumber
                    GGlobal.GRI.CR.ReportTitle = UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(34, Label.ELTSerialNumber))
                Case ESaleBookGrpCriteria.ESBGCRecycledDate
                    GGlobal.GRI.CR.ReportTitle = UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(34, Label.ELTRecycledDate))
            End Select
            If nbGrp >= 2 Then
                Select Case p_grp2
                    Case ESaleBookGrpCriteria.ESBGCUser
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(34, Label.ELTUser2))
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(34, Label.ELTCashDeskModel2))
                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(34, Label.ELTCashDesk2))
                    Case ESaleBookGrpCriteria.ESBGCSerialNumber
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(34, Label.ELTSerialNumber2))
                    Case ESaleBookGrpCriteria.ESBGCRecycledDate
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(34, Label.ELTRecycledDate2))
                End Select
            End If
            If nbGrp >= 3 Then
                Select Case p_grp3
                    Case ESaleBookGrpCriteria.ESBGCUser
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(34, Label.ELTUser2))
                    Case ESaleBookGrpCriteria.ESBGCCashDeskModel
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(34, Label.ELTCashDeskModel2))
                    Case ESaleBookGrpCriteria.ESBGCCashdesk
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(34, Label.ELTCashDesk2))
                    Case ESaleBookGrpCriteria.ESBGCSerialNumber
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(34, Label.ELTSerialNumber2))
                    Case ESaleBookGrpCriteria.ESBGCRecycledDate
                        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(34, Label.ELTRecycledDate2))
                End Select
            End If
        Else
            GGlobal.GRI.CR.ReportTitle = p_RTitle.Value
        End If
        ' The window title mirrors the report title, whether it was built or passed in.
        GGlobal.GRI.CR.WindowTitle = GGlobal.GRI.CR.ReportTitle

        ' Slots 0 to 4 belong to Header, so the slots here run from 5 up to TabOff + 11, which is
        ' 16.
        TabOff = 5 'because of the header

        ' Captions are trimmed and passed through VBtoCR before they are embedded between the
        ' single quotes of a formula.
        GGlobal.GRI.CR.FFormulas(CShort(TabOff + 0)) = "FPHNbOfTimes='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(Trim(GGlobal.MMessage.FindMessage(34, Label.ELNbOfTimes))) & "'"
        GGlobal.GRI.CR.FFormulas(CShort(TabOff + 1)) = "FPHFirstTimeDate='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(Trim(GGlobal.MMessage.FindMessage(34, Label.ELFirstTimeDate))) & "'"
        GGlobal.GRI.CR.FFormulas(CShort(TabOff + 2)) = "FPHLastTimeDate='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(Trim(GGlobal.MMessage.FindMessage(34, Label.ELLastTimeDate))) & "'"
        GGlobal.GRI.CR.FFormulas(CShort(TabOff + 3)) = "FRFGeneral='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(Trim(GGlobal.MMessage.FindMessage(34, Label.ELGeneral))) & "'"
        GGlobal.GRI.CR.FFormulas(CShort(TabOff + 4)) = "FTotal='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(Trim(GGlobal.MMessage.FindMessage(34, Label.ELTotal))) & "'"
        ' The flags tell the report whether each group column holds a date or a serial number.
        ' When a group is the recycled date, its FIsSerial slot is not written; for example,
        ' p_grp1 set to recycled date writes FIsDate='1' and leaves slot 11 alone.
        If p_grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCRecycledDate Then
            GGlobal.GRI.CR.FFormulas(CShort(TabOff + 5)) = "FIsDate='" & "1" & "'"
        Else
            GGlobal.GRI.CR.FFormulas(CShort(TabOff + 5)) = "FIsDate='" & "0" & "'"
            If p_grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCSerialNumber Then
                GGlobal.GRI.CR.FFormulas(CShort(TabOff + 6)) = "FIsSerial='" & "1" & "'"
            Else
                GGlobal.GRI.CR.FFormulas(CShort(TabOff + 6)) = "FIsSerial='" & "0" & "'"
            End If
        End If
        ' Same pair of flags for the second group, in slots 12 and 13.
        If p_grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCRecycledDate Then
            GGlobal.GRI.CR.FFormulas(CShort(TabOff + 7)) = "FIsDate2='" & "1" & "'"
        Else
            GGlobal.GRI.CR.FFormulas(CShort(TabOff + 7)) = "FIsDate2='" & "0" & "'"
            If p_grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCSerialNumber Then
                GGlobal.GRI.CR.FFormulas(CShort(TabOff + 8)) = "FIsSerial2='" & "1" & "'"
            Else
                GGlobal.GRI.CR.FFormulas(CShort(TabOff + 8)) = "FIsSerial2='" & "0" & "'"
            End If
        End If
        ' Same pair of flags for the third group, in slots 14 and 15.
        If p_grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCRecycledDate Then
            GGlobal.GRI.CR.FFormulas(CShort(TabOff + 9)) = "FIsDate3='" & "1" & "'"
        Else
            GGlobal.GRI.CR.FFormulas(CShort(TabOff + 9)) = "FIsDate3='" & "0" & "'"
            If p_grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCSerialNumber Then
                GGlobal.GRI.CR.FFormulas(CShort(TabOff + 10)) = "FIsSerial3='" & "1" & "'"
            Else
                GGlobal.GRI.CR.FFormulas(CShort(TabOff + 10)) = "FIsSerial3='" & "0" & "'"
            End If
        End If

        ' Str puts a leading space before a positive number (2 becomes " 2"), so Trim is needed to
        ' store '2'.
        GGlobal.GRI.CR.FFormulas(CShort(TabOff + 11)) = "FNbGrp='" & Trim(Str(nbGrp)) & "'"

        'Report Name Root
        Ok = GGlobal.Config.ReadString("ReportRecycledKeycard", "ReportAccount", String.Empty, myKey, False)
        ' If the report file name cannot be read, Edit stops here; the formulas stay set, but no
        ' report is started.
        If Not Ok Then Exit Sub

        'Define the file name
        GGlobal.GRI.CR.ReportFileName = UpgradeSupport.GBasicGBGlobal_definst.GB.G7Path & "\" & myKey

        ' p_destination is cast directly to the viewer's DestinationEnum, so callers must pass a
        ' value of that enum.
        GGlobal.GRI.CR.Destination = CType(p_destination, GUI.GReportViewer.DestinationEnum)
        GGlobal.GRI.CR.WindowState = FormWindowState.Maximized

        'Init the CR files
        GGlobal.GRI.InitCR()

        ' Action is set last, after InitCR, so the report runs with every formula and property
        ' above already in place.
        GGlobal.GRI.CR.Action = 1

    End Sub

    ''' <summary>
    ''' Resets the report and writes slots 0 to 4: print time with active season, editing company,
    ''' company list, and then either the begin and end dates or the calendar code. It then rebuilds
    ''' the filter text from the criteria lists. In calendar mode only slot 3 is written, and it
    ''' holds the calendar code, while slot 4 stays unset.
    ''' </summary>
    Public Sub Header(ByRef company As GData.GCompany, _
                 ByRef companys As String, _
                ByRef users As GCollectionGCriteria, _
                ByRef cashdeskModels As GCollectionGCriteria, _
                ByRef cashdesks As GCollectionGCriteria, _
                ByRef serialNumbers As GCollectionGCriteria, _
                ByRef recycledDates As GCollectionGCriteria, _
                ByRef p_begDate As GBasic.GBDate, _
                ByRef p_endDate As GBasic.GBDate, _
                ByRef p_calendarCode As GBasic.GBString)

        'Clear Printing
        GGlobal.GRI.CR.Reset()

        'Print current date
        GGlobal.GRI.CR.FFormulas(0) = "FRHNow='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(Trim(GGlobal.MMessage.FindMessage(1, 0))) & " " & Now & " - " & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(UpgradeSupport.GBasicGBGlobal_definst.GB.ActiveSeasonLabel) & "'"

        'GB / Current database
        GGlobal.GRI.CR.FFormulas(1) = "FRHEditComp='" & company.Name.VBtoCR & " (" & company.Code.VBtoCR & ")'"
        ' companys is shown as passed, after VBtoCR, next to the company caption.
        GGlobal.GRI.CR.FFormulas(2) = "FRHCompany='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(Trim(GGlobal.MMessage.FindMessage(34, Label.ELHCompany))) & " : " & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(companys) & "'"
        ' A missing calendar code means the explicit begin and end dates are shown, matching how
        ' Make chooses its date restriction.
        If p_calendarCode Is Nothing Then
            GGlobal.GRI.CR.FFormulas(3) = "FRHBeginDate='" & UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(Trim(GGlobal.MMessage.FindMessage(34, Label.ELHBeginDate))), TABU) & ": " & p_begDate.DateFormatString & "'"
            ' The end-date caption is padded to TABUP rather than TABU.
            GGlobal.GRI.CR.FFormulas(4) = "FRHEndDate='" & UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(Trim(GGlobal.MMessage.FindMessage(34, Label.ELHEndDate))), TABUP) & ": " & p_endDate.DateFormatString & "'"
        Else
            GGlobal.GRI.CR.FFormulas(3) = "FRHBeginDate='" & UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(Trim(GGlobal.MMessage.FindMessage(34, Label.ELHCalendar))), TABU) & ": " & p_calendarCode.Value & "'"
        End If

        'Clear Final Report Filter
        GGlobal.ClearReportFilter()

        ' Each criteria list adds its own line, labelled with a caption padded to TABU, to the
        ' filter that was cleared just above.
        GGlobal.MakeReportFilter(UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(34, Label.ELHUser), TABU) & ": ", users, False)
        GGlobal.MakeReportFilter(UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(34, Label.ELHCashDeskModel), TABU) & ": ", cashdeskModels, False)
        GGlobal.MakeReportFilter(UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(34, Label.ELHCashDesk), TABU) & ": ", cashdesks, False)
        GGlobal.MakeReportFilter(UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(34, Label.ELHSerialNumber), TABU) & ": ", serialNumbers, False)
        GGlobal.MakeReportFilter(UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(34, Label.ELHRecycledDate), TABU) & ": ", recycledDates, False)

    End Sub

End Class
