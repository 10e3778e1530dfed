Imports System.Drawing
Imports System.Windows.Forms

Namespace GUI

    ''' <summary>The list dialog of GU.AskItems: a message over the items, OK and Cancel.</summary>
    Friend Class frmAskItems
        Inherits Form

        ''' <summary>
        ''' IntegralHeight False keeps the list at exactly its set size instead of shrinking it to
        ''' whole rows.
        ''' </summary>
        Private ReadOnly lstItems As New ListBox With {.Location = New Point(12, 44), .Size = New Size(296, 160), .IntegralHeight = False}
        Private ReadOnly cmdOK As New Button With {.Text = "OK", .Location = New Point(152, 214), .DialogResult = DialogResult.OK}
        Private ReadOnly mAllowEmpty As Boolean

        Public Sub New(ByVal items As IEnumerable, ByVal selected As IEnumerable, ByVal title As String, ByVal message As String, ByVal mode As SelectionMode, ByVal allowEmpty As Boolean, ByVal sorted As Boolean, ByVal icon As Icon)
            Text = title
            If icon IsNot Nothing Then Me.Icon = icon
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            ClientSize = New Size(320, 250)
            mAllowEmpty = allowEmpty
            Dim lbl As New Label With {.Text = message, .Location = New Point(12, 8), .Size = New Size(296, 32)}
            Dim cmdCancel As New Button With {.Text = "Cancel", .Location = New Point(233, 214), .DialogResult = DialogResult.Cancel}
            lstItems.SelectionMode = mode
            lstItems.Sorted = sorted
            ' Items are added after Sorted is set, so a sorted list shows them in order, and
            ' Chosen returns them in that same order.
            For Each item As Object In items
                lstItems.Items.Add(item)
            Next
            If selected IsNot Nothing Then
                For Each item As Object In selected
                    ' IndexOf compares items with Equals, and a selected value that is not among
                    ' the items is skipped. In single-selection mode each SetSelected replaces the
                    ' one before, so the last match wins.
                    Dim i As Integer = lstItems.Items.IndexOf(item)
                    If i >= 0 Then lstItems.SetSelected(i, True)
                Next
            End If
            ' The handler is attached only after the preselection, so the starting state of OK
            ' comes from the UpdateContext call at the end.
            AddHandler lstItems.SelectedIndexChanged, AddressOf UpdateContext
            ' A double-click accepts only while OK is enabled, so it cannot get past the
            ' allowEmpty rule.
            AddHandler lstItems.DoubleClick, Sub() If cmdOK.Enabled Then cmdOK.PerformClick()
            Controls.AddRange(New Control() {lbl, lstItems, cmdOK, cmdCancel})
            AcceptButton = cmdOK
            CancelButton = cmdCancel
            UpdateContext()
        End Sub

        Private Sub UpdateContext()
            ' With allowEmpty False and nothing selected, OK is disabled and the user can only
            ' cancel.
            cmdOK.Enabled = mAllowEmpty Or lstItems.SelectedItems.Count > 0
        End Sub

        ''' <summary>The items chosen, in the list's order.</summary>
        Public Function Chosen() As Object()
            Return lstItems.SelectedItems.Cast(Of Object)().ToArray()
        End Function

    End Class

End Namespace
