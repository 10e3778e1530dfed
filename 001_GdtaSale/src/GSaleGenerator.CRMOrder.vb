' Turns one integration order and its ticket lines into a CRM order, one sale line per ticket with
' extra-information records, and a payment order. It first moves key-code tickets into their
' contact's group as main items, then makes sure there is a cash state reference, an order code
' and a client. It writes the order header, then for each ticket resolves the published ticket,
' price group, ticket and tax rate, and writes the line and its extra-information records. It then
' marks the ticket integrated and finally writes the payment order. The order header, the line
' loop and the payment order share the variable InternalRefString, which first holds the order
' code and is later rebuilt as the payment order code.
Option Strict Off
Option Explicit On

Imports GData
Imports GBasic
Imports GDta
Imports GGCLient
Imports GGCLient.GDeclaration
Imports GBasicCS
Partial Public Class GSaleGenerator

    ''' <summary>
    ''' Returns True only when every record has been written. Any failed lookup or write traces the
    ''' message from GGlobal.Error, raises ErrorEvent and returns False at once; records already
    ''' written by this call are not removed here. On success, Compte is increased by the number of
    ''' ticket lines processed.
    ''' </summary>
    Private Function AddCRMOrderOfDTAOrder(ByVal ST As IntegrationOrder, ByVal OrderCol As GBasic.GGenericCollection(Of IntegrationTicketOrder), ByVal client As GGCLient.GClient, ByRef Compte As Integer, ByVal CashDeskCode As GBasic.GBString, ByVal CashDeskModelCode As GBasic.GBString, ByVal UserCode As GBasic.GBString, ByVal OrderAmount As Double) As Boolean
        Dim SSOrder As New GGCLient.GOrder
        Dim SSSOOrder As New GGCLient.GSOOrder
        Dim SSPayOrder As New GGCLient.GPaymentOrder
        Dim SSSMIOrder As New GGCLient.GSMIOrder
        Dim CurrentMoreInfo As GData.GMoreInfo
        Dim NbItemOrder As Integer
        Dim OrderItemAttributeCol As GBasic.GGenericCollection(Of GDta.GOrderItemAttribute)
        Dim LastOrderItemID As GBasic.GCollectionDouble
        Dim ReturnSuccess As Boolean
        Dim AddOrderCol As GBasic.GGenericCollection(Of GDta.GOrderAttribute)
        Dim ActiveContractCustomerCode As GBasic.GBString
        Dim ActiveContractCustomerCompanyCode As GBasic.GBString
        Dim ContractCustomer As Boolean
        Dim ThereIsKeyCode As Boolean
        Dim LastVoucherNumber As Long
        Dim PriceGroup As GData.GPriceGroup
        Dim InternalRefString As String
        Dim CurrentTicket As GData.GTicket
        Dim IsKeycode As GBasic.GBBoolean
        Dim IntegrationType As GBasic.GBBoolean
        Dim SCUMINUnit As Short
        Dim CurrentTax As New GData.GTax
        Dim PriceRateTax As New GBasic.GBDouble
        Dim LastClientCode As Integer
        Dim Ok As Boolean
        NbItemOrder = 0
        OrderItemAttributeCol = Nothing
        ' Maps each main line's OrderItemID to the InternalRef given to its sale line, so later
        ' linked lines can point at their main line.
        LastOrderItemID = New GBasic.GCollectionDouble
        IsKeycode = New GBasic.GBBoolean
        IntegrationType = New GBasic.GBBoolean
        ThereIsKeyCode = False
        ' Sets ThereIsKeyCode when any ticket's ProductID ends with any configured key code; an
        ' empty or missing key-code list leaves it False and skips the regrouping below.
        If Not GGlobal.KeyCodes Is Nothing Then
            If GGlobal.KeyCodes.Length > 0 Then
                For Each keycode As String In GGlobal.KeyCodes
                    For Each CurrentOrderItem As GDta.GOrderItem In OrderCol
                        If CurrentOrderItem.ProductID.Value.EndsWith(keycode) Then
                            ThereIsKeyCode = True
                        End If

                    Next

                Next
            End If
        End If
        ' Rebuilds the ticket list so that each key-code ticket becomes a main item and is placed
        ' with its contact's tickets instead of being appended in original order; other tickets
        ' are appended as they come.
        If ThereIsKeyCode Then
            Dim NewTicketOrderCol As New GBasic.GGenericCollection(Of IntegrationTicketOrder)
            Dim OldOrder As IntegrationTicketOrder = Nothing
            For Each TicketOrder As IntegrationTicketOrder In OrderCol
                Dim keycodeExists As Boolean = False
                ' OldOrder tracks the first ticket of the current run of tickets that share one
                ' Contact_ContactID; it changes each time the contact changes.
                If OldOrder Is Nothing OrElse OldOrder.Contact_ContactID.Value <> TicketOrder.Contact_ContactID.Value Then
                    OldOrder = TicketOrder
                End If
                For Each keycode As String In GGlobal.KeyCodes
                    If TicketOrder.ProductID.Value.EndsWith(keycode) Then
                        ' Setting "0" makes this ticket a main item in the linking step further
                        ' down, so it gets its own entry in LastOrderItemID.
                        TicketOrder.MainOrderItemID.Value = "0"
                        ' Inserted using the position, in the new list, of the first ticket of the
                        ' same contact, so the key-code ticket sits within that contact's group.
                        NewTicketOrderCol.Add(TicketOrder, , NewTicketOrderCol.IndexOf(OldOrder))
                        keycodeExists = True
                        Exit For
                    End If

                Next
                If Not keycodeExists Then
                    NewTicketOrderCol.Add(TicketOrder)
                End If
            Next
            ' Everything below uses the rebuilt list, whose order decides which main lines are
            ' known before their linked lines.
            OrderCol = NewTicketOrderCol
        End If

        ' The cash state reference is reused only while it still begins with company, user, cash
        ' desk model and cash desk codes. Otherwise a new one is built from those codes plus the
        ' current date and time.
        InternalRefString = Trim(CompanyCode.Value) & Trim(UserCode.Value) & Trim(CashDeskModelCode.Value) & Trim(CashDeskCode.Value)
        If SCashInternalRef = "" OrElse Not SCashInternalRef.StartsWith(InternalRefString) Then
            SCashInternalRef = Trim(CompanyCode.Value) & Trim(UserCode.Value) & Trim(CashDeskModelCode.Value) & Trim(CashDeskCode.Value) & Now.ToString("ddMMyyyyhhmmss")
        End If
        ' LastVoucherNumber receives the highest order number stored for this cash desk; the new
        ' order number is that value plus one.
        ReturnSuccess = GGlobal.GGClientGGCGlobal_definst.GGC.FindLastOrderCodeInDB(CashDeskCode, LastVoucherNumber)

        ActiveContractCustomerCode = New GBasic.GBString
        ActiveContractCustomerCompanyCode = New GBasic.GBString

        ' Fills the active contract customer codes; an empty code means the order and payment
        ' order get no contract customer.
        GetContractCustomer(ST, ActiveContractCustomerCode, ActiveContractCustomerCompanyCode, ContractCustomer)
        ' With no client given, a client named Anonymous is created. Its code is the cash desk
        ' code followed by the next client number padded to seven digits, e.g. desk "CD1" with
        ' last number 5 gives "CD10000006".
        If client Is Nothing Then
            ReturnSuccess = GGlobal.GGClientGGCGlobal_definst.GGC.FindLastClientCodeInDB(CashDeskCode, LastClientCode)
            LastClientCode = LastClientCode + 1
            client = New GGCLient.GClient
            client.Code.Value = CashDeskCode.Value + LastClientCode.ToString("000000#")
            client.CompanyCode.Value = CompanyCode.Value
            client.Name.Value = "Anonymous"
            client.ContractCustomer_Code.Value = ActiveContractCustomerCode.Value
            client.ContractCustomer_CompanyCode.Value = ActiveContractCustomerCompanyCode.Value
            client.AddNew(False)
        End If
        ' The voucher number is copied only for contract customer orders and only when the
        ' integration order supplies one.
        If ActiveContractCustomerCode.Value <> "" Then
            SSOrder.ContractCustomer_Code.Value = ActiveContractCustomerCode.Value
            SSOrder.ContractCustomer_CompanyCode.Value = ActiveContractCustomerCompanyCode.Value
            If Not ST.VoucherNumber.Value = "" Then
                SSOrder.Voucher.Value = ST.VoucherNumber.Value
            End If
        End If
        ' Order code is the trimmed cash desk code plus the number padded to twelve digits, e.g.
        ' last 41 on desk "CD1" gives "CD1000000000042". Every sale line and extra-information
        ' record below refers to this code.
        LastVoucherNumber = LastVoucherNumber + 1
        InternalRefString = Trim(CashDeskCode.Value) & Format(LastVoucherNumber, "00000000000#")
        SSOrder.Code.Value = InternalRefString
        SSOrder.Client_Code.Value = client.Code.Value
        SSOrder.CompanyCode.Value = CompanyCode.Value
        SSOrder.EditionDate.Value = Now
        SSOrder.OrderDate.Value = ST.OrderDate.Value
        SSOrder.CancelDate.SetDateNull()
        SSOrder.CancelReason_ListCode.Value = "*"
        SSOrder.TotalAmount.Value = OrderAmount
        SSOrder.WorkTable = EOrderWorkTable.O_WokingTable
        SSOrder.ExternalRef.Value = ST.ConfirmationNumber.Value
        ' The expected sale date starts at the configured end date and is lowered to the earliest
        ' ValidityStartDate among the tickets. A depot ticket resets it to now, and later
        ' non-depot tickets may still lower it. For example, end date 31 Dec with tickets starting
        ' 10 Mar then 5 Mar gives 5 Mar.
        Dim ExpectedSaleDate As New GBasic.GBDate
        ExpectedSaleDate.Value = GGlobal.GDataGDGlobal_definst.GD.GDConfig.EndDate.Value
        For Each CurrentOrder As IntegrationTicketOrder In OrderCol
            If CurrentOrder.IsDepotTicket.Value Then
                ExpectedSaleDate.Value = Now
            Else
                If ExpectedSaleDate.IsSupTo(CurrentOrder.ValidityStartDate) Then
                    ExpectedSaleDate.Value = CurrentOrder.ValidityStartDate.Value
                End If
            End If

        Next
        SSOrder.ExpectedSaleDate.Value = ExpectedSaleDate.Value
        SSOrder.SendToHome.Value = True
        AddOrderCol = Nothing
        ' Order-level attributes are read before the header is written, because a delivery point
        ' among them changes how the order is delivered.
        ReturnSuccess = ST.GetAllAttributes(AddOrderCol)
        ' Ajout code pour le soucis du point de retrait
        If Not ReturnSuccess Then
            trace.Print(TraceLevel.DError, GGlobal.Error.message.Message)
            RaiseEvent ErrorEvent(GGlobal.Error)
            Return ReturnSuccess
        End If
        If Not AddOrderCol Is Nothing Then
            If AddOrderCol.Count > 0 Then
                For Each CurrentOrderAttribute As GDta.GOrderAttribute In AddOrderCol
                    ' A string attribute keyed DELIVERYPOINT, in any letter case and with a
                    ' non-empty value, names a cash desk model. When that model is found, the
                    ' order is set up for pickup there instead of home delivery. If it is not
                    ' found, the order stays send-to-home and processing continues.
                    If CurrentOrderAttribute.AKey.Value.ToUpper = "DELIVERYPOINT" AndAlso CurrentOrderAttribute.Type = GDta.GDeclaration.EAttributeType.TATString AndAlso Not String.IsNullOrEmpty(CurrentOrderAttribute.StringValue.Value) Then
                        Dim CashDeskModel As New GData.GCashDeskModel
                        ReturnSuccess = GGlobal.GDataGDGlobal_definst.GD.FindCashDeskModel(CompanyCode, CurrentOrderAttribute.StringValue, CashDeskModel)
                        If ReturnSuccess Then
                            SSOrder.SaleCashDeskModel.Value = CashDeskModel.Code.Value
                            SSOrder.SendToHome.Value = False
                        End If
                    End If
                Next
            End If
        End If
        ' end sout code


        ReturnSuccess = SSOrder.AddNew(False)
        ' The header must exist before any line is written, because the lines, extra-information
        ' and status updates all refer to its order code; LastOrderCode is then updated to the
        ' number just used.
        If Not ReturnSuccess Then
            trace.Print(TraceLevel.DError, GGlobal.Error.message.Message)
            RaiseEvent ErrorEvent(GGlobal.Error)
            Return ReturnSuccess
        End If

        ' ajout de clé primaire client
        GGlobal.GGClientGGCGlobal_definst.GGC.LastOrderCode = LastVoucherNumber

        ' Each ticket is handled in list order. NbItemOrder numbers the lines from 1 and becomes
        ' InsertNum, and a linked ticket can only find its main line if that main line came
        ' earlier.
        For Each CurrentOrder As IntegrationTicketOrder In OrderCol

            Dim detailClub As GDta.GPublishedTicket

            detailClub = New GDta.GPublishedTicket
            ' Lookup chain: the partner contract maps product, consumer category and price
            ' category to a published ticket. Its price group is then loaded, then the ticket
            ' inside that price group, and finally the ticket's tax rate on the order's insert
            ' date. A miss at any step aborts the whole order with an informational error level.
            ReturnSuccess = CurrentPartnerContract.GetPublishedTicket(CurrentOrder.ProductID, CurrentOrder.ConsumerCategoryID, CurrentOrder.PriceCategoryID, detailClub)
            If Not ReturnSuccess Then
                GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.ERR_INFO
                trace.Print(TraceLevel.DError, GGlobal.Error.message.Message)
                RaiseEvent ErrorEvent(GGlobal.Error)
                Return False
            End If
            PriceGroup = New GData.GPriceGroup
            ReturnSuccess = GGlobal.GDataGDGlobal_definst.GD.FindPriceGroup(detailClub.PriceGroupCompanyCode, detailClub.PriceGroupCode, PriceGroup)
            If Not ReturnSuccess Then
                GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.ERR_INFO
                trace.Print(TraceLevel.DError, GGlobal.Error.message.Message)
                RaiseEvent ErrorEvent(GGlobal.Error)
                Return False
            End If
            CurrentTicket = New GData.GTicket
            ReturnSuccess = GGlobal.GDataGDGlobal_definst.GD.FindTicketInPG(PriceGroup.CompanyCode, PriceGroup.Code, detailClub.TicketCompanyCode, detailClub.TicketCode, detailClub.TicketMinUnit, CurrentTicket)
            If Not ReturnSuccess Then
                GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.ERR_INFO
                trace.Print(TraceLevel.DError, GGlobal.Error.message.Message)
                RaiseEvent ErrorEvent(GGlobal.Error)
                Return False
            End If

            ReturnSuccess = GGlobal.GDataGDGlobal_definst.GD.FindTaxRate(CurrentTicket.Tax_CompanyCode, CurrentTicket.TaxCode, ST.InsertDate, PriceRateTax)
            If Not ReturnSuccess Then
                GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.ERR_INFO
                trace.Print(TraceLevel.DError, GGlobal.Error.message.Message)
                RaiseEvent ErrorEvent(GGlobal.Error)
                Return False
            End If
            Dim Person As New GGCLient.GClient
            Dim CustomContact As GContact = Nothing
            ' The ticket's own contact TContact_Id is preferred when it is set and differs from
            ' the order contact; otherwise the order contact is used.
            If Not String.IsNullOrEmpty(CurrentOrder.TContact_Id.Value) AndAlso CurrentOrder.TContact_Id.Value <> CurrentOrder.Contact_ContactID.Value Then
                CustomContact = GContact.GetContact(CurrentOrder.TContact_CompanyCode, CurrentOrder.TContact_Id)
            Else
                CustomContact = GContact.GetContact(CurrentOrder.Contact_CompanyCode, CurrentOrder.Contact_ContactID)
            End If
            ' Only a B2C contact is converted into a separate client for the line, using the order
            ' date; any other contact type falls back to the order's client. A missing contact
            ' aborts with message 15 of DTAError, carrying the order's internal reference.
            If Not CustomContact Is Nothing Then
                If TypeOf CustomContact Is GDta.GB2CContact Then
                    ReturnSuccess = GPersonToClient.person2Client(CustomContact, Person, ST.OrderDate)
                    If Not ReturnSuccess Then
                        GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.ERR_INFO
                        trace.Print(TraceLevel.DError, GGlobal.Error.message.Message)
                        RaiseEvent ErrorEvent(GGlobal.Error)
                        Return False
                    End If
                Else
                    Person = client
                End If
            Else
                ' traitement de l'erreur
                GGlobal.Error.message.Message = GGlobal.MMessage.FindMessage(EMsg.DTAError, 15)
                GGlobal.Error.Class = Me.GetType.Name
                GGlobal.Error.Method = System.Reflection.MethodBase.GetCurrentMethod.Name
                GGlobal.Error.Info = CurrentOrder.Order_InternalRef.Value
                GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.ERR_INFO
                trace.Print(TraceLevel.DError, GGlobal.Error.message.Message)
                RaiseEvent ErrorEvent(GGlobal.Error)
                Return False
            End If
            '----------------------------------------------------
            ' Ajout d'un SOOrder
            NbItemOrder = NbItemOrder + 1
            ' The same sale line object is refilled and written again for every ticket, so each
            ' field that matters must be set on every pass.
            SSSOOrder.Order_Code.Value = InternalRefString
            SSSOOrder.OrderCompanyCode.Value = CompanyCode.Value
            SSSOOrder.Amount.Value = CurrentOrder.TicketPrice.Value
            SSSOOrder.SCashState_InternalRef.Value = SCashInternalRef
            SSSOOrder.Client_Code.Value = Person.Code.Value
            SSSOOrder.ClientCompanyCode.Value = Person.CompanyCode.Value
            SSSOOrder.CompanyCode.Value = CompanyCode.Value
            ' Bug TF: problème de tout à deposit si on a pas fixé de Tache Fixé
            SSSOOrder.Deposit.Value = CurrentOrder.IsDepotTicket.Value
            ' A missing validity start date defaults to today. The end date is computed from the
            ' ticket, price group and usage, and falls back to the start date when that
            ' calculation fails.
            If CurrentOrder.ValidityStartDate.DateIsNull Then
                SSSOOrder.StartValidityDate.Value = Today
            Else
                SSSOOrder.StartValidityDate.Value = CurrentOrder.ValidityStartDate.Value
            End If
            ReturnSuccess = CurrentTicket.CalculateStopValidityDateInPG(PriceGroup, SSSOOrder.StartValidityDate, detailClub.TicketUsage, SSSOOrder.EndValidityDate)
            If Not ReturnSuccess Then
                SSSOOrder.EndValidityDate.Value = SSSOOrder.StartValidityDate.Value
            End If
            SSSOOrder.InsertDate.Value = Now
            ' Each sale line gets a fresh internal reference. Extra-information records and linked
            ' lines point to it.
            SSSOOrder.InternalRef = GGlobal.GBasicGBGlobal_definst.GB.InternalRef()
            ' linket table
            If CurrentOrder.MainOrderItemID.Value = "0" Then
                ' A main line has no parent and link quantity 0, and records its InternalRef under
                ' its OrderItemID. A linked line looks up its main line's InternalRef by
                ' MainOrderItemID and gets link quantity 1.
                SSSOOrder.MainInternalRef = 0
                SSSOOrder.LinkQuantity = 0
                LastOrderItemID.Add(SSSOOrder.InternalRef, CurrentOrder.OrderItemID.Value)
            Else
                SSSOOrder.MainInternalRef = LastOrderItemID.FindItem(CurrentOrder.MainOrderItemID.Value)
                SSSOOrder.LinkQuantity = 1
            End If
            ' -----
            SSSOOrder.MainCurrencyCode.Value = GGlobal.GDataGDGlobal_definst.GD.MainCurrency.Code.Value
            SSSOOrder.PriceGroupCode.Value = detailClub.PriceGroupCode.Value
            ' Only new additions keep positive values; any other operation type writes quantity
            ' and price negated, e.g. quantity 2 at 30 becomes -2 at -30.
            If CurrentOrder.OperationType = GDta.GDeclaration.EOperationType.OT_AddNew Then
                SSSOOrder.Quantity = CurrentOrder.Quantity
                SSSOOrder.TicketPrice.Value = CurrentOrder.TicketPrice.Value
            Else
                SSSOOrder.Quantity = CurrentOrder.Quantity * -1
                SSSOOrder.TicketPrice.Value = CurrentOrder.TicketPrice.Value * -1
            End If
            SSSOOrder.TaxRate.Value = PriceRateTax.Value
            SSSOOrder.TicketCode.Value = detailClub.TicketCode.Value
            SSSOOrder.TicketCompanyCode.Value = detailClub.TicketCompanyCode.Value
            SSSOOrder.TicketLabel.Value = CurrentTicket.Label.Value
            SSSOOrder.TicketMinUnit = detailClub.TicketMinUnit
            SSSOOrder.TicketUsage = detailClub.TicketUsage
            SSSOOrder.InsertNum = NbItemOrder
            SSSOOrder.WorkTable = EOrderWorkTable.O_WokingTable
            ReturnSuccess = SSSOOrder.AddNew(False)
            If Not ReturnSuccess Then
                GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.ERR_INFO
                trace.Print(TraceLevel.DError, GGlobal.Error.message.Message)
                RaiseEvent ErrorEvent(GGlobal.Error)
                Return False
            End If
            ' SOOrder Attribute
            OrderItemAttributeCol = New GBasic.GGenericCollection(Of GDta.GOrderItemAttribute)
            ' Item attributes that SaleMoreInfoManager accepts for this published ticket become
            ' extra-information records.
            ReturnSuccess = CurrentOrder.GetAllAttributes(OrderItemAttributeCol)
            For Each OrderItemAttribute As GDta.GOrderItemAttribute In OrderItemAttributeCol
                If SaleMoreInfoManager(detailClub, OrderItemAttribute.AKey.Value) Then
                    SSSMIOrder = New GGCLient.GSMIOrder
                    SSSMIOrder.Companycode.Value = SSSOOrder.CompanyCode.Value
                    ' The attribute key is split at its last hyphen into MoreInfo company code and
                    ' code, e.g. "ABC-X-12" gives company "ABC-X" and code "12".
                    SSSMIOrder.MoreInfoCompanyCode.Value = OrderItemAttribute.AKey.Value.Substring(0, OrderItemAttribute.AKey.Value.LastIndexOf("-"c))
                    SSSMIOrder.MoreInfoCode.Value = OrderItemAttribute.AKey.Value.Substring(OrderItemAttribute.AKey.Value.LastIndexOf("-"c) + 1)
                    SSSMIOrder.Info.Value = OrderItemAttribute.StringValue.Value
                    ' One record is written per unit of quantity, numbered 1 upward, each with a
                    ' new internal reference. A negated quantity makes this loop run zero times.
                    For i As Short = 1 To SSSOOrder.Quantity
                        SSSMIOrder.NumOrder = i
                        SSSMIOrder.Order_Code.Value = InternalRefString
                        SSSMIOrder.SOOrder_InternalRef = SSSOOrder.InternalRef
                        SSSMIOrder.WorkTable = EOrderWorkTable.O_WokingTable
                        SSSMIOrder.InternalRef = GGlobal.GBasicGBGlobal_definst.GB.InternalRef
                        ReturnSuccess = SSSMIOrder.AddNew(False)
                        If Not ReturnSuccess Then
                            GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.ERR_INFO
                            trace.Print(TraceLevel.DError, GGlobal.Error.message.Message)
                            RaiseEvent ErrorEvent(GGlobal.Error)
                            Return False
                        End If
                    Next
                End If
            Next
            Dim TicketStilExist As New GBasic.GBBoolean
            CurrentMoreInfo = New GData.GMoreInfo
            Dim InfoClient As GGCLient.GDeclaration.EInfoClient
            ' Walks the MoreInfo entries linked to the ticket in this price group for the line's
            ' validity period and usage. FindFirst starts the walk and FindNext continues it, and
            ' the loop ends when either returns False.
            ReturnSuccess = CurrentTicket.FindFirstLinkMoreInfoInPG(PriceGroup, CurrentMoreInfo, IsKeycode, IntegrationType, SSSOOrder.StartValidityDate, SSSOOrder.EndValidityDate, SSSOOrder.TicketUsage, SCUMINUnit, TicketStilExist)
            Do While ReturnSuccess
                ' Ok stays True only if the item attributes did not already supply this MoreInfo,
                ' so a value is never written twice for the same line.
                Ok = True
                ' CRM Code ------
                If IntegrationType.Value Then
                    ' Verification si MoreInfo existe parmis les DTAOrderAttribute
                    If OrderItemAttributeCol.Count > 0 Then
                        For Each ItemAttr As GDta.GOrderItemAttribute In OrderItemAttributeCol
                            If CurrentMoreInfo.Code.Value = ItemAttr.AKey.Value.Substring(ItemAttr.AKey.Value.LastIndexOf("-"c) + 1) AndAlso CurrentMoreInfo.CompanyCode.Value = ItemAttr.AKey.Value.Substring(0, ItemAttr.AKey.Value.LastIndexOf("-"c)) Then
                                Ok = False
                            End If

                        Next
                    End If

                    ' For MoreInfo marked for integration and mapped to a client field, the value
                    ' is read from the line's client with GetCRMMapping. Values that are "*" or
                    ' empty are skipped.
                    If GGlobal.GGClientGGCGlobal_definst.GGC.FindInfoClientCorrespondToMI(CurrentMoreInfo.CompanyCode, CurrentMoreInfo.Code, InfoClient) And Ok Then
                        SSSMIOrder = New GGCLient.GSMIOrder
                        SSSMIOrder.Companycode.Value = SSSOOrder.CompanyCode.Value
                        SSSMIOrder.MoreInfoCompanyCode.Value = CurrentMoreInfo.CompanyCode.Value
                        SSSMIOrder.MoreInfoCode.Value = CurrentMoreInfo.Code.Value
                        SSSMIOrder.Info.Value = GetCRMMapping(Person, InfoClient)
                        ' Si info est vide on passe
                        If SSSMIOrder.Info.Value = "*" Or String.IsNullOrEmpty(SSSMIOrder.Info.Value) Then
                            Ok = False
                        End If
                        If Ok Then
                            For i As Short = 1 To SSSOOrder.Quantity
                                SSSMIOrder.NumOrder = i
                                SSSMIOrder.Order_Code.Value = InternalRefString
                                SSSMIOrder.SOOrder_InternalRef = SSSOOrder.InternalRef
                                SSSMIOrder.WorkTable = EOrderWorkTable.O_WokingTable
                                SSSMIOrder.InternalRef = GGlobal.GBasicGBGlobal_definst.GB.InternalRef
                                ReturnSuccess = SSSMIOrder.AddNew(False)
                                If Not ReturnSuccess Then
                                    GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.ERR_INFO
                                    trace.Print(TraceLevel.DError, GGlobal.Error.message.Message)
                                    RaiseEvent ErrorEvent(GGlobal.Error)
                                    Return False
                                End If
                            Next
                        End If
                    End If
                End If
                ' end CRM CODE------
                ReturnSuccess = CurrentTicket.FindNextLinkMoreInfoInPG(CurrentMoreInfo, IsKeycode, IntegrationType, SSSOOrder.StartValidityDate, SSSOOrder.EndValidityDate, SSSOOrder.TicketUsage, SCUMINUnit, TicketStilExist)
            Loop
            ' A ticket with a TicketItemID updates the ticket item's status; otherwise the order's
            ' integration status is updated. Either way it becomes IS_indbOK, and a failed update
            ' aborts.
            If Not CurrentOrder.TicketItemID.Value = "" Then
                CurrentOrder.TIntegrationStatus = GDta.GDeclaration.EIntegrationStatus.IS_indbOK
                ReturnSuccess = CurrentOrder.updateTicketItem(False)
            Else
                CurrentOrder.IntegrationStatus = GDta.GDeclaration.EIntegrationStatus.IS_indbOK
                ReturnSuccess = CurrentOrder.UpdateIntegrationStatus(False)
            End If
            If Not ReturnSuccess Then
                GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.ERR_INFO
                trace.Print(TraceLevel.DError, GGlobal.Error.message.Message)
                RaiseEvent ErrorEvent(GGlobal.Error)
                Return False
            End If

        Next

        ' add pay order
        ReturnSuccess = GGlobal.GGClientGGCGlobal_definst.GGC.FindLastPaymentOrderCodeInDB(CashDeskCode, LastVoucherNumber)
        ' Payment orders are numbered separately from orders, using the same cash desk prefix and
        ' twelve-digit padding, so InternalRefString now holds the payment code.
        trace.Print(TraceLevel.DInfo, "Payment Order code from database = " & LastVoucherNumber.ToString)
        LastVoucherNumber = LastVoucherNumber + 1
        InternalRefString = Trim(CashDeskCode.Value) & Format(LastVoucherNumber, "00000000000#")
        trace.Print(TraceLevel.DInfo, "Payment Order code fomatted = " & InternalRefString)

        SSPayOrder.Code.Value = InternalRefString
        SSPayOrder.Amount.Value = OrderAmount
        If ActiveContractCustomerCode.Value <> "" Then
            SSPayOrder.ContractCustomer_Code.Value = ActiveContractCustomerCode.Value
            SSPayOrder.ContractCustomer_CompanyCode.Value = ActiveContractCustomerCompanyCode.Value
        End If
        ' The payment is booked to the order's client rather than a per-line client, for the full
        ' OrderAmount in the main currency, using the payment type set in DTAConfig.
        SSPayOrder.Client_Code.Value = client.Code.Value
        SSPayOrder.CompanyCode.Value = CompanyCode.Value
        SSPayOrder.Currency_CompanyCode.Value = GGlobal.GDataGDGlobal_definst.GD.MainCurrency.CompanyCode.Value
        SSPayOrder.CurrencyAmount.Value = OrderAmount
        SSPayOrder.CurrencyCode.Value = GGlobal.GDataGDGlobal_definst.GD.MainCurrency.Code.Value
        SSPayOrder.InternalStatus = EPayOrderInternalStatus.POIS_EditChecked
        SSPayOrder.MainCurrency_CompanyCode.Value = GGlobal.GDataGDGlobal_definst.GD.MainCurrency.CompanyCode.Value
        SSPayOrder.MainCurrencyCode.Value = GGlobal.GDataGDGlobal_definst.GD.MainCurrency.Code.Value
        SSPayOrder.Payment_CompanyCode.Value = DTAConfig.OrderPaymentTypeCompanyCode.Value
        SSPayOrder.PaymentDate.Value = ST.InsertDate.Value
        SSPayOrder.CancelDate.SetDateNull()
        SSPayOrder.PaymentTypeCode.Value = DTAConfig.OrderPaymentTypeCode.Value
        SSPayOrder.Comment.Value = ST.PaymentTransactionCode.Value
        SSPayOrder.WorkTable = GGCLient.GDeclaration.EPaymentOrderWorkTable.OR_OrderTable

        SSPayOrder.ExternalRef.Value = ST.ConfirmationNumber.Value
        ReturnSuccess = SSPayOrder.AddNew(False)

        ' LastPayOrderCode is updated only after the payment order was written.
        If Not ReturnSuccess Then
            GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.ERR_INFO
            trace.Print(TraceLevel.DError, GGlobal.Error.message.Message)
            RaiseEvent ErrorEvent(GGlobal.Error)
            Return False
        End If
        ' ajout de clé primaire client
        GGlobal.GGClientGGCGlobal_definst.GGC.LastPayOrderCode = LastVoucherNumber
        ' Compte grows by the number of ticket lines processed in this call.
        Compte = Compte + NbItemOrder
        Return ReturnSuccess
    End Function

End Class
