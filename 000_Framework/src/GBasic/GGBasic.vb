Namespace GBasic

    ''' <summary>
    ''' GBasic's shared helpers, reached unqualified under Imports GBasic.
    ''' </summary>
    Public Module GGBasic

        ''' <summary>GB, reached as GBasic.GB or bare under Imports GBasic.</summary>
        Public ReadOnly Property GB() As GBGlobal
            Get
                Return GBGlobal.GB
            End Get
        End Property

        ''' <summary>True for a database null (or no value at all).</summary>
        Public Function IsDBValueNull(ByVal v As Object) As Boolean
            Return v Is Nothing OrElse IsDBNull(v)
        End Function

        ''' <summary>
        ''' The value behind what a caller hands to SQLToVB: a plain value as it is, or the Value of a
        ''' column, field or GB value object.
        ''' </summary>
        Friend Function ColumnValue(ByVal v As Object) As Object
            If v Is Nothing OrElse IsDBNull(v) OrElse TypeOf v Is String OrElse TypeOf v Is ValueType Then Return v
            Return v.Value
        End Function

        Public Function VBtoSQL(ByVal v As GBString) As String
            Return v.VBtoSQL()
        End Function

        Public Function VBtoSQL(ByVal v As GBDouble) As String
            Return v.VBtoSQL()
        End Function

        Public Function VBtoSQL(ByVal v As GBBoolean, ByVal driver As GDeclaration.EDBDriverType) As String
            Return v.VBtoSQL(driver)
        End Function

        Public Function VBtoSQLEgal(ByVal v As GBString) As String
            Return v.VBtoSQLEgal()
        End Function

        Public Function DateVBtoSQL(ByVal v As GBDate, ByVal driver As GDeclaration.EDBDriverType) As String
            Return v.DateVBtoSQL(driver)
        End Function

        Public Function DateTimeVBtoSQL(ByVal v As GBDate, ByVal driver As GDeclaration.EDBDriverType) As String
            Return v.DateTimeVBtoSQL(driver)
        End Function

        ''' <summary>A column's value as a GBString.</summary>
        Public Function SQLtoVB(ByVal v As Object) As GBString
            SQLtoVB = New GBString
            SQLtoVB.SQLToVB(v)
        End Function

    End Module

End Namespace
