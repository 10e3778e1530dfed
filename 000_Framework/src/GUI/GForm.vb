Imports System.Windows.Forms
Imports GPLApplication

Namespace GUI

    ''' <summary>A program's main window: its caption names the application, the company and the user.</summary>
    Public Class GForm

        Public Frm As Form

        ''' <summary>Sets the caption "&lt;application title&gt; - &lt;company&gt; - &lt;user&gt;[ - &lt;more&gt;]".</summary>
        Public Sub Title(ByVal app As ApplicationEnum, ByVal company As String, ByVal user As String, ByVal more As String)
            Dim s As String = GetApplicationTitle(app) & " - " & company & " - " & user
            If more <> "" Then s = s & " - " & more
            Frm.Text = s
        End Sub

    End Class

End Namespace
