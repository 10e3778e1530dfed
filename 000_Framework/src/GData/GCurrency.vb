Imports GBasic

Namespace GData

    ''' <summary>A currency of GData (table Currency): its code, its alphabetic code and label.</summary>
    Public Class GCurrency

        Public CompanyCode As New GBString
        Public Code As New GBString
        Public CodeAlpha As New GBString
        Public Label As New GBString
        ''' <summary>The display format of amounts (Currency.CFormat), the symbol before the amount, a blank between.</summary>
        Public CFormat As New GBString
        Public SymbolFirst As New GBBoolean
        Public WithBlank As New GBBoolean
        Public CurrencyType As GDeclaration.ECurrencyType
        ''' <summary>How many units of this currency one unit of the main currency is worth (Currency.Rate).</summary>
        Public Rate As Double = 1

        ''' <summary>The rate from this currency into other.</summary>
        Public Function FindConvertRateIn(ByVal other As GCurrency, ByRef rate As Object) As Boolean
            If other Is Nothing OrElse Me.Rate = 0 Then Return False
            Dim r As Double = other.Rate / Me.Rate
            If TypeOf rate Is GBDouble Then CType(rate, GBDouble).Value = r Else rate = r
            Return True
        End Function

        ''' <summary>amount of this currency in other; False when there is no other currency.</summary>
        Public Function Convert(ByVal amount As Double, ByVal other As GCurrency, ByRef result As Double) As Boolean
            Dim r As Double
            If Not FindConvertRateIn(other, r) Then Return False
            result = Math.Round(amount * r, 2)
            Return True
        End Function

        ''' <summary>An amount in this currency's format, with its symbol when withSymbol.</summary>
        Public Function FormatCurrency(ByVal amount As Object, ByVal withSymbol As Boolean) As String
            Dim text As String = Format(CDbl(GGBasic.ColumnValue(amount)), If(CFormat.Value = "", "#,##0.00", CFormat.Value))
            If Not withSymbol Then Return text
            Dim blank As String = If(WithBlank.Value, " ", "")
            Return If(SymbolFirst.Value, CodeAlpha.Value & blank & text, text & blank & CodeAlpha.Value)
        End Function

        ''' <summary>An amount rounded to two decimals.</summary>
        Public Function FormatCurrWithPointDouble(ByVal amount As Object) As Double
            Dim v As Object = GGBasic.ColumnValue(amount)
            If GGBasic.IsDBValueNull(v) Then Return 0
            Return Math.Round(CDbl(v), 2)
        End Function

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
