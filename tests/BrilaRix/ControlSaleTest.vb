Imports System.IO
Imports BrilaRix
Imports GBasic

''' <summary>
''' The admin's shift control register (CCashState.Status: 2 stopped, 4 transmitted, 8 accounted,
''' 32 received) (GGAdmin.ControlSale) on the sample: the shift
''' 01D120250115080000 of desk D1, stopped and transmitted in the sale GUI's SCashStateControl,
''' received in GTransmission and accounted in GAccount.
''' </summary>
<Collection("Installation")>
Public Class ControlSaleTest

    Private Shared ReadOnly Company As New GBString("01")
    Private Shared ReadOnly Desk As New GBString("D1")

    ''' <summary>
    ''' Every test pairs this with Finish in its Finally block, so the register connection opened
    ''' here is closed and the installation reinstalled even when an assertion fails.
    ''' </summary>
    Private Shared Function Start() As GGAdmin
        Dim host As GGAdmin = Admin.Start()
        Assert.True(host.InitGA(Company) And host.InitGT())
        Assert.True(host.ControlSale.ConnectGControlSale(), GB.Error.ToString())
        Return host
    End Function

    Private Shared Sub Finish(ByVal host As GGAdmin)
        ' The register is disconnected before Reinstall runs, so the reinstall happens with the
        ' control-sale connection already closed.
        host.ControlSale.DisconnectGControlSale()
        Admin.Reinstall(host)
    End Sub

    ''' <summary>Status and ControlState of the register's rows of desk D1 (Nothing when none).</summary>
    Private Shared Function Row(ByVal host As GGAdmin) As Integer()
        Dim rs As DAO.Recordset = Nothing
        Dim n As Integer
        ' Only the first row returned is read; n carries the row count, so when it is zero the
        ' recordset is never touched and the caller gets Nothing.
        Assert.True(host.ControlSale.ExecuteQueryWithResult("SELECT Status, ControlState FROM CCashState WHERE CashDeskCode='D1'", rs, n))
        If n = 0 Then Return Nothing
        Return New Integer() {CInt(rs.Fields("Status").Value), CInt(rs.Fields("ControlState").Value)}
    End Function

    <Fact>
    Public Sub InitControlSaleCopiesTheShiftsWithTheirProgress()
        Dim host As GGAdmin = Start()
        Try
            ' central site: transmitted (the GUI), then accounted (GAccount)
            Assert.True(host.ControlSale.InitControlSale(Company, Desk, True), GB.Error.ToString())
            ' On the central site the expected Status is 4 Or 8 = 12, which means transmitted plus
            ' accounted, with no stopped or received bits set.
            Assert.Equal(New Integer() {4 Or 8, BrilaRix.GDeclaration.EControlCashStateStatus.ECCSSOK}, Row(host))
            ' a shop: transmitted, then received (GTransmission)
            Assert.True(host.ControlSale.ResetControlSale(Company, New GBString("XX")))
            Assert.Null(Row(host))
            Assert.True(host.ControlSale.InitControlSale(Company, Desk, False), GB.Error.ToString())
            ' At a shop the expected Status is 32 Or 4 Or 2 = 38, which means received,
            ' transmitted and stopped.
            Assert.Equal(32 Or 4 Or 2, Row(host)(0))
            Assert.Equal(BrilaRix.GDeclaration.EControlCashStateStatus.ECCSSOK, CType(Row(host)(1), BrilaRix.GDeclaration.EControlCashStateStatus))
        Finally
            Finish(host)
        End Try
    End Sub

    <Fact>
    Public Sub AControlSaleSentIsReceivedBackAndAnotherSeasonsIsRefused()
        Dim host As GGAdmin = Start()
        ' SendControlSale writes the register to this company-desk named archive, and
        ' ReceiveControlSale later reads it back from the same path.
        Dim zip As String = GB.Drive & "01-D1.ZIP"
        Try
            Assert.True(host.ControlSale.InitControlSale(Company, Desk, True), GB.Error.ToString())
            Assert.True(host.ControlSale.SendControlSale(Company, Desk), GB.Error.ToString())
            Assert.True(File.Exists(Admin.Native(zip)))
            Assert.True(host.ControlSale.ResetControlSale(Company, New GBString("XX")))
            Assert.True(host.ControlSale.ReceiveControlSale(Company), GB.Error.ToString())
            ' A register received back carries ControlState NotTransmitted, while the row it was
            ' sent from was OK.
            Assert.Equal(BrilaRix.GDeclaration.EControlCashStateStatus.ECCSSNotTransmitted, CType(Row(host)(1), BrilaRix.GDeclaration.EControlCashStateStatus))

            ' the same register sent from another season
            Dim season As String = Path.Combine(Path.GetTempPath(), "GSeason.ini")
            ' This season file names a season other than the active sample one.
            File.WriteAllText(season, "[Season]" & vbLf & "Code=S1999" & vbLf)
            Dim files As New GCollectionString
            files.Add(host.ControlSale.strPathControlSale, Nothing, Nothing, Nothing)
            files.Add(season, Nothing, Nothing, Nothing)
            ' The archive is rebuilt at the same path from the register file plus that season
            ' file, replacing what SendControlSale wrote, so the next receive reads a register
            ' tagged with the other season.
            Assert.True(GB.ZIPFiles("CONTROL_SALE", files, zip, False, False, True, "", "", GBasic.GDeclaration.EZipFactor.EZFNormal, False))
            Assert.True(host.ControlSale.ResetControlSale(Company, New GBString("XX")))
            Assert.False(host.ControlSale.ReceiveControlSale(Company))
            Assert.Equal("The control sale is of another season than the active one", GB.Error.message.Message)
            ' The refused receive adds no row, so the register emptied just before stays empty.
            Assert.Null(Row(host))
        Finally
            Finish(host)
        End Try
    End Sub

    <Fact>
    Public Sub DeleteCCashStateRemovesTheShiftFromTheRegisterAndTheSaleGUI()
        Dim host As GGAdmin = Start()
        Try
            Assert.True(host.ControlSale.InitControlSale(Company, Desk, True), GB.Error.ToString())
            ' The user, desk model, desk, position and accounting date together match the sample
            ' shift of desk D1, which DeleteCCashState uses to find the row to remove.
            Dim shift As New GCCashState
            shift.UserCode.Value = "ADMIN"
            shift.CashDeskModelCode.Value = "M1"
            shift.CashDeskCode.Value = "D1"
            shift.PositionNumber = 1
            shift.AccountingDate.Value = New Date(2025, 1, 15)
            Assert.True(host.ControlSale.DeleteCCashState(Company, shift), GB.Error.ToString())
            Assert.Null(Row(host))
            ' the sale GUI has no row left to bring it back
            Assert.True(host.ControlSale.InitControlSale(Company, Desk, True))
            Assert.Null(Row(host))
        Finally
            Finish(host)
        End Try
    End Sub

End Class
