Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports GAutomat

''' <summary>The sale channel's stand-in (stubs/SaleChannel) started on a free localhost port over the installation's SaleChannel folder, stopped by Dispose.</summary>
Friend Class Channel
    Implements IDisposable

    Public ReadOnly BaseURL As String
    Public ReadOnly Folder As String
    Private ReadOnly mProcess As Process

    Public Sub New()
        Folder = Path.Combine(Installation.Use(), "SaleChannel")
        Dim free As New TcpListener(IPAddress.Loopback, 0)
        free.Start()
        Dim port As Integer = CType(free.LocalEndpoint, IPEndPoint).Port
        free.Stop()
        BaseURL = "http://localhost:" & port & "/salechannel/"
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SaleChannel.exe")
        mProcess = Process.Start(New ProcessStartInfo("mono", """" & exe & """ """ & Folder & """ " & BaseURL) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        mProcess.StandardOutput.ReadLine() ' listening
    End Sub

    ''' <summary>The sample's point of sale DTA1 of channel SKI, as user dta.</summary>
    Public Function Config(Optional ByVal password As String = "dta123") As SaleChannelConfig
        Return New SaleChannelConfig("SKI", "dta", password, BaseURL, False, "DTA1", "", False)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If mProcess.HasExited Then Return
        mProcess.Kill()
        mProcess.WaitForExit()
    End Sub

End Class
