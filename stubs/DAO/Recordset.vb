' Stand-in for Microsoft DAO 3.6's Recordset: the rows of a query (a snapshot, read in full), or a
' table opened to add rows to it (AddNew, set the fields, Update).
Imports System.Collections.Generic
Imports System.Data
Imports System.Text

Namespace DAO

    Public Class Recordset

        Private mEngine As SqlStandIn.SqliteDb
        Private ReadOnly mTable As String
        Private mRows As DataTable
        Private ReadOnly mColumns As New List(Of KeyValuePair(Of String, String))
        Private mPosition As Integer
        Private mNew As Object()
        Private mClosed As Boolean

        Friend Sub New(ByVal engine As SqlStandIn.SqliteDb, ByVal table As String, ByVal rows As DataTable)
            mEngine = engine
            mTable = table
            mRows = rows
            If table IsNot Nothing Then
                mColumns = engine.TableColumns(table)
            Else
                For Each c As DataColumn In rows.Columns
                    mColumns.Add(New KeyValuePair(Of String, String)(c.ColumnName, CStr(c.ExtendedProperties("DeclType"))))
                Next
            End If
        End Sub

        Public ReadOnly Property Fields() As Fields
            Get
                Return New Fields(Me, mColumns)
            End Get
        End Property

        ''' <summary>rs("X") is rs.Fields("X").</summary>
        Default Public ReadOnly Property Item(ByVal index As Object) As Field
            Get
                Return Fields(index)
            End Get
        End Property

        Public ReadOnly Property EOF() As Boolean
            Get
                Return mPosition >= Rows().Rows.Count
            End Get
        End Property

        ''' <summary>
        ''' Counts every row at once, unlike a DAO snapshot, whose RecordCount covers only the rows
        ''' reached so far until MoveLast.
        ''' </summary>
        Public ReadOnly Property RecordCount() As Integer
            Get
                Return Rows().Rows.Count
            End Get
        End Property

        ''' <summary>
        ''' On an empty recordset this gives no error, where DAO raises error 3021, "No current
        ''' record".
        ''' </summary>
        Public Sub MoveFirst()
            Rows()
            mPosition = 0
        End Sub

        Public Sub MoveNext()
            If EOF Then Throw New InvalidOperationException("No current record")
            mPosition += 1
        End Sub

        ''' <summary>
        ''' On an empty recordset the position stays 0 without error, where DAO raises error 3021.
        ''' </summary>
        Public Sub MoveLast()
            mPosition = Math.Max(0, Rows().Rows.Count - 1)
        End Sub

        ''' <summary>Starts a new row of the table; its fields take values until Update writes it.</summary>
        Public Sub AddNew()
            If mTable Is Nothing Then Throw New NotSupportedException("Rows are added to a table recordset")
            ReDim mNew(mColumns.Count - 1)
        End Sub

        ''' <summary>Writes the row started by AddNew (the fields given a value; the others keep their defaults).</summary>
        Public Sub Update()
            If mNew Is Nothing Then Throw New InvalidOperationException("Update without AddNew")
            Dim names As New StringBuilder
            Dim marks As New StringBuilder
            Dim values As New List(Of Object)
            For i As Integer = 0 To mColumns.Count - 1
                If mNew(i) IsNot Nothing Then
                    If values.Count > 0 Then
                        names.Append(",")
                        marks.Append(",")
                    End If
                    names.Append("[").Append(mColumns(i).Key).Append("]")
                    marks.Append("@p").Append(values.Count)
                    values.Add(mNew(i))
                End If
            Next
            Dim sql As String = "INSERT INTO [" & mTable & "] "
            sql &= If(values.Count = 0, "DEFAULT VALUES", "(" & names.ToString() & ") VALUES (" & marks.ToString() & ")")
            mEngine.Execute(sql, values.ToArray())
            mNew = Nothing
            mRows = Nothing
        End Sub

        Public Sub Close()
            If mClosed Then Throw New InvalidOperationException("Recordset already closed")
            mClosed = True
            mRows = Nothing
            mNew = Nothing
            mEngine = Nothing
        End Sub

        Friend Function GetValue(ByVal i As Integer) As Object
            If mNew IsNot Nothing Then Return If(mNew(i), DBNull.Value)
            If EOF Then Throw New InvalidOperationException("No current record")
            Return mRows.Rows(mPosition)(i)
        End Function

        ''' <summary>
        ''' A field takes a value only between AddNew and Update, because this stub has no Edit for
        ''' changing an existing row.
        ''' </summary>
        Friend Sub SetValue(ByVal i As Integer, ByVal v As Object)
            If mNew Is Nothing Then Throw New InvalidOperationException("Update or CancelUpdate without AddNew")
            mNew(i) = If(v, DBNull.Value)
        End Sub

        ''' <summary>The rows; a table's are read when first needed.</summary>
        Private Function Rows() As DataTable
            If mClosed Then Throw New InvalidOperationException("Recordset closed")
            If mRows Is Nothing Then mRows = mEngine.Query("SELECT * FROM [" & mTable & "]")
            Return mRows
        End Function

    End Class

End Namespace
