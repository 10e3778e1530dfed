Namespace GBasic

    ''' <summary>A Double value as the parts keep it, with its SQL text and its reading from a column.</summary>
    Public Class GBDouble

        Public Value As Double

        Public Sub New()
        End Sub

        Public Sub New(ByVal v As Double)
            Value = v
        End Sub

        ''' <summary>The number as SQL text, in the invariant culture (12.5).</summary>
        Public Function VBtoSQL() As String
            Return Value.ToString("R", Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Reads a value, a column or another GB value; a null gives 0.</summary>
        Public Sub SQLToVB(ByVal v As Object)
            v = GGBasic.ColumnValue(v)
            If GGBasic.IsDBValueNull(v) Then Value = 0 Else Value = CDbl(v)
        End Sub

        Public Overrides Function ToString() As String
            Return CStr(Value)
        End Function

    End Class

End Namespace
