Namespace GSale

    ''' <summary>GSale's shared helpers, reached unqualified under Imports GSale.</summary>
    Public Module GGSale

        ''' <summary>GSL, reached as GSale.GSL or bare under Imports GSale.</summary>
        Public ReadOnly Property GSL() As GSLGlobal
            Get
                ' The same object as GSLGlobal.GSL, so the open shift file is the same whichever
                ' way it is reached.
                Return GSLGlobal.GSL
            End Get
        End Property

        ' The kinds of operation (SaleOperation/SOperation.OperationType) that the term books list.
        Public Function GetOperationSale() As Integer
            ' Returns 0, which ESale and TicketSale also name, so rows written under any of these
            ' names count here.
            Return GDeclaration.EOperation.EType_Sale
        End Function

        Public Function GetOperationSaleCancel() As Integer
            Return GDeclaration.EOperation.EType_CancelSale
        End Function

        ''' <summary>
        ''' Returns 7, the value EReturn shares; IsTurnOverOperation counts it.
        ''' </summary>
        Public Function GetOperationCreditSale() As Integer
            Return GDeclaration.EOperation.EType_OrderExchangeSale
        End Function

        ''' <summary>
        ''' Returns 5, a cancellation that CalculateTurnOver adds only when withCancellations is
        ''' set.
        ''' </summary>
        Public Function GetOperationCreditSaleCancel() As Integer
            Return GDeclaration.EOperation.EType_CancelOrderSale
        End Function

        Public Function GetOperationVoucherSale() As Integer
            Return GDeclaration.EOperation.EType_VoucherSale
        End Function

        Public Function GetOperationVoucherSaleCancel() As Integer
            Return GDeclaration.EOperation.EType_VoucherSaleCancel
        End Function

        ''' <summary>
        ''' Returns 12, a kind that none of GSLGlobal's Is…Operation tests lists.
        ''' </summary>
        Public Function GetOperationCreditVoucherSale() As Integer
            Return GDeclaration.EOperation.EType_CreditVoucherSale
        End Function

        Public Function GetOperationCreditVoucherSaleCancel() As Integer
            Return GDeclaration.EOperation.EType_CreditVoucherSaleCancel
        End Function

        ''' <summary>
        ''' Returns 2, the Deposit (money in) kind that IsPaymentOperation counts.
        ''' </summary>
        Public Function GetOperationCheckPayment() As Integer
            Return GDeclaration.EOperation.EType_Deposit
        End Function

        ''' <summary>
        ''' Returns 3, the Withdraw (money out) kind, also a payment.
        ''' </summary>
        Public Function GetOperationBankCardPayment() As Integer
            Return GDeclaration.EOperation.EType_Withdraw
        End Function

    End Module

End Namespace
