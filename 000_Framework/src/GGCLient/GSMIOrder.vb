Imports GBasic

Namespace GGCLient

    ''' <summary>A more info of one unit of an order's line (table SMIOrder).</summary>
    Public Class GSMIOrder

        Public Companycode As New GBString
        Public Order_Code As New GBString
        Public InternalRef As Double
        Public SOOrder_InternalRef As Double
        Public NumOrder As Short
        Public MoreInfoCompanyCode As New GBString
        Public MoreInfoCode As New GBString
        Public Info As New GBString
        Public WorkTable As GDeclaration.EOrderWorkTable

        ''' <summary>Adds the more info; in one transaction when GCommit is set.</summary>
        Public Function AddNew(ByVal GCommit As Boolean) As Boolean
            Return GGCGlobal.GGC.WriteRow("SMIOrder", Me, GCommit)
        End Function

    End Class

End Namespace
