Imports System.Collections.Generic
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports BrilaRix
Imports GBasic
Imports Grid = C1.Win.C1TrueDBGrid.C1TrueDBGrid

''' <summary>
''' The analysers of shift files and of accounted cash states, opened as the admin host opens them
''' (GADM.ShowCSAnalyserList, ShowAccountAnalyser) and driven through their own controls, on the
''' sample: the shift of 15 January 2025 (DB\01\20250115\01-ADMIN-M1-D1-1.mdb: a transaction's
''' opening, two day passes sold, paid in cash, and three more: a refund, a sale on account, a free
''' pass; Status 3), its copy in DB\01\20250116 under the
''' name of position 2, and that shift accounted in GAccount (CashState Status 10).
''' </summary>
<Collection("Installation")>
Public Class AnalyserTest

    Private Shared ReadOnly Company As New GBString("01")

    ' columns of the shift-file list: file name, accounting check, comment
    Private Const LFILE As Integer = 2, LACCOUNT As Integer = 7, LCOMMENT As Integer = 8
    ' columns of the operations: reference, transaction or ticket label, comment
    Private Const DIREF As Integer = 3, DTRANSACTION As Integer = 7, DCOMMENT As Integer = 10
    ' columns of the accounted cash states: title, status, comment
    Private Const CTITLE As Integer = 3, CSTATUS As Integer = 5, CCOMMENT As Integer = 6

    <Fact>
    Public Sub ShiftFileListShowsAPeriodsShiftsAndFlagsTheOneWhoseNameDiffersFromItsContents()
        Dim host As GGAdmin = Admin.Start()
        host.IsCentral = False ' the accounting check: its own test
        Dim d As New FormDriver
        d.Add("frmCSAnalyserList", Sub(f)
                                       ' the current shifts first (none), then a day, then a period of two days
                                       Assert.Equal(New Object() {"Current", "2025 01 16", "2025 01 15"}, FormDriver.Find(Of ListBox)(f, "lstDates").Items.Cast(Of Object)().ToArray())
                                       FormDriver.Find(Of ListBox)(f, "lstDates").SelectedIndex = 1
                                       FormDriver.Click(f, "cmdPeriod")
                                       Dim g As Grid = FormDriver.Find(Of Grid)(f, "TDBGrid")
                                       Assert.Equal({"01-ADMIN-M1-D1-1", "01-ADMIN-M1-D1-2"}, Column(g, LFILE))
                                       Assert.Equal({"", "Position number differs from the file name (=1 ; 2 Required)"}, Column(g, LCOMMENT))
                                       Assert.False(Shown(g, 0) Or Shown(g, 1)) ' path and state
                                       Assert.NotEqual(Color.Red, CellStyle(g, 0, LFILE).ForeColor)
                                       Assert.Equal(Color.Red, CellStyle(g, 1, LFILE).ForeColor)
                                       ' the position, and the folder's day that is not the accounting date
                                       Dim bar As StatusStrip = FormDriver.Find(Of StatusStrip)(f, "MyStatusStrip")
                                       Assert.Equal("Err Found (2)", bar.Items("ToolStripStatusLabelError").Text)
                                       Assert.Equal("Total Turn Over : 80.00 EUR", bar.Items("ToolStripStatusLabelTurnOver").Text)
                                       f.Close()
                                   End Sub)
        d.Add("frmPeriod", Sub(f)
                               Dim dates() As DateTimePicker = f.Controls.OfType(Of DateTimePicker)().ToArray()
                               dates(0).Value = New Date(2025, 1, 15)
                               dates(1).Value = New Date(2025, 1, 16)
                               f.AcceptButton.PerformClick()
                           End Sub)
        Try
            d.Run(Sub() host.ShowCSAnalyserList(Company))
        Finally
            host.IsCentral = True
        End Try
    End Sub

    <Fact>
    Public Sub OnACentralInstallationAShiftFoundInAccountingMustBeMarkedAccounted()
        Dim host As GGAdmin = Admin.Start()
        Assert.True(host.InitGA(Company))
        Dim d As New FormDriver
        d.Add("frmCSAnalyserList", Sub(f)
                                       FormDriver.Find(Of ListBox)(f, "lstDates").SelectedIndex = 2
                                       Dim g As Grid = FormDriver.Find(Of Grid)(f, "TDBGrid")
                                       ' loaded into accounting (message 3-7), but its Status 3 lacks the accounted flag 8
                                       Assert.Equal({"Eloaded"}, Column(g, LACCOUNT))
                                       Assert.Equal({"In accounting, not marked accounted"}, Column(g, LCOMMENT))
                                       f.Close()
                                   End Sub)
        d.Run(Sub() host.ShowCSAnalyserList(Company))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheShiftFileOnceConfirmedAndListsWhatIsLeft()
        Dim host As GGAdmin = StartAsAdministrator()
        Dim shift As String = Admin.Native(GB.GPath & "\DB\01\20250116\01-ADMIN-M1-D1-2.mdb")
        Dim d As New FormDriver
        d.Add("frmCSAnalyserList", Sub(f)
                                       FormDriver.Find(Of ListBox)(f, "lstDates").SelectedIndex = 1
                                       FormDriver.Click(f, "cmdDelete")
                                       Assert.False(File.Exists(shift))
                                       Assert.Equal(0, FormDriver.Find(Of Grid)(f, "TDBGrid").RowCount)
                                       f.Close()
                                   End Sub)
        d.Add("MessageBoxForm", Sub(f) f.DialogResult = DialogResult.Yes)
        Try
            d.Run(Sub() host.ShowCSAnalyserList(Company))
        Finally
            host.Cashier = New GData.GCashier
            Admin.Reinstall(host)
        End Try
    End Sub

    <Fact>
    Public Sub OpenStartsTheProgramTheRegistryNamesForAccessWithTheShiftFile()
        Dim host As GGAdmin = StartAsAdministrator()
        Dim shift As String = GB.GPath & "\DB\01\20250115\01-ADMIN-M1-D1-1.mdb" ' as the list names it
        Dim d As New FormDriver
        d.Add("frmCSAnalyserList", Sub(f)
                                       FormDriver.Find(Of ListBox)(f, "lstDates").SelectedIndex = 2
                                       FormDriver.Click(f, "cmdOpen")
                                       f.Close()
                                   End Sub)
        Try
            d.Run(Sub() host.ShowCSAnalyserList(Company))
        Finally
            host.Cashier = New GData.GCashier
        End Try
        ' the MSAccess.exe stand-in, given the file (as a process's command line in /proc)
        Dim found As Integer = 0
        For i As Integer = 1 To 100
            For Each p As String In Directory.GetDirectories("/proc")
                Dim pid As Integer
                If Not Integer.TryParse(Path.GetFileName(p), pid) Then Continue For
                Try
                    Dim cmd As String = File.ReadAllText(p & "/cmdline")
                    If cmd.Contains("MSAccess.exe") AndAlso cmd.Contains(shift) Then found = pid
                Catch ex As Exception ' ended meanwhile
                End Try
            Next
            If found <> 0 Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.NotEqual(0, found)
        Process.GetProcessById(found).Kill()
    End Sub

    <Fact>
    Public Sub DetailOfAShiftFileListsItsOperationsAndFindsTheOneError()
        Dim host As GGAdmin = Admin.Start()
        Dim d As New FormDriver
        d.Add("frmCSAnalyserList", Sub(f)
                                       FormDriver.Find(Of ListBox)(f, "lstDates").SelectedIndex = 2
                                       FormDriver.Click(f, "cmdAnalyse")
                                       f.Close()
                                   End Sub)
        d.Add("frmCSAnalyserDetail", Sub(f)
                                         Dim g As Grid = Activate(f)
                                         ' newest first: each transaction's payment, sale and opening (the free sale of the fourth is not paid)
                                         Assert.Equal({"011", "010", "009", "008", "007", "006", "005", "004", "003", "002", "001"}, Column(g, DIREF))
                                         Assert.Equal({"Day pass", "Transaction 4", "Term payment", "Day pass", "Transaction 3                      (HOTEL)", "Cash", "Day pass", "Transaction 2", "Cash", "Day pass", "Transaction 1"}, Column(g, DTRANSACTION))
                                         ' balanced; but no transaction is opened after the last one
                                         Assert.Equal({"Last operation is not a transaction opening", "", "", "", "", "", "", "", "", "", ""}, Column(g, DCOMMENT))
                                         Assert.Equal("Err Found (1)", FormDriver.Find(Of StatusBar)(f, "StatusBar").Panels(0).Text)
                                         Assert.Equal(Color.Red, CellStyle(g, 0, DCOMMENT).ForeColor)
                                         Assert.Equal(Color.FromArgb(17, 145, 177), CellStyle(g, 10, DIREF).BackColor)
                                         g.CurrentCell = g.Rows(10).Cells(DIREF)
                                         FormDriver.Click(f, "cmdNextErr")
                                         Assert.Equal(0, g.CurrentCell.RowIndex)
                                         f.Close()
                                     End Sub)
        d.Run(Sub() host.ShowCSAnalyserList(Company))
    End Sub

    <Fact>
    Public Sub DetailChecksTheBalanceAndTheInventoryWhileItsBoxIsTicked()
        Dim host As GGAdmin = Admin.Start()
        Dim db As New GMDBDAO
        Assert.True(db.Init(GB.GPath & "\DB\01\20250115\01-ADMIN-M1-D1-1.mdb"))
        ' paid 30 for 40; a ticket the inventory lacks
        Assert.True(db.ExecuteQuery("UPDATE SOperation SET Amount=30 WHERE InternalRef=3") And db.ExecuteQuery("UPDATE SOperation SET TicketCode='WEEK' WHERE InternalRef=2"))
        db.Dispose()
        Dim d As New FormDriver
        d.Add("frmCSAnalyserList", Sub(f)
                                       FormDriver.Find(Of ListBox)(f, "lstDates").SelectedIndex = 2
                                       FormDriver.Click(f, "cmdAnalyse")
                                       f.Close()
                                   End Sub)
        d.Add("frmCSAnalyserDetail", Sub(f)
                                         Dim g As Grid = Activate(f)
                                         Assert.Equal({"Ticket not in the inventory", "Transaction not balanced"}, Column(g, DCOMMENT).Skip(9).ToArray())
                                         FormDriver.Find(Of CheckBox)(f, "chkCheckInventory").Checked = False
                                         FormDriver.Click(f, "cmdRefresh")
                                         Assert.Equal({"", "Transaction not balanced"}, Column(g, DCOMMENT).Skip(9).ToArray())
                                         f.Close()
                                     End Sub)
        Try
            d.Run(Sub() host.ShowCSAnalyserList(Company))
        Finally
            Admin.Reinstall(host)
        End Try
    End Sub

    <Fact>
    Public Sub DetailFlagsAnExemptedSaleWithNoSaleBeforeIt()
        Dim host As GGAdmin = Admin.Start()
        Dim db As New GMDBDAO
        Assert.True(db.Init(GB.GPath & "\DB\01\20250115\01-ADMIN-M1-D1-1.mdb"))
        ' the first day pass made an exempted sale, which must name a sale before it
        Assert.True(db.ExecuteQuery("UPDATE SOperation SET OperationType=" & CInt(GSale.GDeclaration.EOperation.EType_ExemptedSale) & " WHERE InternalRef=2"))
        db.Dispose()
        Dim d As New FormDriver
        d.Add("frmCSAnalyserList", Sub(f)
                                       FormDriver.Find(Of ListBox)(f, "lstDates").SelectedIndex = 2
                                       FormDriver.Click(f, "cmdAnalyse")
                                       f.Close()
                                   End Sub)
        d.Add("frmCSAnalyserDetail", Sub(f)
                                         Dim g As Grid = Activate(f)
                                         Assert.Equal("Invalid link quantity (=0); Linked ticket does not name its main sale", Column(g, DCOMMENT)(9))
                                         f.Close()
                                     End Sub)
        Try
            d.Run(Sub() host.ShowCSAnalyserList(Company))
        Finally
            Admin.Reinstall(host)
        End Try
    End Sub

    <Fact>
    Public Sub AccountAnalyserListsTheAccountedCashStatesAndAnalysesOne()
        Dim host As GGAdmin = Admin.Start()
        Assert.True(host.InitGA(Company))
        Dim d As New FormDriver
        d.Add("frmAccountAnalyser", Sub(f)
                                        Dim lst As ListBox = FormDriver.Find(Of ListBox)(f, "lstDates")
                                        Assert.Equal(New Object() {"2025 12 20", "2025 01 15"}, lst.Items.Cast(Of Object)().ToArray())
                                        lst.SelectedIndex = 1
                                        Dim g As Grid = FormDriver.Find(Of Grid)(f, "TDBGridCS")
                                        ' its shift file is there and it is closed (flag 2 of Status 10)
                                        Assert.Equal({"01-ADMIN-M1-D1-1"}, Column(g, CTITLE))
                                        Assert.Equal({"10"}, Column(g, CSTATUS))
                                        Assert.Equal({""}, Column(g, CCOMMENT))
                                        Assert.False(Shown(g, 0) Or Shown(g, 1) Or Shown(g, 2)) ' reference, state, level
                                        Assert.Equal(1, FormDriver.Find(Of StatusBar)(f, "StatusBar").Panels.Count) ' no error panel
                                        FormDriver.Click(f, "cmdCSAnalyse")
                                        f.Close()
                                    End Sub)
        d.Add("frmCSAnalyserDetail", Sub(f)
                                         Dim g As Grid = Activate(f)
                                         ' accounting holds no openings: a header is put above each transaction and after the last
                                         Assert.Equal({"007", "006", "006", "005", "004", "004", "003", "002", "001"}, Column(g, DIREF))
                                         Assert.Equal({"Transaction 4", "", "Transaction 3", "", "", "Transaction 2", "", "", "Transaction 1"}, Column(g, DTRANSACTION))
                                         Assert.Equal({"", "", "", "", "", "", "", "", ""}, Column(g, DCOMMENT))
                                         Assert.False(FormDriver.Find(Of Button)(f, "cmdNextErr").Enabled)
                                         f.Close()
                                     End Sub)
        d.Run(Sub() host.ShowAccountAnalyser(Company))
    End Sub

    <Fact>
    Public Sub AccountAnalyserDetailGoesBackFromTheFirstRowToTheLastError()
        Dim host As GGAdmin = Admin.Start()
        Assert.True(host.InitGA(Company))
        ' tickets the inventory lacks
        Assert.True(GAccount.GA.ExecuteQuery("UPDATE SaleOperation SET TicketCode='WEEK'"))
        Dim d As New FormDriver
        d.Add("frmAccountAnalyser", Sub(f)
                                        FormDriver.Find(Of ListBox)(f, "lstDates").SelectedIndex = 1
                                        FormDriver.Click(f, "cmdCSAnalyse")
                                        f.Close()
                                    End Sub)
        d.Add("frmCSAnalyserDetail", Sub(f)
                                         Dim g As Grid = Activate(f)
                                         ' the three day passes: the third row from the bottom the last one
                                         Assert.Equal({"", "Ticket not in the inventory", "", "", "Ticket not in the inventory", "", "", "Ticket not in the inventory", ""}, Column(g, DCOMMENT))
                                         g.CurrentCell = g.Rows(0).Cells(DIREF)
                                         FormDriver.Click(f, "cmdPreviousErr")
                                         Assert.Equal(7, g.CurrentCell.RowIndex)
                                         f.Close()
                                     End Sub)
        Try
            d.Run(Sub() host.ShowAccountAnalyser(Company))
        Finally
            Admin.Reinstall(host)
        End Try
    End Sub

    <Fact>
    Public Sub AccountAnalyserFlagsACashStateNotClosedOverOneWithoutItsShiftFile()
        Dim host As GGAdmin = Admin.Start()
        Assert.True(host.InitGA(Company))
        ' not closed (Status 8), and position 2: no shift file 01-ADMIN-M1-D1-2.mdb that day
        Assert.True(GAccount.GA.ExecuteQuery("UPDATE CashState SET Status=8, PositionNumber=2"))
        Dim d As New FormDriver
        d.Add("frmAccountAnalyser", Sub(f)
                                        FormDriver.Find(Of ListBox)(f, "lstDates").SelectedIndex = 0
                                        Dim g As Grid = FormDriver.Find(Of Grid)(f, "TDBGridCS")
                                        ' the critical comment, over the warning
                                        Assert.Equal({"Cash state not closed"}, Column(g, CCOMMENT))
                                        Assert.Equal(2, FormDriver.Find(Of StatusBar)(f, "StatusBar").Panels.Count) ' the error panel
                                        f.Close()
                                    End Sub)
        Try
            d.Run(Sub() host.ShowAccountAnalyser(Company))
        Finally
            Admin.Reinstall(host)
        End Try
    End Sub

    ''' <summary>006 started, its user the administrator, who may open, delete and save the files.</summary>
    Private Shared Function StartAsAdministrator() As GGAdmin
        Dim host As GGAdmin = Admin.Start()
        Assert.True(GData.GD.Connect(Company, New GBString("ADMIN"), New GBString("admin"), True, host.Cashier, host.CashDesk), GB.Error.ToString())
        Return host
    End Function

    ''' <summary>The texts of a grid's column, row by row.</summary>
    Private Shared Function Column(ByVal g As Grid, ByVal col As Integer) As String()
        Return Enumerable.Range(0, g.RowCount).Select(Function(r) CStr(g.Rows(r).Cells(col).FormattedValue)).ToArray()
    End Function

    Private Shared Function Shown(ByVal g As DataGridView, ByVal col As Integer) As Boolean
        Return g.Columns(col).Visible
    End Function

    ''' <summary>The style a cell is drawn with (after the form's FetchCellStyle).</summary>
    Private Shared Function CellStyle(ByVal g As Grid, ByVal row As Integer, ByVal col As Integer) As DataGridViewCellStyle
        Dim e As New DataGridViewCellFormattingEventArgs(col, row, g.Rows(row).Cells(col).Value, GetType(String), New DataGridViewCellStyle)
        GetType(DataGridView).GetMethod("OnCellFormatting", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(g, {e})
        Return e.CellStyle
    End Function

    ''' <summary>
    ''' The detail window made active, as a window manager does when it comes up (Xvfb has none):
    ''' it then analyses; its grid.
    ''' </summary>
    Private Shared Function Activate(ByVal f As Form) As Grid
        GetType(Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
        Return FormDriver.Find(Of Grid)(f, "TDBGrid")
    End Function

    ''' <summary>
    ''' Drives the windows a test opens modally: each step runs, from the window's message loop,
    ''' once a window of its form's class is the last one open; a step that opens another window
    ''' goes on when that one closes. A failing step, or a window no step is for within 20 seconds,
    ''' closes the windows and fails the run.
    ''' </summary>
    Friend Class FormDriver

        Private ReadOnly mSteps As New Queue(Of KeyValuePair(Of String, Action(Of Form)))
        Private WithEvents mTimer As New Timer With {.Interval = 100}
        Private mError As Exception
        Private mWaited As Integer

        Public Sub Add(ByVal formClass As String, ByVal [step] As Action(Of Form))
            mSteps.Enqueue(New KeyValuePair(Of String, Action(Of Form))(formClass, [step]))
        End Sub

        ''' <summary>Opens the windows (show) and runs the steps on them.</summary>
        Public Sub Run(ByVal show As Action)
            mTimer.Start()
            Try
                show()
            Finally
                mTimer.Stop()
            End Try
            If mError IsNot Nothing Then Throw New Exception(mError.Message, mError)
            Assert.Empty(mSteps)
        End Sub

        Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mTimer.Tick
            If Application.OpenForms.Count = 0 Then Return
            Dim top As Form = Application.OpenForms(Application.OpenForms.Count - 1)
            mWaited += 1
            If mSteps.Count > 0 AndAlso top.GetType().Name = mSteps.Peek().Key Then
                mWaited = 0
                ' not in this tick: a step that opens a window would hold the timer
                Dim [step] As Action(Of Form) = mSteps.Dequeue().Value
                top.BeginInvoke(New MethodInvoker(Sub() RunStep([step], top)))
            ElseIf mWaited > 200 Then
                If mError Is Nothing Then mError = New TimeoutException("No step for the window " & top.GetType().Name & " (" & top.Text & ")")
                CloseAll()
            End If
        End Sub

        Private Sub RunStep(ByVal [step] As Action(Of Form), ByVal f As Form)
            Try
                [step](f)
            Catch ex As Exception
                If mError Is Nothing Then mError = ex
                CloseAll()
            End Try
        End Sub

        Private Sub CloseAll()
            mSteps.Clear()
            For i As Integer = Application.OpenForms.Count - 1 To 0 Step -1
                Application.OpenForms(i).Close()
            Next
        End Sub

        ''' <summary>The control of that name on the window.</summary>
        Public Shared Function Find(Of T As Control)(ByVal f As Form, ByVal name As String) As T
            Return DirectCast(f.Controls.Find(name, True)(0), T)
        End Function

        ''' <summary>Clicks the window's button of that name (it must be enabled).</summary>
        Public Shared Sub Click(ByVal f As Form, ByVal name As String)
            Dim b As Button = Find(Of Button)(f, name)
            Assert.True(b.Enabled And b.Visible, name & " is not enabled")
            b.PerformClick()
        End Sub

    End Class

End Class
