Imports System.IO
Imports GBasic
Imports GDevice
Imports GDevice.GDeclaration

<Collection("Installation")>
Public Class GPrinterTest

    <Fact>
    Public Sub PrintersAndReadersAreAddedChangedAndDeleted()
        Dim dev As GGDevice = Device.Start()
        Try
            Dim card As New GPrinter With {.PrinterType = GPrinterType.GetKnownPrinterType(EPrinterType.EPTOnit), .PrinterName = "Card printer", .Connection = GB.GLocalPath}
            card.AddNew()
            ' The sample's ticket printer holds local code 1, so the added printer takes 2.
            Assert.Equal(2S, card.LocalPrinterCode)
            Dim reader As New GReader
            reader.SetReaderPrinter(card)
            reader.AddNew()
            ' A reader bound to a printer takes that printer's name.
            Assert.Equal("Card printer", reader.ReaderName)
            Assert.Same(reader, GReader.GetFirstReaderWithPrinter(card))
            Dim changed As New GPrinter With {.PrinterType = card.PrinterType, .PrinterName = "Key printer", .Connection = GB.GLocalPath}
            changed.Papers.Add(New GDevPaper With {.PaperSourceCode = EPaperSource.EPSFrontPaper}, "015")
            ' Update takes its name and papers from changed, so card ends up with exactly the one
            ' paper 015.
            card.Update(changed)
            Assert.Equal("Key printer", GPrinter.GetPrinter(2).PrinterName)
            Assert.Equal(1, card.Papers.Count)

            ' the first printer goes with its supports; the ones after it move up
            GPrinter.GetPrinter(1).Delete()
            ' After printer 1 is deleted, the card printer moves up from code 2 to code 1, and the
            ' PAP support that used printer 1 is removed with it.
            Assert.Equal(1S, card.LocalPrinterCode)
            Assert.Null(GDSupport.Find("01", "PAP", SupportTypeEnum.Print))
            ' a printer goes with its readers
            card.Delete()
            Assert.Empty(GPrinter.GetAllPrinters())
            ' Deleting the card printer also removes the reader bound to it, which leaves only the
            ' sample's barcode reader.
            Assert.Equal(EReaderType.ERDBarCode, Assert.Single(GReader.GetAllReaders()).ReaderType.Code)
        Finally
            ' Reinit empties the lists and reads them back from the settings.
            Device.Reinit(dev)
        End Try
    End Sub

    <Fact>
    Public Sub APrinterOfAnUnknownTypeIsLeftOutWithItsError()
        Dim dev As GGDevice = Device.Start()
        Dim other As String = Path.Combine(Installation.Use(), "other.ini")
        ' Printer1 has a type value that is not in the catalogue; Printer2's Type=4 reads as
        ' EPTSD360.
        File.WriteAllText(other, "[Device]" & vbCrLf & "NumberOfPrinter=2" & vbCrLf & "[Printer1]" & vbCrLf & "Type=32" & vbCrLf &
                                 "[Printer2]" & vbCrLf & "Type=4" & vbCrLf & "Name=Desk printer" & vbCrLf)
        ' The unknown printer is skipped rather than failing the whole read, and the other one
        ' keeps its section number 2 as its distant code.
        Dim printer As GPrinter = Assert.Single(GGDevice.FindAllDistantPrinters(other))
        Assert.Equal(EPrinterType.EPTSD360, printer.PrinterTypeCode)
        Assert.Equal(2S, printer.DistantPrinterCode)
        ' The skip is recorded on dev at Alert level, with the raw type value as Info.
        Assert.Equal("Unknown PrinterType", dev.Error.message.Message)
        Assert.Equal("32", dev.Error.Info)
        Assert.Equal(GBasic.GDeclaration.EErrorLevel.Alert, dev.Error.Level)
    End Sub

    <Fact>
    Public Sub PaperSourcesTakeThePaperOrTheContactlessMedia()
        Device.Start()
        Dim onit As GPrinterType = GPrinterType.GetKnownPrinterType(EPrinterType.EPTOnit)
        ' The Onit takes two paper sources and three key-card sources, the contactless one among
        ' them.
        Assert.Equal(New EPaperSource() {EPaperSource.EPSFrontPaper, EPaperSource.EPSPaperBack}, onit.GetAllPrinterSourcesForMediaKind(MediaKind.Paper).Select(Function(s) s.Value).ToArray())
        Assert.Equal(New EPaperSource() {EPaperSource.EPSKeyCardStack, EPaperSource.EPSFrontKeyCard, EPaperSource.EPSOnitContactLess}, onit.GetAllPrinterSourcesForMediaKind(MediaKind.KeyCard).Select(Function(s) s.Value).ToArray())
        Assert.False(GPrinterType.GetKnownPrinterType(EPrinterType.EPTThomson).IsMediaKindSupported(MediaKind.KeyTicket))
        ' a disk takes none of them
        Assert.False(GPrinterType.GetKnownPrinterType(EPrinterType.EPTSD550).IsMediaKindSupported(MediaKind.Paper))
        ' A request is classed only by its paper source: PaperStack2 counts as paper, contactless
        ' as an external key card, and a disk as neither paper nor key card.
        Dim request As New GRequest With {.PaperSource = EPaperSource.EPSPaperStack2}
        Assert.True(request.IsPaper() And Not request.IsKeyCard())
        request.PaperSource = EPaperSource.EPSOnitContactLess
        Assert.True(request.IsKeyCard() And request.IsKeycardExternal() And Not request.IsPaper())
        request.PaperSource = EPaperSource.EPSDisk
        Assert.True(request.IsDisc() And Not request.IsPaper() And Not request.IsKeyCard())
        ' EPSNone has no known source, so the lookup returns Nothing.
        Assert.Null(PrinterSource.GetKnownPrinterSource(EPaperSource.EPSNone))
    End Sub

    <Fact>
    Public Sub APaperListEndingInACommaKeepsItsPapers()
        Device.Start()
        Dim other As String = Path.Combine(Installation.Use(), "other.ini")
        ' The paper list ends in a comma, and the empty entry after it must not make the 01-TK
        ' entry be lost.
        File.WriteAllText(other, "[Device]" & vbCrLf & "NumberOfPrinter=1" & vbCrLf & "[Printer1]" & vbCrLf & "Type=1" & vbCrLf & "PaperSource_1=01-TK," & vbCrLf)
        Dim printer As GPrinter = Assert.Single(GGDevice.FindAllDistantPrinters(other))
        Assert.Equal("TK", printer.Papers("011").PaperCode.Value)
    End Sub

    <Fact>
    Public Sub AfterASecondCatalogueInitAnUnlistedTypeIsStillNotFound()
        Dim dev As GGDevice = Device.Start()
        Try
            ' A second Init of the catalogue, on top of the one Start did; Finally calls Reinit to
            ' empty and refill it.
            GPrinterType.Init()
            Assert.Null(GPrinterType.GetKnownPrinterType(EPrinterType.EPTNone))
        Finally
            Device.Reinit(dev)
        End Try
    End Sub

End Class
