Imports System.Diagnostics

Namespace GBasic

    ''' <summary>GB.FSystem: what the parts ask of the operating system (waits, processes, names, folders).</summary>
    Public Class GFSystem

        Public Sub Sleep(ByVal milliseconds As Integer)
            Threading.Thread.Sleep(milliseconds)
        End Sub

        ''' <summary>Waits until the process of the given id (what Shell returns) has ended.</summary>
        Public Sub WaitForEndOfProcess(ByVal processId As Integer)
            Dim p As Process
            Try
                p = Process.GetProcessById(processId)
            Catch ex As ArgumentException
                Exit Sub ' already ended
            End Try
            p.WaitForExit()
        End Sub

        ''' <summary>Milliseconds since the machine started.</summary>
        Public Function GetTickCount() As Integer
            Return Environment.TickCount
        End Function

        ''' <summary>The system's temporary folder, without a closing separator.</summary>
        Public Function GetTempDir() As String
            Return IO.Path.GetTempPath().TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar)
        End Function

        Public Function GetComputerName() As String
            Return Environment.MachineName
        End Function

        ''' <summary>
        ''' The program running under that name, as a handle for CloseWindow (its process id), 0 when
        ''' none runs.
        ''' </summary>
        Public Function FindWindowByName(ByVal name As String) As Integer
            For Each p As Process In Process.GetProcessesByName(name)
                Return p.Id
            Next
            ' a program run by Mono is a process of mono: its command line (Linux's /proc) names the program
            For Each p As Process In Process.GetProcesses()
                Dim args() As String = {}
                Try
                    args = IO.File.ReadAllText("/proc/" & p.Id & "/cmdline").Split(ChrW(0))
                Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is UnauthorizedAccessException
                End Try
                If args.Skip(1).Any(Function(a) String.Equals(IO.Path.GetFileName(a), name & ".exe", StringComparison.OrdinalIgnoreCase)) Then Return p.Id
            Next
            Return 0
        End Function

        ''' <summary>Asks the program found by FindWindowByName to close its window, ends it when it has none.</summary>
        Public Sub CloseWindow(ByVal handle As Integer)
            Dim p As Process
            Try
                p = Process.GetProcessById(handle)
            Catch ex As ArgumentException
                Exit Sub ' already ended
            End Try
            If Not p.CloseMainWindow() Then p.Kill()
        End Sub

    End Class

End Namespace
