Imports GBasic

Namespace GSale

    ''' <summary>An operation of a shift: one row of table SOperation (a sale, a payment, a transaction's opening).</summary>
    Public Class GSOperation

        ''' <summary>
        ''' Holds one shift operation as public fields and moves it between table SOperation and
        ''' these fields, then writes rows that hang off it. Read fills the fields from a DataRow,
        ''' and Values turns them back into an object array in the order of Columns, taking cash
        ''' desk, model and user codes from a GSCashState instead of the operation. Update passes
        ''' the whole object to GSLGlobal.GSL.SaveSOperation, while the AddNew methods insert into
        ''' SSaleMoreInfo, SPaymentMoreInfo and SError through ShiftExecute. MakeTransactionLabel
        ''' only sets Label, so it has to run before Update or Values for the new label to be
        ''' written.
        ''' </summary>
        Public CompanyCode As New GBString
        ''' <summary>
        ''' Key of the operation within its shift; SSaleMoreInfo and SError rows store it as
        ''' SOperation_InternalRef, so changing it after those rows exist detaches them.
        ''' </summary>
        Public InternalRef As Double
        Public TransactionCode As Integer
        Public OperationType As GDeclaration.EOperation
        Public ContractCustomerCode As New GBString
        Public ClientCompanyCode As New GBString
        Public ClientCode As New GBString
        Public OrderCompanyCode As New GBString
        Public OrderCode As New GBString
        Public PriceGroupCode As New GBString
        Public TicketCompanyCode As New GBString
        Public TicketCode As New GBString
        Public TicketLabel As New GBString
        Public TicketMinUnit As Integer
        Public TicketPrice As New GBDouble
        Public Quantity As Integer
        Public Amount As New GBDouble
        Public Difference As New GBDouble
        Public Usage As Integer
        Public LinkQuantity As Integer
        Public MainInternalRef As Double
        Public PaymentTypeCode As New GBString
        Public CurrencyCode As New GBString
        Public MainCurrencyCode As New GBString
        Public SCashState_InternalRef As New GBString
        Public OperationDate As New GBDate
        Public Label As New GBString
        Public Amountlabel As New GBString
        Public Voucher As New GBString
        Public ExternalRef As New GBString
        Public CurrencyAmount As New GBDouble
        Public TaxRate As New GBDouble
        Public Deposit As New GBBoolean
        Public StartValidityDate As New GBDate
        Public EndValidityDate As New GBDate
        Public NumControlTicket As Integer
        Public NumFirstTicket As Integer
        Public NumberOfPrinted As Integer
        ''' <summary>
        ''' Read fills this with CShort, which throws an OverflowException for a stored value
        ''' outside -32768 to 32767 instead of truncating it.
        ''' </summary>
        Public RealNumberOfPrinted As Short

        ''' <summary>The columns of SOperation the operation writes, in the order of Values.</summary>
        Friend Const Columns As String = "CompanyCode, SCashState_InternalRef, InternalRef, TransactionCode, CashDeskCode, CashDeskModelCode, UserCode, OperationType, OperationDate, " &
            "TicketCompanyCode, TicketCode, TicketLabel, TicketMinUnit, Usage, Quantity, LinkQuantity, MainInternalRef, ContractCustomerCode, Voucher, PriceGroupCode, " &
            "NumberOfPrinted, NumFirstTicket, NumControlTicket, Label, StartValidityDate, EndValidityDate, PaymentTypeCode, CurrencyCode, MainCurrencyCode, TicketPrice, " &
            "Amount, CurrencyAmount, Difference, TaxRate, AmountLabel, Deposit, RealNumberOfPrinted, ClientCompanyCode, ClientCode, OrderCompanyCode, OrderCode, ExternalRef"

        ''' <summary>
        ''' Position matters: element n of the array is written to the nth name in Columns, so a new
        ''' column must go at the same place in both or every later value lands in the wrong column.
        ''' CashDeskCode, CashDeskModelCode and UserCode come from state, the enum goes out as its
        ''' integer, and Deposit becomes 1 or 0.
        ''' </summary>
        Friend Function Values(ByVal state As GSCashState) As Object()
            Return New Object() {CompanyCode.Value, SCashState_InternalRef.Value, InternalRef, TransactionCode, state.CashDeskCode.Value, state.CashDeskModelCode.Value, state.UserCode.Value, CInt(OperationType), DateParam(OperationDate),
                TicketCompanyCode.Value, TicketCode.Value, TicketLabel.Value, TicketMinUnit, Usage, Quantity, LinkQuantity, MainInternalRef, ContractCustomerCode.Value, Voucher.Value, PriceGroupCode.Value,
                NumberOfPrinted, NumFirstTicket, NumControlTicket, Label.Value, DateParam(StartValidityDate), DateParam(EndValidityDate), PaymentTypeCode.Value, CurrencyCode.Value, MainCurrencyCode.Value, TicketPrice.Value,
                Amount.Value, CurrencyAmount.Value, Difference.Value, TaxRate.Value, Amountlabel.Value, If(Deposit.Value, 1, 0), RealNumberOfPrinted, ClientCompanyCode.Value, ClientCode.Value, OrderCompanyCode.Value, OrderCode.Value, ExternalRef.Value}
        End Function

        ''' <summary>
        ''' Reads by column name, so a row from a query lacking any of these columns makes the
        ''' DataRow indexer throw. The three columns Values takes from GSCashState are not read
        ''' back.
        ''' </summary>
        Friend Sub Read(ByVal r As DataRow)
            CompanyCode.SQLToVB(r("CompanyCode"))
            SCashState_InternalRef.SQLToVB(r("SCashState_InternalRef"))
            ' Appending "" turns DBNull into an empty string before Val, so a null numeric column
            ' reads as 0 instead of throwing; InternalRef keeps the Double without rounding.
            InternalRef = Val(r("InternalRef") & "")
            ' CInt rounds half to even after Val, so a stored 2.5 becomes 2 and 3.5 becomes 4.
            TransactionCode = CInt(Val(r("TransactionCode") & ""))
            ' The number is cast straight to the enum, so a stored value with no matching
            ' EOperation member is kept as is without error.
            OperationType = CType(Val(r("OperationType") & ""), GDeclaration.EOperation)
            OperationDate.SQLToVB(r("OperationDate"))
            TicketCompanyCode.SQLToVB(r("TicketCompanyCode"))
            TicketCode.SQLToVB(r("TicketCode"))
            TicketLabel.SQLToVB(r("TicketLabel"))
            TicketMinUnit = CInt(Val(r("TicketMinUnit") & ""))
            Usage = CInt(Val(r("Usage") & ""))
            Quantity = CInt(Val(r("Quantity") & ""))
            LinkQuantity = CInt(Val(r("LinkQuantity") & ""))
            MainInternalRef = Val(r("MainInternalRef") & "")
            ContractCustomerCode.SQLToVB(r("ContractCustomerCode"))
            Voucher.SQLToVB(r("Voucher"))
            PriceGroupCode.SQLToVB(r("PriceGroupCode"))
            NumberOfPrinted = CInt(Val(r("NumberOfPrinted") & ""))
            NumFirstTicket = CInt(Val(r("NumFirstTicket") & ""))
            NumControlTicket = CInt(Val(r("NumControlTicket") & ""))
            Label.SQLToVB(r("Label"))
            StartValidityDate.SQLToVB(r("StartValidityDate"))
            EndValidityDate.SQLToVB(r("EndValidityDate"))
            PaymentTypeCode.SQLToVB(r("PaymentTypeCode"))
            CurrencyCode.SQLToVB(r("CurrencyCode"))
            MainCurrencyCode.SQLToVB(r("MainCurrencyCode"))
            TicketPrice.SQLToVB(r("TicketPrice"))
            Amount.SQLToVB(r("Amount"))
            CurrencyAmount.SQLToVB(r("CurrencyAmount"))
            Difference.SQLToVB(r("Difference"))
            TaxRate.SQLToVB(r("TaxRate"))
            Amountlabel.SQLToVB(r("AmountLabel"))
            Deposit.SQLToVB(r("Deposit"))
            ' Same null-to-0 path as the other counters, but narrowed to Short, where a large
            ' stored count throws.
            RealNumberOfPrinted = CShort(Val(r("RealNumberOfPrinted") & ""))
            ClientCompanyCode.SQLToVB(r("ClientCompanyCode"))
            ClientCode.SQLToVB(r("ClientCode"))
            OrderCompanyCode.SQLToVB(r("OrderCompanyCode"))
            OrderCode.SQLToVB(r("OrderCode"))
            ExternalRef.SQLToVB(r("ExternalRef"))
        End Sub

        ''' <summary>
        ''' The label of a transaction's opening row: the contract customer (its code), the payment or
        ''' voucher reference, the client's code and name and the first identification, those given,
        ''' joined by " - ". The two flags and the last argument add nothing here.
        ''' </summary>
        Public Sub MakeTransactionLabel(ByVal withCashDesk As Boolean, ByVal withDate As Boolean, ByVal contractCustomer As GData.GContractCustomer, ByVal reference As GBString, ByVal clientCode As GBString, ByVal clientName As GBString, ByVal identification As GBString, ByVal other As Object)
            ' Parts are collected in a fixed order: contract customer code, reference, client
            ' code, client name, identification.
            Dim parts As New List(Of String)
            ' Only the contract customer's Code is used, never any other member of it.
            If contractCustomer IsNot Nothing AndAlso contractCustomer.Code.Value <> "" Then parts.Add(contractCustomer.Code.Value)
            For Each p As GBString In New GBString() {reference, clientCode, clientName, identification}
                ' Nothing or empty parts are skipped, so no doubled separators appear: code "K",
                ' reference Nothing, client code "12", name "" and identification "X" give "K - 12
                ' - X".
                If p IsNot Nothing AndAlso p.Value <> "" Then parts.Add(p.Value)
            Next
            ' With every part missing the list is empty and Label is set to an empty string,
            ' overwriting any earlier label.
            Label.Value = String.Join(" - ", parts)
        End Sub

        ''' <summary>Writes the operation over its row of the open shift file (GB.Error filled when it fails).</summary>
        Public Function Update(ByVal GCommit As Boolean) As Boolean
            ' Success and error reporting rest entirely on SaveSOperation, which receives this
            ' object itself rather than a copy of its fields.
            Return GSLGlobal.GSL.SaveSOperation(Me)
        End Function

        ''' <summary>Adds an information to the operation (table SSaleMoreInfo of the open shift file).</summary>
        Public Function AddNewSSaleMoreInfo(ByVal info As GSSaleMoreInfo, ByVal GCommit As Boolean) As Boolean
            ' Parameters @p0 to @p7 take the following arguments by position. An empty CompanyCode
            ' on info falls back to the operation's, and the shift and operation keys always come
            ' from this operation, tying the row to it; Store is written as 1 or 0.
            Return GSLGlobal.GSL.ShiftExecute("AddNewSSaleMoreInfo", "INSERT INTO SSaleMoreInfo (CompanyCode, SCashState_InternalRef, SOperation_InternalRef, Code, Info, NumOrder, Quantity, Store) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)",
                If(info.CompanyCode.Value = "", CompanyCode.Value, info.CompanyCode.Value), SCashState_InternalRef.Value, InternalRef, info.Code.Value, info.Info.Value, info.NumOrder, info.Quantity, If(info.Store.Value, 1, 0))
        End Function

        ''' <summary>Adds an information to the payment (table SPaymentMoreInfo of the open shift file).</summary>
        Public Function AddNewSPaymentMoreInfo(ByVal info As GSPaymentMoreInfo, ByVal GCommit As Boolean) As Boolean
            ' Unlike sale information, InternalRef, SCashState_InternalRef and
            ' SOperation_InternalRef are taken from info, not from this operation, so the caller
            ' must set them; only CompanyCode falls back to the operation's when empty.
            Return GSLGlobal.GSL.ShiftExecute("AddNewSPaymentMoreInfo", "INSERT INTO SPaymentMoreInfo (CompanyCode, InternalRef, SCashState_InternalRef, SOperation_InternalRef, Code, Info) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
                If(info.CompanyCode.Value = "", CompanyCode.Value, info.CompanyCode.Value), info.InternalRef, info.SCashState_InternalRef.Value, info.SOperation_InternalRef, info.Code.Value, info.Info.Value)
        End Function

        ''' <summary>Records an error met with the operation (table SError of the open shift file).</summary>
        Public Function AddNewSError(ByVal err As GSError, ByVal GCommit As Boolean) As Boolean
            ' Shift and operation keys come from this operation, while the error's own fields come
            ' from err; Source is written as its integer value and ErrorDate goes through the same
            ' DateParam conversion as the operation's dates.
            Return GSLGlobal.GSL.ShiftExecute("AddNewSError", "INSERT INTO SError (CompanyCode, SCashState_InternalRef, SOperation_InternalRef, ErrorInternalRef, ErrorCode, ErrorDate, Source, PrinterCode, Label) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8)",
                CompanyCode.Value, SCashState_InternalRef.Value, InternalRef, err.ErrorInternalRef, err.ErrorCode, DateParam(err.ErrorDate), CInt(err.Source), err.PrinterCode, err.Label.Value)
        End Function

    End Class

End Namespace
