Imports System.IO
Imports GBasic
Imports GDevice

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
        For i As Integer = 1 To 50
            traced = File.Exists(log) AndAlso File.ReadAllText(log).Contains("FiscalDevice_Trace: device ready")
            If traced Then Exit For
            Threading.Thread.Sleep(100)
        Next
        fiscal.Destroy()
        Assert.True(traced)
        Assert.False(fiscal.IsAvailable)
    End Sub

End Class
