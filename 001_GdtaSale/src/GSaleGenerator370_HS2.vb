' Maps client CRM fields to text and models the per-ticket control data that a sale passes to
' access control, in two working variants and one that does nothing. Each ValControl subclass is
' built from one IntegrationTicketOrder, which puts a single TicketControl into Tickets, parsed
' from the item's identification. Init must then run: it resolves cash desk, control number and
' UPID through GAccessControl.CurrentAccessControl, and SendPhotoToControl builds its file names
' from those values. ValControl370 writes photo files to a shared control folder, while
' ValControlHS2 and ValContNAC leave the photo methods empty. IntegrationTicketOrder merges an
' order item and one of its ticket items into one object and can write the ticket part back.
Option Strict Off
Option Explicit On
Imports GSDControl
Imports GKDLibCS
Imports GKDLibCS.Coding.Handshake
Imports GData
Imports GBasic


Partial Public Class GSaleGenerator

    ''' <summary>
    ''' Returns the client's value for the requested CRM field as text. Unlisted fields and a null
    ''' birth date give an empty string. Country and Nationality give list codes, not display names.
    ''' </summary>
    Private Function GetCRMMapping(ByVal cli As GGCLient.GClient, ByVal Info As GGCLient.GDeclaration.EInfoClient) As String

        Select Case Info
            Case GGCLient.GDeclaration.EInfoClient.Address1
                Return cli.Address1.Value
            Case GGCLient.GDeclaration.EInfoClient.Address2
                Return cli.Address2.Value
            Case GGCLient.GDeclaration.EInfoClient.Address3
                Return cli.Address3.Value
            Case GGCLient.GDeclaration.EInfoClient.Address4
                Return cli.Address4.Value
            Case GGCLient.GDeclaration.EInfoClient.BirthDate
                ' A null birth date is checked first, so a missing date comes back as an empty
                ' string and not as formatted text.
                If cli.BirthDate.DateIsNull Then
                    Return String.Empty
                Else
                    Return cli.BirthDate.DateFormatString

                End If
            Case GGCLient.GDeclaration.EInfoClient.Code
                Return cli.Code.Value
            Case GGCLient.GDeclaration.EInfoClient.Country
                Return cli.Country_ListCode.Value
            Case GGCLient.GDeclaration.EInfoClient.Name
                Return cli.Name.Value
            Case GGCLient.GDeclaration.EInfoClient.Nationality
                Return cli.Nationality_ListCode.Value
            Case GGCLient.GDeclaration.EInfoClient.Photo
                ' Photo gives a path built from PathPhoto, a backslash and the client code, with
                ' no extension. For example, PathPhoto 'D:\ph' and code 'C12' give 'D:\ph\C12'.
                Return GGlobal.GGC.PathPhoto & "\" & cli.Code.Value
            Case GGCLient.GDeclaration.EInfoClient.PostCode
                Return cli.PostCode.Value
            Case GGCLient.GDeclaration.EInfoClient.Sex
                Return cli.Sex.Value
            Case GGCLient.GDeclaration.EInfoClient.SurName
                Return cli.SurName.Value
            Case GGCLient.GDeclaration.EInfoClient.Town
                Return cli.Town.Value
            Case GGCLient.GDeclaration.EInfoClient.Mail
                Return cli.Mail.Value
            Case Else
                Return String.Empty
        End Select

    End Function

    ''' <summary>
    ''' Control identifiers for one ticket. The constructor fills chid, kcnr and lunr from the
    ''' identification, and CTNUM is chid-kcnr. ControlNumber and UPID start from the order item,
    ''' and the Init of a ValControl subclass may replace them.
    ''' </summary>
    Private Class TicketControl
        Public kcnr As String
        Public chid As String
        Public lunr As String
        Public ControlNumber As Integer
        Public ACReservationNumber As New GBasic.GBString

        Public CTNUM As String

        Public UPID As String

        Public Sub New(ByVal TicketItem As IntegrationTicketOrder)
            Dim v() As String

            ' The identification is split on '-' only when it is present and not coupled by
            ' number. For a coupled item, ValControlHS2 later sets chid, kcnr and CTNUM from the
            ' barcode. For example, 'A-B-C' gives chid A, kcnr B, lunr C and CTNUM 'A-B', and
            ' 'A-B' gives an empty lunr.
            If Not String.IsNullOrEmpty(TicketItem.Identification.Value) AndAlso _
                        TicketItem.IdentificationType <> GDta.GDeclaration.EIdentificationType.CoupledByNumber Then
                v = TicketItem.Identification.Value.Split(CChar("-"))
                chid = v(0)
                kcnr = v(1)
                If v.Length = 3 Then
                    lunr = v(2)
                Else
                    lunr = ""
                End If
                CTNUM = chid & "-" & kcnr
            Else
                CTNUM = String.Empty
            End If
            ' Starts as the ticket number. Both ValControl370.Init and ValControlHS2.Init
            ' overwrite it with a looked-up serial number.
            ControlNumber = TicketItem.TicketNumber
            ACReservationNumber.Value = TicketItem.ACReservationNumber.Value
            ' Starts as the raw permission serial number. ValControl370.Init replaces it with a
            ' composed value, and ValControlHS2.Init copies the serial again.
            UPID = TicketItem.PermissionSerialNumber.Value
        End Sub

        ''' <summary>
        ''' Gives empty identifiers and a zero control number. CTNUM and UPID are not assigned here.
        ''' </summary>
        Public Sub New()
            chid = ""
            kcnr = ""
            lunr = ""
            ControlNumber = 0
        End Sub

    End Class


    ''' <summary>
    ''' Base for access-control handlers. Init fills Tickets, CashDeskCode and Domain, and
    ''' SendPhotoToControl reads them. The item constructor adds exactly one TicketControl. The
    ''' parameterless one leaves Tickets empty, so every loop over it does nothing.
    ''' </summary>
    Private MustInherit Class ValControl
        Public Tickets As New GBasic.GGenericCollection(Of TicketControl)
        Public CashDeskCode As String = ""
        Public Domain As String = ""

        ''' <summary>
        ''' Resolves control numbers and identifiers for the tickets from the order, its published
        ''' ticket and the order item. It must run before any photo is sent.
        ''' </summary>
        Public MustOverride Sub Init(ByVal Order As IntegrationOrder, ByVal publishedTicket As GDta.GPublishedTicket, _
                                    ByVal OrderItem As IntegrationTicketOrder)

        ''' <summary>
        ''' Sends a photo that already exists as a file named after the client code.
        ''' </summary>
        Public MustOverride Sub SendPhotoToControl(ByVal ClientCode As String, ByVal tick As GData.GTicket, ByVal Usage As Short, ByVal StartValidityDate As Date, ByVal depot As Boolean)
        ''' <summary>
        ''' Sends a photo passed in as raw bytes.
        ''' </summary>
        Public MustOverride Sub SendPhotoToControl(ByVal Img() As Byte, ByVal tick As GData.GTicket, ByVal Usage As Short, ByVal StartValidityDate As Date, ByVal depot As Boolean)

        Public Sub New(ByVal OrderItem As IntegrationTicketOrder)
            Tickets.Add(New TicketControl(OrderItem))
        End Sub

        Public Sub New()

        End Sub
    End Class

    ''' <summary>
    ''' Handler whose Init and both photo methods are empty, so calls on it have no effect.
    ''' </summary>
    Private Class ValContNAC
        Inherits ValControl
        Public Sub New(ByVal OrderItem As IntegrationTicketOrder)
            MyBase.New(OrderItem)
        End Sub
        Public Sub New()
        End Sub

        Public Overrides Sub Init(ByVal Order As IntegrationOrder, ByVal publishedTicket As GDta.GPublishedTicket, _
                                    ByVal OrderItem As IntegrationTicketOrder)
        End Sub
        Public Overrides Sub SendPhotoToControl(ByVal ClientCode As String, ByVal tick As GData.GTicket, ByVal Usage As Short, ByVal StartValidityDate As Date, ByVal depot As Boolean)
        End Sub

        Public Overrides Sub SendPhotoToControl(ByVal Img() As Byte, ByVal tick As GData.GTicket, ByVal Usage As Short, ByVal StartValidityDate As Date, ByVal depot As Boolean)

        End Sub

    End Class

    ''' <summary>
    ''' Handler that parses or looks up the emit domain, cash desk and control number. It composes
    ''' UPID from them and writes photo files named after them.
    ''' </summary>
    Private Class ValControl370
        Inherits ValControl
        ''' <summary>
        ''' Set by Init. It is both the first part of each UPID and a part of every photo file name.
        ''' </summary>
        Public EmitDomain As String
        Public Sub New(ByVal OrderItem As IntegrationTicketOrder)
            MyBase.New(OrderItem)
        End Sub


        ''' <summary>
        ''' Connects to access control for the order's contract company and does nothing more if the
        ''' connection is not valid. For each ticket, it takes the emit domain, cash desk and
        ''' control number from the permission serial number split on '-'. With four parts these are
        ''' parts 1 to 3, and with three parts they are parts 0 to 2. Any other length falls back to
        ''' the '370-Domain' published property and a reservation-id lookup.
        ''' </summary>
        Public Overrides Sub Init(ByVal Order As IntegrationOrder, ByVal publishedTicket As GDta.GPublishedTicket, _
                                    ByVal OrderItem As IntegrationTicketOrder)
            Dim retour As Boolean

            Dim GPP As New GDta.GPublishedProperty
            Dim g370CD As New GDta.G370WebCashDesk
            Dim idg7 As Integer
            Dim v() As String
            Dim valid As ValidationView
            Dim idpr As DTAReservationIdView
            Dim ids7p As G7PermissionIdView
            valid = GAccessControl.CurrentAccessControl.Connect(Order.Contract_CompanyCode.Value)
            If valid.Value Then
                For Each tick As TicketControl In Tickets
                    ' The serial number is read from OrderItem, not from the ticket, so every
                    ' ticket in Tickets gets the same parsed values.
                    v = OrderItem.PermissionSerialNumber.Value.Split(CChar("-"))
                    ' For example, 'X-7-12-345' gives EmitDomain 7, CashDeskCode 12 and
                    ' ControlNumber 345. The three-part '7-12-345' gives the same values.
                    If v.Length = 4 Then
                        CashDeskCode = v(2)
                        tick.ControlNumber = CInt(v(3))
                        EmitDomain = v(1)
                    ElseIf v.Length = 3 Then
                        CashDeskCode = v(1)
                        tick.ControlNumber = CInt(v(2))
                        EmitDomain = v(0)
                    Else

                        retour = GPP.Find(publishedTicket.CompanyCode, publishedTicket.InternalRef, New GBasic.GBString("370-Domain"))
                        ' When the property or its web cash desk is not found, EmitDomain,
                        ' CashDeskCode and ControlNumber keep their earlier values, and UPID is
                        ' still built from them below.
                        If retour Then
                            ' Domain is set only on this fallback path. After a three- or
                            ' four-part serial it keeps its earlier value, which is empty by
                            ' default.
                            Domain = GPP.PValue.Value
                            ' The property value is also read as the integer id of the web cash
                            ' desk to look up.
                            idg7 = CInt(GPP.PValue.Value)
                            retour = g370CD.Find(publishedTicket.CompanyCode, idg7)
                            If retour Then
                                idpr = New DTAReservationIdView
                                ' The lookup key pairs the web cash desk's client id with the
                                ' order item's ticket item id.
                                idpr.ClientId = g370CD.ClientID.Value
                                idpr.TicketItemId = OrderItem.TicketItemID.Value

                                ids7p = GAccessControl.CurrentAccessControl.GetG7PermissionId(idpr, tick.ACReservationNumber.Value)
                                CashDeskCode = ids7p.CashDeskCode

                                tick.ControlNumber = ids7p.SerialNumber
                                EmitDomain = ids7p.CompanyCode
                            End If
                        End If
                    End If
                    ' For example, EmitDomain 7, cash desk 12 and control number 345 give UPID
                    ' '7_12_345'.
                    tick.UPID = EmitDomain & "_" & CashDeskCode & "_" & tick.ControlNumber.ToString
                Next
            End If

        End Sub

        ''' <summary>
        ''' Copies the client's photo, PathPhoto\&lt;code&gt;.jpg, once per ticket into the shared
        ''' photo\control folder. Each file is named from Domain, the unit code with a two-digit
        ''' usage, EmitDomain, CashDeskCode, chid-kcnr, the control number and the end date as
        ''' yyyyMMdd. For example, Domain 5, unit U, usage 3, EmitDomain 7, desk 12, chid 1, kcnr 2
        ''' and control 345 give '5_U03_7_12_1-2_345_' followed by the date and '.jpg'. An empty
        ''' client code returns at once.
        ''' </summary>
        Public Overrides Sub SendPhotoToControl(ByVal ClientCode As String, ByVal tick As GData.GTicket, ByVal Usage As Short, ByVal StartValidityDate As Date, ByVal depot As Boolean)
            If ClientCode = "" Then
                Exit Sub
            End If

            Dim f As GBasicFile
            Dim Rep As String
            Dim EndDate As Date

            For Each tick370 As TicketControl In Tickets

                f = New GBasicFile(GGlobal.GGC.PathPhoto & "\" & ClientCode & ".jpg")
                ' An inaccessible source file ends the whole method, so neither this ticket nor
                ' any later one gets a copy.
                If f.IsAccessible(False) = False Then
                    Exit Sub
                End If

                ' CalcEndValidityDate computes the end date from the ticket, usage, start date and
                ' depot flag. Only that date's yyyyMMdd form goes into the name.
                EndDate = CalcEndValidityDate(tick, Usage, StartValidityDate, depot)

                ' Path.Combine is used only for the shared path and 'photo'. The rest is joined
                ' with literal backslashes and underscores, so the name starts with '_' when
                ' Domain is empty.
                Rep = IO.Path.Combine(GGlobal.GD.GSharedPath, "photo") & "\control\" & Domain
                Rep = Rep & "_" & tick.Unit_Code.Value & Usage.ToString("00")
                Rep = Rep & "_" & EmitDomain & "_" & CashDeskCode & "_" & tick370.chid & "-" & tick370.kcnr & "_" & tick370.ControlNumber & "_"
                Rep = Rep & EndDate.ToString("yyyyMMdd") & ".jpg"
                ' The copy overwrites, so sending again for the same ticket and end date replaces
                ' the earlier file.
                f.Copy(Rep, True)
            Next
        End Sub
        ''' <summary>
        ''' Writes the given bytes, once per ticket, to a file named the same way as in the
        ''' client-code overload. No source file is checked here. FileMode.Create truncates an
        ''' existing file of that name, and the Finally block closes the stream even when the write
        ''' throws.
        ''' </summary>
        Public Overrides Sub SendPhotoToControl(ByVal img() As Byte, ByVal tick As GData.GTicket, ByVal Usage As Short, ByVal StartValidityDate As Date, ByVal depot As Boolean)

            Dim EndDate As Date
            Dim Rep As String
            Dim strem As IO.FileStream
            For Each tick370 As TicketControl In Tickets

                EndDate = CalcEndValidityDate(tick, Usage, StartValidityDate, depot)

                Rep = IO.Path.Combine(GGlobal.GD.GSharedPath, "photo") & "\control\" & Domain
                Rep = Rep & "_" & tick.Unit_Code.Value & Usage.ToString("00")
                Rep = Rep & "_" & EmitDomain & "_" & CashDeskCode & "_" & tick370.chid & "-" & tick370.kcnr & "_" & tick370.ControlNumber & "_"
                Rep = Rep & EndDate.ToString("yyyyMMdd") & ".jpg"

                strem = New IO.FileStream(Rep, IO.FileMode.Create)

                Try
                    strem.Write(img, 0, img.Length)
                Finally
                    strem.Close()
                End Try
            Next
        End Sub

    End Class

    ''' <summary>
    ''' Handler whose cash desk code comes from the caller. For items coupled by number, it derives
    ''' chid and kcnr from the identification barcode. Its photo methods do nothing.
    ''' </summary>
    Private Class ValControlHS2
        Inherits ValControl
        ''' <summary>
        ''' Set from the published ticket's company code at the end of Init.
        ''' </summary>
        Dim CompanyCode As String

        Public Sub New(ByVal OrderItem As IntegrationTicketOrder, ByVal CashDeskCode As String)
            MyBase.New(OrderItem)
            Me.CashDeskCode = CashDeskCode
            ' Only items coupled by number get their identifiers from the barcode. The
            ' TicketControl constructor left CTNUM empty for them.
            If OrderItem.IdentificationType = GDta.GDeclaration.EIdentificationType.CoupledByNumber Then
                For Each tick As TicketControl In Tickets
                    tick.chid = "12"
                    ' For example, a barcode with cash desk id 7 and ticket id 345 gives kcnr
                    ' '0070000345' and CTNUM '12-0070000345'.
                    tick.kcnr = GetBarcodeSerialNumber(OrderItem.Identification.Value)
                    tick.CTNUM = tick.chid & "-" & tick.kcnr

                Next
            End If
        End Sub

        ''' <summary>
        ''' Looks up each ticket's permission id, keyed on the constructor's cash desk code and an
        ''' empty ticket item id. The key is built once before the loop, so replacing CashDeskCode
        ''' inside the loop does not change later lookups. Unlike ValControl370.Init, it makes no
        ''' Connect call and copies UPID whole from the permission serial number instead of
        ''' composing it.
        ''' </summary>
        Public Overrides Sub Init(ByVal Order As IntegrationOrder, ByVal publishedTicket As GDta.GPublishedTicket, _
                                    ByVal OrderItem As IntegrationTicketOrder)
            Dim id1 As New DTAReservationIdView
            Dim id2 As G7PermissionIdView
            id1.ClientId = CashDeskCode
            id1.TicketItemId = ""
            For Each tick370 As TicketControl In Tickets
                id2 = GSDControl.GAccessControl.CurrentAccessControl.GetG7PermissionId(id1, tick370.ACReservationNumber.Value)
                CashDeskCode = id2.CashDeskCode
                tick370.ControlNumber = id2.SerialNumber
                If OrderItem.PermissionSerialNumber IsNot Nothing Then
                    tick370.UPID = OrderItem.PermissionSerialNumber.Value
                End If
            Next
            CompanyCode = publishedTicket.CompanyCode.Value
        End Sub
        Public Overrides Sub SendPhotoToControl(ByVal ClientCode As String, ByVal tick As GData.GTicket, ByVal Usage As Short, ByVal StartValidityDate As Date, ByVal depot As Boolean)


        End Sub

        Public Overrides Sub SendPhotoToControl(ByVal img() As Byte, ByVal tick As GData.GTicket, ByVal Usage As Short, ByVal StartValidityDate As Date, ByVal depot As Boolean)


        End Sub

        ''' <summary>
        ''' Joins the barcode's cash desk id padded to three digits with its ticket id padded to
        ''' seven digits. A barcode with desk 7 and ticket 345 gives '0070000345'.
        ''' </summary>
        Private Function GetBarcodeSerialNumber(ByVal identificator As String) As String
            Dim ticketnumber As String
            Dim clientnumber As String
            Dim hs2 As bm_HS2
            hs2 = bm_HS2.FromBarcodeString(identificator)
            clientnumber = hs2.CashDeskID.ToString("000")
            ticketnumber = hs2.TicketID.ToString("0000000")
            Return clientnumber & ticketnumber
        End Function

    End Class

    Public Delegate Sub CashStateEventEventHandler(ByVal CashStateId As String, ByVal TransactionId As String, ByVal message As String)


    Private Enum ErrGsaleGenerator As Integer
        ErrNoSale = 1
        ErrUpdtTrans = 2
        ErrQuery = 3
        ErrNoPartner = 4
        ErrNoVendor = 5
        ErrNoContrCust = 6
        LNotransac = 8
        LTransCount = 9
        LProcTrans = 10
        LProcSales = 11
        LNoSales = 12
        ErrNoPayment = 13
        ErrNoConfig = 14
        ErrNoPerson = 15
        ErrOnClient = 16
        ErrLinkedAndMainDifferent = 17
        ErrNoOrderPayment = 18
        LProcCRMSales = 19
        ErrAnonymousCRMOrder = 20
        ErrNoTicketNumber = 21
        ErrB2BChanged = 22
        WarnTrunquedText = 23
        WarnUnknowB2B = 24
        LogInitforDate = 25
        LogStop = 26
        LogShiftInit = 27
        LogErrSale = 28
        LogCatalogId = 29

    End Enum

    Public Delegate Sub ErrorEventEventHandler(ByVal err As GBasic.GError)
    Public Delegate Sub MessageEventEventHandler(ByVal message As String)
    Public Delegate Sub OrderItemErrorEventEventHandler(ByVal OrderItem As GDta.GOrderItem, ByVal Order As IntegrationOrder)
    Public Delegate Sub ProgressEventEventHandler(ByVal TotalSale As Integer, ByVal CurrentSale As Integer)
    Public Delegate Sub StartCashStateEventEventHandler(ByVal message As String)

    Private Structure B2C_Per_Order
        Dim MainId As String
        Dim Id As String
        Dim B2CNum As Integer
    End Structure
End Class

''' <summary>
''' An order item that also carries the fields of one ticket item. The ticket fields are prefixed
''' with T where their names would clash with the order item's own.
''' </summary>
Public Class IntegrationTicketOrder
    Inherits GDta.GOrderItem

    Public TicketItemID As New GBasic.GBString
    Public TContact_CompanyCode As New GBasic.GBString
    Public TContact_Id As New GBasic.GBString
    Public TIntegrationStatus As GDta.GDeclaration.EIntegrationStatus
    Public IsCanceled As New GBasic.GBBoolean
    Public TicketNumber As Integer
    Public Identification As New GBasic.GBString
    Public IdentificationType As GDta.GDeclaration.EIdentificationType = GDta.GDeclaration.EIdentificationType.NumberSerialTicketUnknowedByConpt
    Public TReservationNumber As New GBasic.GBString
    Public ACReservationNumber As New GBasic.GBString
    Public TErrorCode As Integer
    Public TErrorMessage As New GBasic.GBString

    Public PermissionSerialNumber As New GBasic.GBString
    Public ACPermissionSerialNumber As New GBasic.GBString

    Public Sub New(ByVal OrderItem As GDta.GOrderItem, ByVal TicketItem As GDta.GTicketItem)
        CopyVal(OrderItem, TicketItem)
    End Sub

    ''' <summary>
    ''' Copies the order item's fields first. Ticket fields follow only when a ticket item is given
    ''' and the item is not a group item. Otherwise they keep their defaults: empty values, zero
    ''' numbers and IdentificationType NumberSerialTicketUnknowedByConpt.
    ''' </summary>
    Private Sub CopyVal(ByVal OrderItem As GDta.GOrderItem, ByVal TicketItem As GDta.GTicketItem)
        Me.CanceledQuantity = OrderItem.CanceledQuantity
        Me.ConsumerCategoryID.Value = OrderItem.ConsumerCategoryID.Value
        Me.Contact_CompanyCode.Value = OrderItem.Contact_CompanyCode.Value
        Me.Contact_ContactID.Value = OrderItem.Contact_ContactID.Value
        Me.CurrencyCode.Value = OrderItem.CurrencyCode.Value
        Me.ErrorCode = OrderItem.ErrorCode
        Me.ErrorMessage.Value = OrderItem.ErrorMessage.Value
        Me.IntegrationStatus = OrderItem.IntegrationStatus
        Me.IsDepotTicket.Value = OrderItem.IsDepotTicket.Value
        Me.MainOrderItemID.Value = OrderItem.MainOrderItemID.Value
        Me.OperationType = OrderItem.OperationType
        Me.Order_InternalRef.Value = OrderItem.Order_InternalRef.Value
        Me.OrderItemID.Value = OrderItem.OrderItemID.Value
        Me.OrderItemType = OrderItem.OrderItemType
        Me.OrderType = OrderItem.OrderType
        Me.PriceCategoryID.Value = OrderItem.PriceCategoryID.Value
        Me.ProductID.Value = OrderItem.ProductID.Value
        Me.Quantity = OrderItem.Quantity
        Me.ReservationNumber.Value = OrderItem.ReservationNumber.Value
        Me.TicketPrice.Value = OrderItem.TicketPrice.Value
        Me.ValidityStartDate.Value = OrderItem.ValidityStartDate.Value
        Me.SuccessfulFlag = OrderItem.SuccessfulFlag

        If Not TicketItem Is Nothing AndAlso Me.OrderItemType <> GDta.GOrderItem.OrderItemTypeEnum.GroupItem Then
            Me.TicketItemID.Value = TicketItem.TicketItemID.Value
            ' This overrides the quantity copied from the order item above, so each object counts
            ' as a single ticket.
            Me.Quantity = 1
            Me.TContact_CompanyCode.Value = TicketItem.Contact_CompanyCode.Value
            Me.TContact_Id.Value = TicketItem.Contact_ContactID.Value
            Me.TIntegrationStatus = TicketItem.IntegrationStatus
            Me.IsCanceled.Value = TicketItem.IsCanceled.Value
            Me.TicketNumber = TicketItem.TicketNumber
            Me.Identification.Value = TicketItem.Identification.Value
            Me.IdentificationType = TicketItem.IdentificationType
            Me.TReservationNumber.Value = TicketItem.ReservationNumber.Value
            Me.ACReservationNumber.Value = TicketItem.ACReservationNumber.Value
            Me.TErrorCode = TicketItem.ErrorCode
            Me.TErrorMessage.Value = TicketItem.ErrorMessage.Value
            Me.PermissionSerialNumber.Value = TicketItem.PermissionSerialNumber.Value
            Me.ACPermissionSerialNumber.Value = TicketItem.ACPermissionSerialNumber.Value

        End If

    End Sub

    ''' <summary>
    ''' Builds a new GTicketItem from the ticket fields plus the order reference and order item id.
    ''' It then calls Update with the given commit flag and returns that call's result.
    ''' </summary>
    Public Function updateTicketItem(ByVal GCommit As Boolean) As Boolean
        Dim TI As New GDta.GTicketItem
        TI.ACReservationNumber.Value = Me.ACReservationNumber.Value
        TI.Contact_CompanyCode.Value = Me.TContact_CompanyCode.Value
        TI.Contact_ContactID.Value = Me.TContact_Id.Value
        TI.ErrorCode = Me.TErrorCode
        TI.ErrorMessage.Value = Me.TErrorMessage.Value
        TI.IntegrationStatus = Me.TIntegrationStatus
        TI.IsCanceled.Value = Me.IsCanceled.Value
        TI.Identification.Value = Me.Identification.Value
        TI.IdentificationType = Me.IdentificationType
        TI.Order_InternalRef.Value = Me.Order_InternalRef.Value
        TI.OrderItemID.Value = Me.OrderItemID.Value
        TI.PermissionSerialNumber.Value = Me.PermissionSerialNumber.Value
        TI.ReservationNumber.Value = Me.TReservationNumber.Value
        TI.TicketItemID.Value = Me.TicketItemID.Value
        TI.TicketNumber = Me.TicketNumber
        TI.ACPermissionSerialNumber.Value = Me.ACPermissionSerialNumber.Value
        Return TI.Update(GCommit)

    End Function

    ''' <summary>
    ''' True only when the identification type is UnknowedIdentification. The default type set on
    ''' the field gives False.
    ''' </summary>
    Public ReadOnly Property IsBookingWithoutDataCarrier() As Boolean
        Get
            Return IdentificationType = GDta.GDeclaration.EIdentificationType.UnknowedIdentification
        End Get
    End Property
End Class
