''' <summary>
''' Builds and prints a report of free-book sales. Make clears the previously stored report rows,
''' runs one eight-branch UNION query over sale operations and their extra-info rows, merges
''' consecutive rows with the same key into one summed quantity, and writes the records through
''' GRSFreeBook.AddNew. The query text is assembled from GetSelect, GetFrom, GetWhereCommon,
''' GetWhereSpecific and GetGroupBy. Each branch passes the same three empty-flags to the select,
''' from and group-by builders, so their columns and grouping agree. Edit is independent of Make: it
''' fills the report captions and formula slots, picks the layout file from configuration and starts
''' the report.
''' </summary>
Public Class GReportSFreeBook

    ''' <summary>
    ''' Each value is used as the message index within message group 13 when Edit reads the report
    ''' captions.
    ''' </summary>
    Private Enum Label
        LTitle = 0
        LTicket = 1
        LLabel = 2
        LInfoQte = 3
        LTotal = 4
        LGeneral = 5
        LNumTicket = 6
        LPriceGroup = 7
        LTitleDetailed = 8
    End Enum

    Const TABU As Short = 16
    Const TABUT As Short = 17
    Const TABUNB As Short = 6
    Const TABDEV As Short = 15


    ''' <summary>
    ''' Returns False once the result rows have been processed and True otherwise. Stored records
    ''' are written only for tickets that are not found or not used for stock. When detailed is
    ''' False, every record gets ticket number 1 and empty info columns.
    ''' </summary>
    Public Function Make(ByVal Company As GData.GCompany, ByVal detailed As Boolean) As Boolean
        Dim rs As DAO.Recordset = Nothing
        Dim currentRSFreeBook As New GRSFreeBook
        Dim RSFreeBook As New GRSFreeBook
        Dim InfoListItem As New GData.GInfoListItem
        Dim res As Short
        Dim numTicketBase As Integer
        Dim erreur As Integer
        Dim newItem As Boolean
        Dim ret As Boolean = True
        Dim checkRet As Boolean = True

        newItem = False
        res = 1


        ' Suppression du dernier état
        ret = GGlobal.MRSFreeBook.DeleteAllGRSFreeBook(True)
        Dim sNumTicket As String
        ' The chosen column name is spliced into both the SELECT and the GROUP BY, so the ticket
        ' number base changes with this setting.
        If GData.GDGlobal.GD.GDConfig.UseControlTicketNumber.Value = True Then
            sNumTicket = "NumControlTicket"
        Else
            sNumTicket = "NumFirstTicket"
        End If

        ' Eight branches, one for each combination of present or absent Free info (F), info 1 (M1)
        ' and info 2 (M2). A present alias is joined to the operation, and an absent one becomes a
        ' NOT EXISTS test.
        Dim sql As String = String.Empty
        sql = sql + GetSelect(sNumTicket, False, False, False)
        sql = sql + GetFrom(False, False, False)
        sql = sql + GetWhereCommon()
        ' In this branch all three are joined, with F tied to M1 and M1 tied to M2 by NumOrder, so
        ' each result row is one order position that carries all three codes.
        sql = sql + GetWhereSpecific(False, "F", Company.FreeBookSaleDiscount_Code, "M1")
        sql = sql + GetWhereSpecific(False, "M1", Company.FreeBookInfo1_Code, "M2")
        sql = sql + GetWhereSpecific(False, "M2", Company.FreeBookInfo2_Code, "")
        sql = sql + GetGroupBy(sNumTicket, False, False, False)

        sql = sql + " UNION "

        sql = sql + GetSelect(sNumTicket, False, False, True)
        sql = sql + GetFrom(False, False, True)
        sql = sql + GetWhereCommon()
        sql = sql + GetWhereSpecific(False, "F", Company.FreeBookSaleDiscount_Code, "M1")
        sql = sql + GetWhereSpecific(False, "M1", Company.FreeBookInfo1_Code, "")
        ' M2 absent: this excludes operations having an info 2 row at the same NumOrder as the F
        ' row.
        sql = sql + GetWhereSpecific(True, "M2", Company.FreeBookInfo2_Code, "F")
        sql = sql + GetGroupBy(sNumTicket, False, False, True)

        sql = sql + " UNION "

        sql = sql + GetSelect(sNumTicket, False, True, False)
        sql = sql + GetFrom(False, True, False)
        sql = sql + GetWhereCommon()
        sql = sql + GetWhereSpecific(False, "F", Company.FreeBookSaleDiscount_Code, "M2")
        sql = sql + GetWhereSpecific(False, "M2", Company.FreeBookInfo2_Code, "")
        sql = sql + GetWhereSpecific(True, "M1", Company.FreeBookInfo1_Code, "F")
        sql = sql + GetGroupBy(sNumTicket, False, True, False)

        sql = sql + " UNION "

        ' Free absent: M1 and M2 are joined on a shared NumOrder, and the NOT EXISTS test on the
        ' Free code is tied to M1's NumOrder.
        sql = sql + GetSelect(sNumTicket, True, False, False)
        sql = sql + GetFrom(True, False, False)
        sql = sql + GetWhereCommon()
        sql = sql + GetWhereSpecific(False, "M1", Company.FreeBookInfo1_Code, "M2")
        sql = sql + GetWhereSpecific(False, "M2", Company.FreeBookInfo2_Code, "")
        sql = sql + GetWhereSpecific(True, "F", Company.FreeBookSaleDiscount_Code, "M1")
        sql = sql + GetGroupBy(sNumTicket, True, False, False)

        sql = sql + " UNION "

        sql = sql + GetSelect(sNumTicket, False, True, True)
        sql = sql + GetFrom(False, True, True)
        sql = sql + GetWhereCommon()
        sql = sql + GetWhereSpecific(False, "F", Company.FreeBookSaleDiscount_Code, "")
        sql = sql + GetWhereSpecific(True, "M1", Company.FreeBookInfo1_Code, "F")
        sql = sql + GetWhereSpecific(True, "M2", Company.FreeBookInfo2_Code, "F")
        sql = sql + GetGroupBy(sNumTicket, False, True, True)

        sql = sql + " UNION "

        sql = sql + GetSelect(sNumTicket, True, False, True)
        sql = sql + GetFrom(True, False, True)
        sql = sql + GetWhereCommon()
        sql = sql + GetWhereSpecific(False, "M1", Company.FreeBookInfo1_Code, "")
        sql = sql + GetWhereSpecific(True, "F", Company.FreeBookSaleDiscount_Code, "M1")
        sql = sql + GetWhereSpecific(True, "M2", Company.FreeBookInfo2_Code, "M1")
        sql = sql + GetGroupBy(sNumTicket, True, False, True)

        sql = sql + " UNION "

        sql = sql + GetSelect(sNumTicket, True, True, False)
        sql = sql + GetFrom(True, True, False)
        sql = sql + GetWhereCommon()
        sql = sql + GetWhereSpecific(False, "M2", Company.FreeBookInfo2_Code, "")
        sql = sql + GetWhereSpecific(True, "F", Company.FreeBookSaleDiscount_Code, "M2")
        sql = sql + GetWhereSpecific(True, "M1", Company.FreeBookInfo1_Code, "M2")
        sql = sql + GetGroupBy(sNumTicket, True, True, False)

        sql = sql + " UNION "

        ' All absent: no linked alias, so only operations with none of the three codes at all are
        ' kept, one row per operation.
        sql = sql + GetSelect(sNumTicket, True, True, True)
        sql = sql + GetFrom(True, True, True)
        sql = sql + GetWhereCommon()
        sql = sql + GetWhereSpecific(True, "F", Company.FreeBookSaleDiscount_Code, "")
        sql = sql + GetWhereSpecific(True, "M1", Company.FreeBookInfo1_Code, "")
        sql = sql + GetWhereSpecific(True, "M2", Company.FreeBookInfo2_Code, "")
        sql = sql + GetGroupBy(sNumTicket, True, True, True)

        ' Rows of one ticket and usage come out together, which the merge loop needs because it
        ' compares each row only with the row before it.
        sql = sql + " ORDER BY S.TicketCode DESC, S.Usage DESC"

        ret = GSale.GSLGlobal.GSL.ExecuteQueryWithResult(sql, rs, erreur)

        Dim unManagedTicket As Boolean = False
        Dim existRsFreeBook As Boolean = False

        If ret = True Then
            ' Row processing runs only when the call returns True and erreur is non-zero; only
            ' this path makes Make return False.
            If erreur <> 0 Then
                checkRet = False

                If detailed Then
                    ' In detailed mode the first row's NumTicket seeds the number given to the
                    ' first written record.
                    numTicketBase = rs.Fields("NumTicket").Value
                Else
                    numTicketBase = 1
                End If

                ' Caption is "Label(Code)", e.g. label "Colour" with code "C1" gives "Colour(C1)".
                ' It stays empty when either code is empty or the lookup fails.
                Dim myInfo1 As String = String.Empty
                If Company.FreeBookInfo1_Code.Value <> "" Then
                    If Company.FreeBookInfo1_CompanyCode.Value <> "" Then
                        Dim MoreInfo1 As New GData.GMoreInfo
                        If GData.GDGlobal.GD.FindMoreInfo(Company.FreeBookInfo1_CompanyCode, Company.FreeBookInfo1_Code, MoreInfo1) Then
                            myInfo1 = MoreInfo1.Label.Value & "(" & MoreInfo1.Code.Value & ")"
                        End If
                    End If
                End If
                Dim myInfo2 As String = String.Empty
                If Company.FreeBookInfo2_Code.Value <> "" Then
                    If Company.FreeBookInfo2_CompanyCode.Value <> "" Then
                        Dim MoreInfo2 As New GData.GMoreInfo
                        If GData.GDGlobal.GD.FindMoreInfo(Company.FreeBookInfo2_CompanyCode, Company.FreeBookInfo2_Code, MoreInfo2) Then
                            myInfo2 = MoreInfo2.Label.Value & "(" & MoreInfo2.Code.Value & ")"
                        End If
                    End If
                End If

                Dim oTicket As GBasic.GBString
                Dim Ticket As GData.GTicket
                Dim Usage As Short
                Dim priceGroup As GData.GPriceGroup
                While Not rs.EOF

                    oTicket = New GBasic.GBString
                    Ticket = New GData.GTicket

                    Usage = rs.Fields("Usage").Value

                    currentRSFreeBook.CompanyCode.SQLToVB(rs.Fields("TicketCompanyCode").Value)
                    oTicket.SQLToVB(rs.Fields("TicketCode").Value)

                    ' A ticket that is not found, or is found but not used for stock, marks the
                    ' row as unmanaged; only groups ending on such a row are written.
                    ret = GData.GDGlobal.GD.FindTicketWithoutKey(currentRSFreeBook.CompanyCode, oTicket, Usage, Ticket)
                    If ret AndAlso Ticket.UsedForStock.Value Then
                        unManagedTicket = False
                    Else
                        unManagedTicket = True
                    End If

                    ' The lookup is given the Company variable passed to Make, and the company
                    ' name is taken from it when found.
                    ret = GData.GDGlobal.GD.FindCompany(currentRSFreeBook.CompanyCode, Company)
                    If ret = True Then
                        currentRSFreeBook.CompanyName.SQLToVB(Company.Name)
                    End If

                    ' The price group label stays empty unless the group is found for this
                    ' company.
                    currentRSFreeBook.PriceGroupCode.Value = Trim(rs.Fields("PriceGroupCode").Value)
                    currentRSFreeBook.PriceGroupLabel.Value = String.Empty

                    priceGroup = New GData.GPriceGroup

                    If currentRSFreeBook.CompanyCode IsNot Nothing AndAlso _
                       currentRSFreeBook.PriceGroupCode IsNot Nothing Then
                        If GData.GDGlobal.GD.FindPriceGroup(currentRSFreeBook.CompanyCode, currentRSFreeBook.PriceGroupCode, priceGroup) Then
                            currentRSFreeBook.PriceGroupLabel.Value = priceGroup.Label.Value
                        End If
                    End If

                    If detailed Then
                        currentRSFreeBook.NumTicket = rs.Fields("NumTicket").Value
                    Else
                        currentRSFreeBook.NumTicket = 1
                    End If
                    ' Key is the trimmed code followed by the usage, e.g. code "T1" with usage 2
                    ' gives "T12"; the merge test compares this key.
                    currentRSFreeBook.Ticket.SQLToVB(Trim(rs.Fields("TicketCode").Value) + Trim(rs.Fields("Usage").Value))
                    currentRSFreeBook.Label.SQLToVB(rs.Fields("TicketLabel").Value)

                    currentRSFreeBook.InfoQte = rs.Fields("InfoQte").Value

                    currentRSFreeBook.Info.SQLToVB(rs.Fields("Free").Value)
                    InfoListItem = New GData.GInfoListItem
                    ' The Free value is looked up in the system Free info list; if it is not
                    ' found, the label is empty.
                    ret = GData.GDGlobal.GD.FindInfoListItem(currentRSFreeBook.CompanyCode, New GBasic.GBString(GData.GDGlobal.GD.GetSystemInfoList(GData.GDeclaration.EInfoListType.Free).Code), currentRSFreeBook.Info, InfoListItem)
                    If ret = True Then
                        currentRSFreeBook.InfoLabel.SQLToVB(InfoListItem.Label)
                    Else
                        currentRSFreeBook.InfoLabel.Value = ""
                    End If

                    ' Outside detailed mode the info columns are blanked, so rows that differ only
                    ' by info 1 or info 2 compare equal below and are merged.
                    If detailed Then
                        currentRSFreeBook.Info1Label.Value = myInfo1
                        currentRSFreeBook.Info1Value.SQLToVB(rs.Fields("Info1").Value)
                        currentRSFreeBook.Info2Label.Value = myInfo2
                        currentRSFreeBook.Info2Value.SQLToVB(rs.Fields("Info2").Value)
                    Else
                        currentRSFreeBook.Info1Label.Value = ""
                        currentRSFreeBook.Info1Value.Value = ""
                        currentRSFreeBook.Info2Label.Value = ""
                        currentRSFreeBook.Info2Value.Value = ""
                    End If

                    ' Same key as the held record RSFreeBook: quantities add up and res carries
                    ' the running total. E.g. rows with 2 then 3: the held record has 2, res
                    ' becomes 5, and the current record takes 5 before being copied into the held
                    ' record.
                    If RSFreeBook.PriceGroupCode.Value = currentRSFreeBook.PriceGroupCode.Value AndAlso _
                     RSFreeBook.Ticket.Value = currentRSFreeBook.Ticket.Value AndAlso _
                     RSFreeBook.Info.Value = currentRSFreeBook.Info.Value AndAlso _
                     RSFreeBook.Info1Value.Value = currentRSFreeBook.Info1Value.Value AndAlso _
                     RSFreeBook.Info2Value.Value = currentRSFreeBook.Info2Value.Value AndAlso _
                     RSFreeBook.NumTicket = currentRSFreeBook.NumTicket Then
                        newItem = True
                        res = RSFreeBook.InfoQte + currentRSFreeBook.InfoQte
                        currentRSFreeBook.InfoQte = res
                    Else
                        ' Key changed: the held record is flushed, but never while its price group
                        ' or ticket is empty.
                        If RSFreeBook.PriceGroupCode.Value <> String.Empty And _
                     RSFreeBook.Ticket.Value <> String.Empty Then
                            If newItem = True Then
                                RSFreeBook.InfoQte = res
                            End If
                            ' The flushed record takes the group's starting number, and the base
                            ' then moves to the new row's number for the next group.
                            RSFreeBook.NumTicket = numTicketBase
                            ' existRsFreeBook holds the previous row's unmanaged flag, so whether
                            ' a group is written depends on the ticket of its last row.
                            If existRsFreeBook = True Then
                                ret = RSFreeBook.AddNew(True)
                            End If

                            numTicketBase = currentRSFreeBook.NumTicket
                            newItem = False
                            res = 1
                        End If
                    End If
                    ' Values are copied field by field, not as an object reference, so filling
                    ' currentRSFreeBook on the next row leaves the held record unchanged.
                    ret = CopyRSFreeBook(RSFreeBook, currentRSFreeBook)

                    existRsFreeBook = unManagedTicket

                    rs.MoveNext()
                End While

                ' The last group is never flushed inside the loop. It is written from
                ' currentRSFreeBook, which already holds the summed quantity, when the last row's
                ' ticket is unmanaged.
                If unManagedTicket = True Then
                    ret = currentRSFreeBook.AddNew(True)
                End If
            End If
        End If
        GBasic.GMDBDAO.SafeCloseResult(rs)

        Make = checkRet
    End Function

    ''' <summary>
    ''' Destination is passed through unchanged to the report engine. The layout file depends on
    ''' Detailed and on which of the two info codes the company has set.
    ''' </summary>
    Public Sub Edit(ByVal company As GData.GCompany, ByVal destination As Short, ByVal companys As GBasic.GBString, ByVal windowTitle As String, ByVal Detailed As Boolean)
        Dim myReport As String = String.Empty
        Dim info1 As New GData.GMoreInfo
        Dim info2 As New GData.GMoreInfo
        Dim ret As Boolean = True

        Dim RSHeader As GRSHeader = GGlobal.GRI.RSHeader
        Dim PrintDocument As GUI.GReportDoc = Nothing
        RSHeader.Edit(PrintDocument)

        ' Attention, Les champs Info n'existent qu'en anglais
        If Detailed = False Then
            ' Captions come from message group 13, indexed by the Label enum.
            GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(13, Label.LTitle)
        Else
            GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(13, Label.LTitleDetailed)
        End If
        GGlobal.GRI.CR.WindowTitle = windowTitle
        ' Slots 10 to 19 each take a formula of the form Name='text'. Message texts are inserted
        ' as they are, and info labels go through VBtoCR.
        GGlobal.GRI.CR.FFormulas(10) = "FGH2Ticket='" & GGlobal.MMessage.FindMessage(13, Label.LTicket) & "'"
        GGlobal.GRI.CR.FFormulas(11) = "FGH2NumTicket='" & GGlobal.MMessage.FindMessage(13, Label.LNumTicket) & "'"
        GGlobal.GRI.CR.FFormulas(12) = "FGH2Label='" & GGlobal.MMessage.FindMessage(13, Label.LLabel) & "'"
        GGlobal.GRI.CR.FFormulas(13) = "FGH2InfoQte='" & GGlobal.MMessage.FindMessage(13, Label.LInfoQte) & "'"
        ret = GData.GDGlobal.GD.FindMoreInfo(company.FreeBookInfo1_CompanyCode, company.FreeBookInfo1_Code, info1)
        If ret = True Then
            GGlobal.GRI.CR.FFormulas(14) = "FGH2Info1='" & info1.Label.VBtoCR() & "'"
        End If
        ret = GData.GDGlobal.GD.FindMoreInfo(company.FreeBookInfo2_CompanyCode, company.FreeBookInfo2_Code, info2)
        If ret = True Then
            GGlobal.GRI.CR.FFormulas(15) = "FGH2Info2='" & info2.Label.VBtoCR() & "'"
        End If
        ' When the info 1 lookup leaves an empty code, slot 14 takes info 2's label, even after
        ' slot 15 has been set.
        If info1.Code.Value = String.Empty Then
            GGlobal.GRI.CR.FFormulas(14) = "FGH2Info1='" & info2.Label.VBtoCR() & "'"
        End If
        GGlobal.GRI.CR.FFormulas(16) = "FGF1Total='" & GGlobal.MMessage.FindMessage(13, Label.LTotal) & "'"
        GGlobal.GRI.CR.FFormulas(17) = "FGF2Total='" & GGlobal.MMessage.FindMessage(13, Label.LTotal) & "'"
        GGlobal.GRI.CR.FFormulas(18) = "FRFGeneral='" & GGlobal.MMessage.FindMessage(13, Label.LGeneral) & "'"
        GGlobal.GRI.CR.FFormulas(19) = "FGH1PriceGroup='" & GGlobal.MMessage.FindMessage(13, Label.LPriceGroup) & "'"

        If Detailed = False Then
            ret = GGlobal.Config.ReadString("ReportSFreeBook", "Report", String.Empty, myReport, False)
        Else
            ' Info 1 set with info 2 empty uses the one-info layout. Both empty uses the no-info
            ' layout. Every other case, including info 1 empty with info 2 set, uses the two-info
            ' layout.
            If company.FreeBookInfo1_Code.Value <> String.Empty And company.FreeBookInfo2_Code.Value = String.Empty Then
                ret = GGlobal.Config.ReadString("ReportSFreeBook", "ReportDetailed1Info", String.Empty, myReport, False)
            ElseIf company.FreeBookInfo1_Code.Value = String.Empty And company.FreeBookInfo2_Code.Value = String.Empty Then
                ret = GGlobal.Config.ReadString("ReportSFreeBook", "ReportDetailedNoInfo", String.Empty, myReport, False)
            Else
                ret = GGlobal.Config.ReadString("ReportSFreeBook", "ReportDetailed2Info", String.Empty, myReport, False)
            End If
        End If
        ' If no layout name is configured, nothing is printed, though the captions above are
        ' already assigned.
        If Not ret Then Exit Sub

        ' The layout name from configuration is resolved relative to G7Path.
        GGlobal.GRI.CR.ReportFileName = GBasic.GBGlobal.GB.G7Path + "\" + myReport
        GGlobal.GRI.CR.Destination = destination
        GGlobal.GRI.InitCR()
        ' File name and destination are set before InitCR and the Action assignment, so they apply
        ' to this run.
        GGlobal.GRI.CR.Action = 1
    End Sub


    ''' <summary>
    ''' Overwrites every field of oldRSFreeBook with the values of newRSFreeBook and always returns
    ''' True.
    ''' </summary>
    Private Function CopyRSFreeBook(ByRef oldRSFreeBook As GRSFreeBook, ByRef newRSFreeBook As GRSFreeBook) As Boolean

        oldRSFreeBook.CompanyCode.Value = newRSFreeBook.CompanyCode.Value
        oldRSFreeBook.CompanyName.Value = newRSFreeBook.CompanyName.Value
        oldRSFreeBook.PriceGroupCode.Value = newRSFreeBook.PriceGroupCode.Value
        oldRSFreeBook.PriceGroupLabel.Value = newRSFreeBook.PriceGroupLabel.Value
        oldRSFreeBook.Ticket.Value = newRSFreeBook.Ticket.Value
        oldRSFreeBook.Label.Value = newRSFreeBook.Label.Value
        oldRSFreeBook.NumTicket = newRSFreeBook.NumTicket
        oldRSFreeBook.Info.Value = newRSFreeBook.Info.Value
        oldRSFreeBook.InfoLabel.Value = newRSFreeBook.InfoLabel.Value
        oldRSFreeBook.InfoQte = newRSFreeBook.InfoQte
        oldRSFreeBook.Info1Label.Value = newRSFreeBook.Info1Label.Value
        oldRSFreeBook.Info1Value.Value = newRSFreeBook.Info1Value.Value
        oldRSFreeBook.Info2Label.Value = newRSFreeBook.Info2Label.Value
        oldRSFreeBook.Info2Value.Value = newRSFreeBook.Info2Value.Value

        Return True
    End Function

#Region "Query"

    ''' <summary>
    ''' Every branch yields eleven columns in the same order, as UNION requires. UNION takes its
    ''' column names from the first SELECT, which has all flags False, so the Free, Info1 and Info2
    ''' aliases are readable by name. Quantity and ticket number come from the first present alias,
    ''' in the order F, M1, M2.
    ''' </summary>
    Private Function GetSelect(ByVal strNumTicket As String, ByVal FreeIsEmpty As Boolean, ByVal MoreInfo1IsEmpty As Boolean, ByVal MoreInfo2IsEmpty As Boolean) As String
        Dim sql As String = String.Empty

        sql = sql + "SELECT S.TicketCompanyCode,S.TicketCode,S.Usage,S.TicketLabel,S.PriceGroupCode"

        If FreeIsEmpty = False Then
            ' Ticket number is the operation's base number offset by the info's order position,
            ' e.g. base 100 with NumOrder 3 gives 102.
            sql = sql + ",SUM(F.Quantity) AS InfoQte,(S." & strNumTicket & "+F.NumOrder)-1 AS NumTicket"
        ElseIf MoreInfo1IsEmpty = False Then
            sql = sql + ",SUM(M1.Quantity) AS InfoQte,(S." & strNumTicket & "+M1.NumOrder)-1 AS NumTicket"
        ElseIf MoreInfo2IsEmpty = False Then
            sql = sql + ",SUM(M2.Quantity) AS InfoQte,(S." & strNumTicket & "+M2.NumOrder)-1 AS NumTicket"
        Else
            ' With no info rows, the operation's own quantity is summed and the base number is
            ' used unchanged.
            sql = sql + ",SUM(S.Quantity) AS InfoQte,S." & strNumTicket & " AS NumTicket"
        End If

        If FreeIsEmpty = False Then
            sql = sql + ",F.Info AS Free"
        Else
            sql = sql + ",NULL"
        End If
        If MoreInfo1IsEmpty = False Then
            sql = sql + ",M1.Info AS Info1"
        Else
            sql = sql + ",NULL"
        End If
        If MoreInfo2IsEmpty = False Then
            sql = sql + ",M2.Info AS Info2"
        Else
            sql = sql + ",NULL"
        End If
        ' InternalRef is selected only when all three are absent, and NULL keeps the column count
        ' equal in the other branches.
        If FreeIsEmpty = True And MoreInfo1IsEmpty = True And MoreInfo2IsEmpty = True Then
            sql = sql + ",S.InternalRef"
        Else
            sql = sql + ",NULL"
        End If

        Return sql
    End Function

    ''' <summary>
    ''' Tables listed with commas form a cross join, and GetWhereSpecific supplies the conditions
    ''' that join each alias to S.
    ''' </summary>
    Private Function GetFrom(ByVal FreeIsEmpty As Boolean, ByVal MoreInfo1IsEmpty As Boolean, ByVal MoreInfo2IsEmpty As Boolean) As String
        Dim sql As String = " FROM SOperation AS S"

        If FreeIsEmpty = False Then
            sql = sql + ", SSaleMoreInfo AS F"
        End If
        If MoreInfo1IsEmpty = False Then
            sql = sql + ", SSaleMoreInfo AS M1"
        End If
        If MoreInfo2IsEmpty = False Then
            sql = sql + ", SSaleMoreInfo AS M2"
        End If

        Return sql
    End Function

    ''' <summary>
    ''' Restricts rows to ticket, voyage, discount and free-book operations.
    ''' </summary>
    Private Function GetWhereCommon() As String
        Dim sql As String = " WHERE "
        sql = sql + " (S.OperationType=" & GBasic.GMDBConst.ENUM_SALEOPERATIONTYPE.CreateTicket
        sql = sql + " OR S.OperationType=" & GBasic.GMDBConst.ENUM_SALEOPERATIONTYPE.CreateVoyage
        sql = sql + " OR S.OperationType=" & GBasic.GMDBConst.ENUM_SALEOPERATIONTYPE.Discount
        sql = sql + " OR S.OperationType=" & GBasic.GMDBConst.ENUM_SALEOPERATIONTYPE.FreeBook & ")"
        sql = sql + " AND S.Amount=0" ' Reservation and Flow excepted

        Return sql
    End Function

    ''' <summary>
    ''' Present alias: joins it to the same operation and code, and to linkedAlias by NumOrder when
    ''' one is given. Absent: requires that no info row with this code exists for the operation, at
    ''' linkedAlias's NumOrder when given.
    ''' </summary>
    Private Function GetWhereSpecific(ByVal isEmpty As Boolean, ByVal myAlias As String, ByVal code As GBasic.GBString, ByVal linkedAlias As String) As String
        Dim sql As String = String.Empty

        If isEmpty = False Then
            sql = sql + " AND " & myAlias & ".CompanyCode=S.CompanyCode"
            sql = sql + " AND " & myAlias & ".SOperation_InternalRef=S.InternalRef"
            sql = sql + " AND " & myAlias & ".Code" & code.VBtoSQLEgal()
            If String.IsNullOrEmpty(linkedAlias) = False Then
                sql = sql + " AND " & myAlias & ".NumOrder=" & linkedAlias & ".NumOrder"
            End If
        Else
            sql = sql + " AND NOT EXISTS ("
            sql = sql + " SELECT SM.Info"
            sql = sql + " FROM SSaleMoreInfo AS SM"
            sql = sql + " WHERE SM.CompanyCode=S.CompanyCode"
            sql = sql + " AND SM.SOperation_InternalRef = S.InternalRef"
            sql = sql + " AND SM.Code" & code.VBtoSQLEgal()
            If String.IsNullOrEmpty(linkedAlias) = False Then
                sql = sql + " AND SM.NumOrder=" & linkedAlias & ".NumOrder"
            End If
            sql = sql + ")"
        End If

        Return sql
    End Function

    ''' <summary>
    ''' Lists the same non-aggregated expressions as GetSelect for the same flags. A mismatch makes
    ''' the query invalid or changes how quantities are summed.
    ''' </summary>
    Private Function GetGroupBy(ByVal strNumTicket As String, ByVal FreeIsEmpty As Boolean, ByVal MoreInfo1IsEmpty As Boolean, ByVal MoreInfo2IsEmpty As Boolean) As String
        Dim sql As String = " GROUP BY S.TicketCompanyCode,S.PriceGroupCode,S.TicketCode,S.Usage,S.TicketLabel"

        If FreeIsEmpty = False Then
            sql = sql + ",(S." & strNumTicket & "+F.NumOrder)-1"
        ElseIf MoreInfo1IsEmpty = False Then
            sql = sql + ",(S." & strNumTicket & "+M1.NumOrder)-1"
        ElseIf MoreInfo2IsEmpty = False Then
            sql = sql + ",(S." & strNumTicket & "+M2.NumOrder)-1"
        Else
            ' With no info rows, grouping also uses ABS(S.Quantity), the base number and
            ' InternalRef, so each operation stays its own row.
            sql = sql + ",ABS(S.Quantity)"
        End If
        If FreeIsEmpty = False Then
            sql = sql + ",F.Info"
        End If
        If MoreInfo1IsEmpty = False Then
            sql = sql + ",M1.Info"
        End If
        If MoreInfo2IsEmpty = False Then
            sql = sql + ",M2.Info"
        End If
        If FreeIsEmpty = True And MoreInfo1IsEmpty = True And MoreInfo2IsEmpty = True Then
            sql = sql + ",S." & strNumTicket & ",S.InternalRef"
        End If

        Return sql
    End Function

#End Region
End Class
