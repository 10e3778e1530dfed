Imports System.IO

Namespace GBasic

    ''' <summary>
    ''' A drive (Value: "A:\", a folder standing for a removable disk, or the first characters of a
    ''' path): whether it is remote, and whether it can be used, asking for the disk until it is there
    ''' or the user gives up.
    ''' </summary>
    Public Class GDrive

        Public Value As String = ""

        Public ReadOnly Property IsRemote() As Boolean
            Get
                Return GBGlobal.GB.PathIsRemote(Value)
            End Get
        End Property

        ''' <summary>
        ''' True when the drive is there (writable with testWrite, removable with mustBeRemovable).
        ''' Otherwise, with askDisk, the user is asked to insert the disk and may retry.
        ''' </summary>
        Public Function IsAccessible(ByVal testWrite As Boolean, ByVal askDisk As Boolean, ByVal mustBeRemovable As Boolean) As Boolean
            Do
                If Usable(testWrite, mustBeRemovable) Then Return True
                If Not askDisk Then Exit Do
            Loop While MsgBox("Insert the disk in drive " & Value, MsgBoxStyle.RetryCancel Or MsgBoxStyle.Exclamation) = MsgBoxResult.Retry
            GBGlobal.GB.Error.InitWithString("Drive not accessible", GDeclaration.EErrorLevel.EError, "GDrive", "IsAccessible", Value)
            Return False
        End Function

        ''' <summary>The folder Value names, or the root of the path it begins (as Left(path, 3) gives).</summary>
        Private Function Folder() As String
            Dim v As String = GGBasic.NativePath(Value)
            If Directory.Exists(v) OrElse v = "" Then Return v
            Return Path.GetPathRoot(v)
        End Function

        Private Function Usable(ByVal testWrite As Boolean, ByVal mustBeRemovable As Boolean) As Boolean
            Dim f As String = Folder()
            If f = "" OrElse Not Directory.Exists(f) Then Return False
            If mustBeRemovable AndAlso New DriveInfo(f).DriveType <> DriveType.Removable Then Return False
            If Not testWrite Then Return True
            Dim probe As String = Path.Combine(f, "~gdrive.tmp")
            Try
                File.WriteAllText(probe, "")
                File.Delete(probe)
                Return True
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                Return False
            End Try
        End Function

    End Class

End Namespace
