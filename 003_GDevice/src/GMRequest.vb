' Works on print requests kept as files under each printer's connection folder and the local path:
' it cancels waiting requests, deletes photos, loads a request from the WAIT or INPROCESS folder
' and picks the oldest waiting file. A printer is paused by creating PRINT\Pause in its folder and
' resumed by deleting that file. The FindFirst/FindNext pairs walk a loaded request's lists with
' one cursor field per list, so FindFirst must run before FindNext and only one walk per list can
' be in progress. The two wait methods poll on short sleeps and ask the operator through message
' boxes.
Option Strict On
Option Explicit On

Imports GBasic

Friend Class GMRequest

    ''' <summary>
    ''' One-based cursors for the FindFirst/FindNext walks: FindFirst sets its list's cursor to 1
    ''' and FindNext adds 1 before indexing, so items 1 to N are visited.
    ''' </summary>
    Private mNumField, mNumBackGround, mNumMoreInfo, mNumRental, mNumRecycledKeycard As Short
    Private mNumRequestStatus, mNumTicketCode, mNumTicket As Short
    ''' <summary>
    ''' Relative paths joined either to a printer's connection folder or to GLocalPath; the
    ''' existence of the Pause file is what marks a printer as paused.
    ''' </summary>
    Public Const StopTSKPrinting As String = "PRINT\Stop"
    Public Const PauseTSKPrinting As String = "PRINT\Pause"
    Private Const MyDomain As GDeclaration.EGDevDomain = GDeclaration.EGDevDomain.EGDevMRequest


    ''' <summary>
    ''' Passed with a message number to MMessage.FindMessage: 0 selects the title, 1 the question
    ''' text.
    ''' </summary>
    Private Enum ELabel As Integer
        ETitle = 0
        EQuestion
    End Enum

    ''' <summary>
    ''' Deletes the files matching Critere, used as a Dir wildcard pattern, from every printer's
    ''' PRINT\WAIT folder, pausing each printer while its folder is emptied; a printer for which
    ''' StartPausePrint returns False is skipped.
    ''' </summary>
    Public Sub CancelRequest(ByRef Critere As String)
        Dim File As String
        Dim OK As Boolean
        Dim pList As New Collection


        '-------------------------------
        'Add printers to the collection
        '-------------------------------
        Dim p, printer As GPrinter
        For Each p In GPrinter.GetAllPrinters
            On Error Resume Next
            ' The connection path is the collection key, so a second printer sharing a connection
            ' makes Add throw and Resume Next drops it; each connection folder is therefore
            ' processed once.
            pList.Add(p, p.Connection)
            On Error GoTo 0
        Next

        '---------------------------
        'Loop through the collection
        '---------------------------
        For Each printer In pList
            'Pause printer to avoid unwanted silvering.
            OK = StartPausePrint(printer.LocalPrinterCode)
            If OK Then
                Dim Pattern As String = printer.Connection & "\PRINT\WAIT\" & Critere
                ' Dir with a pattern starts a listing and Dir() continues it. No other Dir call
                ' may run inside this loop, or the listing is lost.
                ' A file that cannot be deleted ends the cancellation, but the printer is resumed first.
                On Error GoTo Resume_Printer
                File = Dir(Pattern, FileAttribute.Normal)
                While File <> ""
                    Kill(printer.Connection & "\PRINT\WAIT\" & File)
                    File = Dir()
                End While
                On Error GoTo 0
                OK = StopPausePrint(printer.LocalPrinterCode)
            End If
        Next

        ' Keeps the normal path from falling into the handler below.
        Exit Sub
' Reached only when Dir or Kill fails. Because printer still holds the printer being processed,
' its pause is lifted. The exception captured first is then rethrown, so the caller sees the
' original error and the remaining printers are not processed.
Resume_Printer:
        Dim Failure As Exception = Err.GetException()
        OK = StopPausePrint(printer.LocalPrinterCode)
        Throw Failure
    End Sub

    ''' <summary>
    ''' Deletes files matching Critere from every printer's PRINT\PHOTO folder without pausing the
    ''' printers; a failing Dir or Kill propagates at once and later printers are left as they are.
    ''' </summary>
    Public Sub DeletePhoto(ByRef Critere As String)
        Dim File As String

        '-------------------------------
        ' Add printers to the collection
        '-------------------------------
        Dim pList As New Collection
        Dim p, printer As GPrinter
        For Each p In GPrinter.GetAllPrinters
            On Error Resume Next
            pList.Add(p, p.Connection)
            On Error GoTo 0
        Next

        '---------------------------
        'Loop through the collection
        '---------------------------
        For Each printer In pList
            Dim Pattern As String = printer.Connection & "\PRINT\PHOTO\" & Critere
            File = Dir(Pattern, FileAttribute.Normal)
            While File <> ""
                Kill(printer.Connection & "\PRINT\PHOTO\" & File)
                File = Dir()
            End While
        Next
    End Sub

    ''' <summary>
    ''' Sets the background cursor to 1 and returns item 1; with NumberOfBackground 0 the check 1
    ''' &gt; 0 gives False and RBackground keeps whatever it held.
    ''' </summary>
    Public Function FindFirstBackground(ByRef Request As GRequest, ByRef RBackground As GRBackground) As Boolean
        Dim OK As Boolean

        OK = True
        mNumBackGround = 1
        If mNumBackGround > Request.NumberOfBackground Then
            OK = False
        End If
        If OK = True Then
            RBackground = Request.RBackGrounds(mNumBackGround)
        End If
        FindFirstBackground = OK
    End Function


    ''' <summary>
    ''' Same reset and check as FindFirstBackground, bounded by NumberOfField.
    ''' </summary>
    Public Function FindFirstField(ByRef Request As GRequest, ByRef RField As GRField) As Boolean
        Dim OK As Boolean

        OK = True
        mNumField = 1
        If mNumField > Request.NumberOfField Then
            OK = False
        End If
        If OK = True Then
            RField = Request.RFields(mNumField)
        End If
        FindFirstField = OK
    End Function
    ''' <summary>
    ''' Bounded by the RRentals collection's Count; an empty collection returns False and leaves
    ''' RRental as it was.
    ''' </summary>
    Public Function FindFirstRental(ByRef Request As GRequest, ByRef RRental As GRRental) As Boolean
        Dim OK As Boolean

        OK = True
        mNumRental = 1
        If mNumRental > Request.RRentals.Count Then
            OK = False
        End If
        If OK = True Then
            RRental = Request.RRentals(mNumRental)
        End If
        FindFirstRental = OK

    End Function


    ''' <summary>
    ''' Copies the keycard into RKC.Value instead of replacing RKC, so the caller must pass an
    ''' existing GBString; with no keycards its value is left unchanged.
    ''' </summary>
    Public Function FindFirstRecycledKeycard(ByRef Request As GRequest, ByRef RKC As GBasic.GBString) As Boolean
        Dim OK As Boolean

        OK = True
        mNumRecycledKeycard = 1
        If mNumRecycledKeycard > Request.NumberOfRecycledKeycard Then
            OK = False
        End If
        If OK = True Then
            RKC.Value = Request.RRecycledKeycards(mNumRecycledKeycard)
        End If
        FindFirstRecycledKeycard = OK

    End Function


    ''' <summary>
    ''' Advances before checking: with NumberOfBackground 3 and the cursor on 3, the call moves to 4
    ''' and returns False without touching RBackground, and further calls keep returning False.
    ''' </summary>
    Public Function FindNextBackground(ByRef Request As GRequest, ByRef RBackground As GRBackground) As Boolean
        Dim OK As Boolean

        OK = True
        mNumBackGround = mNumBackGround + 1S
        If mNumBackGround <= Request.NumberOfBackground Then
            RBackground = Request.RBackGrounds(mNumBackGround)
        Else
            OK = False
        End If
        FindNextBackground = OK

    End Function
    ''' <summary>
    ''' Continues from the cursor left by the last field walk on this instance, whichever request
    ''' that walk was for.
    ''' </summary>
    Public Function FindNextField(ByRef Request As GRequest, ByRef RField As GRField) As Boolean
        Dim OK As Boolean

        OK = True
        mNumField = mNumField + 1S
        If mNumField <= Request.NumberOfField Then
            RField = Request.RFields(mNumField)
        Else
            OK = False
        End If
        FindNextField = OK

    End Function

    Public Function FindNextRental(ByRef Request As GRequest, ByRef RRental As GRRental) As Boolean
        Dim OK As Boolean

        OK = True
        mNumRental = mNumRental + 1S
        If mNumRental <= Request.NumberOfRental Then
            RRental = Request.RRentals(mNumRental)
        Else
            OK = False
        End If
        FindNextRental = OK

    End Function

    ''' <summary>
    ''' Writes into RecycledKeycard.Value, so one caller-supplied object is reused for every item of
    ''' the walk.
    ''' </summary>
    Public Function FindNextRecycledKeyCard(ByRef Request As GRequest, ByRef RecycledKeycard As GBasic.GBString) As Boolean
        Dim OK As Boolean

        mNumRecycledKeycard = mNumRecycledKeycard + 1S
        If mNumRecycledKeycard <= Request.NumberOfRecycledKeycard Then
            RecycledKeycard.Value = Request.RRecycledKeycards(mNumRecycledKeycard)
            OK = True
        Else
            OK = False
        End If
        FindNextRecycledKeyCard = OK

    End Function

    ''' <summary>
    ''' Returns Load's result after resetting the request's collections, so a GRequest reused for
    ''' several lookups is reset before each load.
    ''' </summary>
    Public Function FindRequest(ByVal Path As String, ByVal Request As GRequest) As Boolean
        Request.ResetCollections()
        FindRequest = Request.Load(Path)
    End Function

    ''' <summary>
    ''' The InProcess and Wait lookups differ only in the relative folder handed to
    ''' FindRequestInPath.
    ''' </summary>
    Public Function FindRequestInProcess(ByVal CashDeskCode As GBasic.GBString, ByVal Code As GBasic.GBString, ByVal LocalPrinterCode As Short, ByVal DistantPrinterCode As Short, ByRef Request As GRequest) As Boolean
        FindRequestInProcess = FindRequestInPath("PRINT\INPROCESS", CashDeskCode, Code, LocalPrinterCode, DistantPrinterCode, Request)
    End Function

    Public Function FindRequestInWait(ByVal CashDeskCode As GBasic.GBString, ByVal Code As GBasic.GBString, ByVal LocalPrinterCode As Short, ByVal DistantPrinterCode As Short, ByRef Request As GRequest) As Boolean
        FindRequestInWait = FindRequestInPath("PRINT\WAIT", CashDeskCode, Code, LocalPrinterCode, DistantPrinterCode, Request)
    End Function

    ''' <summary>
    ''' Writes the lookup keys into Request before asking that request for its file name. After
    ''' loading, it writes the printer codes again, so the caller's values replace any that the load
    ''' set.
    ''' </summary>
    Public Function FindRequestInPath(ByVal path As String, ByVal CashDeskCode As GBasic.GBString, ByVal Code As GBasic.GBString, ByVal LocalPrinterCode As Short, ByVal DistantPrinterCode As Short, ByRef Request As GRequest) As Boolean
        Dim OK As Boolean

        OK = True
        Request.CashDeskCode.Value = CashDeskCode.Value
        Request.Code.Value = Code.Value
        Request.DistantPrinterCode = DistantPrinterCode
        Request.LocalPrinterCode = LocalPrinterCode
        ' An empty name or a missing file returns False, and the keys written above stay in
        ' Request either way.
        path = Request.GetFileName(path)
        If path <> "" Then
            If Dir(path, FileAttribute.Normal) <> "" Then
                OK = FindRequest(path, Request)
                Request.DistantPrinterCode = DistantPrinterCode
                Request.LocalPrinterCode = LocalPrinterCode
            Else
                OK = False
            End If
        Else
            OK = False
        End If

        FindRequestInPath = OK
    End Function


    ''' <summary>
    ''' Loads the oldest non-empty file in GLocalPath\PRINT\WAIT and returns False when there is
    ''' none; GetFiles throws DirectoryNotFoundException if the folder is missing, and nothing here
    ''' catches it.
    ''' </summary>
    Public Function FindRequestWait(ByVal Request As GRequest) As Boolean
        Dim WaitDir As String = CStr(GBasicGBGlobal_definst.GB.ConcatDirectoryFile(GBasicGBGlobal_definst.GB.GLocalPath, "PRINT\WAIT"))

        Dim di As New System.IO.DirectoryInfo(WaitDir)
        Dim fiOldestFile As System.IO.FileInfo = Nothing

        For Each fiCurrent As System.IO.FileInfo In di.GetFiles

            'If file has no length, it is probably just currently created. 
            If fiCurrent.Length > 0 Then

                If fiOldestFile Is Nothing Then
                    'No oldest file has been identified yet, so take this one as a first in 
                    fiOldestFile = fiCurrent
                Else
                    If fiCurrent.CreationTime < fiOldestFile.CreationTime Then
                        'Current file is older than the last registered as oldest, take it as the new one
                        fiOldestFile = fiCurrent
                    ElseIf fiCurrent.CreationTime = fiOldestFile.CreationTime AndAlso CompareRequestFilename(fiCurrent.Name, fiOldestFile.Name) < 0 Then
                        'Second criteria in case of files created on the same second, then the file is taken in ascending order by file name.
                        fiOldestFile = fiCurrent
                    End If
                End If
            End If
            'Loop to the next file and do again the previous tests
        Next

        If fiOldestFile Is Nothing Then
            Return False
        Else
            Return FindRequest(fiOldestFile.FullName, Request)
        End If

    End Function

    ''' <summary>
    ''' Orders request file names by splitting on '-', '_' and '.' and comparing piece by piece:
    ''' numerically when both pieces parse as Integer, otherwise by culture-sensitive string order.
    ''' Example: "R-2.req" against "R-10.req" splits into R,2,req and R,10,req; 2 &lt; 10 returns
    ''' -1, whereas text order would put "10" first.
    ''' </summary>
    Private Function CompareRequestFilename(r1 As String, r2 As String) As Integer

        Dim sep() As Char = {"-"c, "_"c, "."c}


        Dim parse1() As String = r1.Split(sep)
        Dim parse2() As String = r2.Split(sep)


        For i As Integer = 0 To parse1.Length - 1

            ' All shared pieces matched and r1 has more pieces, so r1 sorts after r2.
            If i >= parse2.Length Then
                Return 1
            End If

            Dim L1 As String = parse1(i)
            Dim L2 As String = parse2(i)


            'compare numbers if possible
            Dim N1 As Integer = 0
            Dim N2 As Integer = 0
            ' Pieces such as "007" and "7" compare equal here, so names that differ only by
            ' leading zeros tie, and a tie keeps the file already chosen as oldest.
            If Integer.TryParse(L1, N1) AndAlso Integer.TryParse(L2, N2) Then
                Dim comp As Integer = N1.CompareTo(N2)
                If comp <> 0 Then
                    Return comp
                End If
            Else
                'compare non numbers
                Dim comp As Integer = L1.CompareTo(L2)
                If comp <> 0 Then
                    Return comp
                End If
            End If

        Next


        ' Every piece of r1 matched, so the shorter name sorts first: "A-1" against "A-1-2" gives
        ' -1, and equal piece counts give 0.
        If parse1.Length < parse2.Length Then
            Return -1
        End If

        Return 0

    End Function

    ''' <summary>
    ''' Looks for File under GLocalPath and deletes it when OKKill is True; the result says whether
    ''' the file existed before any deletion.
    ''' </summary>
    Private Function GetFile(ByRef File As String, ByRef OKKill As Boolean) As Boolean
        Dim OK As Boolean
        Dim FullFILE As String
        OK = True
        FullFILE = CStr(GBasicGBGlobal_definst.GB.ConcatDirectoryFile(GBasicGBGlobal_definst.GB.GLocalPath, File))

        If Dir(FullFILE, FileAttribute.Normal) <> "" Then
            If OKKill = True Then
                Kill(FullFILE)
            End If
            OK = True
        Else
            OK = False
        End If

        GetFile = OK

    End Function

    ''' <summary>
    ''' Checks the pause file under GLocalPath only, without deleting it.
    ''' </summary>
    Public Function GetPausePrint() As Boolean
        GetPausePrint = GetFile(PauseTSKPrinting, False)
    End Function

    ''' <summary>
    ''' Creates an empty file at the printer's connection folder plus File when none exists. It
    ''' returns False for an unknown printer code or when the file cannot be opened, and True
    ''' otherwise, including when the file already exists.
    ''' </summary>
    Public Function SetFile(ByRef LocalPrinterCode As Short, ByRef File As String) As Boolean
        Dim H As System.IO.StreamWriter
        Dim WSfile As String

        Dim O As GPrinter = GPrinter.GetPrinter(LocalPrinterCode)
        'Case of Rollout. The path does not have to be resolved
        If O Is Nothing Then
            Return False
        End If
        'End Case
        WSfile = O.Connection & "\" & File

        If Dir(WSfile, FileAttribute.Normal) = "" Then
            'case of original Module GFile. No Error Management
            Try
                H = New System.IO.StreamWriter(WSfile, False)
            Catch e As Exception
                Return False
            End Try
            ' The writer is closed at once because only the file's presence is used.
            H.Close()
            H.Dispose()
            'case of original Module GFile. No Error Management
        End If

        Return Not (False)

    End Function

    Public Function StartPausePrint(ByRef LocalPrinterCode As Short) As Boolean
        StartPausePrint = SetFile(LocalPrinterCode, PauseTSKPrinting)
    End Function

    ''' <summary>
    ''' Deletes the pause file under the printer's connection folder, or under GLocalPath when the
    ''' printer code is unknown.
    ''' </summary>
    Public Function StopPausePrint(ByRef LocalPrinterCode As Short) As Boolean
        Dim O As GPrinter = GPrinter.GetPrinter(LocalPrinterCode)
        If O Is Nothing Then
            StopPausePrint = GetFile(PauseTSKPrinting, True)
        Else
            Dim FullFILE As String = O.Connection & "\" & PauseTSKPrinting
            ' The result says whether the pause file was there, so False can also mean the printer
            ' was not paused.
            Dim Found As Boolean = Dir(FullFILE, FileAttribute.Normal) <> ""
            If Found Then
                Kill(FullFILE)
            End If
            StopPausePrint = Found
        End If
    End Function

    ''' <summary>
    ''' Polls every 250 ms and reacts to the request's status until a status ends the wait or
    ''' lookups fail past the grace period. It returns the last lookup result, so False means the
    ''' request could not be found.
    ''' </summary>
    Public Function WaitingStatus(ByRef Request As GRequest, ByRef SupportLabel As String, ByRef SupportPrinterName As String, ByRef SupportLocalPrinterCode As Short) As Boolean
        Dim TimeStart As Date
        Dim StringTmp As String
        Dim OK, Wait As Boolean
        Dim Answer As MsgBoxResult

        OK = True
        TimeStart = Now
        Wait = True
        While Wait
            GBasicGBGlobal_definst.GB.FSystem.Sleep(250)
            ' On each pass it looks the request up again through GDevI, using the request's
            ' current keys and the same object to receive the result.
            OK = GDevI.FindRequestInProcess(Request.CashDeskCode, Request.Code, Request.LocalPrinterCode, Request.DistantPrinterCode, Request)
            If OK = True Then
                ' Waiting-type statuses keep polling and ERSSuccess ends the loop. ERSSDCodeOK is
                ' acknowledged and turned into ERSContinuous, and the listed SD errors are shown
                ' once and then cancel the sale. Every other status lets the operator retry or
                ' cancel.
                Select Case Request.Status
                    Case GDeclaration.ERequestStatus.ERSNone, GDeclaration.ERequestStatus.ERSWait, GDeclaration.ERequestStatus.ERSContinuous, GDeclaration.ERequestStatus.ERSUsed, GDeclaration.ERequestStatus.ERSSaleCancel, GDeclaration.ERequestStatus.ERSSaleRetry
                        Wait = True
                    Case GDeclaration.ERequestStatus.ERSSuccess
                        Wait = False
                    Case GDeclaration.ERequestStatus.ERSSDCodeOK
                        Request.Status = GDeclaration.ERequestStatus.ERSContinuous
                        Request.UpdateInProcess()
                        MsgBox(GRequest.GetStatus(GDeclaration.ERequestStatus.ERSSDCodeOK), MsgBoxStyle.SystemModal, SupportLabel & " (" & SupportPrinterName & " " & Trim(CStr(SupportLocalPrinterCode)) & ")")
                        ' Restarts the grace period, so a lookup that fails right after the
                        ' message still gets its full time.
                        TimeStart = Now
                        Wait = True
                    Case GDeclaration.ERequestStatus.ERSSDCancelError, GDeclaration.ERequestStatus.ERSSDCodeError, GDeclaration.ERequestStatus.ERSSDControlTicketNotFound, GDeclaration.ERequestStatus.ERSSDExist, GDeclaration.ERequestStatus.ERSSDEndValidityDateNotFOund
                        MsgBox(Request.GetStatus(), MsgBoxStyle.SystemModal, SupportLabel & " (" & SupportPrinterName & " " & Trim(CStr(SupportLocalPrinterCode)) & ")")
                        Request.Status = GDeclaration.ERequestStatus.ERSSaleCancel
                        Request.UpdateInProcess()
                        Wait = False
                    Case Else
                        StringTmp = Request.GetStatus()
                        If Request.Status = GDeclaration.ERequestStatus.ERSWrongKeycard Then
                            StringTmp = StringTmp & " : " & vbCrLf & Request.SerialNumberToCheck.Value
                        End If
                        Answer = MsgBox(StringTmp, MsgBoxStyle.RetryCancel Or MsgBoxStyle.SystemModal, SupportLabel & " (" & SupportPrinterName & " " & Trim(CStr(SupportLocalPrinterCode)) & ")")
                        Select Case Answer
                            Case MsgBoxResult.Cancel
                                Request.Status = GDeclaration.ERequestStatus.ERSSaleCancel
                                Request.UpdateInProcess()
                                Wait = False
                            Case Else 'MsgBoxResult.Retry
                                ' Any answer other than Cancel, in practice Retry, clears
                                ' SerialNumber and marks the request for retry before polling
                                ' resumes.
                                Request.Status = GDeclaration.ERequestStatus.ERSSaleRetry
                                Request.SerialNumber.Value = ""
                                Request.UpdateInProcess()
                                Wait = True
                        End Select
                End Select
                ' Every status that ends the wait also removes the INPROCESS file.
                If Wait = False Then
                    Request.DeleteInProcess()
                End If
            ElseIf DateDiff(DateInterval.Second, TimeStart, Now, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) > 3 Then
                Wait = False
            End If
        End While
        WaitingStatus = OK
    End Function

    ''' <summary>
    ''' Polls every 50 ms while Request.IsStillWaiting, for up to TimeOut seconds per round. On a
    ''' timeout it pauses the printer. If the request is still waiting, Cancel returns False and any
    ''' other answer resumes printing and starts a new round. If processing began in the meantime,
    ''' printing is resumed and True is returned.
    ''' </summary>
    Public Function WaitUntilBeginningTreatingRequest(ByRef Request As GRequest, Optional ByRef TimeOut As Short = 10) As Boolean
        Dim Answer As MsgBoxResult
        Dim D As GBDate
        Dim Wait, OK As Boolean

        D = New GBDate
        Wait = True
        OK = True
        'TimeOut <= 0 the request is treating and we have nothing to do
        'TimeOut > 0 the time of response is limited by the TimeOut (10 seconds by default) then GLPT prompts the user for corrective action.

        While Wait
            OK = True
            D.Value = Now
            While Request.IsStillWaiting
                GBasicGBGlobal_definst.GB.FSystem.Sleep(50)
                ' DateDiff counts second boundaries, so with the default 10 a round ends after
                ' about 10 to 11 seconds.
                If DateDiff(DateInterval.Second, D.Value, Now, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) > TimeOut Then
                    OK = False
                    Exit While
                End If
            End While

            If OK = False Then
                OK = StartPausePrint(Request.LocalPrinterCode)
                If Request.IsStillWaiting Then
                    ' YesNo Or OkCancel equals 5, the RetryCancel button set, so the answers are
                    ' Retry or Cancel; message 14 supplies both the title and the question.
                    Answer = MsgBox(MMessage.FindMessage(14, ELabel.EQuestion), MsgBoxStyle.YesNo Or MsgBoxStyle.OkCancel Or MsgBoxStyle.SystemModal, MMessage.FindMessage(14, ELabel.ETitle))
                    Select Case Answer
                        Case MsgBoxResult.Cancel
                            Wait = False
                            OK = False
                        Case Else ': GLPT Display End process button enabled
                            Wait = True
                            ' OK takes StopPausePrint's result here, but the next round sets it to
                            ' True again, so only the last round decides the return value.
                            OK = StopPausePrint(Request.LocalPrinterCode)
                    End Select
                Else
                    ' OK is forced to True after resuming, whatever StopPausePrint reported.
                    OK = StopPausePrint(Request.LocalPrinterCode)
                    Wait = False
                    OK = True
                End If
            Else
                Wait = False
            End If
        End While
        WaitUntilBeginningTreatingRequest = OK

    End Function

End Class
