' Represents one print or encoding job, exchanged between processes as an XML file in a printer's
' PRINT\WAIT or PRINT\INPROCESS folder. Load and Save convert through GSerializeRequest and retry
' while another process holds the file. GetFileName builds each path from the local printer's
' connection plus a name made of cash desk, request code and distant printer. The Status,
' StatusText and LogMessage setters append timestamped lines to TraceData when TraceRequest is
' set. Iteration over fields, backgrounds, rentals and recycled keycards, and waiting on
' processing, are handed to GGlobal.MRequest.
Imports GKDLibCS.Coding.Rental
Imports SkiData.FiscalDeviceInterface
Imports System.Xml.Serialization
Imports System.Reflection
Imports System.Globalization
Imports GBasic

Public Class GRequest
    Public CompanyCode As New GBString                               ' code of company
    Public Code As New GBString                                      ' Unique Key for operator
    Public CashDeskCode As New GBString                              ' cash desk code
    Public CashDeskModelCode As New GBString                         ' Cash desk model
    Public UserCode As New GBString                                  ' User Code
    Public PrintingFormatCode As New GBString                        ' ticket format to print
    Public LocalPrinterCode As Short                                 ' local printer for print data
    Public DistantPrinterCode As Short                               ' distant printer where data printed
    Public Quantity As Short                                         ' quantity printing
    Public NumberOfPrinted As Short                                  ' Number of printed
    Public PaperSource As GDeclaration.EPaperSource
    Public Support As GCodeAndCompany                                '=GBPaper, GBTextile, GBFutoTextile amf...
    Public IsSpecimen As Boolean                                     ' Specimen Flag
    Public StartValidityDate As New GBDate                           ' valid from (only for day)
    Public StopValidityDate As New GBDate                            ' valid to (only for day)
    Public BatchNumOrder As Integer                                  ' Index of the batch (start from 1)
    Public BatchQuantity As Integer                                  ' Number of req "BatchQuantity" in the batch
    ''' <summary>
    ''' Each of Status, StatusText and LogMessage stores into its backing field and then records the
    ''' change through AddTraceData, so a trace line appears only while TraceRequest is True. The
    ''' getters return the backing field unchanged.
    ''' </summary>
    Public Property Status As GDeclaration.ERequestStatus            ' define in ePrinterStat, status of processing account as string
        Set(value As GDeclaration.ERequestStatus)
            _Status = value
            ' The trace line carries both the enum name and its integer value.
            AddTraceData("Set Status: " & value.ToString() & " (" & CStr(CInt(value)) & ")")
        End Set
        Get
            Return _Status
        End Get
    End Property
    Public Property StatusText As String                             ' StatusText as string
        Set(value As String)
            _StatusText = value
            AddTraceData("Set StatusText: " & value)
        End Set
        Get
            Return _StatusText
        End Get
    End Property
    Public Property LogMessage As String                             ' Log message when printing etc.
        Set(value As String)
            _LogMessage = value
            AddTraceData("Set LogMessage: " & value)
        End Set
        Get
            Return _LogMessage
        End Get
    End Property
    Public SerialNumber As New GBString                              ' Serial number for encode (only one value)
    Public ContractCustomerCode As New GBString
    Public PriceGroupCode As New GBString
    Public ClientCode As New GBString
    Public IsDeposit As Boolean
    Public SerialNumberToCheck As New GBString
    Public PrintingFormatXDim As Short
    Public PrintingFormatYDim As Short
    Public RequestType As GDeclaration.ERequestType
    Public TicketCode As New GBString
    Public MoneticData As String
    Public MoneticFunction As GDeclaration.ERTRequestMoneticType
    Public MoneticCompId As Short
    Public MoneticSerialNumber As String
    Public MoneticWithEject As Boolean
    Public PersoClient As GPersoClient
    Public MainTicketCode As New GBString
    Public TraceRequest As Boolean
    ''' <summary>
    ''' TraceData is filled only by AddTraceData, which recreates the list if it has become Nothing.
    ''' </summary>
    Friend TraceData As New List(Of String)
    ''' <summary>
    ''' True when this request's position equals the batch size, for example BatchNumOrder 3 with
    ''' BatchQuantity 3. A new request starts at 1 of 1 and so is already the end of its batch.
    ''' </summary>
    Public ReadOnly Property EndBatch As Boolean
        Get
            Return (BatchNumOrder = BatchQuantity)
        End Get
    End Property
    Public RTicketsCodes As GCollectionGRTicketCode                  ' for sale and service coupon
    Public RFields As GCollectionGRField                             ' supplement item for printing
    Public RBackGrounds As GCollectionGRBackground                   ' request background for printing
    Public RMoreInfos As List(Of GRMoreInfo)                         ' request more information
    Public RRentals As GCollectionGRRental                           ' Rentals
    Public RRecycledKeycards As GCollectionString                    ' Recycled KeyCard List of serial number of RKC
    Public PermissionsRawData As Byte()                              ' OnityGuestCard Generation Test
    Public RFDataCarrier As GKDLibCS.RFDataCarrier
    Public BarcodeData As String
    Public PermissionRental As GPermissionRental
    ''' <summary>
    ''' Backing fields of Status and StatusText: Status starts at ERSNone and StatusText at an empty
    ''' string.
    ''' </summary>
    Friend _Status As GDeclaration.ERequestStatus = GDeclaration.ERequestStatus.ERSNone
    Friend _StatusText As String = ""
    Public _LogMessage As String
    Public Sub AddTraceData(ByVal msg As String)
        ' Without TraceRequest, messages are dropped, so turning tracing on later does not recover
        ' earlier changes.
        If TraceRequest = False Then
            Return
        End If
        If (TraceData Is Nothing) Then
            TraceData = New List(Of String)
        End If
        ' Each line is prefixed with a culture-independent millisecond timestamp and the entry
        ' assembly's name. This lets lines written by different processes handling the same
        ' request be told apart.
        TraceData.Add(Date.Now.ToString("yyyy'-'MM'-'dd HH':'mm':'ss'.'fff", CultureInfo.InvariantCulture) & " [" & Reflection.Assembly.GetEntryAssembly().GetName().Name & "] " & msg)
    End Sub
    '/  NOM FUNCTION       : Load
    '/  ROLE               : Load request from file
    '/  ENTREE             : path: request file
    '/  DATE CREATION      : 03/01/2018
    '/  DATE MODIFICATION  : 03-01-2018
    Friend Function Load(ByVal path As String) As Boolean
        ' Reads the file with FileShare.None, so it waits until no other process holds it. It
        ' retries every 30 ms until the read succeeds, with no limit, unless the file is missing.
        Dim fileContent As Byte() = Nothing
        Dim success As Boolean
        Do
            success = True
            Try
                Dim file = New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None)
                ' The whole file is read into one buffer sized from its length before the stream
                ' is closed, so parsing works on a snapshot and not on the live file.
                ReDim fileContent(CInt(file.Length - 1))
                file.Read(fileContent, 0, CInt(file.Length))
                file.Close()
            Catch ex As IO.FileNotFoundException
                GGlobal.TracePrint(GBasicCS.TraceLevel.tlError, "Request load error: " & path & " " & ex.Message)
                Return False
            Catch ex As Exception
                Threading.Thread.Sleep(30)
                success = False
            End Try
        Loop Until success = True

        ' The XML maps onto GSerializeRequest, not onto GRequest, and ConvertToGRequest then
        ' copies the result into this instance. A failed parse therefore returns False before
        ' anything in this object is changed.
        Dim sReq As GSerializeRequest
        Try
            Dim memo As IO.Stream = New IO.MemoryStream(fileContent)
            Dim s As New XmlSerializer(GetType(GSerializeRequest))
            sReq = CType(s.Deserialize(memo), GSerializeRequest)
            memo.Close()
        Catch ex As Exception
            GGlobal.TracePrint(GBasicCS.TraceLevel.tlError, "Request load error: " & path & " " & ex.Message)
            Return False
        End Try
        sReq.ConvertToGRequest(Me)
        Return True
    End Function
    '/  NOM FUNCTION       : Save
    '/  ROLE               : Save request to file
    '/  ENTREE             : Path to file
    '/  DATE CREATION      : 03/01/2018
    '/  DATE MODIFICATION  : 03/01-2018
    '/--------------------------------------------------------------------------------------\ 
    Public Function Save(ByVal Path As String) As Boolean
        ' An empty path is what GetFileName returns when the local printer is unknown, so that
        ' case ends here with False and a trace.
        If (String.IsNullOrEmpty(Path)) Then
            GGDevice.TraceWithRequest(GBasicCS.TraceLevel.tlError, "Cannot save request because path is empty", Me)
            Return False
        End If
        AddTraceData("Save: " & Path)

        Dim ser As New GSerializeRequest(Me)
        ' Serialize to memory, then write to disk by FileStream instance.
        Dim s As New XmlSerializer(GetType(GSerializeRequest))
        Dim retryCount As Integer
        Using memo As IO.Stream = New IO.MemoryStream()
            ' The request is serialized into memory once, before any file is opened, so every
            ' retry below writes the same bytes and the file is held only for the write itself.
            s.Serialize(memo, ser)
            While (1 = 1)
                Dim file As IO.FileStream = Nothing
                Try
                    file = New IO.FileStream(Path, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.None)
                    file.Write(CType(memo, IO.MemoryStream).ToArray(), 0, CType(memo, IO.MemoryStream).ToArray().Length)
                    Exit While
                Catch ex As IO.DirectoryNotFoundException                    ' folder does not exist
                    GGDevice.TraceWithRequest(GBasicCS.TraceLevel.tlError, "Cannot save request because directory does not exist:" & ex.ToString(), Me)
                    Return False
                Catch ex As IO.IOException When (ex.HResult And &HFFFF) = 32 OrElse (ex.HResult And &HFFFF) = 33 ' prevent sharing violation
                    Threading.Thread.Sleep(10)
                Catch ex As Exception
                    ' Any other error counts toward a limit of 5 attempts: the fifth failure
                    ' returns False, and earlier ones loop again at once without a pause.
                    retryCount += 1
                    GGDevice.TraceWithRequest(GBasicCS.TraceLevel.tlError, "Cannot save request " & retryCount & "/" & 5 & " :" & ex.ToString(), Me)
                    If (retryCount >= 5) Then
                        Return False
                    End If
                Finally
                    ' Closing in Finally releases the handle on success, on the retry paths and on
                    ' the early returns alike.
                    If (file IsNot Nothing) Then
                        file.Close()
                    End If
                End Try
            End While
            Return True
        End Using
    End Function

    '/  NOM FUNCTION       : AddNew
    Public Function AddNew() As Boolean
        ' Writes the request into the printer's WAIT folder, then clears all item collections
        ' whether or not the save succeeded, so the same object can be filled again for the next
        ' request.
        Dim success = Save(GetFileName("PRINT\WAIT"))
        ResetCollections()
        Return success
    End Function

    Public Function FindMoreInfo(ByVal CompanyCode As String, ByVal Code As String) As GRMoreInfo
        ' Matches on both company code and code and returns the first hit, or Nothing when no
        ' entry matches.
        For Each moreInfo In RMoreInfos
            If moreInfo.CompanyCode = CompanyCode And
                    moreInfo.Code = Code Then
                Return moreInfo
            End If
        Next
        Return Nothing
    End Function

    Public Function BuildFileName() As String
        ' The name is the cash desk code, an underscore, the trimmed request code, a dot, then the
        ' distant printer code. For example, cash desk "C1", code "3-12-7" and distant printer 2
        ' give "C1_3-12-7.2". The cash desk code is used without trimming.
        BuildFileName = CashDeskCode.Value & "_" & Trim(Code.Value) & "." & Trim(DistantPrinterCode.ToString())
    End Function
    '/  NOM FUNCTION       : DeleteInProcess
    '/  ROLE               : Delete request
    '/  DATE CREATION      : 05/01/2018
    '/  DATE MODIFICATION  : 05/01/2018
    Public Function DeleteInProcess() As Boolean

        Dim PathFileSource As String = GetFileName("PRINT\INPROCESS")
        ' Only a request that finished with ERSSuccess or ERSSDCodeOK has its INPROCESS file
        ' removed. For any other status the file is left in place and True is still returned.
        If (Status = GDeclaration.ERequestStatus.ERSSuccess Or Status = GDeclaration.ERequestStatus.ERSSDCodeOK) Then
            Try
                If TraceRequest Then
                    ' With tracing on, the file is kept as a log in the local PRINT\OUT folder,
                    ' named with a to-the-second timestamp plus BuildFileName. Any existing file
                    ' of that name is deleted first because File.Move does not overwrite.
                    Dim fileName = UpgradeSupport.GBasicGBGlobal_definst.GB.GLocalPath & "\PRINT\OUT\" & Date.Now.ToString("yyyy-MM-dd--HH-mm-ss") & " " & BuildFileName() & ".log"
                    If (IO.File.Exists(fileName)) Then
                        IO.File.Delete(fileName)
                    End If
                    IO.File.Move(PathFileSource, fileName)
                Else
                    System.IO.File.Delete(PathFileSource)
                End If
            Catch ex As Exception
                ' Any failure in the delete or move is reported only as False.
                Return False
            End Try
        End If
        Return True
    End Function


    '/  NOM FUNCTION       : DeleteWait
    '/  ROLE               : Delete request
    '/  DATE CREATION      : 05/01/2018
    '/  DATE MODIFICATION  : 05/01/2018
    '/--------------------------------------------------------------------------------------\ 
    Public Function DeleteWait() As Boolean
        Dim Resultat As New GBasic.GBasicFile
        ' Targets the same WAIT path that AddNew writes and IsStillWaiting checks.
        Resultat.Path = GetFileName("PRINT\WAIT")
        Return Resultat.Delete
    End Function


    '/  NOM FUNCTION       : FindFirstBackground
    '/  ROLE               : Find first background
    '/  DATE CREATION      : 05/01/2018
    '/  DATE MODIFICATION  : 05/01/2018
    Public Function FindFirstBackground(ByRef RBackground As GRBackground) As Boolean
        ' Each Find method passes this request to GGlobal.MRequest, which fills the ByRef argument
        ' and supplies the Boolean result. This class holds no iteration state of its own.
        FindFirstBackground = GGlobal.MRequest.FindFirstBackground(Me, RBackground)
    End Function


    '/  NOM FUNCTION       : FindFirstField
    '/  ROLE               : Find first field request
    '/  DATE CREATION      : 05/01/2018
    '/  DATE MODIFICATION  : 05/01/2018
    '/--------------------------------------------------------------------------------------\ 
    Public Function FindFirstField(ByRef RField As GRField) As Boolean
        FindFirstField = GGlobal.MRequest.FindFirstField(Me, RField)
    End Function

    Public Function FindFirstRental(ByRef RRental As GRRental) As Boolean
        FindFirstRental = GGlobal.MRequest.FindFirstRental(Me, RRental)
    End Function

    Public Function FindFirstRecycledKeycard(ByRef RKC As GBString) As Boolean
        FindFirstRecycledKeycard = GGlobal.MRequest.FindFirstRecycledKeycard(Me, RKC)
    End Function

    '/  NOM FUNCTION       : FindNextBackground
    '/  ROLE               : Find next background
    '/  DATE CREATION      : 05/01/2018
    '/  DATE MODIFICATION  : 05/01/2018
    '/--------------------------------------------------------------------------------------\ 
    Public Function FindNextBackground(ByRef RBackground As GRBackground) As Boolean
        FindNextBackground = GGlobal.MRequest.FindNextBackground(Me, RBackground)
    End Function


    '/  NOM FUNCTION       : FindNextField
    '/  ROLE               : Find next field
    '/  DATE CREATION      : 05/01/2018
    '/  DATE MODIFICATION  : 05/01/2018
    '/--------------------------------------------------------------------------------------\ 
    Public Function FindNextField(ByRef RField As GRField) As Boolean
        FindNextField = GGlobal.MRequest.FindNextField(Me, RField)
    End Function

    Public Function FindNextRental(ByRef RRental As GRRental) As Boolean
        FindNextRental = GGlobal.MRequest.FindNextRental(Me, RRental)
    End Function

    Public Function FindNextRecycledKeyCard(ByRef RKC As GBString) As Boolean
        FindNextRecycledKeyCard = GGlobal.MRequest.FindNextRecycledKeyCard(Me, RKC)
    End Function

    Public Function WaitingStatus(ByVal SupportLabel As String,
                                  ByVal SupportPrinterName As String,
                                  ByVal SupportLocalPrinterCode As Short) As Boolean
        ' Status waiting is also delegated to GGlobal.MRequest, together with the support label,
        ' printer name and local printer code.
        WaitingStatus = GGlobal.MRequest.WaitingStatus(Me, SupportLabel, SupportPrinterName, SupportLocalPrinterCode)
    End Function

    Public ReadOnly Property WaitForTskPrinting As Boolean
        Get
            ' True only for the six statuses in the first case. The second case and Case Else both
            ' give False, so any status outside the first list counts as not waiting.
            Select Case Status
                Case GDeclaration.ERequestStatus.ERSNone,
                     GDeclaration.ERequestStatus.ERSWait,
                     GDeclaration.ERequestStatus.ERSContinuous,
                     GDeclaration.ERequestStatus.ERSUsed,
                     GDeclaration.ERequestStatus.ERSSaleCancel,
                     GDeclaration.ERequestStatus.ERSSaleRetry
                    Return True
                Case GDeclaration.ERequestStatus.ERSStuffingPaper,
                     GDeclaration.ERequestStatus.ERSSuccess,
                     GDeclaration.ERequestStatus.ERSReceiveError,
                     GDeclaration.ERequestStatus.ERSLowPaper,
                     GDeclaration.ERequestStatus.ERSTechDefault,
                     GDeclaration.ERequestStatus.ERSFieldOut,
                     GDeclaration.ERequestStatus.ERSHeadUp,
                     GDeclaration.ERequestStatus.ERSLowRibbon,
                     GDeclaration.ERequestStatus.ERSSetupLost,
                     GDeclaration.ERequestStatus.ERSPrinterNotFound,
                     GDeclaration.ERequestStatus.ERSCanceled
                    Return False
                Case Else
                    Return False
            End Select
        End Get
    End Property
    Public Function GetFileName(ByVal directory As String) As String
        ' Paths come from the connection of the printer found by LocalPrinterCode. For example,
        ' connection C:\Spool with directory PRINT\WAIT gives C:\Spool\PRINT\WAIT\C1_3-12-7.2. An
        ' unknown printer yields an empty string.
        Dim printer = GPrinter.GetPrinter(LocalPrinterCode)
        If printer Is Nothing Then
            Return String.Empty
        End If
        GetFileName = printer.Connection & "\" & directory & "\" & BuildFileName()
    End Function
    Public Shared Function GetStatus(ByVal StatCode As GDeclaration.ERequestStatus) As String
        ' Negative status codes are treated as ERSPrinterNotFound before the text is fetched
        ' through GGlobal.MMessage.FindMessage, with 0 and the code converted to Short.
        If StatCode < 0 Then
            StatCode = GDeclaration.ERequestStatus.ERSPrinterNotFound
        End If
        GetStatus = GGlobal.MMessage.FindMessage(0, CShort(StatCode))
    End Function
    Public Function GetStatus() As String
        Return GetStatus(Me.Status)
    End Function
    Public Function GetPoolNumber() As Integer
        ' The pool number is the DomainNumber of the ticket code at index 1. With no collection or
        ' an empty one, the function ends without Return and so yields 0, the Integer default.
        If Not RTicketsCodes Is Nothing AndAlso RTicketsCodes.Count > 0 Then
            Return RTicketsCodes(1).DomainNumber
        End If
    End Function
    ' Get Control number from request code (Compound_size-tickets_number-ticket_index)
    Public Function GetControlNumber() As Integer
        Try
            ' The control number is the text after the second dash: "3-12-7" gives "12-7" after
            ' the first dash, then "7", returned as 7. A duplicate code returns 0 without parsing,
            ' and any conversion error is caught and also yields 0.
            If Not IsDuplicate() Then
                Dim p As Integer = InStr(1, Me.Code.Value, "-")
                Dim ctrlNumText As String = Mid(Me.Code.Value, p + 1)

                p = InStr(1, ctrlNumText, "-")
                ctrlNumText = Mid(ctrlNumText, p + 1)
                p = InStr(1, ctrlNumText, "-")

                Return CType(ctrlNumText, Integer)
            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ' Get ticket number from request code (Compound_size-tickets_number-ticket_index)
    Public Function GetTicketNumber() As Integer
        Dim ticketNum As Integer
        ' The ticket number is the text between the first and second dash: "3-12-7" gives "12-7",
        ' then the part before its dash, 12. Duplicates yield 0. Errors from Mid or the conversion
        ' are not caught here and reach the caller.
        If Not IsDuplicate() Then
            Dim p As Integer = InStr(1, Me.Code.Value, "-")
            Dim ctrlNumText As String = Mid(Me.Code.Value, p + 1)

            p = InStr(1, ctrlNumText, "-")
            ctrlNumText = Mid(ctrlNumText, 1, p - 1)

            ticketNum = CType(ctrlNumText, Integer)
        End If
        Return ticketNum
    End Function

    ' Check if request represents duplicate
    Public Function IsDuplicate() As Boolean
        ' A duplicate is recognized only by the code ending in "-D", for example "3-12-D"; both
        ' number getters then skip parsing.
        Return Right(Me.Code.Value, 2) = "-D"
    End Function

    ' Check if request printing on paper
    Public Function IsPaper() As Boolean
        Return PrinterSource.IsPrinterSourcePaper(PaperSource)
    End Function

    ' Check if request printing on keycard
    Public Function IsKeyCard() As Boolean
        Return PrinterSource.IsPrinterSourceContactless(PaperSource)
    End Function

    ' Check if request printing on keycard using Onity external encoding station
    Public Function IsKeycardExternal() As Boolean
        ' Only the EPSOnitContactLess source counts as external encoding.
        Select Case PaperSource
            Case GDeclaration.EPaperSource.EPSOnitContactLess
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Same test as IsKeycardExternal, returned as 1 or 0 for callers that need a number.
    ''' </summary>
    Public Function IsKeycardExternalAsInteger() As Integer
        If IsKeycardExternal() Then
            Return 1
        End If
        Return 0
    End Function
    Public Function IsDisc() As Boolean
        If Me.PaperSource = GDeclaration.EPaperSource.EPSDisk Then
            IsDisc = True
        Else
            IsDisc = False
        End If
    End Function
    Public Function IsStillWaiting() As Boolean
        ' The request counts as waiting while its file still exists in the WAIT folder, the file
        ' that AddNew writes.
        Return System.IO.File.Exists(GetFileName("PRINT\WAIT"))
    End Function
    Public ReadOnly Property NumberOfField() As Short
        Get
            ' Counts are read from the current collections, which the constructor creates through
            ' ResetCollections, and are converted to Short.
            Return CType(RFields.Count, Short)
        End Get
    End Property
    Public ReadOnly Property NumberOfBackground() As Short
        Get
            Return CType(RBackGrounds.Count, Short)
        End Get
    End Property
    Public ReadOnly Property NumberOfMoreInfo() As Short
        Get
            Return CType(RMoreInfos.Count, Short)
        End Get
    End Property
    Public ReadOnly Property NumberOfRental() As Short
        Get
            Return CType(RRentals.Count, Short)
        End Get
    End Property
    Public ReadOnly Property NumberOfRecycledKeycard() As Short
        Get
            Return CType(RRecycledKeycards.Count, Short)
        End Get
    End Property
    Public ReadOnly Property NumberOfTicketsCodes() As Short
        Get
            Return CType(RTicketsCodes.Count, Short)
        End Get
    End Property
    '/  NOM FUNCTION       : UpdateInProcess
    '/  ROLE               : Update File in process
    '/  DATE CREATION      : 03/01/2018
    '/  DATE Modification  : 03/01/2018
    '/--------------------------------------------------------------------------------------\ 
    Public Function UpdateInProcess() As Boolean
        Dim path = GetFileName("PRINT\INPROCESS")
        ' An INPROCESS file is rewritten only if it still exists, so a request already removed by
        ' DeleteInProcess is not recreated.
        If (CheckRequestExist(path) = False) Then
            Return False
        End If
        Return Save(path)
    End Function

    Private Function CheckRequestExist(ByVal path As String) As Boolean
        ' Checks up to 5 times, tracing each miss and sleeping 50 ms after it, so a missing file
        ' costs five traces and 250 ms before False.
        For i As Integer = 1 To 5
            If System.IO.File.Exists(path) Then
                Return True
            End If
            GGDevice.TraceWithRequest(GBasicCS.TraceLevel.tlError, "UpdateInProcess: file <" & path & "> does not exist " & i & "/" & 5, Me)
            Threading.Thread.Sleep(50)
        Next
        Return False
    End Function

    Public Function WaitUntilBeginningTreatingRequest(Optional ByRef TimeOut As Short = 10) As Boolean
        ' TimeOut defaults to 10 and is passed ByRef, so GGlobal.MRequest may change the caller's
        ' variable.
        WaitUntilBeginningTreatingRequest = GGlobal.MRequest.WaitUntilBeginningTreatingRequest(Me, TimeOut)
    End Function
    Public Sub DeleteAllRMoreInfos()
        ' Both Delete methods replace the collection with a new empty one rather than clearing it,
        ' so references taken earlier keep the old items.
        RMoreInfos = New List(Of GRMoreInfo)
    End Sub
    Public Sub DeleteAllRTicketsCodes()
        RTicketsCodes = New GCollectionGRTicketCode
    End Sub
    Public Sub AddMoreInfo(ByVal companyCode As String, ByVal code As String, ByVal value As String)
        ' A code already present, compared without case and regardless of company code, is kept as
        ' is and the new value is discarded: adding "ABC" after "abc" changes nothing.
        ' FindMoreInfo, by contrast, matches on both keys.
        For Each e As GDevice.GRMoreInfo In RMoreInfos
            If Not (e.Code Is Nothing) AndAlso e.Code.Equals(code, StringComparison.OrdinalIgnoreCase) Then
                Return
            End If
        Next
        RMoreInfos.Add(New GRMoreInfo(companyCode, code, value))
    End Sub
    ''' <summary>
    ''' Replaces every item collection with a new empty one. The constructor and AddNew rely on
    ''' this, so these collections are never Nothing right after them.
    ''' </summary>
    Public Sub ResetCollections()
        RFields = New GCollectionGRField
        RBackGrounds = New GCollectionGRBackground
        RMoreInfos = New List(Of GRMoreInfo)
        RRentals = New GCollectionGRRental
        RRecycledKeycards = New GCollectionString
        RTicketsCodes = New GCollectionGRTicketCode
    End Sub
    '/  NOM FUNCTION       : GRequest
    '/  ROLE               : Constructeur
    '/  DATE CREATION      : 05/01/2018
    '/  DATE MODIFICATION  : 05/01/2018
    '/--------------------------------------------------------------------------------------\ 
    Public Sub New()
        ' Defaults are empty strings, printer codes 0, one copy to print and none printed, a plain
        ' print request, both validity dates set to now, and position 1 of a 1-request batch.
        CompanyCode.Value = ""
        Code.Value = ""
        CashDeskCode.Value = ""
        CashDeskModelCode.Value = ""
        UserCode.Value = ""
        LocalPrinterCode = 0
        DistantPrinterCode = 0
        PrintingFormatCode.Value = ""
        Quantity = 1
        NumberOfPrinted = 0
        TicketCode.Value = ""
        RequestType = GDeclaration.ERequestType.ERTPrint
        StartValidityDate.Value = Now
        StopValidityDate.Value = Now
        SerialNumber.Value = ""
        ContractCustomerCode.Value = ""
        PriceGroupCode.Value = ""
        BatchNumOrder = 1
        BatchQuantity = 1
        SerialNumberToCheck.Value = ""
        MainTicketCode.Value = ""
        ResetCollections()
    End Sub
End Class
