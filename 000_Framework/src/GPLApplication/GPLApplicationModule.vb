Imports System.Drawing

Namespace GPLApplication

    ''' <summary>The application's title and icon, reached as GPLApplication.GetApplicationTitle/Icon.</summary>
    Public Module GPLApplicationModule

        ''' <summary>
        ''' One GGPLApplication serves both functions; its icons sit in a shared field, so the first
        ''' GetApplicationIcon from any instance loads them for all.
        ''' </summary>
        Private ReadOnly mApplication As New GGPLApplication

        Public Function GetApplicationTitle(ByVal app As ApplicationEnum) As String
            Return mApplication.GetApplicationTitle(app)
        End Function

        ''' <summary>
        ''' Nothing when that application's icon resource was missing at loading.
        ''' </summary>
        Public Function GetApplicationIcon(ByVal app As ApplicationEnum) As Icon
            Return mApplication.GetApplicationIcon(app)
        End Function

    End Module

End Namespace
