Imports System.IO
Imports GBasic
Imports GdtaSale

''' <summary>J2: a person who ordered online (a B2C contact) found as a client of the CRM, or made one, with its photo.</summary>
<Collection("Installation")>
Public Class ClientTest

    ''' <summary>person2Client on the contact as it is now stored; the client it gives.</summary>
    Private Shared Function ClientOf(ByVal contactID As String) As GGCLient.GClient
        DtaSale.Start()
        Dim contact As GDta.GB2CContact = CType(GDta.GContact.GetContact(New GBString("01"), New GBString(contactID)), GDta.GB2CContact)
        Dim client As GGCLient.GClient = Nothing
        Assert.True(GPersonToClient.person2Client(contact, client, New GBDate(New Date(2025, 1, 15))))
        Return client
    End Function

    <Fact>
    Public Sub ANewContactBecomesAClientWithItsPhoto()
        Try
            Assert.Equal("WK0000001", ClientOf("WK000001").Code.Value)
            ' the address's region fills the third line; the country is translated (AT is A)
            Assert.Equal({"WK0000001|Keller|Karl|M|Dorfplatz 2|Tirol|Seefeld|6100|A|D-4"},
                         Sales.Rows("GGCLient.mdb", "SELECT Code, Name, SurName, Sex, Address1, Address3, Town, PostCode, Country_ListCode, CExternalRef FROM Client WHERE Code LIKE 'WK%'"))
            Assert.True(File.Exists(Path.Combine(Installation.Use(), "Shared", "Photo", "Client", "WK0000001.jpg")))
            ' the contact (handed over as changed) now names its client, its change done: the next order finds it
            Assert.Equal({"WK0000001|0"}, Sales.Rows("GDta.mdb", "SELECT ClientCode, UpdateNeeded FROM Contact WHERE ContactID = 'WK000001'"))
            Assert.Equal("WK0000001", ClientOf("WK000001").Code.Value)
            Assert.Single(Sales.Rows("GGCLient.mdb", "SELECT Code FROM Client WHERE Code LIKE 'WK%'"))
        Finally
            Installation.Rebuild()
        End Try
    End Sub

    <Fact>
    Public Sub AContactChangedOnlineUpdatesItsClient()
        Try
            DtaSale.Start()
            Sales.Rows("GDta.mdb", "UPDATE Contact SET UpdateNeeded = 1, EMail = 'anne.martin@example.org' WHERE ContactID = 'WM000001'")
            Assert.Equal("C0000001", ClientOf("WM000001").Code.Value)
            Assert.Equal({"C0000001|Martin|anne.martin@example.org"}, Sales.Rows("GGCLient.mdb", "SELECT Code, Name, Mail FROM Client WHERE Code LIKE 'C%'"))
            Assert.Equal({"C0000001|0"}, Sales.Rows("GDta.mdb", "SELECT ClientCode, UpdateNeeded FROM Contact WHERE ContactID = 'WM000001'"))
        Finally
            Installation.Rebuild()
        End Try
    End Sub

End Class
