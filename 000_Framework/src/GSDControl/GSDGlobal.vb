Imports GBasic

Namespace GSDControl

    ''' <summary>
    ''' The access control's global: its settings (GPath\INI\GSDControl.ini) and the access control in
    ''' use, started by Init when the settings name its database.
    ''' </summary>
    Public Class GSDGlobal

        Private Shared ReadOnly mGGSDC As New GSDGlobal

        Public Shared ReadOnly Property GGSDC() As GSDGlobal
            Get
                Return mGGSDC
            End Get
        End Property

        ''' <summary>The code of the picture more info that is sent to the gates (GSDControl.ini [Parameter] MoreInfoPhotoControl).</summary>
        Public MoreInfoPhotoControl As String = ""

        ''' <summary>Starts GB when it has not been started, reads the settings and starts the access control when [Database] GSDControl names one.</summary>
        Public Function Init() As Boolean
            If Not GBGlobal.GB.Initialized AndAlso Not GBGlobal.GB.Init() Then Return False
            Dim config As New GConfig(GBGlobal.GB.GPath & "\INI\GSDControl.ini")
            Dim dsn As String = ""
            config.ReadString("Parameter", "MoreInfoPhotoControl", "", MoreInfoPhotoControl)
            If config.ReadString("Database", "GSDControl", "", dsn) AndAlso GAccessControl.CurrentAccessControl Is Nothing Then GAccessControl.CurrentAccessControl = New GAccessControl
            Return True
        End Function

    End Class

End Namespace
