Imports GBasic

Namespace GData

    ''' <summary>A currency of GData (table Currency): its code, its alphabetic code and label.</summary>
    Public Class GCurrency

        Public Code As New GBString
        Public CodeAlpha As New GBString
        Public Label As New GBString

        ''' <summary>An amount with two decimals.</summary>
        Public Function FormatCurrWithoutCodeAlpha(ByVal amount As Double) As String
            Return Format(amount, "#,##0.00")
        End Function

        ''' <summary>An amount with two decimals followed by the alphabetic code.</summary>
        Public Function FormatCurr(ByVal amount As Double) As String
            Return (FormatCurrWithoutCodeAlpha(amount) & " " & CodeAlpha.Value).Trim()
        End Function

    End Class

End Namespace
