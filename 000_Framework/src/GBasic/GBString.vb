Namespace GBasic

    ''' <summary>
    ''' A String value as the parts keep it, with its SQL literals, its reading from a column and the
    ''' string helpers they call.
    ''' </summary>
    Public Class GBString

        Public Value As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal v As String)
            Value = v
        End Sub

        ''' <summary>The quoted SQL literal, quotes doubled: 'AB''C'.</summary>
        Public Function VBtoSQL() As String
            Return "'" & Replace(Value & "", "'", "''") & "'"
        End Function

        ''' <summary>Equality with this value, ending in a space: " = 'v' ".</summary>
        Public Function VBtoSQLEgal() As String
            Return " = " & VBtoSQL() & " "
        End Function

        Public Shared Function VBtoSQLEgal(ByVal v As String) As String
            Return New GBString(v).VBtoSQLEgal()
        End Function

        ''' <summary>Difference from this value, ending in a space: " &lt;&gt; 'v' ".</summary>
        Public Function VBtoSQLDiff() As String
            Return " <> " & VBtoSQL() & " "
        End Function

        ''' <summary>The value for a report formula's quoted text: quotes doubled, no quotes around.</summary>
        Public Function VBtoCR() As String
            Return Replace(Value & "", "'", "''")
        End Function

        ''' <summary>Reads a value, a column or another GB value; a null gives "".</summary>
        Public Sub SQLToVB(ByVal v As Object)
            Value = ConvertFromSQL(v)
        End Sub

        Public Shared Function ConvertFromSQL(ByVal v As Object) As String
            v = GGBasic.ColumnValue(v)
            If GGBasic.IsDBValueNull(v) Then Return ""
            Return CStr(v)
        End Function

        ''' <summary>
        ''' A LIKE criterion from a value typed with the * and ? wildcards: % and _ in their place,
        ''' quoted as a literal unless quoted is False.
        ''' </summary>
        Public Function TranslateLikeCriteria(Optional ByVal quoted As Boolean = True) As String
            Dim s As String = Replace(Replace(Value & "", "*", "%"), "?", "_")
            If quoted Then Return New GBString(s).VBtoSQL()
            Return s
        End Function

        ''' <summary>Splits the value at the first separator; without one, all of it goes left.</summary>
        Public Sub Separate(ByVal sep As String, ByRef left As String, ByRef right As String, Optional ByVal compare As CompareMethod = CompareMethod.Binary)
            Dim i As Integer = InStr(1, Value & "", sep, compare)
            If i = 0 Then
                left = Value
                right = ""
            Else
                left = Microsoft.VisualBasic.Left(Value, i - 1)
                right = Mid(Value, i + Len(sep))
            End If
        End Sub

        ''' <summary>1-based position of the last occurrence of s, 0 when absent.</summary>
        Public Function LastPosition(ByVal s As String, Optional ByVal compare As CompareMethod = CompareMethod.Binary) As Integer
            Return InStrRev(Value & "", s, -1, compare)
        End Function

        Public Overrides Function ToString() As String
            Return Value
        End Function

    End Class

End Namespace
