Imports GBasic

Namespace GUIGeski

    ''' <summary>
    ''' The back office's common dialogs and their settings database (the data source named by
    ''' GPath\INI\GUIGeski.ini [Database] GUIGeski). One shared object however it is reached.
    ''' </summary>
    Public Class GUIGlobal
        Inherits GDBGlobal

        Private Shared ReadOnly mGUG As New GUIGlobal

        Public Sub New()
            MyBase.New("GUIGeski", False)
        End Sub

        Public Shared ReadOnly Property GUG() As GUIGlobal
            Get
                Return mGUG
            End Get
        End Property

        Public Function Init() As Boolean
            Return InitDB("")
        End Function

        ''' <summary>Asks for a period; startDate and endDate come back changed unless cancel is set.</summary>
        Public Sub ShowPeriod(ByRef startDate As GBDate, ByRef endDate As GBDate, ByRef cancel As GBBoolean)
            Using frm As New frmPeriod(startDate.Value, endDate.Value)
                cancel.Value = frm.ShowDialog() <> Windows.Forms.DialogResult.OK
                If Not cancel.Value Then
                    startDate.Value = frm.StartDate
                    endDate.Value = frm.EndDate
                End If
            End Using
        End Sub

    End Class

End Namespace
