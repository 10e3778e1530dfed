Imports GBasic

Namespace GData

    ''' <summary>A unit of tickets (table Unit).</summary>
    Public Class GUnit

        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString
        ''' <summary>How many reference units the unit lasts, and that reference unit.</summary>
        Public NumberOfRefUnit As New GBDouble
        Public RefUnit As GDeclaration.ERefUnit

    End Class

End Namespace
