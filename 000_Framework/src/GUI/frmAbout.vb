Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports GPLApplication

Namespace GUI

    ''' <summary>The About box of GU.ShowAbout: the application's icon, name, title and version.</summary>
    Friend Class frmAbout
        Inherits Form

        ''' <summary>
        ''' Builds the whole box in code: the caption and icon come from GGPLApplication for app,
        ''' and the label stacks the name, the title and the entry assembly's version on three
        ''' lines.
        ''' </summary>
        Public Sub New(ByVal app As ApplicationEnum)
            Dim a As New GGPLApplication
            Text = a.GetApplicationTitle(app)
            Icon = a.GetApplicationIcon(app)
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            ClientSize = New Size(320, 130)
            Dim pic As New PictureBox With {.Location = New Point(16, 16), .Size = New Size(32, 32), .SizeMode = PictureBoxSizeMode.StretchImage}
            ' The application may have no icon; the picture then stays empty instead of calling
            ' ToBitmap on Nothing.
            If Icon IsNot Nothing Then pic.Image = Icon.ToBitmap()
            Dim lbl As New Label With {.Location = New Point(64, 16), .Size = New Size(240, 60),
                .Text = a.GetApplicationName(app) & vbCrLf & a.GetApplicationTitle(app) & vbCrLf & "Version " & Assembly.GetEntryAssembly().GetName().Version.ToString()}
            Dim ok As New Button With {.Text = "OK", .Location = New Point(230, 92), .DialogResult = DialogResult.OK}
            Controls.AddRange(New Control() {pic, lbl, ok})
            ' OK is both the accept and the cancel button, so Enter and Escape each close the box
            ' with OK and end the ShowDialog in GU.ShowAbout.
            AcceptButton = ok
            CancelButton = ok
        End Sub

    End Class

End Namespace
