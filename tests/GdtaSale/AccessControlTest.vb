Imports System.IO

''' <summary>
''' J4: the gates' numbering of controlled tickets and the photos sent to them (company 01's access control is a 370; the
''' sample's DTA6, Hotel Alpina's day passes on HS2 key cards, reserved at the gates as R-611 and R-612).
''' </summary>
<Collection("Installation")>
Public Class AccessControlTest

    ''' <summary>DTA6's sale lines (their control numbers), their infos and the gates' permissions.</summary>
    Private Shared Function Numbering() As List(Of String)
        Dim rows As List(Of String) = Sales.Rows(Sales.Shift, "SELECT o.NumControlTicket, i.Code, i.Info FROM SOperation o JOIN SSaleMoreInfo i ON i.SOperation_InternalRef = o.InternalRef WHERE o.ExternalRef = 'DTA6' ORDER BY o.InternalRef, i.Code")
        rows.AddRange(Sales.Rows("GSDControl.mdb", "SELECT ClientId, TicketItemId, ReservationNumber, SerialNumber FROM Permission"))
        rows.AddRange(Sales.Rows("GDta.mdb", "SELECT TicketItemID, TicketNumber FROM TicketItem WHERE Order_InternalRef = 'O-DTA6'"))
        Return rows
    End Function

    <Fact>
    Public Sub The370NumbersAnOnlineReservationThroughItsWebCashDesk()
        Try
            B2BTest.RunWorldTour()
            ' no serial number given: the ticket's domain (15) names the web cash desk (client 204), whose next numbers the
            ' gates give; the key card's barcode is not read (no CTNUM)
            Assert.Equal({"1|UPID|01_204_1", "2|UPID|01_204_2", "204|611|R-611|1", "204|612|R-612|2", "611|1", "612|2"}, Numbering())
        Finally
            Sales.Reinstall()
        End Try
    End Sub

    <Fact>
    Public Sub The370IsNotAskedWithoutTheWebCashDeskOfTheTicketsDomain()
        Try
            DtaSale.Start()
            Sales.Rows("GDta.mdb", "DELETE FROM [370WebCashDesk]")
            B2BTest.RunWorldTour()
            ' the domain 15 names no web cash desk: no permission is asked for at the gates
            Assert.Empty(Sales.Rows("GSDControl.mdb", "SELECT * FROM Permission"))
        Finally
            Sales.Reinstall()
        End Try
    End Sub

    <Fact>
    Public Sub HS2NumbersAtTheDeskAndReadsTheKeyCardsBarcode()
        Try
            DtaSale.Start()
            Sales.Rows("GDta.mdb", "UPDATE Config SET ACType = 2")
            B2BTest.RunWorldTour()
            ' the gates number at the web desk C1; the barcode 0050001234 is desk 5's ticket 1234, the key card 12-0050001234
            Assert.Equal({"1|CTNUM|12-0050001234", "1|UPID|", "2|CTNUM|12-0050001235", "2|UPID|", "C1||R-611|1", "C1||R-612|2", "611|1", "612|2"}, Numbering())
        Finally
            Sales.Reinstall()
        End Try
    End Sub

    <Fact>
    Public Sub The370GetsTheClientsPhotoWhereTheTicketAsksForIt()
        Dim control As String = Path.Combine(Installation.Use(), "Shared", "Photo", "control")
        Try
            DtaSale.Start()
            ' the day pass asks for a photo (PHOTO, a picture); Anna Berg hands hers over, her second key card
            ' another one (it replaces hers)
            Sales.Rows("GData.mdb", "INSERT INTO PriceGroupTicketMoreInfo VALUES ('01', 'ADULT', 'DAY', 1, '01', 'PHOTO', 2, 1, 0, NULL, NULL)")
            Sales.Rows("GDta.mdb", "UPDATE Contact SET Photo = (SELECT Photo FROM Contact WHERE ContactID = 'WK000001') WHERE ContactID = 'WB000001';" &
                       "INSERT INTO TicketItemAttribute VALUES ('O-DTA3', '312', '01-PHOTO', 1, NULL, X'FFD8FFD9')")
            Sales.Run()
            ' named after the ticket's unit and usage, the gates' domain and desk, the key card, the control number and the last valid
            ' day (no domain first: the serial numbers name it)
            Dim files As String() = Directory.GetFiles(control).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray()
            Assert.Equal({"_D01_15_203_01-12345678_4581_20250120.jpg", "_D01_15_203_01-12345679_4582_20250120.jpg"}, files)
            Assert.Equal(File.ReadAllBytes(Path.Combine(Installation.Use(), "Shared", "Photo", "Client", "WB0000001.jpg")), File.ReadAllBytes(Path.Combine(control, files(0))))
            Assert.Equal({&HFF, &HD8, &HFF, &HD9}, File.ReadAllBytes(Path.Combine(control, files(1))))
        Finally
            For Each f As String In Directory.GetFiles(control)
                File.Delete(f)
            Next
            Sales.Reinstall()
        End Try
    End Sub

End Class
