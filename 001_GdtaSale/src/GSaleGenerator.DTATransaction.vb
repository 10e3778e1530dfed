' Records one integrated sales order at the cash desk as a series of operation rows that share one
' transaction code. The method resumes from the last stored operation, or creates an opening
' SClose row if there is none. For each ticket order item it then resolves the contact, currency,
' published ticket, price group and ticket, and builds a GSOperation. It also picks a control
' handler for the ticket numbers and attaches more-info records, miles history and error records.
' After the items it writes an optional order-amount row, a total payment row and a new SClose
' row, then rewrites the first row with the net amount and the transaction label. OrderInternalRef
' and CurrentTransactionCode are the state carried through all of these steps, and each row
' written after the start takes the next internal reference in writing order.
Imports System.Reflection
Imports GBasic
Imports GData
Imports GSale

Partial Public Class GSaleGenerator


    ''' <summary>
    ''' Returns False at the first checked failure, raising ErrorEvent for almost all of them;
    ''' otherwise the result is whether the first row could be read back at the end. ST supplies the
    ''' order-level data: contacts, insert date, confirmation and voucher numbers, and the payment
    ''' transaction code. SICol holds the item rows, and client is written on the payment rows and
    ''' the first row. Compte is increased by the number of normal-pass item rows.
    ''' </summary>
    Private Function AddSalesOfDTATransaction(ByVal ST As IntegrationOrder, ByVal SICol As GGenericCollection(Of IntegrationTicketOrder), ByVal ContractCustomer As GBString, ByVal ContractCustCompany As GBString, ByVal OnCredit As Boolean, ByVal client As GGCLient.GClient, ByRef Compte As Integer, ByVal RefVoucher As GBString, ByVal CashDeskCode As GBString, ByVal TotalAmount As Double, ByVal OrderAmount As Double) As Boolean

        Dim ItemsAmount As Double
        ' Reference of the most recent main item row; coupon rows written after it point to it,
        ' and it stays 0 until a main item is seen.
        Dim MainOrderInternalRef As Double
        Dim newI As Integer
        Dim currency As New GCurrency

        ' Filled by newOrder.GetAllAttributes for each item, then walked to produce more-info
        ' records.
        Dim Attributes As GGenericCollection(Of GDta.GOrderItemAttribute) = Nothing
        Dim TicketAttributes As GGenericCollection(Of GDta.GTicketItemAttribute)
        Dim DateDeplacement As New GBDate
        ' Set by person2Client for a B2C contact and cleared for a B2B contact; it is not reset at
        ' the top of each item, so it carries over between items.
        Dim aclient As GGCLient.GClient = Nothing
        Dim Contact As GDta.GContact
        Dim partner As New GDta.GPartner
        Dim StartTransaction As Boolean
        Dim State As String
        Dim GSO As New GSOperation
        ' Counts item rows written in the normal pass (sales, MAmount, coupon sales, MCupon);
        ' cancel and reject rows from the first pass of a voucherisable order are not counted.
        Dim TotPrinted As Integer = 0
        ' Passed to the final MakeTransactionLabel. After each item's CTNUM loop it holds the
        ' CTNUM of that item's last ticket, which may be empty.
        Dim IdentificationNumFirst As GBString = New GBString
        Dim newTransaction As Boolean = False
        Dim controller As ValControl = Nothing
        ' Running internal reference. It starts at the last stored operation's reference and is
        ' incremented before each row. With a start of 10, three items and a nonzero OrderAmount,
        ' the item rows get 11, 12 and 13, the order-amount row 14, the total row 15 and the new
        ' SClose 16.
        Dim OrderInternalRef As Double
        ' Keeps the starting reference so that this row can be found again and updated once all
        ' other rows exist.
        Dim FirstOrderInternalRef As Double
        Dim CurrentTransactionCode As Integer
        Dim newPass As Short
        Dim ticket As TicketControl
        Dim TicketBadge As TicketControl
        ' Miles credit allowed for one badge on the current row; 0 means nothing is recorded for
        ' that badge.
        Dim ImpactedMiles As Short
        Dim respPassBadgeInfo As GSale.GSSaleMoreInfo
        Dim quiCoupleBadgeInfoHisto As GGCLient.GBadgeHisto
        Dim MilesBadgeInfo As GSale.GSSaleMoreInfo
        Dim MilesHistoBadgeInfo As GSale.GSSaleMoreInfo
        Dim valCtrl0, valCtrl1 As TicketControl
        Dim TKAttribute As GDta.GTicketItemAttribute
        Dim valCtrl2 As TicketControl
        Dim TicketAttribute As GDta.GOrderItemAttribute
        Dim valCtrl10 As TicketControl
        Dim needInfo2 As GBBoolean
        Dim PMInfo As GSale.GSPaymentMoreInfo
        Dim cc As GData.GContractCustomer
        Dim ClientEx As String = ""
        Dim gpaymentType As New GData.GPaymentType
        Dim ConnectionType As String
        Dim GMore As Dictionary(Of String, String)
        Dim gter As GDta.GTicketItem
        Dim error1 As GSError
        Dim gClientForCRM As GGCLient.GClient
        Dim valCtrl9 As TicketControl
        Dim Curr As New GBDouble



        ' The connection type is SCashState's file name cut at its first dot, so "desk.state.xml"
        ' gives "desk", and a name without a dot is kept whole. It is only passed to
        ' CashStateEvent for the control-number warning.
        ConnectionType = GGlobal.GSaleGSLGlobal_definst.GSL.SCashState.GetFileNameWithOutPath
        If ConnectionType.Contains(".") Then
            ConnectionType = ConnectionType.Remove(ConnectionType.IndexOf("."))
        End If
        ' When a previous operation exists, its internal reference, transaction code and
        ' cash-state reference are reused. Otherwise an opening SClose row with reference 1 and
        ' transaction code 1 is created, so the transaction always has a first row to update at
        ' the end.
        StartTransaction = GGlobal.GSaleGSLGlobal_definst.GSL.FindLastOperation(GSO)
        If StartTransaction = False Then
            ' With no previous row to copy from, the cash-state reference comes from the current
            ' SCashState. Client codes go on the opening row only when a client is passed.
            State = GGlobal.GSaleGSLGlobal_definst.GSL.SCashState.InternalRef.Value
            OrderInternalRef = 1
            FirstOrderInternalRef = 1
            CurrentTransactionCode = 1
            StartTransaction = True
            GSO = New GSOperation
            GSO.SCashState_InternalRef.Value = State
            GSO.InternalRef = OrderInternalRef
            GSO.TransactionCode = CurrentTransactionCode
            GSO.OperationType = GSale.GDeclaration.EOperation.SClose
            GSO.TicketCompanyCode.Value = ""
            GSO.PaymentTypeCode.Value = ""
            GSO.Label.Value = ""
            GSO.ContractCustomerCode.Value = ""
            GSO.Voucher.Value = ""
            GSO.Amount.Value = 0
            GSO.Amountlabel.Value = ""
            If Not client Is Nothing Then
                GSO.ClientCompanyCode.Value = client.CompanyCode.Value
                GSO.ClientCode.Value = client.Code.Value
            End If
            GSO.MakeTransactionLabel(False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' If the opening row cannot be stored, the method stops before any item row is
            ' written.
            StartTransaction = GGlobal.GSaleGSLGlobal_definst.GSL.AddNewUpdateSOperation(GSO, 1, False)
            If StartTransaction = False Then
                GGlobal.trace.Print(GBasicCS.TraceLevel.Error_, GGlobal.Error.message.Message)
                GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.CommunicationError
                RaiseEvent ErrorEvent(GGlobal.Error)
                Return False
            End If
        Else
            ' The last stored operation becomes the row updated at the end. Its transaction code
            ' is shared by every row written here.
            OrderInternalRef = GSO.InternalRef
            FirstOrderInternalRef = GSO.InternalRef
            CurrentTransactionCode = GSO.TransactionCode
            State = GSO.SCashState_InternalRef.Value
        End If

        If StartTransaction = False Then
            GGlobal.trace.Print(GBasicCS.TraceLevel.Error_, GGlobal.Error.message.Message)
            GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.CommunicationError
            RaiseEvent ErrorEvent(GGlobal.Error)
            Return False
        End If

        'recherche du partner
        StartTransaction = partner.Find(ST.Partner_CompanyCode, ST.Partner_Code)

        ' Voucherisable is consulted only for a non-empty contract customer. With an empty
        ' customer, newTransaction stays False and the items are processed once.
        If ContractCustomer.Value <> "" Then
            newTransaction = Voucherisable(ContractCustomer, ContractCustCompany)
        End If
        If newTransaction = True Then
            newI = 2
        Else
            newI = 1
        End If
        ' The loop runs over the items once or twice. With newI = 2, the first pass sees
        ' newTransaction = True (2 > 1) and decrements newI to 1; the second sees False (1 > 1)
        ' and decrements it to 0, which ends the loop. With newI = 1, only the normal pass runs.
        ' The first pass writes cancel or reject rows, and the normal pass writes sale or M rows.
        Do Until newI < 1
            newTransaction = newI > 1
            newI = newI - 1
            For Each newOrder As IntegrationTicketOrder In SICol

                ' ItemsAmount restarts on each main item (MainOrderItemID "0") and then
                ' accumulates the amounts of that item and the coupon items after it.
                If newOrder.MainOrderItemID.Value = "0" Then
                    ItemsAmount = 0
                End If


                'recherche du client associé
                Contact = Nothing


                ' The ticket-item contact (TContact) is used only when it is set and differs from
                ' the order-item contact; otherwise the order-item contact is looked up.
                If Not String.IsNullOrEmpty(newOrder.TContact_Id.Value) _
                    AndAlso newOrder.TContact_Id.Value <> newOrder.Contact_ContactID.Value Then
                    Contact = GDta.GContact.GetContact(newOrder.TContact_CompanyCode, newOrder.TContact_Id)
                Else
                    Contact = GDta.GContact.GetContact(newOrder.Contact_CompanyCode, newOrder.Contact_ContactID)
                End If

                If Not Contact Is Nothing Then
                    If TypeOf Contact Is GDta.GB2CContact Then
                        ' A B2C contact is converted to a client as of the order date. That client
                        ' goes on the item row, and its code becomes ClientEx, which is sent along
                        ' when a photo is passed to control.
                        StartTransaction = GPersonToClient.person2Client(CType(Contact, GDta.GB2CContact), aclient, ST.OrderDate)
                        If StartTransaction = False Then
                            ' The error names this class and method and puts the client code and
                            ' contact ID in Info. The history log receives header message 28, the
                            ' specific message with that info, and a blank line. The same pattern
                            ' is repeated for each failure below.
                            GGlobal.Error.message.Message = GGlobal.MMessage.FindMessage(1, 16)
                            GGlobal.Error.Class = Me.GetType.Name
                            GGlobal.Error.Method = MethodBase.GetCurrentMethod().Name
                            GGlobal.Error.Info = CType(Contact, GDta.GB2CContact).ClientCode.Value & " | " & Contact.ContactID.Value

                            GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.CommunicationError
                            GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 28), True, True)
                            GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 16) & "(" & GGlobal.Error.Info & ")", True, True)
                            GGlobal.HistoryLog.Log("", True, True)
                            GGlobal.trace.Print(GBasicCS.TraceLevel.Error_, GGlobal.Error.message.Message)
                            RaiseEvent ErrorEvent(GGlobal.Error)
                            Return False
                        End If
                        ClientEx = aclient.Code.Value
                    ElseIf TypeOf Contact Is GDta.GB2BContact Then

                        ' A B2B contact gives no client on the item row. Every such item must
                        ' carry the same contact ID as the order itself; a mismatch stops the
                        ' method with message 22.
                        aclient = Nothing
                        ClientEx = ""
                        If newOrder.Contact_ContactID.Value <> ST.Contact_ContactID.Value Then
                            GGlobal.Error.message.Message = GGlobal.MMessage.FindMessage(1, 22)
                            GGlobal.Error.Class = Me.GetType.Name
                            GGlobal.Error.Method = MethodBase.GetCurrentMethod().Name
                            GGlobal.Error.Info = newOrder.Contact_ContactID.Value & " | " & ST.Contact_ContactID.Value

                            GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.CommunicationError
                            GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 28), True, True)
                            GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 22) & "(" & GGlobal.Error.Info & ")", True, True)
                            GGlobal.HistoryLog.Log("", True, True)
                            GGlobal.trace.Print(GBasicCS.TraceLevel.Error_, GGlobal.Error.message.Message)
                            RaiseEvent ErrorEvent(GGlobal.Error)
                            Return False
                        End If
                    End If
                Else
                    ' An item whose contact cannot be found stops the whole method with message
                    ' 15, and the order reference goes into Error.Info.
                    GGlobal.Error.message.Message = GGlobal.MMessage.FindMessage(1, 15)
                    GGlobal.Error.Class = Me.GetType.Name
                    GGlobal.Error.Method = MethodBase.GetCurrentMethod().Name
                    GGlobal.Error.Info = newOrder.Order_InternalRef.Value


                    GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.CommunicationError
                    GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 28), True, True)
                    GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 15), True, True)
                    GGlobal.HistoryLog.Log("", True, True)
                    GGlobal.trace.Print(GBasicCS.TraceLevel.Error_, GGlobal.Error.message.Message)
                    RaiseEvent ErrorEvent(GGlobal.Error)
                    Return False
                End If

                ' The item currency is looked up by ISO code into the shared currency object. When
                ' its code equals the main currency's code (Same), no conversion is done and the
                ' row records the main currency.
                StartTransaction = GGlobal.GDataGDGlobal_definst.GD.FindCurrencyByCodeIso(newOrder.CurrencyCode, currency)
                If StartTransaction = False Then
                    GGlobal.trace.Print(GBasicCS.TraceLevel.Error_, GGlobal.Error.message.Message)
                    GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.CommunicationError
                    GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 28), True, True)
                    GGlobal.HistoryLog.Log(GGlobal.Error.message.Message & "(" & newOrder.CurrencyCode.Value & ")", True, True)
                    GGlobal.HistoryLog.Log("", True, True)
                    RaiseEvent ErrorEvent(GGlobal.Error)
                    Return False
                End If

                Dim Same As Boolean = currency.Code.Value = GGlobal.GDataGDGlobal_definst.GD.MainCurrency.Code.Value

                Dim pubTick As New GDta.GPublishedTicket
                ' The published ticket is found in CurrentPartnerContract by product, consumer
                ' category and price category. Its price group and then the ticket within that
                ' group are looked up next, and any failure stops the method.
                StartTransaction = CurrentPartnerContract.GetPublishedTicket(newOrder.ProductID, newOrder.ConsumerCategoryID, newOrder.PriceCategoryID, pubTick)
                If StartTransaction = False Then
                    GGlobal.trace.Print(GBasicCS.TraceLevel.Error_, GGlobal.Error.message.Message)
                    GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.CommunicationError
                    GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 28), True, True)
                    GGlobal.HistoryLog.Log(GGlobal.Error.message.Message & "(" & newOrder.ProductID.Value & "|" & newOrder.PriceCategoryID.Value & ")", True, True)
                    GGlobal.HistoryLog.Log("", True, True)
                    RaiseEvent ErrorEvent(GGlobal.Error)
                    Return False
                End If
                Dim pgroup As New GData.GPriceGroup
                StartTransaction = pgroup.Find(pubTick.PriceGroupCompanyCode, pubTick.PriceGroupCode)
                If StartTransaction = False Then
                    GGlobal.trace.Print(GBasicCS.TraceLevel.Error_, GGlobal.Error.message.Message)
                    GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.CommunicationError
                    GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 28), True, True)
                    GGlobal.HistoryLog.Log(GGlobal.Error.message.Message & "(" & GGlobal.Error.Info & ")", True, True)
                    GGlobal.HistoryLog.Log("", True, True)
                    RaiseEvent ErrorEvent(GGlobal.Error)
                    Return False
                End If

                Dim _tick As New GTicket
                ' The ticket is searched within the price group by the published ticket's company,
                ' code and minimum unit. _tick is used later for photo control and for the linked
                ' more-info walk.
                StartTransaction = GGlobal.GDataGDGlobal_definst.GD.FindTicketInPG(pgroup.CompanyCode, pgroup.Code, pubTick.TicketCompanyCode, pubTick.TicketCode, pubTick.TicketMinUnit, _tick)
                If StartTransaction = False Then
                    GGlobal.trace.Print(GBasicCS.TraceLevel.Error_, GGlobal.Error.message.Message)
                    GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.CommunicationError
                    GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 28), True, True)
                    GGlobal.HistoryLog.Log(GGlobal.Error.message.Message & "(" & GGlobal.Error.Info & ")", True, True)
                    GGlobal.HistoryLog.Log("", True, True)
                    RaiseEvent ErrorEvent(GGlobal.Error)
                    Return False
                End If

                ' A fresh GSOperation is built per item and tied to the same cash-state reference
                ' as the first row. InitGSaleWithESale fills it from the order item before the
                ' remaining fields are set.
                GSO = New GSOperation
                GSO.SCashState_InternalRef.Value = State
                'mise à jour du GSO à partir du ET
                InitGSaleWithESale(newOrder, GSO)
                If Not aclient Is Nothing Then
                    GSO.ClientCode.Value = aclient.Code.Value
                    GSO.ClientCompanyCode.Value = aclient.CompanyCode.Value
                End If
                ' Item rows carry the order's own voucher number (ST.VoucherNumber), while the
                ' payment rows and the first row use RefVoucher.
                If Not ContractCustomer.Value = "" Then
                    GSO.ContractCustomerCode.Value = ContractCustomer.Value
                    GSO.Voucher.Value = ST.VoucherNumber.Value
                End If
                If Same = False Then
                    ' For a foreign currency, the row's Amount is converted through the main
                    ' currency into Curr. The result is stored as CurrencyAmount with the foreign
                    ' code, and Amount itself is left as it is.
                    StartTransaction = GGlobal.GDataGDGlobal_definst.GD.MainCurrency.Convert(GSO.Amount.Value, currency, Curr.Value)
                    If StartTransaction = False Then
                        GGlobal.trace.Print(GBasicCS.TraceLevel.Error_, GGlobal.Error.message.Message)
                        GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.CommunicationError
                        GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 28), True, True)
                        GGlobal.HistoryLog.Log(GGlobal.Error.message.Message & "(" & GGlobal.Error.Info & ")", True, True)
                        GGlobal.HistoryLog.Log("", True, True)
                        RaiseEvent ErrorEvent(GGlobal.Error)
                        Return False
                    End If
                    GSO.CurrencyAmount.Value = Curr.Value
                    GSO.CurrencyCode.Value = currency.Code.Value
                Else
                    GSO.CurrencyCode.Value = GGlobal.GDataGDGlobal_definst.GD.MainCurrency.Code.Value
                End If
                ' DateDeplacement keeps the order's insert date after the loop and also dates the
                ' payment rows. With an empty SICol it keeps its initial value.
                DateDeplacement.Value = ST.InsertDate.Value
                GSO.OperationDate.Value = DateDeplacement.Value
                GSO.ExternalRef.Value = ST.ConfirmationNumber.Value
                ItemsAmount += GSO.Amount.Value

                InitGsaleWithPubTick(_tick, pubTick, pgroup, GSO)
                ' Every item row carries CurrentTransactionCode, the same code used for the
                ' payment rows and the first row.
                GSO.TransactionCode = CurrentTransactionCode


                ' A ValControl370 or ValControlHS2 handler, chosen by DTAConfig.ACType, is used
                ' only for normal or replace orders whose published ticket is controlled, and only
                ' these handlers get Init. Other items get a ValContNAC, built from the order item
                ' when it has an Identification. controller.Tickets drives every per-ticket loop
                ' below.
                If (newOrder.OrderType = GDta.GDeclaration.EOrderType.normal Or newOrder.OrderType = GDta.GDeclaration.EOrderType.replace) _
                    And pubTick.IsControlled.Value Then 'we need control number

                    Select Case DTAConfig.ACType
                        Case GDta.GDeclaration.EControlType.ac370
                            controller = New ValControl370(newOrder)
                        Case GDta.GDeclaration.EControlType.hs2
                            controller = New ValControlHS2(newOrder, CashDeskCode.Value)
                    End Select

                    controller.Init(ST, pubTick, newOrder)
                Else
                    If Not String.IsNullOrEmpty(newOrder.Identification.Value) Then
                        controller = New ValContNAC(newOrder)
                    Else
                        controller = New ValContNAC
                    End If
                End If

                If newOrder.OperationType = GDta.GDeclaration.EOperationType.sold Then
                    ' For a sold item, the lowest control number among the handler's tickets
                    ' becomes NumControlTicket. Tickets numbered 57 and 42 give 42; no tickets
                    ' leave Integer.MaxValue, which is mapped to 0.
                    Dim firstControl As Integer = Integer.MaxValue
                    For Each ticket In controller.Tickets
                        If ticket.ControlNumber < firstControl Then firstControl = ticket.ControlNumber
                    Next
                    If firstControl <> Integer.MaxValue Then
                        GSO.NumControlTicket = firstControl
                    Else
                        GSO.NumControlTicket = 0
                    End If
                    ' In AC370 mode, a controlled ticket without a positive control number is not
                    ' refused. The message is raised through CashStateEvent with the connection
                    ' type and transaction code, traced as a warning, and the row is still
                    ' written.
                    If DTAConfig.ACType = GDta.GDeclaration.EControlType.ac370 And GSO.NumControlTicket < 1 Then
                        If pubTick.IsControlled.Value Then
                            Dim mess As String = GGlobal.MMessage.FindMessage(1, 21)
                            RaiseEvent CashStateEvent(ConnectionType, GSO.TransactionCode.ToString, mess)
                            GGlobal.trace.Print(GBasicCS.TraceLevel.Warning, mess)
                        End If

                    End If
                Else
                    ' For operation types other than sold, the control number comes from
                    ' FindOriginalNum, using the order item and the order.
                    GSO.NumControlTicket = FindOriginalNum(newOrder, ST)
                End If

                ' Each item row counts as one printed row. RealNumberOfPrinted is 0 for an item
                ' that failed on import and the item quantity otherwise.
                GSO.NumFirstTicket = GSO.NumControlTicket
                GSO.NumberOfPrinted = 1
                ' When IsNewCashDesk is False the label is marked: a failed item gets " *", and a
                ' successful one gets its control number, e.g. " (42)".
                If newOrder.SuccessfulFlag = False Then
                    If GGBasic.IsNewCashDesk = False Then
                        GSO.Label.Value += " *"
                    End If
                    GSO.RealNumberOfPrinted = 0
                Else
                    If GGBasic.IsNewCashDesk = False Then
                        GSO.Label.Value += " (" & GSO.NumControlTicket.ToString & ")"
                    End If
                    GSO.RealNumberOfPrinted = GSO.Quantity
                End If

                ' Incremented before assignment, so the first item row gets the reference right
                ' after the first row.
                OrderInternalRef += 1

                GSO.InternalRef = OrderInternalRef
                ' The row type depends on three choices: main item ("0") or coupon, cancel pass or
                ' normal pass, and sold or not. Main items give TicketCancel or TicketReject in
                ' the cancel pass and TicketSale or MAmount otherwise. Coupons give CuponCancel or
                ' CuponReject, or CuponSale or MCupon. Reject and M rows also get a label for the
                ' negated amount, so 12.50 is shown as -12.50.
                If newOrder.MainOrderItemID.Value = "0" Then
                    If newTransaction = True Then
                        If newOrder.OperationType = GDta.GDeclaration.EOperationType.sold Then
                            GSO.OperationType = GSale.GDeclaration.EOperation.TicketCancel
                        Else

                            GSO.OperationType = GSale.GDeclaration.EOperation.TicketReject
                            GSO.Amountlabel.Value = GGlobal.GDataGDGlobal_definst.GD.MainCurrency.FormatCurr(GSO.Amount.Value * -1)

                        End If
                    Else
                        If newOrder.OperationType = GDta.GDeclaration.EOperationType.sold Then

                            GSO.OperationType = GSale.GDeclaration.EOperation.TicketSale

                            ' Not applies to the whole comparison, so the photo is sent when
                            ' IsPhotoNeeded returns True.
                            If Not IsPhotoNeeded(pgroup, _tick) = False Then
                                controller.SendPhotoToControl(ClientEx, _tick, pubTick.TicketUsage, GSO.StartValidityDate.Value, GSO.Deposit.Value)
                            End If

                        Else

                            GSO.OperationType = GSale.GDeclaration.EOperation.MAmount
                            GSO.Amountlabel.Value = GGlobal.GDataGDGlobal_definst.GD.MainCurrency.FormatCurr(GSO.Amount.Value * -1)
                        End If
                        TotPrinted = TotPrinted + 1
                    End If
                    ' Remembered so that the coupon items following this main item in SICol link
                    ' back to its row.
                    MainOrderInternalRef = OrderInternalRef

                Else
                    If newTransaction = True Then
                        If newOrder.OperationType = GDta.GDeclaration.EOperationType.sold Then
                            GSO.OperationType = GSale.GDeclaration.EOperation.CuponCancel
                        Else

                            GSO.OperationType = GSale.GDeclaration.EOperation.CuponReject
                            GSO.Amountlabel.Value = GGlobal.GDataGDGlobal_definst.GD.MainCurrency.FormatCurr(GSO.Amount.Value * -1)

                        End If
                    Else
                        If newOrder.OperationType = GDta.GDeclaration.EOperationType.sold Then

                            GSO.OperationType = GSale.GDeclaration.EOperation.CuponSale

                        Else

                            GSO.OperationType = GSale.GDeclaration.EOperation.MCupon
                            GSO.Amountlabel.Value = GGlobal.GDataGDGlobal_definst.GD.MainCurrency.FormatCurr(GSO.Amount.Value * -1)
                        End If
                        TotPrinted = TotPrinted + 1
                    End If
                    ' Coupon rows are linked to the preceding main row through MainInternalRef,
                    ' with a LinkQuantity of 1.
                    GSO.LinkQuantity = 1
                    GSO.MainInternalRef = MainOrderInternalRef
                End If
                ' The row is stored before its more-info records are added with
                ' GSO.AddNewSSaleMoreInfo.
                StartTransaction = InsertAndUpdateGsale(GSO)


                ' newPass numbers tickets from 1 in controller.Tickets order. It advances for
                ' every ticket, so a ticket without a CTNUM leaves a gap in the NumOrder values of
                ' the CTNUM records.
                newPass = 1
                IdentificationNumFirst.Value = String.Empty
                For Each ticket In controller.Tickets
                    If Not String.IsNullOrEmpty(ticket.CTNUM) Then
                        respPassBadgeInfo = New GSale.GSSaleMoreInfo
                        With respPassBadgeInfo
                            .Code.Value = "CTNUM"
                            .Info.Value = ticket.CTNUM
                            .NumOrder = newPass
                            .Quantity = 1
                            .Store.Value = True
                        End With
                        StartTransaction = GSO.AddNewSSaleMoreInfo(respPassBadgeInfo, False)
                        If StartTransaction = False Then
                            GGlobal.trace.Print(GBasicCS.TraceLevel.Error_, GGlobal.Error.message.Message)
                            GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.CommunicationError
                            GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 28), True, True)
                            GGlobal.HistoryLog.Log(GGlobal.Error.message.Message & "(" & GGlobal.Error.Info & ")", True, True)
                            GGlobal.HistoryLog.Log("", True, True)
                            RaiseEvent ErrorEvent(GGlobal.Error)
                            Return False
                        End If
                    End If
                    newPass += 1
                    IdentificationNumFirst.Value = ticket.CTNUM
                Next


                ' Miles are recorded only when loyalty is allowed, the item has a B2C client
                ' (aclient) and the pass is not the cancel pass.
                If MilesLoyaltyAllowed AndAlso Not aclient Is Nothing AndAlso Not newTransaction Then
                    For Each TicketBadge In controller.Tickets
                        If String.IsNullOrEmpty(TicketBadge.CTNUM) Then

                        Else
                            quiCoupleBadgeInfoHisto = New GGCLient.GBadgeHisto
                            ' Each ticket with a CTNUM is looked up as a badge serial number.
                            ' Tickets whose badge is not found, or is not a MilesNCash card, are
                            ' skipped without error.
                            StartTransaction = GGlobal.GGClientGGCGlobal_definst.GGC.FindBadgeHistoFromSerialNumber(CompanyCode, New GBString(TicketBadge.CTNUM), True, quiCoupleBadgeInfoHisto)
                            If StartTransaction = True Then
                                If quiCoupleBadgeInfoHisto.CardType = GData.GDeclaration.ECardType.MilesNCash Then
                                    MilesBadgeInfo = Nothing
                                    MilesHistoBadgeInfo = Nothing
                                    ' When the allowed credit is 0 nothing is written. Otherwise
                                    ' the miles (LMAOT) and the badge number (LMCRD) are stored as
                                    ' more info on the row, and a mile history entry is added for
                                    ' the badge's client.
                                    ImpactedMiles = GetAllowedCreditFromGSOperationAndMilesBadgeNum(GSO, quiCoupleBadgeInfoHisto)
                                    If ImpactedMiles = 0 Then

                                    Else

                                        MilesBadgeInfo = New GSSaleMoreInfo
                                        With MilesBadgeInfo
                                            .CompanyCode.Value = GSO.TicketCompanyCode.Value
                                            .Code.Value = "LMAOT"
                                            .Info.Value = ImpactedMiles.ToString
                                            .Quantity = 1
                                            .Store.Value = True
                                        End With
                                        StartTransaction = GSO.AddNewSSaleMoreInfo(MilesBadgeInfo, False)
                                        If StartTransaction = False Then
                                            GGlobal.trace.Print(GBasicCS.TraceLevel.Error_, GGlobal.Error.message.Message)
                                            GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.CommunicationError
                                            GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 28), True, True)
                                            GGlobal.HistoryLog.Log(GGlobal.Error.message.Message & "(" & GGlobal.Error.Info & ")", True, True)
                                            GGlobal.HistoryLog.Log("", True, True)
                                            RaiseEvent ErrorEvent(GGlobal.Error)
                                            Return False
                                        End If

                                        MilesHistoBadgeInfo = New GSSaleMoreInfo
                                        With MilesHistoBadgeInfo
                                            .CompanyCode.Value = GSO.TicketCompanyCode.Value
                                            .Code.Value = "LMCRD"
                                            .Info.Value = quiCoupleBadgeInfoHisto.NumBadge.Value
                                            .Quantity = 1
                                            .Store.Value = True
                                        End With
                                        StartTransaction = GSO.AddNewSSaleMoreInfo(MilesHistoBadgeInfo, False)
                                        If StartTransaction = False Then
                                            GGlobal.trace.Print(GBasicCS.TraceLevel.Error_, GGlobal.Error.message.Message)
                                            GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.CommunicationError
                                            GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 28), True, True)
                                            GGlobal.HistoryLog.Log(GGlobal.Error.message.Message & "(" & GGlobal.Error.Info & ")", True, True)
                                            GGlobal.HistoryLog.Log("", True, True)
                                            RaiseEvent ErrorEvent(GGlobal.Error)
                                            Return False
                                        End If
                                        ' The mile history entry points back to this sale through
                                        ' SaleRef (the row's internal reference) and
                                        ' TransactionCode. It takes the cash desk, desk model and
                                        ' user from the current SCashState.
                                        Dim crmHisto As New GGCLient.GMileHisto

                                        crmHisto.CashDeskCode.Value = GGlobal.GSaleGSLGlobal_definst.GSL.SCashState.CashDeskCode.Value
                                        crmHisto.CashDeskCompanyCode.Value = CompanyCode.Value
                                        crmHisto.CashDeskModelCode.Value = GGlobal.GSaleGSLGlobal_definst.GSL.SCashState.CashDeskModelCode.Value
                                        crmHisto.CashDeskModelCompanyCode.Value = CompanyCode.Value
                                        crmHisto.CashDeskRef.Value = GSO.SCashState_InternalRef.Value
                                        crmHisto.ClientCode.Value = quiCoupleBadgeInfoHisto.Client_Code.Value
                                        crmHisto.CompanyCode.Value = CompanyCode.Value
                                        crmHisto.InsertDate.Value = Now
                                        crmHisto.Label.Value = GSO.Label.Value
                                        crmHisto.OperationDate.Value = GSO.OperationDate.Value
                                        crmHisto.OperationType = GGCLient.GDeclaration.EMileOperationType.TicketSale
                                        crmHisto.Quantity = ImpactedMiles
                                        crmHisto.SaleRef = GSO.InternalRef
                                        crmHisto.TransactionCode = GSO.TransactionCode
                                        crmHisto.UserCode.Value = GGlobal.GSaleGSLGlobal_definst.GSL.SCashState.UserCode.Value
                                        crmHisto.UserCompanyCode.Value = CompanyCode.Value

                                        StartTransaction = crmHisto.Add(False)
                                        If StartTransaction = False Then
                                            GGlobal.trace.Print(GBasicCS.TraceLevel.Error_, GGlobal.Error.message.Message)
                                            GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.CommunicationError
                                            GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 28), True, True)
                                            GGlobal.HistoryLog.Log(GGlobal.Error.message.Message & "(" & GGlobal.Error.Info & ")", True, True)
                                            GGlobal.HistoryLog.Log("", True, True)
                                            RaiseEvent ErrorEvent(GGlobal.Error)
                                            Return False
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
                ' UPID records, one per ticket and numbered from 1, are written only for
                ' controlled tickets whose handler reports a cash desk code.
                If pubTick.IsControlled.Value AndAlso controller.CashDeskCode <> "" Then
                    newPass = 1
                    For Each valCtrl0 In controller.Tickets
                        respPassBadgeInfo = New GSSaleMoreInfo
                        With respPassBadgeInfo
                            .Code.Value = "UPID"
                            .Info.Value = valCtrl0.UPID
                            .NumOrder = newPass
                            .Quantity = 1
                            .Store.Value = True
                        End With
                        StartTransaction = GSO.AddNewSSaleMoreInfo(respPassBadgeInfo, False)
                        If StartTransaction = False Then
                            GGlobal.trace.Print(GBasicCS.TraceLevel.Error_, GGlobal.Error.message.Message)
                            GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.CommunicationError
                            GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 28), True, True)
                            GGlobal.HistoryLog.Log(GGlobal.Error.message.Message & "(" & GGlobal.Error.Info & ")", True, True)
                            GGlobal.HistoryLog.Log("", True, True)
                            RaiseEvent ErrorEvent(GGlobal.Error)

                            Return False
                        End If
                        newPass += 1

                    Next
                End If


                ' The payment transaction code is copied onto each ticket when both it and the
                ' configured more-info code are set. The same pair also governs the payment
                ' more-info on the total row further down.
                If ST.PaymentTransactionCode.Value <> "" And DTAConfig.B2CPaymentMoreInfoCode.Value <> "" Then

                    newPass = 1
                    For Each valCtrl1 In controller.Tickets
                        respPassBadgeInfo = New GSSaleMoreInfo
                        With respPassBadgeInfo
                            .Code.Value = DTAConfig.B2CPaymentMoreInfoCode.Value
                            .CompanyCode.Value = GSO.CompanyCode.Value
                            .Info.Value = ST.PaymentTransactionCode.Value
                            .NumOrder = newPass
                            .Quantity = 1
                            .Store.Value = True
                        End With
                        StartTransaction = GSO.AddNewSSaleMoreInfo(respPassBadgeInfo, False)
                        If StartTransaction = False Then
                            GGlobal.trace.Print(GBasicCS.TraceLevel.Error_, GGlobal.Error.message.Message)
                            GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.CommunicationError
                            GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 28), True, True)
                            GGlobal.HistoryLog.Log(GGlobal.Error.message.Message & "(" & GGlobal.Error.Info & ")", True, True)
                            GGlobal.HistoryLog.Log("", True, True)
                            RaiseEvent ErrorEvent(GGlobal.Error)

                            Return False
                        End If
                        newPass += 1
                    Next
                End If
                ' GMore collects the info codes already supplied by order and ticket-item
                ' attributes, so the CRM step below does not add them again.
                GMore = New Dictionary(Of String, String)
                ' Each order attribute accepted by SaleMoreInfoManager for this published ticket
                ' is written once per ticket, numbered from 1.
                StartTransaction = newOrder.GetAllAttributes(Attributes)
                If StartTransaction = True Then
                    For Each TicketAttribute In Attributes
                        If SaleMoreInfoManager(pubTick, TicketAttribute.AKey.Value) = True Then
                            ' The info code is the part of AKey after the last "-", so "A-B-NAME"
                            ' gives "NAME", and a key with no "-" is used whole. GMore keeps one
                            ' entry per code when one item yields the same code twice, counting
                            ' both order and ticket-item attributes.
                            GMore(TicketAttribute.AKey.Value.Substring(TicketAttribute.AKey.Value.LastIndexOf("-"c) + 1)) = TicketAttribute.AKey.Value
                            newPass = 1
                            For Each valCtrl2 In controller.Tickets
                                respPassBadgeInfo = New GSSaleMoreInfo
                                With respPassBadgeInfo
                                    .Code.Value = TicketAttribute.AKey.Value.Substring(TicketAttribute.AKey.Value.LastIndexOf("-"c) + 1)
                                    ' Picture attributes are not stored as more info and do not
                                    ' advance newPass. When the code matches the configured
                                    ' photo-control code, the image is sent to the control handler
                                    ' once per ticket in this loop.
                                    If TicketAttribute.Type = GDta.GDeclaration.EAttributeType.Picture Then
                                        If GGlobal.GSDControlGSDGlobal_definst.GGSDC.MoreInfoPhotoControl = .Code.Value Then
                                            controller.SendPhotoToControl(TicketAttribute.ImageValue, _tick, GSO.Usage, GSO.StartValidityDate.Value, GSO.Deposit.Value)
                                        End If
                                    Else
                                        .Info.Value = TicketAttribute.StringValue.Value
                                        .NumOrder = newPass
                                        .Quantity = 1
                                        .Store.Value = True

                                        StartTransaction = GSO.AddNewSSaleMoreInfo(respPassBadgeInfo, False)
                                        If StartTransaction = False Then
                                            GGlobal.trace.Print(GBasicCS.TraceLevel.Error_, GGlobal.Error.message.Message)
                                            GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.CommunicationError
                                            GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 28), True, True)
                                            GGlobal.HistoryLog.Log(GGlobal.Error.message.Message & "(" & GGlobal.Error.Info & ")", True, True)
                                            GGlobal.HistoryLog.Log("", True, True)
                                            RaiseEvent ErrorEvent(GGlobal.Error)
                                            Return False
                                        End If
                                        newPass += 1
                                    End If
                                End With
                            Next
                        End If
                    Next
                End If

                ' The ticket item is identified by order reference, order item ID and ticket item
                ' ID. Its attributes go through the same filter and per-ticket writing as the
                ' order attributes.
                gter = New GDta.GTicketItem
                gter.Order_InternalRef.Value = newOrder.Order_InternalRef.Value
                gter.OrderItemID.Value = newOrder.OrderItemID.Value
                gter.TicketItemID.Value = newOrder.TicketItemID.Value
                TicketAttributes = New GGenericCollection(Of GDta.GTicketItemAttribute)
                StartTransaction = gter.GetAllAttributes(TicketAttributes)
                If StartTransaction = True Then
                    For Each TKAttribute In TicketAttributes
                        If SaleMoreInfoManager(pubTick, TKAttribute.AKey.Value) = True Then
                            GMore(TKAttribute.AKey.Value.Substring(TKAttribute.AKey.Value.LastIndexOf("-"c) + 1)) = TKAttribute.AKey.Value
                            newPass = 1
                            For Each valCtrl10 In controller.Tickets
                                respPassBadgeInfo = New GSSaleMoreInfo
                                With respPassBadgeInfo
                                    .Code.Value = TKAttribute.AKey.Value.Substring(TKAttribute.AKey.Value.LastIndexOf("-"c) + 1)
                                    If TKAttribute.Type = GDta.GDeclaration.EAttributeType.Picture Then
                                        If GGlobal.GSDControlGSDGlobal_definst.GGSDC.MoreInfoPhotoControl = .Code.Value Then
                                            controller.SendPhotoToControl(TKAttribute.ImageValue, _tick, GSO.Usage, GSO.StartValidityDate.Value, GSO.Deposit.Value)
                                        End If
                                    Else
                                        .Info.Value = TKAttribute.StringValue.Value
                                        .NumOrder = newPass
                                        .Quantity = 1
                                        .Store.Value = True

                                        StartTransaction = GSO.AddNewSSaleMoreInfo(respPassBadgeInfo, False)
                                        If StartTransaction = False Then
                                            GGlobal.trace.Print(GBasicCS.TraceLevel.Error_, GGlobal.Error.message.Message)
                                            GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.CommunicationError
                                            GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 28), True, True)
                                            GGlobal.HistoryLog.Log(GGlobal.Error.message.Message & "(" & GGlobal.Error.Info & ")", True, True)
                                            GGlobal.HistoryLog.Log("", True, True)
                                            RaiseEvent ErrorEvent(GGlobal.Error)
                                            Return False
                                        End If
                                        newPass += 1
                                    End If

                                End With
                            Next
                        End If
                    Next
                End If

                ' The CRM source is the item's B2C client when there is one, otherwise the client
                ' passed in; with neither, the CRM step is skipped.
                If Not aclient Is Nothing Then
                    gClientForCRM = aclient

                ElseIf Not client Is Nothing Then
                    gClientForCRM = client
                Else
                    gClientForCRM = Nothing
                End If
                If Not gClientForCRM Is Nothing Then
                    Dim shouldCustomerInfo0 As New GBBoolean
                    Dim shouldUpdateMoreInfo As New GBBoolean
                    needInfo2 = New GBBoolean
                    Dim gcrm As New GMoreInfo

                    ' The ticket's linked more-info definitions in its price group are walked with
                    ' FindFirstLinkMoreInfoInPG and FindNextLinkMoreInfoInPG until one returns
                    ' False. The row's validity dates and minimum unit are passed along.
                    StartTransaction = _tick.FindFirstLinkMoreInfoInPG(pgroup, gcrm, shouldCustomerInfo0, shouldUpdateMoreInfo, GSO.StartValidityDate, GSO.EndValidityDate, GSO.TicketMinUnit, newPass, needInfo2)
                    While StartTransaction = True

                        ' A code is taken from the CRM only when no attribute supplied it, the
                        ' definition asks for an update, and a client information field maps to
                        ' it.
                        If Not GMore.ContainsKey(gcrm.Code.Value) Then
                            If shouldUpdateMoreInfo.Value = True Then
                                Dim lInfo As GGCLient.GDeclaration.EInfoClient
                                If GGlobal.GGClientGGCGlobal_definst.GGC.FindInfoClientCorrespondToMI(gcrm.CompanyCode, gcrm.Code, lInfo) = True Then


                                    respPassBadgeInfo = New GSSaleMoreInfo
                                    With respPassBadgeInfo
                                        .Code.Value = gcrm.Code.Value
                                        .CompanyCode.Value = gcrm.CompanyCode.Value
                                        .Info.Value = GetCRMMapping(gClientForCRM, lInfo)
                                        .Quantity = 1
                                        .Store.Value = True
                                    End With
                                    newPass = 1
                                    ' An empty mapped value or "*" is not written. Otherwise the
                                    ' same record is added once per ticket, with NumOrder set to
                                    ' 1, 2 and so on before each add.
                                    If Not String.IsNullOrEmpty(respPassBadgeInfo.Info.Value) AndAlso respPassBadgeInfo.Info.Value <> "*" Then
                                        For Each valCtrl9 In controller.Tickets
                                            respPassBadgeInfo.NumOrder = newPass
                                            StartTransaction = GSO.AddNewSSaleMoreInfo(respPassBadgeInfo, False)
                                            If StartTransaction = False Then
                                                GGlobal.trace.Print(GBasicCS.TraceLevel.Error_, GGlobal.Error.message.Message)
                                                GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.CommunicationError
                                                GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 28), True, True)
                                                GGlobal.HistoryLog.Log(GGlobal.Error.message.Message & "(" & GGlobal.Error.Info & ")", True, True)
                                                GGlobal.HistoryLog.Log("", True, True)
                                                RaiseEvent ErrorEvent(GGlobal.Error)
                                                Return False
                                            End If
                                            newPass += 1
                                        Next
                                    End If
                                End If
                            End If
                        End If
                        StartTransaction = _tick.FindNextLinkMoreInfoInPG(gcrm, shouldCustomerInfo0, shouldUpdateMoreInfo, GSO.StartValidityDate, GSO.EndValidityDate, GSO.TicketMinUnit, newPass, needInfo2)
                    End While
                End If

                ' An item that failed on import keeps its row and gets a GSError carrying the
                ' item's error code and message, dated like the row.
                If newOrder.SuccessfulFlag = False Then
                    error1 = New GSError
                    error1.ErrorCode = newOrder.ErrorCode
                    error1.ErrorDate.Value = GSO.OperationDate.Value
                    error1.ErrorInternalRef = 1
                    error1.Label.Value = newOrder.ErrorMessage.Value
                    error1.PrinterCode = 0
                    error1.Source = GSale.GSError.SErrorSource.IntegrationImportError
                    StartTransaction = GSO.AddNewSError(error1, False)
                    If StartTransaction = False Then
                        GGlobal.trace.Print(GBasicCS.TraceLevel.Error_, GGlobal.Error.message.Message)
                        GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.CommunicationError
                        GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 28), True, True)
                        GGlobal.HistoryLog.Log(GGlobal.Error.message.Message & "(" & GGlobal.Error.Info & ")", True, True)
                        GGlobal.HistoryLog.Log("", True, True)
                        RaiseEvent ErrorEvent(GGlobal.Error)
                        Return False
                    End If
                End If


                ' With a ticket item ID, the ticket item is marked integrated and given the row's
                ' first ticket number. Without one, only the order item's integration status is
                ' updated.
                If Not (newOrder.TicketItemID.Value = "") Then

                    newOrder.TicketNumber = GSO.NumFirstTicket
                    newOrder.TIntegrationStatus = GDta.GDeclaration.EIntegrationStatus.Integrated
                    StartTransaction = newOrder.updateTicketItem(False)
                Else
                    newOrder.IntegrationStatus = GDta.GDeclaration.EIntegrationStatus.Integrated
                    StartTransaction = newOrder.UpdateIntegrationStatus(False)
                End If
                ' A failed status update stops the method after the row and its more info have
                ' been written.
                If StartTransaction = False Then
                    GGlobal.trace.Print(GBasicCS.TraceLevel.Error_, GGlobal.Error.message.Message)
                    GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.CommunicationError

                    RaiseEvent ErrorEvent(GGlobal.Error)
                    Return False
                End If

                StartTransaction = True
            Next
        Loop
        ' Every item handled in the normal pass adds one to TotPrinted, so after a complete run it
        ' equals SICol.Count. This check returns False without raising ErrorEvent.
        If TotPrinted < SICol.Count Then
            Return False
        End If

        ' The caller's counter grows by the number of normal-pass item rows.
        Compte += TotPrinted
        ' A nonzero OrderAmount gets its own row, paid with the configured order payment type.
        ' With TotalAmount >= 0 the row amount is -OrderAmount: 5 gives RatioM -5, and -5 gives
        ' RatioP 5. With a negative total, OrderAmount is kept as is: 5 gives RatioP 5, and -5
        ' gives RatioM -5.
        If OrderAmount <> 0 Then

            GSO = New GSOperation
            GSO.MainCurrencyCode.Value = GGlobal.GDataGDGlobal_definst.GD.MainCurrency.Code.Value
            GSO.SCashState_InternalRef.Value = State
            GSO.OperationDate.Value = DateDeplacement.Value
            GSO.ExternalRef.Value = ST.ConfirmationNumber.Value
            If OrderAmount > 0 Then
                If TotalAmount >= 0 Then
                    GSO.OperationType = GSale.GDeclaration.EOperation.RatioM
                    GSO.Amount.Value = OrderAmount * -1

                Else
                    GSO.OperationType = GSale.GDeclaration.EOperation.RatioP
                    GSO.Amount.Value = OrderAmount

                End If
            Else
                If TotalAmount >= 0 Then
                    GSO.OperationType = GSale.GDeclaration.EOperation.RatioP
                    GSO.Amount.Value = OrderAmount * -1
                Else
                    GSO.OperationType = GSale.GDeclaration.EOperation.RatioM
                    GSO.Amount.Value = OrderAmount
                End If
            End If

            OrderInternalRef += 1

            GSO.InternalRef = OrderInternalRef
            GSO.TransactionCode = CurrentTransactionCode
            GSO.CurrencyAmount.Value = GSO.Amount.Value
            GSO.TicketCompanyCode.Value = ""
            GSO.Label.Value = ""
            GSO.CurrencyCode.Value = GGlobal.GDataGDGlobal_definst.GD.MainCurrency.Code.Value
            GSO.Amountlabel.Value = GGlobal.GDataGDGlobal_definst.GD.MainCurrency.FormatCurr(GSO.Amount.Value)
            If Not client Is Nothing Then
                GSO.ClientCompanyCode.Value = client.CompanyCode.Value
                GSO.ClientCode.Value = client.Code.Value

            End If
            ' The order payment type supplies the row's payment code and both labels.
            StartTransaction = GGlobal.GDataGDGlobal_definst.GD.FindPaymentType(DTAConfig.OrderPaymentTypeCompanyCode, DTAConfig.OrderPaymentTypeCode, gpaymentType)
            GSO.PaymentTypeCode.Value = gpaymentType.Code.Value
            GSO.TicketLabel.Value = gpaymentType.Label.Value
            GSO.Label.Value = gpaymentType.Label.Value
            If Not ContractCustomer.Value = "" Then
                GSO.Voucher.Value = RefVoucher.Value
                GSO.ContractCustomerCode.Value = ContractCustomer.Value
            End If
            StartTransaction = InsertAndUpdateGsale(GSO)

        End If
        ' The total row carries TotalAmount in the main currency, as RatioP when it is zero or
        ' positive and RatioM when it is negative. It has the same client, contract customer and
        ' voucher as the order-amount row.
        GSO = New GSOperation
        GSO.MainCurrencyCode.Value = GGlobal.GDataGDGlobal_definst.GD.MainCurrency.Code.Value
        GSO.SCashState_InternalRef.Value = State
        GSO.OperationDate.Value = DateDeplacement.Value
        GSO.ExternalRef.Value = ST.ConfirmationNumber.Value
        If TotalAmount >= 0 Then
            GSO.OperationType = GSale.GDeclaration.EOperation.RatioP
        Else
            GSO.OperationType = GSale.GDeclaration.EOperation.RatioM
        End If
        OrderInternalRef += 1

        GSO.InternalRef = OrderInternalRef
        GSO.TransactionCode = CurrentTransactionCode
        GSO.Amount.Value = TotalAmount
        GSO.CurrencyAmount.Value = TotalAmount
        GSO.TicketCompanyCode.Value = ""
        GSO.Label.Value = ""
        GSO.CurrencyCode.Value = GGlobal.GDataGDGlobal_definst.GD.MainCurrency.Code.Value


        GSO.Amountlabel.Value = GGlobal.GDataGDGlobal_definst.GD.MainCurrency.FormatCurr(GSO.Amount.Value)
        If Not client Is Nothing Then
            GSO.ClientCompanyCode.Value = client.CompanyCode.Value
            GSO.ClientCode.Value = client.Code.Value
        End If
        If Not ContractCustomer.Value = "" Then
            GSO.ContractCustomerCode.Value = ContractCustomer.Value
            GSO.Voucher.Value = RefVoucher.Value
        End If
        ' On credit, the term payment type from GDConfig is used and the row's ticket company is
        ' the contract customer's company. Otherwise the configured B2C payment type is used.
        If OnCredit = True Then

            GSO.PaymentTypeCode.Value = GGlobal.GDataGDGlobal_definst.GD.GDConfig.TermPayment_Code.Value
            StartTransaction = GGlobal.GDataGDGlobal_definst.GD.FindPaymentType(GGlobal.GDataGDGlobal_definst.GD.GDConfig.TermPayment_CompanyCode, GGlobal.GDataGDGlobal_definst.GD.GDConfig.TermPayment_Code, gpaymentType)
            GSO.TicketLabel.Value = gpaymentType.Label.Value
            GSO.Label.Value = gpaymentType.Label.Value
            GSO.TicketCompanyCode.Value = ContractCustCompany.Value

        Else
            StartTransaction = GGlobal.GDataGDGlobal_definst.GD.FindPaymentType(DTAConfig.B2CPaymentTypeCompanyCode, DTAConfig.B2CPaymentTypeCode, gpaymentType)
            GSO.PaymentTypeCode.Value = gpaymentType.Code.Value
            GSO.TicketLabel.Value = gpaymentType.Label.Value
            GSO.Label.Value = gpaymentType.Label.Value
        End If
        GSO.OperationDate.Value = DateDeplacement.Value
        StartTransaction = InsertAndUpdateGsale(GSO)

        ' The payment transaction code is attached to the total row as a payment more-info record,
        ' with a new internal reference from GB.InternalRef().
        If ST.PaymentTransactionCode.Value <> "" And DTAConfig.B2CPaymentMoreInfoCode.Value <> "" Then
            PMInfo = New GSPaymentMoreInfo
            PMInfo.Code.Value = DTAConfig.B2CPaymentMoreInfoCode.Value
            PMInfo.CompanyCode.Value = GSO.CompanyCode.Value
            PMInfo.Info.Value = ST.PaymentTransactionCode.Value
            PMInfo.InternalRef = GGlobal.GBasicGBGlobal_definst.GB.InternalRef()
            PMInfo.SCashState_InternalRef.Value = GSO.SCashState_InternalRef.Value
            PMInfo.SOperation_InternalRef = GSO.InternalRef
            StartTransaction = GSO.AddNewSPaymentMoreInfo(PMInfo, True)

        End If

        ' StartTransaction here holds the result of the payment more-info insert when one was
        ' made, otherwise the result of the total row's insert.
        If StartTransaction = False Then
            GGlobal.trace.Print(GBasicCS.TraceLevel.Error_, GGlobal.Error.message.Message)
            RaiseEvent ErrorEvent(GGlobal.Error)
            Return False
        End If

        ' A new SClose row with the next reference is written after the payment rows. It gets
        ' transaction code + 1, so a later call that resumes from this row continues with that
        ' code.
        GSO = New GSale.GSOperation
        OrderInternalRef += 1
        GSO.SCashState_InternalRef.Value = State
        GSO.InternalRef = OrderInternalRef
        CurrentTransactionCode += 1
        GSO.TransactionCode = CurrentTransactionCode
        GSO.OperationType = GSale.GDeclaration.EOperation.SClose
        GSO.TicketCompanyCode.Value = ""
        GSO.PaymentTypeCode.Value = ""
        GSO.Label.Value = ""
        GSO.ContractCustomerCode.Value = ""
        GSO.Voucher.Value = ""
        GSO.Amount.Value = 0
        GSO.Amountlabel.Value = ""
        GSO.MakeTransactionLabel(False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StartTransaction = GGlobal.GSaleGSLGlobal_definst.GSL.AddNewUpdateSOperation(GSO, 1, False)

        If StartTransaction = False Then
            GGlobal.trace.Print(GBasicCS.TraceLevel.Error_, GGlobal.Error.message.Message)
            GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.CommunicationError
            RaiseEvent ErrorEvent(GGlobal.Error)
            Return False
        End If
        ' The row found by FirstOrderInternalRef (the opening SClose or the last operation found
        ' at the start) is updated with the client, the net amount and the transaction label.
        GSO = New GSale.GSOperation
        StartTransaction = GGlobal.GSaleGSLGlobal_definst.GSL.FindSOperation(FirstOrderInternalRef, GSO)
        If StartTransaction = True Then
            Dim clientCode As GBString = Nothing
            Dim clientName As GBString = Nothing
            ' Without a client, clientCode and clientName stay Nothing and are passed to
            ' MakeTransactionLabel as such.
            If Not client Is Nothing Then
                GSO.ClientCompanyCode.Value = client.CompanyCode.Value
                GSO.ClientCode.Value = client.Code.Value
                clientCode = New GBString(client.Code.Value)
                clientName = New GBString(client.Name.Value)
            End If
            ' The amount excludes the order amount, so TotalAmount 20 and OrderAmount 5 give 15.
            GSO.Amount.Value = (TotalAmount - OrderAmount)
            GSO.CurrencyAmount.Value = (TotalAmount - OrderAmount)
            GSO.ExternalRef.Value = ST.ConfirmationNumber.Value
            ' When the order has no order items, the identification number is cleared before the
            ' label is built.
            If ST.OrderItems.Count = 0 Then
                IdentificationNumFirst.Value = ""
            End If
            GSO.Amountlabel.Value = GGlobal.GDataGDGlobal_definst.GD.MainCurrency.FormatCurr(GSO.Amount.Value)

            'recherche du contact chez la partner
            cc = New GContractCustomer
            ' Without a contract customer, the label uses an empty GContractCustomer and the
            ' payment transaction code. With one, the customer is looked up and RefVoucher goes
            ' into both the row and the label.
            If ContractCustomer.Value = "" Then
                GSO.MakeTransactionLabel(False, False, cc, ST.PaymentTransactionCode, clientCode, clientName, IdentificationNumFirst, Nothing)
            Else
                GSO.Voucher.Value = RefVoucher.Value
                GSO.ContractCustomerCode.Value = ContractCustomer.Value
                GGlobal.GDataGDGlobal_definst.GD.FindContractCustomer(ContractCustCompany, ContractCustomer, cc)

                GSO.MakeTransactionLabel(False, False, cc, RefVoucher, clientCode, clientName, IdentificationNumFirst, Nothing)
            End If

            GSO.Update(False)
        End If

        ' The result is the outcome of FindSOperation, so False is returned when the first row
        ' cannot be read back, even though all the rows above were written.
        Return StartTransaction
    End Function


End Class
