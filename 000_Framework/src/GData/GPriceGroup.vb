Imports GBasic

Namespace GData

    ''' <summary>A price group (table PriceGroup).</summary>
    Public Class GPriceGroup

        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString

        ''' <summary>Reads the price group of that code; False when there is none.</summary>
        Public Function Find(ByVal companyCode As GBString, ByVal code As GBString) As Boolean
            Return GDGlobal.Fill(GDataProxy.GetPriceGroup(companyCode, code), Me)
        End Function

    End Class

End Namespace
