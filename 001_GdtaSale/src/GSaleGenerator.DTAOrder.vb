' Turns one integration order into ticket sales in two groups: regular sales, and CRM orders.
' AddSalesOfDTAOrder loads the order items, checks B2B products, converts the products into ticket
' items and loads the partner contract. It then opens a GSL transaction and a GGC transaction and
' routes each ticket item into one of two collections. The regular group goes, main tickets first,
' to AddSalesOfDTATransaction. The CRM group is merged per order item by MakeQuantity and goes to
' AddCRMOrderOfDTAOrder. Both transactions commit or roll back on the combined result.
Imports Microsoft.VisualBasic

Imports GBasic
Imports GBasicCS
Imports GData
Imports GDta
Imports GSale
Imports GCard
Imports GBCard

Partial Public Class GSaleGenerator
#Region "Declarations"
#Region "Gestion des évènements"
#End Region
#Region "Variables globales à la classe"

    Private d As Collection
#End Region
#End Region

#Region "Méthodes privées"
    ''' <summary>
    ''' Picks the main order item for a ticket item. ColMainOrder is a class-level collection that
    ''' keeps its contents between calls. It is filled only when empty, with main items
    ''' (MainOrderItemID "0") whose OrderItemID starts with mainId. The winner is the last main item
    ''' whose ticket items share the ticket's identification or contact; with no match, it is the
    ''' last main item visited. The chosen item is then removed, so successive calls use up the main
    ''' items one by one until the collection is refilled.
    ''' </summary>
    Private Function FindMostSignificantMainProduct(ByVal colorder As GDta.GCollectionGOrderItem, ByVal mainId As String, ByVal tick As GDta.GTicketItem) As String
        FindMostSignificantMainProduct = String.Empty
        Dim LastMain As String = String.Empty
        If ColMainOrder Is Nothing Then ColMainOrder = New GDta.GCollectionGOrderItem
        If ColMainOrder.Count = 0 Then
            For Each OI As GDta.GOrderItem In colorder
                If OI.MainOrderItemID.Value = "0" Then
                    ' This is a prefix test, so mainId "12" matches the IDs "12", "120" and "1234"
                    ' alike.
                    If OI.OrderItemID.Value.StartsWith(mainId) Then ' si c'est un item dont le numéro contient le numéro de l'item principal
                        Dim newoi As New GDta.GOrderItem
                        newoi = OI.Clone
                        ColMainOrder.Add(newoi, newoi.OrderItemID.Value)
                    End If
                End If
            Next
        End If

        Dim tickitems As New GGenericCollection(Of GDta.GTicketItem)
        For Each TK As GDta.GOrderItem In ColMainOrder
            TK.GetAllTicketItems(tickitems)
            For Each GEOi As GTicketItem In tickitems
                ' Identification only counts when neither ticket was booked without a data
                ' carrier.
                If Not GEOi.IsBookingWithoutDataCarrier AndAlso Not tick.IsBookingWithoutDataCarrier AndAlso GEOi.Identification.Value = tick.Identification.Value Then
                    FindMostSignificantMainProduct = TK.OrderItemID.Value
                End If
                ' A shared contact wins too, and later matches overwrite earlier ones, so the last
                ' matching main item is returned.
                If GEOi.Contact_ContactID.Value = tick.Contact_ContactID.Value Then FindMostSignificantMainProduct = TK.OrderItemID.Value ' Même contact donc prioritaire
            Next
            LastMain = TK.OrderItemID.Value
        Next
        If FindMostSignificantMainProduct = String.Empty Then FindMostSignificantMainProduct = LastMain ' pas d'identifiant commun, on garde le dernier
        ' Removing the chosen item keeps the next call from returning the same main item.
        ColMainOrder.Remove(FindMostSignificantMainProduct)
    End Function
    ''' <summary>
    ''' Returns the loyalty credit allowed per unit for a sale operation. It works only when both
    ''' arguments are given and ShowLoyaltyCard succeeds for the badge history. It builds a credit
    ''' parameter holding one sold product and asks the loyalty card's management model to fill in
    ''' the credit; any other outcome returns 0.
    ''' </summary>
    Private Function GetAllowedCreditFromGSOperationAndMilesBadgeNum(ByVal sOperation As GSale.GSOperation, ByVal milesBadgeHisto As GGCLient.GBadgeHisto) As Short
        Dim cardNumber As New GBasic.GBString
        If Not sOperation Is Nothing AndAlso Not milesBadgeHisto Is Nothing AndAlso GGlobal.MyGcard.GC.MLoyaltyCard.ShowLoyaltyCard(milesBadgeHisto, cardNumber) Then
            Dim gsoldP As GSoldProduct = GetGSoldProductFromGSOperation(sOperation)
            If Not gsoldP Is Nothing Then
                Dim creditP As New GCreditParameter
                creditP.SoldProducts = New GCollectionSoldProduct
                creditP.SoldProducts.Add(gsoldP)
                If GGlobal.MyGcard.GC.GetCreditParameterFromTransaction(GGlobal.MyGcard.GC.MLoyaltyCard.ManagementModel, GGlobal.MyGcard.GC.MLoyaltyCard.Card, creditP) AndAlso _
                    Not creditP.SoldProducts Is Nothing AndAlso creditP.SoldProducts.Count = 1 AndAlso creditP.SoldProducts.Item(1).Quantity <> 0 Then
                    ' Integer division by the absolute quantity; for example, a credit of 7 with a
                    ' quantity of -2 gives 7 \ 2 = 3.
                    Return creditP.SoldProducts.Item(1).Credit \ Math.Abs(creditP.SoldProducts.Item(1).Quantity)  ' Un credit entier pour chaque soldProduct integré
                End If
            End If
        End If
        GetAllowedCreditFromGSOperationAndMilesBadgeNum = 0
    End Function
    ''' <summary>
    ''' Copies a sale operation into a GSoldProduct for the credit computation; returns Nothing for
    ''' a missing or non-sale operation.
    ''' </summary>
    Private Function GetGSoldProductFromGSOperation(ByVal sOperation As GSale.GSOperation) As GBCard.GSoldProduct
        GetGSoldProductFromGSOperation = Nothing
        If Not sOperation Is Nothing AndAlso GSL.IsSaleOperation(sOperation.OperationType) Then
            Dim gsoldP As New GBCard.GSoldProduct
            gsoldP.Amount.Value = sOperation.Amount.Value
            ' Credit starts at zero and is filled in by GetCreditParameterFromTransaction.
            gsoldP.Credit = 0
            gsoldP.PriceGroupCode.Value = sOperation.PriceGroupCode.Value
            gsoldP.PriceGroupCompanyCode.Value = sOperation.CompanyCode.Value
            gsoldP.Quantity = sOperation.Quantity
            gsoldP.TicketCode.Value = sOperation.TicketCode.Value
            gsoldP.TicketCompanyCode.Value = sOperation.TicketCompanyCode.Value
            gsoldP.TicketMinUnit = sOperation.TicketMinUnit
            gsoldP.TicketUsage = sOperation.Usage
            ' Cancel operations are typed as credit products; all other sale operations are typed
            ' as sales.
            If GSL.IsCancelOperation(sOperation.OperationType) Then
                gsoldP.Type = GBCard.GDeclaration.ESoldProductType.SOLD_PRODUCT_TYPE_CREDIT
            Else
                gsoldP.Type = GBCard.GDeclaration.ESoldProductType.SOLD_PRODUCT_TYPE_SALES
            End If
            gsoldP.ValidityStartDate.Value = sOperation.StartValidityDate.Value
            GetGSoldProductFromGSOperation = gsoldP
        End If
    End Function

    ''' <summary>
    ''' Writes each ticket order's product and quantity at the most verbose trace level; a Nothing
    ''' collection is ignored.
    ''' </summary>
    Private Sub traceCollOrderItem(ByVal sicol As GGenericCollection(Of IntegrationTicketOrder))
        If sicol Is Nothing Then Exit Sub
        For Each ol As IntegrationTicketOrder In sicol
            GGlobal.trace.Print(TraceLevel.Everything, "Produit : " & ol.ProductID.Value & " Qty : " & ol.Quantity.ToString)
        Next
    End Sub
    ''' <summary>
    ''' Genère les ventes correspondantes à une commande DTA
    ''' </summary>
    Private Function AddSalesOfDTAOrder(ByVal ST As IntegrationOrder, ByVal ContractCustomer As GBasic.GBString, ByVal ContractCustCompany As GBasic.GBString, ByVal OnCredit As Boolean, ByVal client As GGCLient.GClient, ByRef SalesCount As Integer, ByRef CRMSalesCount As Integer, ByVal RefVoucher As GBasic.GBString, ByVal CashDeskCode As GBasic.GBString, ByVal CashDeskModelCode As GBasic.GBString, ByVal UserCode As GBasic.GBString) As Boolean
        ' liste des orderItems après conversion pour la commande ST
        Dim SeparateMainItemsList As GBasic.GGenericCollection(Of String)
        ' Receives the raw order items from GetAllOrderItems and is passed to CheckB2B and
        ' MakeB2COrder.
        Dim MainOrder As New GDta.GCollectionGOrderItem
        ' Ticket items for the regular sales transaction, keyed by TicketItemID or OrderItemID.
        Dim TransforOrderItemCol As New GBasic.GGenericCollection(Of IntegrationTicketOrder)
        ' Ticket items that become a CRM order through AddCRMOrderOfDTAOrder.
        Dim TransforOrderItemColLinked As New GBasic.GGenericCollection(Of IntegrationTicketOrder)
        ' Holds the converted items returned by MakeB2COrder, which then replace ST.OrderItems.
        Dim ArrayItemInError As New GBasic.GGenericCollection(Of IntegrationOrderItem)
        Dim PubTick As GData.GTicket
        ' OrderAmount sums every item's price times quantity; CRMOrderAmount sums only the items
        ' routed to the CRM collection.
        Dim OrderAmount, CRMOrderAmount As Double
        ' Result of CheckHomogenOrder. When True, an uncontrolled linked item may follow its main
        ' item into CRM.
        Dim FinallyMain As Boolean
        Dim TransactionEnded As Boolean

        CRMOrderAmount = 0
        OrderAmount = 0

        ' A failure here returns False before any transaction is opened.
        AddSalesOfDTAOrder = ST.GetAllOrderItems(MainOrder)
        If AddSalesOfDTAOrder = False Then Exit Function

        ' Contrôle des produits en configuration B2B sans lapin
        If Not CheckB2B(ST, MainOrder) Then
            ' Fills the shared error object before raising it; the message text comes from message
            ' table entry (1, 22).
            With GGlobal.Error
                .Class = Me.GetType.Name
                .Method = System.Reflection.MethodBase.GetCurrentMethod.Name
                .Info = ST.Contract_Code.Value & " " & ST.Partner_Code.Value
                .message.Message = GGlobal.MMessage.FindMessage(1, 22)
                .Level = GBasic.GDeclaration.EErrorLevel.ERROR_TECHNICAL
                GGlobal.trace.Print(TraceLevel.Err, .message.Message)
            End With
            RaiseEvent ErrorEvent(GGlobal.Error)
            Return False
        End If
        ' conversion de la commande de produits en commande de billets
        ArrayItemInError = MakeB2COrder(ST, MainOrder)

        ' Y-a-t-il des items à convertir?
        If ArrayItemInError.Count = 0 Then Return False

        ' From here on, the order carries the ticket-level items instead of the product items.
        ST.OrderItems = ArrayItemInError
        ' CurrentPartnerContract is class-level state and is reset for each order; Find loads it
        ' from the partner and contract codes.
        CurrentPartnerContract = New GDta.GPartnerContract

        AddSalesOfDTAOrder = CurrentPartnerContract.Find(ST.Partner_CompanyCode, ST.Partner_Code, ST.Contract_CompanyCode, ST.Contract_Code)
        If AddSalesOfDTAOrder = False Then Exit Function

        ' Traces de la commande avec les billets
        FinallyMain = CheckHomogenOrder(ArrayItemInError)
        GGlobal.trace.Print(TraceLevel.Verb, "====================================================================================================")
        GGlobal.trace.Print(TraceLevel.Verb, "Order : " & ST.OrderID.Value & " homogeneity : " & FinallyMain.ToString)

        ' Maps each main OrderItemID to "X". The value becomes "CRM" once that main item is routed
        ' to the CRM collection, and linked items read it to decide whether to follow their main
        ' item.
        SeparateMainItemsList = New GBasic.GGenericCollection(Of String)
        For Each OI As GDta.GOrderItem In ArrayItemInError
            If OI.MainOrderItemID.Value = "0" Then
                SeparateMainItemsList.Add("X", OI.OrderItemID.Value)
            End If
        Next

        ' Démarre une transaction pour Gsale
        AddSalesOfDTAOrder = GSL.BeginTransaction()
        ' EndTransaction(False) is still called after a failed begin.
        If AddSalesOfDTAOrder = False Then
            AddSalesOfDTAOrder = GSL.EndTransaction(False)
            GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.ERROR_TECHNICAL
            RaiseEvent ErrorEvent(GGlobal.Error)
            Return False
        End If
        ' Démarre une transaction pour GGClient
        AddSalesOfDTAOrder = GGC.BeginTransaction()
        If AddSalesOfDTAOrder = False Then
            AddSalesOfDTAOrder = GGC.EndTransaction(False)
            TransactionEnded = GSL.EndTransaction(False)
            GGlobal.trace.Print(TraceLevel.Err, GGlobal.Error.message.Message)
            RaiseEvent ErrorEvent(GGlobal.Error)
            Return False
        End If
        ' Déclenche la création (valorisation) de la commande selon niveau de contrôle
        For Each OI As IntegrationOrderItem In ArrayItemInError
            GGlobal.trace.Print(TraceLevel.Everything, "traitement produit : " & OI.ProductID.Value & " QTY : " & OI.Quantity.ToString)
            If Not OI.SuccessfulFlag Then
                GGlobal.trace.Print(TraceLevel.Verb, "OrderItem : " & OI.OrderItemID.Value & " This Item was in error : " & OI.ErrorMessage.Value)
            End If
            PubTick = New GData.GTicket
            Dim publishedT As New GDta.GPublishedTicket
            AddSalesOfDTAOrder = CurrentPartnerContract.GetPublishedTicket(OI.ProductID, OI.ConsumerCategoryID, OI.PriceCategoryID, publishedT)
            AddSalesOfDTAOrder = GGlobal.GD.FindTicketInPG(publishedT.PriceGroupCompanyCode, publishedT.PriceGroupCode, publishedT.TicketCompanyCode, publishedT.TicketCode, publishedT.TicketMinUnit, PubTick)
            ' A ticket lookup failure rolls back both transactions and logs message (1, 26).
            If AddSalesOfDTAOrder = False Then
                AddSalesOfDTAOrder = GSL.EndTransaction(False)
                AddSalesOfDTAOrder = GGC.EndTransaction(False)
                GGlobal.HistoryLog.Log(GGlobal.Error.message.Message, True, True)
                GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 26), True, True)
                GGlobal.trace.Print(TraceLevel.Err, GGlobal.Error.message.Message)
                RaiseEvent ErrorEvent(GGlobal.Error)
                Return False

            End If

            ' Counted for every item, including items later routed to CRM.
            OrderAmount += OI.TicketPrice.Value * OI.Quantity

            ' A nonzero MainOrderItemID marks the item as linked to a main item.
            Dim AddLinkedTicket As Boolean = (OI.MainOrderItemID.Value <> "0")

            Dim tickItemsColl As New GGenericCollection(Of GDta.GTicketItem)
            Dim CreateOrderItem As Boolean
            Dim IsBWODC As Boolean = False ' procide à la valorisation des items si pas BWODC et co.
            ' Each ticket item becomes its own transformed item, routed on its own.
            If OI.TicketItems.Count > 0 Then
                For Each TIck As GDta.GTicketItem In OI.TicketItems
                    Dim transformedItem As New IntegrationTicketOrder(OI, TIck)
                    If TIck.IsBookingWithoutDataCarrier Then
                        IsBWODC = True
                    Else
                        IsBWODC = False
                    End If
                    ' on valorise que si le ticket est controlé
                    If DTAConfig.ACType <> GDta.GDeclaration.EControlType.CONTROL_TYPE_NONE Then
                        ' Si il y a des produits contrôlés qui arrivent d'un autre système que CRM et que la commande arrive dans CRM
                        CreateOrderItem = (OI.OrderType = GDta.GDeclaration.EOrderType.ORDER_TYPE_SALES)
                        CreateOrderItem = CreateOrderItem And OI.SuccessfulFlag
                        Dim rightPrint As String ' correct printing

                        If AddLinkedTicket Then
                            If publishedT.IsControlled.Value Then
                                CreateOrderItem = CreateOrderItem And IsBWODC
                                rightPrint = ", Booked without KC : " & IsBWODC.ToString
                            Else
                                Dim grpPrint As Boolean = checkIfSeparatePrinting(ArrayItemInError, OI.MainOrderItemID, publishedT)
                                CreateOrderItem = CreateOrderItem And grpPrint
                                rightPrint = ", Separate printing : " & grpPrint.ToString
                                ' Example: an uncontrolled linked item without separate printing,
                                ' in a homogeneous order, whose main "5" is already marked "CRM",
                                ' still goes to CRM.
                                If Not CreateOrderItem And FinallyMain Then
                                    If SeparateMainItemsList.ExistItem(transformedItem.MainOrderItemID.Value) Then
                                        Dim info As String = SeparateMainItemsList.FindItem(transformedItem.MainOrderItemID.Value)
                                        If info = "CRM" Then
                                            CreateOrderItem = True
                                            rightPrint &= ", But main ticket (" & transformedItem.MainOrderItemID.Value & ") in CRM Orders : " & CreateOrderItem.ToString
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' Only main items register their published ticket here, before the
                            ' controlled or printable test.
                            MakeSeparatePrintingCol(publishedT, PubTick)
                            If publishedT.IsControlled.Value Then
                                CreateOrderItem = CreateOrderItem And IsBWODC
                                rightPrint = ", Booked without KC : " & IsBWODC.ToString
                            Else
                                CreateOrderItem = CreateOrderItem And PubTick.Printable.Value
                                rightPrint = ", Printable : " & PubTick.Printable.Value
                            End If
                        End If
                        GGlobal.trace.Print(TraceLevel.Verb, "OrderItem : " & transformedItem.OrderItemID.Value & " integrated as CRM Order : " & CreateOrderItem.ToString & ", Linked Ticket : " & AddLinkedTicket.ToString & ", Controled : " & publishedT.IsControlled.Value.ToString & rightPrint)
                    Else
                        ' Without access control, success alone decides routing to CRM.
                        CreateOrderItem = OI.SuccessfulFlag
                        GGlobal.trace.Print(TraceLevel.Verb, "OrderItem : " & transformedItem.OrderItemID.Value & " integrated as CRM Order (ACType = None) : " & CreateOrderItem.ToString)
                    End If
                    If CreateOrderItem Then
                        ' Marks a main item as "CRM" the first time it is routed there, so its
                        ' linked items can follow.
                        If transformedItem.MainOrderItemID.Value = "0" AndAlso SeparateMainItemsList.ExistItem(transformedItem.OrderItemID.Value) Then
                            Dim info As String = SeparateMainItemsList.FindItem(transformedItem.OrderItemID.Value)
                            If info = "X" Then
                                SeparateMainItemsList.Remove(transformedItem.OrderItemID.Value)
                                SeparateMainItemsList.Add("CRM", transformedItem.OrderItemID.Value)
                            End If
                        End If

                        ' VB gives And precedence over Or, so this reads as (anonymous contact and
                        ' anonymous company) or no client. It only raises an input-validation
                        ' event; processing continues.
                        If CurrentPartner.Anonymous_ContactID.Value = ST.Contact_ContactID.Value And CurrentPartner.Anonymous_CompanyCode.Value = ST.Contact_CompanyCode.Value Or client Is Nothing Then
                            With GGlobal.Error
                                .Class = Me.GetType.Name
                                .Method = System.Reflection.MethodBase.GetCurrentMethod.Name
                                .Info = ST.Contract_Code.Value & " " & ST.Partner_Code.Value & " " & ST.Contact_ContactID.Value
                                .message.Message = GGlobal.MMessage.FindMessage(1, 20)
                                .Level = GBasic.GDeclaration.EErrorLevel.ERROR_INPUT_VALIDATION
                                GGlobal.trace.Print(TraceLevel.Info, .message.Message)
                            End With
                            RaiseEvent ErrorEvent(GGlobal.Error)
                        End If
                        ' A linked item sent to CRM whose main item is listed but not marked "CRM"
                        ' becomes a main ticket, so it does not point at a main item that is
                        ' absent from the CRM order.
                        If AddLinkedTicket Then
                            If SeparateMainItemsList.ExistItem(transformedItem.MainOrderItemID.Value) Then
                                Dim info As String = SeparateMainItemsList.FindItem(transformedItem.MainOrderItemID.Value)
                                If info <> "CRM" Then
                                    transformedItem.MainOrderItemID.Value = "0"
                                    GGlobal.trace.Print(TraceLevel.Verb, "OrderItem : " & transformedItem.OrderItemID.Value & " changed from Linked ticket to main ticket")
                                End If
                            End If
                        End If

                        TransforOrderItemColLinked.Add(transformedItem, transformedItem.TicketItemID.Value)
                        CRMOrderAmount += transformedItem.TicketPrice.Value * transformedItem.Quantity
                    Else
                        ' on ajoute la ligne qui ne sera pas blindée 
                        ' becarefull with the items used for customer booking
                        If AddLinkedTicket Then
                            If SeparateMainItemsList.ExistItem(transformedItem.MainOrderItemID.Value) Then
                                Dim info As String = SeparateMainItemsList.FindItem(transformedItem.MainOrderItemID.Value)
                                If info = "CRM" Then
                                    transformedItem.MainOrderItemID.Value = "0"
                                    GGlobal.trace.Print(TraceLevel.Verb, "OrderItem : " & transformedItem.OrderItemID.Value & " changed from Linked ticket to main ticket")
                                End If
                            End If
                        End If

                        TransforOrderItemCol.Add(transformedItem, transformedItem.TicketItemID.Value)
                        GGlobal.trace.Print(TraceLevel.Everything, "Insertion produit : " & OI.ProductID.Value & " QTY : " & OI.Quantity.ToString & " position : " & TransforOrderItemCol.Count.ToString)
                    End If
                Next
                ' si aucun item trouver donc il faut generer une ligne de produit normal
            Else
                ' An item with no ticket items yields one transformed item without a ticket. It
                ' goes to CRM only when it is linked and its main item is marked "CRM"; access
                ' control is not checked.
                Dim transformedItem As New IntegrationTicketOrder(OI, Nothing)
                Dim info As String = ""
                If AddLinkedTicket Then

                    If SeparateMainItemsList.ExistItem(transformedItem.MainOrderItemID.Value) Then
                        info = SeparateMainItemsList.FindItem(transformedItem.MainOrderItemID.Value)
                    End If
                End If
                If info = "CRM" Then
                    TransforOrderItemColLinked.Add(transformedItem, transformedItem.OrderItemID.Value)
                    CRMOrderAmount += transformedItem.TicketPrice.Value * transformedItem.Quantity
                Else
                    TransforOrderItemCol.Add(transformedItem, transformedItem.OrderItemID.Value)
                    GGlobal.trace.Print(TraceLevel.Everything, "Insertion produit : " & OI.ProductID.Value & " QTY : " & OI.Quantity.ToString & " position : " & TransforOrderItemCol.Count.ToString)
                End If
            End If
        Next
        ' A CRM order needs a configured payment type code. Without one, both transactions are
        ' rolled back.
        If TransforOrderItemColLinked.Count > 0 And DTAConfig.OrderPaymentTypeCode.Value = "" Then
            With GGlobal.Error
                .Class = Me.GetType.Name
                .Method = System.Reflection.MethodBase.GetCurrentMethod.Name
                .Info = ST.Contract_Code.Value & " " & ST.Partner_Code.Value
                .message.Message = GGlobal.MMessage.FindMessage(1, 18)
                .Level = GBasic.GDeclaration.EErrorLevel.ERROR_TECHNICAL
                GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 18), True, True)
                GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 26), True, True)
                AddSalesOfDTAOrder = GSL.EndTransaction(False)
                AddSalesOfDTAOrder = GGC.EndTransaction(False)
                GGlobal.trace.Print(TraceLevel.Err, .message.Message)
            End With
            RaiseEvent ErrorEvent(GGlobal.Error)
            Return False
        End If

        ' The regular sale runs when there are regular items or a nonzero order total. Otherwise
        ' the result stays True from the last successful ticket lookup.
        If TransforOrderItemCol.Count > 0 Or Math.Abs(OrderAmount) > 0 Then
            Dim SortedIOL As GGenericCollection(Of IntegrationTicketOrder)
            ' Main tickets go first, presumably so that linked tickets follow their main ticket in
            ' the sale.
            SortedIOL = MainTicketFirst(TransforOrderItemCol)
            AddSalesOfDTAOrder = AddSalesOfDTATransaction(ST, SortedIOL, ContractCustomer, ContractCustCompany, OnCredit, client, SalesCount, RefVoucher, CashDeskCode, OrderAmount, CRMOrderAmount)
        End If

        If AddSalesOfDTAOrder Then
            If TransforOrderItemColLinked.Count > 0 Then

                Dim result As Boolean
                Dim Amount As Double

                result = True
                Amount = 0

                ' Merges the CRM items per order item. result turns False if any ticket item still
                ' has a data carrier.
                Dim SortedCRMIOL As GGenericCollection(Of IntegrationTicketOrder) = MakeQuantity(TransforOrderItemColLinked, result, Amount)
                GGlobal.trace.Print(TraceLevel.Verb, "Order amount = " & CRMOrderAmount.ToString & ", sum of item = " & Amount.ToString & " number of item = " & SortedCRMIOL.Count.ToString)

                If result Then
                    AddSalesOfDTAOrder = AddCRMOrderOfDTAOrder(ST, SortedCRMIOL, client, CRMSalesCount, CashDeskCode, CashDeskModelCode, UserCode, CRMOrderAmount)
                Else
                    ' une erreur sur un item
                    AddSalesOfDTAOrder = False
                End If
            End If
        End If


        ' Fin de la transaction pour GsaleManuel
        TransactionEnded = GSL.EndTransaction(AddSalesOfDTAOrder)
        ' Fin de la transaction pour GClient
        TransactionEnded = GGC.EndTransaction(AddSalesOfDTAOrder) And TransactionEnded
        AddSalesOfDTAOrder = AddSalesOfDTAOrder And TransactionEnded
    End Function

    ''' <summary>
    ''' Returns a new collection with main tickets first and linked tickets after, each group in its
    ''' original order. For example, [L1, M1, L2, M2] becomes [M1, M2, L1, L2]. Keys are sequential
    ''' counters "0", "1" and so on, and a collection of fewer than two items is returned as is.
    ''' </summary>
    Private Function MainTicketFirst(ByVal OrderCol As GBasic.GGenericCollection(Of IntegrationTicketOrder)) As GBasic.GGenericCollection(Of IntegrationTicketOrder)
        If OrderCol.Count < 2 Then Return OrderCol

        Dim MainTicketCol As New GBasic.GGenericCollection(Of IntegrationTicketOrder)

        Dim counter As Integer = 0
        For Each ITO As IntegrationTicketOrder In OrderCol
            If ITO.MainOrderItemID.Value = "0" Then
                MainTicketCol.Add(ITO, counter.ToString)
                counter += 1

            End If
        Next
        For Each ITO As IntegrationTicketOrder In OrderCol
            If ITO.MainOrderItemID.Value <> "0" Then
                MainTicketCol.Add(ITO, counter.ToString)
                counter += 1
            End If
        Next
        Return MainTicketCol
    End Function

    ''' <summary>
    ''' Merges items with the same OrderItemID into the first one seen, adding 1 to its Quantity for
    ''' each further item. For example, three ticket items of order item "7" become one entry with
    ''' its Quantity raised by 2. The first item object itself is changed, not a copy.
    ''' </summary>
    Private Function MakeQuantity(ByVal OrderCol As GBasic.GGenericCollection(Of IntegrationTicketOrder), ByRef result As Boolean, ByRef Amount As Double) As GBasic.GGenericCollection(Of IntegrationTicketOrder)
        Dim TransforOrderItemCol As New GBasic.GGenericCollection(Of IntegrationTicketOrder)
        Dim ValueKey As String

        result = True
        Amount = 0

        For Each TPO As IntegrationTicketOrder In OrderCol
            ValueKey = TPO.OrderItemID.Value
            ' A ticket item that is not booked without a data carrier is traced and sets result to
            ' False. The loop still runs on, so every such item is reported.
            If TPO.OrderItemType = GDta.GOrderItem.OrderItemTypeEnum.TICKET_ITEM And Not TPO.IsBookingWithoutDataCarrier Then
                GGlobal.trace.Print(TraceLevel.Err, "ERROR on ticketItem :[" & TPO.TicketItemID.Value & _
                                                              "] of order [" & TPO.Order_InternalRef.Value & "]")
                GGlobal.trace.PrintObject(TraceLevel.Err, "Ticket Item : ", TPO)
                result = False
            End If
            If TransforOrderItemCol.ExistItem(ValueKey) Then
                Dim oldIt As IntegrationTicketOrder = TransforOrderItemCol.Item(ValueKey)
                oldIt.Quantity += 1
            Else
                TransforOrderItemCol.Add(TPO, ValueKey)
            End If

        Next
        ' Amount is summed only when verbose tracing is on and is otherwise left at 0. Its only
        ' use in AddSalesOfDTAOrder is the trace line.
        If GGlobal.trace.IsTraceEnabled(TraceLevel.Verb) Or GGlobal.trace.IsTraceEnabled(TraceLevel.Everything) Then
            For Each TPO As IntegrationTicketOrder In TransforOrderItemCol
                Amount += TPO.TicketPrice.Value * TPO.Quantity
            Next

        End If
        Return TransforOrderItemCol
    End Function
#End Region
End Class
