' Stand-in for Microsoft DAO 3.6's TableDefs: the tables of an open Access file.
Imports System.Collections
Imports System.Collections.Generic

Namespace DAO

    Public Class TableDefs
        Implements IEnumerable

        Private ReadOnly mTables As New List(Of TableDef)

        Friend Sub New(ByVal engine As SqlStandIn.SqliteDb)
            For Each name As String In engine.TableNames()
                mTables.Add(New TableDef(engine, name))
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mTables.GetEnumerator()
        End Function

    End Class

End Namespace
