' Stand-in for Microsoft DAO 3.6's TableDef: one table of an open Access file.
Namespace DAO

    Public Class TableDef

        Private ReadOnly mEngine As SqlStandIn.SqliteDb
        Private ReadOnly mName As String

        Friend Sub New(ByVal engine As SqlStandIn.SqliteDb, ByVal name As String)
            mEngine = engine
            mName = name
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return mName
            End Get
        End Property

        ''' <summary>The table's columns (names and types; no values).</summary>
        Public ReadOnly Property Fields() As Fields
            Get
                Return New Fields(Nothing, mEngine.TableColumns(mName))
            End Get
        End Property

        Public ReadOnly Property RecordCount() As Integer
            Get
                Return CInt(mEngine.Query("SELECT COUNT(*) FROM [" & mName.Replace("]", "]]") & "]").Rows(0)(0))
            End Get
        End Property

        ''' <summary>The table a linked table stands for; "" for a table of the file itself, as every table here is.</summary>
        Public ReadOnly Property SourceTableName() As String
            Get
                Return ""
            End Get
        End Property

    End Class

End Namespace
