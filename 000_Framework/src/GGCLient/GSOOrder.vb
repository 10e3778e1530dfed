Imports GBasic

Namespace GGCLient

    ''' <summary>A line of a client's order: one ticket (table SOOrder).</summary>
    Public Class GSOOrder

        Public CompanyCode As New GBString
        Public Order_Code As New GBString
        Public OrderCompanyCode As New GBString
        ''' <summary>
        ''' InternalRef and MainInternalRef are Doubles, while SCashState_InternalRef below is a
        ''' GBString; GSMIOrder points back to a line through its Double SOOrder_InternalRef.
        ''' </summary>
        Public InternalRef As Double
        Public MainInternalRef As Double
        Public LinkQuantity As Integer
        Public InsertNum As Integer
        Public SCashState_InternalRef As New GBString
        Public Client_Code As New GBString
        Public ClientCompanyCode As New GBString
        Public TicketCompanyCode As New GBString
        Public TicketCode As New GBString
        Public TicketLabel As New GBString
        Public TicketMinUnit As Short
        Public TicketUsage As Short
        Public PriceGroupCode As New GBString
        Public Quantity As Integer
        Public TicketPrice As New GBDouble
        Public Amount As New GBDouble
        Public TaxRate As New GBDouble
        Public MainCurrencyCode As New GBString
        Public Deposit As New GBBoolean
        Public StartValidityDate As New GBDate
        Public EndValidityDate As New GBDate
        Public InsertDate As New GBDate
        ''' <summary>
        ''' Same enum type as GOrder.WorkTable and GSMIOrder.WorkTable, so an order, its lines and
        ''' their more infos can all carry one work table value.
        ''' </summary>
        Public WorkTable As GDeclaration.EOrderWorkTable

        ''' <summary>Adds the line; in one transaction when GCommit is set.</summary>
        Public Function AddNew(ByVal GCommit As Boolean) As Boolean
            ' Written through WriteRow with no name pairs, like the other order classes; the
            ' result is WriteRow's Boolean.
            Return GGCGlobal.GGC.WriteRow("SOOrder", Me, GCommit)
        End Function

    End Class

End Namespace
