Imports Microsoft.Win32

Namespace GBasic

    ''' <summary>A key of the registry (hive Hkey, key Path) and the reading of its values.</summary>
    Public Class GRegistry

        Public Hkey As GDeclaration.HKEY_REGISTRY
        Public Path As String = ""

        ''' <summary>The text of value name ("" for the key's default value); False when the key or value is missing.</summary>
        Public Function ReadString(ByVal name As String, ByRef value As String) As Boolean
            Using hive As RegistryKey = RegistryKey.OpenBaseKey(CType(Hkey, RegistryHive), RegistryView.Default)
                Using k As RegistryKey = hive.OpenSubKey(Path)
                    If k Is Nothing Then Return False
                    Dim v As Object = k.GetValue(name)
                    If v Is Nothing Then Return False
                    value = CStr(v)
                    Return True
                End Using
            End Using
        End Function

    End Class

End Namespace
