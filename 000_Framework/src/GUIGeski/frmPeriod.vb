Imports System.Drawing
Imports System.Windows.Forms

Namespace GUIGeski

    ''' <summary>The dialog of GUG.ShowPeriod: a start and an end date.</summary>
    Friend Class frmPeriod
        Inherits Form

        ''' <summary>
        ''' The Short format shows only the date, so these pickers never show a time.
        ''' </summary>
        Private ReadOnly dtpStart As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Location = New Point(100, 12), .Size = New Size(150, 23)}
        Private ReadOnly dtpEnd As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Location = New Point(100, 44), .Size = New Size(150, 23)}

        Public Sub New(ByVal startDate As Date, ByVal endDate As Date)
            Text = "Period"
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            ClientSize = New Size(270, 120)
            ' A date is only set when it is after DateTimePicker.MinimumDateTime, because an
            ' earlier value, such as an unset Date, is outside the picker's range. Otherwise the
            ' picker keeps its starting value, the current date.
            If startDate > DateTimePicker.MinimumDateTime Then dtpStart.Value = startDate
            If endDate > DateTimePicker.MinimumDateTime Then dtpEnd.Value = endDate
            Dim cmdOK As New Button With {.Text = "OK", .Location = New Point(94, 82), .DialogResult = DialogResult.OK}
            Dim cmdCancel As New Button With {.Text = "Cancel", .Location = New Point(175, 82), .DialogResult = DialogResult.Cancel}
            Controls.AddRange(New Control() {New Label With {.Text = "From", .Location = New Point(12, 15), .Size = New Size(85, 20)}, dtpStart,
                                             New Label With {.Text = "To", .Location = New Point(12, 47), .Size = New Size(85, 20)}, dtpEnd, cmdOK, cmdCancel})
            ' Enter presses OK and Esc presses Cancel. ShowPeriod reads StartDate and EndDate only
            ' when the result is OK.
            AcceptButton = cmdOK
            CancelButton = cmdCancel
        End Sub

        Public ReadOnly Property StartDate() As Date
            Get
                ' .Date drops the time part, so the caller gets midnight of the chosen day.
                Return dtpStart.Value.Date
            End Get
        End Property

        Public ReadOnly Property EndDate() As Date
            Get
                ' EndDate also drops the time, so an end date chosen as 31 March comes back as 31
                ' March at 00:00, not the end of that day.
                Return dtpEnd.Value.Date
            End Get
        End Property

    End Class

End Namespace
