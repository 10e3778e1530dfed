''' <summary>
''' Stand-in for Notepad (Windows' text viewer), which 006 starts as "Notepad &lt;file&gt;": a window
''' showing the text of the file given, read only, until it is closed.
''' </summary>
Module Notepad

    Function Main(ByVal args As String()) As Integer
        ' the code's path, in Windows' form, as this system names it
        Dim file As String = String.Join(" ", args).Replace("\"c, IO.Path.DirectorySeparatorChar)
        Dim view As New TextBox With {.Multiline = True, .ReadOnly = True, .WordWrap = False, .ScrollBars = ScrollBars.Both,
                                      .Dock = DockStyle.Fill, .Font = New Font(FontFamily.GenericMonospace, 9)}
        Try
            view.Text = IO.File.ReadAllText(file)
        Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is UnauthorizedAccessException
            view.Text = ex.Message
        End Try
        Dim window As New Form With {.Text = IO.Path.GetFileName(file) & " - Notepad", .ClientSize = New Size(640, 480)}
        window.Controls.Add(view)
        Application.Run(window)
        Return 0
    End Function

End Module
