Imports System.Windows.Forms

Namespace GUI

    ''' <summary>The standard questions of the programs, answered Yes, No (or Cancel).</summary>
    Public Class GMessageBox

        Private Const ConfirmText As String = "Do you confirm?"

        ''' <summary>Asks the standard confirmation with Yes and No.</summary>
        Public Shared Function Display(Optional ByVal type As ETypeMessageBox = ETypeMessageBox.TypeYesNo) As MsgBoxResult
            Return CType(MessageBox.Show(ConfirmText, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question), MsgBoxResult)
        End Function

        ''' <summary>Asks message with Yes, No and Cancel under the given title.</summary>
        Public Shared Function QuestionWithCancel(ByVal message As String, ByVal title As String) As MsgBoxResult
            Return CType(MessageBox.Show(message, title, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question), MsgBoxResult)
        End Function

    End Class

End Namespace
