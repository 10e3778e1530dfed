Imports GBasic

Namespace GDta

    ''' <summary>
    ''' A contact of the online orders: a row of table Contact (keyed by CompanyCode and ContactID);
    ''' ContactType tells a person (B2C), a business (B2B) or another contact.
    ''' </summary>
    Public Class GContact

        Public CompanyCode As New GBString
        Public ContactID As New GBString
        ''' <summary>The sale channel changed the contact since its client was last written.</summary>
        Public UpdateNeeded As New GBBoolean

        ''' <summary>The contact, as a GB2CContact or GB2BContact when it is one; Nothing when there is none.</summary>
        Public Shared Function GetContact(ByVal companyCode As GBString, ByVal contactID As GBString) As GContact
            Dim r As DataRow = GGDta.Row("SELECT * FROM Contact WHERE CompanyCode=@p0 AND ContactID=@p1", companyCode.Value, contactID.Value)
            If r Is Nothing Then Return Nothing
            Dim contact As GContact
            Select Case UCase(r("ContactType") & "")
                Case "B2C"
                    contact = New GB2CContact
                Case "B2B"
                    contact = New GB2BContact
                Case Else
                    contact = New GContact
            End Select
            contact.Read(r)
            Return contact
        End Function

        Protected Overridable Sub Read(ByVal r As DataRow)
            CompanyCode.SQLToVB(r("CompanyCode"))
            ContactID.SQLToVB(r("ContactID"))
            UpdateNeeded.SQLToVB(r("UpdateNeeded"))
        End Sub

        ''' <summary>Writes back what the sales set on the contact.</summary>
        Public Overridable Function Update(ByVal GCommit As Boolean) As Boolean
            Return GGDta.Execute("UPDATE Contact SET UpdateNeeded=@p0 WHERE CompanyCode=@p1 AND ContactID=@p2", If(UpdateNeeded.Value, 1, 0), CompanyCode.Value, ContactID.Value)
        End Function

    End Class

End Namespace
