' Looks up the data that sale generation needs: the internal references of orders still waiting
' for an accounting date under a partner contract, and the cash desk, user and contract customer
' codes of an integration order. Results go back through ByRef parameters. Failed lookups fill the
' shared GGlobal.Error, print a trace, raise ErrorEvent and return False. GetContractCustomer
' instead falls back to empty codes and may call CheckB2B, which writes resolved codes back onto
' the B2B contact.
Imports GKDLibCS
Imports GData
Imports GBasicCS

Partial Public Class GSaleGenerator

    ''' <summary>
    ''' Appends to IRCol, without clearing it, the InternalRef of each order that matches the
    ''' contract and partner keys, has a null accounting date and has no WAITING_QUEUE attribute,
    ''' oldest InsertDate first. Returns the query's success, so an empty result still gives True
    ''' with IRCol unchanged.
    ''' </summary>
    Private Function GetInternalRefOfDTASale(ByRef IRCol As GBasic.GCollectionGBString, ByVal PartnerContract As GDta.GPartnerContract) As Boolean
        Dim V As GBasic.GMDBResultSet = Nothing
        Dim ST As GBasic.GBString
        Dim InitialDate As GBasic.GBDate
        Dim S As String
        Dim B As Boolean
        InitialDate = New GBasic.GBDate
        InitialDate.SetDateNull()
        ' Unless TakeAll is set, only the first 1000 rows in InsertDate order are read.
        If Me.TakeAll Then
            S = "SELECT InternalRef FROM [Order] O"
        Else
            S = "SELECT TOP 1000 InternalRef FROM [Order] O"
        End If
        ' The null date is rendered in the SQL form for the database base type, so it matches how
        ' an unset accounting date is stored.
        S = S & " WHERE AccountingDate=" & InitialDate.DateVBtoSQL(GDta.GGDta.BaseType)
        ' No operator is written here, so VBtoSQLEgal is relied on to supply both the comparison
        ' and the literal.
        S = S & " AND Contract_CompanyCode" & PartnerContract.Contract_CompanyCode.VBtoSQLEgal()
        S = S & " AND Contract_Code" & PartnerContract.Contract_Code.VBtoSQLEgal()
        S = S & " AND Partner_CompanyCode" & PartnerContract.Partner_CompanyCode.VBtoSQLEgal()
        S = S & " AND Partner_Code" & PartnerContract.Partner_Code.VBtoSQLEgal()
        ' The insert-time cutoff is applied only when a sale time limit is configured;
        ' GetSaleTimeLimit derives the actual bound from it.
        If Not Me.DTAConfig.SaleTimeLimit.DateTimeIsNull() Then
            S = S & " AND InsertDate <" & Me.GetSaleTimeLimit(Me.DTAConfig.SaleTimeLimit).DateTimeVBtoSQL(GDta.GGDta.BaseType)
        End If
        ' This correlated subquery uses the outer alias O, so it drops any order that carries a
        ' WAITING_QUEUE attribute row.
        S = S & " AND NOT EXISTS (SELECT Order_InternalRef FROM  OrderAttribute WHERE OrderAttribute.AKey = 'WAITING_QUEUE'"
        S = S & " AND O.InternalRef = OrderAttribute.Order_InternalRef)"
        S = S & " ORDER BY InsertDate"

        B = GDta.GGDta.ExecuteQueryWithResultNoNbr(S, V)

        If B Then
            ' V is walked and closed only on the success path; each InternalRef is converted from
            ' its SQL value into a new GBString.
            Do While Not V.EOF
                ST = New GBasic.GBString
                ST.SQLToVB(V.rdoColumns("InternalRef").Value)
                IRCol.Add(ST)
                V.MoveNext()
            Loop
            V.Close()
        Else
            ' The error carries partner and contract codes as info so the failing contract can be
            ' identified.
            GGlobal.Error.Class = Me.GetType().Name
            GGlobal.Error.Method = System.Reflection.MethodBase.GetCurrentMethod().Name
            GGlobal.Error.Info = PartnerContract.Partner_Code.Value & " " & PartnerContract.Contract_Code.Value
            GGlobal.Error.message.Message = GGlobal.MMessage.FindMessage(1, 3)
            GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.ERROR_LEVEL_ERROR
            GGlobal.Trace.Print(GBasicCS.TraceLevel.L1System, GGlobal.Error.message.Message)
            RaiseEvent ErrorEvent(GGlobal.Error)
        End If
        Return B
    End Function

    ''' <summary>
    ''' Fills CashDeskCode and UserCode from the partner and CashDeskModelCode from the contract. It
    ''' stops at the first failed lookup, so a missing contract still leaves the partner outputs
    ''' already overwritten.
    ''' </summary>
    Private Function GetCashStateCodes(ByVal ST As IntegrationOrder, ByRef CashDeskCode As GBasic.GBString, ByRef CashDeskModelCode As GBasic.GBString, ByRef UserCode As GBasic.GBString) As Boolean
        Dim B As Boolean
        Dim Partner As GDta.GPartner = New GDta.GPartner
        Dim Contract As GDta.GContract = New GDta.GContract
        B = Partner.Find(ST.Partner_CompanyCode, ST.Partner_Code)
        If B Then
            CashDeskCode.Value = Partner.CashDeskCode.Value
            UserCode.Value = Partner.UserCode.Value
        Else
            GGlobal.Error.Class = Me.GetType().Name
            GGlobal.Error.Method = System.Reflection.MethodBase.GetCurrentMethod().Name
            GGlobal.Error.Info = ST.Partner_CompanyCode.Value & " " & ST.Partner_Code.Value
            GGlobal.Error.message.Message = GGlobal.MMessage.FindMessage(1, 4)
            GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.ERROR_LEVEL_ERROR
            GGlobal.Trace.Print(GBasicCS.TraceLevel.L1System, GGlobal.Error.message.Message)
            RaiseEvent ErrorEvent(GGlobal.Error)
            Return False
        End If

        ' Reached only when the partner was found, so B here reflects just the contract lookup.
        B = Contract.Find(ST.Contract_CompanyCode, ST.Contract_Code)
        If B Then
            CashDeskModelCode.Value = Contract.CashDeskModelCode.Value
        Else
            GGlobal.Error.Class = Me.GetType().Name
            GGlobal.Error.Method = System.Reflection.MethodBase.GetCurrentMethod().Name
            GGlobal.Error.Info = ST.Contract_CompanyCode.Value & " " & ST.Contract_Code.Value
            GGlobal.Error.message.Message = GGlobal.MMessage.FindMessage(1, 5)
            GGlobal.Error.Level = GBasic.GDeclaration.EErrorLevel.ERROR_LEVEL_ERROR
            GGlobal.Trace.Print(GBasicCS.TraceLevel.L1System, GGlobal.Error.message.Message)
            RaiseEvent ErrorEvent(GGlobal.Error)
            Return False
        End If
        Return B

    End Function

    ''' <summary>
    ''' For a B2B contact, CheckB2B is tried first. If that fails, codes already stored on the
    ''' contact are used. If none are stored, the outputs are cleared and a message is raised and
    ''' logged. A missing or non-B2B contact resolves through the partner B2B record keyed by
    ''' TicketSellerID, or gets empty codes when none is found.
    ''' </summary>
    Private Sub GetContractCustomer(ByVal ST As IntegrationOrder, ByRef ContractCustomerCode As GBasic.GBString, ByRef B2BCompany As GBasic.GBString, ByRef OnCredit As Boolean)
        Dim B2BContact As GDta.GB2BContact
        Dim B2BPartner As GDta.GPartnerB2B
        Dim B As Boolean
        Dim Contact As GDta.GContact

        Contact = GDta.GContact.GetContact(ST.Contact_CompanyCode, ST.Contact_ContactID)
        B2BPartner = New GDta.GPartnerB2B()
        If Not Contact Is Nothing AndAlso TypeOf Contact Is GDta.GB2BContact Then
            B2BContact = CType(Contact, GDta.GB2BContact)
            If CheckB2B(ST, B2BContact, OnCredit) Then
                ' CheckB2B has just written these fields onto the contact and has already set
                ' OnCredit.
                ContractCustomerCode.Value = B2BContact.ContractCustomer_Code.Value
                B2BCompany.Value = B2BContact.ContractCustomer_CompanyCode.Value
            Else
                If B2BContact.ContractCustomer_Code.Value <> "" Then
                    ContractCustomerCode.Value = B2BContact.ContractCustomer_Code.Value
                    B2BCompany.Value = B2BContact.ContractCustomer_CompanyCode.Value
                    OnCredit = B2BContact.PayOnCredit.Value
                Else
                    ContractCustomerCode.Value = ""
                    B2BCompany.Value = ""
                    OnCredit = False
                    RaiseEvent MessageEvent(GGlobal.MMessage.FindMessage(1, 24) & CType(B2BContact, GDta.GContact).ContactID.Value)
                    GGlobal.HistoryLog.Log(GGlobal.MMessage.FindMessage(1, 24) & " confirmationNumber: " & ST.ConfirmationNumber.Value, True, True)
                End If
            End If
        Else
            B = B2BPartner.Find(ST.Partner_CompanyCode, ST.Partner_Code, ST.TicketSellerID)
            If B Then
                ContractCustomerCode.Value = B2BPartner.ContractCustomer_Code.Value
                B2BCompany.Value = B2BPartner.ContracCustomer_CompanyCode.Value
                OnCredit = B2BPartner.PayOnCredit.Value
            Else
                ContractCustomerCode.Value = ""
                B2BCompany.Value = ""
                OnCredit = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the contact's G7B2BCODE attribute as the B2B partner key. It then looks up that
    ''' partner's contract customer in the contact's company and copies its codes and pay-on-credit
    ''' flag onto the contact, which is then updated. OnCredit is assigned before the contract
    ''' customer lookup, so it can change even when False is returned.
    ''' </summary>
    Private Function CheckB2B(ByVal ST As IntegrationOrder, ByVal B2BContact As GDta.GB2BContact, ByRef OnCredit As Boolean) As Boolean
        Dim ContactAttribute As GDta.GContactAttribute
        Dim B2BPartner As GDta.GPartnerB2B
        Dim ContractCustomer As GData.GContractCustomer
        Dim B As Boolean

        ContactAttribute = New GDta.GContactAttribute

        B = ContactAttribute.Find(CType(B2BContact, GDta.GContact), New GBasic.GBString("G7B2BCODE"))

        If Not B Then
            Return False
        End If

        B2BPartner = New GDta.GPartnerB2B()
        ' The attribute's string value stands in for the ticket seller key used in
        ' GetContractCustomer's fallback lookup.
        B = B2BPartner.Find(ST.Partner_CompanyCode, ST.Partner_Code, ContactAttribute.StringValue)

        If Not B Then
            Return False
        End If

        OnCredit = B2BPartner.PayOnCredit.Value

        ContractCustomer = New GData.GContractCustomer
        ' The contact's company, not the partner's, is used to find the contract customer.
        B = GGlobal.GDataGDGlobal_definst.GD.FindContractCustomer(CType(B2BContact, GDta.GContact).CompanyCode, B2BPartner.ContractCustomer_Code, ContractCustomer)
        If Not B Then
            Return False
        End If

        B2BContact.ContractCustomer_Code.Value = ContractCustomer.Code.Value
        B2BContact.ContractCustomer_CompanyCode.Value = ContractCustomer.CompanyCode.Value

        CType(B2BContact, GDta.GContact).UpdateNeeded.Value = False
        B2BContact.PayOnCredit.Value = OnCredit

        B = B2BContact.Update(False)

        Return True

    End Function


End Class
