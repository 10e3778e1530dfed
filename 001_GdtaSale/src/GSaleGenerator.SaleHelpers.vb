' Turns external order items and published tickets into sale operations, reads price-group links
' to more-info items and linked tickets, and checks or reshapes an integration order before sales
' are generated. A sale is built in order: InitGSaleWithESale sets price, quantity, amounts and
' validity start, then InitGsaleWithPubTick adds tax, ticket and label data, then
' InsertAndUpdateGsale stores it. The class-level LinkedTicketsProperties collection is filled by
' MakeSeparatePrintingCol and read by checkIfSeparatePrinting, so the fill must run first for a
' given price category and product. MakeB2COrder splits multi-quantity order items whose tickets
' carry other contacts, and adds each new item both to its result and to the caller's
' Order.OrderItems.
Option Strict Off
Option Explicit On

Imports GBasicCS
Imports GData
Imports GBasic

Partial Public Class GSaleGenerator

#Region "Event Declarations..."

#End Region

#Region "Variables Declaration..."


#End Region

#Region "Private Functions..."

    ''' <summary>
    ''' Returns True when any more-info linked to Ticket in PriceGroup is a picture type whose code
    ''' equals the configured MoreInfoPhotoControl. The loop never exits early, so every link is
    ''' visited, and a ticket with no links returns False.
    ''' </summary>
    Private Function IsPhotoNeeded(ByVal PriceGroup As GData.GPriceGroup, ByVal Ticket As GData.GTicket) As Boolean
        Dim MI As New GData.GMoreInfo
        Dim MiMandatory As New GBBoolean, MiReadOnly As New GBBoolean
        Dim MIValFrom As New GBDate, MIValTo As New GBDate
        Dim MiGrp As Short
        Dim MiTypeOrder As Short
        Dim IsBetween As New GBBoolean
        Dim HasLink As Boolean
        Dim bFind As Boolean = False

        ' Each FindFirst and FindNext call refills MI and the other arguments with the current
        ' link, and the loop ends when FindNext returns False.
        HasLink = Ticket.FindFirstLinkMoreInfoInPG(PriceGroup, MI, MiMandatory, MiReadOnly, MIValFrom, MIValTo, MiTypeOrder, MiGrp, IsBetween)
        Do While HasLink
            If MI.MIType = GData.GDeclaration.EMoreInfoType.EMIT_PictureMoreInfo Then
                If GGlobal.GSDControlGSDGlobal_definst.GGSDC.MoreInfoPhotoControl = MI.Code.Value Then
                    bFind = True
                End If
            End If
            ' FindNext is called on the same Ticket that began the walk with FindFirst; the price
            ' group is given only to the first call.
            HasLink = Ticket.FindNextLinkMoreInfoInPG(MI, MiMandatory, MiReadOnly, MIValFrom, MIValTo, MiTypeOrder, MiGrp, IsBetween)
        Loop

        IsPhotoNeeded = bFind
    End Function

    ''' <summary>
    ''' Returns the smallest ticket number of the partner order item matching Esale, or 0 when the
    ''' partner, the order item or any ticket item is missing.
    ''' </summary>
    Private Function FindOriginalNum(ByVal Esale As GDta.GOrderItem, ByVal Order As GdtaSale.IntegrationOrder) As Integer
        Dim sAppOrderItemCode As String
        Dim oAppOrderItem As New GDta.GOrderItem
        Dim oAppOrder As New GDta.GOrder
        Dim oDtaPartner As New GDta.GPartner
        Dim Ticks As New GBasic.GGenericCollection(Of GDta.GTicketItem)
        Dim iMin As Integer
        Dim oTicket As GDta.GTicketItem

        sAppOrderItemCode = Trim(Esale.OrderItemID.Value)
        ' Drops the last two characters of the trimmed ID, so "12345AB" becomes "12345". The ID
        ' must have at least two characters, otherwise Substring throws.
        sAppOrderItemCode = sAppOrderItemCode.Substring(0, sAppOrderItemCode.Length - 2)

        ' The partner is looked up from the order's partner company code and partner code, not
        ' from the order item.
        If oDtaPartner.Find(Order.Partner_CompanyCode, Order.Partner_Code) Then
            If oDtaPartner.GetOrderItemData(New GBString(sAppOrderItemCode), oAppOrder, oAppOrderItem) Then
                If Not oAppOrderItem Is Nothing Then
                    If oAppOrderItem.GetAllTicketItems(Ticks) Then
                        ' Integer.MaxValue is the sentinel; tickets 17, 9 and 12 give 9. With no
                        ' tickets iMin stays at the sentinel and the function falls through to
                        ' return 0.
                        iMin = Integer.MaxValue
                        For Each oTicket In Ticks
                            If oTicket.TicketNumber < iMin Then
                                iMin = oTicket.TicketNumber
                            End If
                        Next
                        If iMin <> Integer.MaxValue Then 'looking for integer.maxvalue
                            Return iMin
                        End If
                    End If
                End If
            End If
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Copies price, quantity, amounts and validity from the order item into G7Sale; the sign of
    ''' the price depends on the operation type.
    ''' </summary>
    Private Sub InitGSaleWithESale(ByVal ESale As GDta.GOrderItem, ByRef G7Sale As GSale.GSOperation)
        G7Sale.Deposit.Value = ESale.IsDepotTicket.Value
        ' Any operation type other than EOT_Sale negates the price. A price of 20 with quantity 3
        ' gives Amount 60 for a sale and -60 for any other type.
        If ESale.OperationType = GDta.GDeclaration.EOperationType.EOT_Sale Then
            G7Sale.TicketPrice.Value = ESale.TicketPrice.Value
        Else
            G7Sale.TicketPrice.Value = ESale.TicketPrice.Value * -1
        End If
        G7Sale.Quantity = ESale.Quantity
        G7Sale.Amount.Value = G7Sale.TicketPrice.Value * ESale.Quantity
        ' CurrencyAmount equals Amount because the amount is kept in the main currency, whose code
        ' and formatted label are set next.
        G7Sale.CurrencyAmount.Value = G7Sale.Amount.Value
        G7Sale.MainCurrencyCode.Value = GGlobal.GDataGDGlobal_definst.GD.MainCurrency.Code.Value
        G7Sale.Amountlabel.Value = GGlobal.GDataGDGlobal_definst.GD.MainCurrency.FormatCurr(G7Sale.Amount.Value)

        G7Sale.CompanyCode.Value = CompanyCode.Value

        ' Without a start date the sale runs from today to the configured EndDate. With one, the
        ' end date is set to null so that InitGsaleWithPubTick works it out from the ticket.
        If ESale.ValidityStartDate.DateIsNull() Then
            G7Sale.StartValidityDate.Value = Today
            G7Sale.EndValidityDate.Value = GGlobal.GDataGDGlobal_definst.GD.GDConfig.EndDate.Value
        Else
            G7Sale.StartValidityDate.Value = ESale.ValidityStartDate.Value
            G7Sale.EndValidityDate.SetDateNull()
        End If


    End Sub

    ''' <summary>
    ''' Fills tax, ticket and label fields from the ticket and published ticket. It needs
    ''' OperationDate and StartValidityDate already set, since the tax lookup and the label read
    ''' them.
    ''' </summary>
    Private Sub InitGsaleWithPubTick(ByVal G7Tic As GData.GTicket, ByVal PubTick As GDta.GPublishedTicket, ByVal PriceGroup As GData.GPriceGroup, ByRef G7Sale As GSale.GSOperation)
        Dim TauxTVA As New GBasic.GBDouble

        ' The tax rate is looked up for the ticket's tax code at the operation date; the lookup
        ' result is not checked, and TauxTVA is copied whatever it holds.
        GGlobal.GDataGDGlobal_definst.GD.FindTaxRate(G7Tic.Tax_CompanyCode, G7Tic.TaxCode, G7Sale.OperationDate, TauxTVA)
        G7Sale.TaxRate.Value = TauxTVA.Value
        G7Sale.TicketCode.Value = G7Tic.Code.Value
        G7Sale.TicketCompanyCode.Value = G7Tic.CompanyCode.Value
        G7Sale.TicketLabel.Value = G7Tic.Label.Value
        G7Sale.TicketMinUnit = PubTick.TicketMinUnit
        G7Sale.Usage = PubTick.TicketUsage
        ' The label layout depends on the cash desk mode: "ticket - price group - date" on one
        ' line, or the date then the ticket label on a second line.
        If GGBasic.IsNewCashDesk Then
            G7Sale.Label.Value = G7Sale.TicketLabel.Value & " - " & PriceGroup.Label.Value & " - " & _
                                    G7Sale.StartValidityDate.DateFormatString
        Else
            G7Sale.Label.Value = G7Sale.StartValidityDate.DateFormatString & vbCrLf & G7Sale.TicketLabel.Value
        End If

        G7Sale.PriceGroupCode.Value = PubTick.PriceGroupCode.Value

        ' An end date is computed only when it is still null, which happens when the order item
        ' gave an explicit start date.
        If G7Sale.EndValidityDate.DateIsNull() Then
            G7Tic.CalculateStopValidityDateInPG(PriceGroup, G7Sale.StartValidityDate, PubTick.TicketUsage, G7Sale.EndValidityDate)
        End If

    End Sub

    ''' <summary>
    ''' Stores G7Sale with AddNewUpdateSOperation and then writes it again with Update. On failure
    ''' in either step it traces the global error, raises ErrorEvent at level EEL_ErrorCanStop and
    ''' returns False.
    ''' </summary>
    Private Function InsertAndUpdateGsale(ByVal G7Sale As GSale.GSOperation) As Boolean
        Dim vDate As Date
        Dim vTotal As Short

        'La sauvegarde de l'operation en base G7 pose une date systeme
        'en date d'operation. Il faut sauvegarder puis restaurer cette date
        vDate = G7Sale.OperationDate.Value
        ' RealNumberOfPrinted is saved along with the date and restored after the add, so both
        ' keep their values from before the add.
        vTotal = G7Sale.RealNumberOfPrinted

        'ajoute ticket dans la table Sale
        If Not GGlobal.GSaleGSLGlobal_definst.GSL.AddNewUpdateSOperation(G7Sale, 1, False) Then
            GGlobal.trace.Print(GBasicCS.TraceLevel.TraceError, GGlobal.Error.message.Message)
            GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.EEL_ErrorCanStop
            RaiseEvent ErrorEvent(GGlobal.Error)
            Return False
        End If

        G7Sale.OperationDate.Value = vDate
        G7Sale.RealNumberOfPrinted = vTotal

        ' The restored date and print count reach storage only through this second write; leaving
        ' it out would keep the values set by the add.
        If Not G7Sale.Update(False) Then
            GGlobal.trace.Print(GBasicCS.TraceLevel.TraceError, GGlobal.Error.message.Message)
            GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.EEL_ErrorCanStop
            RaiseEvent ErrorEvent(GGlobal.Error)
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Returns True when MoreInfoCode is one of the mandatory more-info links of the published
    ''' ticket's ticket in its price group. The Static locals keep the last price group, ticket and
    ''' link set between calls on this instance, so links are only read again when PubTicket names
    ''' another price group, ticket or min unit.
    ''' </summary>
    Private Function SaleMoreInfoManager(ByVal PubTicket As GDta.GPublishedTicket, ByVal MoreInfoCode As String) As Boolean
        Static G7Tic As New GTicket
        Static PriceGroup As New GPriceGroup
        Static G7TicMISet As New Collection
        Dim bRes As Boolean
        Dim HasLink As Boolean
        Dim MiGrp As Short
        Dim MiTypeOrder As Short

        bRes = True
        ' The cache is reused only when all five fields match the stored price group and ticket;
        ' any single difference reloads both.
        If PubTicket.PriceGroupCode.Value <> PriceGroup.Code.Value Or _
            PubTicket.PriceGroupCompanyCode.Value <> PriceGroup.CompanyCode.Value Or _
            (PubTicket.TicketCompanyCode.Value <> G7Tic.CompanyCode.Value) Or _
            (PubTicket.TicketCode.Value <> G7Tic.Code.Value) Or _
            (PubTicket.TicketMinUnit <> G7Tic.MinUnit) Then

            Dim MI As New GData.GMoreInfo
            Dim MiMandatory As New GBBoolean, MiReadOnly As New GBBoolean
            Dim IsBetween As New GBBoolean
            Dim MIValFrom As New GBDate, MIValTo As New GBDate
            Dim Link As GBasic.GCodeAndCompany

            ' A failed lookup returns False before the set is rebuilt.
            bRes = GGlobal.GDataGDGlobal_definst.GD.FindPriceGroup(PubTicket.PriceGroupCompanyCode, PubTicket.PriceGroupCode, PriceGroup)
            If Not bRes Then
                Return False
            End If

            bRes = GGlobal.GDataGDGlobal_definst.GD.FindTicketInPG(PriceGroup.CompanyCode, PriceGroup.Code, PubTicket.TicketCompanyCode, PubTicket.TicketCode, PubTicket.TicketMinUnit, G7Tic)
            If Not bRes Then
                Return False
            End If

            ' The set is rebuilt from empty, so links from the previous ticket don't remain.
            G7TicMISet = New Collection

            HasLink = G7Tic.FindFirstLinkMoreInfoInPG(PriceGroup, MI, MiMandatory, MiReadOnly, MIValFrom, MIValTo, MiTypeOrder, MiGrp, IsBetween)
            Do While HasLink
                ' Only mandatory links are kept, keyed "CompanyCode-Code", so company "C1" and
                ' code "M7" give key "C1-M7". MoreInfoCode must use that same form to match.
                ' Collection.Add throws on a repeated key.
                If MiMandatory.Value Then
                    Link = New GCodeAndCompany
                    Link.CompanyCode = MI.CompanyCode.Value
                    Link.Code = MI.Code.Value
                    G7TicMISet.Add(Link, MI.CompanyCode.Value & "-" & MI.Code.Value)
                End If
                HasLink = G7Tic.FindNextLinkMoreInfoInPG(MI, MiMandatory, MiReadOnly, MIValFrom, MIValTo, MiTypeOrder, MiGrp, IsBetween)
            Loop
        End If

        ' An empty set gives False; otherwise Contains tests the key, not the stored value.
        If G7TicMISet.Count > 0 Then
            SaleMoreInfoManager = G7TicMISet.Contains(MoreInfoCode)
        Else
            SaleMoreInfoManager = False
        End If


    End Function

    ''' <summary>
    ''' True only when the contract customer is found and its OrderEntry flag is set; a failed
    ''' lookup gives False.
    ''' </summary>
    Private Function Voucherisable(ByVal ContractCustomerCode As GBasic.GBString, ByVal ContractCustomerCompanyCode As GBasic.GBString) As Boolean
        Dim bRes As Boolean
        Dim ContractCustomer As New GContractCustomer
        ' Find takes the company code first, which is the reverse of this function's parameter
        ' order.
        bRes = ContractCustomer.Find(ContractCustomerCompanyCode, ContractCustomerCode)
        If bRes Then
            Return ContractCustomer.OrderEntry.Value
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Looks up the order item by MorderId and returns the Boolean stored by
    ''' MakeSeparatePrintingCol for its price category, product and the published ticket. An unknown
    ''' order item or key gives False.
    ''' </summary>
    Private Function checkIfSeparatePrinting(ByVal OrderCol As GBasic.GGenericCollection(Of IntegrationOrderItem), ByVal MorderId As GBasic.GBString, ByVal PT As GDta.GPublishedTicket) As Boolean
        Dim key As String
        Dim ComI As New GDta.GOrderItem
        If OrderCol.ExistItem(MorderId.Value) Then
            ComI = OrderCol.FindItem(MorderId.Value)
            ' The key must match MakeSeparatePrintingCol exactly: category "PC1", product "P9",
            ' ticket "T1" and min unit 3 give "PC1|P9|T103", with the min unit padded to two
            ' digits and no separator before it.
            key = ComI.PriceCategoryID.Value & "|" & ComI.ProductID.Value & "|" & PT.TicketCode.Value & PT.TicketMinUnit.ToString("00")
            If LinkedTicketsProperties.ExistItem(key) Then
                Return LinkedTicketsProperties.FindItem(key)
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Records, for each ticket linked to Tick in its price group, whether it is printed with its
    ''' parent (True when not sold separately), keyed by price category, product, linked ticket code
    ''' and min unit.
    ''' </summary>
    Private Sub MakeSeparatePrintingCol(ByVal PTick As GDta.GPublishedTicket, ByVal Tick As GData.GTicket)
        Dim key As String
        key = PTick.PriceCategoryID.Value & "|" & PTick.ProductID.Value
        ' The two-part key marks this price category and product as done, so the links are read
        ' only once per pair even when many published tickets share it.
        If LinkedTicketsProperties.ExistItem(key) Then
            Exit Sub
        End If
        LinkedTicketsProperties.Add(True, key)

        Dim ok As Boolean

        Dim PriceGroup As New GPriceGroup

        ' The result of FindPriceGroup is not tested; ok is set again by the first link lookup
        ' below.
        ok = GGlobal.GDataGDGlobal_definst.GD.FindPriceGroup(PTick.PriceGroupCompanyCode, PTick.PriceGroupCode, PriceGroup)

        Dim LinkedTicket As New GTicket
        Dim TyLinkedTicket As GData.GDeclaration.ELinkTicketType = GData.GDeclaration.ELinkTicketType.ELT_Transportation
        Dim LinkedTicketSeparateSale As New GBBoolean
        Dim IsInList As New GBBoolean
        Dim LinkInCascade As New GBBoolean
        Dim IsActuallySeparate As New GBBoolean
        Dim LtDurationType As Short
        Dim LtPriceIsForDepositPart As New GBBoolean

        ok = Tick.FindFirstLinkTicketInPG(PriceGroup, LinkedTicket, TyLinkedTicket, LinkedTicketSeparateSale, IsInList, LinkInCascade, LtDurationType, IsActuallySeparate, LtPriceIsForDepositPart)
        Do While ok
            key = PTick.PriceCategoryID.Value & "|" & PTick.ProductID.Value & "|" & LinkedTicket.Code.Value & LinkedTicket.MinUnit.ToString("00")
            ' The stored value is the inverse of the separate-sale flag, so
            ' checkIfSeparatePrinting returns True for linked tickets that are not sold on their
            ' own.
            LinkedTicketsProperties.Add(Not LinkedTicketSeparateSale.Value, key)
            'add the property of the link to the collection
            ok = Tick.FindNextLinkTicketInPG(LinkedTicket, TyLinkedTicket, LinkedTicketSeparateSale, IsInList, LinkInCascade, LtDurationType, IsActuallySeparate, LtPriceIsForDepositPart)
        Loop

    End Sub


    ''' <summary>
    ''' rollback all sales (in case of connection failure)
    ''' </summary>
    ''' <param name="Ord">integration order</param>
    ''' <returns>Boolean:True/False</returns>
    Private Function RollBackSales(ByVal Ord As GdtaSale.IntegrationOrder) As Boolean
        ' Without order items the function exits with the default False.
        Dim ok As Boolean
        Dim OrderColInit As New GDta.GCollectionGOrderItem
        ok = Ord.GetAllOrderItems(OrderColInit)
        If Not ok Then Exit Function

        Dim OrderItem As GDta.GOrderItem
        Dim TcktItem As GDta.GTicketItem
        Dim Col As GBasic.GGenericCollection(Of GDta.GTicketItem)

        ' Each order item and each of its ticket items go back to EIS_NotIntegrated; the Update
        ' results of the ticket items are ignored.
        For Each OrderItem In OrderColInit
            OrderItem.IntegrationStatus = GDta.GDeclaration.EIntegrationStatus.EIS_NotIntegrated
            ok = OrderItem.UpdateIntegrationStatus(False)
            Col = New GBasic.GGenericCollection(Of GDta.GTicketItem)
            If OrderItem.GetAllTicketItems(Col) Then
                For Each TcktItem In Col
                    TcktItem.IntegrationStatus = GDta.GDeclaration.EIntegrationStatus.EIS_NotIntegrated
                    TcktItem.Update(False)
                Next
            End If
        Next

        ' ok holds the status update result of the last order item only; with no order items it is
        ' still True from GetAllOrderItems.
        Return ok
    End Function 'RollBackSales

    ''' <summary>
    ''' True when, within each order item, every ticket item has the same
    ''' IsBookingWithoutDataCarrier value as that item's first ticket.
    ''' </summary>
    Private Function CheckHomogenOrder(ByVal OrderItems As GGenericCollection(Of IntegrationOrderItem)) As Boolean
        Dim RefIsBookingWithoutDataCarrier As Boolean
        Dim Col As GGenericCollection(Of GDta.GTicketItem)
        Dim OrderItem As GDta.GOrderItem
        Dim TicketItem As GDta.GTicketItem
        Dim bFirstFound As Boolean

        For Each OrderItem In OrderItems
            Col = New GGenericCollection(Of GDta.GTicketItem)
            ' bFirstFound is reset for each order item, so the reference is taken again per item,
            ' and two items may differ from each other without failing the check.
            bFirstFound = False

            If OrderItem.GetAllTicketItems(Col) Then
                For Each TicketItem In Col
                    If bFirstFound Then
                        If RefIsBookingWithoutDataCarrier = TicketItem.IsBookingWithoutDataCarrier Then
                            'continue
                        Else
                            ' The first mismatch ends the check; items without ticket items, or an
                            ' empty collection, give True.
                            Return False
                        End If
                    Else
                        RefIsBookingWithoutDataCarrier = TicketItem.IsBookingWithoutDataCarrier
                        bFirstFound = True
                    End If
                Next
            End If
        Next

        Return True
    End Function

    Private Function IsSameB2C(ByVal ticks As GGenericCollection(Of GDta.GTicketItem), ByVal ord As GDta.GOrderItem) As Boolean
        ' ref2 only holds the order item's contact ID and company code for the comparison; no
        ' contact lookup is made.
        Dim ref2 As New GDta.GB2CContact
        ref2.CompanyCode.Value = ord.Contact_CompanyCode.Value
        ref2.ContactID.Value = ord.Contact_ContactID.Value

        For Each t As GDta.GTicketItem In ticks
            ' Tickets without a contact are skipped. A ticket fails when its contact ID or its
            ' company code differs from the order item's.
            If Not String.IsNullOrEmpty(t.Contact_ContactID.Value) Then
                If t.Contact_ContactID.Value = ref2.ContactID.Value And t.Contact_CompanyCode.Value = ref2.CompanyCode.Value Then
                    'continue
                Else
                    Return False
                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' True when both codes are present and the contact found for them is a GB2BContact instance. A
    ''' missing contact gives False, since TypeOf on Nothing is False.
    ''' </summary>
    Private Function IsB2B(ByVal ContactId As GBasic.GBString, ByVal Company As GBasic.GBString) As Boolean
        If String.IsNullOrEmpty(Company.Value) Then Return False
        If String.IsNullOrEmpty(ContactId.Value) Then Return False
        Dim ref As GDta.GContact
        ref = GDta.GContact.GetContact(Company, ContactId)
        If TypeOf ref Is GDta.GB2BContact Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' With a contract customer, fails when any order item or ticket item has a B2B contact while
    ''' the order's own contact is not B2B, or a B2B contact whose ID differs from the order's.
    ''' Without a contract customer it returns True.
    ''' </summary>
    Private Function CheckB2B(ByVal Order As IntegrationOrder, ByVal ColOrder As GDta.GCollectionGOrderItem) As Boolean
        Dim ContractCustomerCode As New GBasic.GBString, ContractCustomerCompanyCode As New GBasic.GBString
        Dim IntervCenterProgram As Boolean
        Dim bContractCustomer As Boolean
        Dim bNotB2BContact As Boolean
        GetContractCustomer(Order, ContractCustomerCode, ContractCustomerCompanyCode, IntervCenterProgram)

        ' The order counts as having a contract customer only when GetContractCustomer produced a
        ' non-empty code.
        bContractCustomer = Not String.IsNullOrEmpty(ContractCustomerCode.Value)
        bNotB2BContact = False
        If bContractCustomer Then
            bNotB2BContact = Not IsB2B(Order.Contact_ContactID, Order.Contact_CompanyCode)
        End If

        For Each o As GDta.GOrderItem In ColOrder
            If bContractCustomer Then
                If IsB2B(o.Contact_ContactID, o.Contact_CompanyCode) Then
                    If bNotB2BContact Then
                        Return False
                    Else
                        ' Only contact IDs are compared here; company codes are not.
                        If o.Contact_ContactID.Value <> Order.Contact_ContactID.Value Then
                            Return False
                        End If
                    End If
                End If
            End If

            ' Ticket items are read only for quantities above 1 in absolute value; a quantity of 1
            ' or -1 is checked through the order item alone.
            If Math.Abs(o.Quantity) > 1 Then
                Dim ColTick As New GGenericCollection(Of GDta.GTicketItem)

                If o.GetAllTicketItems(ColTick) Then
                    For Each t As GDta.GTicketItem In ColTick
                        If bContractCustomer Then
                            If IsB2B(t.Contact_ContactID, t.Contact_CompanyCode) Then
                                If bNotB2BContact Then
                                    Return False
                                Else
                                    If t.Contact_ContactID.Value <> Order.Contact_ContactID.Value Then
                                        Return False
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Builds the collection of integration order items, splitting multi-quantity items into single
    ''' units when their ticket items belong to other contacts than the order item. Split units get
    ''' the ID "original##n" and are also added to Order.OrderItems.
    ''' </summary>
    Private Function MakeB2COrder(ByVal Order As IntegrationOrder, ByVal colorder As GDta.GCollectionGOrderItem) As GGenericCollection(Of IntegrationOrderItem)
        Dim B2CColOrder As New GBasic.GGenericCollection(Of IntegrationOrderItem)
        Dim OrderItem As IntegrationOrderItem
        Dim OrderItem2 As IntegrationOrderItem
        Dim maxMainNum As Integer
        Dim maxNum As Integer
        Dim InternalNum As Integer
        Dim B2COrder As New List(Of B2C_Per_Order)
        Dim Ticks As GBasic.GGenericCollection(Of GDta.GTicketItem)
        Dim IsNeedToProceed As Boolean = False
        Dim ItemB2CNum As B2C_Per_Order
        ' B2CNum starts at 1 and rises by one for each ticket whose contact ID differs from the
        ' item's. Quantity 3, item contact X and tickets X, Y, Z give B2CNum 3.
        For Each item As GDta.GOrderItem In colorder
            ItemB2CNum = New B2C_Per_Order
            ItemB2CNum.MainId = item.MainOrderItemID.Value
            ItemB2CNum.Id = item.OrderItemID.Value
            ItemB2CNum.B2CNum = 1
            If Math.Abs(item.Quantity) > 1 Then
                Ticks = New GBasic.GGenericCollection(Of GDta.GTicketItem)
                If item.GetAllTicketItems(Ticks) Then
                    For Each t As GDta.GTicketItem In Ticks
                        If t.Contact_ContactID.Value <> item.Contact_ContactID.Value Then
                            ItemB2CNum.B2CNum += 1
                            IsNeedToProceed = True
                        End If
                    Next
                End If
            End If
            B2COrder.Add(ItemB2CNum)
        Next

        ' When no ticket differs, each item is wrapped once with its ticket items and nothing is
        ' split.
        If Not IsNeedToProceed Then
            For Each ord As GDta.GOrderItem In colorder
                OrderItem = New IntegrationOrderItem(ord)
                ord.GetAllTicketItems(OrderItem.TicketItems)
                B2CColOrder.Add(OrderItem, OrderItem.OrderItemID.Value)
            Next
            Return B2CColOrder
        End If

        Dim itemquantity As Boolean = False

        'first pass : in the case of a product added from the cart
        For Each ord As GDta.GOrderItem In colorder
            ' The first pass handles main items, whose MainOrderItemID is "0".
            If ord.MainOrderItemID.Value = "0" Then
                OrderItem = New IntegrationOrderItem(ord)
                maxMainNum = 0
                maxNum = 0

                ' maxMainNum takes the highest B2CNum among this item's additional products,
                ' maxNum its own. A main item with no additional product leaves maxMainNum at 0
                ' and so goes to the split branch.
                For Each b2c As B2C_Per_Order In B2COrder
                    If b2c.MainId = ord.OrderItemID.Value Then
                        If maxMainNum < b2c.B2CNum Then
                            maxMainNum = b2c.B2CNum
                        End If
                    End If
                    If b2c.Id = ord.OrderItemID.Value Then
                        If maxNum < b2c.B2CNum Then
                            maxNum = b2c.B2CNum
                        End If
                    End If
                Next

                If maxMainNum = 1 And maxNum = 1 Then
                    B2CColOrder.Add(OrderItem, OrderItem.OrderItemID.Value)
                Else
                    GGlobal.trace.Print(GBasicCS.TraceLevel.TraceSensitiveData, "OrderItem : " & OrderItem.OrderItemID.Value & " split ")
                    ' This fills OrderItem.TicketItems, which the loop below redistributes.
                    OrderItem.GetAllTicketItems()
                    itemquantity = ord.Quantity < 0
                    If itemquantity Then
                        OrderItem.Quantity = -1
                    Else
                        OrderItem.Quantity = 1
                    End If

                    B2CColOrder.Add(OrderItem, OrderItem.OrderItemID.Value)
                    ' Each extra unit from 2 to the absolute quantity becomes its own item with
                    ' quantity 1, or -1 for a negative quantity.
                    For i = 2 To Math.Abs(ord.Quantity)
                        OrderItem2 = New IntegrationOrderItem(ord)
                        OrderItem2.OrderItemID.Value = ord.OrderItemID.Value & "##" & i.ToString
                        If itemquantity Then
                            OrderItem2.Quantity = -1
                        Else
                            OrderItem2.Quantity = 1
                        End If

                        ' The new item is added to the caller's order as well, so Order.OrderItems
                        ' grows with each "##" item.
                        Order.OrderItems.Add(OrderItem2, OrderItem2.OrderItemID.Value)

                        InternalNum = 1

                        ' With tickets T1, T2 and T3 and quantity 3, step 2 moves T2 to "ID##2"
                        ' and step 3 moves T3 to "ID##3", so the original item keeps T1. With
                        ' fewer tickets than units, later split items get none.
                        For Each tick As GDta.GTicketItem In OrderItem.TicketItems
                            InternalNum += 1
                            ' InternalNum starts at 1 and is incremented before the test, so the
                            ' first ticket of OrderItem is skipped and stays with it. The next
                            ' ticket gets the new OrderItemID and moves to OrderItem2, one a copy.
                            If InternalNum > 2 Then 'the first is separated from the rest '2 because i begin at 2
                                ' The ticket item's own OrderItemID is rewritten to the new ID
                                ' before it moves.
                                tick.OrderItemID.Value = OrderItem2.OrderItemID.Value
                                OrderItem2.TicketItems.Add(tick)
                                OrderItem.TicketItems.Remove(OrderItem.TicketItems.IndexOf(tick))
                                Exit For
                            End If
                        Next

                        B2CColOrder.Add(OrderItem2, OrderItem2.OrderItemID.Value)
                    Next
                End If
            End If
        Next

        'second pass : the product from the main program
        For Each ord As GDta.GOrderItem In colorder
            ' The second pass handles additional products, linked to a main item by
            ' MainOrderItemID.
            If ord.MainOrderItemID.Value <> "0" Then
                OrderItem2 = New IntegrationOrderItem(ord)
                OrderItem = New IntegrationOrderItem(ord)
                maxMainNum = 0
                maxNum = 0

                ' Here the roles are reversed: maxNum is the highest B2CNum among items sharing
                ' this main item, and maxMainNum is this item's own.
                For Each b2c As B2C_Per_Order In B2COrder
                    If b2c.MainId = ord.MainOrderItemID.Value Then
                        If maxNum < b2c.B2CNum Then
                            maxNum = b2c.B2CNum
                        End If
                    End If
                    If b2c.Id = ord.OrderItemID.Value Then
                        If maxMainNum < b2c.B2CNum Then
                            maxMainNum = b2c.B2CNum
                        End If
                    End If
                Next

                If maxMainNum = 1 And maxNum = 1 Then
                    B2CColOrder.Add(OrderItem2, OrderItem2.OrderItemID.Value)
                Else
                    GGlobal.trace.Print(GBasicCS.TraceLevel.TraceSensitiveData, "OrderItem (additional product): " & ord.OrderItemID.Value & " split ")
                    ' The sign comes from the original quantity, and the quantity is set to 1 or
                    ' -1 only when the ticket items load.
                    itemquantity = OrderItem.Quantity < 0
                    If OrderItem.GetAllTicketItems() Then
                        If itemquantity Then
                            OrderItem.Quantity = -1
                        Else
                            OrderItem.Quantity = 1
                        End If
                    End If
                    B2CColOrder.Add(OrderItem, ord.OrderItemID.Value)

                    ' This loop is bounded by the ticket count, not the quantity, and the bound is
                    ' read once. With T1, T2 and T3, step 2 moves T1 to "ID##2" and step 3 moves
                    ' T2 to "ID##3", so the original keeps T3.
                    For i = 2 To OrderItem.TicketItems.Count
                        OrderItem2 = New IntegrationOrderItem(ord)
                        OrderItem2.OrderItemID.Value = OrderItem.OrderItemID.Value & "##" & i.ToString
                        If itemquantity Then
                            OrderItem2.Quantity = -1
                        Else
                            OrderItem2.Quantity = 1
                        End If

                        Order.OrderItems.Add(OrderItem2, OrderItem2.OrderItemID.Value)
                        ' The split item's main item is chosen from the ticket it is about to
                        ' receive, so this call must come before the ticket is moved.
                        OrderItem2.MainOrderItemID.Value = FindMostSignificantMainProduct(colorder, ord.MainOrderItemID.Value, OrderItem.TicketItems(1))
                        OrderItem2.TicketItems.Add(OrderItem.TicketItems(1))

                        ' Index 1 is the first element, so each step takes the current first
                        ' ticket of the original item.
                        OrderItem.TicketItems.Remove(1)

                        B2CColOrder.Add(OrderItem2, OrderItem2.OrderItemID.Value)
                    Next
                End If
            End If
        Next

        Return B2CColOrder
    End Function


#End Region

End Class 'GSaleGenerator
