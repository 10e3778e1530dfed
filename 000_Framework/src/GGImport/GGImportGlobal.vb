Namespace GGImport

    ''' <summary>The import engine's global: every instance gives the one shared engine.</summary>
    Public Class GGImportGlobal

        Private Shared ReadOnly mGGIMP As New GGImportEngine

        Public ReadOnly Property GGIMP() As GGImportEngine
            Get
                Return mGGIMP
            End Get
        End Property

    End Class

End Namespace
