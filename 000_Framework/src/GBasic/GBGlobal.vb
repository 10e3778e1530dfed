Namespace GBasic

    ''' <summary>
    ''' GBasic's global services. Every way the parts reach GB (GBGlobal.GB, an instance's GB,
    ''' GBasic.GB, bare GB) gives the one shared object.
    ''' </summary>
    Public Class GBGlobal

        Private Shared ReadOnly mGB As New GBGlobal

        Public Shared ReadOnly Property GB() As GBGlobal
            Get
                Return mGB
            End Get
        End Property

        ''' <summary>The installation: programs, message files, model databases.</summary>
        Public G7Path As String = GG7.GetPath("G7PATH")
        ''' <summary>The active season's data (DB, INI).</summary>
        Public GPath As String = GG7.GetPath("GPATH")
        Public GCurrentPath As String = GG7.GetPath("GCURRENTPATH")
        ''' <summary>This machine's data (LocalDB, LocalINI, Admin).</summary>
        Public GLocalPath As String = GG7.GetPath("GLOCALPATH")

    End Class

End Namespace
