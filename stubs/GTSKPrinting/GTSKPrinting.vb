Imports System.IO
Imports GBasic
Imports GDevice

''' <summary>
''' Stand-in for the print task GTSKPrinting.exe (started by GDevice's GDevice.GTskPrinting.StartTskPrinting, found
''' by its name): it signals its start and status, then takes the oldest request of this machine's
''' PRINT\WAIT (GGDevice.FindRequestWait) into PRINT\INPROCESS, prints it on a TextPrinter and writes back
''' its status (GRequest.UpdateInProcess); a pause (PRINT\Pause) holds the queue. It ends when stopped or
''' when its installation's PRINT folder is gone.
'''   mono GTSKPrinting.exe [-batch | -newcashdesk]
''' </summary>
Module PrintTask

    Function Main(ByVal args As String()) As Integer
        GDevice.GTskPrinting.SetStartMode(If(args.Length > 0, args(0), ""))
        GDevice.GTskPrinting.SignalStart()
        Dim dev As GGDevice = New GDevGlobal().GDev
        If Not dev.Init() Then
            GDevice.GTskPrinting.SignalStatus(False, GB.Error.ToString())
            Return 1
        End If
        GDevice.GTskPrinting.SignalStatus(True, "")
        Dim print As String = (GB.GLocalPath & "\PRINT").Replace("\"c, Path.DirectorySeparatorChar)
        Do While Directory.Exists(print)
            If dev.GetPausePrint() OrElse Not Treat(dev) Then Threading.Thread.Sleep(100)
        Loop
        Return 0
    End Function

    ''' <summary>Prints the oldest waiting request; False when none waits.</summary>
    Private Function Treat(ByVal dev As GGDevice) As Boolean
        Dim request As New GRequest
        If Not dev.FindRequestWait(request) Then Return False
        Dim waiting As String = request.GetFileName(GGDevice.PathWait)
        If waiting = "" Then Return False ' no such printer here
        File.Move(waiting, request.GetFileName(GGDevice.PathInProcess))
        Using printer As New TextPrinter(GPrinter.GetPrinter(request.LocalPrinterCode))
            Dim message As String = ""
            If printer.Init(GDevice.GTskPrinting.GetStartMode() = GDevice.GTskPrinting.StartModeEnum.Batch, message) Then
                request.Status = printer.Edit(request, message)
            Else
                request.Status = ERequestStatus.ERSPrinterNotFound
                request.StatusText = message
            End If
        End Using
        request.UpdateInProcess()
        Return True
    End Function

End Module
