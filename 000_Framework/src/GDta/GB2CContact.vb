Imports GBasic

Namespace GDta

    ''' <summary>A person who ordered online (ContactType B2C); ClientCode names the client made of them.</summary>
    Public Class GB2CContact
        Inherits GContact

        Public ClientCode As New GBString
        Public DTAContactID As New GBString
        Public FirstName As New GBString
        Public LastName As New GBString
        Public Gender As GDeclaration.EGender
        Public BirthDate As New GBDate
        Public MobilePhone As New GBString
        Public Phone As New GBString
        Public EMail As New GBString
        Public AcceptsMailing As New GBBoolean
        ''' <summary>
        ''' The picture bytes, read as a whole from column Photo.
        ''' </summary>
        Public Photo As Byte()

        ''' <summary>
        ''' The base class reads CompanyCode, ContactID and UpdateNeeded first; Update and
        ''' FindLastAddress rely on those keys.
        ''' </summary>
        Protected Overrides Sub Read(ByVal r As DataRow)
            MyBase.Read(r)
            ClientCode.SQLToVB(r("ClientCode"))
            DTAContactID.SQLToVB(r("DTAContactID"))
            FirstName.SQLToVB(r("FirstName"))
            LastName.SQLToVB(r("LastName"))
            ' Appending "" turns DBNull into "", and Val of "" gives 0, so a null gender reads as
            ' Male. A stored "1" reads as Female.
            Gender = CType(Val(r("Gender") & ""), GDeclaration.EGender)
            BirthDate.SQLToVB(r("BirthDate"))
            MobilePhone.SQLToVB(r("MobilePhone"))
            Phone.SQLToVB(r("Phone"))
            EMail.SQLToVB(r("EMail"))
            AcceptsMailing.SQLToVB(r("AcceptsMailing"))
            ' Set only when the column holds a value. Otherwise Photo keeps what it held before,
            ' which is Nothing on a contact that GetContact has just made.
            If Not IsDBNull(r("Photo")) Then Photo = CType(r("Photo"), Byte())
        End Sub

        ''' <summary>Writes back the client code and UpdateNeeded.</summary>
        Public Overrides Function Update(ByVal GCommit As Boolean) As Boolean
            ' Only ClientCode and UpdateNeeded go back to the database, with the flag stored as 1
            ' or 0. The row is matched on the CompanyCode and ContactID that Read loaded.
            Return GGDta.Execute("UPDATE Contact SET ClientCode=@p0, UpdateNeeded=@p1 WHERE CompanyCode=@p2 AND ContactID=@p3", ClientCode.Value, If(UpdateNeeded.Value, 1, 0), CompanyCode.Value, ContactID.Value)
        End Function

        ''' <summary>The contact's last address (table Address, the highest AddressID); False when it has none.</summary>
        Public Function FindLastAddress(ByRef address As GAddress) As Boolean
            ' Sorted descending so that GGDta.Row, which keeps only the first row, returns the
            ' highest AddressID. For example, with addresses 3 and 7 it returns 7.
            Dim r As DataRow = GGDta.Row("SELECT * FROM Address WHERE Contact_CompanyCode=@p0 AND Contact_ContactID=@p1 ORDER BY AddressID DESC", CompanyCode.Value, ContactID.Value)
            If r Is Nothing Then Return False
            ' A caller's existing GAddress is filled in place, and a new one is made only when
            ' none is given.
            If address Is Nothing Then address = New GAddress
            address.Read(r)
            Return True
        End Function

    End Class

End Namespace
