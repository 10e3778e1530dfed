Imports GBasic
Imports GData

''' <summary>
''' The login of 004 and 005 on the sample installation: the administrator's password opens,
''' a wrong one is refused and shown, and a company with the dongle flag refuses a
''' non-administrator as long as no licence key is plugged in.
''' </summary>
<Collection("Installation")>
Public Class GDGlobalTest

    ''' <summary>
    ''' GB.Init must succeed before GD.Init, and Use must come first so that both see the
    ''' installation's folders.
    ''' </summary>
    Private Shared Sub Start()
        Installation.Use()
        Assert.True(GB.Init())
        Assert.True(GD.Init())
    End Sub

    ''' <summary>frmConnect's OK: FindCompany, then Connect with the password typed.</summary>
    Private Shared Function Login(ByVal company As GCompany, ByVal cashier As GCashier, ByVal user As String, ByVal password As String) As Boolean
        company.Code.Value = "01"
        cashier.Code.Value = user
        ' AndAlso keeps Connect from running when the company is not found.
        Return GD.FindCompany(company.Code, company) AndAlso GD.Connect(company.Code, cashier.Code, New GBString(password), True, cashier, New GCashDesk)
    End Function

    <Fact>
    Public Sub AdministratorLogsInWithHisPassword()
        Start()
        Dim company As New GCompany, cashier As New GCashier
        Assert.True(Login(company, cashier, "ADMIN", "admin"))
        Assert.Equal("Company 1", company.Name.Value)
        Assert.False(company.WithDongle.Value)
        Assert.Equal("01", cashier.CompanyCode.Value)
        Assert.Equal("Administrator", cashier.Name.Value)
        Assert.True(cashier.IsAdmin())
        ' And rather than AndAlso makes all three rights be checked.
        Assert.True(cashier.Allow("SImport") And cashier.Allow("SExport") And cashier.Allow("SEUpdate"))
        Assert.False(cashier.Allow("SNone"))
        ' A refused right is recorded in GB.Error with the user and the right code.
        Assert.Equal("The user ADMIN does not have the right SNone.", GB.Error.message.Message)
    End Sub

    <Fact>
    Public Sub WrongPasswordOrUserIsRefusedAndShown()
        Start()
        Dim company As New GCompany, cashier As New GCashier
        ' "ADMIN" is refused where "admin" opens, so the password comparison keeps case.
        Assert.False(Login(company, cashier, "ADMIN", "ADMIN"))
        Assert.Equal("Wrong password for user ADMIN.", GB.Error.message.Message)
        ' A failed login leaves the cashier without the administrator flag.
        Assert.False(cashier.IsAdmin())
        ' The BoxCloser is made before Display and joined after it. Its Text then holds the
        ' message the box showed.
        Dim box As New BoxCloser
        GUI.GErrorMessage.Display(GB.Error, False, "")
        box.Join()
        Assert.Equal("Wrong password for user ADMIN.", box.Text)
        Assert.False(Login(company, cashier, "NOONE", "admin"))
        Assert.Equal("Unknown user NOONE for company 01.", GB.Error.message.Message)
        company.Code.Value = "99"
        ' An unknown company fails at FindCompany, before any password is checked.
        Assert.False(GD.FindCompany(company.Code, company))
        Assert.Equal("Company 99 not found.", GB.Error.message.Message)
    End Sub

    <Fact>
    Public Sub DongleCompanyRefusesANonAdministrator()
        Start()
        Dim db As New GMDB
        Assert.True(db.Init(GD.DSN))
        Try
            ' These changes to the sample database are undone in Finally, so the other tests see
            ' no dongle flag and no U1.
            Assert.True(db.ExecuteQuery("UPDATE Company SET WithDongle = 1 WHERE Code = '01'"))
            Assert.True(db.ExecuteQuery("INSERT INTO Cashier (CompanyCode, Code, Name, Surname, Password, Administrator) VALUES ('01', 'U1', 'Doe', 'John', 'pw', 0)"))
            Assert.True(db.ExecuteQuery("INSERT INTO CashierRight (CompanyCode, CashierCode, RightCode) VALUES ('01', 'U1', 'SImport')"))
            ' 004 frmConnect's chain
            Dim company As New GCompany, cashier As New GCashier
            Assert.True(Login(company, cashier, "U1", "pw") AndAlso cashier.Allow("SImport"))
            Dim mContinue As Boolean = True
            Dim box As New BoxCloser
            ' CShort turns "01" into 1, which is why the message says company 1. GB.Dongle is only
            ' asked when the company has the flag and the cashier is not an administrator.
            If company.WithDongle.Value And Not cashier.IsAdmin() Then mContinue = GB.Dongle.CheckDongleMsgBox(CShort(company.Code.Value), False, 0)
            box.Join()
            Assert.False(mContinue)
            Assert.Equal("No licence key (dongle) found for company 1.", box.Text)
        Finally
            ' This clears the flag on every company, not only 01.
            db.ExecuteQuery("UPDATE Company SET WithDongle = 0")
            db.ExecuteQuery("DELETE FROM CashierRight WHERE CashierCode = 'U1'")
            db.ExecuteQuery("DELETE FROM Cashier WHERE Code = 'U1'")
            db.Dispose()
        End Try
    End Sub

End Class
