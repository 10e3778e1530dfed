' Stand-in for Microsoft DAO 3.6's Database: one open Access file (an SQLite file taking Jet SQL).
Imports System.Data

Namespace DAO

    Public Class Database

        ''' <summary>The open file (GBasic.GMDBDAO runs the framework's own SQL on it, inside the engine's transaction).</summary>
        Public Engine As SqlStandIn.SqliteDb

        Friend Sub New(ByVal engine As SqlStandIn.SqliteDb)
            Me.Engine = engine
        End Sub

        ''' <summary>The tables of the file.</summary>
        Public ReadOnly Property TableDefs() As TableDefs
            Get
                Return New TableDefs(Engine)
            End Get
        End Property

        ''' <summary>
        ''' A table opened for adding rows (dbOpenTable: name is a table), or a snapshot of the rows
        ''' of a query or table (dbOpenSnapshot: name is Jet SQL or a table).
        ''' </summary>
        Public Function OpenRecordset(ByVal name As String, ByVal type As RecordsetTypeEnum) As Recordset
            If type = RecordsetTypeEnum.dbOpenTable Then
                If Engine.TableColumns(name).Count = 0 Then Throw New ArgumentException("The table '" & name & "' does not exist")
                Return New Recordset(Engine, name, Nothing)
            End If
            If name.Trim().IndexOf(" "c) < 0 Then name = "SELECT * FROM [" & name.Trim() & "]"
            Return New Recordset(Engine, Nothing, Engine.Query(name))
        End Function

        ''' <summary>Runs an action query (Jet SQL).</summary>
        Public Sub Execute(ByVal query As String)
            Engine.Execute(query)
        End Sub

        Public Sub Close()
            If Engine IsNot Nothing Then Engine.Close()
            Engine = Nothing
        End Sub

    End Class

End Namespace
