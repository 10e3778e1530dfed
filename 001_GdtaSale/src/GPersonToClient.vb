' Converts a contact record into a client record. It first decides which client code to use and
' whether to update an existing client or add a new one. Then it copies names, phones, address,
' country and client type, saves the client, writes any photo, and stores the client code back on
' the contact. The code is resolved in this order: an existing ClientCode, then the G7CRMCODE
' attribute, then the EXTERNALREF attribute, and otherwise a new code. A new code is the first two
' characters of ContactID followed by the number from FindLastClientCodeInDB plus one, padded to 7
' digits, so these paths need a ContactID of at least two characters.
Imports System.Drawing

Public Class GPersonToClient
    Public Shared Function person2Client(ByVal Contact As GDta.GB2CContact, ByRef Cli As GGCLient.GClient, ByVal OrderDate As GBasic.GBDate) As Boolean
        Dim Update As Boolean
        Dim Address As GDta.GAddress
        Dim attr2 As GDta.GContactAttribute
        Dim attr As GDta.GContactAttribute
        Dim FlexTr As GGCLient.GFlexTranslater
        Dim FlexClientCode As Integer
        Dim PersFind As Boolean
        Dim CliFind As Boolean
        Dim addressIsEmpty As Boolean
        Dim SegVal As GData.GInfoListItem
        Dim itemFind As Boolean
        Dim bmpPhoto As Bitmap
        Dim PhotoFileName As String
        Dim expPhoto As Exception

        addressIsEmpty = False
        Address = New GDta.GAddress

        ' Cli is always replaced, so the caller's ByRef reference receives either the found client
        ' or a new object filled below.
        Cli = New GGCLient.GClient
        '-----------------------------------------------------------------------------------------------------------------------------
        'If we already passed by that procedure, retreive the link between Person ID an client code.
        'If we don't have any client code, it'a a new creation
        If Not String.IsNullOrEmpty(Contact.ClientCode.Value) Then
            ' If no update is needed and the client exists, it is returned at once as True without
            ' copying fields or saving the contact. If it does not exist, the same code is added
            ' as a new client.
            If Not CBool(Contact.UpdateNeeded.Value) Then
                CliFind = GGClientGGCGlobal_definst.GGC.FindClient(Contact.CompanyCode, Contact.ClientCode, Cli)
                If CliFind Then Return CliFind
                Update = False
                Cli.Code.Value = Contact.ClientCode.Value
            Else
                ' Update is True only when the client exists; otherwise the stored code is
                ' re-created with AddNew.
                Update = GGClientGGCGlobal_definst.GGC.FindClient(Contact.CompanyCode, Contact.ClientCode, Cli)
                Cli.Code.Value = Contact.ClientCode.Value
            End If
        Else
            attr = New GDta.GContactAttribute
            PersFind = attr.Find(Contact, New GBasic.GBString("G7CRMCODE"))
            If PersFind Then
                '------------------------------------------------------------------------------------------------------------------------------------------
                'Some old database have old client code not compatible with the new. So we test their length, and if the old clients are not existing
                'anymore, we will generated a new code. ( danger for old accounting records)
                If attr.StringValue.Value.Length <> 9 Then
                    [Error].Class = "Person2Client"
                    [Error].Method = System.Reflection.MethodInfo.GetCurrentMethod.Name
                    [Error].Info = attr.StringValue.Value
                    [Error].message.Message = "Wrong Flexible client code length:" & attr.StringValue.Value
                    [Error].Level = GBasic.GDeclaration.EErrorLevel.eErrorLevelError
                    trace.Print(GBasicCS.TraceLevel.Warning, [Error].message.Message)
                    GGClientGGCGlobal_definst.GGC.FindLastClientCodeInDB(New GBasic.GBString(Contact.ContactID.Value.Substring(0, 2)), FlexClientCode)
                    FlexClientCode += 1
                    Cli.Code.Value = Contact.ContactID.Value.Substring(0, 2) & FlexClientCode.ToString("0000000")
                    Update = False
                Else
                    Update = GGClientGGCGlobal_definst.GGC.FindClient(Contact.CompanyCode, attr.StringValue, Cli)
                    Cli.Code.Value = attr.StringValue.Value
                    ' The last names are compared case-insensitively. A match with a different
                    ' name is treated as another person and gets a new code.
                    If Update And Cli.Name.Value.ToUpper <> Contact.LastName.Value.ToUpper Then
                        'Maybe it could lead to some issue like confusions due to same person name ( Husbend wife ) or to moved client .
                        'Add the condition clients with different names are created ( with new client codes)
                        Update = False
                        ' Cli is reset so that fields read from the mismatched client do not carry
                        ' over into the new one.
                        Cli = New GGCLient.GClient
                        GGClientGGCGlobal_definst.GGC.FindLastClientCodeInDB(New GBasic.GBString(Contact.ContactID.Value.Substring(0, 2)), FlexClientCode)
                        FlexClientCode += 1
                        Cli.Code.Value = Contact.ContactID.Value.Substring(0, 2) & FlexClientCode.ToString("0000000")
                        trace.Print(GBasicCS.TraceLevel.Warning, "Clients with same Id but different names, creation of new client ==> old : [" & attr.StringValue.Value & "], new [" & Cli.Code.Value & "]")
                    End If

                End If
            Else
                'Even not found in match table we may find the client is the unchanged client code is existing.
                PersFind = attr.Find(Contact, New GBasic.GBString("EXTERNALREF"))
                If PersFind Then
                    Update = GGClientGGCGlobal_definst.GGC.FindClientFromRef(Contact.CompanyCode, attr.StringValue, Cli)
                    If Not Update Then
                        GGClientGGCGlobal_definst.GGC.FindLastClientCodeInDB(New GBasic.GBString(Contact.ContactID.Value.Substring(0, 2)), FlexClientCode)
                        FlexClientCode += 1
                        Cli.Code.Value = Contact.ContactID.Value.Substring(0, 2) & FlexClientCode.ToString("0000000")
                        Cli.CExternalRef.Value = attr.StringValue.Value
                    End If
                Else
                    ' The contact has no mapping attribute at all, so it always becomes a new
                    ' client.
                    GGClientGGCGlobal_definst.GGC.FindLastClientCodeInDB(New GBasic.GBString(Contact.ContactID.Value.Substring(0, 2)), FlexClientCode)
                    FlexClientCode += 1
                    Cli.Code.Value = Contact.ContactID.Value.Substring(0, 2) & FlexClientCode.ToString("0000000")
                    Update = False
                End If
            End If
        End If

        '------------------------------------------------------------------------------------------------------------------------------------------
        ' Set the general data
        '------------------------------------------------------------------------------------------------------------------------------------------
        Dim newPersAdd As Integer
        newPersAdd = 0

        Cli.CardQuantity = GGClientGGCGlobal_definst.GGC.CConfig.CardQuantity
        Cli.CompanyCode.Value = Contact.CompanyCode.Value
        Cli.SurName.Value = Contact.FirstName.Value
        Cli.Name.Value = Contact.LastName.Value
        If String.IsNullOrEmpty(Cli.Name.Value) Then
            ' An empty last name is stored as ".".
            Cli.Name.Value = "."
        End If
        ' Any gender other than Female is stored as "M".
        Cli.Sex.Value = IIf(Contact.Gender = GDta.GDeclaration.EGender.Female, "F", "M")
        'db4o® can not manage field longer than 19 characters for string types
        If Not String.IsNullOrEmpty(Contact.MobilePhone.Value) Then
            If Contact.MobilePhone.Value.Length > 19 Then
                ' The truncation also changes the Contact itself, and that value is saved later by
                ' Contact.Update.
                Contact.MobilePhone.Value = Contact.MobilePhone.Value.Substring(0, 19)
            End If
        End If
        Cli.MobilNumber.Value = Contact.MobilePhone.Value
        Cli.Mail.Value = Contact.EMail.Value
        Cli.Mailing.Value = Contact.AcceptsMailing.Value
        Cli.BirthDate.Value = Contact.BirthDate.Value
        If Not String.IsNullOrEmpty(Contact.Phone.Value) Then
            If Contact.Phone.Value.Length > 19 Then
                Contact.Phone.Value = Contact.Phone.Value.Substring(0, 19)
            End If
        End If
        Cli.TelephonNumber.Value = Contact.Phone.Value     'Do not put the mobile number into the phone !!!
        Cli.NPAI.Value = False
        If String.IsNullOrEmpty(Cli.CExternalRef.Value) Then
            ' DTAContactID is only the fallback when no external reference was set by the lookup
            ' or the EXTERNALREF branch.
            Cli.CExternalRef.Value = Contact.DTAContactID.Value
        End If

        '------------------------------------------------------------------------------------------------------------------------------------------
        'get address data.
        PersFind = Contact.FindLastAddress(Address)
        If PersFind Then
            ' addressIsEmpty means Region is either empty or already used. Region fills at most
            ' one line, Address3 or Address4, whichever is first empty. For example, third empty,
            ' fourth "X" and region "R" gives Address3 "R" and Address4 "X".
            addressIsEmpty = String.IsNullOrEmpty(Address.Region.Value)

            ' Address1 and PostCode are always overwritten. Address2, Address3, Address4 and Town
            ' change only when there is a value, so an updated client keeps its old values
            ' otherwise.
            Cli.Address1.Value = Address.FirstAddress.Value
            If Not String.IsNullOrEmpty(Address.SecondAddress.Value) Then
                Cli.Address2.Value = Address.SecondAddress.Value
            End If

            If Not String.IsNullOrEmpty(Address.ThirdAddress.Value) Then
                Cli.Address3.Value = Address.ThirdAddress.Value
            ElseIf Not addressIsEmpty Then
                Cli.Address3.Value = Address.Region.Value
                addressIsEmpty = True
            End If

            If Not String.IsNullOrEmpty(Address.FourthAddress.Value) Then
                Cli.Address4.Value = Address.FourthAddress.Value
            ElseIf Not addressIsEmpty Then
                Cli.Address4.Value = Address.Region.Value
                addressIsEmpty = True
            End If

            If Not String.IsNullOrEmpty(Address.City.Value) Then
                Cli.Town.Value = Address.City.Value
            End If

            Cli.PostCode.Value = Address.PostalCode.Value

            If Not String.IsNullOrEmpty(Address.Country.Value) Then
                FlexTr = New GGCLient.GFlexTranslater
                ' The country is translated through the COUNT table. An unknown country leaves
                ' Country_ListCode unchanged and is only traced.
                itemFind = FlexTr.Find(New GBasic.GBString("COUNT"), Address.Country)
                If itemFind Then
                    Cli.Country_ListCode.Value = FlexTr.FCode.Value
                Else
                    [Error].Class = "Person2Client"
                    [Error].Method = System.Reflection.MethodInfo.GetCurrentMethod.Name
                    [Error].Info = Address.Country.Value
                    [Error].message.Message = "No corresponding Flexible code to DTA Country code:" & Address.Country.Value
                    [Error].Level = GBasic.GDeclaration.EErrorLevel.eErrorLevelError
                    trace.Print(GBasicCS.TraceLevel.Warning, [Error].message.Message)
                End If
            End If
        End If


        'set client type coming from group mapping
        attr2 = New GDta.GContactAttribute
        PersFind = attr2.Find(Contact, New GBasic.GBString("G7CLIENTTYPE"))
        If PersFind AndAlso Not String.IsNullOrEmpty(attr2.StringValue.Value) Then
            SegVal = New GData.GInfoListItem
            ' The client type is set only when the attribute value exists in the company's CTYPE
            ' info list.
            itemFind = GDataGDGlobal_definst.GD.FindInfoListItem(Cli.CompanyCode, New GBasic.GBString("CTYPE"), attr2.StringValue, SegVal)
            If itemFind Then
                Cli.ClientType.Value = attr2.StringValue.Value
            End If
        End If

        If Update Then
            ' CliFind now carries the save result, which controls the photo write and the contact
            ' update below.
            CliFind = Cli.Update(False)
        Else
            CliFind = Cli.AddNew(False, OrderDate)
        End If

        If CliFind And Contact.Photo IsNot Nothing Then
            If Contact.Photo.Length > 0 Then
                ' The photo is named after the client code, and errors are only traced, so a
                ' failed photo never changes the result.
                Try
                    'Save thumbnail photo in Client folder
                    PhotoFileName = GGClientGGCGlobal_definst.GGC.PathPhoto & "\" & Cli.Code.Value & ".jpg"
                    bmpPhoto = GBasicCS.Tool.BitmapFromByteArray(Contact.Photo)
                    bmpPhoto.Save(PhotoFileName.Replace("\"c, IO.Path.DirectorySeparatorChar), Imaging.ImageFormat.Jpeg)
                Catch expPhoto
                    trace.Print(GBasicCS.TraceLevel.Error, expPhoto.ToString)
                End Try

            End If
        End If

        ' The code is written back even if the save failed, but it is persisted only through
        ' Contact.Update on success.
        Contact.ClientCode.Value = Cli.Code.Value
        If Not Contact.UpdateNeeded.Value Then
            If CliFind Then
                'Update the contact id in the group to set the matching between group and flexible
                CliFind = Contact.Update(True)
            End If
        Else
            ' The flag is cleared before saving, so the stored contact takes the cached path on
            ' its next pass. The function returns True only when both the client and the contact
            ' were saved.
            Contact.UpdateNeeded.Value = False
            If CliFind Then
                CliFind = Contact.Update(True)
            End If
        End If

        Return CliFind
    End Function
End Class
