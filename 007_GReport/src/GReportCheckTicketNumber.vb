' Builds the data for a ticket-number continuity report over cash-state records for one company
' and a range of accounting dates. Make empties the GRCheckTicketNumber work table and reads
' CashState rows in a fixed order. It copies each row into one shared record buffer, fills two
' grouping columns by user or by date, flags breaks in the ticket sequence and writes the row.
' Header resets the report object, then sets the heading and selection formulas; Edit sets the
' title and column labels and opens the viewer, so Header has to run before Edit or the reset
' would wipe Edit's formulas.
Imports GGlobal
Imports GReportTools
Imports GData
Imports GSale
Imports GBasic
Imports GDeclaration
Imports GUI
Imports GRCheckTicketNumber

Public Class GReportCheckTicketNumber
    ''' <summary>
    ''' Padding widths passed to GB.Tabul so the header labels line up; the company label uses TABU
    ''' + 3.
    ''' </summary>
    Private Const TABU As Short = 15
    Private Const TABUP As Short = 8
    ''' <summary>
    ''' Values are message indexes in group 25. The explicit starts give ELPosition = 15 through
    ''' ELObservation = 19, and ELJump = 21 and ELEmpty = 22, the same numbers Make uses for its two
    ''' sequence flags.
    ''' </summary>
    Private Enum ELabel
        ELTitle
        ELTitleUser = 5
        ELTitleDate
        ELCompany = 11
        ELBeginDate
        ELEndDate
        ELHCompany
        ELPosition
        ELAccountingDate
        ELFirstNumber
        ELLastNumber
        ELObservation
        ElCreationDate
        ELJump
        ELEmpty
    End Enum
    ''' <summary>
    ''' Cashier display names keyed by trimmed cashier code; LoadUser fills it and findUser reads
    ''' it.
    ''' </summary>
    Private LibUsers As New GCollectionString
    ''' <summary>
    ''' One record buffer reused for every output row; loadCheckTicketNumber overwrites or clears
    ''' all of its fields before each write.
    ''' </summary>
    Private RCheckTicketNumber As New GRCheckTicketNumber

    ''' <summary>
    ''' Open result set shared by Make and loadCheckTicketNumber, which reads the current row.
    ''' </summary>
    Private myResult As GMDBResultSet
    Private User As String

    ''' <summary>
    ''' Returns False if clearing the table or the query fails; otherwise returns the result of the
    ''' last AddNew, or the query's result when no row matches.
    ''' </summary>
    Public Function Make(ByRef Company As GBString, _
            ByRef Users As GCollectionGCriteria, _
        ByRef PVs As GCollectionGCriteria, _
        ByRef CDs As GCollectionGCriteria, _
        ByRef DateDeb As GBDate, _
        ByRef DateEnd As GBDate, _
        ByRef grp1 As ECheckTicketNumberGrpCriteria, _
        ByVal StatusBar As GStatusBar) As Boolean

        Dim SCompany As New GBString
        Dim SCashDesk As New GBString
        Dim SQL As String
        Dim RQ As Boolean
        Dim Compagny As New GCompany
        Dim SUsers As New GBString
        Dim SDates As New GBDate
        Dim Age As Integer
        Dim UserName As String = String.Empty
        Dim Code As String
        Dim CumCheckTicketNumber As Integer
        Dim User As String
        Dim NewPagenum As Integer
        Dim Date1 As New GBDate
        StatusBar.State(1, MMessage.FindMessage(0, 0) & "...")
        ' Old rows are removed first; if this fails, the query is skipped and Make returns False.
        RQ = MRCheckTicketNumber.DeleteAllGRCheckTicketNumber(True)
        SQL = "SELECT CS.CompanyCode,CS.UserCode,CS.CashDeskModelCode,CS.CashDeskCode, "
        SQL = SQL & "CS.PositionNumber,CS.AccountingDate,CS.NumFirstTicket,CS.NumLastTicket, "
        SQL = SQL & "CS.CreationDate "
        SQL = SQL & " FROM CashState as CS "
        SQL = SQL & " WHERE CS.CompanyCode " & Company.VBtoSQLEgal
        SQL = SQL & " AND ( CS.AccountingDate >= " & DateDeb.DateTimeVBtoSQL(GA.BaseType)
        SQL = SQL & " AND CS.AccountingDate <= " & DateEnd.DateTimeVBtoSQL(GA.BaseType)
        SQL = SQL & " )"
        ' Each MakeLimit appends an optional restriction on the user, cash desk or cash desk model
        ' codes chosen.
        SQL = SQL & GGlobal.MakeLimit(Users, "CS.UserCode")
        SQL = SQL & GGlobal.MakeLimit(CDs, "CS.CashDeskCode")
        SQL = SQL & GGlobal.MakeLimit(PVs, "CS.CashDeskModelCode")

        ' The sequence check compares each row only with the one before it, so rows of one user,
        ' model and desk must be adjacent and sorted by date and first ticket.
        SQL = SQL & " ORDER BY UserCode,CashDeskModelCode,CashDeskCode,AccountingDate,NumFirstTicket,NumLastTicket"
        If RQ Then RQ = GA.ExecuteQueryWithResult(SQL, myResult, Age)

        If Not RQ Then Return RQ
        LoadUser(Company)
        CumCheckTicketNumber = 0
        User = String.Empty

        Do While Not myResult.EOF
            loadCheckTicketNumber()
            ' Key for one ticket sequence: user, model and desk codes joined with no separator.
            Dim CheckUser As String = myResult.rdoColumns("UserCode").Value & myResult.rdoColumns("CashDeskModelCode").Value & myResult.rdoColumns("CashDeskCode").Value

            Select Case grp1
                Case ECheckTicketNumberGrpCriteria.ECTNGCUser
                    RCheckTicketNumber.Col1.SQLToVB(myResult.rdoColumns("UserCode"))
                    Code = Trim(myResult.rdoColumns("UserCode").Value)
                    ' An unknown cashier code leaves the name column empty rather than failing the
                    ' row.
                    RQ = findUser(Code, UserName)
                    If RQ Then
                        RCheckTicketNumber.Col2.SQLToVB(UserName)
                    Else
                        RCheckTicketNumber.Col2.Value = String.Empty
                    End If

                Case ECheckTicketNumberGrpCriteria.ECTNGCDate
                    Date1.Value = myResult.rdoColumns("AccountingDate").Value
                    ' Col1 holds the reversed database date form for sorting; Col2 holds the
                    ' display form.
                    RCheckTicketNumber.Col1.Value = Date1.DateFormatStringRevDB()
                    RCheckTicketNumber.Col2.Value = Date1.DateFormatString
            End Select
            ' Same sequence as the previous row: message 21 if the first ticket does not follow
            ' the previous last (last 120 then first 125), else message 22 if the range is empty
            ' (first 121, last 120).
            If User = CheckUser Then
                If myResult.rdoColumns("NumFirstTicket").Value <> CumCheckTicketNumber + 1 And User = CheckUser Then
                    RCheckTicketNumber.CheckNumber.Value = MMessage.FindMessage(25, 21)
                ElseIf myResult.rdoColumns("NumFirstTicket").Value = myResult.rdoColumns("NumLastTicket").Value + 1 And User = CheckUser Then
                    RCheckTicketNumber.CheckNumber.Value = MMessage.FindMessage(25, 22)
                End If
            Else
                ' New sequence: a first ticket above 1 is flagged with message 21, because
                ' numbering is expected to start at 1. A first of 1 with a last of 0 gets message
                ' 22.
                If myResult.rdoColumns("NumFirstTicket").Value > 1 Then
                    RCheckTicketNumber.CheckNumber.Value = MMessage.FindMessage(25, 21)
                ElseIf myResult.rdoColumns("NumFirstTicket").Value = myResult.rdoColumns("NumLastTicket").Value + 1 Then
                    RCheckTicketNumber.CheckNumber.Value = MMessage.FindMessage(25, 22)
                End If
            End If
            RQ = RCheckTicketNumber.AddNew(True)

            If RQ Then
                NewPagenum += 1
                ' Progress is shown every 50 written rows (50, 100, …).
                If NewPagenum Mod 50 = 0 Then StatusBar.State(1, MMessage.FindMessage(0, 1) & " (" & NewPagenum & ")")
            End If

            ' Saves the last ticket and the key that the next row is compared against.
            CumCheckTicketNumber = myResult.rdoColumns("NumLastTicket").Value
            User = CheckUser
            myResult.MoveNext()

        Loop
        myResult.Close()

        Return RQ
    End Function

    ''' <summary>
    ''' The title gets the grouping suffix, and FIsDate tells the report which grouping Make used.
    ''' </summary>
    Public Sub Edit(ByRef destination As Short, ByRef grp1 As ECheckTicketNumberGrpCriteria, ByRef RTitle As GBString)
        Dim File As String = String.Empty
        GRI.CR.ReportTitle = MMessage.FindMessage(25, 0)
        Select Case grp1
            Case ECheckTicketNumberGrpCriteria.ECTNGCUser
                GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(25, 5)
            Case ECheckTicketNumberGrpCriteria.ECTNGCDate
                GRI.CR.ReportTitle = GRI.CR.ReportTitle & " " & MMessage.FindMessage(25, 6)
        End Select
        GRI.CR.WindowTitle = GRI.CR.ReportTitle
        ' Column headings come from messages 15 to 19 through the ELabel values.
        GRI.CR.FFormulas(5) = "FGHPosition='" & GB.VBtoCR(MMessage.FindMessage(25, ELabel.ELPosition)) & "'"
        GRI.CR.FFormulas(6) = "FGHAccountingDate='" & GB.VBtoCR(MMessage.FindMessage(25, ELabel.ELAccountingDate)) & "'"
        GRI.CR.FFormulas(7) = "FGHFirstNumber='" & GB.VBtoCR(MMessage.FindMessage(25, ELabel.ELFirstNumber)) & "'"
        GRI.CR.FFormulas(8) = "FGHLastNumber='" & GB.VBtoCR(MMessage.FindMessage(25, ELabel.ELLastNumber)) & "'"
        GRI.CR.FFormulas(9) = "FGHObservation='" & GB.VBtoCR(MMessage.FindMessage(25, ELabel.ELObservation)) & "'"
        If grp1 = ECheckTicketNumberGrpCriteria.ECTNGCDate Then
            GRI.CR.FFormulas(10) = "FIsDate='1'"
        Else
            GRI.CR.FFormulas(10) = "FIsDate='0'"
        End If

        ' Edit of the report
        Dim RC As Short
        RC = Config.ReadString("ReportCheckTicketNumber", "Report", String.Empty, File, False)
        ' With no report file configured, Edit exits without opening the viewer.
        If RC = 0 Then Exit Sub

        ' The configured file name is relative to GB.G7Path.
        GRI.CR.ReportFileName = GB.G7Path & "\" & File

        GRI.CR.WindowState = System.Windows.Forms.FormWindowState.Maximized
        GRI.CR.Destination = GUI.GReportViewer.DestinationEnum.eWindow

        ' The report object is initialised after all formulas and the file name are set, then the
        ' viewer is opened.
        GGlobal.GRI.InitCR()
        GRI.CR.Action = GUI.GReportViewer.PrintOption.eViewer
    End Sub

    Public Sub Header(ByRef Company As GData.GCompany, ByRef SCompany As String, _
            ByRef Users As GCollectionGCriteria, _
        ByRef PVs As GCollectionGCriteria, _
        ByRef CDs As GCollectionGCriteria, _
        ByRef DateDeb As GBDate, _
        ByRef DateEnd As GBDate)

        ' Reset clears the formulas of any earlier report, so every formula below is set again
        ' from scratch.
        GGlobal.GRI.CR.Reset()
        GRI.CR.FFormulas(eReportHead.FRHNow) = "FRHNow='" & GB.VBtoCR(MMessage.FindMessage(25, 0)) & " " & Now & " - " & GB.VBtoCR(GB.ActiveSeasonLabel) & "'"
        GRI.CR.FFormulas(eReportHead.FRHEditComp) = "FRHEditComp='" & Company.Name.VBtoCR & " (" & Company.Code.VBtoCR & ")'"
        ' The end-date label uses the narrower TABUP padding.
        GRI.CR.FFormulas(eReportHead.FRHBeginDate) = "FRHBeginDate='" & GB.Tabul(MMessage.FindMessage(25, 12), TABU) & ": " & DateDeb.DateFormatString & "'"
        GRI.CR.FFormulas(eReportHead.FRHEndDate) = "FRHEndDate='" & GB.Tabul(MMessage.FindMessage(25, 13), TABUP) & ": " & DateEnd.DateFormatString & "'"
        GRI.CR.FFormulas(eReportHead.FRHCompany) = "FRHCompany='" & GB.Tabul(MMessage.FindMessage(25, 14), TABU + 3) & ": " & GB.VBtoCR(SCompany) & "'"

        ' Making of the selctionformulas
        ClearReportFilter()
        ' Adds one filter line per criteria collection, labelled with messages 2, 3 and 4.
        MakeReportFilter(GB.Tabul(MMessage.FindMessage(25, 2), TABU) & ": ", Users, False)
        MakeReportFilter(GB.Tabul(MMessage.FindMessage(25, 3), TABU) & ": ", PVs, False)
        MakeReportFilter(GB.Tabul(MMessage.FindMessage(25, 4), TABU) & ": ", CDs, False)
    End Sub

    ''' <summary>
    ''' Copies the current row of myResult and blanks Col1, Col2 and CheckNumber. Make sets
    ''' CheckNumber only when a break is found, so without this a flag would carry over to later
    ''' rows.
    ''' </summary>
    Private Sub loadCheckTicketNumber()


        RCheckTicketNumber.UserCode.Value = myResult.rdoColumns("UserCode").Value
        RCheckTicketNumber.CashDeskModelCode.Value = myResult.rdoColumns("CashDeskModelCode").Value
        RCheckTicketNumber.CashDeskCode.Value = myResult.rdoColumns("CashDeskCode").Value
        RCheckTicketNumber.PositionNumber = myResult.rdoColumns("PositionNumber").Value
        RCheckTicketNumber.AccountingDate.Value = myResult.rdoColumns("AccountingDate").Value
        RCheckTicketNumber.NumFirstTicket = myResult.rdoColumns("NumFirstTicket").Value
        RCheckTicketNumber.NumLastTicket = myResult.rdoColumns("NumLastTicket").Value
        RCheckTicketNumber.StartDate.Value = myResult.rdoColumns("CreationDate").Value
        RCheckTicketNumber.Col1.Value = String.Empty
        RCheckTicketNumber.Col2.Value = String.Empty
        RCheckTicketNumber.CheckNumber.Value = String.Empty
        
    End Sub

    Private Function findUser(ByRef Code As String, ByRef ResultItem As String) As Boolean
        ' Any error raised by the lookup jumps to L0 and returns False, leaving ResultItem
        ' unchanged.
        On Error GoTo L0

        ResultItem = LibUsers.Item(Code)
        Return True
L0:
        Return False
    End Function

    ''' <summary>
    ''' Fills LibUsers with "Name Surname" for each cashier of the company. If the query fails, the
    ''' collection stays as it was and names stay blank in Make.
    ''' </summary>
    Private Sub LoadUser(ByRef Company As GBString)
        Dim SQL As String
        Dim UserName As String
        Dim RQ As Boolean
        Dim UserCode As String
        Dim RSUser As GMDBResultSet = Nothing
        Dim II As Integer
        SQL = "SELECT Code,Name,Surname"
        SQL = SQL & " FROM Cashier"
        SQL = SQL & " WHERE CompanyCode" & Company.VBtoSQLEgal
        ' This runs through GD, while Make's CashState query runs through GA.
        RQ = GD.ExecuteQueryWithResult(SQL, RSUser, II)
        If RQ Then
            Do While Not RSUser.EOF
                UserName = RSUser.rdoColumns("Name").Value & " " & RSUser.rdoColumns("SurName").Value
                ' Codes are trimmed here and in Make so both sides of the lookup match.
                UserCode = Trim(RSUser.rdoColumns("Code").Value)
                LibUsers.Add(UserName, UserCode)
                RSUser.MoveNext()
            Loop
            RSUser.Close()
        End If
    End Sub
End Class
