Imports System.Drawing

Namespace GPLApplication

    ''' <summary>
    ''' Name, title and icon of each application. The name is the program's name; the title heads
    ''' its windows; the icon is the framework's embedded resource GPLApplication.&lt;name&gt;.ico.
    ''' Every instance sees the same icons.
    ''' </summary>
    Public Class GGPLApplication

        Private Shared ReadOnly mApplications As New Dictionary(Of ApplicationEnum, String()) From {
            {ApplicationEnum.Importation, {"GUIGImport", "Import"}},
            {ApplicationEnum.Export, {"GUIGExport", "Export"}}}

        Private Shared mIcons As Dictionary(Of ApplicationEnum, Icon)

        ''' <summary>Loads every application's icon from the resources; False when one is missing.</summary>
        Public Function Init() As Boolean
            Dim icons As New Dictionary(Of ApplicationEnum, Icon)
            Init = True
            For Each app As ApplicationEnum In mApplications.Keys
                Using s As IO.Stream = GetType(GGPLApplication).Assembly.GetManifestResourceStream("GPLApplication." & GetApplicationName(app) & ".ico")
                    If s Is Nothing Then
                        Init = False
                    Else
                        icons.Add(app, New Icon(s))
                    End If
                End Using
            Next
            mIcons = icons
        End Function

        ''' <summary>The application's icon (loaded by the first call when Init has not run).</summary>
        Public Function GetApplicationIcon(ByVal app As ApplicationEnum) As Icon
            If mIcons Is Nothing Then Init()
            GetApplicationIcon = Nothing
            mIcons.TryGetValue(app, GetApplicationIcon)
        End Function

        Public Function GetApplicationName(ByVal app As ApplicationEnum) As String
            Return mApplications(app)(0)
        End Function

        Public Function GetApplicationTitle(ByVal app As ApplicationEnum) As String
            Return mApplications(app)(1)
        End Function

    End Class

End Namespace
