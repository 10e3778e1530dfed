Imports System.Windows.Forms

Namespace GUI

    ''' <summary>File and folder choosers of the programs.</summary>
    Public Class GGUI

        ''' <summary>
        ''' Lets the user pick a picture file, starting from fileName; the chosen path is written
        ''' back to fileName. False when the user cancels (fileName is left as it was).
        ''' </summary>
        Public Shared Function PicBrowser(ByRef fileName As String) As Boolean
            Using d As New OpenFileDialog
                d.Filter = "Pictures (*.bmp;*.jpg;*.jpeg;*.gif;*.png;*.ico)|*.bmp;*.jpg;*.jpeg;*.gif;*.png;*.ico|All files (*.*)|*.*"
                d.FileName = fileName
                If d.ShowDialog() <> DialogResult.OK Then Return False
                fileName = d.FileName
            End Using
            Return True
        End Function

        ''' <summary>Lets the user pick a folder under the given title; "" when the user cancels.</summary>
        Public Shared Function ShowFolders(ByVal title As String) As String
            Using d As New FolderBrowserDialog
                d.Description = title
                If d.ShowDialog() <> DialogResult.OK Then Return ""
                Return d.SelectedPath
            End Using
        End Function

    End Class

End Namespace
