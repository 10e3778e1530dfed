Imports GBasic

Namespace GDta

    ''' <summary>An attribute of a contact (table ContactAttribute): a key and its text.</summary>
    Public Class GContactAttribute

        Public AKey As New GBString
        Public StringValue As New GBString

        ''' <summary>Reads the contact's attribute with that key; False when it has none.</summary>
        Public Function Find(ByVal contact As GContact, ByVal key As GBString) As Boolean
            Dim r As DataRow = GGDta.Row("SELECT AKey, StringValue FROM ContactAttribute WHERE Contact_CompanyCode=@p0 AND Contact_ContactID=@p1 AND AKey=@p2", contact.CompanyCode.Value, contact.ContactID.Value, key.Value)
            If r Is Nothing Then Return False
            AKey.SQLToVB(r("AKey"))
            StringValue.SQLToVB(r("StringValue"))
            Return True
        End Function

    End Class

End Namespace
