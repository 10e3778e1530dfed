Imports System.Diagnostics

Namespace GBasic

    ''' <summary>The help file of a program (FileName) and its display in the system's viewer.</summary>
    Public Class GMHelp

        Public FileName As String = ""

        ''' <summary>
        ''' Opens FileName with the program the system gives for it (the window handle of the caller
        ''' is not needed by that viewer). False, with GB.Error filled, when it cannot be opened.
        ''' </summary>
        Public Function Display(ByVal ownerHandle As Integer) As Boolean
            Try
                Process.Start(New ProcessStartInfo(GGBasic.NativePath(FileName)) With {.UseShellExecute = True})
                Return True
            Catch ex As Exception When TypeOf ex Is ComponentModel.Win32Exception OrElse TypeOf ex Is IO.FileNotFoundException OrElse TypeOf ex Is InvalidOperationException
                GBGlobal.GB.Error.InitWithString(ex.Message, GDeclaration.EErrorLevel.EError, "GMHelp", "Display", FileName)
                Return False
            End Try
        End Function

    End Class

End Namespace
