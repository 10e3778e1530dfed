Imports GBasic

Namespace GGCLient

    ''' <summary>A translation of an outside value into the clients' code of a domain (table FlexTranslater; COUNT: the countries).</summary>
    Public Class GFlexTranslater

        Public Domain As New GBString
        Public DValue As New GBString
        Public FCode As New GBString

        ''' <summary>Reads the translation of value in domain; False when there is none.</summary>
        Public Function Find(ByVal domain As GBString, ByVal value As GBString) As Boolean
            Dim rows As DataTable = GGCGlobal.GGC.Query("SELECT * FROM FlexTranslater WHERE Domain=@p0 AND DValue=@p1", domain.Value, value.Value)
            If rows Is Nothing OrElse rows.Rows.Count = 0 Then Return False
            Return GData.GDGlobal.Fill(rows.Rows(0), Me)
        End Function

    End Class

End Namespace
