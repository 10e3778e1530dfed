' Integrates pending orders into the sales system for one company. It queries the Order table for
' orders that have no accounting date yet, then walks them grouped by partner and contract and
' sorted by insert date. While walking, Generate keeps the last partner, contract, seller, contact
' and cash-state labels in locals, so it closes and opens cash-desk shifts only when these change.
' Each order's sales are added through AddSalesOfDTAOrder or rolled back if that fails. The
' constructor must run first, because it sets the company code, the configuration and the shared
' history log that every later step writes to. The Shared date helpers compute validity end dates
' and the insert-time cut-off used when selecting orders.
Imports GBasic
Imports System.Reflection
Imports System.Math
Imports GDta
Imports GData
Imports GSale
Imports GBasicCS
Partial Public Class GSaleGenerator
    ''' <summary>
    ''' Callers follow a run through these events. Generate raises MessageEvent for the count and
    ''' summary texts, ErrorEvent with the shared GGlobal.Error object, StartCashStateEvent when a
    ''' new shift is created and ProgressEvent once per order.
    ''' </summary>
    Public Event MessageEvent As MessageEventEventHandler
    Public Event CashStateEvent As CashStateEventEventHandler
    Public Event ErrorEvent As ErrorEventEventHandler
    Public Event StartCashStateEvent As StartCashStateEventEventHandler
    Public Event ProgressEvent As ProgressEventEventHandler
    Public Event OrderItemErrorEvent As OrderItemErrorEventEventHandler
    ''' <summary>
    ''' Recomputed at the start of every Generate call from the company right "SEPLoyaltyMilesCard",
    ''' so changes to that right take effect on the next run.
    ''' </summary>
    Private MilesLoyaltyAllowed As Boolean

    Private CompanyCode As New GBString
    ''' <summary>
    ''' Created in the constructor and refreshed by GGDta.GetConfig at the start of each Generate.
    ''' Its SaleTimeLimit and B2C payment type settings steer order selection and the
    ''' contract-customer check.
    ''' </summary>
    Private DTAConfig As GDta.GConfig
    ''' <summary>
    ''' When True, the order query has no TOP 1000 cap, so a single Generate call picks up every
    ''' pending order.
    ''' </summary>
    Private TakeAll As Boolean
    Private LinkedTicketsProperties As New GGenericCollection(Of Boolean)
    Private ColMainOrder As GCollectionGOrderItem
    Private scashinternalref As String
    Private CurrentPartnerContract As GPartnerContract
    ''' <summary>
    ''' Replaced for every order in Generate with a partner looked up from the order's partner
    ''' company and code.
    ''' </summary>
    Private CurrentPartner As GPartner
    ''' <summary>
    ''' The value is copied into this instance's own GBString, so later changes to the caller's
    ''' object do not affect this generator. The history log is global, so building a generator
    ''' replaces the log used by everything that writes to GGlobal.HistoryLog.
    ''' </summary>
    Public Sub New(ByVal CompanyCode As GBString, ByVal all As Boolean)
        MyBase.New()
        Me.CompanyCode.Value = CompanyCode.Value
        DTAConfig = New GDta.GConfig(CompanyCode.Value)
        GGlobal.HistoryLog = New GLogFile()
        ' The folder name is the current time to the minute followed by a literal "00" for
        ' seconds, so two generators built in the same minute write to the same log path.
        GGlobal.HistoryLog.Init(GGlobal.GBasicGBGlobal_definst.GB.GPath & "\History\Guidta\" & Now.ToString("yyyyMMddHHmm") & "00" & "\log.txt")
        GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 25), True, True)
        Me.TakeAll = all
    End Sub

    ''' <summary>
    ''' Returns the end of the ticket's validity period. For depot sales it returns the configured
    ''' end date and ignores the ticket. Otherwise the ticket's ValidityDateType chooses how the end
    ''' date is computed. For a mode not listed, res keeps the default Date value.
    ''' </summary>
    Private Shared Function CalcEndValidityDate(ByVal tick As GTicket, ByVal Usage As Short, ByVal StartValidityDate As Date, ByVal depot As Boolean) As Date
        Dim res As Date
        Dim NumberOfRefUnit As Double = 0

        If depot Then
            Return GGlobal.GDataGDGlobal_definst.GD.GDConfig.EndDate.Value
        End If

        Select Case tick.ValidityDateType
            ' Usage is scaled by the ticket unit's size. For example, Usage 2 with a unit worth 7
            ' units of eDay gives 14 days, and CalcDate then rounds the result to the end of that
            ' day.
            Case GData.GDeclaration.EValidityDateMode.RefUnit
                Dim RefUnit As New GUnit
                GGlobal.GDataGDGlobal_definst.GD.FindUnit(tick.Unit_CompanyCode, tick.Unit_Code, RefUnit)
                NumberOfRefUnit = CType(Usage, Double) * RefUnit.NumberOfRefUnit.Value
                res = CalcDate(StartValidityDate, NumberOfRefUnit, RefUnit.RefUnit)
            ' Usage plays no part here. The ticket's own Duration and DurationUnit decide the
            ' length.
            Case GData.GDeclaration.EValidityDateMode.Duration
                NumberOfRefUnit = tick.Duration.Value
                res = CalcDate(StartValidityDate, NumberOfRefUnit, tick.DurationUnit)
            Case GData.GDeclaration.EValidityDateMode.Season
                ' IIf evaluates both branches and returns Object, which is converted back to Date
                ' on assignment. The EndSeason flag chooses between the configured end date and
                ' the ticket's fixed ValidityDate.
                res = IIf(tick.EndSeason.Value, GGlobal.GDataGDGlobal_definst.GD.GDConfig.EndDate.Value, tick.ValidityDate.Value)
        End Select
        Return res
    End Function

    ''' <summary>
    ''' Adds NumberOfUnit units to StartDate and then returns the last second of the resulting day.
    ''' For example, a start at 14:30 plus 3 eDay gives 23:59:59 three days later.
    ''' </summary>
    Private Shared Function CalcDate(ByVal StartDate As Date, ByVal NumberOfUnit As Double, ByVal Unit As GData.GDeclaration.ERefUnit) As Date
        Dim res As Date
        Select Case Unit
            Case GData.GDeclaration.ERefUnit.eDay
                res = StartDate.AddDays(NumberOfUnit)
            ' Half days are added as fractional days. Three half days add 1.5 days, and the time
            ' part is then dropped, so a 14:30 start ends at 23:59:59 on the next day.
            Case GData.GDeclaration.ERefUnit.eHalfDay
                res = StartDate.AddDays(NumberOfUnit / 2)
            ' Units shorter than a day, and undefined units, do not move the date, so the result
            ' is the end of the start day.
            Case GData.GDeclaration.ERefUnit.eHour, GData.GDeclaration.ERefUnit.eMinute, GData.GDeclaration.ERefUnit.eParcours, GData.GDeclaration.ERefUnit.Undefined
                res = StartDate
            Case GData.GDeclaration.ERefUnit.eMonth
                ' CInt rounds a fractional count to the nearest even integer on a tie. For
                ' example, 2.5 months becomes 2 and 1.5 becomes 2.
                res = StartDate.AddMonths(CInt(NumberOfUnit))
            Case GData.GDeclaration.ERefUnit.eWeek
                res = StartDate.AddDays(NumberOfUnit * 7)
            Case GData.GDeclaration.ERefUnit.eYear
                res = StartDate.AddYears(CInt(NumberOfUnit))
        End Select
        ' The time of day is dropped first, so the step below always lands on 23:59:59 of the
        ' computed day.
        res = New Date(res.Year, res.Month, res.Day)
        Return res.AddDays(1).AddSeconds(-1)
    End Function

    ''' <summary>
    ''' Returns the most recent past occurrence of the configured time of day, or the current time
    ''' when no limit is set. With a limit of 18:00, a call at 10:00 gives 18:00 on the previous
    ''' day, and a call at 20:00 gives 18:00 today.
    ''' </summary>
    Public Shared Function GetSaleTimeLimit(ByVal SaleTimeLimit As GBDate) As GBDate
        Dim TimeLimit As New GBDate
        TimeLimit.Value = Now
        With SaleTimeLimit
            If Not .DateTimeIsNull Then
                TimeLimit.Value = New Date(Now.Year, Now.Month, Now.Day, .Value.Hour, .Value.Minute, .Value.Second)
                ' A time equal to or later than now has not passed yet today, so the function
                ' steps back one day to keep the cut-off in the past.
                If TimeLimit.IsSupOrEgalTo(New GBDate(Now)) Then
                    TimeLimit.Value = TimeLimit.Value.AddDays(-1)
                End If
            End If
        End With
        Return TimeLimit
    End Function

    ''' <summary>
    ''' Returns False when the company cannot be found. AndAlso ensures that Allow is only called on
    ''' a company that was loaded.
    ''' </summary>
    Private Function TestCompanyRight(ByVal Right As String) As Boolean
        Dim ocompany As New GCompany
        Return GGlobal.GDataGDGlobal_definst.GD.FindCompany(CompanyCode, ocompany) AndAlso ocompany.Allow(Right)
    End Function

    ''' <summary>
    ''' Integrates every pending order for the company and returns False as soon as a step fails,
    ''' after raising ErrorEvent. If no order is pending, it logs that fact and returns the result
    ''' of the order query. After a full loop it returns the result of closing the last cash desk.
    ''' </summary>
    Public Function Generate(ByVal AccountingDate As GBDate, Optional ByVal PartnerContract As GPartnerContract = Nothing) As Boolean
        Dim StopLoop As Boolean
        Dim renew As Boolean
        Dim cashstatestarted As Boolean
        Dim res As Boolean
        Dim cashdeskname As GBString
        Dim sCashStateName As GBString
        Dim Paimentlabel As GBString
        Dim ContractCustomerCompanyCode As GBString
        Dim LastCashStateName As GBString
        Dim ColOrderItem As GCollectionGOrderItem
        Dim Contract_Code As GBString
        Dim ContractCustomerCode As GBString
        Dim nbr2 As Integer
        Dim nbrmiles As Integer
        ' Filled by one of the two GetInternalRefOfDTASale overloads, which one depending on
        ' whether a partner contract was passed.
        Dim ColIR As New GCollectionGBString ' collection of the Internal ref of the b2c order
        Dim client As GGCLient.GClient
        Dim OIR As GBString
        Dim order As IntegrationOrder
        Dim Contact_CompanyCode As String
        Dim Contact_ContactID As String
        Dim msg As String
        Dim orderitem As GOrderItem
        Dim nbrordertreat As Integer
        Dim Partner_Code As GBString
        Dim Partner_CompanyCode As GBString
        Dim ocodecompany As GCodeAndCompany
        Dim nbr1 As Integer
        Dim nbrsales As Integer
        Dim LastTicketSellerID As GBString
        Dim nbrorder As Integer
        Dim LastPaimentlabel As GBString
        Dim LastOperationLabel As GBString

        Partner_Code = New GBString
        Contract_Code = New GBString
        Partner_CompanyCode = New GBString
        cashdeskname = New GBString
        sCashStateName = New GBString
        LastOperationLabel = New GBString
        LastPaimentlabel = New GBString
        Paimentlabel = New GBString
        LastCashStateName = New GBString
        ContractCustomerCode = Nothing
        ContractCustomerCompanyCode = Nothing
        ocodecompany = Nothing
        client = Nothing
        orderitem = Nothing
        ColOrderItem = Nothing
        LastTicketSellerID = New GBString
        nbrordertreat = 0
        msg = ""
        Contact_ContactID = ""
        Contact_CompanyCode = ""

        ' The configuration is reloaded on every run, so configuration edits made between runs are
        ' picked up.
        renew = GGDta.GetConfig(CompanyCode, DTAConfig)
        If Not renew Then
            GGlobal.Error.Class = Me.GetType().Name
            GGlobal.Error.Method = MethodInfo.GetCurrentMethod.Name
            GGlobal.Error.Info = CompanyCode.Value
            GGlobal.Error.message.Message = GGlobal.MMessage.FindMessage(1, 14)
            GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.eError
            GGlobal.trace.Print(GBasicCS.TraceLevel.eError, GGlobal.Error.message.Message)
            GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 14), True, True)
            GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 26), True, True)
            RaiseEvent ErrorEvent(GGlobal.Error)
            Return False
        End If


        'Find the internal reference of the ticket dta to sale
        If Not PartnerContract Is Nothing Then
            renew = GetInternalRefOfDTASale(ColIR, PartnerContract)
            GGlobal.trace.Print(GBasicCS.TraceLevel.eTechnical, "============================================================")
            GGlobal.trace.Print(GBasicCS.TraceLevel.eTechnical, "Integration of partner : " & PartnerContract.Partner_Code.Value & ", contract : " & PartnerContract.Contract_Code.Value)
        Else
            renew = GetInternalRefOfDTASale(ColIR, CompanyCode)
        End If
        If Not renew Then Return False

        MilesLoyaltyAllowed = TestCompanyRight("SEPLoyaltyMilesCard")

        Partner_Code.Value = ""
        Contract_Code.Value = ""
        Partner_CompanyCode.Value = ""
        LastPaimentlabel.Value = ""
        Paimentlabel.Value = ""
        LastCashStateName.Value = ""
        cashstatestarted = False
        nbrorder = 0
        nbrsales = 0
        nbrmiles = 0
        LastTicketSellerID.Value = ""

        ' The count is logged and reported before any order is touched, so the caller knows the
        ' total ahead of the progress events.
        If ColIR.Count > 0 Then
            msg = GGlobal.MMessage.FindMessage(1, 9) & " " & ColIR.Count
            RaiseEvent MessageEvent(msg)
            GGlobal.trace.Print(GBasicCS.TraceLevel.eTechnical, msg)
            GGlobal.HistoryLog.Log(msg, True, True)
            For Each OIR In ColIR
                ' Raised before the counter is increased, so the reports go from 0 to Count-1 of
                ' Count.
                RaiseEvent ProgressEvent(ColIR.Count, nbrordertreat)
                nbrordertreat += 1

                order = New IntegrationOrder
                renew = order.Find(OIR)
                If Not renew Then
                    GGlobal.Error.message.Message = GGlobal.MMessage.FindMessage(1, 1)
                    GGlobal.Error.Class = Me.GetType().Name
                    GGlobal.Error.Method = MethodInfo.GetCurrentMethod.Name
                    GGlobal.Error.Info = CompanyCode.Value & " " & order.ConfirmationNumber.Value
                    GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.eError
                    GGlobal.trace.Print(GBasicCS.TraceLevel.eError, GGlobal.Error.message.Message)
                    GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 1), True, True)
                    GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 26), True, True)
                    RaiseEvent ErrorEvent(GGlobal.Error)
                    Return False
                End If

                ' This only writes a history line whenever the contract differs from the previous
                ' order's. It comes before the grouping check below, which updates Contract_Code.
                If order.Contract_Code.Value <> Contract_Code.Value Then
                    GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 29) & " " & order.Contract_Code.Value, True, True)
                End If
                ' Orders arrive sorted by partner company, partner, contract and insert date, so
                ' consecutive orders usually share these keys. The cash codes and the contract
                ' customer are recomputed only when a key, the ticket seller or the contact
                ' changes, and are otherwise reused from the previous order.
                If order.Partner_Code.Value <> Partner_Code.Value Or order.Contract_Code.Value <> Contract_Code.Value Or order.Partner_CompanyCode.Value <> Partner_CompanyCode.Value Or LastTicketSellerID.Value <> order.TicketSellerID.Value Or order.Contact_CompanyCode.Value <> Contact_CompanyCode Or order.Contact_ContactID.Value <> Contact_ContactID Then
                    Contact_CompanyCode = order.Contact_CompanyCode.Value
                    Contact_ContactID = order.Contact_ContactID.Value
                    Partner_Code.Value = order.Partner_Code.Value
                    Contract_Code.Value = order.Contract_Code.Value
                    Partner_CompanyCode.Value = order.Partner_CompanyCode.Value
                    LastTicketSellerID.Value = order.TicketSellerID.Value

                    ' GetCashStateCodes fills the cash desk name, cash state name and operation
                    ' label objects that the shift check below compares with the previous values.
                    renew = GetCashStateCodes(order, cashdeskname, sCashStateName, LastOperationLabel)


                    ContractCustomerCode = New GBString
                    ContractCustomerCompanyCode = New GBString
                    StopLoop = False
                    GetContractCustomer(order, ContractCustomerCode, ContractCustomerCompanyCode, StopLoop)
                    ' The run aborts only when all three hold: no contract customer was found,
                    ' GetContractCustomer did not set StopLoop, and the configured B2C payment
                    ' type cannot be resolved.
                    If ContractCustomerCode.Value = "" AndAlso Not StopLoop AndAlso GDataProxy.GetPaymentType(New GCodeAndCompany(DTAConfig.B2CPaymentTypeCode.Value, DTAConfig.B2CPaymentTypeCompanyCode.Value)) Is Nothing Then
                        GGlobal.Error.message.Message = GGlobal.MMessage.FindMessage(1, 13) & " " & order.Contract_Code.Value
                        GGlobal.Error.Class = Me.GetType().Name
                        GGlobal.Error.Method = MethodInfo.GetCurrentMethod.Name
                        GGlobal.Error.Info = CompanyCode.Value & " " & order.Contract_Code.Value
                        GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.eError
                        GGlobal.trace.Print(GBasicCS.TraceLevel.eError, GGlobal.Error.message.Message)
                        GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 13), True, True)
                        GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 26), True, True)
                        RaiseEvent ErrorEvent(GGlobal.Error)
                        Return False
                    End If

                    ' A new shift is needed only when the operation label, cash desk name or cash
                    ' state name differs from the one in use. Orders that share all three stay in
                    ' the same shift.
                    If LastPaimentlabel.Value <> LastOperationLabel.Value Or Paimentlabel.Value <> cashdeskname.Value Or LastCashStateName.Value <> sCashStateName.Value Then
                        LastPaimentlabel.Value = LastOperationLabel.Value
                        Paimentlabel.Value = cashdeskname.Value
                        LastCashStateName.Value = sCashStateName.Value

                        ' The desk opened for the previous group is closed before another is
                        ' opened. On the first group no desk is open yet, so the call is skipped.
                        If cashstatestarted Then renew = GGlobal.GSaleGSLGlobal_definst.GSL.StopCashDesk(AccountingDate)
                        If Not renew Then
                            GGlobal.HistoryLog.Log(GGlobal.Error.message.Message, True, True)
                            GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 26), True, True)
                            GGlobal.trace.Print(GBasicCS.TraceLevel.eError, GGlobal.Error.message.Message)
                            RaiseEvent ErrorEvent(GGlobal.Error)
                            Return False
                        End If

                        cashstatestarted = True
                        ' If no current cash state matches these labels, one is created and
                        ' announced through StartCashStateEvent and the history log.
                        renew = GGlobal.GSaleGSLGlobal_definst.GSL.GetCurrentSCashState(CompanyCode, LastOperationLabel, sCashStateName, cashdeskname)
                        If Not renew Then
                            msg = CompanyCode.Value & "-" & LastOperationLabel.Value & "-" & sCashStateName.Value & "-" & cashdeskname.Value
                            RaiseEvent StartCashStateEvent(msg)
                            GGlobal.trace.Print(GBasicCS.TraceLevel.eTechnical, "Shift init : " & msg)
                            GGlobal.HistoryLog.Log("", True, True)
                            GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 27), True, True)
                            GGlobal.HistoryLog.Log(msg, True, True)
                            renew = GGlobal.GSaleGSLGlobal_definst.GSL.CreateCurrentSCashState(CompanyCode, LastOperationLabel, sCashStateName, cashdeskname)
                            If Not renew Then
                                GGlobal.HistoryLog.Log(GGlobal.Error.message.Message, True, True)
                                GGlobal.trace.Print(GBasicCS.TraceLevel.eError, GGlobal.Error.message.Message)
                                RaiseEvent ErrorEvent(GGlobal.Error)
                                Return False
                            End If

                            Dim Sponsoringcashoperation As New GSOperation
                            ' The new shift's first operation is a zero-amount sponsoring entry
                            ' linked to the cash state just created. It has internal ref 1,
                            ' transaction code 1 and blank texts.
                            Sponsoringcashoperation.SCashState_InternalRef.Value = GGlobal.GSaleGSLGlobal_definst.GSL.SCashState.InternalRef.Value
                            Sponsoringcashoperation.InternalRef = 1
                            Sponsoringcashoperation.TransactionCode = 1
                            Sponsoringcashoperation.OperationType = GSale.GDeclaration.EOperation.eSponsoring
                            Sponsoringcashoperation.TicketCompanyCode.Value = ""
                            Sponsoringcashoperation.PaymentTypeCode.Value = ""
                            Sponsoringcashoperation.Label.Value = ""
                            Sponsoringcashoperation.ContractCustomerCode.Value = ""
                            Sponsoringcashoperation.Voucher.Value = ""
                            Sponsoringcashoperation.Amount.Value = 0
                            Sponsoringcashoperation.Amountlabel.Value = ""
                            Sponsoringcashoperation.ClientCompanyCode.Value = ""
                            Sponsoringcashoperation.ClientCode.Value = ""
                            Sponsoringcashoperation.MakeTransactionLabel(False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                            renew = GGlobal.GSaleGSLGlobal_definst.GSL.AddNewUpdateSOperation(Sponsoringcashoperation, 1, False)
                        End If

                    End If
                End If

                ' Only B2C contacts are turned into a client for the sale. Other contact types
                ' leave client as Nothing. An order whose contact cannot be loaded stops the whole
                ' run.
                Dim cont As GContact = GContact.GetContact(order.Contact_CompanyCode, order.Contact_ContactID)
                If Not cont Is Nothing Then
                    If TypeOf cont Is GB2CContact Then
                        renew = GPersonToClient.person2Client(CType(cont, GB2CContact), client, order.OrderDate)
                        If Not renew Then
                            GGlobal.Error.message.Message = GGlobal.MMessage.FindMessage(1, 16)
                            GGlobal.Error.Class = Me.GetType().Name
                            GGlobal.Error.Method = MethodInfo.GetCurrentMethod.Name
                            GGlobal.Error.Info = CType(cont, GB2CContact).ClientCode.Value & " | " & cont.ContactID.Value
                            GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.eError
                            GGlobal.trace.Print(GBasicCS.TraceLevel.eError, GGlobal.Error.message.Message)
                            GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 16), True, True)
                            GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 26), True, True)
                            RaiseEvent ErrorEvent(GGlobal.Error)
                            Return False
                        End If
                    Else
                        client = Nothing
                    End If
                Else
                    GGlobal.Error.message.Message = GGlobal.MMessage.FindMessage(1, 15)
                    GGlobal.Error.Class = Me.GetType().Name
                    GGlobal.Error.Method = MethodInfo.GetCurrentMethod.Name
                    GGlobal.Error.Info = order.ConfirmationNumber.Value
                    GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.eError
                    GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 15), True, True)
                    GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 26), True, True)
                    GGlobal.trace.Print(GBasicCS.TraceLevel.eError, GGlobal.Error.message.Message)
                    RaiseEvent ErrorEvent(GGlobal.Error)
                    Return False
                End If

                CurrentPartner = New GPartner
                renew = CurrentPartner.Find(order.Partner_CompanyCode, order.Partner_Code)

                renew = order.GetAllOrderItems(ColOrderItem)
                If renew Then
                    orderitem = ColOrderItem(1)
                End If

                ' AddSalesOfDTAOrder receives these counters and may advance them. The snapshot
                ' lets a failed order's partial counts be undone together with RollBackSales, so
                ' the totals reported at the end only cover integrated orders.
                nbr1 = nbrsales
                nbr2 = nbrmiles
                Dim cashdeskname1 As New GBString
                ' The order's reference text is its confirmation number, replaced by the voucher
                ' number when one is present.
                cashdeskname1.Value = order.ConfirmationNumber.Value
                If order.VoucherNumber.Value <> "" Then
                    cashdeskname1.Value = order.VoucherNumber.Value
                End If
                renew = AddSalesOfDTAOrder(order, ContractCustomerCode, ContractCustomerCompanyCode, StopLoop, client, nbrsales, nbrmiles, cashdeskname1, cashdeskname, sCashStateName, LastOperationLabel)

                If renew Then
                    ' Stamping the accounting date moves the order out of the AccountingDate
                    ' filter used by GetInternalRefOfDTASale, so later runs do not pick it up
                    ' again.
                    order.AccountingDate.Value = AccountingDate.Value
                    renew = order.Update(True)
                    nbrorder += 1
                Else
                    nbrsales = nbr1
                    nbrmiles = nbr2
                    ' A failed order is rolled back and the loop moves on to the next order. Only
                    ' a failed rollback stops the run.
                    res = RollBackSales(order)
                    If Not res Then
                        GGlobal.Error.Class = Me.GetType().Name
                        GGlobal.Error.Method = MethodInfo.GetCurrentMethod.Name
                        GGlobal.Error.Info = CompanyCode.Value & " " & sCashStateName.Value & " " & cashdeskname.Value & " " & LastOperationLabel.Value & " " & order.ConfirmationNumber.Value
                        GGlobal.Error.message.Message = GGlobal.MMessage.FindMessage(1, 2)

                        GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.eError
                        GGlobal.trace.Print(GBasicCS.TraceLevel.eError, GGlobal.Error.message.Message)
                        GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 2), True, True)
                        GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 26), True, True)
                        RaiseEvent ErrorEvent(GGlobal.Error)
                        Return False
                    End If


                End If
            Next

            ' If no shift was started, nothing has to be closed, so the run counts as successful.
            renew = True
            If cashstatestarted Then renew = GGlobal.GSaleGSLGlobal_definst.GSL.StopCashDesk(AccountingDate)

            ' The cash state is disconnected after the last desk is closed, before the totals are
            ' reported.
            GGlobal.GSaleGSLGlobal_definst.GSL.DisconnectSCashState()

            msg = GGlobal.MMessage.FindMessage(1, 10) & " " & nbrorder
            GGlobal.HistoryLog.Log(msg, True, True)
            RaiseEvent MessageEvent(msg)
            GGlobal.trace.Print(GBasicCS.TraceLevel.eTechnical, msg)

            msg = GGlobal.MMessage.FindMessage(1, 11) & " " & nbrsales
            GGlobal.HistoryLog.Log(msg, True, True)
            RaiseEvent MessageEvent(msg)
            GGlobal.trace.Print(GBasicCS.TraceLevel.eTechnical, msg)

            msg = GGlobal.MMessage.FindMessage(1, 19) & " " & nbrmiles
            GGlobal.HistoryLog.Log(msg, True, True)
            RaiseEvent MessageEvent(msg)
            GGlobal.trace.Print(GBasicCS.TraceLevel.eTechnical, msg)

            ' Runs once after all orders have been walked, whatever their individual outcomes
            ' were.
            GGlobal.GGClientGGCGlobal_definst.GGC.CompactOrderOfDTA(CompanyCode)
        Else
            msg = GGlobal.MMessage.FindMessage(1, 8)
            GGlobal.HistoryLog.Log(msg, True, True)
            RaiseEvent MessageEvent(msg)
            GGlobal.trace.Print(GBasicCS.TraceLevel.eTechnical, msg)
        End If

        Return renew
    End Function
    ''' <summary>
    ''' Appends to IRCol the internal refs of the company's pending orders, grouped by partner and
    ''' contract and sorted by insert date within a group. Returns False and raises ErrorEvent if
    ''' the query fails, leaving IRCol unchanged. IRCol is never cleared, so existing entries are
    ''' kept.
    ''' </summary>
    Private Function GetInternalRefOfDTASale(ByRef IRCol As GCollectionGBString, ByVal Company As GBString) As Boolean
        'Find the internal reference of the DTA to sale
        Dim Rs As GMDBResultSet = Nothing ' the result set
        Dim InternalRefField As GBString ' internal ref field
        Dim TimeLimit As New GBDate
        Dim done As Boolean
        ' The AccountingDate filter is built from this null date. It matches orders that Generate
        ' has not yet stamped with an accounting date.
        TimeLimit.SetDateNull()
        Dim query As String
        If TakeAll Then
            query = "SELECT InternalRef FROM [Order] O"
        Else
            ' Without TakeAll, at most 1000 orders are taken per run. Any remainder stays pending
            ' for the next call.
            query = "SELECT TOP 1000 InternalRef FROM [Order] O"
        End If
        query &= " WHERE AccountingDate=" & TimeLimit.DateVBtoSQL(GGDta.BaseType)
        query &= " AND Contract_CompanyCode" & Company.VBtoSQLEgal
        ' Only orders inserted before the latest past occurrence of the configured time are taken.
        ' With 18:00 configured and a run at 10:00, that means orders inserted before 18:00 on the
        ' previous day.
        If Not DTAConfig.SaleTimeLimit.DateTimeIsNull Then query &= " AND InsertDate <" & GetSaleTimeLimit(DTAConfig.SaleTimeLimit).DateTimeVBtoSQL(GGDta.BaseType)
        ' exclude those which are waiting in the queue
        query &= " AND NOT EXISTS (SELECT Order_InternalRef FROM  OrderAttribute WHERE OrderAttribute.AKey = 'WAITING_QUEUE'"

        ' The correlated subquery uses the outer alias O, so each order is skipped only when it
        ' has its own WAITING_QUEUE attribute.
        query &= " AND O.InternalRef = OrderAttribute.Order_InternalRef)"
        ' This sort order is what lets Generate detect partner and contract changes by comparing
        ' each order with the one before it.
        query &= " ORDER BY Partner_CompanyCode,Partner_Code,Contract_Code,InsertDate"
        done = GGDta.ExecuteQueryWithResultNoNbr(query, Rs)
        If done Then
            Do While Not Rs.EOF
                InternalRefField = New GBString
                InternalRefField.SQLToVB(Rs.rdoColumns("InternalRef").Value)
                ' A fresh GBString is created for each row, so each entry in IRCol holds its own
                ' value instead of sharing one object.
                IRCol.Add(InternalRefField, Nothing, Nothing, Nothing)
                Rs.MoveNext()
            Loop
            Rs.Close()
        Else
            GGlobal.Error.Class = Me.GetType().Name
            GGlobal.Error.Method = MethodInfo.GetCurrentMethod.Name
            GGlobal.Error.Info = Company.Value
            GGlobal.Error.message.Message = GGlobal.MMessage.FindMessage(1, 3)

            GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.eError
            GGlobal.trace.Print(GBasicCS.TraceLevel.eError, GGlobal.Error.message.Message)
            RaiseEvent ErrorEvent(GGlobal.Error)
        End If
        Return done
    End Function


End Class
