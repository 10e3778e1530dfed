Namespace GBasic

    ''' <summary>A Long (32-bit) value as the parts keep it, with its SQL text and its reading from a column.</summary>
    Public Class GBLong

        Public Value As Integer

        Public Sub New()
        End Sub

        Public Sub New(ByVal v As Integer)
            Value = v
        End Sub

        Public Function VBtoSQL() As String
            Return Value.ToString(Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Reads a value, a column or another GB value; a null gives 0.</summary>
        Public Sub SQLToVB(ByVal v As Object)
            v = GGBasic.ColumnValue(v)
            If GGBasic.IsDBValueNull(v) Then Value = 0 Else Value = CInt(v)
        End Sub

        Public Overrides Function ToString() As String
            Return CStr(Value)
        End Function

    End Class

End Namespace
