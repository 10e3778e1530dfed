Namespace GBasic

    ''' <summary>A Boolean value as the parts keep it, with its SQL literal per driver and its reading from a column.</summary>
    Public Class GBBoolean

        Public Value As Boolean

        Public Sub New()
        End Sub

        Public Sub New(ByVal v As Boolean)
            Value = v
        End Sub

        ''' <summary>The SQL literal: True/False for Access, 1/0 for SQL Server.</summary>
        Public Function VBtoSQL(ByVal driver As GDeclaration.EDBDriverType) As String
            If driver = GDeclaration.EDBDriverType.ESQLServer Then Return If(Value, "1", "0")
            Return If(Value, "True", "False")
        End Function

        ''' <summary>Reads a value, a column or another GB value (-1, 1, True, "True"); a null gives False.</summary>
        Public Sub SQLToVB(ByVal v As Object)
            v = GGBasic.ColumnValue(v)
            If GGBasic.IsDBValueNull(v) Then Value = False Else Value = CBool(v)
        End Sub

        Public Overrides Function ToString() As String
            Return CStr(Value)
        End Function

    End Class

End Namespace
