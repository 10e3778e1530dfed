Imports System.Drawing
Imports System.Windows.Forms

Namespace GUI

    ''' <summary>The dialog of GPassword.AskWithLogin: the login (read only) and the password.</summary>
    Friend Class frmPassword
        Inherits Form

        ''' <summary>
        ''' The field lives beyond the constructor so that Password can still read the typed text
        ''' once ShowDialog has returned, and each typed character shows as *.
        ''' </summary>
        Private ReadOnly txtPassword As New TextBox With {.Location = New Point(100, 44), .Size = New Size(180, 23), .PasswordChar = "*"c}

        Public Sub New(ByVal login As String)
            Text = "Password"
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            ClientSize = New Size(300, 120)
            Dim lblLogin As New Label With {.Text = "Login", .Location = New Point(12, 15), .Size = New Size(85, 20)}
            ' The login is shown read-only and left out of the tab order, so Tab moves only
            ' between the password and the two buttons.
            Dim txtLogin As New TextBox With {.Text = login, .ReadOnly = True, .TabStop = False, .Location = New Point(100, 12), .Size = New Size(180, 23)}
            Dim lblPassword As New Label With {.Text = "Password", .Location = New Point(12, 47), .Size = New Size(85, 20)}
            ' Because each button carries a DialogResult, a click closes the modal dialog with
            ' that result; AcceptButton and CancelButton also map Enter to OK and Esc to Cancel.
            Dim cmdOK As New Button With {.Text = "OK", .Location = New Point(124, 82), .DialogResult = DialogResult.OK}
            Dim cmdCancel As New Button With {.Text = "Cancel", .Location = New Point(205, 82), .DialogResult = DialogResult.Cancel}
            Controls.AddRange(New Control() {lblLogin, txtLogin, lblPassword, txtPassword, cmdOK, cmdCancel})
            AcceptButton = cmdOK
            CancelButton = cmdCancel
            ' Typing goes straight into the password box when the dialog opens.
            ActiveControl = txtPassword
        End Sub

        Public ReadOnly Property Password() As String
            Get
                ' This returns the text whatever button closed the dialog, so the caller checks
                ' the DialogResult first.
                Return txtPassword.Text
            End Get
        End Property

    End Class

End Namespace
