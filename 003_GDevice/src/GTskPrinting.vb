' Launches the external GTSKPrinting.exe and runs a handshake with it through two flag files under
' GB.GLocalPath\PRINT. The launching side deletes TSKSTART and TSKSTATUS, starts the process,
' waits up to 30 seconds for TSKSTART, then waits for a status line in TSKSTATUS. SignalStart and
' SignalStatus write exactly those two files for the launched task to use. Whether the task runs
' is judged by a window named "GTskPrinting". The process handle and start mode are Shared, so the
' whole program sees one launched task and one mode.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Threading
Imports GBasic

Public Class GTskPrinting

#Region " Members Ressources "
    Private Const MyDomain As EGDevDomain = EGDevDomain.GTskPrinting

    ' Process Epson Tskprinting
    Private Shared ProcessTskPrinting As System.Diagnostics.Process

    Private Const FILE_STATUS As String = "PRINT\TSKSTATUS"
    Private Const FILE_START As String = "PRINT\TSKSTART"

    Public Const ARG_BATCH As String = "-batch"
    Public Const ARG_NEWCASHDESK As String = "-newcashdesk"
    Public Enum StartModeEnum
        Normal
        Batch
        NewCashDesk
    End Enum

    Private Enum ELabel
        EStartTskFailed
    End Enum

    ''' <summary>
    ''' Written only by SetStartMode and read only by GetStartMode; StartTskPrinting takes its mode
    ''' as a parameter instead.
    ''' </summary>
    Private Shared _currentStartMode As StartModeEnum

#End Region

    ' Autres membres

    Private Shared Function FindMsg(ByVal label As ELabel) As String
        Return GGlobal.MMessage.FindMessage(MyDomain, label)
    End Function


    Public Shared Function StartTskPrinting() As Boolean
        Return StartTskPrinting(StartModeEnum.Normal)
    End Function

    Public Shared Sub SetStartMode(ByVal commandLine As String)
        ' Only an argument equal to one of the two constants picks a special mode; anything else,
        ' Nothing included, gives Normal.
        Select Case commandLine
            Case ARG_BATCH
                _currentStartMode = StartModeEnum.Batch
            Case ARG_NEWCASHDESK
                _currentStartMode = StartModeEnum.NewCashDesk
            Case Else
                _currentStartMode = StartModeEnum.Normal
        End Select
    End Sub

    Public Shared Function GetStartMode() As StartModeEnum
        Return _currentStartMode
    End Function

    Public Shared Function StartTskPrinting(ByVal startMode As StartModeEnum) As Boolean

        Dim sPath As String
        Dim sPath2 As String
        Dim sCommandLine As String
        Dim bResult As Boolean

        Dim strError As String
        Dim stPathStatus As String
        Dim stPathStart As String

        KillPause()
        ' A running task counts as success; no flag file is reset and ProcessTskPrinting is left
        ' as it was.
        If IsRunningTskPrinting() Then Return True

        stPathStatus = GB.GLocalPath & "\" & FILE_STATUS
        stPathStart = GB.GLocalPath & "\" & FILE_START

        sCommandLine = ""
        If startMode = StartModeEnum.Batch Then
            sCommandLine = ARG_BATCH
        End If
        If startMode = StartModeEnum.NewCashDesk Then
            sCommandLine = ARG_NEWCASHDESK
        End If

        ' Flag files from an earlier run are removed first, so the waits below only see files
        ' written after this launch.
        Try
            File.Delete(stPathStatus)
        Catch Ex As Exception
            GDevI.Error.InitWithString(Ex.Message, EErrorLevel.EError, "GGDevice", "StartTskPrinting", stPathStatus, "")
            Return False
        End Try
        Try
            File.Delete(stPathStart)
        Catch Ex As Exception
            GDevI.Error.InitWithString(Ex.Message, EErrorLevel.EError, "GGDevice", "StartTskPrinting", stPathStart, "")
            Return False
        End Try

        sPath2 = Path.Combine(GGBasic.GetExePath(), "GTSKPrinting.exe")
        Try
            ' The handle kept here lets WaitStatus notice the task exiting and lets
            ' StopTskPrinting release it.
            ProcessTskPrinting = System.Diagnostics.Process.Start(sPath2, sCommandLine)
        Catch Ex As Exception
            GDevI.Error.InitWithString(Ex.Message, EErrorLevel.EError, "GTskPrinting", "StartTskPrinting", sPath2, "")
            Return False
        End Try

        ' At 250 ms per poll, 30000 ms gives about 121 checks for TSKSTART.
        If Not WaitStart(30000) Then
            GDevI.Error.Init(MMessage, EGDevMessage.EStartTskPrinting, 0, EErrorLevel.EError, "GTskPrinting", "StartTskPrinting", "WaitStart")
            Return False
        Else
            sPath = Nothing
            ' WaitStatus has no timeout; it returns after the task writes a status of at
            ' least three characters, or fails once the launched task has exited without one.
            bResult = WaitStatus(sPath)
            ' On failure this is the text after the three-character prefix, or "" if the task
            ' exited without a status.
            strError = sPath
            If Not bResult Then
                GDevI.Error.Init(MMessage, EGDevMessage.EStartTskPrinting, 0, EErrorLevel.EError, "GTskPrinting", "StartTskPrinting", strError)
            End If
            Return bResult
        End If

    End Function

    Private Shared Sub KillPause()
        Try
            ' Errors are ignored, so a missing or locked pause file does not block the launch.
            File.Delete(GB.GLocalPath & "\PRINT\Pause")
        Catch Ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The file is checked before each sleep and the elapsed time after it, so a file already
    ''' present returns at once and the last check falls just past the timeout.
    ''' </summary>
    Private Shared Function WaitStart(ByVal timeout As Integer) As Boolean
        Dim dtStart As DateTime
        Dim tsElapsed As TimeSpan
        Dim spath As String

        spath = GB.GLocalPath & "\" & FILE_START
        dtStart = Now
        Do
            If File.Exists(spath) Then
                Return True
            Else
                Thread.Sleep(250)
                tsElapsed = Now.Subtract(dtStart)
            End If
        Loop While tsElapsed.TotalMilliseconds <= timeout

        Return False
    End Function

    Private Shared Function WaitStatus(ByRef strError As String) As Boolean
        Dim spath As String
        Dim fi As FileInfo
        Dim strStatus As String
        Dim bExited As Boolean

        spath = GB.GLocalPath & "\" & FILE_STATUS
        Do
            ' Exit is sampled before the file check so a status written just before exiting is
            ' still read; with no handle held, only the status file ends the loop.
            bExited = ProcessTskPrinting IsNot Nothing AndAlso ProcessTskPrinting.HasExited
            If File.Exists(spath) Then
                strStatus = ""
                fi = New FileInfo(spath)
                Try
                    ' Content under three bytes, or a read failing while the task still writes,
                    ' leaves strStatus empty and the loop polls again.
                    If 3 <= fi.Length Then
                        With New StreamReader(spath)
                            strStatus = .ReadToEnd()
                            .Close()
                        End With
                    End If
                Catch ex As Exception
                End Try
                If 3 <= Len(strStatus) Then
                    ' Substring(3) skips "OK:" or "KO:"; since SignalStatus uses WriteLine, the
                    ' message keeps its newline, so "KO:No printer" gives False and "No printer"
                    ' plus the newline.
                    strError = strStatus.Substring(3)
                    Return (strStatus.StartsWith("OK"))
                End If
            End If
            If bExited Then
                strError = ""
                Return False
            End If
            Thread.Sleep(250)
        Loop
    End Function


    ' 24/04/2003 Ajout d'un paramètre bStopStandAlone pour arrêter une instance en mode standAlone
    Public Shared Sub StopTskPrinting(Optional ByVal bStopStandAlone As Boolean = False)
        Dim hwnd As Integer

        ' With no handle and bStopStandAlone False nothing happens; True closes a window of that
        ' name even if the task was started elsewhere.
        If Not bStopStandAlone And ProcessTskPrinting Is Nothing Then
            Exit Sub
        Else
            hwnd = FindWindowTskPrinting()
            If hwnd <> 0 Then
                ' On utilise le système car CloseMainWindow de System.Diagnostics.Process
                ' ne fonctionne apparement pas (aucune trace de la fenêtre n'apparait dans le
                ' journal de l'observateur d'événement)
                GB.FSystem.CloseWindow(hwnd)
            End If
            If ProcessTskPrinting IsNot Nothing Then
                ProcessTskPrinting.Dispose()
            End If
            ProcessTskPrinting = Nothing
        End If
    End Sub

    Public Shared Function IsRunningTskPrinting() As Boolean
        Return (FindWindowTskPrinting() <> 0)
    End Function

    ''' <summary>
    ''' Zero means no such window was found, which IsRunningTskPrinting and StopTskPrinting both
    ''' rely on.
    ''' </summary>
    Private Shared Function FindWindowTskPrinting() As Integer
        Return GB.FSystem.FindWindowByName("GTskPrinting")
    End Function

    Public Shared Function SignalStart() As Boolean
        Dim fs As System.IO.FileStream
        Dim spath As String

        spath = GB.GLocalPath & "\" & FILE_START
        Try
            ' WaitStart only checks that TSKSTART exists, so an empty file is enough.
            fs = File.Create(spath)
            fs.Close()
        Catch Ex As Exception
            Return False
        End Try

        Return True
    End Function

    Public Shared Function SignalStatus(ByVal bStatus As Boolean, ByVal strError As String) As Boolean
        Dim spath As String
        Dim strStatus As String

        spath = GB.GLocalPath & "\" & FILE_STATUS
        If bStatus Then
            strStatus = "OK"
        Else
            strStatus = "KO"
        End If
        Try
            ' Any earlier status is overwritten with "OK:" or "KO:" then strError, the
            ' three-character prefix that WaitStatus parses.
            With New StreamWriter(spath)
                .WriteLine(strStatus & ":" & strError)
                .Close()
            End With
        Catch Ex As Exception
            Return False
        End Try

        Return True
    End Function

End Class
