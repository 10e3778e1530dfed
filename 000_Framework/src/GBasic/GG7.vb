Imports Microsoft.Win32

Namespace GBasic

    ''' <summary>
    ''' The folders of an installation, kept as environment variables (G7PATH: the installation,
    ''' GPATH: the active season's data, GCURRENTPATH, GSHAREDPATH, GLOCALPATH: this machine's data).
    ''' A Set persists the variable in the user's environment (HKEY_CURRENT_USER\Environment, which
    ''' Mono keeps in its registry folder), so every program started later finds it; a variable of
    ''' the process's own environment comes first.
    ''' </summary>
    Public Module GG7

        Private Const EnvironmentKey As String = "Environment"

        Public Function GetPath(ByVal name As String) As String
            Dim v As String = System.Environment.GetEnvironmentVariable(name)
            If String.IsNullOrEmpty(v) Then
                Using k As RegistryKey = Registry.CurrentUser.OpenSubKey(EnvironmentKey)
                    If k IsNot Nothing Then v = CStr(k.GetValue(name, ""))
                End Using
            End If
            Return If(v, "")
        End Function

        Private Sub SetPath(ByVal name As String, ByVal path As String)
            Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(EnvironmentKey)
                k.SetValue(name, path)
            End Using
            System.Environment.SetEnvironmentVariable(name, path)
        End Sub

        Public Sub SetGPath(ByVal path As String)
            SetPath("GPATH", path)
        End Sub

        Public Sub SetGCurrentPath(ByVal path As String)
            SetPath("GCURRENTPATH", path)
        End Sub

        Public Sub SetGSharedPath(ByVal path As String)
            SetPath("GSHAREDPATH", path)
        End Sub

        ''' <summary>Where service packs for the installation are put: GSHAREDPATH\ServicePack.</summary>
        Public Function GetServicePackFolder() As String
            Return GetPath("GSHAREDPATH") & "\ServicePack"
        End Function

    End Module

End Namespace
