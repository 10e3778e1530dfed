Imports System.Windows.Forms

''' <summary>
''' Stand-in for MSAccess.exe: shows the database file it is given (an Access file is an SQLite file
''' here): its name in the caption, and its tables with their numbers of rows.
''' </summary>
Module MSAccess

    Sub Main(ByVal args As String())
        Dim file As String = String.Join(" ", args)
        Dim list As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}
        Try
            Using db As SqlStandIn.SqliteDb = SqlStandIn.SqliteDb.Open(file, SqlStandIn.Dialect.Jet)
                For Each table As String In db.TableNames()
                    list.Items.Add(table & " (" & CStr(db.Query("SELECT COUNT(*) FROM [" & table & "]").Rows(0)(0)) & ")")
                Next
            End Using
        Catch ex As Exception
            list.Items.Add(ex.Message)
        End Try
        Dim window As New Form With {.Text = IO.Path.GetFileName(SqlStandIn.SqliteDb.NativePath(file)) & " - Microsoft Access"}
        window.Controls.Add(list)
        Application.Run(window)
    End Sub

End Module
