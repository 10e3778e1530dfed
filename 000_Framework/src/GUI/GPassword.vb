Imports System.Windows.Forms

Namespace GUI

    ''' <summary>Asks a user's password: AskWithLogin shows the login and takes the password typed under it.</summary>
    Public Class GPassword

        Public Login As String = ""
        Public Password As String = ""
        ''' <summary>True when the user closed the question without OK.</summary>
        Public canceled As Boolean

        Public Sub AskWithLogin()
            Using f As New frmPassword(Login)
                canceled = f.ShowDialog() <> DialogResult.OK
                If Not canceled Then Password = f.Password
            End Using
        End Sub

    End Class

End Namespace
