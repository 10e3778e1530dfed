Imports System.IO
Imports GBasic
Imports GDevice
Imports GDevice.GDeclaration

<Collection("Installation")>
Public Class GRequestTest

    ''' <summary>A ticket request of the sample's desk C1 for the sample's printer, paper source Paper.</summary>
    Private Shared Function Ticket(ByVal code As String) As GRequest
        Dim request As New GRequest
        request.CompanyCode.Value = "01"
        request.CashDeskCode.Value = "C1"
        request.Code.Value = code
        request.PrintingFormatCode.Value = "F1"
        request.TicketCode.Value = "DAY"
        ' Code 1 for both the local and the distant printer names the sample's ticket printer.
        request.LocalPrinterCode = 1
        request.DistantPrinterCode = 1
        request.PaperSource = EPaperSource.EPSPaper
        Dim field As New GRField
        field.Info = "ADULT DAY PASS"
        ' The location 10,20 shows up again in the printed line "Field 10,20".
        field.Location = New Drawing.PointF(10, 20)
        request.RFields.Add(field)
        Return request
    End Function

    <Fact>
    Public Sub ARequestIsPrintedByThePrintTask()
        Dim dev As GGDevice = Device.Start()
        ' The print task must be running before a request is added, otherwise nothing would take
        ' the request out of PRINT\WAIT.
        Assert.True(GTskPrinting.StartTskPrinting(), dev.Error.ToString())
        Try
            Assert.True(GTskPrinting.IsRunningTskPrinting())
            Dim request As GRequest = Ticket("1-15-1")
            Assert.True(request.AddNew())
            ' The first wait returns once the task has picked the request up; WaitingStatus then
            ' waits, against the paper and printer labels, for the final status.
            Assert.True(request.WaitUntilBeginningTreatingRequest())
            Assert.True(request.WaitingStatus("Paper", "Ticket printer", 1))
            Assert.Equal(ERequestStatus.ERSSuccess, request.Status)
            ' Once printing succeeds, the request no longer has a file in PRINT\INPROCESS.
            Assert.Empty(Device.Files("PRINT\INPROCESS"))
            ' The output file is named after desk C1 and request code 1-15-1.
            Dim printed As String = File.ReadAllText(Device.Native(GB.GLocalPath & "\PRINT\OUT\C1_1-15-1.1.txt"))
            Assert.Contains("Ticket: DAY", printed)
            Assert.Contains("Field 10,20: ADULT DAY PASS", printed)
        Finally
            GTskPrinting.StopTskPrinting()
        End Try
        ' The task gets half a second to end after the stop before IsRunningTskPrinting is
        ' checked.
        Threading.Thread.Sleep(500)
        Assert.False(GTskPrinting.IsRunningTskPrinting())
    End Sub

    <Fact>
    Public Sub TheOldestRequestComesFirstThenTheSmallerNumber()
        Dim dev As GGDevice = Device.Start()
        Try
            ' And, unlike AndAlso, evaluates both calls, so both requests are always written.
            Assert.True(Ticket("10-1-1").AddNew() And Ticket("9-1-1").AddNew())
            Dim time As Date = Now.AddHours(-1)
            ' Both files are given the same time, so the tie is broken by number: 9-1-1 comes
            ' before 10-1-1, which as text would sort first.
            For Each f As String In Device.Files("PRINT\WAIT")
                File.SetLastWriteTime(f, time)
            Next
            ' an empty file is one still being written: left out
            File.WriteAllText(Device.Native(GB.GLocalPath & "\PRINT\WAIT\C1_0-0-0.1"), "")
            ' The empty file is the oldest of all, yet it must not be picked.
            File.SetLastWriteTime(Device.Native(GB.GLocalPath & "\PRINT\WAIT\C1_0-0-0.1"), time.AddMinutes(-2))
            Dim oldest As New GRequest
            Assert.True(dev.FindRequestWait(oldest))
            Assert.Equal("9-1-1", oldest.Code.Value)
            ' 10-1-1 is now a minute older than 9-1-1, so its age decides ahead of its larger
            ' number.
            File.SetLastWriteTime(Device.Native(GB.GLocalPath & "\PRINT\WAIT\C1_10-1-1.1"), time.AddMinutes(-1))
            Assert.True(dev.FindRequestWait(oldest))
            Assert.Equal("10-1-1", oldest.Code.Value)
            ' The found request is read back in full, its field list included.
            Assert.Equal("ADULT DAY PASS", oldest.RFields(1).Info)
        Finally
            ' The waiting files are removed so that later tests start with an empty queue.
            Array.ForEach(Device.Files("PRINT\WAIT"), AddressOf File.Delete)
        End Try
    End Sub

    <Fact>
    Public Sub WaitingRequestsAreCountedFoundPausedAndCancelled()
        Dim dev As GGDevice = Device.Start()
        Try
            Assert.True(Ticket("2-15-1").AddNew() And Ticket("2-15-2").AddNew())
            ' The wildcard pattern C1_2-* matches both requests just added.
            Assert.Equal(2, dev.CountRequestWait("C1_2-*"))
            Assert.Equal(0, dev.CountRequestInProcess())
            Dim found As New GRequest
            ' The request is looked up by desk, code, local printer code and distant printer code.
            Assert.True(dev.FindRequestInWait(New GBString("C1"), New GBString("2-15-2"), 1S, 1S, found))
            Assert.Equal("DAY", found.TicketCode.Value)
            Assert.True(dev.StartPausePrint(1S))
            Assert.True(dev.GetPausePrint())
            Assert.True(dev.StopPausePrint(1S))
            Assert.False(dev.GetPausePrint())
            ' Cancelling by the same pattern removes both files, so the request found above is no
            ' longer waiting.
            dev.CancelRequest("C1_2-*")
            Assert.Equal(0, dev.CountRequestWait())
            Assert.False(found.IsStillWaiting())
        Finally
            Array.ForEach(Device.Files("PRINT\WAIT"), AddressOf File.Delete)
        End Try
    End Sub

    <Fact>
    Public Sub ACancelLeavesAPrinterOfAnotherFolderUnpaused()
        Dim dev As GGDevice = Device.Start()
        Dim remote As String = GB.GLocalPath & "\Remote"
        ' Only the WAIT folder is created under Remote, giving the new printer a print folder
        ' apart from this machine's.
        Directory.CreateDirectory(Device.Native(remote & "\PRINT\WAIT"))
        Try
            Dim desk As New GPrinter With {.PrinterType = GPrinterType.GetKnownPrinterType(EPrinterType.EPTThomson), .PrinterName = "Desk printer", .Connection = remote}
            desk.AddNew()
            dev.CancelRequest("C1_*")
            ' Cancelling must not leave a Pause file in the other printer's folder.
            Assert.False(File.Exists(Device.Native(remote & "\PRINT\Pause")))
        Finally
            Directory.Delete(Device.Native(remote), True)
            ' Reinit drops the desk printer added above from the in-memory lists.
            Device.Reinit(dev)
        End Try
    End Sub

    <Fact>
    Public Sub AMissingRequestFileIsNotFound()
        Dim dev As GGDevice = Device.Start()
        Dim missing As String = GB.GLocalPath & "\PRINT\WAIT\C1_0-0-0.1"
        ' The lookup runs in a task with a five-second limit, so a lookup that hangs on the
        ' missing file fails the test instead of blocking it.
        Dim find = Threading.Tasks.Task.Run(Function() dev.FindRequest(missing, New GRequest))
        Assert.True(find.Wait(5000))
        Assert.False(find.Result)
    End Sub

End Class
