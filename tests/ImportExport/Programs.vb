Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' 004 and 005 started as their users start them: in this process, their own init, login form and
''' main window on the shared installation; or as programs with a command line, on an installation of
''' their own.
''' </summary>
Friend Module Programs

    ''' <summary>A control of a form (the designer's field of that name).</summary>
    Public Function Item(ByVal frm As Object, ByVal name As String) As Object
        Return CallByName(frm, name, CallType.Get)
    End Function

    ''' <summary>
    ''' The program's interactive start (GGUIImport / GGUIExport Init) and its login form filled and
    ''' confirmed (sample company 01); the login form afterwards (closed when the login succeeded).
    ''' </summary>
    Public Function Login(ByVal part As String, ByVal user As String, ByVal password As String) As Form
        Installation.Use()
        Dim asm As Assembly = Assembly.Load(part)
        Dim ui As Object = Activator.CreateInstance(asm.GetType(part & ".GGUI" & part.Substring(4)), True)
        Assert.True(CBool(CallByName(ui, "Init", CallType.Method)), GBasic.GB.Error.ToString())
        asm.GetType(part & ".GGlobal").GetField("UI").SetValue(Nothing, ui)
        Dim frm As Form = CType(Activator.CreateInstance(asm.GetType(part & ".frmConnect"), True), Form)
        frm.Show()
        ' the test's command line is not empty: the form leaves the company list unfilled, the company is typed
        Item(frm, "GcmbCompany").Text = "01"
        Item(frm, "mskUserCode").Text = user
        Item(frm, "mskPassword").Text = password
        CType(Item(frm, "cmdOK"), Button).PerformClick()
        Return frm
    End Function

    ''' <summary>The program's main window, shown.</summary>
    Public Function MainWindow(ByVal part As String) As Form
        Dim frm As Form = CType(Assembly.Load(part).GetType(part & ".frmMain").GetProperty("DefInstance").GetValue(Nothing), Form)
        frm.Show()
        Application.DoEvents()
        Return frm
    End Function

    ''' <summary>Closes the main window and the lists inside it without the question (as when the dongle unloads it).</summary>
    Public Sub CloseMainWindow(ByVal frm As Form)
        frm.GetType().GetField("bUnloadBecauseDongle", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, True)
        frm.Close()
        frm.GetType().GetField("bUnloadBecauseDongle", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, False)
    End Sub

    ''' <summary>Closes, from another thread, the next message box; the text it showed.</summary>
    Public Function CloseNextBox(ByVal action As Action) As String
        Dim text As String = Nothing
        Dim closer As New Thread(
            Sub()
                For i As Integer = 1 To 100
                    Thread.Sleep(100)
                    For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                        Dim field As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        If field IsNot Nothing Then
                            text = CStr(field.GetValue(f))
                            f.BeginInvoke(New MethodInvoker(AddressOf f.Close))
                            Exit Sub
                        End If
                    Next
                Next
            End Sub) With {.IsBackground = True}
        closer.Start()
        action()
        closer.Join()
        Return text
    End Function

    ''' <summary>Answers, from another thread, the next input boxes with those texts (OK).</summary>
    Public Sub AnswerInputBoxes(ByVal ParamArray answers As String())
        Dim answerer As New Thread(
            Sub()
                Dim n As Integer = 0
                Dim last As Form = Nothing
                For i As Integer = 1 To 200
                    Thread.Sleep(100)
                    For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                        If f IsNot last AndAlso f.AcceptButton IsNot Nothing AndAlso Not TypeOf f Is GUI.frmDefinitionList Then
                            Dim box As TextBox = f.Controls.OfType(Of TextBox)().FirstOrDefault()
                            If box Is Nothing Then Continue For
                            Dim answer As String = answers(n)
                            f.BeginInvoke(New MethodInvoker(Sub()
                                                                box.Text = answer
                                                                CType(f.AcceptButton, Button).PerformClick()
                                                            End Sub))
                            last = f
                            n += 1
                            If n = answers.Length Then Exit Sub
                        End If
                    Next
                Next
            End Sub) With {.IsBackground = True}
        answerer.Start()
    End Sub

    ''' <summary>A row typed into the grid of a definition list as a user does: its new row entered, its cells set, the row left.</summary>
    Public Sub TypeNewRow(ByVal list As GUI.frmDefinitionList, ByVal ParamArray values As Object())
        Dim grid As DataGridView = list.Controls.OfType(Of DataGridView)().Single()
        grid.CurrentCell = grid.Rows(grid.NewRowIndex).Cells(0)
        Dim row As DataGridViewRow = grid.CurrentRow
        For i As Integer = 0 To values.Length - 1
            grid.CurrentCell = row.Cells(i)
            row.Cells(i).Value = values(i)
        Next
        grid.CurrentCell = grid.Rows(0).Cells(0)
    End Sub

    ''' <summary>A fresh installation in a folder of its own.</summary>
    Public Function NewInstallation() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "gbie-" & Guid.NewGuid().ToString("N"))
        Installation.RunScript(Path.Combine(Installation.RepoRoot, "sample", "setup"), """" & folder & """", Path.Combine(folder, "home"))
        Return folder
    End Function

    ''' <summary>Runs the program (beside the tests) with that command line on the installation in folder, to its end.</summary>
    Public Sub RunProgram(ByVal exe As String, ByVal args As String, ByVal folder As String)
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, exe) & """ " & args) With {.UseShellExecute = False}
        info.EnvironmentVariables("HOME") = Path.Combine(folder, "home")
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("G7PATH") = folder & "/G7"
        info.EnvironmentVariables("GPATH") = folder & "/Data/Current"
        info.EnvironmentVariables("GCURRENTPATH") = folder & "/Data/Current"
        info.EnvironmentVariables("GLOCALPATH") = folder & "/Local"
        info.EnvironmentVariables("GSHAREDPATH") = folder & "/Shared"
        Using p As Process = Process.Start(info)
            Assert.True(p.WaitForExit(60000), exe & " " & args & " did not end")
        End Using
    End Sub

    ''' <summary>One value of an SQL statement on a database file (an SQLite file, as every database of the installation).</summary>
    Public Function Sql(ByVal file As String, ByVal statement As String) As Object
        Using c As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & file)
            c.Open()
            Using cmd As Mono.Data.Sqlite.SqliteCommand = c.CreateCommand()
                cmd.CommandText = statement
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

End Module
