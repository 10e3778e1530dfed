Imports System.IO
Imports System.Xml.Serialization

Namespace GBasicCS

    ''' <summary>
    ''' A trace source: lines "yyyy-MM-dd HH:mm:ss.fff [level] text" appended to
    ''' G7Path\log\&lt;source&gt;.log, those up to the source's level only. The level is
    ''' G7Path\GTrace.ini [Trace] &lt;source&gt;= (a TraceLevel number or name), Info when unset.
    ''' It needs no GB.Init, so a module may build it at start; without an installation (G7PATH) it
    ''' writes nothing.
    ''' </summary>
    Public Class GTrace

        Private Shared ReadOnly Lock As New Object
        Private Shared ReadOnly LevelNames() As String = {"Off", "Error", "Warning", "Info", "Verbose", "Everything"}
        Private ReadOnly mSource As TraceSourceEnum

        Public Sub New(ByVal source As TraceSourceEnum)
            mSource = source
        End Sub

        ''' <summary>The file the lines go to.</summary>
        Public ReadOnly Property TraceFilename() As String
            Get
                Return Global.GBasic.GG7.GetPath("G7PATH") & "\log\" & mSource.ToString() & ".log"
            End Get
        End Property

        ''' <summary>Whether lines of level are written.</summary>
        Public Function IsTraceEnabled(ByVal level As TraceLevel) As Boolean
            Dim setting As String = ""
            Dim max As TraceLevel = TraceLevel.Info
            If Global.GBasic.GG7.GetPath("G7PATH") = "" Then Return False ' no installation: nothing is traced
            Call New Global.GBasic.GConfig(Global.GBasic.GG7.GetPath("G7PATH") & "\GTrace.ini").ReadString("Trace", mSource.ToString(), "", setting)
            If setting <> "" Then [Enum].TryParse(setting, True, max)
            Return level <> TraceLevel.Off AndAlso level <= max
        End Function

        ''' <summary>Writes text, or String.Format(text, args) when args are given.</summary>
        Public Sub Print(ByVal level As TraceLevel, ByVal text As String, ByVal ParamArray args() As Object)
            If Not IsTraceEnabled(level) Then Exit Sub
            If args IsNot Nothing AndAlso args.Length > 0 Then text = String.Format(text, args)
            Dim file As String = Global.GBasic.GGBasic.NativePath(TraceFilename)
            SyncLock Lock
                Directory.CreateDirectory(Path.GetDirectoryName(file))
                IO.File.AppendAllText(file, Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & " [" & LevelNames(level) & "] " & text & Environment.NewLine)
            End SyncLock
        End Sub

        ''' <summary>Writes text followed by the object as XML (its ToString when it does not serialise).</summary>
        Public Sub PrintObject(ByVal level As TraceLevel, ByVal text As String, ByVal obj As Object)
            If Not IsTraceEnabled(level) Then Exit Sub
            Dim shown As String
            Try
                Using w As New StringWriter
                    Dim s As New XmlSerializer(obj.GetType())
                    s.Serialize(w, obj)
                    shown = w.ToString()
                End Using
            Catch ex As InvalidOperationException
                shown = obj.ToString()
            End Try
            Print(level, text & shown)
        End Sub

    End Class

End Namespace
