Imports System.IO
Imports BrilaRix
Imports GBasic

''' <summary>
''' Forced unlocks: the accounting database's cash states, and the shifts of a day (the sample's
''' shift of 15 January 2025 is stopped and still locked, Status 3).
''' </summary>
<Collection("Installation")>
Public Class LockTest

    ''' <summary>
    ''' Every lock test works on company 01 and 15 January 2025, the day whose folder ShiftFile
    ''' points into.
    ''' </summary>
    Private Shared ReadOnly Company As New GBString("01")
    Private Shared ReadOnly Day As New GBDate(New Date(2025, 1, 15))

    ''' <summary>
    ''' Builds the path of one shift database in company 01's folder for 20250115, so that the desk
    ''' is the only part that varies; "D1" names the sample's stopped shift.
    ''' </summary>
    Private Shared Function ShiftFile(ByVal desk As String) As String
        Return GB.GPath & "\DB\01\20250115\01-ADMIN-M1-" & desk & "-1.mdb"
    End Function

    <Fact>
    Public Sub UnLockCashStateUnlocksTheDaysShiftsButNotTransmittedOnes()
        Dim host As GGAdmin = Admin.Start()
        ' a second shift of the day, transmitted (Status 5: locked and transmitted)
        File.Copy(Admin.Native(ShiftFile("D1")), Admin.Native(ShiftFile("D2")))
        ' The copy is renamed to desk D2 with its own InternalRef and set to Status 5, so the day
        ' holds two distinct shifts: D1 locked (3) and D2 transmitted (5).
        Dim db As New GMDBDAO
        Assert.True(db.Init(ShiftFile("D2")) AndAlso db.ExecuteQuery("UPDATE SCashState SET Status=5, CashDeskCode='D2', InternalRef='01D220250115080000'"))
        ' The connection is released before UnLockCashState works on the same file.
        db.Dispose()
        Try
            ' The expected result is that D1 drops from 3 to 2 while D2 keeps 5, so the unlock
            ' touches only shifts that are not yet transmitted.
            Assert.True(host.UnLockCashState(Company, Day), GB.Error.ToString())
            Assert.Equal(2, CInt(Admin.Scalar(ShiftFile("D1"), "SELECT Status FROM SCashState")))
            Assert.Equal(5, CInt(Admin.Scalar(ShiftFile("D2"), "SELECT Status FROM SCashState")))
            ' no shift that day: nothing to unlock
            Assert.True(host.UnLockCashState(Company, New GBDate(New Date(2025, 1, 16))))
        Finally
            ' D2 is not part of the sample, so it is deleted before Reinstall puts the
            ' installation back.
            File.Delete(Admin.Native(ShiftFile("D2")))
            Admin.Reinstall(host)
        End Try
    End Sub

    <Fact>
    Public Sub UnLockAccountClearsTheLockOfTheAccountedCashStates()
        Dim host As GGAdmin = Admin.Start()
        ' InitGA runs first, because the queries below go through GAccount.GA.
        Assert.True(host.InitGA(Company))
        Dim rs As GMDBResultSet = Nothing
        ' Every accounting cash state is forced to 11, and UnLockAccount is expected to bring them
        ' down to 10.
        Assert.True(GAccount.GA.ExecuteQuery("UPDATE CashState SET Status=11"))
        Try
            Assert.True(host.UnLockAccount(), GB.Error.ToString())
            ' Only the first row of rs is read, so with several cash states the assertion checks
            ' just that one.
            Assert.True(GAccount.GA.ExecuteQueryWithResult("SELECT Status FROM CashState", rs, 0))
            Assert.Equal(10, CInt(rs("Status").Value))
        Finally
            Admin.Reinstall(host)
        End Try
    End Sub

    <Fact>
    Public Sub CheckSCashStateRefreshesACashStateFileFromItsShift()
        Dim host As GGAdmin = Admin.Start()
        ' The process id in the name keeps runs on one machine from sharing the file.
        Dim path As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "cashstate-" & Process.GetCurrentProcess().Id & ".ini")
        ' The ini matches the sample's D1 shift of 2025-01-15 at position 1, with Status 0 and a
        ' Sender but no Receiver.
        File.WriteAllText(path, "[General]" & vbLf & "AccountingDate=2025-01-15" & vbLf & "User=ADMIN" & vbLf & "CashDesk=D1" & vbLf &
                          "CashDeskModel=M1" & vbLf & "PositionNumber=1" & vbLf & "Status=0" & vbLf & "[Trans]" & vbLf & "Sender=D1" & vbLf)
        Try
            Dim file As New GConfig(path)
            ' CheckSCashState finds the matching shift and writes its values back into the file:
            ' Status becomes 3 and Turnover becomes 40.
            Assert.True(host.CheckSCashState(Company, file), GB.Error.ToString())
            Dim status As String = "", turnover As String = "", receiver As String = ""
            ' And, not AndAlso, so both reads run even when the first one fails.
            Assert.True(file.ReadString("General", "Status", "", status) And file.ReadString("General", "Turnover", "", turnover))
            Assert.Equal("3", status)
            Assert.Equal(40.0, Val(turnover))
            ' When the shift is found, no Receiver is written.
            Assert.False(file.ReadString("Trans", "Receiver", "", receiver))

            ' a file whose shift is not found: its sender becomes its receiver
            Assert.True(file.WriteString("General", "PositionNumber", "2"))
            ' With position 2 no shift matches, yet the call still succeeds and copies Sender D1
            ' into Receiver.
            Assert.True(host.CheckSCashState(Company, file))
            Assert.True(file.ReadString("Trans", "Receiver", "", receiver))
            Assert.Equal("D1", receiver)
        Finally
            System.IO.File.Delete(path)
        End Try
    End Sub

End Class
