' Rebuilds the TicketDetailList table from a ticket query supplied by the caller, and sets up the
' shared report engine. Make empties the table and reads each ticket row. For each row it runs
' four lookups: extra info codes, linked tickets, print formats and supports. It joins each
' lookup's results into newline-separated text on a GTicketDetailListItem, which then inserts
' itself through AddNew. Edit configures GGlobal.GRI.CR with the caller's formulas, file name,
' title and destination, and passes the IsOtherConfigSuppliers flag as a parameter. That same flag
' decides, here and in FormatCode, whether a company code is appended to each listed code.
Option Strict Off
Option Explicit On 
Imports VB = Microsoft.VisualBasic

Public Class GReportTicketDetailList
	'reports:
	'TARIFES : Det_Grille_Tarifaire
	'DETAIL DES TICKETS : Det_Articles
	
	'USED :
	'Det_Articles : rapport detail de tickets nom del rapport on va 'appeler Ticket_DetailList
	'USED :
	'Det_Grille_Tarifaire : rapport detail de grille tarifaire nom del rapport on va 'appeler PriceGroup_DetailList
	
	Private Class GTicketDetailListItem
		'TICKETS
		'Articulos de UO
		
		'Articles table datos relativos al articulo tabla articulos
		Public CompanyCode As New GBasic.GBString
		Public Ticket_CompanyCode As New GBasic.GBString
		Public Ticket_Code As New GBasic.GBString
		Public Ticket_MinUnit As Integer
		Public Ticket_MaxUnit As Integer
		Public Ticket_Label As New GBasic.GBString
		Public PriceGroup_CompanyCode As New GBasic.GBString
		Public PriceGroup_Code As New GBasic.GBString
		Public PriceGroup_Label As New GBasic.GBString
		Public Printable As New GBasic.GBBoolean
		Public Duplicate As New GBasic.GBBoolean
		Public PriceMode As Integer
		Public Tax_CompanyCode As New GBasic.GBString
		Public TaxCode As New GBasic.GBString
		Public DefaultPrice As New GBasic.GBBoolean
		Public ProrataPrice As New GBasic.GBBoolean
		Public Discount As New GBasic.GBBoolean
		Public Valid As New GBasic.GBBoolean
		Public Duration As Double
		Public DurationUnit As Integer
		Public ValidityDateType As Integer
		Public ValidityDate As New GBasic.GBDate
        Public EndSeason As GBasic.GBBoolean = New GBasic.GBBoolean() ' added 26/08/09
		Public Calendar_CompanyCode As New GBasic.GBString
		Public Calendar_Code As New GBasic.GBString
		''' <summary>
		''' PSupports, PFormats, MoreInfos and LTickets are filled in Make as text lists, one entry
		''' per line, each entry ending with vbNewLine.
		''' </summary>
		Public PSupports As New GBasic.GBString
		Public PFormats As New GBasic.GBString
		Public MoreInfos As New GBasic.GBString
		Public LTickets As New GBasic.GBString 'NEW 09/05/2008
		Public PermissionType As New GBasic.GBString
		Public PermissionUnitsNumber As Integer
		Public DepositAllowed As New GBasic.GBBoolean
		
        ''' <summary>
        ''' Builds one INSERT for TicketDetailList with the column names and values in matching
        ''' order, so a new column must be added at the same position in both halves. Text goes
        ''' through VBtoSQL and dates through DateVBtoSQL. Boolean fields pass GGlobal.MDB.BaseType,
        ''' so their literal matches the database in use. The result is the Boolean from
        ''' ExecuteQuery.
        ''' </summary>
        Public Function AddNew() As Boolean
            Dim req As String = String.Empty

            req = "INSERT INTO TicketDetailList (CompanyCode,Ticket_CompanyCode,Ticket_Code,Ticket_MinUnit"
            req += ",Ticket_MaxUnit,Ticket_Label,PriceGroup_CompanyCode,PriceGroup_Code,PriceGroup_Label"
            req += ",Printable,PriceMode,Tax_CompanyCode,TaxCode,DefaultPrice,ProrataPrice,Discount,Valid,Duration,DurationUnit"
            req += ",ValidityDateType,ValidityDate,EndSeason,Calendar_CompanyCode,Calendar_Code"
            req += ",PSupports,PFormats,MoreInfos,LTickets,PermissionType,PermissionUnitsNumber,DepositAllowed"
            req = req & ") VALUES (" & CompanyCode.VBtoSQL
            req = req & "," & Ticket_CompanyCode.VBtoSQL
            req = req & "," & Ticket_Code.VBtoSQL
            req = req & "," & Ticket_MinUnit
            req = req & "," & Ticket_MaxUnit
            req = req & "," & Ticket_Label.VBtoSQL
            req = req & "," & PriceGroup_CompanyCode.VBtoSQL
            req = req & "," & PriceGroup_Code.VBtoSQL
            req = req & "," & PriceGroup_Label.VBtoSQL
            req = req & "," & Printable.VBtoSQL(GGlobal.MDB.BaseType)
            req = req & "," & PriceMode
            req = req & "," & Tax_CompanyCode.VBtoSQL
            req = req & "," & TaxCode.VBtoSQL
            req = req & "," & DefaultPrice.VBtoSQL(GGlobal.MDB.BaseType)
            req = req & "," & ProrataPrice.VBtoSQL(GGlobal.MDB.BaseType)
            req = req & "," & Discount.VBtoSQL(GGlobal.MDB.BaseType)
            req = req & "," & Valid.VBtoSQL(GGlobal.MDB.BaseType)
            ' Duration is formatted with the invariant culture so its decimal separator is always
            ' a period: 1.5 stays "1.5" instead of "1,5", which the comma-separated VALUES list
            ' would read as two values.
            req = req & "," & Duration.ToString(Globalization.CultureInfo.InvariantCulture)
            req = req & "," & DurationUnit
            req = req & "," & ValidityDateType
            req = req & "," & ValidityDate.DateVBtoSQL(GGlobal.MDB.BaseType)
            req = req & "," & EndSeason.VBtoSQL(GGlobal.MDB.BaseType)
            req = req & "," & Calendar_CompanyCode.VBtoSQL
            req = req & "," & Calendar_Code.VBtoSQL
            req = req & "," & PSupports.VBtoSQL
            req = req & "," & PFormats.VBtoSQL
            req = req & "," & MoreInfos.VBtoSQL
            req = req & "," & LTickets.VBtoSQL
            req = req & "," & PermissionType.VBtoSQL
            req = req & "," & PermissionUnitsNumber
            req = req & "," & DepositAllowed.VBtoSQL(GGlobal.MDB.BaseType)
            req += ")"

            Dim Res As Boolean = GGlobal.MDB.ExecuteQuery(req)
            Return Res
        End Function
	End Class
	
	'--
	Private Enum Label 'local, not shared => tarifa dia, fin de semana ...
		LNone = 0
		LDays = 1
		LNoConsecutiveDays = 2
		LPoints = 3
		LTime = 4
	End Enum
	
	

    ''' <summary>
    ''' The result reflects only the main query: False when it cannot be run, by which time the
    ''' table has already been emptied, and True once every row of req has been processed.
    ''' </summary>
    Public Shared Function Make(ByVal Company As GData.GCompany, ByVal req As String) As Boolean
        Dim AddRes As Boolean
        Dim GRes As Boolean
        Dim RdoList As GBasic.GMDBResultSet = Nothing
        ' The delete comes first so that each call replaces the previous contents of
        ' TicketDetailList instead of adding to them.
        GGlobal.MDB.ExecuteQuery("DELETE FROM TicketDetailList")

        GRes = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(req, RdoList)
        If GRes = False Then
            Make = False
            Exit Function
        End If
        Do While Not RdoList.EOF
            Dim TicketList As New GTicketDetailListItem
            With TicketList
                .CompanyCode.SQLToVB(RdoList.rdoColumns("CompanyCode").Value)
                ' Ticket_CompanyCode is read from the same CompanyCode column as CompanyCode, so
                ' both fields hold the same value for every row.
                .Ticket_CompanyCode.SQLToVB(RdoList.rdoColumns("CompanyCode").Value)
                .Ticket_Code.SQLToVB(RdoList.rdoColumns("Code").Value)
                .Ticket_MinUnit = RdoList.rdoColumns("MinUnit").Value
                .Ticket_MaxUnit = RdoList.rdoColumns("MaxUnit").Value
                .Ticket_Label.SQLToVB(RdoList.rdoColumns("Label").Value)
                .PriceGroup_CompanyCode.SQLToVB(RdoList.rdoColumns("PriceGroup_CompanyCode").Value)
                .PriceGroup_Code.SQLToVB(RdoList.rdoColumns("PriceGroup_Code").Value)
                .PriceGroup_Label.SQLToVB(RdoList.rdoColumns("PriceGroupLabel").Value)
                .Printable.SQLToVB(RdoList.rdoColumns("Printable").Value)
                .Duplicate.SQLToVB(RdoList.rdoColumns("Duplicate").Value)
                .PriceMode = RdoList.rdoColumns("PriceMode").Value
                .Tax_CompanyCode.SQLToVB(RdoList.rdoColumns("Tax_CompanyCode").Value)
                .TaxCode.SQLToVB(RdoList.rdoColumns("TaxCode").Value)
                .DefaultPrice.SQLToVB(RdoList.rdoColumns("DefaultPrice").Value)
                .ProrataPrice.SQLToVB(RdoList.rdoColumns("ProrataPrice").Value)
                .Discount.SQLToVB(RdoList.rdoColumns("Discount").Value)
                .Valid.SQLToVB(RdoList.rdoColumns("Valid").Value)
                .Duration = RdoList.rdoColumns("Duration").Value
                .DurationUnit = RdoList.rdoColumns("DurationUnit").Value
                .ValidityDateType = RdoList.rdoColumns("ValidityDateType").Value
                .ValidityDate.SQLToVB(RdoList.rdoColumns("ValidityDate").Value)
                .EndSeason.SQLToVB(RdoList.rdoColumns("EndSeason").Value) ' added 26/08/09
                .Calendar_CompanyCode.SQLToVB(RdoList.rdoColumns("Calendar_CompanyCode").Value)
                .Calendar_Code.SQLToVB(RdoList.rdoColumns("Calendar_Code").Value)
                Dim PermType As Integer
                ' A null PermissionType becomes 0 before the lookup; FindMessage with 39 and that
                ' number then supplies the text stored in PermissionType.
                PermType = IIf(IsDBNull(RdoList.rdoColumns("PermissionType").Value), 0, RdoList.rdoColumns("PermissionType").Value)
                .PermissionType.Value = GGlobal.MMessage.FindMessage(39, PermType)
                ' When PermissionNumberOfUnits is null, PermissionUnitsNumber keeps its default of
                ' 0.
                If Not IsDBNull(RdoList.rdoColumns("PermissionNumberOfUnits").Value) Then .PermissionUnitsNumber = RdoList.rdoColumns("PermissionNumberOfUnits").Value
                .DepositAllowed.SQLToVB(RdoList.rdoColumns("DepositAllowed").Value)
            End With

            Dim RdoDetail As GBasic.GMDBResultSet = Nothing
            ' req is a ByVal parameter, so reusing it for the lookups changes only the local
            ' variable; the main result set was already opened from the caller's text.
            req = "SELECT MoreInfo_CompanyCode,MoreInfo_Code"
            req = req & " FROM PriceGroupTicketMoreInfo as TMI"
            req = req & " WHERE TMI.CompanyCode " & TicketList.CompanyCode.VBtoSQLEgal
            req = req & " AND TMI.PriceGroup_Code " & TicketList.PriceGroup_Code.VBtoSQLEgal
            req = req & " AND TMI.Ticket_Code " & TicketList.Ticket_Code.VBtoSQLEgal
            req = req & " AND TMI.Ticket_MinUnit=" & TicketList.Ticket_MinUnit
            req = req & " ORDER BY MoreInfo_Code ASC"
            GRes = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(req, RdoDetail)
            Do While Not RdoDetail.EOF
                ' Each extra info code is appended and then ended with a newline; with
                ' IsOtherConfigSuppliers the company follows after " - ", so codes M1 and M2 of
                ' company C1 give "M1 - C1" and "M2 - C1" on separate lines.
                TicketList.MoreInfos.Value = TicketList.MoreInfos.Value & RdoDetail.rdoColumns("MoreInfo_Code").Value
                If Company.IsOtherConfigSuppliers Then
                    TicketList.MoreInfos.Value = TicketList.MoreInfos.Value & " - " & RdoDetail.rdoColumns("MoreInfo_CompanyCode").Value
                End If
                TicketList.MoreInfos.Value = TicketList.MoreInfos.Value & vbNewLine
                RdoDetail.MoveNext()
            Loop
            If Not RdoDetail Is Nothing Then RdoDetail.Close()

            req = "SELECT LTicket_CompanyCode,LTicket_Code,LTicket_MinUnit,T.MaxUnit as LTicket_MaxUnit,Quantity"
            req = req & " FROM PriceGroupLinkTicket as PGLT, Ticket as T"
            req = req & " WHERE PGLT.CompanyCode " & TicketList.CompanyCode.VBtoSQLEgal
            req = req & " AND PGLT.PriceGroup_Code " & TicketList.PriceGroup_Code.VBtoSQLEgal
            req = req & " AND PGLT.MTicket_CompanyCode " & TicketList.Ticket_CompanyCode.VBtoSQLEgal
            req = req & " AND PGLT.MTicket_Code" & TicketList.Ticket_Code.VBtoSQLEgal
            req = req & " AND PGLT.MTicket_MinUnit=" & TicketList.Ticket_MinUnit
            req = req & " AND T.CompanyCode=PGLT.LTicket_CompanyCode"
            req = req & " AND T.Code=PGLT.LTicket_Code"
            req = req & " AND T.MinUnit=PGLT.LTicket_MinUnit"
            GRes = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(req, RdoDetail)
            Do While Not RdoDetail.EOF
                With TicketList
                    ' Each linked ticket is written as quantity, a space, the code directly
                    ' followed by its min unit, "..", and the max unit: quantity 2, code X, units
                    ' 1 to 5 give "2 X1..5". With IsOtherConfigSuppliers the company code is
                    ' appended directly after the max unit with its own newline, and the newline
                    ' after the With block follows it.
                    .LTickets.Value = .LTickets.Value & RdoDetail.rdoColumns("Quantity").Value & " " _
                  & RdoDetail.rdoColumns("LTicket_Code").Value & RdoDetail.rdoColumns("LTicket_MinUnit").Value _
                  & ".." & RdoDetail.rdoColumns("LTicket_MaxUnit").Value
                    If Company.IsOtherConfigSuppliers Then
                        .LTickets.Value = .LTickets.Value & RdoDetail.rdoColumns("LTicket_CompanyCode").Value & vbNewLine
                    End If
                End With
                TicketList.LTickets.Value = TicketList.LTickets.Value & vbNewLine
                RdoDetail.MoveNext()
            Loop
            If Not RdoDetail Is Nothing Then RdoDetail.Close()

            req = "SELECT PrintingFormat_CompanyCode,PrintingFormat_Code"
            req = req & " FROM PriceGroupTicketPrintFormat as PGTPF"
            req = req & " WHERE PGTPF.CompanyCode " & TicketList.CompanyCode.VBtoSQLEgal
            req = req & " AND PGTPF.PriceGroup_Code " & TicketList.PriceGroup_Code.VBtoSQLEgal
            req = req & " AND PGTPF.Ticket_Code " & TicketList.Ticket_Code.VBtoSQLEgal
            req = req & " AND PGTPF.Ticket_MinUnit=" & TicketList.Ticket_MinUnit
            req = req & " ORDER BY PrintingFormat_Code ASC"
            GRes = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(req, RdoDetail)
            Do While Not RdoDetail.EOF
                TicketList.PFormats.Value = TicketList.PFormats.Value & RdoDetail.rdoColumns("PrintingFormat_Code").Value
                If Company.IsOtherConfigSuppliers Then
                    TicketList.PFormats.Value = TicketList.PFormats.Value & " - " & RdoDetail.rdoColumns("PrintingFormat_CompanyCode").Value
                End If
                TicketList.PFormats.Value = TicketList.PFormats.Value & vbNewLine
                RdoDetail.MoveNext()
            Loop
            If Not RdoDetail Is Nothing Then RdoDetail.Close()

            req = "SELECT Support_CompanyCode,Support_Code"
            req = req & " FROM PriceGroupTicketSupport as PGTS"
            req = req & " WHERE PGTS.CompanyCode " & TicketList.CompanyCode.VBtoSQLEgal
            req = req & " AND PGTS.PriceGroup_Code " & TicketList.PriceGroup_Code.VBtoSQLEgal
            req = req & " AND PGTS.Ticket_Code " & TicketList.Ticket_Code.VBtoSQLEgal
            req = req & " AND PGTS.Ticket_MinUnit=" & TicketList.Ticket_MinUnit
            req = req & " ORDER BY Support_Code ASC"

            GRes = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(req, RdoDetail)
            Dim Support As String = String.Empty
            ' PSupports is always empty here for a new item, so this branch runs whenever the main
            ' row (RdoList, not RdoDetail) has a Support_Code; that default support is listed
            ' first with a " *" mark.
            If TicketList.PSupports.Value = String.Empty And Not IsDBNull(RdoList.rdoColumns("Support_Code").Value) Then
                Support = FormatCode(Company.IsOtherConfigSuppliers, RdoList.rdoColumns("Support_CompanyCode").Value, RdoList.rdoColumns("Support_Code").Value)
                TicketList.PSupports.Value = Support & " *" & vbNewLine  'default
            End If
            Do While Not RdoDetail.EOF
                Dim S As String = FormatCode(Company.IsOtherConfigSuppliers, RdoDetail.rdoColumns("Support_CompanyCode").Value, RdoDetail.rdoColumns("Support_Code").Value)
                ' Supports equal to the default are skipped so it is not listed twice: default S1
                ' with lookup rows S1 and S2 gives "S1 *" then "S2". With no default, Support
                ' stays empty and every looked-up code is listed.
                If S <> Support Then
                    'Note: comparing startng with default or empty
                    TicketList.PSupports.Value = TicketList.PSupports.Value & S & vbNewLine
                End If
                RdoDetail.MoveNext()
            Loop
            If Not RdoDetail Is Nothing Then RdoDetail.Close()
            ' The item is inserted only after all four lookups have filled its text lists, and the
            ' next MoveNext moves on to the following ticket.
            AddRes = TicketList.AddNew()
            RdoList.MoveNext()
        Loop
        If Not RdoList Is Nothing Then RdoList.Close()
        Make = True
    End Function

    ''' <summary>
    ''' Reset clears earlier settings before anything is assigned. Formulas go to FFormulas by
    ''' position, 0 to Count - 1, so an empty list sets none. The supplier flag is passed in the
    ''' form name;value;TRUE, where the value comes from Boolean.ToString as "True" or "False".
    ''' Action is assigned last, after InitCR, once every setting is in place.
    ''' </summary>
    Public Shared Sub Edit(ByVal Company As GData.GCompany, ByVal destination As GUI.GReportViewer.DestinationEnum, ByVal ReportTitle As String, ByVal ReportFileName As String, ByVal Formulas As List(Of String))
        'Edit the report
        With GGlobal.GRI.CR
            .Reset()
            For i As Integer = 0 To Formulas.Count - 1
                .FFormulas(CShort(i)) = Formulas(i)
            Next
            .ParameterFields(0) = "PIsOtherConfigSuppliers;" & Company.IsOtherConfigSuppliers.ToString() & ";TRUE"
            .ReportFileName = ReportFileName
            .ReportTitle = ReportTitle
            .WindowTitle = ReportTitle
            .Destination = destination
            .WindowState = System.Windows.Forms.FormWindowState.Maximized
            GGlobal.GRI.InitCR()
            .Action = 1
        End With
    End Sub

    ''' <summary>
    ''' Returns Code alone, or "Code - CompanyCode" when the flag is set; for example, "S1" and "C1"
    ''' give "S1 - C1", the same separator Make uses for the other lists.
    ''' </summary>
    Private Shared Function FormatCode(ByVal IsOtherConfigSuppliers As Boolean, ByVal CompanyCode As String, ByVal Code As String) As String
        If IsOtherConfigSuppliers Then
            Code = Code & " - " & CompanyCode
        End If
        FormatCode = Code
    End Function
End Class
