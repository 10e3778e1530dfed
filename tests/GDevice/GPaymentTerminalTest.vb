Imports System.IO
Imports GBasic
Imports GDevice

<Collection("Installation")>
Public Class GPaymentTerminalTest

    ''' <summary>A terminal's driver that notes what it is asked to debit.</summary>
    Private Class NotingDriver
        Inherits GPTDriver
        ''' <summary>
        ''' Mode stays Nothing until DebitPT is reached, so a Nothing after Debit shows that the
        ''' payment never got to the driver.
        ''' </summary>
        Public Mode As String
        Public Sub New(ByVal pt As GPT)
            MyBase.New(pt)
        End Sub
        ''' <summary>
        ''' Init and Dispose do nothing, so no real terminal or plugin is driven.
        ''' </summary>
        Public Overrides Function Init() As Boolean
            Return True
        End Function
        Public Overrides Sub Dispose()
        End Sub
        ''' <summary>
        ''' Overriding only the protected DebitPT leaves the mapping from payment type to mode in
        ''' the base Debit and records its result.
        ''' </summary>
        Protected Overrides Function DebitPT(Amount As Double, CodeDevise As String, CashDeskNR As String, WaitFctMode As Boolean, Question As Boolean, PaymentMode As String) As Boolean
            Mode = PaymentMode
            Return True
        End Function
    End Class

    <Fact>
    Public Sub TheSampleTerminalIsLoadedWithItsModesAndLinks()
        Device.Start()
        ' CurrentDirectory is process-wide, so the old folder is kept here and put back in
        ' Finally.
        Dim folder As String = Environment.CurrentDirectory
        ' the plugins' log is written in the current folder
        Environment.CurrentDirectory = Device.Native(GB.GLocalPath)
        Dim pt As GPT = GPT.FindPT()
        Try
            Assert.Equal("SkiData.ElectronicPayment.SampleTerminal", pt.PTCode)
            Assert.True(pt.Automatic And pt.wait And Not pt.Question)
            Assert.Equal("Sample terminal", pt.PaymentTerminal.Name)
            Assert.Equal({"C", "D"}, pt.PaymentTerminal.PaymentModes.Select(Function(m) m.Key))
            ' the built-in terminal, whose DLL is not there, is logged and left out
            Assert.Single(GPaymentTerminal.AllPlugins)
            Assert.Contains("Skidata.ConcertPaymentTerminal.ConcertTerminal", File.ReadAllText("PaymentTerminalPlugins.log"))
            ' a linked payment type goes to the terminal in its mode, another one not at all
            Dim driver As New NotingDriver(pt)
            ' The lowercase cb still finds the CB link and its mode C, so the lookup of a payment
            ' type ignores case.
            Assert.True(driver.Debit(12.5, "EUR", "C1", "cb"))
            Assert.Equal("C", driver.Mode)
            driver.Mode = Nothing
            Assert.True(driver.Debit(12.5, "EUR", "C1", "CASH"))
            Assert.Null(driver.Mode)
            ' A terminal holding a single link replaces the saved one; Finally saves the original
            ' pt back.
            Dim other As New GPT
            other.AddPaymentLink(New GPTLink("CB", "1"))
            GPT.SavePT(other)
            Assert.Equal("1", GPT.FindPT().FindG7PaymentType("CB").PTMode)
        Finally
            Environment.CurrentDirectory = folder
            GPT.SavePT(pt)
        End Try
    End Sub

    <Fact>
    Public Sub APaymentEntryWithoutAModeIsLeftOut()
        Dim dev As GGDevice = Device.Start()
        Try
            ' The payment count is raised to 3 and the third entry is given a type but no mode;
            ' after Reinit only the two sample links remain.
            dev.Config.WriteLong("PaymentTerminal", "NbPayments", 3)
            dev.Config.WriteString("PaymentTerminal", "Payment3", "CASH")
            Device.Reinit(dev)
            Assert.Equal({"CB", "DB"}, GPT.FindPT().PaymentLinks.Select(Function(l) l.G7Type))
        Finally
            Device.Reinstall(dev)
        End Try
    End Sub

End Class
