' Stand-in for Microsoft DAO 3.6's Field and its _Field interface: one column of a recordset (its
' value in the current row, or in the row being added) or of a table.
Namespace DAO

    Public Interface _Field
        Property Value() As Object
    End Interface

    Public Class Field
        Implements _Field

        Private ReadOnly mOwner As Recordset
        Private ReadOnly mIndex As Integer
        Private ReadOnly mName As String
        Private ReadOnly mDeclType As String

        Friend Sub New(ByVal owner As Recordset, ByVal index As Integer, ByVal name As String, ByVal declType As String)
            mOwner = owner
            mIndex = index
            mName = name
            mDeclType = If(declType, "")
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return mName
            End Get
        End Property

        ''' <summary>The value in the current row; while a row is being added, the value given to it.</summary>
        Public Property Value() As Object Implements _Field.Value
            Get
                If mOwner Is Nothing Then Throw New InvalidOperationException("A table's field has no value")
                Return mOwner.GetValue(mIndex)
            End Get
            Set(ByVal v As Object)
                If mOwner Is Nothing Then Throw New InvalidOperationException("A table's field has no value")
                mOwner.SetValue(mIndex, v)
            End Set
        End Property

        ''' <summary>The DAO type (DataTypeEnum) of the column's declared type; for an expression, of its value.</summary>
        Public ReadOnly Property Type() As Short
            Get
                ' Unlike DAO, which reports the field's stored type, this reads the text of the
                ' column's declared type, and any name not listed below, such as varchar or text,
                ' gives dbText.
                Dim t As String = mDeclType.ToLowerInvariant()
                Dim p As Integer = t.IndexOf("("c)
                If p >= 0 Then t = t.Substring(0, p)
                Select Case t.Trim()
                    Case "bit", "bool", "boolean", "yesno", "logical" : Return DataTypeEnum.dbBoolean
                    Case "tinyint", "byte" : Return DataTypeEnum.dbByte
                    Case "smallint", "short", "integer2" : Return DataTypeEnum.dbInteger
                    Case "int", "integer", "long", "integer4", "counter", "autoincrement" : Return DataTypeEnum.dbLong
                    Case "bigint" : Return DataTypeEnum.dbBigInt
                    Case "money", "currency", "smallmoney" : Return DataTypeEnum.dbCurrency
                    Case "real", "single", "float4" : Return DataTypeEnum.dbSingle
                    Case "float", "double", "float8" : Return DataTypeEnum.dbDouble
                    Case "decimal" : Return DataTypeEnum.dbDecimal
                    Case "numeric" : Return DataTypeEnum.dbNumeric
                    Case "date", "datetime", "smalldatetime" : Return DataTypeEnum.dbDate
                    Case "time" : Return DataTypeEnum.dbTime
                    Case "timestamp" : Return DataTypeEnum.dbTimeStamp
                    Case "char", "nchar" : Return DataTypeEnum.dbChar
                    Case "memo", "longtext", "ntext", "longchar" : Return DataTypeEnum.dbMemo
                    Case "binary" : Return DataTypeEnum.dbBinary
                    Case "varbinary" : Return DataTypeEnum.dbVarBinary
                    Case "blob", "image", "longbinary", "oleobject", "general" : Return DataTypeEnum.dbLongBinary
                    Case "guid", "uniqueidentifier" : Return DataTypeEnum.dbGUID
                    Case "" : Return TypeOfValue()
                End Select
                Return DataTypeEnum.dbText
            End Get
        End Property

        Private Function TypeOfValue() As Short
            ' With no declared type, the current row's value decides, so Type may change from row
            ' to row and is dbText at EOF or for Null, where DAO gives a field one fixed type.
            Dim v As Object = If(mOwner Is Nothing OrElse mOwner.EOF, Nothing, mOwner.GetValue(mIndex))
            If TypeOf v Is Long OrElse TypeOf v Is Integer Then Return DataTypeEnum.dbLong
            If TypeOf v Is Double Then Return DataTypeEnum.dbDouble
            If TypeOf v Is Byte() Then Return DataTypeEnum.dbLongBinary
            Return DataTypeEnum.dbText
        End Function

    End Class

End Namespace
