Imports System.Drawing
Imports System.Windows.Forms
Imports GBasic

Namespace GUI

    ''' <summary>
    ''' The one list of the engines' definitions (GGImport, GGExport): the rows of one table of the
    ''' engine's database in a grid. With the right to change them, rows are added, changed and
    ''' deleted in the grid and written by Save; Run runs the selected row's code when the engine
    ''' gives a run, and shows its outcome. Opened inside the program's main window when there is one.
    ''' </summary>
    Public Class frmDefinitionList
        Inherits Form

        Private ReadOnly mOwner As GDBGlobal
        Private ReadOnly mTable As String
        Private ReadOnly mKeys As Integer
        Private ReadOnly mRun As Func(Of String, String)
        Private ReadOnly mAllowUpdate As Boolean
        Private grdList As DataGridView
        Private mRows As DataTable

        ''' <summary>The list of table (its first keys columns identify a row); run gives the outcome of a run of a code, Nothing for no run.</summary>
        Friend Sub New(ByVal owner As GDBGlobal, ByVal title As String, ByVal table As String, ByVal keys As Integer, ByVal allowUpdate As Boolean, ByVal run As Func(Of String, String))
            mOwner = owner
            mTable = table
            mKeys = keys
            mRun = run
            mAllowUpdate = allowUpdate
            Text = title
            ClientSize = New Size(640, 360)
            Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 34, .FlowDirection = FlowDirection.RightToLeft}
            Dim cmdClose As New Button With {.Text = "Close"}
            Dim cmdSave As New Button With {.Text = "Save", .Enabled = allowUpdate}
            Dim cmdRun As New Button With {.Text = "Run", .Visible = run IsNot Nothing}
            AddHandler cmdClose.Click, Sub() Close()
            AddHandler cmdSave.Click, Sub() If Not Save() Then GErrorMessage.Display(GBGlobal.GB.Error, False, "")
            AddHandler cmdRun.Click, Sub() RunSelected()
            bar.Controls.AddRange(New Control() {cmdClose, cmdSave, cmdRun})
            Controls.Add(bar)
            Reload()
        End Sub

        ''' <summary>The rows shown (changes made in the grid are kept here until Save).</summary>
        Public ReadOnly Property Rows() As DataTable
            Get
                Return mRows
            End Get
        End Property

        ''' <summary>Reads the table again, in the order of its keys.</summary>
        Private Sub Reload()
            Dim order As New List(Of String)
            mRows = mOwner.Query("SELECT * FROM [" & mTable & "]")
            If mRows Is Nothing Then mRows = New DataTable
            For i As Integer = 0 To Math.Min(mKeys, mRows.Columns.Count) - 1
                order.Add(mRows.Columns(i).ColumnName)
            Next
            mRows.DefaultView.Sort = String.Join(",", order)
            mRows = mRows.DefaultView.ToTable()
            mRows.AcceptChanges()
            ' a new grid for the rows read: under Mono a grid keeps the state of a row being added across a new data source
            If grdList IsNot Nothing Then grdList.Dispose()
            grdList = New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = Not mAllowUpdate, .AllowUserToAddRows = mAllowUpdate, .AllowUserToDeleteRows = mAllowUpdate}
            Controls.Add(grdList)
            grdList.BringToFront()
            grdList.Focus()
            grdList.DataSource = mRows
        End Sub

        ''' <summary>Writes the rows added, changed and deleted; False (GB.Error filled) when one fails.</summary>
        Public Function Save() As Boolean
            grdList.EndEdit()
            grdList.BindingContext(mRows).EndCurrentEdit()
            Dim changes As DataTable = mRows.GetChanges()
            If changes Is Nothing Then Return True
            Dim cols As New List(Of String)
            For Each c As DataColumn In mRows.Columns
                cols.Add(c.ColumnName)
            Next
            Dim keyWhere As New List(Of String)
            For i As Integer = 0 To mKeys - 1
                keyWhere.Add("[" & cols(i) & "]=@p" & i)
            Next
            Dim ok As Boolean = True
            For Each row As DataRow In changes.Rows
                ' the grid under Mono adds an empty row where the user only entered its new row
                If row.RowState = DataRowState.Added AndAlso Array.TrueForAll(row.ItemArray, Function(v) IsDBNull(v)) Then Continue For
                Dim values As New List(Of Object)
                Select Case row.RowState
                    Case DataRowState.Deleted
                        For i As Integer = 0 To mKeys - 1
                            values.Add(row(i, DataRowVersion.Original))
                        Next
                        ok = mOwner.Execute("DELETE FROM [" & mTable & "] WHERE " & String.Join(" AND ", keyWhere), values.ToArray())
                    Case DataRowState.Added
                        Dim names As New List(Of String)
                        For i As Integer = 0 To cols.Count - 1
                            names.Add("@p" & i)
                            values.Add(row(i))
                        Next
                        ok = mOwner.Execute("INSERT INTO [" & mTable & "] ([" & String.Join("],[", cols) & "]) VALUES (" & String.Join(",", names) & ")", values.ToArray())
                    Case DataRowState.Modified
                        For i As Integer = 0 To mKeys - 1
                            values.Add(row(i, DataRowVersion.Original))
                        Next
                        Dim sets As New List(Of String)
                        For i As Integer = 0 To cols.Count - 1
                            sets.Add("[" & cols(i) & "]=@p" & (mKeys + i))
                            values.Add(row(i))
                        Next
                        ok = mOwner.Execute("UPDATE [" & mTable & "] SET " & String.Join(",", sets) & " WHERE " & String.Join(" AND ", keyWhere), values.ToArray())
                End Select
                If Not ok Then Exit For
            Next
            If ok Then Reload()
            Return ok
        End Function

        ''' <summary>Runs the code of the selected row and shows the outcome.</summary>
        Private Sub RunSelected()
            If grdList.CurrentRow Is Nothing OrElse grdList.CurrentRow.IsNewRow Then Exit Sub
            MsgBox(mRun(CStr(grdList.CurrentRow.Cells(0).Value)), MsgBoxStyle.Information, Text)
        End Sub

        ''' <summary>Shows the list inside the program's main window when there is one.</summary>
        Friend Sub ShowInMain()
            For Each f As Form In Application.OpenForms
                If f.IsMdiContainer Then
                    MdiParent = f
                    Exit For
                End If
            Next
            Show()
        End Sub

    End Class

End Namespace
