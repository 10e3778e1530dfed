Imports System.Windows.Forms
Imports GBasic

Namespace GUI

    ''' <summary>Shows an error (GB.Error or a component's own) to the user in a message box.</summary>
    Public Class GErrorMessage

        ''' <summary>
        ''' Shows the error's text, after text when one is given; with details, also where it
        ''' happened (class and method) and what goes with it (info, details, number). The icon
        ''' follows the error's level.
        ''' </summary>
        Public Shared Sub Display(ByVal err As GError, Optional ByVal details As Boolean = False, Optional ByVal text As String = "")
            Dim s As String = err.message.Message
            If text <> "" Then s = text & vbCrLf & s
            If details Then
                s &= vbCrLf & vbCrLf & err.Class & "." & err.Method
                If err.Info <> "" Then s &= vbCrLf & err.Info
                If err.Details <> "" Then s &= vbCrLf & err.Details
                If err.ErrNumber <> 0 Then s &= vbCrLf & "#" & err.ErrNumber
            End If
            Dim icon As MessageBoxIcon
            Select Case err.Level
                Case GBasic.GDeclaration.EErrorLevel.EErrorInfo
                    icon = MessageBoxIcon.Information
                Case GBasic.GDeclaration.EErrorLevel.Alert
                    icon = MessageBoxIcon.Warning
                Case Else
                    icon = MessageBoxIcon.Error
            End Select
            MessageBox.Show(s, Application.ProductName, MessageBoxButtons.OK, icon)
        End Sub

    End Class

End Namespace
