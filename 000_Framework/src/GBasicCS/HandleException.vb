Imports System.Threading
Imports System.Windows.Forms

Namespace GBasicCS

    ''' <summary>
    ''' The program-wide handler of exceptions nothing caught: each is traced (source Tool, level
    ''' Error) and shown in a message box; on the window thread the program then goes on.
    ''' </summary>
    Public Class HandleException

        Private Shared mActive As Boolean

        ''' <summary>Installs the handler; call it first in Main, before any window exists.</summary>
        Public Shared Sub ActivateExceptionHandler()
            If mActive Then Exit Sub
            mActive = True
            Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
            AddHandler Application.ThreadException, Sub(sender As Object, e As ThreadExceptionEventArgs) Report(e.Exception)
            AddHandler AppDomain.CurrentDomain.UnhandledException, Sub(sender As Object, e As UnhandledExceptionEventArgs) Report(CType(e.ExceptionObject, Exception))
        End Sub

        Private Shared Sub Report(ByVal ex As Exception)
            Call New GTrace(TraceSourceEnum.Tool).Print(TraceLevel.Error, ex.ToString())
            MessageBox.Show(ex.Message, ex.GetType().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Sub

    End Class

End Namespace
