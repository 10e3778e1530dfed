Imports GBasic

Namespace GCard

    ''' <summary>The loyalty cards' global: the card shown and the credit its management model gives.</summary>
    Public Class GCGlobal

        Private Shared ReadOnly mGC As New GCGlobal

        Public Shared ReadOnly Property GC() As GCGlobal
            Get
                Return mGC
            End Get
        End Property

        Public MLoyaltyCard As New GLoyaltyCard

        ''' <summary>Starts the databases the cards are read from (GData's and the clients').</summary>
        Public Function Init() As Boolean
            Return GData.GDGlobal.GD.Init() AndAlso GGCLient.GGCGlobal.GGC.Init(False, "")
        End Function

        ''' <summary>
        ''' The credit (miles) each sold product of the transaction brings to the card under the
        ''' management model: the model's miles per unit of the ticket (table LoyaltyRule of GData)
        ''' times the quantity, taken back for a credit product. False when the model credits none of them.
        ''' </summary>
        Public Function GetCreditParameterFromTransaction(ByVal managementModel As GBString, ByVal card As GBString, ByRef credit As GBCard.GCreditParameter) As Boolean
            Dim found As Boolean = False
            For Each product As GBCard.GSoldProduct In credit.SoldProducts
                Dim rows As DataTable = GData.GDGlobal.GD.Query("SELECT Miles FROM LoyaltyRule WHERE CompanyCode=@p0 AND ManagementModel=@p1 AND Ticket_Code=@p2 AND Ticket_MinUnit=@p3",
                    product.TicketCompanyCode.Value, managementModel.Value, product.TicketCode.Value, product.TicketMinUnit)
                If rows Is Nothing OrElse rows.Rows.Count = 0 Then Continue For
                product.Credit = CInt(rows.Rows(0)(0)) * Math.Abs(product.Quantity) * If(product.Type = GBCard.GDeclaration.ESoldProductType.SOLD_PRODUCT_TYPE_CREDIT, -1, 1)
                found = True
            Next
            Return found
        End Function

    End Class

End Namespace
