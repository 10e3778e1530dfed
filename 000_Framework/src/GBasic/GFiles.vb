Imports System.IO

Namespace GBasic

    ''' <summary>Jobs on the files of a folder as a whole.</summary>
    Public Class GFiles

        ''' <summary>
        ''' Moves everything in folder source (files and sub-folders) into folder destination,
        ''' which is created; source stays, empty. False (GB.Error filled) on the first failure.
        ''' </summary>
        Public Function Move(ByVal source As String, ByVal destination As String) As Boolean
            source = GGBasic.NativePath(source)
            destination = GGBasic.NativePath(destination)
            If Not GBGlobal.GB.MakeDirectory(destination) Then Return False
            Try
                For Each f As String In Directory.GetFiles(source)
                    File.Move(f, Path.Combine(destination, Path.GetFileName(f)))
                Next
                For Each d As String In Directory.GetDirectories(source)
                    Directory.Move(d, Path.Combine(destination, Path.GetFileName(d)))
                Next
                Return True
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                GBGlobal.GB.Error.InitWithString(ex.Message, GDeclaration.EErrorLevel.EError, "GFiles", "Move", source)
                Return False
            End Try
        End Function

    End Class

End Namespace
