Imports System.Drawing
Imports System.Windows.Forms
Imports GPLApplication

Namespace GUI

    ''' <summary>The splash GU.ShowSplash shows while a program starts: the application's icon and name.</summary>
    Friend Class frmSplash
        Inherits Form

        Public Sub New(ByVal app As ApplicationEnum)
            Dim a As New GGPLApplication
            ' The window has no border and stays on top of other windows while the program starts.
            FormBorderStyle = FormBorderStyle.None
            StartPosition = FormStartPosition.CenterScreen
            ShowInTaskbar = False
            TopMost = True
            ClientSize = New Size(360, 120)
            Dim pic As New PictureBox With {.Location = New Point(20, 44), .Size = New Size(32, 32), .SizeMode = PictureBoxSizeMode.StretchImage}
            Dim ico As Icon = a.GetApplicationIcon(app)
            ' GetApplicationIcon may return Nothing; the picture box is then left empty. Otherwise
            ' the icon is turned into a bitmap, scaled to 32 by 32.
            If ico IsNot Nothing Then pic.Image = ico.ToBitmap()
            ' The name is set in the form's own font family at 18 point bold.
            Dim lbl As New Label With {.Text = a.GetApplicationName(app), .Location = New Point(70, 20), .Size = New Size(270, 80),
                .TextAlign = ContentAlignment.MiddleLeft, .Font = New Font(Font.FontFamily, 18, FontStyle.Bold)}
            Controls.Add(pic)
            Controls.Add(lbl)
        End Sub

    End Class

End Namespace
