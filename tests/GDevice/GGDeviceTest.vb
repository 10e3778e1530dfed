Imports System.IO
Imports GBasic
Imports GDevice
Imports GDevice.GDeclaration

''' <summary>
''' The Installation collection keeps xUnit from running these tests in parallel with each other.
''' That matters because they change the shared GDevice.ini and the device data, and each one
''' restores them in a Finally block.
''' </summary>
<Collection("Installation")>
Public Class GGDeviceTest

    <Fact>
    Public Sub InitReadsTheDevicesOfTheSample()
        Dim dev As GGDevice = Device.Start()
        ' the season's copy of the generic settings
        Assert.True(File.Exists(Device.Native(GB.GLocalPath & "\LocalIni\S2025\GDevice.ini")))
        ' Assert.Single fails unless the sample holds exactly one printer, and it returns that
        ' printer for the checks that follow.
        Dim printer As GPrinter = Assert.Single(GPrinter.GetAllPrinters())
        Assert.Equal(EPrinterType.EPTThomson, printer.PrinterTypeCode)
        Assert.Equal("Thomson", printer.PrinterType.Label)
        Assert.True(printer.IsLocal)
        Dim paper As GDevPaper = Nothing
        ' The paper is declared Nothing and then read, so FindPapers must fill it by reference
        ' when code "011" is found among the printer's papers.
        Assert.True(dev.FindPapers("011", printer.Papers, paper))
        Assert.Equal("TK", paper.PaperCode.Value)
        Dim reader As GReader = Assert.Single(GReader.GetAllReaders())
        Assert.Equal("Barcode reader", reader.ReaderName)
        ' Assert.Same checks reference identity, so the support lookup must hand back the very
        ' printer instance that GetAllPrinters returned, not an equal copy.
        Assert.Same(printer, GDSupport.Find("01", "PAP", SupportTypeEnum.Cancel).Printer)
        Assert.Same(reader, GDSupportView.Find("01", "PAP").Reader)
        Dim camera As New GCamera(7)
        Assert.True(dev.FindCamera(camera))
        Assert.Equal(0, camera.NumDriver)
        Dim display As New GDisplay
        Assert.True(dev.FindDisplay(display))
        Assert.Equal("Epson", dev.GetDisplayTypeLabel(display.DisplayType.Code))
        Assert.Equal(2, GPT.FindPT().PaymentLinks.Length)
        Assert.False(dev.TouchScreenIsUsed())
        Assert.True(dev.FiscalDevice.IsEnabled)
        ' a camera set off in the settings (ExistCamera=0) is not found, as in a new process
        Dim ini As String = Device.Native(GB.GLocalPath & "\LocalIni\" & GB.ActiveSeasonCode & "\GDevice.ini"), text As String = File.ReadAllText(ini)
        Try
            File.WriteAllText(ini, text.Replace("ExistCamera=1", "ExistCamera=0"))
            dev.DeleteCamera()
            Device.Reinit(dev)
            Assert.False(dev.FindCamera(camera))
        Finally
            File.WriteAllText(ini, text)
            Device.Reinit(dev)
        End Try
    End Sub

    <Fact>
    Public Sub SaveThenInitGivesBackTheSameDevices()
        Dim dev As GGDevice = Device.Start()
        ' Every save below lands in the shared device data, so Reinstall in Finally puts the
        ' installation back whether or not an assertion fails.
        Try
            Dim card As New GPrinter With {.PrinterType = GPrinterType.GetKnownPrinterType(EPrinterType.EPTOnit), .PrinterName = "Card printer", .Connection = GB.GLocalPath}
            card.Papers.Add(New GDevPaper With {.PaperSourceCode = EPaperSource.EPSKeyCardStack}, "017")
            card.Papers(1).CompanyCode.Value = "01"
            card.Papers(1).PaperCode.Value = "KC"
            card.AddNew()
            Dim reader As New GReader
            reader.SetReaderPrinter(card)
            reader.AddNew()
            ' The existing PAP print support is passed together with the new KEY support, which
            ' points at the card printer's key card stack.
            GDSupport.SaveAll({GDSupport.Find("01", "PAP", SupportTypeEnum.Print), New GDSupport("01", "KEY", card, PrinterSource.KeyCardStack)}, SupportTypeEnum.Print)
            Dim display As New GDisplay
            display.ExistDisplay = True
            display.DisplayType.Code = EDisplayType.EDTKC350
            display.Param = "COM4"
            dev.AddNewDisplay(display)
            dev.AddNewCamera(2)
            dev.AddNewTouchScreen(True)
            Assert.True(dev.Save())

            ' After Reinit, the checks below read back what Save stored rather than the objects
            ' built above.
            Device.Reinit(dev)
            Dim printers() As GPrinter = GPrinter.GetAllPrinters()
            ' The sample's printer comes first and the card printer added here comes second.
            Assert.Equal({"Ticket printer", "Card printer"}, printers.Select(Function(p) p.PrinterName))
            Assert.Equal(EPrinterType.EPTOnit, printers(1).PrinterTypeCode)
            Assert.Equal("KC", printers(1).Papers("017").PaperCode.Value)
            Assert.Same(printers(1), GReader.GetAllReaders()(1).Printer)
            Assert.Same(printers(1), GDSupport.Find("01", "KEY", SupportTypeEnum.Print).Printer)
            Assert.Equal(EPaperSource.EPSKeyCardStack, GDSupport.Find("01", "KEY", SupportTypeEnum.Print).PaperSource)
            Assert.True(dev.FindDisplay(display))
            Assert.Equal(EDisplayType.EDTKC350, display.DisplayType.Code)
            Dim camera As New GCamera
            Assert.True(dev.FindCamera(camera))
            Assert.Equal(2, camera.NumDriver)
            Assert.True(dev.TouchScreenIsUsed())
            ' Neither the payment links nor the fiscal device were touched in this test, so these
            ' checks show that Save and Reinit keep them.
            Assert.Equal({"CB", "DB"}, GPT.FindPT().PaymentLinks.Select(Function(l) l.G7Type))
            Assert.Equal("FD1", dev.FiscalDevice.Params.DeviceId)
        Finally
            Device.Reinstall(dev)
        End Try
    End Sub

    <Fact>
    Public Sub TheLastTicketNumberIsInsertedThenUpdated()
        Dim dev As GGDevice = Device.Start()
        Dim last As GLastTicketNumber = Nothing
        Assert.True(dev.FindLastTicketNumber(New GBString("01"), New GBString("C1"), last))
        Assert.Equal(120, last.TicketNumber.Value)
        Try
            last = Nothing
            ' Set one second before now, this gives the date range checked below a margin at its
            ' lower end.
            Dim saved As Date = Now.AddSeconds(-1)
            ' Cash desk C2 has no row yet, so the save with 5 inserts it and the save with 6
            ' updates it.
            Assert.False(dev.FindLastTicketNumber(New GBString("01"), New GBString("C2"), last))
            Assert.True(dev.SaveLastTicketNumber(New GBString("01"), New GBString("C2"), 5))
            Assert.True(dev.FindLastTicketNumber(New GBString("01"), New GBString("C2"), last))
            Assert.Equal(5, last.TicketNumber.Value)
            Assert.True(dev.SaveLastTicketNumber(New GBString("01"), New GBString("C2"), 6))
            Dim rs As GMDBResultSet = Nothing
            Dim count As Integer
            Assert.True(dev.ExecuteQueryWithResult("SELECT TicketNumber, FirstDate, LastDate FROM LastTicketNumber WHERE CashDeskCode='C2'", rs, count))
            ' Exactly one row for C2 shows that the second save changed the existing row instead
            ' of adding a new one.
            Assert.Equal(1, count)
            Assert.Equal(6L, CLng(rs.rdoColumns("TicketNumber").Value))
            ' dated by the saves: the first by the insert, the last by the update
            Assert.InRange(CDate(rs.rdoColumns("FirstDate").Value), saved, Now)
            Assert.InRange(CDate(rs.rdoColumns("LastDate").Value), saved, Now)
            rs.Close()
        Finally
            Device.Reinstall(dev)
        End Try
    End Sub

    <Fact>
    Public Sub TheErrorChipAndMakerListsComeFromTheMessages()
        Dim dev As GGDevice = Device.Start()
        ' the errors shown while waiting only are left out
        Assert.Equal({"1", "2", "3"}, dev.MakeErrorItemList().Select(Function(i) i.Code))
        ' the drinks chip is not printable
        Assert.Equal({"1", "2"}, dev.MakeItemListChips(True).Select(Function(i) i.Code))
        ' The False, True overload lists the drinks chip as well, reached here by key 3, and its
        ' label puts the code before the name.
        Assert.Equal(" 3 Drinks chip", dev.MakeItemListChips(False, True)(3).Label)
        Assert.Equal(" 1 Maker one", dev.MakeItemListManufacturers(True)(1).Label)
        ' There are 23 paper sources in all, and EPSDisk is labelled "Disk".
        Assert.Equal(23, dev.MakeItemListPaperSource().Count)
        Assert.Equal("Disk", dev.FindPaperSourceLabel(EPaperSource.EPSDisk))
        Assert.Equal("Printed", dev.GetStatus(ERequestStatus.ERSSuccess))
        Assert.Equal("Print", dev.GetRequestType(ERequestType.ERTPrint))
    End Sub

    <Fact>
    Public Sub ASerialNumberCarriesTheLuhnDigitOfChipAndSerial()
        ' 3, 12345: the Luhn digit of 312345 is 2
        Assert.Equal(2, GGDevice.CalculateCheckDigit(CType(3, EChipType), "12345"))
        ' The full form joins chip, serial and check digit with dashes, while the short form
        ' leaves the check digit off.
        Assert.Equal("3-12345-2", GGDevice.MakeSerialNumberWithCheckDigit(CType(3, EChipType), "12345"))
        Assert.Equal("3-12345", GGDevice.MakeSerialNumberWithoutCheckDigit(CType(3, EChipType), "12345"))
        Dim chip As EChipType
        Dim serial As String = Nothing
        ' The text before the underscore is skipped, and chip and serial are returned through the
        ' ByRef arguments.
        Assert.True(GGDevice.ExtractChipIdAndSerialNumber("AB_3-12345-2", chip, serial))
        Assert.Equal(CType(3, EChipType), chip)
        Assert.Equal("12345", serial)
        ' Input with no chip ID before the first dash gives False.
        Assert.False(GGDevice.ExtractChipIdAndSerialNumber("-12345", chip, serial))
    End Sub

End Class
