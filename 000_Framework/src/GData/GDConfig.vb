Imports GBasic

Namespace GData

    ''' <summary>The settings of GData (table Config, one row): the season period and the payment type of term payments.</summary>
    Public Class GDConfig

        Public StartDate As New GBDate
        Public EndDate As New GBDate
        Public TermPayment_Code As New GBString
        Public TermPayment_CompanyCode As New GBString
        Public UseControlTicketNumber As New GBBoolean

        ''' <summary>Writes the period back to Config; in one transaction when GCommit is set.</summary>
        Public Function Update(ByVal GCommit As Boolean) As Boolean
            Return GDGlobal.GD.UpdateConfig(Me, GCommit)
        End Function

    End Class

End Namespace
