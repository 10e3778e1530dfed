' Builds report data in a local Access database and prepares a report document to show it.
' GGReport runs the startup chain: global modules, then GReport.ini, the message file, the DSN and
' the database connection. After that, InitCR sets mail and connection settings on CR before a
' report is shown. The GMR* classes each serve one report table: DeleteAll empties it, and AddNew
' inserts one row as concatenated SQL through the shared MDB. Failures are recorded in GB.Error.
' GMRCashState also reads its rows back, and GGReport's Get functions hand those lists to callers.
Option Strict Off
Option Explicit On

Imports GBasic
Imports GData
Imports GDta
Imports GSale
Imports GTempo
Imports GAccount
Imports GSafe


''' <summary>
''' Entry object for reporting. It holds the DSN, the report document CR and the company whose mail
''' settings are applied to reports. Its Get functions delegate to the MR* helpers created in
''' Class_Initialize_Renamed.
''' </summary>
Public Class GGReport
	''' <summary>
	''' Set in InitRessources to GB.Error, so the failures that the table classes write into
	''' GB.Error can be read here.
	''' </summary>
	Public Error_Renamed As GError
	Public RSHeader As GRSHeader
	
	''' <summary>
	''' Read from the GReport key of the [Database] section of GReport.ini. ConnectGR resolves it as
	''' an Access DSN.
	''' </summary>
	Public DSN As String
	''' <summary>
	''' Set to "ACCESS" by InitRessources right after the DSN read, whether or not that read
	''' succeeded.
	''' </summary>
	Public DriverType As String
	''' <summary>
	''' Replaced by a new document on every InitRessources call. InitCR fills in its mail parameters
	''' and connection string.
	''' </summary>
	Friend CR As GUI.GReportDoc
	''' <summary>
	''' Created in Class_Initialize_Renamed. InitAccount copies only the value into it, so the
	''' object itself stays the same.
	''' </summary>
	Public ACompanyCode As GBString
	''' <summary>
	''' Starts as an empty GCompany from the constructor. InitAccount sets it to Nothing when the
	''' company is not found, and InitCR then skips mail setup.
	''' </summary>
	Private comp As GData.GCompany
	
	Public Function Init() As Boolean
		Init = True
		' InitOK is set only when every step succeeds, so later calls return True without
		' repeating the steps. Each step runs only while the previous ones succeeded.
		If InitOK = False Then
			' GB must come first: InitRessources later uses GB.GPath, GB.G7Path and GB.Error.
			If Init Then Init = GBasicGBGlobal_definst.GB.Init(True)
			If Init Then Init = GSafeGSGlobal_definst.GSA.Init
			If Init Then Init = GDataGDGlobal_definst.GD.Init
			If Init Then Init = GSaleGSLGlobal_definst.GSL.Init
			If Init Then Init = MyGdevice.GDev.Init
			' Runs last because it needs the modules above and opens the report database.
			If Init Then Init = InitRessources
			InitOK = Init
		End If
	End Function
	
	''' <summary>
	''' Steps chain on the Boolean result: load the ini, read the message file name, load messages,
	''' read the DSN, then connect. A failing step reports itself through GB.ErrorInitMessage,
	''' naming the resource that failed.
	''' </summary>
	Public Function InitRessources() As Boolean
		Dim StringVal As String
		
		StringVal = String.Empty
		
		InitRessources = True
		
		' A new document here discards any settings an earlier InitCR made, so InitCR has to run
		' again after a re-init.
		CR = New GUI.GReportDoc
		
		Error_Renamed = GBasicGBGlobal_definst.GB.Error
		
		' The result of Config.Init is not checked. A missing ini shows up as a failed ReadString
		' just below.
		If InitRessources Then Config.Init(GBasicGBGlobal_definst.GB.ConcatDirectoryFile(GBasicGBGlobal_definst.GB.GPath, "ini\GReport.ini"))
		
		If InitRessources Then
			InitRessources = Config.ReadString("Database", "Message", String.Empty, StringVal, False)
			If InitRessources = False Then GBasicGBGlobal_definst.GB.ErrorInitMessage(GGBasic.MessageForInit(GGBasic.EInitMessages.EGBIni) & " GReport.ini", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, String.Empty)
			If InitRessources Then
				' The file name read from the ini is joined to G7Path, not GPath, which is where
				' the ini itself lives.
				InitRessources = MMessage.Init(GBasicGBGlobal_definst.GB.ConcatDirectoryFile(GBasicGBGlobal_definst.GB.G7Path, StringVal))
				If InitRessources = False Then GBasicGBGlobal_definst.GB.ErrorInitMessage(GGBasic.MessageForInit(GGBasic.EInitMessages.EGBMessages) & " GReport", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, String.Empty)
			End If
		End If
		
		If InitRessources Then
			' Reached only when the messages loaded. The DSN goes straight into the public DSN
			' field that ConnectGR uses.
			InitRessources = Config.ReadString("Database", "GReport", String.Empty, DSN, False)
			DriverType = "ACCESS"
			If InitRessources = False Then GBasicGBGlobal_definst.GB.ErrorInitMessage(GGBasic.MessageForInit(GGBasic.EInitMessages.EGBIni) & " GReport.ini", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, String.Empty)
			If InitRessources Then InitRessources = ConnectGR()
			' Runs whenever the result is still False here, including after a failed DSN read, so
			' one failure can produce both messages.
			If InitRessources = False Then GBasicGBGlobal_definst.GB.ErrorInitMessage(GGBasic.MessageForInit(GGBasic.EInitMessages.EGBIni) & " GReport.mdb", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, String.Empty)
		End If
		
	End Function
	
	''' <summary>
	''' Looks up DSN as an Access DSN through GDsn. Only when it is found does it open the database
	''' file named by AccessDBQ through MDB. An unknown DSN returns False without touching MDB.
	''' </summary>
	Public Function ConnectGR() As Boolean
		Dim MyDsn As GDsn
		
		MyDsn = New GDsn
		ConnectGR = MyDsn.Find(DSN, GBasic.GDeclaration.EDBDriverType.EDBDriverACCESS)
		If ConnectGR Then ConnectGR = MDB.Init(MyDsn.AccessDBQ)
	End Function
	
	
	''' <summary>
	''' The first call initializes accounting for the given company, loads its record into comp,
	''' then runs Init. InitOK ends True after this block, so later calls to this method and to Init
	''' skip every step.
	''' </summary>
	Public Function InitAccount(ByRef CompanyCode As GBString) As Boolean
		InitAccount = True
		' Copied even when already initialized, so ACompanyCode tracks the latest caller while
		' accounting and company data stay from the first call.
		ACompanyCode.Value = CompanyCode.Value
		If InitOK = False Then
			If InitAccount Then InitAccount = GAccountGAGlobal_definst.GA.Init(CompanyCode)
			' The nested If calls FindCompany only after GA.Init succeeded. Not finding the
			' company does not fail InitAccount; it only clears comp.
			If InitAccount Then If GDataGDGlobal_definst.GD.FindCompany(CompanyCode, comp) = False Then comp = Nothing
			If InitAccount Then InitAccount = Init()
			InitOK = True
		End If
	End Function

	''' <summary>
	''' Prepares CR before showing a report. When a company is known, it sets the mail server,
	''' sender, login and attachment path, and uses the window title as subject. It then sets the
	''' connection string and reopens MDB. For example, a G7Path of "C:\G7" gives the attachment
	''' "C:\G7\report.pdf".
	''' </summary>
	Public Sub InitCR()
		If comp Is Nothing = False Then
			Dim attach As String = GBasicGBGlobal_definst.GB.G7Path & "\report.pdf"
			CR.SetMailParam(comp.MailServerName.Value, comp.MailServerPort, comp.Mail.Value, attach, comp.MailServerLogin.Value, comp.MailServerPwd.Value, comp.MailSSL.Value)
			CR.MSMail_Subject = CR.WindowTitle
		End If

		' Produces "DSN=<dsn>;UID=<user>;PWD=<password>;", using the DSN held by GRI and the
		' current GB user.
		CR.Connect = "DSN=" & GRI.DSN & ";UID=" & GBasicGBGlobal_definst.GB.UserName & ";PWD=" & GBasicGBGlobal_definst.GB.Password & ";"
		' MDB is closed and opened again through ConnectGR. The Boolean returned by ConnectGR is
		' not checked here.
		MDB.Dispose()
		ConnectGR()
	End Sub
	''' <summary>
	''' Same as InitCR() except that the attachment is named after the report: ReportName
	''' "CashState" gives G7Path &amp; "\CashState.pdf".
	''' </summary>
	Public Sub InitCR(ByVal ReportName As String)
		If comp Is Nothing = False Then
			Dim attach As String = GBasicGBGlobal_definst.GB.G7Path & "\" & ReportName & ".pdf"
			CR.SetMailParam(comp.MailServerName.Value, comp.MailServerPort, comp.Mail.Value, attach, comp.MailServerLogin.Value, comp.MailServerPwd.Value, comp.MailSSL.Value)
			CR.MSMail_Subject = CR.WindowTitle
		End If
		CR.Connect = "DSN=" & GRI.DSN & ";UID=" & GBasicGBGlobal_definst.GB.UserName & ";PWD=" & GBasicGBGlobal_definst.GB.Password & ";"
		MDB.Dispose()
		ConnectGR()
	End Sub

	''' <summary>
	''' Each Get function passes the caller's list to the matching helper, which appends rows to it,
	''' and returns that helper's Boolean.
	''' </summary>
	Public Function GetReportSSaleBooks(ByRef RSSaleBooks As List(Of GRSSaleBook)) As Boolean
		Return MRSSaleBook.GetReportSSaleBooks(RSSaleBooks)
	End Function

	Public Function GetReportSFreeBooks(ByRef RSFreeBooks As List(Of GRSFreeBook)) As Boolean
		Return MRSFreeBook.GetReportSFreeBooks(RSFreeBooks)
	End Function

	Public Function GetReportSTermBooks(ByRef RSTermBooks As List(Of GRSTermBook)) As Boolean
		Return MRSTermBook.GetReportSTermBooks(RSTermBooks)
	End Function

	Public Function GetReportSListTerms(ByRef RSListTerms As List(Of GRSListTerm)) As Boolean
		Return MRSListTerm.GetReportSListTerms(RSListTerms)
	End Function

	Public Function GetReportSListPayments(ByRef RSListPayments As List(Of GRSListPayment)) As Boolean
		Return MRSListPayment.GetReportSListPayments(RSListPayments)
	End Function

	Public Function GetReportCashStates(ByRef RCashStates As List(Of GRCashState)) As Boolean
		Return MRCashState.GetReportCashStates(RCashStates)
	End Function

	Public Function GetReportSRecycledKeycards(ByRef RSRecycledKeycards As List(Of GRSRecycledKeycard)) As Boolean
		Return MRSRecycledKeycard.GetReportSRecycledKeycards(RSRecycledKeycards)
	End Function
	
	''' <summary>
	''' Creates the config, message and database helpers and one instance of each report-table
	''' helper. The constructor calls it, so they exist before Init reads the ini or connects MDB.
	''' </summary>
	Private Sub Class_Initialize_Renamed()
		Config = New GBasic.GConfig
		
		MMessage = New GMMessage
		MDB = New GMDBDAO
		
		MRCashState = New GMRCashState
		MRSSaleBook = New GMRSSaleBook
		MRSaleBook = New GMRSaleBook
		MRSTermBook = New GMRSTermBook
		MRTermBook = New GMRTermBook
		MRSListPayment = New GMRSListPayment
		MRListPayment = New GMRListPayment
		MRTermPayment = New GMRTermPayment
		MRCrowdsBook = New GMRCrowdsBook
		MRSListTerm = New GMRSListTerm
		MRSCancelBook = New GMRSCancelBook
		MRCancelBook = New GMRCancelBook
		MRSFreeBook = New GMRSFreeBook
		MRFreeBook = New GMRFreeBook
		MRSaleCancel = New GMRSaleCancel
		ACompanyCode = New GBasic.GBString
		MRMoreInfoBook = New GMRMoreInfoBook
		MRRefUnitBook = New GMRRefUnitBook
		MRSkiBook = New GMRSkiBook
		MRStockStateBook = New GMRStockStateBook
		MRModelStockStateBook = New GMRModelStockStateBook
		MRModelStockStateBook2 = New GMRModelStockStateBook2
		MRStockControlBook = New GMRStockControlBook
		MRTempoDoublon = New GMRTempoDoublon
		MRTempoBook = New GMRTempoBook
		MRCardBook = New GMRCardBook
		MRStartBook = New GMRStartBook
		MRCheckTicketNumber = New GMRCheckTicketNumber
		MRMIPaymentBook = New GMRMIPaymentBook
		MRSRecycledKeycard = New GMRSRecycledKeycard
		MRRecycledKeycard = New GMRRecycledKeycard
		MRSupervCashDesks = New GMRSupervCashDesks
		MRSupervFiles = New GMRSupervFiles
		MRAnomaliesBook = New GMRAnomaliesBook
		MRDTAOrders = New GMRDTAOrders
	End Sub
	
	''' <summary>
	''' RSHeader and comp are created before the helpers. comp therefore stays non-Nothing unless
	''' InitAccount fails to find the company.
	''' </summary>
	Public Sub New()
		MyBase.New()
		Me.RSHeader = New GRSHeader
		Me.comp = New GData.GCompany
		Class_Initialize_Renamed()
	End Sub
	
	Private Enum EErrStatGroupConnected
		EStatGroupConnected = 0
		EStatGroupAdvice
	End Enum
	
	''' <summary>
	''' Returns True when none of the three grouping criteria is the stat group. It also returns
	''' True when no ticket and minimum unit pair belongs to more than one ski-card group of the
	''' company within the Stats limit. Otherwise it returns False and leaves message 38 in
	''' GB.Error.
	''' </summary>
	Public Function IsStatGroupDisconnected(ByVal CompanyCode As GBString, ByVal grp1 As GDeclaration.ESaleBookGrpCriteria, ByVal grp2 As GDeclaration.ESaleBookGrpCriteria, ByVal grp3 As GDeclaration.ESaleBookGrpCriteria, ByVal Stats As GCollectionGCriteria) As Boolean
		Dim query As String
		Dim RS As GMDBResultSet
		Dim NbRecord As Integer
		
		RS = Nothing
		' With grp1 = stat group and grp2, grp3 set to other criteria, this gives Not(True) And
		' True And True = False, so the query runs. With no stat group it is True and the query is
		' skipped.
		IsStatGroupDisconnected = Not (grp1 = GDeclaration.ESaleBookGrpCriteria.ESBGCStatGroup) And Not (grp2 = GDeclaration.ESaleBookGrpCriteria.ESBGCStatGroup) And Not (grp3 = GDeclaration.ESaleBookGrpCriteria.ESBGCStatGroup)
		If IsStatGroupDisconnected = False Then
			query = "SELECT Ticket_Code,Ticket_MinUnit, Count(*)"
			query = query & " FROM GroupTicket as GT"
			' VBtoSQLEgal is appended directly after the column name, so it supplies the
			' comparison as well as the value.
			query = query & " WHERE GT.CompanyCode " & CompanyCode.VBtoSQLEgal
			query = query & " AND Group_Type " & GDataGDGlobal_definst.GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.ESkiCardGroup).VBtoSQLEgal
			' MakeLimit's text sits between the WHERE conditions and GROUP BY, so it narrows the
			' rows by GT.Group_Code before they are counted.
			query = query & MakeLimit(Stats, "GT.Group_Code")
			query = query & " GROUP BY CompanyCode,Ticket_Code,Ticket_MinUnit"
			' Keeps only ticket and minimum unit pairs that appear in two or more group rows. For
			' example, a ticket listed in groups A and B counts 2 and is returned.
			query = query & " HAVING Count(*)>1"
			
			IsStatGroupDisconnected = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(query, RS, NbRecord)
			' Any returned row means a ticket is shared between groups, so the stat groups are
			' not disconnected. A failed query leaves the result False.
			If IsStatGroupDisconnected Then
				IsStatGroupDisconnected = (NbRecord = 0)
				' Closed only after a successful query; after a failed one RS may still be
				' Nothing.
				Call RS.Close()
			End If
		End If
		
		If IsStatGroupDisconnected = False Then
			' Parts 0 and 1 of message 38 are joined with ". " and stored at info level. This also
			' happens when the query itself failed.
			Call GBasicGBGlobal_definst.GB.Error.InitWithString(MMessage.FindMessage(38, 0) & ". " & MMessage.FindMessage(38, 1), GBasic.GDeclaration.EErrorLevel.EErrorInfo, "GGlobal", String.Empty, String.Empty, "", 0, "")
		End If
		
	End Function
	
	''' <summary>
	''' Passes through to GDev and returns its list unchanged.
	''' </summary>
	Public Function MakeErrorItemList() As GItemList
		MakeErrorItemList = MyGdevice.GDev.MakeErrorItemList
	End Function
End Class


''' <summary>
''' Writes rows to the AnomaliesBook report table. Failures record the class and method in GB.Error.
''' </summary>
Public Class GMRAnomaliesBook
	Public Sub New()
		MyBase.New()
	End Sub
	
	Public Function DeleteAllGRAnomaliesBook(ByVal GCommit As Boolean) As Boolean
		Dim TextSQL As String
		DeleteAllGRAnomaliesBook = True
		TextSQL = "DELETE FROM AnomaliesBook"
		
		' The result is that of MDB.ExecuteQuery; the True set above is always overwritten.
		DeleteAllGRAnomaliesBook = MDB.ExecuteQuery(TextSQL)
		If DeleteAllGRAnomaliesBook = False Then
			' Only Class and Method are set; Info keeps whatever value it had before.
			GBasicGBGlobal_definst.GB.Error.Class = "GMRAnomaliesBook"
			GBasicGBGlobal_definst.GB.Error.Method = "DeleteAllGRAnomaliesBook"
		End If
	End Function
	
	
	''' <summary>
	''' Builds one INSERT with 24 columns. The column list and the VALUES list must keep the same
	''' order and count, or values land in the wrong columns.
	''' </summary>
	Public Function AddNewGRAnomaliesBook(ByVal RAnomaliesBook As GRAnomaliesBook, ByVal GCommit As Boolean) As Boolean
		Dim TextSQL As String
		
		AddNewGRAnomaliesBook = True
		TextSQL = "INSERT INTO AnomaliesBook (CompanyCode,CashDeskModelCode,CashDeskCode,UserCode,"
		TextSQL = TextSQL & "PositionNumber,TransactionCode,SOperation_InternalRef,TicketQuantity,"
		TextSQL = TextSQL & "TicketNumber,NumFirstTicket,RealNumberOfPrinted,ErrorInternalRef,ErrorDate,ErrorCode,ErrorLabel,"
		TextSQL = TextSQL & "Col1,Col2,Col3,Col4,Col5,Col6,PeriodStartDate,PeriodEndDate,PeriodLabel)"
		TextSQL = TextSQL & " VALUES (" & RAnomaliesBook.CompanyCode.VBtoSQL
		TextSQL = TextSQL & "," & RAnomaliesBook.CashDeskModelCode.VBtoSQL
		TextSQL = TextSQL & "," & RAnomaliesBook.CashDeskCode.VBtoSQL
		TextSQL = TextSQL & "," & RAnomaliesBook.UserCode.VBtoSQL
		' Numeric fields are appended as their plain string form. Fields of wrapper type go
		' through VBtoSQL, which formats them for SQL.
		TextSQL = TextSQL & "," & RAnomaliesBook.PositionNumber
		TextSQL = TextSQL & "," & RAnomaliesBook.TransactionCode
		TextSQL = TextSQL & "," & RAnomaliesBook.SOperation_InternalRef
		TextSQL = TextSQL & "," & RAnomaliesBook.TicketQuantity
		TextSQL = TextSQL & "," & RAnomaliesBook.TicketNumber
		TextSQL = TextSQL & "," & RAnomaliesBook.NumFirstTicket
		TextSQL = TextSQL & "," & RAnomaliesBook.RealNumberOfPrinted
		TextSQL = TextSQL & "," & RAnomaliesBook.ErrorInternalRef
		' Date-times are formatted for MDB.BaseType, the engine of the open connection.
		TextSQL = TextSQL & "," & RAnomaliesBook.ErrorDate.DateTimeVBtoSQL(MDB.BaseType)
		TextSQL = TextSQL & "," & RAnomaliesBook.ErrorCode
		TextSQL = TextSQL & "," & RAnomaliesBook.ErrorLabel.VBtoSQL
		TextSQL = TextSQL & "," & RAnomaliesBook.Col1.VBtoSQL
		TextSQL = TextSQL & "," & RAnomaliesBook.Col2.VBtoSQL
		TextSQL = TextSQL & "," & RAnomaliesBook.Col3.VBtoSQL
		TextSQL = TextSQL & "," & RAnomaliesBook.Col4.VBtoSQL
		TextSQL = TextSQL & "," & RAnomaliesBook.Col5.VBtoSQL
		TextSQL = TextSQL & "," & RAnomaliesBook.Col6.VBtoSQL
		TextSQL = TextSQL & "," & RAnomaliesBook.PeriodStartDate.DateTimeVBtoSQL(MDB.BaseType)
		TextSQL = TextSQL & "," & RAnomaliesBook.PeriodEndDate.DateTimeVBtoSQL(MDB.BaseType)
		TextSQL = TextSQL & "," & RAnomaliesBook.PeriodLabel.VBtoSQL
		TextSQL = TextSQL & ")"
		
		If AddNewGRAnomaliesBook Then AddNewGRAnomaliesBook = MDB.ExecuteQuery(TextSQL)
		If AddNewGRAnomaliesBook = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GRAnomaliesBook"
			GBasicGBGlobal_definst.GB.Error.Method = "AddNewGRAnomaliesBook"
			' ErrorCode is stored as text in Info to identify the row that failed.
			GBasicGBGlobal_definst.GB.Error.Info = CStr(RAnomaliesBook.ErrorCode)
		End If
		
	End Function
End Class

''' <summary>
''' Writes rows to the CancelBook table, following the same pattern as GMRAnomaliesBook.
''' </summary>
Public Class GMRCancelBook
	Public Sub New()
		MyBase.New()
	End Sub
	
	Public Function DeleteAllGRCancelBook(ByVal GCommit As Boolean) As Boolean
		Dim TextSQL As String
		DeleteAllGRCancelBook = True
		TextSQL = "DELETE FROM CancelBook"
		
		DeleteAllGRCancelBook = MDB.ExecuteQuery(TextSQL)
		If DeleteAllGRCancelBook = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GMRCancelBook"
			GBasicGBGlobal_definst.GB.Error.Method = "DeleteAllGRCancelBook"
		End If
	End Function
	''' <summary>
	''' The insert has 19 columns, and the VALUES lines follow the column order exactly.
	''' </summary>
	Public Function AddNewGRCancelBook(ByVal RCancelBook As GRCancelBook, ByVal GCommit As Boolean) As Boolean
		Dim TextSQL As String
		AddNewGRCancelBook = True
		TextSQL = "INSERT INTO CancelBook (CompanyCode,Ticket,Label,"
		TextSQL = TextSQL & "Quantity,Price,EuroPrice,Amount,EuroAmount,"
		' The next line opens with a comma, so this fragment must not end with one.
		TextSQL = TextSQL & "Col1,Col2,Col3,Col4,Col5,Col6,NumTicket,PriceGroup"
		TextSQL = TextSQL & ",PeriodStartDate,PeriodEndDate,PeriodLabel)"
		TextSQL = TextSQL & " VALUES (" & RCancelBook.CompanyCode.VBtoSQL
		TextSQL = TextSQL & "," & RCancelBook.Ticket.VBtoSQL
		TextSQL = TextSQL & "," & RCancelBook.Label.VBtoSQL
		TextSQL = TextSQL & "," & RCancelBook.Quantity
		TextSQL = TextSQL & "," & RCancelBook.Price.VBtoSQL
		TextSQL = TextSQL & "," & RCancelBook.EuroPrice.VBtoSQL
		TextSQL = TextSQL & "," & RCancelBook.Amount.VBtoSQL
		TextSQL = TextSQL & "," & RCancelBook.euroAmount.VBtoSQL
		TextSQL = TextSQL & "," & RCancelBook.Col1.VBtoSQL
		TextSQL = TextSQL & "," & RCancelBook.Col2.VBtoSQL
		TextSQL = TextSQL & "," & RCancelBook.Col3.VBtoSQL
		TextSQL = TextSQL & "," & RCancelBook.Col4.VBtoSQL
		TextSQL = TextSQL & "," & RCancelBook.Col5.VBtoSQL
		TextSQL = TextSQL & "," & RCancelBook.Col6.VBtoSQL
		TextSQL = TextSQL & "," & RCancelBook.NumTicket
		TextSQL = TextSQL & "," & RCancelBook.PriceGroup.VBtoSQL
		TextSQL = TextSQL & "," & RCancelBook.PeriodStartDate.DateTimeVBtoSQL(MDB.BaseType)
		TextSQL = TextSQL & "," & RCancelBook.PeriodEndDate.DateTimeVBtoSQL(MDB.BaseType)
		TextSQL = TextSQL & "," & RCancelBook.PeriodLabel.VBtoSQL
		TextSQL = TextSQL & ")"
		
		If AddNewGRCancelBook Then AddNewGRCancelBook = MDB.ExecuteQuery(TextSQL)
		If AddNewGRCancelBook = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GRCancelBook"
			GBasicGBGlobal_definst.GB.Error.Method = "AddNewGRCancelBook"
			' The ticket code goes into Info to identify the row that failed.
			GBasicGBGlobal_definst.GB.Error.Info = RCancelBook.Ticket.Value
		End If
	End Function
End Class
''' <summary>
''' Writes rows to the CardBook table, which unlike the other books has no period columns.
''' </summary>
Public Class GMRCardBook
	Public Sub New()
		MyBase.New()
	End Sub
	
	Public Function DeleteAllGRCardBook(ByVal GCommit As Boolean) As Boolean
		Dim TextSQL As String
		DeleteAllGRCardBook = True
		
		TextSQL = "Delete From CardBook"
		
		DeleteAllGRCardBook = MDB.ExecuteQuery(TextSQL)
		If DeleteAllGRCardBook = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GMRCardBook"
			GBasicGBGlobal_definst.GB.Error.Method = "DeleteAllGRCardBook"
		End If
	End Function
	
	''' <summary>
	''' The insert has 19 columns, including the discount fields and the card number.
	''' </summary>
	Public Function AddNewGRCardBook(ByVal RCardBook As GRCardBook, ByVal GCommit As Boolean) As Boolean
		Dim TextSQL As String
		
		AddNewGRCardBook = True
		
		TextSQL = "Insert into CardBook (CompanyCode,CompanyName,Ticket,PriceGroupCode,Label,"
		TextSQL = TextSQL & "Quantity,Price,EuroPrice,Amount,EuroAmount,DiscountPrice,DiscountAmount,CardNumber,"
		TextSQL = TextSQL & "Col1,Col2,Col3,Col4,Col5,Col6)"
		TextSQL = TextSQL & " Values (" & RCardBook.CompanyCode.VBtoSQL
		TextSQL = TextSQL & "," & RCardBook.CompanyName.VBtoSQL
		TextSQL = TextSQL & "," & RCardBook.Ticket.VBtoSQL
		TextSQL = TextSQL & "," & RCardBook.PriceGroupCode.VBtoSQL
		TextSQL = TextSQL & "," & RCardBook.Label.VBtoSQL
		TextSQL = TextSQL & "," & RCardBook.Quantity
		TextSQL = TextSQL & "," & RCardBook.Price.VBtoSQL
		TextSQL = TextSQL & "," & RCardBook.EuroPrice.VBtoSQL
		TextSQL = TextSQL & "," & RCardBook.Amount.VBtoSQL
		TextSQL = TextSQL & "," & RCardBook.EuroAmount.VBtoSQL
		TextSQL = TextSQL & "," & RCardBook.DiscountPrice.VBtoSQL
		TextSQL = TextSQL & "," & RCardBook.DiscountAmount.VBtoSQL
		TextSQL = TextSQL & "," & RCardBook.CardNumber.VBtoSQL
		TextSQL = TextSQL & "," & RCardBook.Col1.VBtoSQL
		TextSQL = TextSQL & "," & RCardBook.Col2.VBtoSQL
		TextSQL = TextSQL & "," & RCardBook.Col3.VBtoSQL
		TextSQL = TextSQL & "," & RCardBook.Col4.VBtoSQL
		TextSQL = TextSQL & "," & RCardBook.Col5.VBtoSQL
		TextSQL = TextSQL & "," & RCardBook.Col6.VBtoSQL
		TextSQL = TextSQL & ")"
		
		If AddNewGRCardBook Then AddNewGRCardBook = MDB.ExecuteQuery(TextSQL)
		If AddNewGRCardBook = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GRCardBook"
			GBasicGBGlobal_definst.GB.Error.Method = "AddNewGRCardBook"
			GBasicGBGlobal_definst.GB.Error.Info = RCardBook.Ticket.Value
		End If
	End Function
End Class
''' <summary>
''' Writes rows to the RCashState table and also reads them back. The insert and the select use the
''' same nine columns.
''' </summary>
Public Class GMRCashState
	Public Sub New()
		MyBase.New()
	End Sub
	
	Public Function DeleteAllGRCashState(ByVal GCommit As Boolean) As Boolean
		DeleteAllGRCashState = True
		Dim TextSQL As String = "Delete From RCashState"
		DeleteAllGRCashState = MDB.ExecuteQuery(TextSQL)
		If DeleteAllGRCashState = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GMRCashState"
			GBasicGBGlobal_definst.GB.Error.Method = "DeleteAllGRCashState"
		End If
	End Function
	
	Public Function AddNewGRCashState(ByVal RCashState As GRCashState, ByVal GCommit As Boolean) As Boolean
		AddNewGRCashState = True
		' The Format column is filled from Format_Renamed.
		Dim TextSQL As String = "INSERT INTO RCashState (PaymentTypeCode,Label,NbOperation,"
		TextSQL = TextSQL & "Amount,Difference,CurrencyAmount,Format,CodeAlpha,OrderPaymentType)"
		TextSQL = TextSQL & " VALUES (" & RCashState.PaymentTypeCode.VBtoSQL
		TextSQL = TextSQL & "," & RCashState.Label.VBtoSQL
		TextSQL = TextSQL & "," & RCashState.NbOperation
		TextSQL = TextSQL & "," & RCashState.Amount.VBtoSQL
		TextSQL = TextSQL & "," & RCashState.Difference.VBtoSQL
		TextSQL = TextSQL & "," & RCashState.currencyAmount.VBtoSQL
		TextSQL = TextSQL & "," & RCashState.Format_Renamed.VBtoSQL
		TextSQL = TextSQL & "," & RCashState.CodeAlpha.VBtoSQL
		TextSQL = TextSQL & "," & RCashState.OrderPaymentType.VBtoSQL
		TextSQL = TextSQL & ")"
		
		If AddNewGRCashState Then AddNewGRCashState = MDB.ExecuteQuery(TextSQL)
		If AddNewGRCashState = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GRCashState"
			GBasicGBGlobal_definst.GB.Error.Method = "AddNewGRCashState"
			GBasicGBGlobal_definst.GB.Error.Info = RCashState.PaymentTypeCode.Value
		End If
	End Function

	''' <summary>
	''' Appends one GRCashState per row, ordered by OrderPaymentType, to the caller's list, which
	''' must already exist. Existing entries are kept. It returns the query's success, so an empty
	''' table gives True and adds nothing.
	''' </summary>
	Public Function GetReportCashStates(ByRef RCashStates As List(Of GRCashState)) As Boolean
		Dim nbRecord As Integer
		Dim reportResult As DAO.Recordset = Nothing
		Dim RCashState As New GRCashState
		Try
			Dim TextSQL As String
			TextSQL = "SELECT PaymentTypeCode,Label,NbOperation,Amount,Difference,"
			TextSQL = TextSQL & "CurrencyAmount,Format,CodeAlpha,OrderPaymentType"
			TextSQL = TextSQL & " FROM RCashState"
			TextSQL = TextSQL & " ORDER BY OrderPaymentType"
			Dim bResult As Boolean = MDB.ExecuteQueryWithResult(TextSQL, reportResult, nbRecord)
			' Rows are read only when the query succeeded and reported at least one record.
			If bResult And nbRecord > 0 Then
				Do While Not reportResult.EOF
					InitReport(reportResult, RCashState)
					RCashStates.Add(RCashState)
					' A fresh object for each row is needed because the list stores references;
					' reusing one object would leave every entry holding the last row's values.
					RCashState = Nothing
					RCashState = New GRCashState
					reportResult.MoveNext()
				Loop
			End If
			Return bResult
		Finally
			' The Finally block closes the recordset on a normal return and also when InitReport
			' throws.
			If reportResult Is Nothing = False Then reportResult.Close()
		End Try
	End Function
	Private Sub InitReport(ByVal reportResult As DAO.Recordset, ByRef RCashState As GRCashState)
		RCashState.PaymentTypeCode.SQLToVB(reportResult.Fields("PaymentTypeCode").Value)
		RCashState.Label.SQLToVB(reportResult.Fields("Label").Value)
		' NbOperation is a plain Integer converted with CInt, while the other fields use SQLToVB.
		' A Null in that column makes CInt throw, and the Finally above still closes the
		' recordset.
		RCashState.NbOperation = CInt(reportResult.Fields("NbOperation").Value)
		RCashState.Amount.SQLToVB(reportResult.Fields("Amount").Value)
		RCashState.Difference.SQLToVB(reportResult.Fields("Difference").Value)
		RCashState.currencyAmount.SQLToVB(reportResult.Fields("CurrencyAmount").Value)
		RCashState.Format_Renamed.SQLToVB(reportResult.Fields("Format").Value)
		RCashState.CodeAlpha.SQLToVB(reportResult.Fields("CodeAlpha").Value)
		RCashState.OrderPaymentType.SQLToVB(reportResult.Fields("OrderPaymentType").Value)
	End Sub
End Class

''' <summary>
''' Writes rows to the CheckTicketNumber table, following the same delete and insert pattern as the
''' other writers.
''' </summary>
Public Class GMRCheckTicketNumber
	
	Public Sub New()
		MyBase.New()
	End Sub
	
	
	Public Function DeleteAllGRCheckTicketNumber(ByVal GCommit As Boolean) As Boolean
		Dim TextSQL As String
		DeleteAllGRCheckTicketNumber = True
		
		TextSQL = "DELETE FROM CheckTicketNumber"
		
		DeleteAllGRCheckTicketNumber = MDB.ExecuteQuery(TextSQL)
		If DeleteAllGRCheckTicketNumber = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GMRCheckTicketNumber"
			GBasicGBGlobal_definst.GB.Error.Method = "DeleteAllGRCheckTicketNumber"
		End If
	End Function
	
	''' <summary>
	''' The insert has 11 columns in the order of the column list.
	''' </summary>
	Public Function AddNewGRCheckTicketNumber(ByVal RCheckTicketNumber As GRCheckTicketNumber, ByVal GCommit As Boolean) As Boolean
		Dim TextSQL As String
		AddNewGRCheckTicketNumber = True
		TextSQL = "INSERT INTO CheckTicketNumber ("
		TextSQL = TextSQL & "Usercode, CashDeskModelCode, cashdeskcode, PositionNumber, "
		TextSQL = TextSQL & "AccountingDate, NumFirstTicket, NumLastTicket, StartDate, "
		TextSQL = TextSQL & "CheckNumber,Col1, col2 )"
		TextSQL = TextSQL & "VALUES (" & RCheckTicketNumber.UserCode.VBtoSQL
		TextSQL = TextSQL & "," & RCheckTicketNumber.CashDeskModelCode.VBtoSQL
		TextSQL = TextSQL & "," & RCheckTicketNumber.CashDeskCode.VBtoSQL
		TextSQL = TextSQL & "," & RCheckTicketNumber.PositionNumber
		' Uses DateVBtoSQL with the Access driver fixed here, where the other writers use
		' DateTimeVBtoSQL with MDB.BaseType.
		TextSQL = TextSQL & "," & RCheckTicketNumber.AccountingDate.DateVBtoSQL(GBasic.GDeclaration.EDBDriverType.EDBDriverACCESS)
		TextSQL = TextSQL & "," & RCheckTicketNumber.NumFirstTicket
		TextSQL = TextSQL & "," & RCheckTicketNumber.NumLastTicket
		TextSQL = TextSQL & "," & RCheckTicketNumber.StartDate.DateVBtoSQL(GBasic.GDeclaration.EDBDriverType.EDBDriverACCESS)
		TextSQL = TextSQL & "," & RCheckTicketNumber.CheckNumber.VBtoSQL
		TextSQL = TextSQL & "," & RCheckTicketNumber.Col1.VBtoSQL
		TextSQL = TextSQL & "," & RCheckTicketNumber.Col2.VBtoSQL
		TextSQL = TextSQL & ")"
		
		If AddNewGRCheckTicketNumber Then AddNewGRCheckTicketNumber = MDB.ExecuteQuery(TextSQL)
		If AddNewGRCheckTicketNumber = False Then
			GBasicGBGlobal_definst.GB.Error.Class = "GRCheckTicketNumber"
			GBasicGBGlobal_definst.GB.Error.Method = "AddNewGRCheckTicketNumber"
			' Info is set to an empty string, so no value from an earlier failure remains.
			GBasicGBGlobal_definst.GB.Error.Info = ""
		End If
	End Function
End Class
