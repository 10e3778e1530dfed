Imports System.Diagnostics
Imports System.Threading
Imports System.Windows.Forms
Imports GBasic

''' <summary>
''' The licence check stays in force: no key is plugged in, so the check refuses after telling the
''' user in a message box. The box is shown on an X display (Xvfb started here when none is set) and
''' closed by the test.
''' </summary>
<Collection("Installation")>
Public Class GDongleTest

    Private Shared mXvfb As Process

    Private Shared Sub EnsureDisplay()
        If Environment.GetEnvironmentVariable("DISPLAY") <> "" Then Exit Sub
        mXvfb = Process.Start(New ProcessStartInfo("Xvfb", "-displayfd 1 -nolisten tcp") With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        Environment.SetEnvironmentVariable("DISPLAY", ":" & mXvfb.StandardOutput.ReadLine())
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() If Not mXvfb.HasExited Then mXvfb.Kill()
    End Sub

    <Fact>
    Public Sub CheckRefusesWithAMessageBoxAndFindsNoLockKey()
        EnsureDisplay()
        Dim caption As String = Nothing
        Dim closer As New Thread(Sub()
                                     For i As Integer = 1 To 100
                                         Thread.Sleep(100)
                                         If Application.OpenForms.Count > 0 Then
                                             Dim box As Form = Application.OpenForms(0)
                                             caption = box.Text
                                             box.BeginInvoke(New MethodInvoker(AddressOf box.Close))
                                             Exit Sub
                                         End If
                                     Next
                                 End Sub)
        closer.IsBackground = True
        closer.Start()
        Assert.False(GB.Dongle.CheckDongleMsgBox(CShort("1"), False, 0))
        Assert.Equal("Dongle", caption)
        Assert.Equal("No licence key (dongle) found for company 1.", GB.Error.message.Message)
        Dim key As New GBString
        Assert.False(GB.LockKey(key))
        Assert.Equal("", key.Value)
    End Sub

End Class
