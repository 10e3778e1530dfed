Imports System.Windows.Forms

Namespace GUI

    ''' <summary>
    ''' A window's status bar as the parts write to it. State's first argument is the panel, counted
    ''' from 1 as the VB6 bar counted them; the parts name it under several enums.
    ''' </summary>
    Public Class GStatusBar

        Public Enum GSBState
            GSBSTWait = 1
        End Enum

        Public Enum EState
            EWorking = 1
            EInProgress = 1
        End Enum

        Public Enum PaneEnum
            StateAll = 1
        End Enum

        Public Enum PanelState
            gbspMessage = 1
        End Enum

        Public Enum GPanelState
            GPSDisplay = 1
        End Enum

        Public Enum StatusBarConstants
            sbrText = 1
        End Enum

        Public Enum Spec
            Message = 1
        End Enum

        Private ReadOnly mBar As StatusBar

        Public Sub New(ByVal bar As StatusBar)
            mBar = bar
        End Sub

        ''' <summary>
        ''' Shows text in the given panel when the bar shows panels and has that one, else as the
        ''' bar's own text; the bar is repainted at once so that progress shows during a long job.
        ''' </summary>
        Public Sub State(ByVal panel As Integer, ByVal text As String)
            If mBar.ShowPanels AndAlso panel >= 1 AndAlso panel <= mBar.Panels.Count Then
                mBar.Panels(panel - 1).Text = text
            Else
                mBar.Text = text
            End If
            mBar.Refresh()
        End Sub

    End Class

End Namespace
