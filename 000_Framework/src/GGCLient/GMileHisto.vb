Imports GBasic

Namespace GGCLient

    ''' <summary>Miles a sale credited to a client (table MileHisto).</summary>
    Public Class GMileHisto

        Public CompanyCode As New GBString
        Public ClientCode As New GBString
        Public OperationDate As New GBDate
        Public InsertDate As New GBDate
        Public OperationType As GDeclaration.EMileOperationType
        Public Quantity As Integer
        Public Label As New GBString
        Public SaleRef As Double
        Public TransactionCode As Integer
        Public CashDeskRef As New GBString
        Public CashDeskCode As New GBString
        Public CashDeskCompanyCode As New GBString
        Public CashDeskModelCode As New GBString
        Public CashDeskModelCompanyCode As New GBString
        Public UserCode As New GBString
        Public UserCompanyCode As New GBString

        ''' <summary>Adds the miles (the client as Client_Code, the quantity as Miles); in one transaction when GCommit is set.</summary>
        Public Function Add(ByVal GCommit As Boolean) As Boolean
            Return GGCGlobal.GGC.WriteRow("MileHisto", Me, GCommit, Nothing, {"ClientCode", "Client_Code", "Quantity", "Miles"})
        End Function

    End Class

End Namespace
