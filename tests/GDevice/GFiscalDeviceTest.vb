Imports System.IO
Imports GBasic
Imports GDevice

''' <summary>
''' The Installation collection keeps these tests from running in parallel with the other classes
''' that share the sample installation, because they all change the same files and static lists.
''' </summary>
<Collection("Installation")>
Public Class GFiscalDeviceTest

    <Fact>
    Public Sub TheSampleFiscalDeviceIsCreatedAndItsEventsTraced()
        Dim dev As GGDevice = Device.Start()
        Dim fiscal As GFiscalDevice = dev.FiscalDevice
        Assert.True(fiscal.IsEnabled)
        Assert.Equal("COM3", fiscal.Params.CommunicationChannel)
        Assert.True(fiscal.IsAvailable)
        Dim log As String = Device.Native(GB.G7Path & "\log\FiscalDevice.log")
        Dim traced As Boolean
        ' The trace is written by the device's timer, so the log is polled up to 50 times at 100
        ' ms each, about five seconds in all, before the check gives up.
        For i As Integer = 1 To 50
            traced = File.Exists(log) AndAlso ReadWhileWritten(log).Contains("FiscalDevice_Trace: device ready")
            If traced Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' Destroy comes before the traced assertion so the device is stopped even when that
        ' assertion fails; afterwards IsAvailable must read False.
        fiscal.Destroy()
        Assert.True(traced)
        Assert.False(fiscal.IsAvailable)
    End Sub

    ''' <summary>The file's text, read while the device's timer may append to it (a plain read would refuse that append).</summary>
    Private Shared Function ReadWhileWritten(ByVal file As String) As String
        Using reader As New StreamReader(New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return reader.ReadToEnd()
        End Using
    End Function

End Class
