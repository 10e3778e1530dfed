Imports System.Diagnostics
Imports System.IO

''' <summary>
''' The installation sample/setup builds, once per run, in a temporary folder (with HOME there too,
''' so the folders it records stay out of the user's registry); Use points this process at it.
''' </summary>
Friend Module Installation

    Private mFolder As String

    Public ReadOnly Property RepoRoot() As String
        Get
            Return Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
        End Get
    End Property

    ''' <summary>Runs a bash script with HOME set to home; its output, and an error when it fails.</summary>
    Public Function RunScript(ByVal script As String, ByVal args As String, ByVal home As String) As String
        Dim info As New ProcessStartInfo("bash", """" & script & """ " & args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        info.EnvironmentVariables("HOME") = home
        Using p As Process = Process.Start(info)
            Dim output As String = p.StandardOutput.ReadToEnd() & p.StandardError.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New Exception(script & " failed: " & output)
            Return output
        End Using
    End Function

    ''' <summary>Builds the installation again in its folder: its files and databases as the setup makes them.</summary>
    Public Sub Rebuild()
        SyncLock GetType(Installation)
            RunScript(Path.Combine(RepoRoot, "sample", "setup"), """" & Use() & """", Path.Combine(mFolder, "home"))
        End SyncLock
    End Sub

    ''' <summary>Builds the installation the first time, sets the folder variables, and gives its folder.</summary>
    Public Function Use() As String
        SyncLock GetType(Installation)
            If mFolder Is Nothing Then
                Dim tmp As String = Path.Combine(Path.GetTempPath(), "gbinstall-" & Process.GetCurrentProcess().Id)
                RunScript(Path.Combine(RepoRoot, "sample", "setup"), """" & tmp & """", Path.Combine(tmp, "home"))
                mFolder = tmp
                AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() Directory.Delete(tmp, True)
            End If
            Environment.SetEnvironmentVariable("G7PATH", mFolder & "/G7")
            Environment.SetEnvironmentVariable("GPATH", mFolder & "/Data/Current")
            Environment.SetEnvironmentVariable("GCURRENTPATH", mFolder & "/Data/Current")
            Environment.SetEnvironmentVariable("GLOCALPATH", mFolder & "/Local")
            Environment.SetEnvironmentVariable("GSHAREDPATH", mFolder & "/Shared")
            Return mFolder
        End SyncLock
    End Function

End Module
