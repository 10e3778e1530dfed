Imports System.IO

Namespace GBasic

    ''' <summary>
    ''' A text log: Init names the file (creating its folder), each Log appends one text, dated or
    ''' not, ending the line or not; Reset empties the file. Lines go straight to the file, so
    ''' CloseLog only ends the use of it.
    ''' </summary>
    Public Class GLogFile

        Private mPath As String = ""

        ''' <summary>Names the log file and creates its folder; a relative name is under the current folder.</summary>
        Public Function Init(ByVal path As String) As Boolean
            mPath = path
            Dim folder As String = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(path))
            Return GBGlobal.GB.MakeDirectory(folder)
        End Function

        ''' <summary>Appends text, after the date and time when withDate, and a line end when endLine.</summary>
        Public Function Log(ByVal text As String, ByVal withDate As Boolean, ByVal endLine As Boolean) As Boolean
            If mPath = "" Then Return False
            Dim s As String = text
            If withDate Then s = Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & s
            If endLine Then s &= vbCrLf
            Try
                File.AppendAllText(mPath, s)
                Return True
            Catch ex As IOException
                GBGlobal.GB.Error.InitWithString(ex.Message, GDeclaration.EErrorLevel.EError, "GLogFile", "Log", mPath)
                Return False
            End Try
        End Function

        ''' <summary>Empties the log file.</summary>
        Public Sub Reset()
            If mPath <> "" Then File.WriteAllText(mPath, "")
        End Sub

        ''' <summary>Ends the use of the file; a later Log needs a new Init.</summary>
        Public Sub CloseLog()
            mPath = ""
        End Sub

    End Class

End Namespace
